''' <summary>
''' Binds an upper-cased file-name pattern list to a parsed script command.
''' </summary>
Public Class KeyBindCommand
    Public Sub New(ByVal filename As String, ByVal command As String)
        Me.FileName = filename.ToUpper
        Invoker = New ScriptInvoker(command)
    End Sub

    Public FileName As String
    Public Invoker As ScriptInvoker
End Class
