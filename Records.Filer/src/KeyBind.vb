' Holds one key and modifier combination with the commands bound to it, each limited by
' comma-separated Like patterns on file names.
Imports System.Windows.Forms

Public Class KeyBind
    Public Sub New(ByVal keycode As Keys, ByVal shift As Boolean, ByVal control As Boolean, ByVal alt As Boolean)
        Me.Keycode = keycode
        Me.Shift = shift
        Me.Control = control
        Me.Alt = alt
        Me.Commands = New List(Of KeyBindCommand)
    End Sub

    Public Keycode As Keys
    Public Shift As Boolean
    Public Control As Boolean
    Public Alt As Boolean
    Public Commands As List(Of KeyBindCommand)

    ''' <summary>
    ''' The first command with a pattern matching the upper-cased name wins; otherwise the last
    ''' command with no pattern is returned, and an empty name only considers such commands. E.g.
    ''' "a.txt" with commands "" and "*.TXT" returns the second.
    ''' </summary>
    Public Function Find(ByVal filename As String) As KeyBindCommand
        filename = filename.ToUpper
        Dim comesck As KeyBindCommand = Nothing
        For Each i As KeyBindCommand In Commands
            If filename.Length > 0 Then
                'ファイル名あり
                If i.FileName.Length = 0 Then
                    comesck = i
                Else
                    For Each j As String In i.FileName.Split(","c)
                        If filename Like j Then
                            Return i
                        End If
                    Next
                End If
            Else
                'ファイル名なし
                If i.FileName.Length = 0 Then
                    comesck = i
                End If
            End If
        Next
        Return comesck
    End Function
End Class
