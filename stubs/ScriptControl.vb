' Stand-in for the COM server MSScriptControl.ScriptControl (Windows Script Control), which this
' machine lacks. CreateObject("MSScriptControl.ScriptControl") makes this class through its ProgId.
' JScript/JavaScript is handed to the JavaScript engine Jint (NuGet); no VBScript engine is served,
' so any other Language raises a script error saying so.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Jint
Imports Jint.Runtime

<ProgId("MSScriptControl.ScriptControl")> _
Public Class ScriptControl
    Public Class ScriptError
        Public Property Line As Integer
        Public Property Description As String
    End Class

    ' An exception from a called object becomes a script error at its line, as in the Script
    ' Control; a PluginCancelException passes through as it is.
    Private _Engine As New Engine(Sub(o) o.CatchClrExceptions(Function(e) Not TypeOf e Is PluginCancelException))

    Public Property Language As String
    Public Property Timeout As Integer
    Public ReadOnly Property [Error] As New ScriptError

    Public Sub AddObject(ByVal name As String, ByVal [object] As Object, Optional ByVal addMembers As Boolean = False)
        _Engine.SetValue(name, [object])
    End Sub

    Public Sub AddCode(ByVal code As String)
        Execute(code)
    End Sub

    Public Sub ExecuteStatement(ByVal statement As String)
        Execute(statement)
    End Sub

    ''' <summary>
    ''' Runs code in the engine. A script error sets Error (line and description) and is raised as
    ''' a COMException; a plugin's PluginCancelException passes through as it is.
    ''' </summary>
    Private Sub Execute(ByVal code As String)
        Try
            If Language <> "JScript" AndAlso Language <> "JavaScript" Then
                Throw New NotSupportedException(Language & " を実行するスクリプトエンジンがありません。")
            End If
            _Engine.Execute(code)
        Catch ex As PluginCancelException
            Throw
        Catch ex As Exception
            ' Jint tells the line as "<anonymous>:line:column" in a syntax error's message or in
            ' the first frame of the script's stack trace.
            Dim js As JavaScriptException = TryCast(ex, JavaScriptException)
            Dim at As Match = Regex.Match(ex.Message & If(js Is Nothing, "", js.JavaScriptStackTrace), "<anonymous>:(\d+):")
            [Error].Line = If(at.Success, CInt(at.Groups(1).Value), 0)
            [Error].Description = ex.Message
            Throw New COMException([Error].Description)
        End Try
    End Sub
End Class
