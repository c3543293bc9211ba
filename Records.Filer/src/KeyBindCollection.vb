' List of key bindings; Find returns the first whose key and all three modifier flags match
' exactly, or Nothing.
Imports System.Windows.Forms

Public Class KeyBindCollection
    Inherits List(Of KeyBind)

    Public Function Find(ByVal keycode As Keys, ByVal shift As Boolean, ByVal control As Boolean, ByVal alt As Boolean) As KeyBind
        For i As Integer = 0 To Me.Count - 1
            Dim item As KeyBind = Me.Item(i)
            With item
                If .Keycode = keycode And .Shift = shift And .Control = control And .Alt = alt Then
                    Return item
                End If
            End With
        Next
        Return Nothing
    End Function
End Class
