Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Records.RecordsLib
Imports Records.Filer

''' <summary>
''' The Filer's file operations (copy, move, delete, trash, rename, create, tasks) as their keys
''' run them, on folders the tests make: the current pane shows one, the opposite pane another.
''' </summary>
Public Class FileOperationTests
    Private _Src As String = App.MakeFolder()
    Private _Dst As String = App.MakeFolder()

    Public Sub New()
        App.Command("ChangeDirectory(""" & _Src & """)")
        App.Command("ChangeOppositeDirectory(""" & _Dst & """)")
    End Sub

    ''' <summary>Writes files (text = name) under folder and lists both panes again.</summary>
    Private Shared Sub Make(ByVal folder As String, ByVal ParamArray names As String())
        ' Each file's text is its own relative name, so later asserts can tell which source a copy
        ' came from. The parent folders are created first, so a name like "sub/c.txt" also makes
        ' sub.
        For Each name As String In names
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(folder, name)))
            File.WriteAllText(Path.Combine(folder, name), name)
        Next
        ' Reload, switch panes, reload, switch back: each pane is listed again, and the pane that
        ' was active stays active, so new files can be marked with SelectMask.
        For Each pane As String In {"Reload", "CursorOpposite", "Reload", "CursorOpposite"}
            App.Command(pane)
        Next
    End Sub

    Private Shared Function Names(ByVal folder As String) As String()
        ' Returns bare names sorted ordinally, so upper case sorts before lower case: "B.TXT"
        ' comes before "z.txt". An empty folder gives an empty array.
        Return Directory.GetFileSystemEntries(folder).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray()
    End Function

    Private Shared ReadOnly Property Tasks As FilerThreadCollection
        Get
            ' Reads the shared field MyThreads of Records.Filer.Common through reflection. It is
            ' the list of running tasks, and RunTask waits until it is empty.
            Return CType(GetType(FilerScript).Assembly.GetType("Records.Filer.Common").GetField("MyThreads").GetValue(Nothing), FilerThreadCollection)
        End Get
    End Property

    ''' <summary>A control or menu item of a dialog, by its field name.</summary>
    Private Shared Function Part(ByVal form As Form, ByVal name As String) As Object
        ' Public and non-public instance members are both searched, so a form's private control
        ' fields can be reached.
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim p As PropertyInfo = form.GetType().GetProperty(name, flags)
        If p IsNot Nothing Then Return p.GetValue(form)
        ' When neither a property nor a field has the name, GetField returns Nothing and GetValue
        ' throws, so a misspelled part name stops the test.
        Return form.GetType().GetField(name, flags).GetValue(form)
    End Function

    ''' <summary>
    ''' Answers a dialog step by step: "name=text" types into a box, "name" ticks a radio button or
    ''' check box, or clicks a button or menu item.
    ''' </summary>
    Private Shared Function Answer(ByVal ParamArray steps As String()) As Action(Of Form)
        Return Sub(form)
                   For Each s As String In steps
                       ' The part before the first "=" names the member. Steps run in the order
                       ' given, so a radio button or check box must be ticked before the button
                       ' that confirms it.
                       Dim target As Object = Part(form, s.Split("="c)(0))
                       If s.Contains("=") Then
                           ' Only the text after the first "=" is typed, so the value may itself
                           ' contain "=". Text, Checked and PerformClick are resolved at run time
                           ' because target is an Object.
                           target.Text = s.Substring(s.IndexOf("="c) + 1)
                       ElseIf TypeOf target Is RadioButton OrElse TypeOf target Is CheckBox Then
                           ' A step only ticks. It can never clear a box or radio button.
                           target.Checked = True
                       Else
                           target.PerformClick()
                       End If
                   Next
               End Sub
    End Function

    ''' <summary>
    ''' btn1 is the button that accepts a confirmation. The Kill test answers btn2 to keep a file.
    ''' </summary>
    Private Shared ReadOnly Yes As Action(Of Form) = Answer("btn1")

    ''' <summary>
    ''' Runs a command that starts a task and hands each modal window, opened by the command or by
    ''' the task's thread through DialogManager, to answer until the task has ended. Returns the
    ''' windows answered.
    ''' </summary>
    Private Shared Function RunTask(ByVal command As String, ByVal answer As Action(Of Form)) As List(Of Form)
        ' Collects the window the command hands over and every window found by polling. The
        ' polling also uses it to skip windows it has already answered, so none is answered twice.
        Dim answered As New List(Of Form)
        ' Windows opened while the command itself runs reach this callback.
        App.Command(command, Sub(form)
                                 answered.Add(form)
                                 answer(form)
                             End Sub)
        ' Polls for at most 30 seconds. If a task is still listed after that, Assert.Empty below
        ' fails the test instead of leaving it hanging.
        Dim deadline As Date = Now.AddSeconds(30)
        While Tasks.Count > 0 AndAlso Now < deadline
            App.Run(Sub()
                        ' Each pass takes at most one window: a visible modal form, other than the
                        ' main form, that has not been answered yet. Dialogs that the task's
                        ' thread opens after the command has returned show up here.
                        Dim shown As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault( _
                            Function(f) f IsNot PluginApp.Form AndAlso f.Modal AndAlso f.Visible AndAlso Not answered.Contains(f))
                        If shown Is Nothing Then Return
                        answered.Add(shown)
                        answer(shown)
                    End Sub)
            ' The pause lets the task's thread move on and open its next dialog between polls.
            Thread.Sleep(50)
        End While
        Assert.Empty(Tasks)
        Return answered
    End Function

    ''' <summary>Marks a.txt, b.txt and sub in the current pane; a.txt is in the opposite one.</summary>
    Private Sub MarkWithConflict()
        ' _Src gets a.txt, b.txt and sub/c.txt, and _Dst gets its own a.txt holding "old". Copying
        ' the three items therefore conflicts only on a.txt.
        Make(_Src, "a.txt", "b.txt", "sub/c.txt")
        File.WriteAllText(Path.Combine(_Dst, "a.txt"), "old")
        ' The upper-case mask marks the lower-case files, so the match ignores case.
        App.Command("SelectMask(""A.TXT,B.TXT,SUB"")")
    End Sub

    <Fact>
    Public Sub CopyRunsAsATaskAndAsksAboutAConflictFromItsThread()
        MarkWithConflict()
        ' Overwrite is ticked before OK. This answer is given to every window, so any unexpected
        ' extra dialog would show up in asked.
        Dim asked As List(Of Form) = RunTask("Copy", Answer("rdoOverWrite", "btnOK"))
        ' Exactly one window was answered, and it was for a.txt. So Copy asked nothing before
        ' starting, and neither b.txt nor sub raised a question.
        Assert.Equal({"a.txt"}, asked.Select(Function(f) CType(f, frmCopyOption).Item.FileName))
        ' The text is "a.txt" rather than "old", so the overwrite happened.
        Assert.Equal("a.txt", File.ReadAllText(Path.Combine(_Dst, "a.txt")))
        Assert.Equal("sub/c.txt", File.ReadAllText(Path.Combine(_Dst, "sub/c.txt")))
        Assert.Equal({"a.txt", "b.txt", "sub"}, Names(_Dst))
        ' A copy leaves the source untouched.
        Assert.Equal({"a.txt", "b.txt", "sub"}, Names(_Src))
    End Sub

    <Fact>
    Public Sub CopyGivesEachCopiedFolderTheDateOfItsSource()
        Make(_Src, "top/sub/c.txt")
        ' The folder dates are set after Make, because writing c.txt changes the folders' write
        ' times.
        Directory.SetLastWriteTime(Path.Combine(_Src, "top/sub"), New Date(2020, 1, 2))
        Directory.SetLastWriteTime(Path.Combine(_Src, "top"), New Date(2021, 3, 4))
        ' The CopyDate option is switched on only for this copy. Finally turns it off again even
        ' if the copy fails, so later tests run without it.
        Dim copyDate As Config = PluginApp.Plugins.FindPlugin("Filer").Config("FileOperation/CopyDate")
        copyDate.Value = True
        Try
            App.Command("SelectMask(""TOP"")")
            RunTask("Copy", Yes)
        Finally
            copyDate.Value = False
        End Try
        ' The inner folder keeps its own date as well as the top one, so the date is applied to
        ' each copied folder.
        Assert.Equal(New Date(2020, 1, 2), Directory.GetLastWriteTime(Path.Combine(_Dst, "top/sub")))
        Assert.Equal(New Date(2021, 3, 4), Directory.GetLastWriteTime(Path.Combine(_Dst, "top")))
    End Sub

    <Fact>
    Public Sub CopyConflictRulesNewestForAllRenameAndSkip()
        Make(_Dst, "new.txt", "old.txt", "r.txt", "s.txt")
        Make(_Src, "new.txt", "old.txt", "r.txt", "s.txt")
        ' old.txt and s.txt in _Dst are overwritten with "kept", so an asserted "kept" shows that
        ' file was not replaced.
        File.WriteAllText(Path.Combine(_Dst, "old.txt"), "kept")
        File.WriteAllText(Path.Combine(_Dst, "s.txt"), "kept")
        ' The dates are set so that new.txt's source is a day newer than its destination, and
        ' old.txt's source is a day older than its destination.
        File.SetLastWriteTime(Path.Combine(_Dst, "new.txt"), Now.AddDays(-1))
        File.SetLastWriteTime(Path.Combine(_Src, "old.txt"), Now.AddDays(-1))

        ' Newest with "all" answers every later conflict: only a newer source is copied.
        App.Command("SelectMask(""NEW.TXT,OLD.TXT"")")
        ' One dialog answers both conflicts. Assert.Single shows that chkAll carried the Newest
        ' choice over to the second file.
        Assert.Single(RunTask("Copy", Answer("rdoNewest", "chkAll", "btnOK")))
        Assert.Equal("new.txt", File.ReadAllText(Path.Combine(_Dst, "new.txt")))
        ' old.txt is not copied because its source is older.
        Assert.Equal("kept", File.ReadAllText(Path.Combine(_Dst, "old.txt")))

        App.Command("SelectMask(""R.TXT"")")
        ' The source is written under the typed name r2.txt, and the existing r.txt stays.
        RunTask("Copy", Answer("rdoRename", "txtNewFileName=r2.txt", "btnOK"))
        Assert.Equal("r.txt", File.ReadAllText(Path.Combine(_Dst, "r2.txt")))

        App.Command("SelectMask(""S.TXT"")")
        RunTask("Copy", Answer("rdoSkip", "btnOK"))
        Assert.Equal("kept", File.ReadAllText(Path.Combine(_Dst, "s.txt")))
    End Sub

    <Fact>
    Public Sub CopyConflictRenameToTheSameNameSaysSoAndKeepsTheDialog()
        Make(_Dst, "r.txt")
        Make(_Src, "r.txt")
        App.Command("SelectMask(""R.TXT"")")
        Dim message As String = Nothing
        ' The callback receives both the conflict dialog and the message box. The message is
        ' recorded and its box closed. The answer steps then go on to pick Skip in the conflict
        ' dialog, which is still open.
        RunTask("Copy", Sub(form)
                            If TypeOf form Is MessageForm Then
                                message = CType(form, MessageForm).Message
                                form.Close()
                            Else
                                ' Answered later, so that this loop is free to answer the message.
                                form.BeginInvoke(Answer("rdoRename", "txtNewFileName=r.txt", "btnOK", "rdoSkip", "btnOK"), form)
                            End If
                        End Sub)
        ' The message names the file that already exists.
        Assert.Equal("同じ名前のファイルがあります。r.txt", message)
        ' After the refused rename and the skip, nothing new was written.
        Assert.Equal({"r.txt"}, Names(_Dst))
    End Sub

    <Fact>
    Public Sub NoveMovesTheMarkedItemsAfterAsking()
        Make(_Src, "a.txt", "sub/c.txt")
        App.Command("SelectMask(""A.TXT,SUB"")")
        ' Yes confirms the move. The empty source afterwards shows that the file and the folder
        ' were moved, not copied.
        RunTask("Nove", Yes)
        Assert.Equal("a.txt", File.ReadAllText(Path.Combine(_Dst, "a.txt")))
        Assert.True(File.Exists(Path.Combine(_Dst, "sub/c.txt")))
        Assert.Empty(Names(_Src))
    End Sub

    <Fact>
    Public Sub CopyAndMoveWithSourceAndDestination()
        Make(_Src, "a.txt", "b.txt")
        ' Copy and Move given two full paths finish within the command: the results are checked
        ' right away, without RunTask. The target names differ from the sources, so the items are
        ' renamed on the way.
        App.Command("Copy(""" & Path.Combine(_Src, "a.txt") & """,""" & Path.Combine(_Dst, "c.txt") & """)")
        App.Command("Move(""" & Path.Combine(_Src, "b.txt") & """,""" & Path.Combine(_Dst, "d.txt") & """)")
        Assert.Equal("a.txt", File.ReadAllText(Path.Combine(_Dst, "c.txt")))
        Assert.Equal("b.txt", File.ReadAllText(Path.Combine(_Dst, "d.txt")))
        Assert.Equal({"a.txt"}, Names(_Src))
    End Sub

    <Fact>
    Public Sub ClipCopyAndClipCutPasteIntoTheCurrentPane()
        Make(_Src, "a.txt", "b.txt")
        App.Command("SelectMask(""A.TXT"")")
        App.Command("ClipCopy")
        ' Switching to the opposite pane makes _Dst current, and ClipPaste pastes into the current
        ' pane.
        App.Command("CursorOpposite")
        RunTask("ClipPaste", Yes)
        App.Command("CursorOpposite")
        App.Command("SelectMask(""B.TXT"")")
        ' After the paste, b.txt is gone from _Src while a.txt stays, which tells cut apart from
        ' copy.
        App.Command("ClipCut")
        App.Command("CursorOpposite")
        RunTask("ClipPaste", Yes)
        Assert.Equal({"a.txt", "b.txt"}, Names(_Dst))
        Assert.Equal({"a.txt"}, Names(_Src))
    End Sub

    <Fact>
    Public Sub KillAsksFirstAndAgainForAProtectedFile()
        ' A name starting with "." is hidden here; that file is kept: "No" to its question.
        Make(_Src, "a.txt", ".hidden", "sub/c.txt")
        App.Command("SelectMask(""A.TXT,.HIDDEN,SUB"")")
        ' Each question's lblMessage is read. The one containing the hidden-file marker text is
        ' declined with btn2, and every other one is accepted with btn1.
        Dim questions As List(Of Form) = RunTask("Kill", Sub(form) Answer(If(CType(Part(form, "lblMessage"), Label).Text.Contains("隠し"), "btn2", "btn1"))(form))
        ' Two questions: the first confirmation, and a second one for .hidden.
        Assert.Equal(2, questions.Count)
        Assert.Equal({".hidden"}, Names(_Src))
    End Sub

    <Fact>
    Public Sub DeleteMaskDeletesTheMatchingFiles()
        Make(_Src, "a.bak", "b.bak", "c.txt")
        ' DeleteMask picks the files by pattern, without marking, and still asks before deleting.
        RunTask("DeleteMask(""*.bak"")", Yes)
        Assert.Equal({"c.txt"}, Names(_Src))
    End Sub

    <Fact>
    Public Sub SendToRecycledMovesItemsToTheTrash()
        Dim data As String = App.MakeFolder()
        ' The trash is placed under XDG_DATA_HOME, so pointing it at a test folder keeps the
        ' user's trash out of the test. Finally clears the variable again.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", data)
        Try
            Make(_Src, "a.txt", "sub/c.txt")
            App.Command("SelectMask(""A.TXT,SUB"")")
            RunTask("SendToRecycled", Yes)
        Finally
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Nothing)
        End Try
        Assert.Empty(Names(_Src))
        ' Items land under Trash/files with their folder structure, following the freedesktop
        ' trash layout.
        Assert.Equal("a.txt", File.ReadAllText(Path.Combine(data, "Trash/files/a.txt")))
        Assert.Equal("sub/c.txt", File.ReadAllText(Path.Combine(data, "Trash/files/sub/c.txt")))
        ' The matching .trashinfo records the item's original full path on a Path= line ending in
        ' a line feed.
        Assert.Contains("Path=" & Path.Combine(_Src, "sub") & vbLf, File.ReadAllText(Path.Combine(data, "Trash/info/sub.trashinfo")))
    End Sub

    <Fact>
    Public Sub RenameDialogRenamesOneItemAndChangesTheCaseOfSeveral()
        Make(_Src, "a.txt", "b.txt", "c.txt")
        ' Nothing is marked, so RenameDialog acts on the item under the cursor.
        App.Command("SetCursorPosition(""a.txt"")")
        App.Command("RenameDialog", Answer("txtNewFileName=z.txt", "btnOK"))
        App.Command("SelectMask(""B.TXT,C.TXT"")")
        ' With two items marked, the upper-case menu item changes both names, and OK applies it.
        App.Command("RenameDialog", Answer("mniFileName_Upper", "btnOK"))
        Assert.Equal({"B.TXT", "C.TXT", "z.txt"}, Names(_Src))
    End Sub

    <Fact>
    Public Sub RenameGivesTheItemTheNewName()
        File.WriteAllText(Path.Combine(_Src, "a.txt"), "")
        ' The second argument is a bare name, so the item stays in its folder.
        App.Command("Rename(""" & Path.Combine(_Src, "a.txt") & """,""b.txt"")")
        Assert.Equal({"b.txt"}, Names(_Src))
    End Sub

    <Fact>
    Public Sub RenameSequenceDialogNumbersFromTheStartByTheStep()
        Make(_Src, "a.txt", "b.txt", "c.txt")
        App.Command("SelectMask(""*.TXT"")")
        ' Numbering starts at 8 and steps by 3: a→008, b→011, c→014. The results show that <F:r>
        ' gives the name without its extension and <F:e> the extension with its dot. rdoExtUpper
        ' turns ".txt" into ".TXT".
        App.Command("RenameSequenceDialog", Answer("cboFileName=<F:r>-<No:000><F:e>", "txtStartNum=8", "txtAddNum=3", "rdoExtUpper", "btnOK"))
        Assert.Equal({"a-008.TXT", "b-011.TXT", "c-014.TXT"}, Names(_Src))
    End Sub

    <Fact>
    Public Sub MakeDirectoryDialogAndMakeDirectory()
        Make(_Src, "a.txt")
        App.Command("SetCursorPosition(""a.txt"")")
        ' The result is a folder "a" in _Dst. <O> thus leads to the opposite pane's folder, and
        ' <F:r> to the cursor item's name without its extension.
        App.Command("MakeDirectory(""<O><F:r>"")")
        Assert.Equal({"a"}, Names(_Dst))
        ' The dialog creates "new" in the current pane. The last assert shows that the pane then
        ' enters it.
        App.Command("MakeDirectoryDialog", Answer("txtInput=new", "btn1"))
        Assert.Equal({"a.txt", "new"}, Names(_Src))
        ' The pane path carries a trailing "/", which is trimmed before comparing.
        Assert.Equal(Path.Combine(_Src, "new"), App.Script.Current.Path.TrimEnd("/"c))
    End Sub

    <Fact>
    Public Sub CreateFileDialogCopiesTheChosenTemplate()
        ' Takes the first file in the Template folder beside the binaries. The test needs at least
        ' one to exist.
        Dim template As String = Directory.GetFiles(Path.Combine(App.BinPath, "Template"))(0)
        App.Command("CreateFileDialog", Answer("txtFileName=memo.txt", "cmbTemplate=" & Path.GetFileName(template), "btnOK"))
        Assert.Equal(File.ReadAllText(template), File.ReadAllText(Path.Combine(_Src, "memo.txt")))
    End Sub

    <Fact>
    Public Sub CreateShortcutMakesALinkInTheOppositePaneThatLeadsBack()
        Make(_Src, "a.txt")
        App.Command("SetCursorPosition(""a.txt"")")
        App.Command("CreateShortcut")
        ' Read back as Open does with a .lnk file.
        Dim link As Object = CreateObject("WScript.Shell").CreateShortcut(Path.Combine(_Dst, "a.lnk"))
        ' The link takes the item's name without its extension plus ".lnk", and leads back to the
        ' full source path.
        Assert.Equal(Path.Combine(_Src, "a.txt"), link.TargetPath)
    End Sub

    ''' <summary>
    ''' Opens the task manager, clicks button and closes it. Returns the first row's task and
    ''' state before the click and its state after.
    ''' </summary>
    Private Shared Function Manage(ByVal button As String) As String
        Dim row As String = ""
        App.Command("TaskManagerDialog", Sub(form)
                                             ' Other windows that reach the callback are ignored.
                                             If Not TypeOf form Is frmTaskManager Then Return
                                             Dim list As ListView = CType(Part(form, "lsvThread"), ListView)
                                             ' The first row's text is the task's name, and
                                             ' SubItems(2) is its state column. The click's effect
                                             ' is read from the same row.
                                             row = list.Items(0).Text & " " & list.Items(0).SubItems(2).Text
                                             Answer(button)(form)
                                             ' The state after the click is added behind an arrow
                                             ' only while a row is still listed.
                                             If list.Items.Count > 0 Then row &= "→" & list.Items(0).SubItems(2).Text
                                             Answer("btnCancel")(form)
                                         End Sub)
        Return row
    End Function

    ''' <summary>Waits for the copy of a.txt to ask about the conflict, and skips it after act.</summary>
    Private Shared Sub SkipConflict(ByVal act As Action)
        Dim form As Form = Nothing
        ' Polls up to 601 times at 50 ms, about 30 seconds, for the copy's conflict dialog. act
        ' then runs while the task is held in that dialog, and Skip releases it afterwards.
        For i As Integer = 0 To 600
            Thread.Sleep(50)
            form = App.Run(Function() Application.OpenForms.OfType(Of frmCopyOption)().FirstOrDefault())
            If form IsNot Nothing Then Exit For
        Next
        Assert.NotNull(form)
        act()
        App.Run(Sub() Answer("rdoSkip", "btnOK")(form))
    End Sub

    <Fact>
    Public Sub TaskManagerSuspendsResumesAndStopsARunningCopy()
        ' The copy handles a.txt before b.txt, so b.txt appearing in _Dst shows that the task went
        ' on past the conflict.
        Dim b As String = Path.Combine(_Dst, "b.txt")
        ' Each copy waits in the conflict dialog for a.txt while the task manager acts on it.
        For Each button As String In {"btnSuspend", "btnStop"}
            ' Each round sets up the conflict again, because the previous round copied a.txt over.
            MarkWithConflict()
            ' Copy is run without RunTask, so control returns while the task waits in its dialog.
            App.Command("Copy")
            Dim row As String = ""
            SkipConflict(Sub() row = Manage(button))
            If button = "btnSuspend" Then
                Assert.Equal("コピー 実行中→中断", row)
                ' Even after its dialog is answered, the suspended copy has not reached b.txt half
                ' a second later.
                Thread.Sleep(500)
                Assert.False(File.Exists(b))
                Assert.StartsWith("コピー 中断", Manage("btnResume"))
                ' Nop only lets RunTask wait until the resumed task has ended.
                RunTask("Nop", Yes)
                Assert.True(File.Exists(b))
                ' b.txt is removed so the stop round can check its absence.
                File.Delete(b)
            Else
                Assert.Equal("コピー 実行中→中止", row)
                RunTask("Nop", Yes)
                ' The stopped copy never reaches b.txt.
                Assert.False(File.Exists(b))
            End If
        Next
    End Sub

    <Fact>
    Public Sub StopAndAbortOfATaskStartedWithoutAThreadDoNotFail()
        MarkWithConflict()
        ' The copy task is built directly on the Filer, rather than started by a command.
        Dim task As New FilerScriptCopy(App.Script.Filer)
        ' The task runs on this thread; it is stopped while it asks about a.txt.
        Dim answering As New Thread(Sub() SkipConflict(AddressOf task.Stop))
        ' Start(False) blocks this thread, so the conflict dialog has to be found and answered
        ' from the second thread.
        answering.Start()
        task.Start(False)
        answering.Join()
        ' Abort is called after the task has already stopped and returned.
        task.Abort()
        Assert.False(File.Exists(Path.Combine(_Dst, "b.txt")))
        ' The log's items are read through App.Run.
        Dim log As List(Of String) = App.Run(Function() App.Script.Log.Items.Select(Function(i) i.Value).ToList())
        Assert.Equal("コピー中止", log.Last())
        ' None of the last three log lines is an error line.
        Assert.DoesNotContain(log.Skip(log.Count - 3), Function(l) l.StartsWith("エラー"))
    End Sub
End Class
