Imports System.Drawing
Imports System.Linq
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports Records.RecordsLib
Imports TextViewerControl = Records.TextViewer.TextViewer

''' <summary>
''' The text viewer (005) as the Filer opens it, driven through its key bindings and its mouse
''' handlers, on files the tests write.
''' </summary>
Public Class TextViewerTests
    ''' <summary>
    ''' The sample is built once and shared by every test that writes it in one encoding or another.
    ''' </summary>
    Private Shared ReadOnly Sample As String = MakeSample()

    Private Shared Function MakeSample() As String
        Dim sb As New StringBuilder("日本語のテキストです。" & vbCrLf & vbTab & "タブ" & vbTab & "の後ろ" & vbCrLf & "Hello ABCabc 123" & vbCrLf)
        For i As Integer = 4 To 80
            sb.Append(i & "行目: 吾輩は猫である。" & vbCrLf)
        Next
        Return sb.ToString()
    End Function

    Private Shared Function ShiftJis() As Encoding
        Return Encoding.GetEncoding(932)
    End Function

    ''' <summary>Writes the file into a new folder, puts the Filer's cursor on it and presses V.</summary>
    Private Shared Function ViewFile(ByVal name As String, ByVal data As Byte()) As TextViewerControl
        Dim folder As String = App.MakeFolder()
        File.WriteAllBytes(Path.Combine(folder, name), data)
        App.Command("ChangeDirectory(""" & folder & """)")
        App.Run(Sub() App.Script.Current.SetCursorPosition(name))
        ' The cursor was set on the file, so View opens the viewer on it and makes it the active
        ' control.
        App.Command("View(""Text"")")
        Dim v As TextViewerControl = App.Run(Function() CType(PluginApp.ActiveControl, TextViewerControl))
        ' A paint lays out the line number column, which the mouse handlers measure from.
        App.Run(Sub() v.picTextViewer.Refresh())
        Return v
    End Function

    ''' <summary>
    ''' Presses key in the viewer as its key bindings take it. Each window the key opens is handed
    ''' to answer on the program's thread.
    ''' </summary>
    Private Shared Sub Press(ByVal v As TextViewerControl, ByVal key As Keys, Optional ByVal answer As Action(Of Form) = Nothing)
        ' ProcessCmdKey is non-public, so it is called by reflection; this is the path the
        ' viewer's key bindings take.
        Dim cmdKey As MethodInfo = GetType(TextViewerControl).GetMethod("ProcessCmdKey", BindingFlags.NonPublic Or BindingFlags.Instance)
        App.Run(Sub()
                    Dim seen As New List(Of Form)
                    ' The timer ticks on the program's thread while ProcessCmdKey is blocked
                    ' inside a modal window, because that window's message loop keeps pumping the
                    ' ticks.
                    Dim t As New Timer With {.Interval = 100}
                    AddHandler t.Tick, Sub()
                                           For Each f As Form In Application.OpenForms
                                               ' The main form is skipped, and seen makes each
                                               ' window get answered only once, one window per
                                               ' tick.
                                               If f IsNot PluginApp.Form AndAlso f.Visible AndAlso Not seen.Contains(f) Then
                                                   seen.Add(f)
                                                   ' BeginInvoke runs answer after the tick returns, so
                                                   ' the window is driven from its own queued call
                                                   ' rather than from inside the timer.
                                                   f.BeginInvoke(answer, f)
                                                   Exit For
                                               End If
                                           Next
                                       End Sub
                    ' The timer starts only when there is an answer to give; otherwise a window
                    ' the key opens is left alone.
                    If answer IsNot Nothing Then t.Start()
                    cmdKey.Invoke(v, New Object() {New Message(), key})
                    t.Dispose()
                End Sub)
    End Sub

    ''' <summary>Raises a mouse event of the text area (MouseDown, MouseMove, MouseUp, MouseDoubleClick).</summary>
    Private Shared Sub Mouse(ByVal v As TextViewerControl, ByVal handler As String, ByVal x As Integer, ByVal row As Integer)
        App.Run(Sub()
                    ' y is row * Font.Height + 3, which puts the point inside the row. For
                    ' example, row 2 with a 12-pixel font gives y = 27.
                    Dim e As New MouseEventArgs(MouseButtons.Left, 1, x, row * v.Font.Height + 3, 0)
                    ' The protected On<handler> method of Control is invoked on picTextViewer, as
                    ' if the mouse had acted on the text area.
                    GetType(Control).GetMethod("On" & handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(v.picTextViewer, New Object() {e})
                End Sub)
    End Sub

    ''' <summary>Drags over the whole of a shown row and copies it with Ctrl+C.</summary>
    Private Shared Function CopyRow(ByVal v As TextViewerControl, ByVal row As Integer) As String
        Mouse(v, "MouseDown", 0, row)
        ' x = 10000 is past the end of any row, so the drag covers the whole row, including its
        ' line break if it has one.
        Mouse(v, "MouseMove", 10000, row)
        Mouse(v, "MouseUp", 10000, row)
        Press(v, Keys.Control Or Keys.C)
        Return App.Run(Function() Clipboard.GetText())
    End Function

    Private Shared Function Status(ByVal v As TextViewerControl) As String
        ' The code page label reads mode/encoding, for example Text/UTF8 or Binary/Shift-Jis.
        Return App.Run(Function() v.tsiCodePage.Text)
    End Function

    Private Shared Sub Close(ByVal v As TextViewerControl)
        ' Escape closes the viewer, and the Filer must become the active control again.
        Press(v, Keys.Escape)
        Assert.IsType(Of Records.Filer.Filer)(PluginApp.ActiveControl)
    End Sub

    <Fact>
    Public Sub VShowsShiftJisEucUtf8AndUtf16FilesEachDetected()
        ' Only the UTF-16 files carry a byte-order mark; the other three must be recognised from
        ' their bytes alone.
        Dim files As (Name As String, Data As Byte(), Status As String)() = {
            ("sjis.txt", ShiftJis().GetBytes(Sample), "Text/Shift-Jis"),
            ("euc.txt", Encoding.GetEncoding(51932).GetBytes(Sample), "Text/EUC"),
            ("utf8.txt", Encoding.UTF8.GetBytes(Sample), "Text/UTF8"),
            ("le.txt", Encoding.Unicode.GetPreamble().Concat(Encoding.Unicode.GetBytes(Sample)).ToArray(), "Text/UNICODE"),
            ("be.txt", Encoding.BigEndianUnicode.GetPreamble().Concat(Encoding.BigEndianUnicode.GetBytes(Sample)).ToArray(), "Text/UNICODE(BigEndian)")}
        For Each f In files
            Dim v As TextViewerControl = ViewFile(f.Name, f.Data)
            Assert.Equal(f.Name, v.Title)
            Assert.Equal(f.Status, Status(v))
            ' Each file must decode back to exactly the sample text.
            Assert.Equal(Sample, v.Text)
            ' Line numbers: the status shows the logical line of the top row and of the last row.
            Assert.Equal("1/81", App.Run(Function() v.tsiLineInfo.Text))
            Close(v)
        Next
    End Sub

    <Fact>
    Public Sub ViewWithALineScrollsToIt()
        Dim folder As String = App.MakeFolder()
        Dim file As String = Path.Combine(folder, "log.txt")
        IO.File.WriteAllBytes(file, ShiftJis().GetBytes(Sample))
        App.Command("View(""Text"", """ & file & """, 30)")
        Dim v As TextViewerControl = App.Run(Function() CType(PluginApp.ActiveControl, TextViewerControl))
        ' Line 30 is row 29; it stands five rows below the top.
        Assert.Equal(24, App.Run(Function() v.LineValue))
        Close(v)
    End Sub

    <Fact>
    Public Sub BShowsAHexDumpAndCCyclesTheCodePage()
        Dim v As TextViewerControl = ViewFile("b.txt", ShiftJis().GetBytes(Sample))
        Press(v, Keys.B)
        Assert.Equal("Binary/Shift-Jis", Status(v))
        ' The hex dump shows bytes in pairs of hex digits, with " - " after each group of eight.
        Assert.StartsWith("93 FA 96 7B 8C EA 82 CC - ", v.Text)
        Press(v, Keys.B)
        ' The second B returns to text, and each C moves to the next code page. The order is
        ' Shift-Jis, EUC, UNICODE, UNICODE(BigEndian), UTF8 and back to Shift-Jis, where the text
        ' matches the sample again.
        Press(v, Keys.C)
        Assert.Equal("Text/EUC", Status(v))
        Assert.NotEqual(Sample, v.Text)
        For Each cp As String In {"Text/UNICODE", "Text/UNICODE(BigEndian)", "Text/UTF8", "Text/Shift-Jis"}
            Press(v, Keys.C)
            Assert.Equal(cp, Status(v))
        Next
        Assert.Equal(Sample, v.Text)
        Close(v)

        ' A file that is no text opens as a hex dump.
        v = ViewFile("bin.dat", Enumerable.Range(0, 256).Select(Function(i) CByte(i)).ToArray())
        Assert.Equal("Binary/Shift-Jis", Status(v))
        Assert.StartsWith("00 01 02 03 04 05 06 07 - 08 ", v.Text)
        Close(v)
    End Sub

    ''' <summary>The rows of the text area (from the top) painted in the colour.</summary>
    Private Shared Function RowsIn(ByVal v As TextViewerControl, ByVal name As String) As List(Of Integer)
        Return App.Run(Function()
                           ' Color.FromName also takes system colour names such as Highlight, the
                           ' colour of the current hit.
                           Dim color As Color = Color.FromName(name)
                           Dim rows As New List(Of Integer)
                           Using bmp As New Bitmap(v.picTextViewer.Width, v.picTextViewer.Height)
                               v.picTextViewer.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
                               ' Scanning starts at y = 2 and each scan line stops at its first
                               ' matching pixel. A row number is (y − 2) \ Font.Height; for
                               ' example, y = 38 with a 12-pixel font is row 3.
                               For y As Integer = 2 To bmp.Height - 1
                                   For x As Integer = 0 To bmp.Width - 1
                                       If bmp.GetPixel(x, y).ToArgb() = color.ToArgb() Then
                                           If Not rows.Contains((y - 2) \ v.Font.Height) Then rows.Add((y - 2) \ v.Font.Height)
                                           Exit For
                                       End If
                                   Next
                               Next
                           End Using
                           Return rows
                       End Function)
    End Function

    <Fact>
    Public Sub SearchDialogF3AndShiftF3MoveOverHighlightedHits()
        Dim v As TextViewerControl = ViewFile("s.txt", ShiftJis().GetBytes(Sample))
        Dim search As Action(Of Form) = Sub(f)
                                            ' The search window's input is filled and its accept
                                            ' button clicked, just as a user would confirm the
                                            ' dialog.
                                            f.Controls.Find("txtInput", True)(0).Text = "猫で"
                                            f.AcceptButton.PerformClick()
                                            f.Close()
                                        End Sub
        Press(v, Keys.Control Or Keys.F, search)
        ' Every hit on screen is marked; the current one (row 3, line 4) in the selection colour.
        Assert.Equal({3}, RowsIn(v, "Highlight"))
        Assert.Contains(10, RowsIn(v, "Yellow"))
        Press(v, Keys.F3)
        Press(v, Keys.F3)
        ' Two F3 presses move the current hit from row 3 to row 5.
        Assert.Equal({5}, RowsIn(v, "Highlight"))
        Press(v, Keys.Shift Or Keys.F3)
        ' Shift+F3 steps back one hit, to row 4.
        Assert.Equal({4}, RowsIn(v, "Highlight"))

        Dim message As String = Nothing
        Press(v, Keys.Control Or Keys.F, Sub(f)
                                              ' The warning the failed search shows is captured
                                              ' and closed; any other window is treated as the
                                              ' search dialog and given text that is not in the
                                              ' file.
                                              If TypeOf f Is MessageForm AndAlso CType(f, MessageForm).Style = MessageStyle.Warning Then
                                                  message = CType(f, MessageForm).Message
                                                  f.Close()
                                              Else
                                                  f.Controls.Find("txtInput", True)(0).Text = "犬"
                                                  f.AcceptButton.PerformClick()
                                                  f.Close()
                                              End If
                                          End Sub)
        Assert.Equal("犬 は見つかりませんでした。", message)
        Close(v)
    End Sub
    <Fact>
    Public Sub MouseSelectsARangeOrAWordAndCtrlCCopiesIt()
        Dim v As TextViewerControl = ViewFile("m.txt", ShiftJis().GetBytes(Sample))
        Assert.Equal("Hello ABCabc 123" & vbCrLf, CopyRow(v, 2))
        ' A double-click at x = 0 on row 2 selects only the word under it.
        Mouse(v, "MouseDoubleClick", 0, 2)
        Press(v, Keys.Control Or Keys.C)
        Assert.Equal("Hello", App.Run(Function() Clipboard.GetText()))
        Press(v, Keys.Control Or Keys.A)
        Press(v, Keys.Control Or Keys.C)
        Assert.Equal(Sample, App.Run(Function() Clipboard.GetText()))
        Close(v)
    End Sub

    <Fact>
    Public Sub KeysAndWheelScrollAndEEditsAtTheTopLine()
        Dim v As TextViewerControl = ViewFile("k.txt", ShiftJis().GetBytes(Sample))
        ' page is the scroll bar's LargeChange, the number of rows one PageDown moves.
        Dim page As Integer = App.Run(Function() v.vscTextViewer.LargeChange)
        Press(v, Keys.Down)
        Press(v, Keys.PageDown)
        ' Down moves the top row by 1 and PageDown by page, giving 1 + page.
        Assert.Equal(1 + page, App.Run(Function() v.LineValue))
        Press(v, Keys.Up)
        Assert.Equal(page, App.Run(Function() v.LineValue))
        App.Run(Sub() GetType(Control).GetMethod("OnMouseWheel", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(v, New Object() {New MouseEventArgs(MouseButtons.None, 0, 0, 0, -120)}))
        ' A wheel delta of −120 is one notch down, which scrolls by the system's
        ' MouseWheelScrollLines.
        Assert.Equal(page + SystemInformation.MouseWheelScrollLines, App.Run(Function() v.LineValue))
        Press(v, Keys.End)
        ' 81 rows: the last page ends on the last row.
        Assert.Equal(81 - page, App.Run(Function() v.LineValue))
        Press(v, Keys.Home)
        ' Home then PageDown leaves the top row at index page, which is line page + 1.
        Press(v, Keys.PageDown)

        Dim editor As Config = PluginApp.Config("Editors").Items.Cast(Of Config).First(Function(c) c("Type").Value = "Text")
        Dim command As String = editor("Command").Value
        Try
            ' <LINE> stands for the top line's number, so the swapped editor command copies it to
            ' the clipboard.
            editor("Command").Value = "SetClipboard(""<LINE>"")"
            Press(v, Keys.E)
            Assert.Equal(CStr(page + 1), App.Run(Function() Clipboard.GetText()))
        Finally
            editor("Command").Value = command
        End Try
        Close(v)
    End Sub

    <Fact>
    Public Sub SettingsDialogAppliesFontAndColoursOnOK()
        Dim v As TextViewerControl = ViewFile("c.txt", ShiftJis().GetBytes(Sample))
        Dim config As Config = PluginApp.Plugins.FindPlugin("TextViewer").Config
        ' The hex dump is switched on first, so the test can also check that OK brings the text
        ' view back.
        Press(v, Keys.B)
        Try
            Press(v, Keys.Shift Or Keys.F1, Sub(f)
                                                 Dim edit As Config = f.Controls.OfType(Of ConfigEditor2)().First().Config
                                                 edit("View/Colors/Background").Value = "Black"
                                                 edit("View/Fonts/Text").Value = "IPAGothic,12"
                                                 f.AcceptButton.PerformClick()
                                             End Sub)
            Assert.Equal("IPAGothic", v.Font.Name)
            Assert.Equal(12, v.Font.Size)
            ' The hex dump gives way to the text again.
            Assert.Equal("Text/Shift-Jis", Status(v))
            Assert.Equal(Sample, v.Text)
            Assert.Equal(Color.Black.ToArgb(), App.Run(Function()
                                                           Using bmp As New Bitmap(v.picTextViewer.Width, v.picTextViewer.Height)
                                                               v.picTextViewer.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
                                                               ' The pixel is taken near the bottom-right corner,
                                                               ' so it is background rather than text.
                                                               Return bmp.GetPixel(bmp.Width - 5, bmp.Height - 5).ToArgb()
                                                           End Using
                                                       End Function))
        Finally
            config("View/Colors/Background").Value = "Window"
            config("View/Fonts/Text").Value = "ＭＳ ゴシック,9"
            config.Modified = False
        End Try
        Close(v)
    End Sub

    <Fact>
    Public Sub RowsWrapAtTheColumnLengthWithWideCharactersTwoColumnsAndTabsToTheirStops()
        Dim lines As String() = {
            New String("a"c, 119) & "あ",
            New String("あ"c, 60),
            "ab" & vbTab & New String("c"c, 117),
            "abcde" & vbTab & New String("c"c, 113)}
        ' The lines are joined without a trailing CRLF, so the last row holds only "c".
        Dim v As TextViewerControl = ViewFile("w.txt", ShiftJis().GetBytes(String.Join(vbCrLf, lines)))
        ' The character that passes column 120 starts the next row; a row that ends on column 120
        ' leaves the line break to a row of its own.
        Dim rows As String() = {
            New String("a"c, 119), "あ" & vbCrLf,
            New String("あ"c, 60), vbCrLf,
            lines(2).Substring(0, 119), "c" & vbCrLf,
            lines(3).Substring(0, 118), "c"}
        For i As Integer = 0 To rows.Length - 1
            ' Each shown row is copied on its own and compared in order, so any row that wraps one
            ' character off fails at that row.
            Assert.Equal(rows(i), CopyRow(v, i))
        Next
        Close(v)
    End Sub

    <Fact>
    Public Sub DetectionTiesGoToEucAndUtf16WithoutAMarkIsBigEndian()
        App.Start()
        Dim folder As String = App.MakeFolder()
        Dim detect As Func(Of Byte(), CodePageValue) = Function(data)
                                                           Dim file As String = Path.Combine(folder, "d.txt")
                                                           IO.File.WriteAllBytes(file, data)
                                                           ' A new file is written and detected for each call,
                                                           ' so no result carries over from the previous data.
                                                           Return New CodePageUtils(file, 10, 1024).CodePageValue
                                                       End Function
        ' Plain ASCII scores the same as Shift_JIS and EUC, with no two-byte characters.
        Assert.Equal(CodePageValue.EUC, detect(Encoding.ASCII.GetBytes("Hello, world" & vbCrLf)))
        ' EUC kana bytes read as Shift_JIS single-byte kana: the same score, fewer two-byte characters.
        Assert.Equal(CodePageValue.EUC, detect(Encoding.GetEncoding(51932).GetBytes("あいうえおかきくけこ")))
        ' GetBytes writes no byte-order mark, so this is the markless UTF-16 case.
        Assert.Equal(CodePageValue.UNICODEBE, detect(Encoding.BigEndianUnicode.GetBytes("Hello, world" & vbCrLf)))
        ' Only the first CodePageSize KB are scored.
        Dim text As Byte() = Encoding.ASCII.GetBytes(New String("a"c, 10 * 1024))
        ' Zero bytes that come only after the 10 KB of "a" do not change the result, which stays
        ' the same EUC that plain ASCII gets.
        Assert.Equal(CodePageValue.EUC, detect(text.Concat(Enumerable.Repeat(CByte(0), 1024)).ToArray()))
    End Sub
End Class
