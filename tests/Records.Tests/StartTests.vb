Imports Records.RecordsLib

Public Class StartTests
    <Fact>
    Public Sub StartOpensTheMainWindowWithAFilerListingFolders()
        App.Start()
        Dim filer As Plugin = PluginApp.Plugins.FindPlugin("Filer")
        Assert.NotNull(filer)
        ' The Filer plugin's Config and PluginApp.Config must be the same object, so changes to
        ' either are seen by both.
        Assert.Same(filer.Config, PluginApp.Config)
        ' 960 is the width the starting settings hold.
        Assert.Equal(960, CInt(PluginApp.Config("Window/Width").Value))
        Assert.Equal("Records " & PluginApp.Version, App.Run(Function() PluginApp.Form.Text))
        ' The version must start with three dot-separated numbers, and the window title is
        ' "Records " followed by it.
        Assert.Matches("^\d+\.\d+\.\d+", PluginApp.Version)
        Assert.IsType(Of Records.Filer.Filer)(PluginApp.ActiveControl)

        Dim folder As String = App.MakeFolder()
        Directory.CreateDirectory(Path.Combine(folder, "inner"))
        App.Command("ChangeDirectory(""" & folder & """)")
        ' The list is read on the program's thread, after ChangeDirectory has loaded the new
        ' folder.
        Dim names As List(Of String) = App.Run(Function() App.Script.Current.Items.ConvertAll(Function(f) f.FileName))
        Assert.Equal(folder, App.Script.Current.Path)
        Assert.Contains("inner", names)
    End Sub
End Class

Public Class ExitTests
    ''' <summary>
    ''' Starts the program on a screen of its own, clicks the left pane, types the keys of steps
    ''' (xdotool commands) and waits for the program to end.
    ''' </summary>
    Private Shared Function RunAsUser(ByVal ParamArray steps As String()) As Boolean
        Dim script As New Text.StringBuilder
        ' The program runs in the background, and its process id is kept so the script can tell
        ' when it has ended.
        script.AppendLine("mono Records.exe & p=$!")
        ' The script waits until a window titled with Records exists, then gives it three more
        ' seconds to settle.
        script.AppendLine("xdotool search --sync --name '^Records' >/dev/null; sleep 3")
        script.AppendLine("xdotool mousemove 300 300 click 1; sleep 1")
        For Each s As String In steps
            script.AppendLine("xdotool " & s & "; sleep 2")
        Next
        ' The script checks once a second for up to 30 seconds. It exits 0 as soon as the program
        ' has ended on its own; otherwise it kills the program and exits 1, so RunAsUser returns
        ' False.
        script.AppendLine("for i in $(seq 30); do kill -0 $p 2>/dev/null || exit 0; sleep 1; done; kill $p; exit 1")
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, script.ToString)
        ' xvfb-run -a gives the script a display of its own.
        Dim info As New System.Diagnostics.ProcessStartInfo("xvfb-run", "-a bash " & file)
        info.UseShellExecute = False
        info.WorkingDirectory = App.BinPath
        Dim p As System.Diagnostics.Process = System.Diagnostics.Process.Start(info)
        p.WaitForExit()
        Return p.ExitCode = 0
    End Function

    <Fact>
    Public Sub ExitSavesThePanePathAndTheNextStartComesBackToIt()
        Dim folder As String = App.MakeFolder()
        Dim session As String = Path.Combine(App.BinPath, "Records.session")
        ' The existing session file is kept as bytes and written back in the Finally, so the test
        ' leaves it as it found it.
        Dim saved As Byte() = If(File.Exists(session), File.ReadAllBytes(session), Nothing)
        Try
            ' The first run starts without a saved session, so the saved path can only come from
            ' this run.
            File.Delete(session)
            ' The keys go to the program through xdotool in the order listed; the run succeeds
            ' only if the program then ends.
            Assert.True(RunAsUser("key F4", "type " & folder, "key Return", "click 1", "key q", "key Return"))
            Assert.Contains("Filer.LeftPath=" & folder, File.ReadAllText(session))
            ' Had the next start not gone back to the folder, its exit would save another path.
            Assert.True(RunAsUser("key q", "key Return"))
            Assert.Contains("Filer.LeftPath=" & folder, File.ReadAllText(session))
        Finally
            If saved IsNot Nothing Then File.WriteAllBytes(session, saved)
        End Try
    End Sub
End Class
