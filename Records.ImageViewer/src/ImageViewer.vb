' Shows one image from the selected item in a plugin viewer. It supports scrolling, zoom and
' stretch modes, an optional Exif text overlay and simple in-place pixel edits. Selecting an item
' loads the file into a 32bpp ARGB copy, turned to match its Exif orientation. InitPictureBox then
' sizes the picture box and derives _Scale and the scroll-bar ranges from the stretch mode, and
' the Paint handler draws the visible slice and the Exif text. Keys, toolbar buttons and menu
' items all pass a command string to ExecuteCommand, wrapped in _Event so scroll-bar changes don't
' repaint mid-command, and then refresh once. Pixel edits lock the bitmap, copy its bytes out,
' change them and copy them back, so each GetBitmapData must be followed by SetBits.
Imports System
Imports System.Diagnostics
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.IO

Imports Records.RecordsLib
Imports Records.Filer


Partial Public Class ImageViewer
    Inherits ViewerBase

#Region "変数宣言"
    '多重書き込み防止用
    Private _Busy As Boolean

    '描画用の画像
    Private _Bitmap As Bitmap = Nothing

    'Exif情報
    Private _ExifItems As ExifItemCollection


    '1ピクセル分のビット深度
    Private _Format As PixelFormat

    'オリジナルサイズのファイル名称
    Private _FileName As String

    '伸縮方法
    Private _StretchMode As String = "NonStretch"

    '現在表示中の拡大率
    Private _Scale As Double

    '画像を真ん中に持っていくかどうかのフラグ
    Private _Center As Boolean = False


    '画像のシャープ(アンチエイリアス)フラグ
    Private _AntiAlias As Boolean = False

    'イベント取得中かどうかのフラグ
    Private _Event As Boolean = False

    ''' <summary>
    ''' Font and brushes for the Exif overlay, rebuilt from config by InitControl. The first brush
    ''' draws the text and the second draws its shadow, one pixel down and to the right.
    ''' </summary>
    Private _TextFont As Font
    Private _TextBrush1 As SolidBrush
    Private _TextBrush2 As SolidBrush
#End Region


#Region "プロパティ"
    ''' <summary>
    ''' Horizontal scroll offset in scaled pixels, clamped to 0 through Maximum minus LargeChange,
    ''' which is the furthest the thumb can go. Example: Maximum 2000 (scaled width) and LargeChange
    ''' 800 (box width) store a request of 1500 as 1200. When the bar is disabled, LargeChange is 0,
    ''' so the upper bound is Maximum itself.
    ''' </summary>
    Private Property ImageX() As Integer
        Get
            Return hscImageViewer.Value
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then
                value = 0
            End If
            If value > hscImageViewer.Maximum - hscImageViewer.LargeChange Then
                value = hscImageViewer.Maximum - hscImageViewer.LargeChange
            End If
            hscImageViewer.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Vertical counterpart of ImageX, with the same clamp against the vertical bar's Maximum minus
    ''' LargeChange.
    ''' </summary>
    Private Property ImageY() As Integer
        Get
            Return vscImageViewer.Value
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then
                value = 0
            End If
            If value > vscImageViewer.Maximum - vscImageViewer.LargeChange Then
                value = vscImageViewer.Maximum - vscImageViewer.LargeChange
            End If
            vscImageViewer.Value = value
        End Set
    End Property

#End Region

#Region "フォームイベント"
    ''' <summary>
    ''' キーダウンイベント
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Dim skey As String = ""
        Dim value As String = ""
        Dim found As Boolean = False
        Dim [exit] As Boolean = False
        Dim config As Config

        ' The modifier prefix is built in the fixed order Shift, Control, Alt, so Ctrl+Shift gives
        ' "ShiftControl" and no modifier gives "Normal". These strings are the child names looked
        ' up under the key's KeyBinds entry.
        If (keyData And Keys.Shift) <> 0 Then
            skey &= "Shift"
        End If
        If (keyData And Keys.Control) <> 0 Then
            skey &= "Control"
        End If
        If (keyData And Keys.Alt) <> 0 Then
            skey &= "Alt"
        End If
        If skey.Length = 0 Then
            skey = "Normal"
        End If

        ' Only the key-code part is looked up. A key node holds one command per modifier
        ' combination, and a combination without an entry runs nothing.
        value = PluginApp.Utils.GetKeyValue(keyData And Keys.KeyCode)
        If value <> "" Then
            config = MyConfig("KeyBinds").FindChild("Key", value)
            If Not (config Is Nothing) AndAlso Not (config(skey) Is Nothing) Then
                ' _Event keeps the scroll bars' ValueChanged handlers from repainting while the
                ' command moves them; a single Refresh follows instead.
                _Event = True
                found = ExecuteCommand(config(skey).Value)
                _Event = False
                Refresh()

            End If
        End If

        ' ExecuteCommand returns False only for an unknown command string, so any bound, known
        ' command consumes the key.
        If found Then
            Return True
        End If

        ' Arrow keys are swallowed even when unbound, so they never move focus between controls.
        Select Case keyData
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                Return True
            Case Else
        End Select

        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function

    Private Sub ImageViewer_Close(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Close
        ' Leaving the viewer also leaves full screen, so the host form is not left full-screen.
        If PluginApp.Form.FullScreen Then
            PluginApp.Form.FullScreen = False
        End If

    End Sub

    Private Sub ImageViewer_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' The viewer owns _Bitmap and releases it with itself.
        If Not (_Bitmap Is Nothing) Then
            _Bitmap.Dispose()
        End If
    End Sub
    Private Sub ImageViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Load and config reload both reset stretch mode, scale, fonts and colours through
        ' InitControl.
        InitControl()
    End Sub

    Private Sub ImageViewer_LoadConfig(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadConfig
        InitControl()
    End Sub

    Private Sub ImageViewer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedIndexChanged
        ' With an empty list there is nothing to show, so the current bitmap stays. Otherwise the
        ' item's full name is resolved through the VFS to the path LoadImage opens.
        If Items.Count > 0 Then
            Title = SelectedItem.FileName
            LoadImage(PluginApp.VFS.Get(SelectedItem.FullName))
        End If

    End Sub
#End Region
#Region "コントロール表示系"
#Region "イベント処理"

    Private Sub picImageViewer_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picImageViewer.MouseClick
        ' When ClickToNext is on, a left click goes to the next image and a right click to the
        ' previous; both wrap at the ends of the list.
        If _
            MyConfig("Common/ClickToNext").Value = True Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ExecuteCommand("ImageNext")
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                ExecuteCommand("ImagePrevious")
            End If
        End If
    End Sub

    Private Sub picImageViewer_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picImageViewer.MouseDoubleClick
        If MyConfig("Common/DoubleClickToExit").Value = True Then
            ExecuteCommand("ExitViewer")
        End If

    End Sub

    Private Sub picImageViewer_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picImageViewer.Paint
        ' The Exif text is drawn after the image so it sits on top, and nothing is drawn until a
        ' bitmap exists.
        If Not (_Bitmap Is Nothing) Then
            DrawImage(e.Graphics)
            DrawExif(e.Graphics)
        End If

    End Sub

    Private Sub picImageViewer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles picImageViewer.Resize
        ' Resizing reruns the layout, so stretch modes follow the window size and the scroll
        ' ranges match the new box.
        If Not (_Bitmap Is Nothing) Then
            InitPictureBox()
            Refresh()
        End If
    End Sub

    Private Sub hscImageViewer_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles hscImageViewer.ValueChanged
        ' A user scroll repaints here. This is skipped while _Center is set, because DrawImage
        ' writes the bar values itself during paint, and while _Event is set, because the
        ' command's caller refreshes once afterwards.
        If Not _Center And Not _Event Then
            Refresh()
        End If
    End Sub

    Private Sub vscImageViewer_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vscImageViewer.ValueChanged
        If Not _Center And Not _Event Then
            Refresh()
        End If
    End Sub

    Private Sub ToolBarButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlsImageZoomIn.Click, tlsImageZoomOut.Click, tlsImageNext.Click, tlsImagePrevious.Click, tlsImageCopy.Click, tlsImageFullScreen.Click
        ' Each button's Tag holds the command string that ExecuteCommand dispatches on.
        Dim tb As ToolStripButton = CType(sender, ToolStripButton)
        _Event = True
        ExecuteCommand(tb.Tag)
        _Event = False
        Refresh()
    End Sub

    Private Sub tlsEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlsEdit_Copy.Click, tlsEdit_HorizonFlip.Click, tlsEdit_LeftFlip.Click, tlsEdit_RightFlip.Click, tlsEdit_VerticalFlip.Click, tlsEdit_Light.Click, tlsEdit_Dark.Click, tlsEdit_IEMask.Click, tlsEdit_IEMask2.Click, tlsEdit_IEMask3.Click
        Dim mi As ToolStripItem = sender
        _Event = True
        ExecuteCommand(mi.Tag)
        _Event = False
        Refresh()
    End Sub

    Private Sub tlsView_ScaleItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tlsView_Scale_100.Click, tlsView_Scale_150.Click, tlsView_Scale_200.Click, tlsView_Scale_400.Click, tlsView_Scale_50.Click, tlsView_Scale_800.Click
        ' The Tag must be a number that Double.Parse accepts and becomes _Scale directly, so 2
        ' means 200%. The mode is forced to NonStretch so InitPictureBox keeps this scale rather
        ' than computing one, and _Center recentres on the next paint.
        Dim mi As ToolStripMenuItem = sender
        _Center = True
        _StretchMode = "NonStretch"
        _Scale = Double.Parse(mi.Tag)
        InitPictureBox()
        Refresh()

    End Sub

    Private Sub tlsView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlsView_StretchLookLarge.Click, tlsView_StretchHeight.Click, tlsView_StretchFull.Click, tlsView_StretchWidth.Click, tlsView_Strtech.Click, tlsView_Reload.Click, tlsView_FullScreen.Click, tlsView_Exif.Click
        ' Same dispatch as the toolbar: the item's Tag is the command, and one refresh follows.
        Dim tsmi As ToolStripItem = CType(sender, ToolStripItem)
        _Event = True
        ExecuteCommand(tsmi.Tag)
        _Event = False
        Refresh()
    End Sub

#End Region
#End Region
#Region "プラグインインターフェイス"
    Public Overrides Function IsSupport(ByVal filename As String) As Boolean
        ' The extension is upper-cased first, so the match ignores case; ".Jpg" is accepted.
        Select Case PluginApp.VFS.GetExtension(filename).ToUpper
            Case ".BMP", ".GIF", ".PNG", ".JPG", ".JPEG", ".TIF", ".TIFF", ".ICO"
                Return True
        End Select
        Return False
    End Function
#End Region
#Region "Function/Sub"
    ''' <summary>
    ''' コントロールの初期化
    ''' </summary>
    Private Sub InitControl()
        ' Clears the re-entry guard, takes the stretch mode from config and resets the zoom to
        ' 100%.
        _Busy = False
        _StretchMode = MyConfig("View/StretchMode").Value
        _Scale = 1

        _TextFont = MyConfig("View/Fonts/Text").GetFont
        _TextBrush1 = New SolidBrush(MyConfig("View/Colors/Text").GetColor)
        _TextBrush2 = New SolidBrush(MyConfig("View/Colors/TextShadow").GetColor)

        ' The Exif menu check is the switch DrawExif reads on every paint.
        tlsView_Exif.Checked = MyConfig("Exif/View").Value
        BackColor = MyConfig("View/Colors/Background").GetColor

        Refresh()
    End Sub
    ''' <summary>
    ''' 画像のロード
    ''' </summary>
    Private Sub LoadImage(ByVal path As String)
        ' Kept so Reload and the config dialog can load the same file again.
        _FileName = path
        If Not (_Bitmap Is Nothing) Then
            _Bitmap.Dispose()
            _Bitmap = Nothing
        End If

        Try
            ' The decoded file is drawn into a fresh 32bpp ARGB bitmap, so every pixel edit can
            ' assume 4 bytes per pixel in B, G, R, A order. The file's own format is kept in
            ' _Format only for the status text.
            Dim img As Bitmap = New Bitmap(path)
            _ExifItems = Nothing
            ' If reading the property items throws, _ExifItems stays Nothing and the image still
            ' shows without an overlay.
            Try
                If Not (img.PropertyItems Is Nothing) Then
                    _ExifItems = New ExifItemCollection(img.PropertyItems)
                End If
            Catch ex As Exception

            End Try
            _Bitmap = New Bitmap(img.Width, img.Height, PixelFormat.Format32bppArgb)
            _Format = img.PixelFormat
            Dim g As Graphics = Graphics.FromImage(_Bitmap)
            g.DrawImage(img, 0, 0, img.Width, img.Height)
            If Not (_ExifItems Is Nothing) Then
                If Not (_ExifItems("Orientation") Is Nothing) Then
                    ' The first value of the Orientation tag picks the turn or mirror that makes
                    ' the stored pixels upright. Values outside 1 to 8 leave the bitmap as
                    ' decoded.
                    Select Case CInt(_ExifItems("Orientation").Value(0))
                        Case 1
                            ' Nothing...
                        Case 2
                            ' Mono's libgdiplus loses a flip without a turn once the bitmap has
                            ' been drawn on, so each flip here is a turn back and a turn with a
                            ' flip.
                            _Bitmap.RotateFlip(RotateFlipType.Rotate270FlipNone)
                            _Bitmap.RotateFlip(RotateFlipType.Rotate90FlipX)
                        Case 3
                            ' 上下反転後左右反転
                            _Bitmap.RotateFlip(RotateFlipType.Rotate180FlipNone)
                        ' 90 plus 90 is a half turn, and with the X flip this nets to a
                        ' top-to-bottom mirror.
                        Case 4
                            _Bitmap.RotateFlip(RotateFlipType.Rotate90FlipNone)
                            _Bitmap.RotateFlip(RotateFlipType.Rotate90FlipX)
                        Case 5
                            ' 上下反転後右90度回転
                            _Bitmap.RotateFlip(RotateFlipType.Rotate90FlipX)
                        ' Rotate90FlipNone turns the bitmap a quarter turn clockwise; case 8 turns
                        ' it the other way.
                        Case 6
                            _Bitmap.RotateFlip(RotateFlipType.Rotate90FlipNone)
                        ' A three-quarter turn followed by an X flip: a turn and a mirror combined
                        ' into one call.
                        Case 7
                            _Bitmap.RotateFlip(RotateFlipType.Rotate270FlipX)
                        Case 8
                            _Bitmap.RotateFlip(RotateFlipType.Rotate270FlipNone)
                    End Select
                End If
            End If
            ' The decoded source is released as soon as its pixels are copied; only _Bitmap is
            ' kept.
            img.Dispose()

            InitPictureBox()

            ' Example text: "1,920 x 1,080(Format24bppRgb)". The size is after the orientation
            ' turn and the format is the file's, not the copy's.
            tlsSize.Text = String.Format("{0:###,##0} x {1:###,##0}({2})", _Bitmap.Width, _Bitmap.Height, _Format.ToString)
        Catch ex As Exception
            ' On any failure, a 120 by 16 bitmap carrying the message replaces the image, so the
            ' layout and paint code still find a non-null bitmap.
            _Bitmap = New Bitmap(120, 16, PixelFormat.Format32bppArgb)
            Dim g As Graphics = Graphics.FromImage(_Bitmap)
            g.DrawString("未対応のフォーマットです。", Font, Brushes.Red, 0, 0)
            _Format = _Bitmap.PixelFormat
            InitPictureBox()
            tlsSize.Text = ""
        End Try
        Refresh()

    End Sub
    ''' <summary>
    ''' 画像の描画
    ''' </summary>
    ''' <param name="g">描画先GDI+</param>
    Private Sub DrawImage(ByVal g As Graphics)
        ' With no bitmap there is nothing to draw.
        If _Bitmap Is Nothing Then
            Return
        End If
        ' _Busy blocks re-entry: writing the scroll bar values below can raise events that
        ' repaint, and FullScreen sets it to hold off drawing while the host switches.
        If _Busy Then
            Return
        End If
        _Busy = True

        Try
            Dim pb As PictureBox = picImageViewer
            Dim drect As Rectangle = New Rectangle(0, 0, 0, 0)
            Dim srect As Rectangle = New Rectangle(0, 0, 0, 0)
            ' Scroll values are offsets in scaled pixels, and Maximum is the scaled image size set
            ' by InitPictureBox.
            Dim vh As Integer = hscImageViewer.Value
            Dim vv As Integer = vscImageViewer.Value
            Dim mh As Integer = hscImageViewer.Maximum
            Dim mv As Integer = vscImageViewer.Maximum
            ' Centring runs once per request. The horizontal offset is set to the middle of the
            ' range, and the vertical offset ends at 0 so the image shows from its top. A negative
            ' horizontal value (image narrower than the box) is not written to the bar.
            If _Center Then
                vh = CInt((mh - pb.Width) / 2)
                vv = CInt((mv - pb.Height) / 2)
                vv = 0
                If vh >= 0 Then
                    hscImageViewer.Value = vh
                End If
                If vv >= 0 Then
                    vscImageViewer.Value = vv
                End If
                _Center = False
            End If

            ' When the scaled image is wider than the box, only the slice under the window is
            ' drawn: the source X is offset / scale and the source width is bitmap width × box
            ' width / scaled width. Example: a 1000 px bitmap at scale 2 gives mh 2000; with a 800
            ' px box and offset 600, the source is X 300, width 400, stretched into 800
            ' destination pixels.
            If pb.Width < mh Then
                drect.X = 0
                drect.Width = pb.Width
                srect.X = Fix(vh / _Scale)
                srect.Width = Fix((_Bitmap.Width * pb.Width) / mh)
            Else
                ' The image fits across, so it is drawn whole at its scaled width and centred.
                ' Example: box 1000, scaled width 500 gives a destination X of 250.
                drect.X = CInt((pb.Width - mh) / 2)
                drect.Width = mh
                srect.X = 0
                srect.Width = _Bitmap.Width
            End If

            ' Same rule vertically: slice and scroll when taller than the box, otherwise draw
            ' whole and centre.
            If pb.Height < mv Then
                drect.Y = 0
                drect.Height = pb.Height
                srect.Y = Fix(vv / _Scale)
                srect.Height = Fix((_Bitmap.Height * pb.Height) / mv)
            Else
                drect.Y = CInt((pb.Height - mv) / 2)
                drect.Height = mv
                srect.Y = 0
                srect.Height = _Bitmap.Height
            End If
            ' An unrecognised algorithm name leaves the interpolation mode untouched. The mode is
            ' set back to Default after drawing.
            Select Case MyConfig("Common/ViewAlgorithm").Value
                Case "None"
                    g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                Case "Low"
                    g.InterpolationMode = Drawing2D.InterpolationMode.Low
                Case "High"
                    g.InterpolationMode = Drawing2D.InterpolationMode.High
            End Select
            g.DrawImage(_Bitmap, drect, srect, GraphicsUnit.Pixel)
            g.InterpolationMode = Drawing2D.InterpolationMode.Default

        Catch ex As Exception

        End Try
        ' Cleared outside the Try, so a failed draw still lets the next paint through.
        _Busy = False
    End Sub
    ''' <summary>
    ''' Draws each enabled Exif tag as a line of shadowed text in the configured corner. The first
    ''' pass only measures the block (widest line and total height), because corner placement needs
    ''' the size first; the second pass draws. A tag shows only when an Exif/Switch/&lt;TagName&gt;
    ''' node exists with a True value.
    ''' </summary>
    Private Sub DrawExif(ByVal g As Graphics)
        Dim i As Integer
        Dim j As Integer
        Dim x As Integer
        Dim y As Integer
        Dim maxy As Integer
        Dim maxx As Integer

        If _ExifItems Is Nothing Then
            Return
        End If
        If Not tlsView_Exif.Checked Then
            Return
        End If
        j = 0
        maxx = 0
        maxy = 0
        For Each exif As ExifItem In _ExifItems
            Dim config As Config = MyConfig.SelectSingleNode("Exif/Switch/" & exif.TagName)
            If Not (config Is Nothing) Then
                If config.Value = True Then
                    Dim value As String = ""
                    ' Non-string values are joined with single spaces, and Nothing entries are
                    ' left out. String-typed values use the first element only.
                    If exif.Type <> ExifItem.ExifType.ETString Then
                        For j = 0 To exif.Value.Length - 1
                            If value.Length > 0 Then
                                value &= " "
                            End If
                            If Not (exif.Value(j) Is Nothing) Then
                                value &= exif.Value(j).ToString()
                            End If
                        Next
                    Else
                        value = CStr(exif.Value(0))
                    End If
                    ' Typographic measurement gives the tight text width. The widest line is kept
                    ' in maxx, and each shown line adds one font height to maxy.
                    Dim size As SizeF = g.MeasureString(String.Format("{0} {1}", exif.TagName, value), _TextFont, New Point(0, 0), StringFormat.GenericTypographic)
                    If maxx < size.Width Then
                        maxx = CInt(size.Width)
                    End If
                    maxy += _TextFont.Height
                End If
            End If
        Next

        y = 0
        x = 0
        ' Corners are measured from the viewer's Width and Height, inset by the config margins.
        ' Right and bottom placements also step past a visible scroll bar. Example: Width 800,
        ' maxx 200, MarginX 10 and a 17 px vertical bar give x = 573. An unknown position draws at
        ' 0, 0.
        Select Case MyConfig("Exif/Position").Value
            Case "LeftTop"
                x = MyConfig("Exif/MarginX").Value
                y = MyConfig("Exif/MarginY").Value
            Case "RightTop"
                x = Width - maxx - MyConfig("Exif/MarginX").Value
                y = MyConfig("Exif/MarginY").Value
                If vscImageViewer.Visible Then
                    x -= vscImageViewer.Width
                End If
            Case "LeftBottom"
                x = MyConfig("Exif/MarginX").Value
                y = Height - maxy - MyConfig("Exif/MarginY").Value
                If hscImageViewer.Visible Then
                    y -= hscImageViewer.Height
                End If
            Case "RightBottom"
                x = Width - maxx - MyConfig("Exif/MarginX").Value
                y = Height - maxy - MyConfig("Exif/MarginY").Value
                If vscImageViewer.Visible Then
                    x -= vscImageViewer.Width
                End If
                If hscImageViewer.Visible Then
                    y -= hscImageViewer.Height
                End If
        End Select
        i = 0
        For Each exif As ExifItem In _ExifItems
            Dim config As Config = MyConfig.SelectSingleNode("Exif/Switch/" & exif.TagName)
            If Not (config Is Nothing) Then
                If config.Value = True Then
                    Dim value As String = ""
                    If exif.Type <> ExifItem.ExifType.ETString Then
                        For j = 0 To exif.Value.Length - 1
                            If value.Length > 0 Then
                                value &= " "
                            End If
                            If Not (exif.Value(j) Is Nothing) Then
                                value &= exif.Value(j).ToString()
                            End If
                        Next
                    Else
                        value = CStr(exif.Value(0))
                    End If
                    ' The shadow is drawn first, one pixel down and right, then the text over it.
                    ' i advances one font height per line.
                    g.DrawString(String.Format("{0} {1}", config.Label, value), _TextFont, _TextBrush2, x + 1, y + i + 1)
                    g.DrawString(String.Format("{0} {1}", config.Label, value), _TextFont, _TextBrush1, x, y + i)
                    i += _TextFont.Height
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' 各種イベントを引き受ける。
    ''' </summary>
    ''' <param name="command">コマンド文字列</param>
    ''' <returns>コマンドを処理した場合True、処理しなかった場合はFalseを返す。</returns>
    Private Function ExecuteCommand(ByVal command As String) As Boolean
        ' The first Select resolves the combined scroll-or-switch commands to a concrete one. The
        ' second runs it. Any exception shows an UnknownError message and the method still returns
        ' True.
        Try
            Select Case command
                ' Each combined command scrolls when its bar is visible and enabled, that is when
                ' the image overflows the box that way, and otherwise switches image. Both
                ' spellings are accepted.
                Case "ImageUpOrPrevius", "ImageUpOrPrevious"
                    If vscImageViewer.Visible And vscImageViewer.Enabled Then
                        command = "ImageUp"
                    Else
                        command = "ImagePrevious"
                    End If
                Case "ImageDownOrNext"
                    If vscImageViewer.Visible And vscImageViewer.Enabled Then
                        command = "ImageDown"
                    Else
                        command = "ImageNext"
                    End If
                Case "ImageRightOrNext"
                    If hscImageViewer.Visible And hscImageViewer.Enabled Then
                        command = "ImageRight"
                    Else
                        command = "ImageNext"
                    End If
                Case "ImageLeftOrPrevious"
                    If hscImageViewer.Visible And hscImageViewer.Enabled Then
                        command = "ImageLeft"
                    Else
                        command = "ImagePrevious"
                    End If
            End Select

            ' The scale and scaled size before the command; zoom uses w and h to keep the same
            ' image point under the box centre.
            Dim before_scale As Double = _Scale
            Dim w As Integer
            Dim h As Integer
            If Not (_Bitmap Is Nothing) Then
                w = CInt(Fix(_Bitmap.Width * _Scale))
                h = CInt(Fix(_Bitmap.Height * _Scale))
            End If

            Select Case command
                Case "Edit"
                    ' Runs only when Type is non-empty, passing the selected item's full path to
                    ' FilerScript.Edit.
                    If Type.Length > 0 Then
                        FilerScript.Edit(Type, SelectedItem.FullName, 1)
                    End If
                Case "ImageCopy"
                    ' Copies the current bitmap, including any turns and pixel edits made since
                    ' loading.
                    Clipboard.Clear()
                    Clipboard.SetImage(_Bitmap)
                Case "ImageRightFlip"
                    ' A quarter turn swaps width and height, so InitPictureBox must rebuild the
                    ' scroll ranges.
                    _Bitmap.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    InitPictureBox()
                Case "ImageLeftFlip"
                    _Bitmap.RotateFlip(RotateFlipType.Rotate270FlipNone)
                    InitPictureBox()
                ' 270 plus 90 is a full turn, so only the X flip remains and left and right swap.
                Case "ImageVerticalFlip"
                    ' Flips are made of two turns, as in LoadImage (libgdiplus).
                    _Bitmap.RotateFlip(RotateFlipType.Rotate270FlipNone)
                    _Bitmap.RotateFlip(RotateFlipType.Rotate90FlipX)
                    InitPictureBox()
                ' 90 plus 90 is a half turn; with the X flip, top and bottom swap.
                Case "ImageHorizonFlip"
                    _Bitmap.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    _Bitmap.RotateFlip(RotateFlipType.Rotate90FlipX)
                    InitPictureBox()
                Case "ImageUp"
                    ' Scrolls by a tenth of the box height, rounded to Integer, with the property
                    ' clamping the result. Example: a 600 px box moves 60 px.
                    ImageY = ImageY - picImageViewer.Height / 10
                Case "ImageDown"
                    ImageY = ImageY + picImageViewer.Height / 10
                Case "ImageLeft"
                    ImageX = ImageX - picImageViewer.Width / 10
                Case "ImageRight"
                    ImageX = ImageX + picImageViewer.Width / 10
                ' Raises brightness by multiplying each B, G, R byte by 1.1 and capping at 255;
                ' the alpha byte is untouched. Example: 100 becomes 110 and 240 becomes 255. The
                ' progress bar advances once per row.
                Case "ImageLight" '輝度を上げる
                    Dim bitmapData As System.Drawing.Imaging.BitmapData = GetBitmapData(_Bitmap)
                    Dim bits As Byte() = GetBits(bitmapData)
                    Dim r As Integer
                    Dim g As Integer
                    Dim b As Integer
                    tlsProgress.Minimum = 0
                    tlsProgress.Value = 0
                    tlsProgress.Maximum = _Bitmap.Height - 1
                    tlsProgress.Visible = True
                    Dim i As Integer = 0
                    For y As Integer = 0 To _Bitmap.Height - 1
                        tlsProgress.Value = y
                        For x As Integer = 0 To _Bitmap.Width - 1
                            ' Bytes are walked linearly, 4 per pixel. This relies on rows being
                            ' exactly Width×4 bytes, as they are for the 32bpp bitmap LoadImage
                            ' builds.
                            b = CInt(bits(i + 0) * 1.1)
                            g = CInt(bits(i + 1) * 1.1)
                            r = CInt(bits(i + 2) * 1.1)
                            If b > 255 Then
                                b = 255
                            End If
                            If g > 255 Then
                                g = 255
                            End If
                            If r > 255 Then
                                r = 255
                            End If
                            bits(i + 0) = CByte(b)
                            bits(i + 1) = CByte(g)
                            bits(i + 2) = CByte(r)
                            i += 4
                        Next
                    Next
                    tlsProgress.Visible = False
                    SetBits(_Bitmap, bitmapData, bits)
                Case "ImageDark" '輝度を下げる
                    Dim bitmapData As System.Drawing.Imaging.BitmapData = GetBitmapData(_Bitmap)
                    Dim bits As Byte() = GetBits(bitmapData)
                    Dim r As Integer
                    Dim g As Integer
                    Dim b As Integer
                    tlsProgress.Minimum = 0
                    tlsProgress.Value = 0
                    tlsProgress.Maximum = _Bitmap.Height - 1
                    tlsProgress.Visible = True
                    Dim i As Integer = 0
                    For y As Integer = 0 To _Bitmap.Height - 1
                        tlsProgress.Value = y
                        For x As Integer = 0 To _Bitmap.Width - 1
                            ' Multiplying by 0.9 never exceeds 255, so no cap is needed. CInt
                            ' rounds halves to even, so 200 becomes 180 and 5 becomes 4.
                            b = CInt(bits(i + 0) * 0.9)
                            g = CInt(bits(i + 1) * 0.9)
                            r = CInt(bits(i + 2) * 0.9)
                            bits(i + 0) = CByte(b)
                            bits(i + 1) = CByte(g)
                            bits(i + 2) = CByte(r)
                            i += 4
                        Next
                    Next
                    tlsProgress.Visible = False
                    SetBits(_Bitmap, bitmapData, bits)
                ' Adds ZoomValue percent, so 25 adds 0.25. A step that crosses 100% from below
                ' stops at exactly 100% (0.9 becomes 1, not 1.15), and the result is capped at
                ' 800%.
                Case "ImageZoomIn"
                    _StretchMode = "NonStretch"
                    _Scale += CDbl(MyConfig("Common/ZoomValue").Value) / 100
                    If before_scale < 1 And _Scale > 1 Then
                        _Scale = 1
                    End If
                    If _Scale > 8 Then
                        _Scale = 8
                    End If
                    Dim num_w As Integer = CInt(Fix(_Bitmap.Width * _Scale))
                    Dim num_h As Integer = CInt(Fix(_Bitmap.Height * _Scale))

                    InitPictureBox()

                    ' Keeps the image point under the box centre fixed. move is the centre in old
                    ' scaled pixels, ratio is its fraction of the old width, and the new offset is
                    ' new width × ratio minus half the box. Example: old w 1000, box 400, ImageX
                    ' 300 gives ratio 0.5; at new width 1500, ImageX becomes 550.
                    If hscImageViewer.Enabled Then
                        Dim move As Double
                        Dim ratio As Double
                        move = ImageX + picImageViewer.Width \ 2
                        ratio = move / w
                        ImageX = CInt((num_w * ratio) - picImageViewer.Width \ 2)
                    End If
                    If vscImageViewer.Enabled Then
                        Dim move As Double
                        Dim ratio As Double
                        move = ImageY + picImageViewer.Height \ 2
                        ratio = move / h
                        ImageY = CInt((num_h * ratio) - picImageViewer.Height \ 2)

                    End If
                ' Mirror of zoom in: a step that crosses 100% from above stops at 100%, the floor
                ' is 10%, and the centre is kept by the same ratio.
                Case "ImageZoomOut"
                    _StretchMode = "NonStretch"
                    _Scale -= CDbl(MyConfig("Common/ZoomValue").Value) / 100
                    If before_scale > 1 And _Scale < 1 Then
                        _Scale = 1
                    End If
                    If _Scale < 0.1 Then
                        _Scale = 0.1
                    End If
                    InitPictureBox()
                    Dim num_w As Integer = CInt(Fix(_Bitmap.Width * _Scale))
                    Dim num_h As Integer = CInt(Fix(_Bitmap.Height * _Scale))
                    If hscImageViewer.Enabled Then
                        Dim move As Double
                        Dim ratio As Double
                        move = ImageX + picImageViewer.Width \ 2
                        ratio = move / w
                        ImageX = CInt((num_w * ratio) - picImageViewer.Width \ 2)
                    End If
                    If vscImageViewer.Enabled Then
                        Dim move As Double
                        Dim ratio As Double
                        move = ImageY + picImageViewer.Height \ 2
                        ratio = move / h
                        ImageY = CInt((num_h * ratio) - picImageViewer.Height \ 2)
                    End If
                Case "ImageNext"
                    ' Moves to the next item, wrapping to the first after the last. _Center makes
                    ' the first paint of the new image centred.
                    _Center = True
                    If SelectedIndex < Items.Count - 1 Then
                        SelectedIndex += 1
                    Else
                        SelectedIndex = 0
                    End If
                Case "ImagePrevious"
                    ' Moves to the previous item, wrapping from the first to the last.
                    _Center = True
                    If SelectedIndex > 0 Then
                        SelectedIndex -= 1
                    Else
                        SelectedIndex = Items.Count - 1
                    End If
                Case "ExitViewer"
                    ' In full screen, the first exit only leaves full screen. Otherwise the viewer
                    ' removes itself from the host.
                    If PluginApp.Form.FullScreen Then
                        PluginApp.Form.FullScreen = False
                        Title = Title
                    Else
                        PluginApp.Form.FullScreen = False
                        PluginApp.Plugins.RemoveControl(Me)
                    End If
                Case "NonStretch", "Stretch", "StretchWidth", "StretchHeight", "StretchLookLarge", "StretchFull"
                    ' Stores the mode and recentres. NonStretch resets to 100%, and every other
                    ' mode gets its scale from InitPictureBox.
                    _Center = True
                    If command = "NonStretch" Then
                        _Scale = 1
                    End If
                    _StretchMode = command
                    InitPictureBox()
                Case "Reload"
                    ' Reads the file again, discarding turns and pixel edits made since it was
                    ' loaded.
                    LoadImage(_FileName)
                Case "IEMask"
                    ' Paints every other pixel in a checkerboard with the ActiveCaption colour,
                    ' keeping alpha. Each row starts at offset k = y Mod 2 and steps 8 bytes (two
                    ' pixels), so row 0 paints x = 0, 2, 4… and row 1 paints x = 1, 3, 5….
                    Dim c As Color
                    c = PluginApp.Colors.ActiveCaption
                    Dim bitmapData As System.Drawing.Imaging.BitmapData = GetBitmapData(_Bitmap)
                    Dim bits As Byte() = GetBits(bitmapData)
                    Dim k As Integer
                    Dim i As Integer
                    tlsProgress.Minimum = 0
                    tlsProgress.Value = 0
                    tlsProgress.Maximum = _Bitmap.Height - 1
                    tlsProgress.Visible = True
                    For y As Integer = 0 To _Bitmap.Height - 1
                        tlsProgress.Value = y
                        k = y Mod 2
                        i = _Bitmap.Width * y * 4 + k * 4
                        For x As Integer = k To _Bitmap.Width - 1 Step 2
                            bits(i + 0) = c.B
                            bits(i + 1) = c.G
                            bits(i + 2) = c.R
                            i += 8
                        Next
                    Next
                    tlsProgress.Visible = False
                    SetBits(_Bitmap, bitmapData, bits)

                Case "IEMask2"
                    ' Uses the same checkerboard as IEMask, but each chosen pixel becomes the
                    ' average of its existing neighbours to the right, left, above and below. Edge
                    ' neighbours that don't exist are left out of the count c; the corner at 0,0
                    ' averages two. Those neighbours are all on the other checkerboard colour, so
                    ' none is changed in this pass and the order of visits doesn't matter.
                    Dim bitmapData As System.Drawing.Imaging.BitmapData = GetBitmapData(_Bitmap)
                    Dim bits As Byte() = GetBits(bitmapData)
                    Dim k As Integer
                    Dim i As Integer
                    tlsProgress.Minimum = 0
                    tlsProgress.Value = 0
                    tlsProgress.Maximum = _Bitmap.Height - 1
                    tlsProgress.Visible = True
                    For y As Integer = 0 To _Bitmap.Height - 1
                        tlsProgress.Value = y
                        k = y Mod 2
                        i = _Bitmap.Width * y * 4 + k * 4
                        For x As Integer = k To _Bitmap.Width - 1 Step 2
                            Dim pixels(3, 3) As Integer
                            Dim c As Integer = 0
                            If x < _Bitmap.Width - 1 Then
                                pixels(0, 0) = bits(i + (4))
                                pixels(0, 1) = bits(i + (5))
                                pixels(0, 2) = bits(i + (6))
                                c += 1
                            Else
                                pixels(0, 0) = 0
                                pixels(0, 1) = 0
                                pixels(0, 2) = 0
                            End If
                            If x > 0 Then
                                pixels(1, 0) = bits(i + (-4))
                                pixels(1, 1) = bits(i + (-3))
                                pixels(1, 2) = bits(i + (-2))
                                c += 1
                            Else
                                pixels(1, 0) = 0
                                pixels(1, 1) = 0
                                pixels(1, 2) = 0
                            End If
                            If y > 0 Then
                                pixels(2, 0) = bits(i + (-_Bitmap.Width * 4))
                                pixels(2, 1) = bits(i + (-_Bitmap.Width * 4 + 1))
                                pixels(2, 2) = bits(i + (-_Bitmap.Width * 4 + 2))
                                c += 1
                            Else
                                pixels(2, 0) = 0
                                pixels(2, 1) = 0
                                pixels(2, 2) = 0
                            End If
                            If y < _Bitmap.Height - 1 Then
                                pixels(3, 0) = bits(i + (_Bitmap.Width * 4))
                                pixels(3, 1) = bits(i + (_Bitmap.Width * 4 + 1))
                                pixels(3, 2) = bits(i + (_Bitmap.Width * 4 + 2))
                                c += 1
                            Else
                                pixels(3, 0) = 0
                                pixels(3, 1) = 0
                                pixels(3, 2) = 0
                            End If
                            bits(i + 0) = CByte((pixels(0, 0) + pixels(1, 0) + pixels(2, 0) + pixels(3, 0)) \ c)
                            bits(i + 1) = CByte((pixels(0, 1) + pixels(1, 1) + pixels(2, 1) + pixels(3, 1)) \ c)
                            bits(i + 2) = CByte((pixels(0, 2) + pixels(1, 2) + pixels(2, 2) + pixels(3, 2)) \ c)
                            i += 8
                        Next
                    Next
                    tlsProgress.Visible = False
                    SetBits(_Bitmap, bitmapData, bits)

                Case "IEMask3"
                    ' Same averaging as IEMask2 on the other half of the checkerboard, since k =
                    ' (y + 1) Mod 2 makes row 0 start at x = 1.
                    Dim bitmapData As System.Drawing.Imaging.BitmapData = GetBitmapData(_Bitmap)
                    Dim bits As Byte() = GetBits(bitmapData)
                    Dim k As Integer
                    Dim i As Integer
                    tlsProgress.Minimum = 0
                    tlsProgress.Value = 0
                    tlsProgress.Maximum = _Bitmap.Height - 1
                    tlsProgress.Visible = True
                    For y As Integer = 0 To _Bitmap.Height - 1
                        tlsProgress.Value = y
                        k = (y + 1) Mod 2
                        i = _Bitmap.Width * y * 4 + k * 4
                        For x As Integer = k To _Bitmap.Width - 1 Step 2
                            Dim pixels(3, 3) As Integer
                            Dim c As Integer = 0
                            If x < _Bitmap.Width - 1 Then
                                pixels(0, 0) = bits(i + (4))
                                pixels(0, 1) = bits(i + (5))
                                pixels(0, 2) = bits(i + (6))
                                c += 1
                            Else
                                pixels(0, 0) = 0
                                pixels(0, 1) = 0
                                pixels(0, 2) = 0
                            End If
                            If x > 0 Then
                                pixels(1, 0) = bits(i + (-4))
                                pixels(1, 1) = bits(i + (-3))
                                pixels(1, 2) = bits(i + (-2))
                                c += 1
                            Else
                                pixels(1, 0) = 0
                                pixels(1, 1) = 0
                                pixels(1, 2) = 0
                            End If
                            If y > 0 Then
                                pixels(2, 0) = bits(i + (-_Bitmap.Width * 4))
                                pixels(2, 1) = bits(i + (-_Bitmap.Width * 4 + 1))
                                pixels(2, 2) = bits(i + (-_Bitmap.Width * 4 + 2))
                                c += 1
                            Else
                                pixels(2, 0) = 0
                                pixels(2, 1) = 0
                                pixels(2, 2) = 0
                            End If
                            If y < _Bitmap.Height - 1 Then
                                pixels(3, 0) = bits(i + (_Bitmap.Width * 4))
                                pixels(3, 1) = bits(i + (_Bitmap.Width * 4 + 1))
                                pixels(3, 2) = bits(i + (_Bitmap.Width * 4 + 2))
                                c += 1
                            Else
                                pixels(3, 0) = 0
                                pixels(3, 1) = 0
                                pixels(3, 2) = 0
                            End If
                            bits(i + 0) = CByte((pixels(0, 0) + pixels(1, 0) + pixels(2, 0) + pixels(3, 0)) \ c)
                            bits(i + 1) = CByte((pixels(0, 1) + pixels(1, 1) + pixels(2, 1) + pixels(3, 1)) \ c)
                            bits(i + 2) = CByte((pixels(0, 2) + pixels(1, 2) + pixels(2, 2) + pixels(3, 2)) \ c)
                            i += 8
                        Next
                    Next
                    tlsProgress.Visible = False
                    SetBits(_Bitmap, bitmapData, bits)

                Case "ViewExif"
                    ' Toggles the overlay switch DrawExif reads; the caller's Refresh shows the
                    ' change.
                    tlsView_Exif.Checked = Not tlsView_Exif.Checked
                Case "FullScreen"
                    ' _Busy holds off DrawImage while the host switches in or out of full screen.
                    _Busy = True
                    PluginApp.Form.FullScreen = Not PluginApp.Form.FullScreen
                    Title = Title
                    _Busy = False
                Case "ConfigDialog"
                    ' On OK, settings and the image are reloaded. Cancel is still reported as
                    ' handled.
                    If MyPlugin.ShowConfig() = DialogResult.OK Then
                        InitControl()
                        LoadImage(_FileName)
                    Else
                        Return True
                    End If
                Case Else
                    ' Only an unknown command returns False, which lets ProcessCmdKey fall back to
                    ' default key handling.
                    Return False
            End Select
        Catch ex As Exception
            PluginMessage.Show(MyPlugin.GetMessage("UnknownError", ex.Message), MessageStyle.Critical, "", Nothing)
        End Try
        Return True

    End Function

    ''' <summary>
    ''' PictureBoxのコントロールサイズに合わせて拡大率、スクロールバー設定などを初期化するてずはず。
    ''' </summary>
    Private Sub InitPictureBox()
        Dim p As PictureBox = picImageViewer
        With p
            ' Sizes the box by mode. Stretch and StretchFull hide both bars and use the whole
            ' client area, StretchWidth keeps only the vertical bar, StretchHeight only the
            ' horizontal bar, and every other mode shows both bars with the box reduced by their
            ' size.
            Select Case _StretchMode
                Case "Stretch", "StretchFull"
                    hscImageViewer.Visible = False
                    vscImageViewer.Visible = False

                    .Width = ClientRectangle.Width
                    .Height = ClientRectangle.Height
                Case "StretchWidth"
                    hscImageViewer.Visible = False
                    vscImageViewer.Visible = True

                    .Width = ClientRectangle.Width - vscImageViewer.Width
                    .Height = ClientRectangle.Height

                Case "StretchHeight"
                    hscImageViewer.Visible = True
                    vscImageViewer.Visible = False

                    .Width = ClientRectangle.Width
                    .Height = ClientRectangle.Height - hscImageViewer.Height
                Case Else
                    hscImageViewer.Visible = True
                    vscImageViewer.Visible = True

                    .Width = ClientRectangle.Width - vscImageViewer.Width
                    .Height = ClientRectangle.Height - hscImageViewer.Height
            End Select
            '拡大率算出
            Dim w As Integer = 0
            Dim h As Integer = 0
            Dim scale_w As Double = 1
            Dim scale_h As Double = 1
            ' Stretch only shrinks, taking the smaller side ratio when the image overflows and
            ' 100% otherwise. StretchFull always fits, enlarging up to 800%. StretchWidth and
            ' StretchHeight shrink to fit one side. StretchLookLarge takes the larger shrink
            ' ratio, so one side fills and the other scrolls. Example, StretchFull: a 800x600 box
            ' and 400x200 bitmap give ratios 2 and 3, so scale is 2. Other modes keep _Scale as
            ' set.
            Select Case _StretchMode
                Case "Stretch"
                    If .Width < _Bitmap.Width Or .Height < _Bitmap.Height Then
                        scale_w = .Width / _Bitmap.Width
                        scale_h = .Height / _Bitmap.Height
                        _Scale = IIf(scale_w < scale_h, scale_w, scale_h)
                        If _Scale > 8 Then
                            _Scale = 8
                        End If
                    Else
                        _Scale = 1
                    End If
                Case "StretchWidth"
                    If .Width < _Bitmap.Width Then
                        _Scale = .Width / _Bitmap.Width
                    Else
                        _Scale = 1
                    End If
                Case "StretchHeight"
                    If .Height < _Bitmap.Height Then
                        _Scale = .Height / _Bitmap.Height
                    Else
                        _Scale = 1
                    End If
                Case "StretchLookLarge"
                    If .Width < _Bitmap.Width Then
                        scale_w = .Width / _Bitmap.Width
                    Else
                        scale_w = 1
                    End If
                    If .Height < _Bitmap.Height Then
                        scale_h = .Height / _Bitmap.Height
                    Else
                        scale_h = 1
                    End If
                    If scale_w > scale_h Then
                        _Scale = scale_w
                    Else
                        _Scale = scale_h
                    End If
                Case "StretchFull"
                    scale_w = .Width / _Bitmap.Width
                    scale_h = .Height / _Bitmap.Height
                    _Scale = IIf(scale_w < scale_h, scale_w, scale_h)
                    If _Scale > 8 Then
                        _Scale = 8
                    End If
            End Select
            ' The scaled size becomes each bar's Maximum, so scroll values are offsets in scaled
            ' pixels; DrawImage divides by _Scale to map back to bitmap pixels.
            w = CInt(Fix(_Bitmap.Width * _Scale))
            h = CInt(Fix(_Bitmap.Height * _Scale))

            hscImageViewer.Minimum = 0
            hscImageViewer.Maximum = w
            vscImageViewer.Minimum = 0
            vscImageViewer.Maximum = h

            ' Example: a scale of 1.5 shows "150%".
            tlsScale.Text = String.Format("{0:##0}%", _Scale * 100)
            ' A bar is enabled only when the scaled image overflows the box. LargeChange equals
            ' the box size so the thumb spans the visible part. Otherwise the bar is reset to 0
            ' with LargeChange 0.
            If .Width < w Then
                hscImageViewer.Enabled = True
                hscImageViewer.LargeChange = .Width
            Else
                hscImageViewer.Enabled = False
                hscImageViewer.Value = 0
                hscImageViewer.LargeChange = 0
            End If

            If .Height < h Then
                vscImageViewer.Enabled = True
                vscImageViewer.LargeChange = .Height
            Else
                vscImageViewer.Enabled = False
                vscImageViewer.Value = 0
                vscImageViewer.LargeChange = 0

            End If
        End With
    End Sub

#Region "イメージ操作サンプル"
    ''' <summary>
    ''' Bitmapに対するBitmapDataを取得する
    ''' </summary>
    Private Function GetBitmapData(ByVal bmp As Bitmap) As System.Drawing.Imaging.BitmapData
        ' Locks the whole bitmap for read and write in its own pixel format. The lock lasts until
        ' SetBits calls UnlockBits, so each call must be paired with SetBits on the same bitmap.
        Dim rect As New Rectangle(0, 0, bmp.Width, bmp.Height)
        Dim bitmapData As System.Drawing.Imaging.BitmapData = bmp.LockBits(rect, System.Drawing.Imaging.ImageLockMode.ReadWrite, bmp.PixelFormat)

        Return bitmapData
    End Function

    ''' <summary>
    ''' バイト配列を取得する
    ''' </summary>
    Private Function GetBits(ByVal bmpdata As System.Drawing.Imaging.BitmapData) As Byte()
        Dim p0 As IntPtr
        Dim i As Integer
        p0 = bmpdata.Scan0
        ' Copies Width×Height×4 bytes from Scan0; example: 100x50 gives 20000 bytes. This matches
        ' the locked memory only when rows carry no padding, as with 32bpp. The array is a copy,
        ' and changes reach the bitmap only through SetBits.
        i = bmpdata.Width * bmpdata.Height * 4
        Dim bits(i - 1) As Byte
        Marshal.Copy(p0, bits, 0, i)
        Return bits
    End Function

    ''' <summary>
    ''' バイト配列を書き込む
    ''' </summary>
    Private Sub SetBits(ByVal bmp As Bitmap, ByVal bmpdata As System.Drawing.Imaging.BitmapData, ByVal bits As Byte())
        Dim p0 As IntPtr
        Dim i As Integer
        p0 = bmpdata.Scan0
        i = bmpdata.Width * bmpdata.Height * 4
        ' Writes the same byte count back to the locked memory, then unlocks, which ends the lock
        ' GetBitmapData took.
        Marshal.Copy(bits, 0, p0, i)
        bmp.UnlockBits(bmpdata)
    End Sub

#End Region


#End Region


End Class
