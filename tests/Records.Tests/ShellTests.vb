Imports System.Windows.Forms
Imports Records.RecordsLib
Imports Records.Filer

''' <summary>
''' Open, View, Execute, Shell, CommandDirect, Edit, PropertyDialog and the popup menus, run as
''' the Filer's keys run them; programs are small sh scripts that write down how they were run.
''' </summary>
Public Class ShellTests
    ''' <summary>A folder with a.txt and rec.sh, an executable script that writes "args|folder" to ran.</summary>
    Private Shared Function MakeFolder() As String
        ' Each test that uses this helper starts the program through it.
        App.Start()
        Dim folder As String = App.MakeFolder()
        File.WriteAllText(Path.Combine(folder, "a.txt"), "a")
        ' echo ends the record with a line feed, which Ran takes as the sign that the file is
        ' complete.
        File.WriteAllText(Path.Combine(folder, "rec.sh"), "#!/bin/sh" & vbLf & "echo ""$*|$PWD"" > """ & folder & "/ran""" & vbLf)
        ' The script is made executable, and the helper waits for chmod to finish, so that Open
        ' and Execute can run it directly.
        Diagnostics.Process.Start("chmod", "+x """ & Path.Combine(folder, "rec.sh") & """").WaitForExit()
        App.Command("ChangeDirectory(""" & folder & """)")
        Return folder
    End Function

    ''' <summary>What rec.sh wrote, once it has run.</summary>
    Private Shared Function Ran(ByVal folder As String) As String
        Dim file As String = Path.Combine(folder, "ran")
        For i As Integer = 0 To 100
            ' A file without its final line feed is still being written, so polling continues. The
            ' helper polls up to 101 times, 100 ms apart, and returns Nothing if the record never
            ' appears.
            If IO.File.Exists(file) AndAlso IO.File.ReadAllText(file).EndsWith(vbLf) Then Return IO.File.ReadAllText(file).TrimEnd()
            Threading.Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    ''' <summary>Runs a command while a configured command is set to another, then sets it back.</summary>
    Private Shared Sub WithCommand(ByVal conf As Config, ByVal command As String, ByVal text As String)
        Dim saved As Object = conf("Command").Value
        conf("Command").Value = command
        Try
            App.Command(text)
        Finally
            ' The configured command is restored even if the command throws.
            conf("Command").Value = saved
        End Try
    End Sub

    <Fact>
    Public Sub OpenChangesIntoAFolderAndHandsAFileToTheShellInItsFolder()
        Dim folder As String = MakeFolder()
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        ' Reload makes the new sub folder appear in the list before the cursor is moved to it.
        App.Command("Reload")
        App.Command("SetCursorPosition(""sub"")")
        App.Command("Open")
        Assert.Equal(Path.Combine(folder, "sub"), App.Script.Current.Path)

        App.Command("ChangeDirectoryToParent")
        App.Command("SetCursorPosition(""rec.sh"")")
        App.Command("Open")
        ' rec.sh was opened with no arguments, so "$*" is empty and the record is "|" followed by
        ' the script's folder.
        Assert.Equal("|" & folder, Ran(folder))

        ' Without a registry of file types a .lnk file is a shortcut, any other file opens.
        File.WriteAllText(Path.Combine(folder, "b.lnk"), "")
        Dim lnk As New FileAssocInfo(New FileItem(Path.Combine(folder, "b.lnk")))
        Assert.True(lnk.IsShortCut And Not lnk.IsOpen)
    End Sub

    <Fact>
    Public Sub ExecuteAndShellRunAProgramWithItsParametersInItsFolder()
        Dim folder As String = MakeFolder()
        App.Command("Execute(""" & Path.Combine(folder, "rec.sh") & """, ""one two"")")
        Assert.Equal("one two|" & folder, Ran(folder))
        ' The old record is deleted so the next Ran waits for the new run instead of reading the
        ' previous one.
        File.Delete(Path.Combine(folder, "ran"))

        ' A program without a folder starts in the pane's folder.
        App.Command("Shell(""sh rec.sh three"")")
        Assert.Equal("three|" & folder, Ran(folder))
    End Sub

    <Fact>
    Public Sub CommandDirectRunsTheTypedCommandWithItsMacros()
        Dim folder As String = MakeFolder()
        Dim prompt As String = Nothing
        App.Command("SetCursorPosition(""a.txt"")")
        App.Command("CommandDirect(""<I:内部コマンド/スクリプトを実行>"")",
                    Sub(form)
                        prompt = CType(form, MessageForm).Message
                        ' The typed line is expanded before it runs. With the cursor on a.txt, the
                        ' assertion below expects <F> to give a.txt, <F:r> to give a, and <O> to
                        ' give the opposite pane's folder with a trailing slash.
                        form.Controls.Find("txtInput", True)(0).Text = "Shell(""sh rec.sh <F> <F:r> <O>"")"
                        CType(form.Controls.Find("btn1", True)(0), Button).PerformClick()
                    End Sub)
        Assert.Equal("内部コマンド/スクリプトを実行", prompt)
        ' Trimming "/" and adding one back lets the expectation hold whether or not Opposite.Path
        ' already ends with a slash.
        Assert.Equal("a.txt a " & App.Script.Opposite.Path.TrimEnd("/"c) & "/|" & folder, Ran(folder))
    End Sub

    <Fact>
    Public Sub MacrosGiveTheCursorItemAndThePanesFolders()
        Dim folder As String = MakeFolder()
        App.Command("SetCursorPosition(""a.txt"")")
        Dim s As FilerScript = App.Script
        Dim p As String = Path.Combine(folder, "a.txt")
        ' For a.txt, <F> gives "a.txt" and <P> gives the quoted full path. With :q the same path
        ' comes unquoted, and :d gives the quoted folder with a trailing slash.
        Assert.Equal("""a.txt"" """ & p & """ " & p & " """ & folder & "/""",
                     App.Run(Function() s.Macro("<F> <P> <P:q> <P:d>")))
        ' <F:rq> gives the bare name a, <F:eq> gives the extension with its dot, and <C:q> gives
        ' the current folder with a slash.
        Assert.Equal("a .txt " & folder & "/", App.Run(Function() s.Macro("<F:rq> <F:eq> <C:q>")))
    End Sub

    <Fact>
    Public Sub ViewRunsTheViewerOfTheGivenTypeAndEditTheDefaultEditor()
        Dim folder As String = MakeFolder()
        App.Command("SetCursorPosition(""a.txt"")")
        Dim text As Config = PluginApp.Config("Viewers").FindChild("Type", "Text")
        ' View("text") must pick the viewer whose Type is Text; the pane moving to the temp folder
        ' is the proof that its command ran.
        WithCommand(text, "ChangeDirectory(""" & Path.GetTempPath() & """)", "View(""text"")")
        Assert.Equal(Path.GetTempPath().TrimEnd("/"c), App.Script.Current.Path)

        App.Command("ChangeDirectory(""" & folder & """)")
        App.Command("SetCursorPosition(""a.txt"")")
        ' The shell has no "edit" verb here, so the Default editor runs.
        WithCommand(PluginApp.Config("Editors").FindChild("Type", "Default"), "Shell(""sh rec.sh <P>"")", "Edit")
        Assert.Equal(Path.Combine(folder, "a.txt") & "|" & folder, Ran(folder))
    End Sub

    <Fact>
    Public Sub PropertyDialogReportsThatThereIsNoPropertiesSheet()
        MakeFolder()
        App.Command("SetCursorPosition(""a.txt"")")
        Dim message As String = Nothing
        Dim ex As Exception = Record.Exception(
            Sub() App.Command("PropertyDialog", Sub(form)
                                                     message = CType(form, MessageForm).Message
                                                     form.Close()
                                                 End Sub))
        ' The error surfaces from App.Command wrapping a PluginCancelException, after the message
        ' was shown and closed.
        Assert.IsType(Of PluginCancelException)(ex.InnerException)
        Assert.Equal("エラーが発生しました。プロパティ取得エラー", message)
    End Sub

    <Fact>
    Public Sub TheItemChosenInAPopupMenuRunsItsCommand()
        Dim folder As String = MakeFolder()
        Dim s As FilerScript = App.Script
        Dim list As FileListBox = s.Current
        ' The list is focused so the menu opens for this pane and receives its keys.
        App.Run(Sub() list.Focus())
        ' BeginInvoke lets Menu run on the program's thread while the test carries on, because the
        ' command does not return until the menu closes.
        Dim shown As IAsyncResult = PluginApp.Form.BeginInvoke(Sub() s.ExecuteCommand(New ScriptInvoker("Menu(""編集(&E)"")")))
        ' While the menu is open it takes the pane's keys: A is すべて選択(&A).
        For i As Integer = 0 To 50
            ' The loop polls up to 51 times, 100 ms apart, until the list has a ContextMenu,
            ' meaning the menu is open.
            If App.Run(Function() list.ContextMenu IsNot Nothing) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' Keys.A is handed to the list through PreProcessMessage, the path the list's keys take
        ' while the menu is open.
        App.Run(Sub() list.PreProcessMessage(Message.Create(list.Handle, &H100, New IntPtr(CInt(Keys.A)), IntPtr.Zero)))
        Assert.True(shown.AsyncWaitHandle.WaitOne(10000))
        PluginApp.Form.EndInvoke(shown)
        ' The names are sorted because the selection order is not checked. The folder holds only
        ' a.txt and rec.sh, so selecting all must mark both.
        Dim marked As List(Of String) = App.Run(Function() list.SelectedItems.ConvertAll(Function(f) f.FileName))
        marked.Sort()
        Assert.Equal(New String() {"a.txt", "rec.sh"}, marked)
    End Sub
    <Fact>
    Public Sub OpenFollowsAShortcutMadeByCreateShortcutToItsTarget()
        Dim folder As String = MakeFolder()
        Dim target As String = Path.Combine(folder, "sub")
        Directory.CreateDirectory(target)
        App.Command("CreateShortcut(""" & target & """, """ & Path.Combine(folder, "sub.lnk") & """)")
        Dim follow As Config = PluginApp.Config("Other/ExecuteShortCut")
        ' Following shortcuts on Open is switched on for the key press and switched off in the
        ' Finally before the assertion.
        follow.Value = True
        Try
            App.Command("Reload")
            App.Command("SetCursorPosition(""sub.lnk"")")
            FilerAccess.Press(Keys.Shift Or Keys.Enter)
        Finally
            follow.Value = False
        End Try
        Assert.Equal(target, App.Script.Current.Path)
    End Sub
End Class
