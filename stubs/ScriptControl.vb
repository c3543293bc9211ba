' Stand-in for the COM server MSScriptControl.ScriptControl (Windows Script Control), which this
' machine lacks. CreateObject("MSScriptControl.ScriptControl") makes this class through its ProgId.
Imports System.Runtime.InteropServices

<ProgId("MSScriptControl.ScriptControl")> _
Public Class ScriptControl
    Public Class ScriptError
        Public Property Line As Integer
        Public Property Description As String
    End Class

    Private _Objects As New Dictionary(Of String, Object)
    Private _Code As New System.Text.StringBuilder

    Public Property Language As String
    Public Property Timeout As Integer
    Public ReadOnly Property [Error] As New ScriptError

    Public Sub AddObject(ByVal name As String, ByVal [object] As Object, Optional ByVal addMembers As Boolean = False)
        _Objects(name) = [object]
    End Sub

    Public Sub AddCode(ByVal code As String)
        _Code.AppendLine(code)
    End Sub

    Public Sub ExecuteStatement(ByVal statement As String)
        [Error].Line = 0
        [Error].Description = Language & " を実行するスクリプトエンジンがありません。"
        Throw New COMException([Error].Description)
    End Sub
End Class
