Imports System.Reflection
Imports Records.RecordsLib

Public Class ScriptTests
    ''' <summary>
    ''' Writes source as the script file, sets Script/Path, Script/ScriptType and the given
    ''' Script/Event entries ("Name=Function"), loads it through PluginApp.Script as Sub Main does,
    ''' runs test and sets everything back.
    ''' </summary>
    Private Shared Sub WithScript(ByVal type As String, ByVal source As String, ByVal events As String(), ByVal test As Action)
        ' The script is written in Shift_jis and named test.js whatever the script type.
        App.Start()
        Dim file As String = Path.Combine(App.MakeFolder(), "test.js")
        IO.File.WriteAllText(file, source, Text.Encoding.GetEncoding("Shift_jis"))
        ' Only ScriptType's earlier value is kept; Path and the events are reset to empty
        ' afterwards.
        Dim saved As String = PluginApp.Config("Script/ScriptType").Value
        Try
            PluginApp.Config("Script/Path").Value = If(source Is Nothing, "", file)
            PluginApp.Config("Script/ScriptType").Value = type
            For Each e As String In events
                ' Each entry is split at "=" into the event name and the function it calls.
                PluginApp.Config("Script/Event/" & e.Split("="c)(0)).Value = e.Split("="c)(1)
            Next
            ' Loaded on the program's thread; the call in Finally reloads with the cleared
            ' settings.
            App.Run(Sub() PluginApp.Script.InitScript())
            test()
        Finally
            PluginApp.Config("Script/Path").Value = ""
            PluginApp.Config("Script/ScriptType").Value = saved
            For Each e As String In events
                PluginApp.Config("Script/Event/" & e.Split("="c)(0)).Value = ""
            Next
            App.Run(Sub() PluginApp.Script.InitScript())
        End Try
    End Sub

    <Fact>
    Public Sub ABoundScriptFunctionAndAnEventCallFilerMethods()
        Dim folder As String = App.MakeFolder()
        IO.File.WriteAllText(Path.Combine(folder, "a.txt"), "a")
        IO.File.WriteAllText(Path.Combine(folder, "b.txt"), "b")
        Dim source As String =
            "function MyFunc(path) {" & vbCrLf &
            "  Filer.ChangeDirectory(path);" & vbCrLf &
            "}" & vbCrLf &
            "function Marked() {" & vbCrLf &
            "  Filer.SelectMask('B.*');" & vbCrLf &
            "}" & vbCrLf
        ' Binds the ChangeDirectory event to Marked, so after MyFunc changes folder the script
        ' marks names matching 'B.*', which picks b.txt regardless of case.
        WithScript("JavaScript", source, {"ChangeDirectory=Marked"},
            Sub()
                App.Command("MyFunc(""" & folder & """)")
                Assert.Equal(folder, App.Script.Current.Path)
                Assert.Equal(1, App.Run(Function() App.Script.GetSelectedItemCount()))
                Assert.Equal("b.txt", App.Run(Function() App.Script.GetSelectedItem(0).FileName))
            End Sub)
    End Sub

    ''' <summary>Runs a command that must fail and gives the message of its PluginException.</summary>
    Private Shared Function ErrorOf(ByVal command As String) As String
        ' A failing command surfaces as TargetInvocationException whose inner exception must be
        ' the PluginException.
        Dim ex As Exception = Assert.Throws(Of TargetInvocationException)(Sub() App.Command(command)).InnerException
        Assert.IsType(Of PluginException)(ex)
        Return ex.Message
    End Function

    <Fact>
    Public Sub AScriptErrorShowsItsLineAndVBScriptHasNoEngine()
        Dim source As String =
            "function Broken() {" & vbCrLf &
            "  var x = 1;" & vbCrLf &
            "  Filer.ChangeDirectory(nowhere);" & vbCrLf &
            "}" & vbCrLf
        ' After the failure the Filer no longer counts a script as running, so Enter's
        ' DownAfterOpen moves the cursor again.
        WithScript("JScript", source, {}, Sub()
                                              Assert.Contains("(Line:3)nowhere is not defined", ErrorOf("Broken"))
                                              Assert.False(App.Run(Function() App.Script.ExecutingScript))
                                          End Sub)
        ' With VBScript as the type and no script file, calling MyFunc fails with the fixed
        ' message checked here.
        WithScript("VBScript", Nothing, {}, Sub() Assert.Contains("VBScript を実行するスクリプトエンジンがありません。", ErrorOf("MyFunc")))
    End Sub
End Class
