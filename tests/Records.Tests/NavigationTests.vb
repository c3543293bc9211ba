Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Records.RecordsLib
Imports Records.Filer

''' <summary>
''' Reaches what the Filer keeps to itself (its designer controls, its key handling) the way the
''' program reaches it, and reads the panes on the program's thread.
''' </summary>
Friend NotInheritable Class FilerAccess
    ''' <summary>
    ''' Covers public and non-public instance members, so one lookup reaches Friend designer fields
    ''' and protected methods alike.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' Reads the Filer through App.Script each time, so after NewFiler it is the new tab's Filer
    ''' and after Quit the first one again, as NewFilerOpensATabThatQuitCloses checks.
    ''' </summary>
    Public Shared ReadOnly Property Filer As Records.Filer.Filer
        Get
            Return App.Script.Filer
        End Get
    End Property

    ''' <summary>A Friend control or field of target by name.</summary>
    Public Shared Function Member(ByVal target As Object, ByVal name As String) As Object
        ' A property of that name wins over a field; designer controls are reached through the
        ' field when no property matches.
        Dim p As PropertyInfo = target.GetType.GetProperty(name, Flags)
        If p IsNot Nothing Then Return p.GetValue(target, Nothing)
        ' A name that is neither a property nor a field leaves GetField with Nothing, and the call
        ' fails with an exception.
        Return target.GetType.GetField(name, Flags).GetValue(target)
    End Function

    ''' <summary>Presses keys on the Filer as the keyboard does (ProcessCmdKey).</summary>
    Public Shared Sub Press(ByVal keys As Keys)
        Dim f As Records.Filer.Filer = Filer
        ' ProcessCmdKey is protected, so it is invoked by reflection with an empty Message, inside
        ' App.Run so the key is handled on the program's thread.
        App.Run(Sub() GetType(Records.Filer.Filer).GetMethod("ProcessCmdKey", Flags).Invoke(f, New Object() {New Message, keys}))
    End Sub

    Public Shared Function Names(Optional ByVal opposite As Boolean = False) As String()
        ' Names come in the pane's display order, with ".." where the pane shows it, so callers'
        ' expected arrays depend on the current sort.
        Return App.Run(Function() If(opposite, App.Script.Opposite, App.Script.Current).Items.ConvertAll(Function(i) i.FileName).ToArray)
    End Function

    Public Shared Function Marked() As String()
        ' Only items whose Selected flag is set, in display order; ".." never shows up here in
        ' these tests.
        Return App.Run(Function() App.Script.Current.Items.FindAll(Function(i) i.Selected).ConvertAll(Function(i) i.FileName).ToArray)
    End Function

    Public Shared Function CursorName() As String
        Return App.Run(Function() App.Script.Current.CurrentItem.FileName)
    End Function

    Public Shared Sub Open(ByVal folder As String)
        ' Opening goes through the ChangeDirectory command rather than setting the path, so each
        ' call is recorded in the pane's history, as PaneHistoryKeepsTwentyFolders relies on.
        App.Command("ChangeDirectory(""" & folder & """)")
    End Sub

    Public Shared Sub MoveCursorTo(ByVal name As String)
        App.Run(Sub() App.Script.Current.SetCursorPosition(name))
    End Sub

    ''' <summary>Waits up to ten seconds, letting the program run, until test holds.</summary>
    Public Shared Function WaitFor(ByVal test As Func(Of Boolean)) As Boolean
        ' 0 To 50 gives 51 checks with 200 ms sleeps between them, about ten seconds in all; test
        ' runs on the program's thread each time.
        For i As Integer = 0 To 50
            If App.Run(test) Then Return True
            Thread.Sleep(200)
        Next
        Return False
    End Function

    ''' <summary>Answers a Selector with the row that pick chooses and OK.</summary>
    Public Shared Function Choose(ByVal pick As Func(Of ListViewItem, Boolean)) As Action(Of Form)
        ' The handler is given to App.Command to answer the dialog the command opens; it sets the
        ' row and OK before Close, so the command sees the choice once the form closes.
        Return Sub(form)
                   Dim mf As MessageForm = CType(form, MessageForm)
                   mf.SelectedItem = mf.Items.Find(Function(i) pick(i))
                   mf.Result = MessageResult.OK
                   mf.Close()
               End Sub
    End Function

    Public Shared Sub Click(ByVal form As Form, ByVal button As String)
        ' button is a designer field name such as btnOK, found through Member and clicked as a
        ' user would.
        CType(Member(form, button), Button).PerformClick()
    End Sub

    ''' <summary>A folder with the given files (a name ending in "/" is a folder).</summary>
    Public Shared Function MakeFolder(ByVal ParamArray names As String()) As String
        Dim folder As String = App.MakeFolder()
        For Each n As String In names
            ' A trailing "/" marks a folder; CreateDirectory also makes missing parents, so
            ' "sub/inner/" works in any order.
            If n.EndsWith("/") Then
                Directory.CreateDirectory(Path.Combine(folder, n))
            Else
                ' Each file holds as many "x" characters as its name is long, so its size equals
                ' its name length: "aaaa.dat" is 8 bytes, "b.txt" and "c.log" 5, which the size
                ' sorts below depend on.
                File.WriteAllText(Path.Combine(folder, n), New String("x"c, n.Length))
            End If
        Next
        Return folder
    End Function
End Class

Public Class ListingTests
    <Fact>
    Public Sub ListingShowsColumnsBarsAndIconsAndReloadsWhenAFileIsAdded()
        ' Opens a folder holding one subfolder and two files whose sizes follow their name
        ' lengths.
        Dim folder As String = FilerAccess.MakeFolder("sub/", "b.log", "a.txt")
        FilerAccess.Open(folder)
        ' Sort type 2 orders by extension here, so "b.log" precedes "a.txt" despite their names,
        ' with ".." and the folder ahead of both.
        App.Command("Sort(2, False)")
        Assert.Equal(New String() {"..", "sub", "b.log", "a.txt"}, FilerAccess.Names())
        Dim headers As String() = App.Run(Function() App.Script.Current.Columns.ConvertAll(Function(c) c.Text).ToArray)
        ' Six columns; the first and last have empty header text.
        Assert.Equal(New String() {"", "ファイル名", "種類", "サイズ", "更新日時", ""}, headers)

        Dim f As Records.Filer.Filer = FilerAccess.Filer
        ' Which designer pane is current depends on earlier tests, so the matching path bar is
        ' chosen: diiLeft for filLeft, otherwise diiRight.
        Dim left As Boolean = App.Run(Function() App.Script.Current Is FilerAccess.Member(f, "filLeft"))
        Dim pathbar As PathInfo = FilerAccess.Member(f, If(left, "diiLeft", "diiRight"))
        ' The path bar is a control of the program's thread, so its Path is read inside App.Run.
        Assert.Equal(folder, App.Run(Function() pathbar.Path))
        ' After Open the cursor is on "..", so one step down lands on "sub" and the status text
        ' shows that name.
        App.Command("CursorDown")
        Assert.Equal("sub", App.Run(Function() App.Script.StatusText))

        ' Icons come from the shell stand-in, one generic icon for every file.
        Assert.True(FilerAccess.WaitFor(Function() App.Script.Current.Items.TrueForAll(Function(i) i.IsParent OrElse i.SmallIcon IsNot Nothing)))

        ' A file written after the listing appears without any command, so the pane must be
        ' watching its folder; WaitFor allows for the delay.
        File.WriteAllText(Path.Combine(folder, "c.dat"), "")
        Assert.True(FilerAccess.WaitFor(Function() App.Script.Current.Items.Exists(Function(i) i.FileName = "c.dat")))

        ' The drive bar has a button for each mount of this machine, "/" among them.
        Dim drives As List(Of String) = New List(Of System.IO.DriveInfo)(System.IO.DriveInfo.GetDrives()).ConvertAll(Function(d) d.Name)
        ' PluginApp.ActiveControl is the Filer here; its tool strip items include one button per
        ' drive, labelled with the drive name.
        Dim buttons As List(Of String) = App.Run(Function() PluginApp.ActiveControl.ToolStripItems.ConvertAll(Function(b) b.Text))
        Assert.True(drives.TrueForAll(Function(d) buttons.Contains(d)))
        Dim root As ToolStripItem = App.Run(Function() PluginApp.ActiveControl.ToolStripItems.Find(Function(b) b.Text = "/"))
        ' The root button's Tag holds the command text it runs, passed straight to App.Command.
        App.Command(CStr(root.Tag))
        Assert.Equal("/", App.Script.Current.Path)
        ' Goes back to the test folder so the pane does not stay on "/".
        App.Command("HistoryBack")
    End Sub

    <Fact>
    Public Sub SortOrdersKeepTheParentFirstAndFoldersBeforeFiles()
        Dim folder As String = FilerAccess.MakeFolder("b.txt", "c.log", "aaaa.dat", "z/")
        ' The write times put the files in an order unlike both their names and their sizes.
        File.SetLastWriteTime(Path.Combine(folder, "c.log"), New Date(2001, 1, 1))
        File.SetLastWriteTime(Path.Combine(folder, "aaaa.dat"), New Date(2002, 1, 1))
        File.SetLastWriteTime(Path.Combine(folder, "b.txt"), New Date(2003, 1, 1))
        FilerAccess.Open(folder)
        App.Command("Sort(1, False)")
        Assert.Equal(New String() {"..", "z", "aaaa.dat", "b.txt", "c.log"}, FilerAccess.Names())
        ' Reversing flips only the files; ".." and the folder "z" keep their places at the top.
        App.Command("Sort(1, True)")
        Assert.Equal(New String() {"..", "z", "c.log", "b.txt", "aaaa.dat"}, FilerAccess.Names())
        App.Command("Sort(2, False)")
        Assert.Equal(New String() {"..", "z", "aaaa.dat", "c.log", "b.txt"}, FilerAccess.Names())
        ' Sort type 3 is by size: b.txt and c.log (5 bytes each) keep name order between them,
        ' then aaaa.dat (8).
        App.Command("Sort(3, False)")
        Assert.Equal(New String() {"..", "z", "b.txt", "c.log", "aaaa.dat"}, FilerAccess.Names())
        ' Sort type 5 follows the write times set above, here newest first: 2003, 2002, 2001.
        App.Command("Sort(5, False)")
        Assert.Equal(New String() {"..", "z", "b.txt", "aaaa.dat", "c.log"}, FilerAccess.Names())
        ' The pane keeps its sort after the test, so the usual extension order is put back.
        App.Command("Sort(2, False)")
    End Sub

    <Fact>
    Public Sub EachPaneSavesItsOwnSortInTheSession()
        App.Start()
        Dim folder As String = FilerAccess.MakeFolder("a.txt")
        ' With Session/SaveSort on, sort changes are written to the session; it is turned off
        ' again in Finally so later tests write nothing.
        Dim save As Config = PluginApp.Config("Session/SaveSort")
        save.Value = True
        Try
            FilerAccess.Open(folder)
            ' Sets the opposite pane's sort directly, without a command, so only the later read of
            ' that pane stores it.
            App.Run(Sub() App.Script.Opposite.SortType = FileItemsSortType.FileName)
            ' Two sorts on the current pane; the last, size reversed, is the one its session entry
            ' must hold.
            App.Command("Sort(2, False)")
            App.Command("Sort(3, True)")
            ' Reading the opposite pane raises its ChangeSort while this pane is current.
            App.Command("OppositeDirectoryToCurrent")
            Dim f As Records.Filer.Filer = FilerAccess.Filer
            Dim left As Boolean = App.Run(Function() App.Script.Current Is FilerAccess.Member(f, "filLeft"))
            ' Session keys are per side, SortLeft or SortRight, so the opposite pane's key is
            ' picked from which designer pane is current.
            Dim other As String = If(left, "SortRight", "SortLeft")
            ' The fallbacks -1 and True are what the session returns for a key it lacks.
            Assert.Equal(CInt(App.Script.Opposite.SortType), PluginApp.Session.GetInteger("Filer", other & ".Type", -1))
            Assert.Equal(App.Script.Opposite.SortReverse, PluginApp.Session.GetBool("Filer", other & ".Reverse", True))
            Assert.Equal(CInt(FileItemsSortType.Length), PluginApp.Session.GetInteger("Filer", If(left, "SortLeft", "SortRight") & ".Type", -1))
        Finally
            save.Value = False
            ' Runs after SaveSort is off, so restoring the extension order leaves the session
            ' alone.
            App.Command("Sort(2, False)")
        End Try
    End Sub

    <Fact>
    Public Sub AFolderThatIsGoneFallsBackToTheNearestFolderThatLists()
        ' MakeFolder("gone/") makes a parent with one subfolder; the subfolder is opened and then
        ' deleted.
        Dim gone As String = Path.Combine(FilerAccess.MakeFolder("gone/"), "gone")
        FilerAccess.Open(gone)
        ' After this the pane still shows a path that no longer exists.
        Directory.Delete(gone)
        Dim seen As Integer = 0
        ' Each form shown during Reload is counted and closed; exactly one message is expected
        ' before the pane falls back.
        App.Command("Reload", Sub(form)
                                  seen += 1
                                  form.Close()
                              End Sub)
        Assert.Equal(1, seen)
        ' The fallback is the parent, the nearest folder that still lists.
        Assert.Equal(Path.GetDirectoryName(gone), App.Script.Current.Path)

        ' The watcher's background read finds a folder gone too, and the pane goes on watching the
        ' folder it falls back to.
        gone = Path.Combine(FilerAccess.MakeFolder("gone/"), "gone")
        FilerAccess.Open(gone)
        ' Waiting for x.txt first proves the watcher is running on this folder before it is
        ' removed.
        File.WriteAllText(Path.Combine(gone, "x.txt"), "")
        Assert.True(FilerAccess.WaitFor(Function() App.Script.Current.Items.Exists(Function(i) i.FileName = "x.txt")))
        ' Recursive, since x.txt is still inside.
        Directory.Delete(gone, True)
        ' The background read shows its message outside any command, so it is found among the open
        ' forms and closed from inside the wait; the wait ends once one was seen.
        Assert.True(FilerAccess.WaitFor(Function()
                                            Dim shown As Form = Application.OpenForms.OfType(Of MessageForm)().FirstOrDefault(Function(f) f.Visible)
                                            If shown IsNot Nothing Then shown.Close()
                                            Return shown IsNot Nothing
                                        End Function))
        ' Waited for, because the fallback happens on the watcher's schedule rather than during a
        ' command.
        Assert.True(FilerAccess.WaitFor(Function() App.Script.Current.Path = Path.GetDirectoryName(gone)))
        ' A file added to the fallback folder shows up, proving the watching moved with the pane.
        File.WriteAllText(Path.Combine(Path.GetDirectoryName(gone), "new.txt"), "")
        Assert.True(FilerAccess.WaitFor(Function() App.Script.Current.Items.Exists(Function(i) i.FileName = "new.txt")))
    End Sub
End Class

Public Class NavigationTests
    <Fact>
    Public Sub NavigationCommandsMoveBetweenFoldersAndBackThroughHistory()
        ' "sub/inner/" gives "sub" a subfolder of its own.
        Dim folder As String = FilerAccess.MakeFolder("sub/", "sub/inner/")
        Dim subfolder As String = Path.Combine(folder, "sub")
        FilerAccess.Open(subfolder)
        ' Moving up puts the cursor on the folder just left, "sub".
        App.Command("ChangeDirectoryToParent")
        Assert.Equal(folder, App.Script.Current.Path)
        Assert.Equal("sub", FilerAccess.CursorName())
        App.Command("HistoryBack")
        Assert.Equal(subfolder, App.Script.Current.Path)
        App.Command("HistoryForward")
        Assert.Equal(folder, App.Script.Current.Path)
        ' History forward restores the cursor position as well as the folder.
        Assert.Equal("sub", FilerAccess.CursorName())
        App.Command("ChangeDirectoryToRoot")
        Assert.Equal("/", App.Script.Current.Path)
        App.Command("HistoryBack")
        Assert.Equal(folder, App.Script.Current.Path)

        ' Afterwards both panes show folder.
        App.Command("OppositeDirectoryToCurrent")
        Assert.Equal(folder, App.Script.Opposite.Path)
        App.Command("ChangeOppositeDirectory(""" & subfolder & """)")
        ' SwapPath exchanges the two panes' folders: current becomes subfolder, opposite becomes
        ' folder.
        App.Command("SwapPath")
        Assert.Equal(subfolder, App.Script.Current.Path)
        Assert.Equal(folder, App.Script.Opposite.Path)
        ' Takes the opposite pane's folder, so current returns to folder.
        App.Command("CurrentDirectoryToOpposite")
        Assert.Equal(folder, App.Script.Current.Path)

        ' The cursor is placed on "sub" before the reload so its survival can be checked.
        FilerAccess.MoveCursorTo("sub")
        Directory.CreateDirectory(Path.Combine(folder, "new"))
        App.Command("Reload")
        Assert.Contains("new", FilerAccess.Names())
        ' Reload keeps the cursor on the same name even though "new" now sorts into the list.
        Assert.Equal("sub", FilerAccess.CursorName())
    End Sub

    <Fact>
    Public Sub DriveHistoryAndRegisteredFolderDialogsChangeTheFolder()
        Dim folder As String = FilerAccess.MakeFolder("sub/")
        Dim subfolder As String = Path.Combine(folder, "sub")
        ' Opening subfolder and then folder leaves both in the location history the dialog below
        ' lists.
        FilerAccess.Open(subfolder)
        FilerAccess.Open(folder)

        ' The drive goes back to the folder last shown on it.
        App.Command("ChangeDriveDialog", FilerAccess.Choose(Function(i) i.Text = "/"))
        ' Choosing the drive "/" returns to the folder last shown on it, not to the root.
        Assert.Equal(folder, App.Script.Current.Path)
        ' Next then previous drive comes back to "/" and its remembered folder.
        App.Command("NextDrive")
        App.Command("PreviousDrive")
        Assert.Equal(folder, App.Script.Current.Path)

        ' History rows match by their full path text.
        App.Command("LocationHistoryDialog", FilerAccess.Choose(Function(i) i.Text = subfolder))
        Assert.Equal(subfolder, App.Script.Current.Path)

        ' Back on folder with the cursor on "sub", the register dialog takes subfolder as the
        ' entry it is checked under.
        App.Command("ChangeDirectoryToParent")
        Dim paths As Config = PluginApp.Config("RegisteredPaths")
        App.Command("PathRegisterDialog", Sub(form) FilerAccess.Click(form, "btnOK"))
        Dim registered As Config = paths.FindChild("Path", subfolder)
        Try
            Assert.NotNull(registered)
            ' The shortcut stored for the folder "sub" is "S".
            Assert.Equal("S", registered("Shortcut").Value)
            ' Jump dialog rows carry the registered path in their third column.
            App.Command("JumpDialog", FilerAccess.Choose(Function(i) i.SubItems(2).Text = subfolder))
            Assert.Equal(subfolder, App.Script.Current.Path)
        Finally
            ' Registration is written to shared config, so it is removed even when an assertion
            ' fails.
            If registered IsNot Nothing Then registered.Remove()
        End Try
    End Sub

    <Fact>
    Public Sub PathMaskKeepsFoldersAndTheFilesItNames()
        Dim folder As String = FilerAccess.MakeFolder("d/", "a.txt", "b.TXT", "c.bak", "e.log")
        FilerAccess.Open(folder)
        App.Command("Sort(2, False)")
        App.Command("PathMaskDialog", Sub(form)
                                          Dim mf As MessageForm = CType(form, MessageForm)
                                          ' Value is the mask text the dialog hands back on OK.
                                          mf.Value = "*.txt"
                                          mf.Result = MessageResult.OK
                                          mf.Close()
                                      End Sub)
        ' Folders stay whatever the mask says, and "*.txt" also keeps "b.TXT", so case is ignored.
        Assert.Equal(New String() {"..", "d", "a.txt", "b.TXT"}, FilerAccess.Names())
        ' A leading "!" excludes; everything but c.bak shows, in extension order, log before txt.
        App.Command("PathMask(""!*.bak"")")
        Assert.Equal(New String() {"..", "d", "e.log", "a.txt", "b.TXT"}, FilerAccess.Names())
        ' With an exclusion in the list, a.txt and b.TXT still show although only "*.log" is
        ' named.
        App.Command("PathMask(""*.log,!*.bak"")")
        Assert.Equal(New String() {"..", "d", "e.log", "a.txt", "b.TXT"}, FilerAccess.Names())
        App.Command("PathMask(""*"")")
        ' "*" lists all five entries; subtracting one leaves out "..".
        Assert.Equal(5, FilerAccess.Names().Length - 1)
    End Sub

    <Fact>
    Public Sub PaneHistoryKeepsTwentyFoldersAndDropsForwardOnesOnANewMove()
        Dim folder As String = FilerAccess.MakeFolder()
        ' Opens 22 subfolders in turn, 0 to 21, each a history entry.
        For i As Integer = 0 To 21
            Directory.CreateDirectory(Path.Combine(folder, i.ToString))
            FilerAccess.Open(Path.Combine(folder, i.ToString))
        Next
        ' More steps back than the history holds; extra steps stay on the oldest entry.
        For i As Integer = 0 To 24
            App.Command("HistoryBack")
        Next
        ' The oldest kept is "2": entries 2 to 21 are twenty folders, so the start folder, "0" and
        ' "1" were dropped.
        Assert.Equal(Path.Combine(folder, "2"), App.Script.Current.Path)
        App.Command("HistoryForward")
        ' Forward reaches "3"; opening folder from there is a new move.
        FilerAccess.Open(folder)
        ' Does nothing, since the new move dropped the forward entries.
        App.Command("HistoryForward")
        Assert.Equal(folder, App.Script.Current.Path)
        App.Command("HistoryBack")
        ' Back returns to "3", where the new move started.
        Assert.Equal(Path.Combine(folder, "3"), App.Script.Current.Path)
    End Sub
End Class

Public Class SelectionTests
    <Fact>
    Public Sub CursorAndMarkCommandsMarkFilesAndPanesTakeTheFocus()
        Dim folder As String = FilerAccess.MakeFolder("d/", "a.txt", "b.txt", "c.log")
        FilerAccess.Open(folder)
        ' Name order lists "..", "d", "a.txt", "b.txt", "c.log".
        App.Command("Sort(1, False)")
        App.Command("CursorTop")
        App.Command("CursorDown")
        App.Command("SelectFile")
        App.Command("CursorUp")
        App.Command("SelectFile")
        ' Only "d" is marked; ".." never takes a mark, as SelectAll later counts four of the five
        ' rows.
        Assert.Equal(New String() {"d"}, FilerAccess.Marked())
        App.Command("CursorUp")
        App.Command("ReverseFile")
        Assert.Empty(FilerAccess.Marked())
        Assert.Equal("a.txt", FilerAccess.CursorName())
        App.Command("CursorUp")
        App.Command("CursorDown")
        App.Command("CursorDown(True)")
        Assert.Equal(New String() {"a.txt", "b.txt"}, FilerAccess.Marked())
        ' Reversing marks on files only turns a.txt and b.txt off and c.log on, leaving the folder
        ' "d" unmarked.
        App.Command("ReverseAllFile")
        Assert.Equal(New String() {"c.log"}, FilerAccess.Marked())
        ' Reversing all includes the folder "d" too.
        App.Command("ReverseAll")
        Assert.Equal(New String() {"d", "a.txt", "b.txt"}, FilerAccess.Marked())
        ' Four: every row except "..".
        App.Command("SelectAll")
        Assert.Equal(4, FilerAccess.Marked().Length)
        App.Command("ClearAll")
        Assert.Empty(FilerAccess.Marked())
        ' Mask matching ignores case, and a pattern that matches nothing adds nothing.
        App.Command("SelectMask(""*.TXT,*.nothing"")")
        Assert.Equal(New String() {"a.txt", "b.txt"}, FilerAccess.Marked())
        App.Command("SetCursorPosition(""b.txt"")")
        Assert.Equal("b.txt", FilerAccess.CursorName())
        App.Command("CursorEnd")
        Assert.Equal("c.log", FilerAccess.CursorName())

        Dim f As Records.Filer.Filer = FilerAccess.Filer
        Dim current As FileListBox = App.Script.Current
        ' Right and left move the focus between panes; the two assertions below tie them to
        ' filRight and filLeft.
        App.Command("CursorRight")
        App.Command("CursorLeft")
        App.Command("CursorRight")
        Dim right As FileListBox = App.Script.Current
        App.Command("CursorLeft")
        Assert.Same(FilerAccess.Member(f, "filRight"), right)
        Assert.Same(FilerAccess.Member(f, "filLeft"), App.Script.Current)
        ' Hands the focus back to the right pane if the test began there.
        If current IsNot App.Script.Current Then App.Command("CursorRight")
    End Sub

    <Fact>
    Public Sub CompareDialogMarksFilesByTheOppositePane()
        Dim folder As String = FilerAccess.MakeFolder("a.txt", "bb.txt", "c.txt")
        Dim other As String = FilerAccess.MakeFolder("a.txt", "bb.txt")
        ' bb.txt differs between the folders: 6 bytes here, 11 in other.
        File.WriteAllText(Path.Combine(other, "bb.txt"), "much longer")
        FilerAccess.Open(folder)
        App.Command("ChangeOppositeDirectory(""" & other & """)")
        ' Rows are picked by Tag; each run leaves only the marks asserted after it, clearing the
        ' previous ones.
        App.Command("CompareDialog", FilerAccess.Choose(Function(i) CInt(i.Tag) = 6))
        Assert.Equal(New String() {"c.txt"}, FilerAccess.Marked())
        App.Command("CompareDialog", FilerAccess.Choose(Function(i) CInt(i.Tag) = 5))
        Assert.Equal(New String() {"bb.txt"}, FilerAccess.Marked())
        App.Command("CompareDialog", FilerAccess.Choose(Function(i) CInt(i.Tag) = 1))
        Assert.Equal(New String() {"a.txt", "bb.txt"}, FilerAccess.Marked())
        App.Command("ClearAll")
    End Sub

    <Fact>
    Public Sub IncrementalSearchFindsNamesAndItsArrowKeysMoveBetweenMatches()
        Dim folder As String = FilerAccess.MakeFolder("qa.dat", "b.dat", "qc.dat", "qd.dat")
        FilerAccess.Open(folder)
        App.Command("Sort(1, False)")
        Dim seen As New List(Of String)
        App.Command("IncrementalSearchDialog",
                    Sub(form)
                        ' OnKeyDown is protected on Control, so it is invoked by reflection on the
                        ' dialog to play key presses.
                        Dim key As MethodInfo = GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance)
                        ' Typing "q" puts the cursor on the first match, qa.dat, skipping b.dat.
                        CType(FilerAccess.Member(form, "txtInput"), TextBox).Text = "q"
                        seen.Add(App.Script.Current.CurrentItem.FileName)
                        ' Down and Up step between matching names only: qc.dat, qd.dat, then back
                        ' to qc.dat.
                        key.Invoke(form, New Object() {New KeyEventArgs(Keys.Down)})
                        seen.Add(App.Script.Current.CurrentItem.FileName)
                        key.Invoke(form, New Object() {New KeyEventArgs(Keys.Down)})
                        seen.Add(App.Script.Current.CurrentItem.FileName)
                        key.Invoke(form, New Object() {New KeyEventArgs(Keys.Up)})
                        seen.Add(App.Script.Current.CurrentItem.FileName)
                        ' Space marks qc.dat and moves the cursor on to the next match, qd.dat, as
                        ' the assertions after the dialog show.
                        key.Invoke(form, New Object() {New KeyEventArgs(Keys.Space)})
                        form.Close()
                    End Sub)
        Assert.Equal(New String() {"qa.dat", "qc.dat", "qd.dat", "qc.dat"}, seen.ToArray)
        Assert.Equal(New String() {"qc.dat"}, FilerAccess.Marked())
        Assert.Equal("qd.dat", FilerAccess.CursorName())
        ' Marks stay on the pane after the test unless cleared.
        App.Command("ClearAll")
    End Sub
End Class

Public Class InputTests
    <Fact>
    Public Sub KeysFollowTheirModifiersAndTheFileTypeUnderTheCursor()
        Dim folder As String = FilerAccess.MakeFolder("sub/", "a.txt", "b.rtest", "c.txt")
        ' Opening "sub" first puts it in history, so Alt+Left has somewhere to go back to.
        FilerAccess.Open(Path.Combine(folder, "sub"))
        FilerAccess.Open(folder)
        App.Command("Sort(1, False)")
        App.Command("CursorTop")
        FilerAccess.Press(Keys.Down)
        ' Two Shift+Down presses from "sub" leave "sub", "a.txt" and "b.rtest" marked.
        FilerAccess.Press(Keys.Down Or Keys.Shift)
        FilerAccess.Press(Keys.Down Or Keys.Shift)
        Assert.Equal(New String() {"sub", "a.txt", "b.rtest"}, FilerAccess.Marked())
        ' Home clears the marks as well as moving to the top.
        FilerAccess.Press(Keys.Home)
        Assert.Empty(FilerAccess.Marked())
        ' Ctrl+A marks all four entries below "..".
        FilerAccess.Press(Keys.A Or Keys.Control)
        Assert.Equal(4, FilerAccess.Marked().Length)
        FilerAccess.Press(Keys.Home)
        ' Alt+Left and Alt+Right act as history back and forward.
        FilerAccess.Press(Keys.Left Or Keys.Alt)
        Assert.Equal(Path.Combine(folder, "sub"), App.Script.Current.Path)
        FilerAccess.Press(Keys.Right Or Keys.Alt)
        Assert.Equal(folder, App.Script.Current.Path)

        ' A file type's own binding wins over the key's binding for every other file.
        Dim files As Config = PluginApp.Config("RegisteredFiles")
        ' A new registered file type is added to shared config and removed in Finally.
        Dim rtest As Config = files.AddCategory("RegisteredFile", "@FirstItemValue")
        ' Common is found by name in the Filer's assembly so its CreateKeybindTable can be invoked
        ' by reflection.
        Dim common As Type = GetType(FilerScript).Assembly.GetType("Records.Filer.Common")
        Try
            rtest.Add("Type", "種類", "テスト")
            rtest.Add("FileName", "ファイル名", "*.rtest")
            Dim binds As Config = rtest.AddCategory("KeyBinds", "キー設定")
            binds.List = True
            ' Binds Space to SelectAll for files matching "*.rtest" only.
            PluginApp.Utils.AddKeyBind(binds, "Space", Nothing)("Normal").Value = "SelectAll"
            ' The key table is rebuilt so the new binding takes effect; Finally rebuilds it again
            ' after the type is removed.
            App.Run(Sub() common.GetMethod("CreateKeybindTable").Invoke(Nothing, Nothing))
            FilerAccess.MoveCursorTo("a.txt")
            ' On a.txt Space keeps its usual action, marking the file and moving down to b.rtest.
            FilerAccess.Press(Keys.Space)
            Assert.Equal(New String() {"a.txt"}, FilerAccess.Marked())
            Assert.Equal("b.rtest", FilerAccess.CursorName())
            ' On b.rtest the file type's binding runs instead, marking all four entries.
            FilerAccess.Press(Keys.Space)
            Assert.Equal(4, FilerAccess.Marked().Length)
        Finally
            ' Removing the type first means the rebuilt table no longer has its binding.
            rtest.Remove()
            App.Run(Sub() common.GetMethod("CreateKeybindTable").Invoke(Nothing, Nothing))
            App.Command("ClearAll")
        End Try
    End Sub

    <Fact>
    Public Sub DoubleClickMenuBarAndToolBarRunTheirCommands()
        Dim folder As String = FilerAccess.MakeFolder("sub/")
        FilerAccess.Open(folder)
        FilerAccess.MoveCursorTo("sub")
        Dim f As Records.Filer.Filer = FilerAccess.Filer
        ' The double-click handler is private, so it is invoked directly with the current pane as
        ' sender; it opens "sub" under the cursor.
        App.Run(Sub() GetType(Records.Filer.Filer).GetMethod("FileListBox_ItemDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, New Object() {App.Script.Current, EventArgs.Empty}))
        Assert.Equal(Path.Combine(folder, "sub"), App.Script.Current.Path)

        ' Tool strip items and menus are found by their caption text.
        Dim parent As ToolStripItem = App.Run(Function() f.ToolStripItems.Find(Function(b) b.Text = "親ディレクトリ"))
        App.Run(Sub() parent.PerformClick())
        Assert.Equal(folder, App.Script.Current.Path)

        Dim view As ToolStripMenuItem = App.Run(Function() f.MenuItems.Find(Function(m) m.Text = "表示(&V)"))
        Dim logmode As ToolStripItem = App.Run(Function() view.DropDownItems.Cast(Of ToolStripItem).First(Function(m) m.Text = "ログ表示切替"))
        ' Each click of the menu item toggles LogMode.
        App.Run(Sub() logmode.PerformClick())
        Assert.True(App.Run(Function() f.LogMode))
        App.Run(Sub() logmode.PerformClick())
        Assert.False(App.Run(Function() f.LogMode))
    End Sub
End Class

Public Class LogTests
    <Fact>
    Public Sub LogCommandsWriteToggleAndClearTheLog()
        Dim log As Log = App.Script.Log
        ' Clears first so the four lines written next are the only items.
        App.Command("ClearLog")
        App.Command("Print(""one"")")
        App.Command("Info(""two"")")
        App.Command("Warning(""three"")")
        App.Command("Error(""four"")")
        Assert.Equal(New String() {"one", "two", "three", "four"}, App.Run(Function() log.Items.ConvertAll(Function(i) i.Value).ToArray))
        ' Each of the four commands writes in a color of its own.
        Assert.Equal(4, App.Run(Function() log.Items.ConvertAll(Function(i) i.Color).Distinct.Count))

        Dim f As Records.Filer.Filer = FilerAccess.Filer
        ' The minus key turns log mode on.
        FilerAccess.Press(Keys.OemMinus)
        Assert.True(App.Run(Function() f.LogMode))
        ' In log mode the cursor keys move through the log, and only the log keys leave it.
        FilerAccess.Press(Keys.Home)
        ' Home then Down selects the log's second line, index 1.
        FilerAccess.Press(Keys.Down)
        Assert.Equal(1, App.Run(Function() log.SelectedIndex))
        ' Ctrl+Up leaves log mode and Ctrl+Down enters it again.
        FilerAccess.Press(Keys.Up Or Keys.Control)
        Assert.False(App.Run(Function() f.LogMode))
        FilerAccess.Press(Keys.Down Or Keys.Control)
        Assert.True(App.Run(Function() f.LogMode))
        App.Command("LogMode")
        Assert.False(App.Run(Function() f.LogMode))

        App.Command("ClearLog")
        Assert.Equal(0, App.Run(Function() log.Items.Count))

        ' A log command whose macro fails (nothing selected in an empty folder) still lets the
        ' next command's <I> ask for its text.
        FilerAccess.Open(FilerAccess.MakeFolder())
        ' The command's failure reaches the test wrapped, with the PluginException as inner
        ' exception.
        Assert.IsType(Of PluginException)(Record.Exception(Sub() App.Command("Print(""<M>"")")).InnerException)
        ' The <I> prompt is answered by typing a command into txtInput and pressing btn1; that
        ' command then logs "asked".
        App.Command("CommandDirect(""<I>"")", Sub(form)
                                                 form.Controls.Find("txtInput", True)(0).Text = "Print(""asked"")"
                                                 CType(form.Controls.Find("btn1", True)(0), Button).PerformClick()
                                             End Sub)
        Assert.Equal("asked", App.Run(Function() log.Items.Last.Value))
    End Sub
End Class

Public Class LayoutTests
    <Fact>
    Public Sub SortDialogThumbnailsAndPaneWidthsChangeTheLayout()
        Dim folder As String = FilerAccess.MakeFolder("b.txt", "aaaa.txt")
        FilerAccess.Open(folder)
        App.Command("Sort(1, False)")
        App.Command("SortDialog", Sub(form)
                                      ' Picks size order, reversed, through the dialog's designer
                                      ' controls and OK.
                                      CType(FilerAccess.Member(form, "rdoLength"), RadioButton).Checked = True
                                      CType(FilerAccess.Member(form, "chkReverse"), CheckBox).Checked = True
                                      FilerAccess.Click(form, "btnOK")
                                  End Sub)
        ' Reversed size puts aaaa.txt (8 bytes) ahead of b.txt (5).
        Assert.Equal(FileItemsSortType.Length, App.Script.Current.SortType)
        Assert.Equal(New String() {"..", "aaaa.txt", "b.txt"}, FilerAccess.Names())
        App.Command("Sort(2, False)")

        ' Column 0 width follows the icon size: the configured thumbnail size in thumbnail mode,
        ' 16 otherwise.
        Dim icon As Func(Of Integer) = Function() App.Script.Current.Columns(0).Width
        App.Command("ThumbnailMode")
        Assert.True(App.Script.Current.ThumbnailMode)
        ' Config values are read as strings or objects, so CInt converts before comparing with the
        ' width.
        Assert.Equal(CInt(PluginApp.Config("Icon/ThumbnailSize").Value), App.Run(icon))
        App.Command("ThumbnailMode")
        Assert.False(App.Script.Current.ThumbnailMode)
        Assert.Equal(16, App.Run(icon))

        Dim f As Records.Filer.Filer = FilerAccess.Filer
        Dim filLeft As Control = FilerAccess.Member(f, "filLeft")
        Dim filRight As Control = FilerAccess.Member(f, "filRight")
        ' The first call widens the left pane past twice the right; a second call returns both to
        ' within 20 pixels of each other.
        App.Command("MaximizeLeft")
        Assert.True(App.Run(Function() filLeft.Width > filRight.Width * 2))
        ' Calling it again undoes the maximize.
        App.Command("MaximizeLeft")
        Assert.True(App.Run(Function() Math.Abs(filLeft.Width - filRight.Width) < 20))
        App.Command("MaximizeRight")
        Assert.True(App.Run(Function() filRight.Width > filLeft.Width * 2))
        App.Command("MaximizeRight")
        Assert.True(App.Run(Function() Math.Abs(filLeft.Width - filRight.Width) < 20))
    End Sub

    <Fact>
    Public Sub ColumnWidthsAreSavedAndReset()
        App.Start()
        ' The fourth column's config entry, matching Columns(3) of the panes.
        Dim size As Config = PluginApp.Config("View/Columns").Items(3)("Width")
        Dim saved As Object = size.Value
        Try
            App.Run(Sub() App.Script.Current.Columns(3).Width = 77)
            ' Copies the live width 77 into config.
            App.Command("SaveColumns")
            Assert.Equal(77, CInt(size.Value))
            size.Value = 66
            ' Applies the config width 66 to both panes, not just the current one.
            App.Command("ResetColumns")
            Assert.Equal(66, App.Run(Function() App.Script.Current.Columns(3).Width))
            Assert.Equal(66, App.Run(Function() App.Script.Opposite.Columns(3).Width))
        Finally
            ' The config value and the panes' widths are restored even when an assertion fails.
            size.Value = saved
            App.Command("ResetColumns")
        End Try
    End Sub

    <Fact>
    Public Sub NewFilerOpensATabThatQuitCloses()
        Dim folder As String = FilerAccess.MakeFolder("a.txt")
        Dim other As String = FilerAccess.MakeFolder("b.txt")
        Dim first As Records.Filer.Filer = FilerAccess.Filer
        ' Each Filer tab is one of PluginApp.Controls; NewFiler adds one and Quit removes it.
        Dim count As Integer = PluginApp.Controls.Count
        ' The two folders become the new tab's left and right panes.
        App.Command("NewFiler(""" & folder & """, """ & other & """)")
        Assert.Equal(count + 1, PluginApp.Controls.Count)
        Dim second As Records.Filer.Filer = FilerAccess.Filer
        Assert.NotSame(first, second)
        Assert.Equal(folder, CType(FilerAccess.Member(second, "filLeft"), FileListBox).Path)
        Assert.Equal(other, CType(FilerAccess.Member(second, "filRight"), FileListBox).Path)

        ' Quit asks for confirmation, answered Yes.
        App.Command("Quit", Sub(form)
                                CType(form, MessageForm).Result = MessageResult.Yes
                                form.Close()
                            End Sub)
        Assert.Equal(count, PluginApp.Controls.Count)
        Assert.Same(first, FilerAccess.Filer)
        ' The closed tab's lists no longer hear from the icon loader they shared.
        Dim loader As Object = GetType(FilerScript).Assembly.GetType("Records.Filer.Common").GetField("MyIconLoader").GetValue(Nothing)
        ' Member reads the event's backing field by name; each handler's Target is a list control
        ' of some tab.
        Dim listeners As [Delegate] = FilerAccess.Member(loader, "LoadIconEvent")
        Assert.True(Array.TrueForAll(listeners.GetInvocationList, Function(d) Not CType(d.Target, Control).IsDisposed))
    End Sub
End Class

Public Class ApplicationCommandTests
    <Fact>
    Public Sub ClearCacheEmptiesTheTemporaryFolder()
        ' A folder holding one subfolder and one file becomes the temporary folder.
        Dim temp As String = FilerAccess.MakeFolder("old/", "keep.txt")
        App.Start()
        Dim saved As String = PluginApp.VFS.TempPath
        ' The temp path is swapped for the test and restored in Finally, even if the command
        ' fails.
        PluginApp.VFS.TempPath = temp
        Try
            App.Command("ClearCache")
        Finally
            PluginApp.VFS.TempPath = saved
        End Try
        ' ClearCache removes the subfolder "old" but leaves the top-level file keep.txt.
        Assert.False(Directory.Exists(Path.Combine(temp, "old")))
        Assert.True(File.Exists(Path.Combine(temp, "keep.txt")))
    End Sub
End Class
