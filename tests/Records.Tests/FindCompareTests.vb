Imports System.Linq
Imports System.Text
Imports System.Windows.Forms
Imports Records.RecordsLib
Imports Records.Filer

''' <summary>
''' Find files, directory compare, mirroring and directory size, run as the Filer's key bindings
''' run them.
''' </summary>
Public Class FindCompareTests
    ''' <summary>
    ''' Write gives every file this fixed time, so only dates that are set explicitly differ between
    ''' files.
    ''' </summary>
    Private Shared ReadOnly Day As New Date(2020, 9, 13, 12, 0, 0)

    ''' <summary>Runs a command and waits for the background job it starts.</summary>
    Private Shared Sub RunJob(ByVal text As String, Optional ByVal answer As Action(Of Form) = Nothing)
        ' The answer callback is passed on only when one is given.
        If answer Is Nothing Then App.Command(text) Else App.Command(text, answer)
        ' Same task list that RunTask watches. It is polled up to 301 times at 100 ms. After that
        ' the method returns without failing and without answering dialogs.
        Dim jobs As IList = CType(GetType(FilerScript).Assembly.GetType("Records.Filer.Common").GetField("MyThreads").GetValue(Nothing), IList)
        For i As Integer = 0 To 300
            If jobs.Count = 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' Lets the UI handle pending events before the asserts read the pane and the log.
        App.Run(Sub() Application.DoEvents())
    End Sub

    ''' <summary>The current pane's entries but "..", as name → Information column.</summary>
    Private Shared Function Listing() As Dictionary(Of String, String)
        Return App.Run(Function()
                           Dim d As New Dictionary(Of String, String)
                           For Each f As FileItem In App.Script.Current.Items
                               ' ".." is skipped. A duplicate name keeps the last item's value.
                               If Not f.IsParent Then d(f.FileName) = f.Infomation
                           Next
                           Return d
                       End Function)
    End Function

    Private Shared Function Names(ByVal text As String) As String
        ' The pane goes back to its own path before the command runs. The hit names come back
        ' sorted ignoring case and joined with commas, or "" when nothing is listed.
        App.Command("ChangeDirectory(""" & App.Script.Current.Path & """)")
        RunJob(text)
        Dim list As New List(Of String)(Listing().Keys)
        list.Sort(StringComparer.OrdinalIgnoreCase)
        Return String.Join(",", list)
    End Function

    Private Shared Function FindLog(ByVal c As Control) As Log
        ' Depth-first search through the child controls. Returns the first Log found, or Nothing.
        If TypeOf c Is Log Then Return CType(c, Log)
        For Each child As Control In c.Controls
            Dim found As Log = FindLog(child)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Private Shared Function LogItems() As List(Of HistoryItem)
        Return App.Run(Function() New List(Of HistoryItem)(FindLog(App.Script.Filer).Items))
    End Function

    ''' <summary>The last log line that starts with prefix.</summary>
    Private Shared Function LastLog(ByVal prefix As String) As String
        ' FindLast returns the most recent match. When no line matches it returns Nothing, and
        ' reading Value throws.
        Return LogItems().FindLast(Function(h) h.Value.StartsWith(prefix)).Value
    End Function

    Private Shared Sub Write(ByVal path As String, ByVal text As String, Optional ByVal enc As Encoding = Nothing)
        Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        ' Without an encoding, the file is written as UTF-8 without a byte order mark.
        File.WriteAllText(path, text, If(enc, New UTF8Encoding(False)))
        ' The time is set after the write, because writing sets it to the current time.
        File.SetLastWriteTime(path, Day)
    End Sub

    ''' <summary>A new folder with the files (name, text pairs), shown in the current pane.</summary>
    Private Shared Function ShowFiles(ByVal ParamArray nameAndText As String()) As String
        Dim folder As String = App.MakeFolder()
        ' Reads names and texts in pairs. An odd count makes nameAndText(i + 1) throw.
        For i As Integer = 0 To nameAndText.Length - 1 Step 2
            Write(Path.Combine(folder, nameAndText(i)), nameAndText(i + 1))
        Next
        App.Command("ChangeDirectory(""" & folder & """)")
        Return folder
    End Function

    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        ' Searches every nested control and throws when the name is not found.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub FindFileDialogListsHitsInThePaneAndLogsLinesOfEachEncoding()
        Dim folder As String = App.MakeFolder()
        Dim text As String = "日本語のテキスト" & vbCrLf & "last line" & vbCrLf
        ' The same text is written in four encodings. note.tmp has the same text but fails the
        ' *.txt name pattern.
        Write(Path.Combine(folder, "sjis.txt"), text, Encoding.GetEncoding(932))
        Write(Path.Combine(folder, "euc.txt"), text, Encoding.GetEncoding(51932))
        ' utf8.txt sits in sub, so the hit comes from a recursive search.
        Write(Path.Combine(folder, "sub", "utf8.txt"), text)
        Write(Path.Combine(folder, "utf16.txt"), text, Encoding.Unicode)
        Write(Path.Combine(folder, "note.tmp"), text)
        App.Command("ChangeDirectory(""" & folder & """)")

        RunJob("FindFileDialog", Sub(form)
                                     Find(Of ComboBox)(form, "cboFileName").Text = "*.txt"
                                     ' The keyword is written in characters of a different width
                                     ' than the file text. The hits show that the search matches
                                     ' across that width.
                                     Find(Of TextBox)(form, "txtKeyword").Text = "ﾃｷｽﾄ"
                                     Find(Of ComboBox)(form, "cboExtractCondition").SelectedIndex = 2
                                     Find(Of Button)(form, "btnSearch").PerformClick()
                                 End Sub)

        Assert.True(App.Script.Current.IsFindResult)
        Dim found As Dictionary(Of String, String) = Listing()
        ' Four hits: note.tmp is left out by the name pattern.
        Assert.Equal(New String() {"euc.txt", "sjis.txt", "utf16.txt", "utf8.txt"}, found.Keys.OrderBy(Function(k) k).ToArray())
        ' A hit's Information column holds its folder relative to the searched one.
        Assert.Equal("sub", found("utf8.txt"))
        For Each name As String In New String() {"sjis.txt", "euc.txt", Path.Combine("sub", "utf8.txt"), "utf16.txt"}
            ' Each hit logs one line, linked to the file's full path, as "name(line) - text" with
            ' line number 1.
            Dim line As HistoryItem = LogItems().Find(Function(h) h.HyperLink = Path.Combine(folder, name))
            Assert.Equal(Path.GetFileName(name) & "(1) - 日本語のテキスト", line.Value)
            Assert.Equal(1, line.Line)
        Next
        Assert.Equal("検索が終了しました。(4件)", LastLog("検索が終了しました"))

        ' A hit's link opens the text viewer on its file at its line.
        Dim viewer As PluginControl = App.Run(Function()
                                                  Dim log As Log = FindLog(App.Script.Filer)
                                                  ' Selects the utf16.txt hit's line and executes it,
                                                  ' then returns whatever control became active.
                                                  log.SelectedIndex = log.Items.FindIndex(Function(h) h.HyperLink = Path.Combine(folder, "utf16.txt"))
                                                  log.Execute()
                                                  Return PluginApp.ActiveControl
                                              End Function)
        Assert.IsType(Of Records.TextViewer.TextViewer)(viewer)
        Assert.Equal("utf16.txt", viewer.Title)
        ' The viewer is removed so it does not stay open for later tests.
        App.Run(Sub() PluginApp.Plugins.RemoveControl(viewer))
    End Sub

    <Fact>
    Public Sub FindFileDialogRefusesASizeThatIsNoNumber()
        ShowFiles("a.txt", "a")
        Dim message As String = Nothing
        Dim stayed As Boolean = False
        ' Closing the dialog that stayed open cancels the command.
        Dim ex As Exception = Record.Exception(
            Sub() App.Command("FindFileDialog", Sub(form)
                                                    If TypeOf form Is MessageForm Then
                                                        message = CType(form, MessageForm).Message
                                                        form.Close()
                                                        Return
                                                    End If
                                                    ' A size that is not a number is refused with a
                                                    ' message, and the dialog stays visible.
                                                    Find(Of TextBox)(form, "txtFromSize").Text = "abc"
                                                    Find(Of Button)(form, "btnSearch").PerformClick()
                                                    stayed = form.Visible
                                                    form.Close()
                                                End Sub))
        Assert.Equal("サイズが正しくありません。", message)
        Assert.True(stayed)
        ' Closing the dialog surfaces as a PluginCancelException wrapped by the command's call.
        Assert.IsType(Of PluginCancelException)(ex.InnerException)
    End Sub

    <Fact>
    Public Sub FindFileCommandConvertsEachKeywordAndKeepsThemWhenNotIgnoring()
        ShowFiles("lower.txt", "hello", "upper.txt", "HELLO", "other.txt", "bye")

        ' The default search ignores case, so "HELLO" is found too.
        Assert.Equal("lower.txt,upper.txt", Names("FindFile(""*"", ""hello"")"))
        ' With True as the fourth argument, only the exact-case file is a hit.
        Assert.Equal("lower.txt", Names("FindFile(""*"", ""hello"", 0, True)"))
    End Sub

    <Fact>
    Public Sub NamePatternsExclusionsDatesAndSizesPickTheFiles()
        Dim folder As String = ShowFiles("a.txt", "a", "B.TXT", New String("b"c, 2000), "c.tmp", "c")
        ' a.txt is dated now and the others keep the past fixed time. B.TXT has 2000 bytes and the
        ' others 1 byte each.
        File.SetLastWriteTime(Path.Combine(folder, "a.txt"), Now)

        ' The pattern ignores case, so B.TXT matches *.txt.
        Assert.Equal("a.txt,B.TXT", Names("FindFile(""*.txt"")"))
        Assert.Equal("a.txt,B.TXT", Names("FindFile(""!*.tmp"")"))
        ' Only B.TXT, which matches b* ignoring case, is dropped. c.tmp stays even though it does
        ' not match *.txt.
        Assert.Equal("a.txt,c.tmp", Names("FindFile(""!b* *.txt"")"))
        ' Limits alone (no name pattern): the last day, 1 KB and more, up to 1 KB.
        Assert.Equal("a.txt", Names("FindFile("""", """", 0, False, 0, 1)"))
        ' B.TXT's 2000 bytes are the only size of at least 1 KB.
        Assert.Equal("B.TXT", Names("FindFile("""", """", 0, False, 0, 0, 1)"))
        Assert.Equal("a.txt,c.tmp", Names("FindFile(""*"", """", 0, False, 0, 0, -1, 1)"))
    End Sub

    <Fact>
    Public Sub KeywordsMatchAnyOrAllPerFileOrPerLine()
        ' lines.txt has the two words on separate lines, both.txt has them on one line with
        ' capitals, and one.txt has only "alpha" in full-width letters and UTF-16.
        Dim folder As String = ShowFiles("lines.txt", "alpha" & vbCrLf & "beta" & vbCrLf, "both.txt", "Alpha Beta" & vbCrLf)
        Write(Path.Combine(folder, "one.txt"), "ａｌｐｈａ" & vbCrLf, Encoding.Unicode)

        ' Any keyword anywhere in a file is enough, so all three files are hits.
        Assert.Equal("both.txt,lines.txt,one.txt", Names("FindFile(""*"", ""alpha beta"", 0, False, 0)"))
        ' Requiring both keywords in one file leaves out one.txt.
        Assert.Equal("both.txt,lines.txt", Names("FindFile(""*"", ""alpha beta"", 0, False, 1)"))
        Assert.Equal("both.txt,lines.txt,one.txt", Names("FindFile(""*"", ""alpha beta"", 0, False, 2)"))
        ' Five hits are counted for three files, so the total counts hits rather than files.
        Assert.Equal("検索が終了しました。(5件)", LastLog("検索が終了しました"))
        ' Both keywords on one line: only both.txt.
        Assert.Equal("both.txt", Names("FindFile(""*"", ""alpha beta"", 0, False, 3)"))
        ' "?" stands for the space in "Alpha Beta".
        Assert.Equal("both.txt", Names("FindFile(""*"", ""alpha?beta"", 1, False, 0)"))
        ' As regular expressions, ^alpha$ matches a whole line, which only lines.txt has.
        Assert.Equal("lines.txt", Names("FindFile(""*"", ""^alpha$ be.a"", 2, False, 1)"))
        ' A pattern that is no regular expression ends the search at the first file it is tried on.
        App.Command("ClearLog")
        Assert.Equal("", Names("FindFile(""*"", ""("", 2)"))
        Assert.Single(LogItems().FindAll(Function(h) h.Value.Contains("を検索出来ませんでした")))
    End Sub

    ''' <summary>
    ''' left and right under a new folder: same, newer, older, bigger, smaller, added (left only),
    ''' removed (right only), and sub/inner.txt on the left only.
    ''' </summary>
    Private Shared Function MakeCompareTrees() As String()
        Dim folder As String = App.MakeFolder()
        Dim left As String = Path.Combine(folder, "left"), right As String = Path.Combine(folder, "right")
        For Each side As String In New String() {left, right}
            For Each name As String In New String() {"same", "newer", "older", "bigger", "smaller"}
                ' All ten files start with equal text and the fixed time. Each later Write also
                ' resets the time to that fixed time.
                Write(Path.Combine(side, name & ".txt"), "abc")
            Next
        Next
        File.SetLastWriteTime(Path.Combine(left, "newer.txt"), Day.AddDays(1))
        File.SetLastWriteTime(Path.Combine(left, "older.txt"), Day.AddDays(-1))
        ' bigger.txt and smaller.txt keep equal dates and differ only in size.
        Write(Path.Combine(left, "bigger.txt"), "abcdef")
        Write(Path.Combine(right, "smaller.txt"), "abcdef")
        Write(Path.Combine(left, "added.txt"), "a")
        Write(Path.Combine(right, "removed.txt"), "r")
        Write(Path.Combine(left, "sub", "inner.txt"), "i")
        ' right/sub exists but is empty, so inner.txt exists on the left only.
        Directory.CreateDirectory(Path.Combine(right, "sub"))
        App.Command("ChangeOppositeDirectory(""" & right & """)")
        ' The opposite pane is set before the current one, so the current pane ends on left.
        App.Command("ChangeDirectory(""" & left & """)")
        Return New String() {left, right}
    End Function

    <Fact>
    Public Sub DirectoryCompareDialogListsEveryKindOfDifference()
        Dim right As String = MakeCompareTrees()(1)

        RunJob("DirectoryCompareDialog", Sub(form)
                                             Find(Of RadioButton)(form, "rdoDate2").Checked = True
                                             Find(Of RadioButton)(form, "rdoSize2").Checked = True
                                             ' Folders are included, along with files that exist
                                             ' on only one side.
                                             Find(Of CheckBox)(form, "chkDir").Checked = True
                                             Find(Of CheckBox)(form, "chkExist").Checked = True
                                             Find(Of CheckBox)(form, "chkNotExist").Checked = True
                                             Find(Of Button)(form, "btnOK").PerformClick()
                                         End Sub)

        Dim found As Dictionary(Of String, String) = Listing()
        ' Seven entries: every file except same.txt.
        Assert.Equal(7, found.Count)
        Assert.Equal("新しい", found("newer.txt"))
        Assert.Equal("古い", found("older.txt"))
        Assert.Equal("大きい", found("bigger.txt"))
        Assert.Equal("小さい", found("smaller.txt"))
        Assert.Equal("追加", found("added.txt"))
        ' removed.txt exists only on the right, so its entry carries the right folder's path.
        Assert.Equal("削除:" & right, found("removed.txt"))
        Assert.Equal("追加:sub", found("inner.txt"))
        ' The counts follow from the trees: 1 is same.txt; 4 are newer, older, bigger and smaller;
        ' 2 are added.txt and sub/inner.txt; 1 is removed.txt.
        Assert.Equal("比較が終了しました。(一致:1 不一致:4 追加:2 削除:1)", LastLog("比較が終了しました"))
    End Sub

    <Fact>
    Public Sub DirectoryCompareOptionsChooseWhatIsListed()
        MakeCompareTrees()

        ' Equal dates, sizes ignored; added, removed and sub are left out.
        RunJob("DirectoryCompare(2, 0, False, False, False)")
        Dim found As Dictionary(Of String, String) = Listing()
        ' bigger.txt and smaller.txt are listed because their dates equal the fixed time, even
        ' though their sizes differ.
        Assert.Equal("bigger.txt,same.txt,smaller.txt", String.Join(",", found.Keys.OrderBy(Function(k) k)))
        Assert.Equal("日付一致", found("same.txt"))

        ' Less is a newer source, Greater a bigger one; not recursive.
        RunJob("DirectoryCompare(3, 4, True, True, False)")
        found = Listing()
        ' older.txt and smaller.txt are left out, and sub/inner.txt is not reached.
        Assert.Equal("added.txt,bigger.txt,newer.txt,removed.txt", String.Join(",", found.Keys.OrderBy(Function(k) k)))
        Assert.Equal("新しい", found("newer.txt"))
        Assert.Equal("大きい", found("bigger.txt"))
    End Sub

    ''' <summary>
    ''' left/sub holds new.txt and changed.txt (newer); right/sub an older changed.txt, a newer
    ''' kept.txt and extra.txt. The left pane shows left with sub marked.
    ''' </summary>
    Private Shared Function MakeMirrorTrees() As String
        Dim folder As String = App.MakeFolder()
        Dim left As String = Path.Combine(folder, "left"), right As String = Path.Combine(folder, "right")
        ' Each Write sets the fixed time, so the left files share one date, while right's
        ' changed.txt is a day older and right's kept.txt a day newer.
        Write(Path.Combine(left, "sub", "new.txt"), "new")
        Write(Path.Combine(left, "sub", "changed.txt"), "changed")
        Write(Path.Combine(left, "sub", "kept.txt"), "source")
        Write(Path.Combine(right, "sub", "changed.txt"), "old")
        File.SetLastWriteTime(Path.Combine(right, "sub", "changed.txt"), Day.AddDays(-1))
        Write(Path.Combine(right, "sub", "kept.txt"), "target")
        File.SetLastWriteTime(Path.Combine(right, "sub", "kept.txt"), Day.AddDays(1))
        Write(Path.Combine(right, "sub", "extra.txt"), "extra")
        App.Command("ChangeOppositeDirectory(""" & right & """)")
        App.Command("ChangeDirectory(""" & left & """)")
        ' sub is the only entry in left, so SelectAll marks just sub.
        App.Command("SelectAll")
        Return Path.Combine(right, "sub")
    End Function

    <Fact>
    Public Sub BackupDialogMirrorsNewAndChangedFilesAndDeletesExtraOnes()
        Dim target As String = MakeMirrorTrees()

        RunJob("BackupDialog", Sub(form)
                                   Find(Of RadioButton)(form, "rdoNewest").Checked = True
                                   Find(Of CheckBox)(form, "chkNonDelete").Checked = False
                                   Find(Of Button)(form, "btnOK").PerformClick()
                               End Sub)

        Assert.Equal("new", File.ReadAllText(Path.Combine(target, "new.txt")))
        Assert.Equal("changed", File.ReadAllText(Path.Combine(target, "changed.txt")))
        ' kept.txt is skipped because the target copy is newer.
        Assert.Equal("target", File.ReadAllText(Path.Combine(target, "kept.txt")))
        Assert.False(File.Exists(Path.Combine(target, "extra.txt")))
        ' The two copies are new.txt and changed.txt, and the one deletion is extra.txt.
        Assert.Equal("ミラーリングが終了しました。(コピー:2 スキップ:2 削除:1 失敗:0)", LastLog("ミラーリングが終了しました"))
    End Sub

    <Fact>
    Public Sub MirroringWithNonDeleteKeepsExtraFilesAndOverwriteCopiesOlderOnes()
        Dim target As String = MakeMirrorTrees()

        RunJob("Mirroring(2, True)")

        Assert.True(File.Exists(Path.Combine(target, "extra.txt")))
        ' With this mode, the older source overwrites the newer target, and extra.txt is kept.
        Assert.Equal("source", File.ReadAllText(Path.Combine(target, "kept.txt")))
        Assert.Equal("ミラーリングが終了しました。(コピー:3 スキップ:1 削除:0 失敗:0)", LastLog("ミラーリングが終了しました"))
    End Sub

    <Fact>
    Public Sub DirectoryInformationSizesMarkedFoldersAndTheDriveBarShowsTheDisk()
        Dim folder As String = App.MakeFolder()
        Write(Path.Combine(folder, "dir", "big.bin"), New String("x"c, 5000))
        Write(Path.Combine(folder, "dir", "inner", "small.bin"), "y")
        App.Command("ChangeDirectory(""" & folder & """)")
        App.Command("SelectAll")

        ' DirectoryInformation computes sizes for the marked folders and stores them on their
        ' items.
        App.Command("DirectoryInformation")

        Dim dir As FileItem = App.Run(Function() App.Script.Current.Items.Find(Function(f) f.FileName = "dir"))
        ' Length adds up the files at every depth: 5000 + 1.
        Assert.Equal(5001, dir.Length)
        ' Each file takes whole 4096-byte blocks of the disk: 2 + 1.
        Assert.Equal("12,288 Use(2 Files,1 Dirs)", dir.Infomation)

        ' dviLeft is the left pane's drive bar. Its totals are private fields, read through
        ' reflection.
        Dim bar As Records.Filer.DriveInfo = App.Run(Function() App.Script.Filer.Controls.Find("dviLeft", True)(0))
        Dim field As Func(Of String, Object) = Function(name) GetType(Records.Filer.DriveInfo).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(bar)
        ' The bar is checked against the root drive: its total matches, and its used space equals
        ' total minus free.
        Dim disk As New IO.DriveInfo("/")
        Assert.Equal("/", bar.Drive)
        Assert.Equal(disk.TotalSize, CLng(field("_Total")))
        Assert.Equal(disk.TotalSize - CLng(field("_Free")), CLng(field("_Use")))
        Assert.EndsWith(" Free", CStr(field("_FreeText")))
        Assert.EndsWith(" Use", CStr(field("_UseText")))
    End Sub
End Class
