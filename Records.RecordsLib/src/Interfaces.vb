' Gathers helpers that plugins call into the host. PluginUtils reads host state through PluginApp
' (the key-name table, the key list, the virtual file system, and the main form and its thread) to
' translate keys, build toolbar items and key-binding config categories, tidy paths, clear old
' cache folders and paint gradient panels. Process and Window wrap thread sleeping and synchronous
' keystroke sending. CodePageUtils reads a file's leading bytes once in its constructor and
' guesses their encoding by scoring four independent prefix scans. Afterwards it serves readers
' and encodings over that in-memory sample, not over the file. The guess sits in CodePageValue,
' which the parameterless GetEncoding reads, so setting that property overrides it.
Imports System.IO

'プラグインで使用。
Public Class PluginUtils

    ''' <summary>
    ''' Drawing styles for DrawVistaRectangele. The names after Custom3 are aliases that reuse
    ''' earlier values: Explorer and DVR_BAR3 both select the StrongPanel colors, and Header selects
    ''' the Menu colors. Select Case cannot tell an alias from its target.
    ''' </summary>
    Public Enum DVRType
        ListViewHeader1 = 1
        ListViewHeader2 = 2
        ListViewHeader3 = 3
        ListViewHeader4 = 4
        Menu = 11
        ToolBar = 12
        StrongPanel = 21
        StrongPanel2 = 22
        Background = 31
        SelectedItem1 = 41
        SelectedItem2 = 42
        Custom = 1000
        Custom2 = 1001
        Custom3 = 1002
        Header = Menu
        Explorer = StrongPanel
        ExplorerButtonsAll = StrongPanel2
        DVR_BAR3 = StrongPanel
        DVR_BAR3_DARK = StrongPanel2
        DVR_MESH2 = Custom
        MinimumScrollbar = Custom3
        ItemSelectActive = SelectedItem1
        ItemSelectInActive = SelectedItem2
        UnSelectedBottom = ListViewHeader1
        SelectedBottom = ListViewHeader2
        NextSelectedBottom = ListViewHeader3
        PushSelectedBottom = ListViewHeader4
    End Enum

    ''' <summary>
    ''' Bit flags choosing which edges DrawVistaRectangele outlines. Top, Left, Right and Bottom are
    ''' single bits, and the named combinations OR them, so LeftRightBottom is 2 Or 4 Or 8 = 14.
    ''' MouseOver and MouseDown lie above Full (15) and are not tested by the drawing code here.
    ''' </summary>
    Public Enum DVRBorder
        None = 0
        Top = 1
        Left = 2
        Right = 4
        Bottom = 8
        Full = 15
        All = Full
        SingleOutLine = Full
        LeftRight = Left Or Right
        LeftRightBottom = Left Or Right Or Bottom
        LeftTopBottom = Left Or Top Or Bottom
        ToolBarBottom = Bottom
        MouseOver = 16
        MouseDown = 32
    End Enum


    Public Function CreateControl(ByVal typename As String) As PluginControl
        Return PluginApp.Plugins.LoadControl(typename)
    End Function

    ''' <summary>
    ''' Reverse lookup in the host key-name table. It walks every name and returns the first whose
    ''' key equals keycode, so when two names map to one key the name enumerated first wins. An
    ''' unmapped key yields an empty string.
    ''' </summary>
    Public Function GetKeyValue(ByVal keycode As Keys) As String
        Dim code As String
        For Each code In PluginApp.KeyCode.Keys
            If PluginApp.KeyCode(code) = keycode Then
                Return code
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Scans the names for an exact match instead of indexing the table, and returns Keys.None when
    ''' nothing matches; together with GetKeyValue it converts between stored names and Keys values.
    ''' </summary>
    Public Function GetKeyCode(ByVal value As String) As Keys
        Dim code As String
        For Each code In PluginApp.KeyCode.Keys
            If code = value Then
                Return PluginApp.KeyCode(code)
            End If
        Next
        Return Keys.None
    End Function

    ''' <summary>
    ''' A text of exactly "-" yields a separator and ignores image and tag. Any other text builds a
    ''' button that shows only its image when one is given, with the text still set but not
    ''' displayed, or only its text when image is Nothing.
    ''' </summary>
    Public Function CreateToolButton(ByVal text As String, Optional ByVal image As System.Drawing.Image = Nothing, Optional ByVal tag As Object = Nothing) As System.Windows.Forms.ToolStripItem
        If text <> "-" Then
            Dim button As New System.Windows.Forms.ToolStripButton
            button.Text = text
            If Not image Is Nothing Then
                button.DisplayStyle = ToolStripItemDisplayStyle.Image
                button.Image = image
            Else
                button.DisplayStyle = ToolStripItemDisplayStyle.Text
            End If
            If Not tag Is Nothing Then
                button.Tag = tag
            End If
            Return button
        Else
            Dim button As New System.Windows.Forms.ToolStripSeparator
            Return button
        End If
    End Function

    '指定されたConfigにKeyBindカテゴリーを追加
    Public Function AddKeyBind(ByVal config As Config, ByVal key As String, ByVal commandlist As ConfigItemCollection) As Config
        ' The new category is named KeyBind and is what gets returned, not the config passed in,
        ' so callers add further settings to the returned object.
        Dim category As Config
        category = config.AddCategory("KeyBind", "@FirstItemValue", "")

        With category
            ' Key is a drop-down of key names. The five modifier columns are optional command
            ' drop-downs that start empty, so a binding may fill any subset of Normal, Shift,
            ' Control, Shift+Control and Alt.
            .Add("Key", "キー", key, ConfigTypes.DropDownList)
            .Add("Normal", "通常", "", ConfigTypes.DropDownCmd).Required = False
            .Add("Shift", "Shift", "", ConfigTypes.DropDownCmd).Required = False
            .Add("Control", "Control", "", ConfigTypes.DropDownCmd).Required = False
            .Add("ShiftControl", "Shift+Control", "", ConfigTypes.DropDownCmd).Required = False
            .Add("Alt", "Alt", "", ConfigTypes.DropDownCmd).Required = False
        End With

        ' The key choices come from the host's PluginApp.KeyList, while all five modifier columns
        ' share the same commandlist object as their choices.
        category.Item("Key").DefaultValues = PluginApp.KeyList
        category.Item("Normal").DefaultValues = commandlist
        category.Item("Shift").DefaultValues = commandlist
        category.Item("Control").DefaultValues = commandlist
        category.Item("ShiftControl").DefaultValues = commandlist
        category.Item("Alt").DefaultValues = commandlist

        Return category
    End Function


    ''' <summary>
    ''' Classifies a color by the integer mean of R, G and B and ignores alpha; a mean of 128 or
    ''' less counts as dark. For example, (200+100+60)\3 = 120 gives False, and (255+255+0)\3 = 170
    ''' gives True.
    ''' </summary>
    Public Function IsLight(ByVal color As System.Drawing.Color) As Boolean
        Dim c As Integer = 0
        ' Each channel is widened to Integer before adding, because in VB a Byte plus a Byte stays
        ' a Byte and the sum can reach 765.
        c = (CInt(color.R) + CInt(color.G) + CInt(color.B)) \ 3

        If c <= 128 Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Removes at most one trailing platform separator, so a path ending in two separators keeps
    ''' one. An empty string comes back unchanged.
    ''' </summary>
    Public Function ChompSep(ByVal path As String) As String
        If path.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
            Return path.Substring(0, path.Length - 1)
        End If
        Return path
    End Function

    ''' <summary>
    ''' Strips every double quote anywhere in the string, not just an enclosing pair.
    ''' </summary>
    Public Function ChompQ(ByVal filename As String) As String
        filename = filename.Replace("""", "")
        Return filename
    End Function

    Public Function AddSep(ByVal directory As String) As String
        ' Empty input stays empty instead of becoming a lone separator.
        If directory = "" Then Return ""
        ' A separator is appended only when it is missing, so C:\dir and C:\dir\ both become
        ' C:\dir\. ChompSep then turns the result back into C:\dir.
        If directory.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
            Return directory
        Else
            Return directory & System.IO.Path.DirectorySeparatorChar
        End If
    End Function

    ''' <summary>
    ''' Only the first character is checked. A path that starts with a quote comes back as it is,
    ''' even without a closing quote, and anything else is wrapped, so empty input becomes two
    ''' quotes.
    ''' </summary>
    Public Function AddQ(ByVal path As String) As String
        If path.StartsWith("""") Then Return path
        Return """" & path & """"
    End Function


    '指定した日にちより古いキャッシュを削除
    Public Sub ClearCache(Optional ByVal days As Integer = 0)
        ' Looks only at first-level entries of the temp path and deletes each qualifying subfolder
        ' with all its contents; loose files are kept. Age is counted in whole days since the last
        ' write, so the default days = 0 selects every subfolder. With days = 2, a folder written
        ' 47 hours ago counts as 1 day and is kept.
        If PluginApp.VFS.ExistsDirectory(PluginApp.VFS.TempPath) Then
            For Each fi As FileItem In New FileItemCollection(PluginApp.VFS.TempPath, "*", False)
                If fi.IsDirectory = True And (Now.Subtract(fi.LastWriteTime).Days >= days) Then
                    PluginApp.VFS.DeleteAll(fi.FullName)
                End If
            Next
        End If
    End Sub

    Public Function GetIcon(ByVal path As String, Optional ByVal large As Boolean = False) As System.Drawing.Bitmap
        Return PluginApp.Form.GetIcon(path, large)
    End Function

    Public Function GetHandle() As IntPtr
        Dim hWnd As IntPtr
        ' Returns the main form's handle only on the host's UI thread, because reading a form's
        ' Handle from another thread is a cross-thread access in Windows Forms. Callers on any
        ' other thread get the desktop window handle.
        If Threading.Thread.CurrentThread Is PluginApp.Thread Then
            hWnd = PluginApp.Form.Handle
        Else
            hWnd = APIWindow.GetDesktopWindow()
        End If
        Return hWnd
    End Function

    ''' <summary>
    ''' Paints a gradient-filled rectangle with optional one-pixel edges in three steps: pick colors
    ''' for the type, fill, then draw the edges selected in border. Only the Custom types read
    ''' colorcode, a packed ARGB value whose top byte is alpha. The default 0 is therefore fully
    ''' transparent black, and Custom3 replaces its alpha with 128.
    ''' </summary>
    Public Sub DrawVistaRectangele(ByVal g As System.Drawing.Graphics, ByVal rect As System.Drawing.Rectangle, ByVal type As DVRType, ByVal border As DVRBorder, Optional ByVal colorcode As Integer = 0)
        Dim TopC, TopBC, BottomC0, BottomC1, BorderC, ToolBorderC As System.Drawing.Color
        ' Each Case sets only the colors its fill uses. Two-band types set four gradient stops and
        ' a border color; Background, SelectedItem and the Custom types set just TopC, TopBC and
        ' BorderC. ToolBorderC is set only for ToolBar, whose bottom edge reads it. An integer
        ' outside the enum leaves every color at its default, Color.Empty.
        Select Case type
            Case DVRType.ListViewHeader1
                TopC = System.Drawing.Color.FromArgb(255, 255, 255)
                TopBC = System.Drawing.Color.FromArgb(255, 255, 255)
                BottomC0 = System.Drawing.Color.FromArgb(247, 248, 250)
                BottomC1 = System.Drawing.Color.FromArgb(238, 239, 241)
                BorderC = System.Drawing.Color.FromArgb(213, 213, 213)

            Case DVRType.ListViewHeader2
                TopC = System.Drawing.Color.FromArgb(242, 249, 252)
                TopBC = System.Drawing.Color.FromArgb(242, 249, 252)
                BottomC0 = System.Drawing.Color.FromArgb(225, 241, 249)
                BottomC1 = System.Drawing.Color.FromArgb(213, 233, 243)
                BorderC = System.Drawing.Color.FromArgb(150, 217, 249)

            Case DVRType.ListViewHeader3
                TopC = System.Drawing.Color.FromArgb(227, 247, 255)
                TopBC = System.Drawing.Color.FromArgb(227, 247, 255)
                BottomC0 = System.Drawing.Color.FromArgb(189, 237, 255)
                BottomC1 = System.Drawing.Color.FromArgb(180, 228, 248)
                BorderC = System.Drawing.Color.FromArgb(147, 201, 227)

            Case DVRType.ListViewHeader4
                TopC = System.Drawing.Color.FromArgb(188, 228, 249)
                TopBC = System.Drawing.Color.FromArgb(188, 228, 249)
                BottomC0 = System.Drawing.Color.FromArgb(141, 214, 247)
                BottomC1 = System.Drawing.Color.FromArgb(138, 209, 245)
                BorderC = System.Drawing.Color.FromArgb(147, 201, 227)

            Case DVRType.Menu
                TopC = System.Drawing.Color.FromArgb(254, 254, 255)
                TopBC = System.Drawing.Color.FromArgb(229, 234, 245)
                BottomC0 = System.Drawing.Color.FromArgb(212, 219, 237)
                BottomC1 = System.Drawing.Color.FromArgb(225, 230, 246)
                BorderC = System.Drawing.Color.FromArgb(182, 188, 204)

            Case DVRType.ToolBar
                TopC = System.Drawing.Color.FromArgb(212, 219, 237)
                TopBC = System.Drawing.Color.FromArgb(225, 230, 246)
                BottomC0 = System.Drawing.Color.FromArgb(225, 230, 246)
                BottomC1 = System.Drawing.Color.FromArgb(229, 234, 245)
                BorderC = System.Drawing.Color.FromArgb(254, 254, 255)
                ToolBorderC = System.Drawing.Color.FromArgb(212, 219, 237)

            Case DVRType.StrongPanel
                TopC = System.Drawing.Color.FromArgb(128, 168, 191)
                TopBC = System.Drawing.Color.FromArgb(59, 120, 156)
                BottomC0 = System.Drawing.Color.FromArgb(5, 75, 116)
                BottomC1 = System.Drawing.Color.FromArgb(75, 146, 170)
                BorderC = System.Drawing.Color.FromArgb(177, 201, 216)

            Case DVRType.StrongPanel2
                TopC = System.Drawing.Color.FromArgb(110, 142, 191)
                TopBC = System.Drawing.Color.FromArgb(85, 122, 181)
                BottomC0 = System.Drawing.Color.FromArgb(36, 75, 141)
                BottomC1 = System.Drawing.Color.FromArgb(81, 118, 182)
                BorderC = System.Drawing.Color.FromArgb(70, 92, 156)


            Case DVRType.Background
                TopC = System.Drawing.Color.FromArgb(254, 254, 255)
                TopBC = System.Drawing.Color.FromArgb(232, 232, 240)
                BorderC = System.Drawing.Color.FromArgb(192, 192, 192)

            Case DVRType.SelectedItem1
                ' These colors carry alpha 128, so the highlight blends with whatever is already
                ' drawn underneath.
                TopC = System.Drawing.Color.FromArgb(128, 237, 247, 251)
                TopBC = System.Drawing.Color.FromArgb(128, 171, 223, 249)
                BorderC = System.Drawing.Color.FromArgb(128, 45, 181, 252)

            Case DVRType.SelectedItem2
                TopC = System.Drawing.Color.FromArgb(128, 245, 245, 247)
                TopBC = System.Drawing.Color.FromArgb(128, 203, 203, 203)
                BorderC = System.Drawing.Color.FromArgb(128, 179, 179, 179)

            Case DVRType.Custom
                ' Derives the gradient end and the border by darkening the caller's color with
                ' AddPer. From RGB 200,100,50, TopBC is 5 percent darker at 190,95,48, and BorderC
                ' is 20 percent darker at 160,80,40.
                TopC = System.Drawing.Color.FromArgb(colorcode)
                TopBC = AddPer(TopC, -0.05)
                BorderC = AddPer(TopC, -0.2)

            Case DVRType.Custom2
                ' Same scheme as Custom with steeper darkening: 20 percent for the gradient end
                ' and 40 percent for the border.
                TopC = System.Drawing.Color.FromArgb(colorcode)
                TopBC = AddPer(TopC, -0.2)
                BorderC = AddPer(TopC, -0.4)

            Case DVRType.Custom3
                ' The caller's RGB is kept but alpha is forced to 128, and AddPer preserves alpha,
                ' so the fill and the border are both half transparent.
                Dim c As Color = System.Drawing.Color.FromArgb(colorcode)
                TopC = System.Drawing.Color.FromArgb(128, c.R, c.G, c.B)
                TopBC = AddPer(TopC, -0.2)
                BorderC = AddPer(TopC, -0.4)

        End Select


        ' High-quality smoothing and pixel offset apply only to the fills. Both are set back to
        ' Default, not to the caller's earlier settings, before the edges are drawn.
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
        ' The two-band fill gives the top third to the TopC-to-TopBC gradient and the rest to
        ' BottomC0-to-BottomC1. For a height of 30, tH is 10 and the lower band starts 10 rows
        ' down with height 21. A LinearGradientBrush cannot be built over a zero-height rectangle,
        ' so two-band types need a rect at least 3 high.
        Dim tH As Integer = rect.Height \ 3
        Select Case type
            ' These types fill the whole rectangle with one vertical gradient from TopC to TopBC
            ' and never read BottomC0 or BottomC1.
            Case PluginUtils.DVRType.SelectedItem1, PluginUtils.DVRType.SelectedItem2, PluginUtils.DVRType.Background, PluginUtils.DVRType.Custom, PluginUtils.DVRType.Custom2, PluginUtils.DVRType.Custom3
                Dim rct1 As Rectangle = New Rectangle(rect.Left, rect.Top, rect.Width, rect.Height)
                Dim lgbr1 As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(rct1, TopC, TopBC, Drawing2D.LinearGradientMode.Vertical)
                g.FillRectangle(lgbr1, rct1)

            Case Else
                Dim rct2 As Rectangle = New Rectangle(rect.Left, rect.Top, rect.Width, tH)
                Dim lgbr2 As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(rct2, TopC, TopBC, Drawing2D.LinearGradientMode.Vertical)
                g.FillRectangle(lgbr2, rct2)

                Dim rct3 As Rectangle = New Rectangle(rect.Left, rect.Top + tH, rect.Width, rect.Height - tH + 1)
                Dim lgbr3 As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(rct3, BottomC0, BottomC1, Drawing2D.LinearGradientMode.Vertical)
                g.FillRectangle(lgbr3, rct3)
        End Select

        g.SmoothingMode = Drawing2D.SmoothingMode.Default
        g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Default
        ' rx and by are the last pixel column and row inside rect, so for a rect at (0, 0) of 100
        ' by 20 the edges run to x 99 and y 19.
        Dim rx As Integer = rect.Left + rect.Width - 1
        Dim by As Integer = rect.Top + rect.Height - 1

        If (border And DVRBorder.Top) <> 0 Then g.DrawLine(New Pen(BorderC), rect.Left, rect.Top, rx, rect.Top)
        If (border And DVRBorder.Left) <> 0 Then g.DrawLine(New Pen(BorderC), rect.Left, rect.Top, rect.Left, by)
        If (border And DVRBorder.Right) <> 0 Then g.DrawLine(New Pen(BorderC), rx, rect.Top, rx, by)

        ' ToolBar draws its bottom edge in ToolBorderC; every other type uses BorderC for all four
        ' edges.
        If type <> DVRType.ToolBar Then
            If (border And DVRBorder.Bottom) <> 0 Then g.DrawLine(New Pen(BorderC), rect.Left, by, rx, by)
        Else
            If (border And DVRBorder.Bottom) <> 0 Then g.DrawLine(New Pen(ToolBorderC), rect.Left, by, rx, by)
        End If

    End Sub

    ''' <summary>
    ''' Scales each RGB channel by 1 + per, clamps it to 0..255 and keeps alpha. A negative per
    ''' darkens and a positive one brightens: 200 with per 0.5 gives 300, which is clamped to 255.
    ''' The Double products are stored in Integer variables, which rounds them, with half values
    ''' going to the even neighbour.
    ''' </summary>
    Private Function AddPer(ByVal color As Color, ByVal per As Double) As Color
        Dim red As Integer = CInt(color.R)
        Dim green As Integer = CInt(color.G)
        Dim blue As Integer = CInt(color.B)

        red = red + (red * per)
        green = green + (green * per)
        blue = blue + (blue * per)

        If red < 0 Then red = 0
        If green < 0 Then green = 0
        If blue < 0 Then blue = 0

        If red > 255 Then red = 255
        If green > 255 Then green = 255
        If blue > 255 Then blue = 255

        Return System.Drawing.Color.FromArgb(color.A, CInt(red), CInt(green), CInt(blue))
    End Function


    ''' <summary>
    ''' Inverts alpha blending: it solves ac = w*p + bc*(1 - p) per channel for the color w that,
    ''' drawn at opacity p over bc, gives ac. With ac red 150, bc red 100 and p 0.5, wr = (150 - 50)
    ''' / 0.5 = 200, and alpha 127.5 rounds to 128. p must be above 0 and at most 1, and each solved
    ''' channel must lie in 0..255, or FromArgb rejects it.
    ''' </summary>
    Private Function GetFC(ByVal ac As Color, ByVal bc As Color, ByVal p As Double) As Color
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer

        r = ac.R
        g = ac.G
        b = ac.B

        Dim br As Integer
        Dim bg As Integer
        Dim bb As Integer

        br = bc.R
        bg = bc.G
        bb = bc.B

        Dim wr As Integer
        Dim wg As Integer
        Dim wb As Integer

        wr = ((r - (br - (br * p))) / p)
        wg = ((g - (bg - (bg * p))) / p)
        wb = ((b - (bb - (bb * p))) / p)

        Dim f As Color = System.Drawing.Color.FromArgb(255 * p, CInt(wr), CInt(wg), CInt(wb))
        Return f
    End Function


End Class

'プラグインで使用
Public Class FileSystem

End Class

Public Class Process

    ''' <summary>
    ''' Blocks the calling thread; on the host's UI thread this also stops the window from
    ''' repainting for that time.
    ''' </summary>
    Public Sub Sleep(ByVal millisecond As Integer)
        System.Threading.Thread.Sleep(millisecond)
    End Sub

End Class

Public Class Window
    ''' <summary>
    ''' SendWait delivers keystrokes written in Windows Forms SendKeys syntax to the active window
    ''' and waits until they are processed.
    ''' </summary>
    Public Sub SendKeys(ByVal key As String)
        System.Windows.Forms.SendKeys.SendWait(key)
    End Sub
End Class


Public Class CodePageUtils
    Private Const bESC As Byte = &H1B
    Private Const bAT As Byte = &H40
    Private Const bDollar As Byte = &H24
    Private Const bAnd As Byte = &H26
    Private Const bOP As Byte = &H28
    Private Const bB As Byte = &H42
    Private Const bD As Byte = &H44
    Private Const bJ As Byte = &H4A
    Private Const bI As Byte = &H49
    ''' <summary>
    ''' The constructors read the file's leading bytes into _Data once. Detection, GetReader and
    ''' GetMemoryReader all work on this array, never on the file.
    ''' </summary>
    Private _Data() As Byte
    ''' <summary>
    ''' _FS is opened and closed inside the constructors only.
    ''' </summary>
    Private _FS As FileStream
    Private _ReadSize As Long
    Private _FileName As String
    Private _BufferSize As Long
    Private _CodePageSize As Integer
    Private _CodePageValue As CodePageValue

    ''' <summary>
    ''' Setting FileName, BufferSize or CodePageSize after construction only stores the value; it
    ''' neither reloads data nor reruns detection.
    ''' </summary>
    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property

    Public Property BufferSize As Long
        Get
            Return _BufferSize
        End Get
        Set(ByVal value As Long)
            _BufferSize = value
        End Set
    End Property

    Public Property CodePageSize As Integer
        Get
            Return _CodePageSize
        End Get
        Set(ByVal value As Integer)
            _CodePageSize = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as the detected value. Assigning it changes what the parameterless GetEncoding
    ''' returns without touching the loaded bytes.
    ''' </summary>
    Public Property CodePageValue As CodePageValue
        Get
            Return _CodePageValue
        End Get
        Set(ByVal value As CodePageValue)
            _CodePageValue = value
        End Set
    End Property

    ''' <summary>
    ''' Both sizes are in kilobytes: buffersize limits how much of the file is loaded, and
    ''' codepagesize how much of that is scanned. With codepagesize 4 and buffersize 64 on a 100 KB
    ''' file, 65536 bytes are loaded but only the first 4096 decide the encoding. A shorter file is
    ''' loaded whole, and an empty one gives an empty array.
    ''' </summary>
    Public Sub New(ByVal filename As String, ByVal codepagesize As Integer, ByVal buffersize As Long)
        _FileName = filename
        _ReadSize = 0
        _CodePageSize = (codepagesize * 1024)
        _BufferSize = (buffersize * 1024)
        _FS = Nothing

        Dim fi As FileItem = New FileItem(_FileName)
        If fi.Length < _BufferSize Then
            ReDim _Data(fi.Length - 1)
        Else
            ReDim _Data(_BufferSize - 1)
        End If
        _FS = New FileStream(_FileName, FileMode.Open, FileAccess.Read)
        _FS.Read(_Data, 0, _Data.Length)
        _FS.Close()
        _CodePageValue = CheckCode()
    End Sub

    ''' <summary>
    ''' Loads exactly the bytes that are scanned, codepagesize kilobytes or the whole file if
    ''' shorter, so readers from this instance see only the scanned sample.
    ''' </summary>
    Public Sub New(ByVal filename As String, ByVal codepagesize As Integer)
        _FileName = filename
        _ReadSize = 0
        _CodePageSize = codepagesize * 1024
        _FS = Nothing

        Dim fi As FileItem = New FileItem(_FileName)
        If fi.Length < _CodePageSize Then
            ReDim _Data(fi.Length - 1)
        Else
            ReDim _Data(_CodePageSize - 1)
        End If
        _FS = New FileStream(_FileName, FileMode.Open, FileAccess.Read)
        _FS.Read(_Data, 0, _Data.Length)
        _FS.Close()
        _CodePageValue = CheckCode()
    End Sub

    ''' <summary>
    ''' Decodes the in-memory sample, not the file, so text past the loaded bytes is never returned.
    ''' The encoding comes from value, not from CodePageValue. This StreamReader constructor also
    ''' detects byte order marks, so a mark at the start of the sample takes precedence.
    ''' </summary>
    Public Function GetReader(ByVal value As CodePageValue) As StreamReader
        Dim ms As MemoryStream = New MemoryStream(_Data)

        Dim Encoding As System.Text.Encoding = CodePageUtils.GetEncoding(value)
        If Encoding Is Nothing Then
            Encoding = System.Text.Encoding.GetEncoding("Shift_jis")
        End If

        Dim sr As New StreamReader(ms, Encoding)
        Return sr
    End Function

    ''' <summary>
    ''' Each call wraps the same _Data array in a new writable MemoryStream, so bytes written
    ''' through it change the shared sample.
    ''' </summary>
    Public Function GetMemoryReader() As MemoryStream
        Dim ms As MemoryStream = New MemoryStream(_Data)
        Return ms
    End Function


    ''' <summary>
    ''' Binary, the detection fallback, maps to code page 932 through the shared overload's Case
    ''' Else.
    ''' </summary>
    Public Function GetEncoding() As System.Text.Encoding
        Return Me.GetEncoding(_CodePageValue)
    End Function


    ''' <summary>
    ''' Runs four independent scans over the first BOL bytes, for UTF-16, Shift_JIS, UTF-8 and EUC.
    ''' Each scan counts bytes from the start until the first byte its rules reject, so a score
    ''' measures the length of the valid prefix, not the number of valid bytes in the sample. The
    ''' highest score wins only if it exceeds 90 percent of BOL - 5; otherwise the result is Binary.
    ''' </summary>
    Private Function CheckCode() As CodePageValue
        Dim n As Integer = 0, k As Integer = 0, s As Integer = 0, h As Integer = 0, c As Integer = 0, w As Integer = 0, a As Integer = 0, bv As Byte = 0, w2 As Integer = 0

        Dim BOL As Integer = 0
        Dim ccu As Integer = 0, cce As Integer = 0

        ' BOL is the scan length: CodePageSize bytes, or the whole loaded array if that is
        ' shorter. With the first constructor, bytes past CodePageSize are loaded but never
        ' scanned.
        If _CodePageSize >= _Data.Length Then
            BOL = _Data.Length
        Else
            BOL = _CodePageSize
        End If

        'UNICODE Check
        'Nに記録されたサイズと等しければUNICODE
        'UNICODEではLittleEndianである事が重要
        '0x00-0x08,0x0A-0x0C,0x0E-0x1F,0x7F等の制御コードを含んでいるか
        Dim rdi As Integer = 0
        ' Steps over byte pairs, so an odd final byte is never examined. A mark at offset 0 counts
        ' toward n and sets ccu to 1 for FE FF or 2 for FF FE. Only ccu = 2 reads the low byte
        ' first, so without a mark pairs are read high byte first.
        For rdi = 0 To BOL - 2 Step 2
            If rdi = 0 Then
                If _Data(rdi) = &HFE And _Data(rdi + 1) = &HFF Then
                    ccu = 1
                    n = n + 2
                    Continue For
                ElseIf _Data(rdi) = &HFF And _Data(rdi + 1) = &HFE Then
                    ccu = 2
                    n = n + 2
                    Continue For
                End If
            End If

            If ccu < 2 Then
                w2 = (_Data(rdi) * 256) + _Data(rdi + 1)
            Else
                w2 = (_Data(rdi + 1) * 256) + _Data(rdi)
            End If

            ' Tab, line feed, carriage return, 32 to 127 and four listed values are accepted
            ' outright. Any other value must fall in 880-1279, 8192-8959, 9312-9983, 12288-12543,
            ' 12800-13311, 19968-40959, 57344-59647, 63744-64255 or 65280-65519; otherwise it ends
            ' the scan. ASCII AB read as one pair is 65*256+66 = 16706, which is below 19968, so
            ' it stops the scan at once.
            Select Case w2
                Case 9, 10, 13, 32 To 127, 165, 177, 215, 247
                    n = n + 2
                    Continue For
            End Select

            'UNICODE中の漢字(第2水準位置を含む)範囲か
            If w2 < 880 Then
                Exit For
            ElseIf w2 > 1279 Then
                If w2 < 8192 Then
                    Exit For
                ElseIf w2 > 8959 Then
                    If w2 < 9312 Then
                        Exit For
                    ElseIf w2 > 9471 Then
                        If w2 < 9472 Then
                            Exit For
                        ElseIf w2 > 9983 Then
                            If w2 < 12288 Then
                                Exit For
                            ElseIf w2 > 12543 Then
                                If w2 < 12800 Then
                                    Exit For
                                ElseIf w2 > 13311 Then
                                    If w2 < 19968 Then
                                        Exit For
                                    ElseIf w2 > 40959 Then
                                        If w2 < 57344 Then
                                            Exit For
                                        ElseIf w2 > 59647 Then
                                            If w2 < 63744 Then
                                                Exit For
                                            ElseIf w2 > 64255 Then
                                                If w2 < 65280 Then
                                                    Exit For
                                                ElseIf w2 > 65519 Then
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            n = n + 2
        Next

        'SJISチェック
        For rdi = 0 To BOL - 2
            ' Shift_JIS rules: tab, LF, form feed, CR, 32-127 and 161-223 are single bytes, while
            ' 129-159 and 224-252 start a pair whose second byte must be 64-126 or 128-252. k
            ' counts accepted bytes and c counts pairs, so 0x82 0xA0 adds 2 to k and 1 to c. The
            ' index is advanced inside the loop to step over the second byte.
            bv = _Data(rdi)
            If (bv = 9) Or (bv = 10) Or (bv = 12) Or (bv = 13) Or ((bv >= 32) And (bv <= 127)) Or ((bv >= 161) And (bv <= 223)) Then
                k = k + 1
            ElseIf ((bv >= 129) And (bv <= 159)) Or ((bv >= 224) And (bv <= 252)) Then
                k = k + 1
                rdi = rdi + 1
                bv = _Data(rdi)
                If ((bv >= 64) And (bv <= 126)) Or ((bv >= 128) And (bv <= 252)) Then
                    k = k + 1
                    c = c + 1
                Else
                    Exit For
                End If
            Else
                Exit For
            End If
        Next

        'UTF8チェック
        'Nに記録されたサイズと等しいかチェック
        'スペースの無いUTF8に寄りなおす
        For rdi = 0 To BOL - 6

            ' w holds how many continuation bytes the lead byte announces. The loop stops six
            ' bytes before BOL, so reading up to five of them never leaves the scanned range.
            w = 0
            ' A mark at offset 0 adds 3 to s; the index rises by 2 here because Continue For adds
            ' the third.
            If rdi = 0 Then
                'BOMチェック
                If (_Data(0) = &HEF) And (_Data(1) = &HBB) And (_Data(2) = &HBF) Then
                    s = s + 3
                    rdi = rdi + 2
                    Continue For
                End If
            End If
            bv = _Data(rdi)

            ' Accepted lead bytes are tab, LF, CR and 32-127 standing alone, and C2-DF, E0-EF,
            ' F0-F7, F8-FB and FC-FD followed by 1 to 5 continuation bytes. Any other byte,
            ' including a stray 80-BF or another control code, ends the scan.
            Select Case bv
                Case 9, 10, 13, 32 To 127
                    s = s + 1
                Case &HC2 To &HDF
                    s = s + 1
                    w = 1
                Case &HE0 To &HEF
                    s = s + 1
                    w = 2
                Case &HF0 To &HF7
                    s = s + 1
                    w = 3
                Case &HF8 To &HFB
                    s = s + 1
                    w = 4
                Case &HFC To &HFD
                    s = s + 1
                    w = 5
                Case Else
                    Exit For
            End Select

            ' A continuation byte adds to s only if it matches 10xxxxxx. One that does not is
            ' skipped without ending the scan, so E3 81 82 adds 3 but E3 41 42 adds only 1, and 41
            ' and 42 are never examined as lead bytes.
            For a = 0 To (w - 1)
                rdi = rdi + 1
                If ((_Data(rdi) And &HC0) = &H80) Then
                    s = s + 1
                End If
            Next
        Next

        'EUCチェック
        For rdi = 0 To BOL - 2
            ' EUC rules: tab, LF, CR and 32-127 are single bytes, while 8E, 161-168, 173, 176-244
            ' and 249-252 start a pair whose second byte must be 161-254. h counts accepted bytes
            ' and cce counts pairs.
            bv = _Data(rdi)

            Select Case bv
                Case 9, 10, 13, 32 To 127
                    h = h + 1
                Case &H8E, 161 To 168, 173, 176 To 244, 249 To 252
                    h = h + 1
                    rdi = rdi + 1
                    bv = _Data(rdi)
                    If (bv >= 161) And (bv <= 254) Then
                        h = h + 1
                        cce = cce + 1
                    Else
                        Exit For
                    End If
                Case Else
                    Exit For
            End Select
        Next
        ' The threshold is 90 percent of BOL - 5, not of BOL. For BOL 1000 the best score must
        ' exceed 895.5, that is, reach 896 bytes. For BOL under 5 the threshold is negative, so a
        ' tiny sample always gets a named encoding.
        BOL = BOL - 5

        Dim x As New List(Of Integer)
        x.Add(n)
        x.Add(s)
        x.Add(k)
        x.Add(h)

        ' After the ascending sort, x(3) is the highest score. The checks below compare it with
        ' each named score in turn, so ties go to Shift_JIS, then EUC, then UTF-8, then UTF-16.
        x.Sort()

        If x(3) > (BOL * 0.9) Then
            ' This is checked before asking whose score is highest, so whenever k equals h above
            ' 0 the result is Shift_JIS or EUC. Whichever saw more two-byte characters wins, and
            ' EUC wins a tie. Pure ASCII gives k = h with c = cce = 0, so it comes out as EUC.
            ' When both scans reject the first byte (k = h = 0, as at a UTF-16 byte order mark),
            ' the highest score decides; an empty file then comes out as Shift_JIS.
            If k = h And k > 0 Then
                If c > cce Then
                    Return CodePageValue.ShiftJIS
                Else
                    Return CodePageValue.EUC
                End If
            ElseIf x(3) = k Then
                Return CodePageValue.ShiftJIS
            ElseIf x(3) = h Then
                Return CodePageValue.EUC
            ElseIf x(3) = s Then
                Return CodePageValue.UTF8
            ElseIf x(3) = n Then
                ' ccu is 2 only after an FF FE mark, so every other UTF-16 result is reported
                ' big-endian.
                If ccu < 2 Then
                    Return CodePageValue.UNICODEBE
                Else
                    Return CodePageValue.UNICODE
                End If
            End If
        End If
        Return CodePageValue.Binary
    End Function

    ''' <summary>
    ''' Maps a value to an encoding: Shift_JIS is code page 932 and EUC is code page 51932, and
    ''' Binary or any other value also gets 932.
    ''' </summary>
    Public Shared Function GetEncoding(ByVal value As CodePageValue) As System.Text.Encoding
        Select Case value
            Case CodePageValue.ShiftJIS
                Return System.Text.Encoding.GetEncoding(932)
            Case CodePageValue.EUC
                Return System.Text.Encoding.GetEncoding(51932)
            Case CodePageValue.UTF8
                Return System.Text.Encoding.UTF8
            Case CodePageValue.UNICODE
                Return System.Text.Encoding.Unicode
            Case CodePageValue.UNICODEBE
                Return System.Text.Encoding.BigEndianUnicode
            Case Else
                Return System.Text.Encoding.GetEncoding(932)
        End Select
    End Function
End Class
