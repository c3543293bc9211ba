' Shows the selected file in an owner-drawn, scrolling view: either decoded text wrapped at a
' configured column width, or a hex dump of 16 bytes per row with the decoded characters beside
' it. CreateText fills the shared _Text string and the _LineInfos row table through ReadText or
' ReadBinary. Every later step works on indexes into that string: DrawTextViewer paints rows
' starting at the vertical scroll value, GetTextIndex maps mouse points back to indexes, and
' searches run on the upper-case copy _TextUpper. The selection anchors, the current hit and the
' search start are all such indexes, and together they pick the colors of each painted run. Keys
' are looked up in the KeyBinds configuration, and keys, menus and toolbar buttons all end in
' ExecuteCommand. InitControl builds the fonts and string formats that measuring needs, so
' CreateText must rerun after it whenever a file is loaded, because row breaks and widths depend
' on the current font.
Imports Records.RecordsLib
Imports Records.Filer
Imports System.Text
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

''' <summary>
''' ファイルビュアーコントロール(テキスト用)
''' </summary>
Public Class TextViewer
    Inherits ViewerBase
    '出力バッファークラス
    Private Class TextBuffer
        ''' <summary>
        ''' A new brush is created per buffer, and DrawText disposes it after drawing, so each
        ''' buffer can be drawn only once.
        ''' </summary>
        Public TextBrush As Brush = Nothing '文字色
        ''' <summary>
        ''' Stays Nothing in normal mode, which tells DrawText to skip the background fill.
        ''' </summary>
        Public BGBrush As Brush = Nothing '背景色
        ''' <summary>
        ''' Pixel offset of the run within its row. The caller passes the summed widths of the runs
        ''' already drawn on that row.
        ''' </summary>
        Public X As Integer = 0
        Public Y As Integer = 0
        ''' <summary>
        ''' Collects the characters of one same-colored run, with tabs already expanded to spaces
        ''' and line-break characters left out.
        ''' </summary>
        Public SB As New StringBuilder
        Public Sub New()

        End Sub

        ''' <summary>
        ''' The mode picks which configured colors the run uses; only the two highlight modes get a
        ''' background brush.
        ''' </summary>
        Public Sub New(ByVal x As Integer, ByVal y As Integer, mode As Integer)
            Me.New
            Me.X = x '出力位置(X)
            Me.Y = y '出力位置(Y)
            'mode = 0 → 通常
            '     = 1 → 検索モード
            '     = 2 → 範囲選択
            Select Case mode
                Case 0
                    TextBrush = New SolidBrush(MyConfig("View/Colors/Text").GetColor)
                Case 1
                    TextBrush = New SolidBrush(MyConfig("View/Colors/FindText").GetColor)
                    BGBrush = New SolidBrush(MyConfig("View/Colors/FindBackground").GetColor)
                Case 2
                    TextBrush = New SolidBrush(MyConfig("View/Colors/SelectedText").GetColor)
                    BGBrush = New SolidBrush(MyConfig("View/Colors/SelectedBackground").GetColor)
            End Select
        End Sub
    End Class

    '行情報クラス
    Private Class LineInfo
        ''' <summary>
        ''' In text mode, this is the 1-based source line, shared by every wrapped row of that line.
        ''' In binary mode, it is the 0-based row number, which DrawLineColumn multiplies by 16 to
        ''' get the byte offset.
        ''' </summary>
        Public LogicalLine As Integer '論理行
        ''' <summary>
        ''' StartIndex and EndIndex are inclusive indexes into _Text. A text row's range also covers
        ''' its CR, LF or CRLF, so EndIndex is the line-break character.
        ''' </summary>
        Public StartIndex As Integer '開始位置(テキストPtr)
        Public EndIndex As Integer '終了位置(テキストPtr)
        ''' <summary>
        ''' A row with Length 0 has EndIndex equal to StartIndex; ReadText adds such a row after a
        ''' final line break.
        ''' </summary>
        Public Length As Integer '長さ
    End Class

    ''' <summary>
    ''' Nothing until the first item is selected; InitControl checks this before re-laying out the
    ''' text.
    ''' </summary>
    Private _CodePageUtils As CodePageUtils '文字コードユーティリティー
    ''' <summary>
    ''' One entry per painted row, in display order. The vertical scroll value is an index into this
    ''' list.
    ''' </summary>
    Private _LineInfos As List(Of LineInfo) '行情報
    ''' <summary>
    ''' Widest measured row in pixels. It drives the horizontal scroll range in both text and
    ''' binary mode.
    ''' </summary>
    Private _MaxWidth As Integer '1行の最大ピクセル
    ''' <summary>
    ''' Search hits found in this copy are used directly as positions in _Text.
    ''' </summary>
    Private _TextUpper As String '検索用(大文字のみのテキスト)
    ''' <summary>
    ''' Recomputed on every paint: 0 when line numbers are hidden, otherwise the width of "000000"
    ''' plus 12 pixels.
    ''' </summary>
    Private _LineLeft As Integer '行No表示エリア
    ''' <summary>
    ''' Left-aligned format used for all text drawing and measuring. _SFR is the right-aligned twin
    ''' used for the line numbers.
    ''' </summary>
    Private _SFL As StringFormat
    Private _SFR As StringFormat

    Private _TabSize As Integer 'タブサイズ
    Private _CodePageValue As CodePageValue '文字コード
    ''' <summary>
    ''' Switched on when the code page can't be detected or by the BinaryMode command; InitControl
    ''' resets it to False.
    ''' </summary>
    Private _BinaryMode As Boolean 'バイナリモード
    ''' <summary>
    ''' Index where the next search starts; -1 means unset. CreateText resets it to 0, and the
    ''' search commands move it to the top row when it is off screen.
    ''' </summary>
    Private _CursorIndex As Integer '次を検索
    ''' <summary>
    ''' Start index of the current search hit, or -1. DrawTextViewer clears it whenever a selection
    ''' is active.
    ''' </summary>
    Private _FindIndex As Integer '発見Index
    ''' <summary>
    ''' The two selection anchors may come in either order. The selection is active only when both
    ''' are 0 or greater, and it is inclusive at both ends.
    ''' </summary>
    Private _StartIndex As Integer '範囲選択
    Private _EndIndex As Integer

    ''' <summary>
    ''' X position of the last left press. MouseMove extends the selection only after the pointer
    ''' has moved away from it horizontally.
    ''' </summary>
    Private _MouseX As Integer = 0 'マウスX軸位置

    ''' <summary>
    ''' Set by a double-click so that the MouseUp which follows does not overwrite the word
    ''' selection; the move/up handler clears it on its next call.
    ''' </summary>
    Private _EventDoublClick As Boolean 'MouseDoublEventContorol
    Private _TextFont As Font
    Private _BinaryFont As Font

    '----------------------------------------------------------------------
    ' プロパティー
    '----------------------------------------------------------------------

    'スクロール行数(ファイル表示用)
    Public ReadOnly Property ScrollHeight() As Integer
        Get
            ' Whole rows that fit in the view. "/" yields a Double and Fix truncates it, e.g. 310
            ' px / 15 px = 20.67 → 20.
            Return Fix(picTextViewer.Height / Me.Font.Height)
        End Get
    End Property

    'フォント
    Public Shadows ReadOnly Property Font() As Font
        Get
            ' All measuring and drawing use this property, so toggling binary mode changes the row
            ' height, ScrollHeight and every width.
            If _BinaryMode = False Then
                Return _TextFont
            Else
                Return _BinaryFont
            End If
        End Get
    End Property

    '文字列
    Private _IsShift As Boolean 'Shiftキー状態
    ''' <summary>
    ''' The display string built by CreateText (for a binary file, the hex dump text). Setting it
    ''' does not rebuild _LineInfos.
    ''' </summary>
    Private _Text As String
    <Browsable(False)> _
    Public Shadows Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property

    'ファイルパス
    Private _FileName As String
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    <Browsable(True)> _
    Public Shadows Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property

    '縦スクロールバー
    Public Property LineValue() As Integer
        Get
            ' The index in _LineInfos of the row drawn at the top.
            Return vscTextViewer.Value
        End Get
        Set(ByVal value As Integer)
            '範囲チェック
            If value < 0 Then value = 0
            ' The highest top row is Maximum − LargeChange + 1. With 100 rows (Maximum 99) and 20
            ' visible rows, this is 80, which shows rows 80–99.
            If value > vscTextViewer.Maximum - vscTextViewer.LargeChange + 1 Then
                value = vscTextViewer.Maximum - vscTextViewer.LargeChange + 1
            End If
            vscTextViewer.Value = value
        End Set
    End Property
    '横スクロールバー
    Public Property ColumnValue() As Integer
        Get
            Return hscTextViewer.Value
        End Get
        Set(ByVal value As Integer)
            '範囲チェック
            If value < 0 Then value = 0
            ' Same clamp for the horizontal bar, in pixels instead of rows.
            If value > hscTextViewer.Maximum - hscTextViewer.LargeChange + 1 Then
                value = hscTextViewer.Maximum - hscTextViewer.LargeChange + 1
            End If
            hscTextViewer.Value = value
        End Set
    End Property

    ''' <summary>
    ''' コマンド受信のForm内でのオーバーライド
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Builds a modifier name ("Shift", "Control", "ShiftControl" or "Normal"). It then finds
        ' the KeyBinds child whose Key matches the key name, reads that child's entry for the
        ' modifier name and runs it as a command. Ctrl+Shift+C, for example, reads the
        ' "ShiftControl" entry of the C binding.
        Dim shift As String = ""
        Dim alt As Boolean
        Dim key As String = ""

        Dim retv As Boolean = False

        alt = False
        'シフト関連
        If (keyData And Keys.Shift) <> 0 Then
            shift &= "Shift"
        End If
        If (keyData And Keys.Control) <> 0 Then
            shift &= "Control"
        End If
        If shift.Length = 0 Then
            shift = "Normal"
        End If
        'ALT
        If (keyData And Keys.Alt) <> 0 Then
            alt = True
        End If
        'キー
        key = PluginApp.Utils.GetKeyValue(keyData And Keys.KeyCode)
        ' Alt combinations never use the key bindings, so they always fall through to the base
        ' handling below.
        If Not alt AndAlso key <> "" Then
            '定義済みキーバインドのコマンドを確認
            Dim kb As Config = MyConfig("KeyBinds").FindChild("Key", key)
            ' ExecuteCommand returns False only for an unknown command name, so any known binding
            ' consumes the key.
            If kb IsNot Nothing Then
                '定義あり
                retv = ExecuteCommand(kb(shift).Value)
            End If
        End If
        If retv Then
            Return True
        Else
            'キーバインド該当なし
            Select Case keyData
                ' Unbound arrow keys are consumed here so they don't reach the base key handling.
                Case Keys.Left, Keys.Up, Keys.Right, Keys.Down
                    Return True
                Case Else
                    Return MyBase.ProcessCmdKey(msg, keyData)
            End Select
        End If
    End Function

    '----------------------------------------------------------------------
    ' Viewer共通処理
    '----------------------------------------------------------------------

    ' コントロール開始
    Private Sub TextViewer_Activate(sender As Object, e As EventArgs) Handles Me.Activate
        Me.Refresh()
    End Sub
    ' キーイベント(Shiftキー保存)
    Private Sub TextViewer_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        ' The mouse handlers have no key state of their own, so Shift is tracked from the key
        ' events; KeyUp clears it when Shift is released.
        _IsShift = e.Shift
    End Sub
    Private Sub TextViewer_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        _IsShift = e.Shift
    End Sub

    ' コントロール生成
    Private Sub TextViewer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' 初期処理
        Call InitControl()
    End Sub
    ' Config再ロード
    Private Sub TextViewer_LoadConfig(sender As Object, e As EventArgs) Handles Me.LoadConfig
        ' 初期処理
        Call InitControl()
    End Sub

    ' アイテム選択変更
    Private Sub TextViewer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Me.SelectedIndexChanged
        ' Opens the selected item through the VFS with the configured code-page probe size and
        ' buffer size; -1 means the detection did not find a text code page.
        Title = SelectedItem.FileName
        Try
            '文字コードユーティリティー
            _CodePageUtils = New CodePageUtils( _
                 PluginApp.VFS.Get(SelectedItem.FullName) _
               , PluginApp.Config("CodePage/CodePageSize").Value _
               , MyConfig("Common/BufferSize").Value _
            )
            ' An undetected file is shown in binary mode, using Shift-JIS for the character
            ' column. This handler only ever switches the mode on.
            If _CodePageUtils.CodePageValue = -1 Then
                _CodePageUtils.CodePageValue = CodePageValue.ShiftJis
                _BinaryMode = True
            End If
            'テキスト生成
            Call CreateText()
            Me.Refresh()
        Catch ex As Exception
            ' Any load failure shows a warning and removes this viewer.
            PluginMessage.Show(MyPlugin.GetMessage("LoadFileError", ex.Message), MessageStyle.Warning, "", Nothing)
            PluginApp.Plugins.RemoveControl(Me)
        End Try
    End Sub

    'マウスホイール
    Private Sub TextViewer_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
        ' One wheel notch reports 120, so −240 gives d = −2. With 3 scroll lines per notch, the
        ' view moves 6 rows down, clamped by LineValue.
        Dim d As Integer = e.Delta / 120
        LineValue = LineValue - d * SystemInformation.MouseWheelScrollLines
        Me.Refresh()
    End Sub

    '----------------------------------------------------------------------
    ' テキストビューワー
    '----------------------------------------------------------------------

    'テキスト表示部
    Private Sub picTextViewer_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picTextViewer.MouseDoubleClick
        ' Passing over = True makes a double-click past the end of a row's text return −1. That
        ' case runs ExitViewer when the setting is on, instead of selecting a word.
        If e.Button <> Windows.Forms.MouseButtons.Left Then Return
        Dim ti As Integer

        '座標 → インデックス変換
        ti = GetTextIndex(e.X, e.Y, True)
        _EventDoublClick = True
        If ti >= 0 Then
            '単語選択
            SelectWord(ti)
            Me.Refresh()
        Else
            'コマンド実行
            If MyConfig("Common/DoubleClickToExit").Value = True Then ExecuteCommand("ExitViewer")
        End If
    End Sub

    'ビューワー
    Private Sub picTextViewer_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picTextViewer.MouseDown
        ' A plain click drops the old selection and sets a new anchor. A Shift-click moves the end
        ' of an existing selection, or starts one when there is no anchor yet.
        If e.Button <> Windows.Forms.MouseButtons.Left Then Return

        Dim ti As Integer '座標
        ti = GetTextIndex(e.X, e.Y)
        _MouseX = e.X
        If _IsShift = False Then
            '全選択状態を解除
            _EndIndex = -1
            If ti >= 0 Then
                _StartIndex = ti
            Else
                _StartIndex = -1
            End If
        ElseIf _StartIndex >= 0 Then
            'Shift-Click && 選択開始済み
            '選択範囲更新
            _EndIndex = ti
        Else
            'Shift-Click
            '選択開始
            _StartIndex = ti
            ' GetTextIndex clamps to the row end, so ti is −1 here only when there are no rows.
            _EndIndex = -1
        End If

        Me.Refresh()
    End Sub
    Private Sub picTextViewer_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picTextViewer.MouseMove, picTextViewer.MouseUp
        ' MouseUp is handled here too, and its Button is Left when the left button is released, so
        ' the release runs the same logic as a drag.
        If e.Button = Windows.Forms.MouseButtons.Left And _EventDoublClick = False Then

            '座標 → インデックス変換
            Dim ti As Integer = GetTextIndex(e.X, e.Y)
            ' A press and release at the same X leaves no one-character selection; without Shift,
            ' the end anchor is cleared instead.
            If ti >= 0 And e.X <> _MouseX Then
                _EndIndex = ti
            ElseIf _IsShift = False Then
                _EndIndex = -1
            End If
            Me.Refresh()
        End If
        ' Cleared on every move or up event, so the double-click flag blocks only the first event
        ' after it.
        _EventDoublClick = False
    End Sub

    'テキスト表示部ペイントイベント
    Private Sub picTextViewer_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picTextViewer.Paint
        ' Skips drawing in the designer, where the configuration and text are not loaded.
        If Me.DesignMode Then Return
        ' 表示
        Call DrawTextViewer(e.Graphics)
    End Sub

    '行カウンターバー
    Private Sub vscTextViewer_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles vscTextViewer.ValueChanged
        Me.Refresh()
    End Sub
    'カラムカウンターバー
    Private Sub hscTextViewer_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hscTextViewer.ValueChanged
        Me.Refresh()
    End Sub

    'メニューイベント
    Private Sub MenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        tlsEdit_TextCopy.Click, tlsEdit_TextSelectAll.Click, tlsEdit_TextSearchDialog.Click, tlsEdit_TextSearchNext.Click, tlsEdit_TextSearchPrevious.Click, _
        tlsView_ChangeCodePage.Click, tlsView_BinaryMode.Click

        ' Menu items carry the command name in Tag; the toolbar handler below does the same.
        Dim ti As System.Windows.Forms.ToolStripItem = sender
        ExecuteCommand(ti.Tag)
    End Sub
    'ツールバーイベント
    Private Sub ToolBar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlsTextCopy.Click, tlsTextSearch.Click
        Dim ti As System.Windows.Forms.ToolStripButton = sender
        ExecuteCommand(ti.Tag)
    End Sub

    'コントロール初期化
    Private Sub InitControl()
        ' コンフィグ取得
        _TextFont = MyConfig("View/Fonts/Text").GetFont()
        ' Re-reads the fonts and tab size, resets binary mode and all selection and search indexes
        ' to −1, and rebuilds both string formats. Runs on Load, on configuration reload and after
        ' the settings dialog.
        _BinaryFont = MyConfig("View/Fonts/Binary").GetFont()
        _BinaryMode = False 'バイナリモード
        _TabSize = MyConfig("View/TabSize").Value

        _StartIndex = -1 '検索範囲開始
        _EndIndex = -1 '検索範囲終了
        _EventDoublClick = False 'マウスダブルクリックでのシングルクリック無効化
        _FindIndex = -1 '検索結果
        _CursorIndex = -1 '次を検索

        ' 行頭文字タイプ
        _SFL = New StringFormat(StringFormat.GenericTypographic)
        ' MeasureTrailingSpaces matters because DrawText places runs side by side using their
        ' measured widths. Without it, a run ending in spaces would measure short and the next run
        ' would overlap it.
        _SFL.FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
        _SFL.Trimming = StringTrimming.EllipsisCharacter
        ' 行頭文字タイプ
        _SFR = New StringFormat(StringFormat.GenericTypographic)
        _SFR.FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
        _SFR.Trimming = StringTrimming.EllipsisCharacter
        _SFR.Alignment = StringAlignment.Far

        'コントロール初期化
        Me.BackColor = MyConfig("View/Colors/Background").GetColor
        ' A loaded file is laid out again, in text mode and in the new font.
        If _CodePageUtils IsNot Nothing Then CreateText()

        '画面更新
        Me.Refresh()
    End Sub

    'コマンド実行
    Private Function ExecuteCommand(ByVal command As String) As Boolean
        ' Runs a named command from key bindings, menus or toolbar. It returns True for every
        ' known name, even when the command throws: the error is shown as a warning instead.
        Try
            Select Case command
                Case "Edit"
                    '編集
                    Dim l As Integer = 1 '論理行
                    ' Opens the editor at the logical line of the current hit, or at the logical
                    ' line of the top row when there is no hit.
                    If _FindIndex >= 0 Then
                        l = _LineInfos(GetLine(_FindIndex)).LogicalLine
                    Else
                        l = _LineInfos(LineValue).LogicalLine
                    End If
                    FilerScript.Edit(Type, SelectedItem.FullName, l)
                Case "TextUp"
                    '行上へスクロール
                    LineValue -= 1
                Case "TextDown"
                    '行下へスクロール
                    LineValue += 1
                Case "TextLeft"
                    '行左へスクロール
                    ColumnValue -= Font.Height * 4
                Case "TextRight"
                    '行右へスクロール
                    ColumnValue += Font.Height * 4
                Case "TextTop"
                    '先頭ページへ
                    LineValue = 0
                ' Asks for the last row; the LineValue setter clamps this to the last full page.
                Case "TextEnd"
                    '最終ページへ
                    LineValue = vscTextViewer.Maximum
                Case "TextPageUp"
                    '1ページ上へスクロール
                    LineValue -= vscTextViewer.LargeChange
                Case "TextPageDown"
                    '1ページ下へスクロール
                    LineValue += vscTextViewer.LargeChange
                Case "ExitViewer"
                    '終了
                    PluginApp.Plugins.RemoveControl(Me)
                ' When the search start is off screen, it is moved to the first character of the
                ' top row, so searching begins from what is visible.
                Case "TextSearchDialog"
                    '検索ワード入力
                    If IsDispCursor(_CursorIndex) = False Then
                        With _LineInfos(LineValue)
                            _CursorIndex = .StartIndex
                        End With
                    End If
                    '範囲選択されていたら選択文字列を検索にセット
                    If _StartIndex >= 0 And _EndIndex >= 0 Then
                        Dim mi As Integer
                        Dim ln As Integer
                        ' Orders the anchors into an inclusive range: anchors 10 and 4 give mi = 4
                        ' and ln = 10, a 7-character word.
                        If _StartIndex <= _EndIndex Then
                            mi = _StartIndex
                            ln = _EndIndex
                        ElseIf _StartIndex > _EndIndex Then
                            mi = _EndIndex
                            ln = _StartIndex
                        End If
                        ' Keeps the end inside _Text before cutting the substring.
                        If ln >= _Text.Length Then ln = _Text.Length - 1
                        MySearchWord = _Text.Substring(mi, ln - mi + 1)
                    End If
                    ' The dialog calls SearchDialog_AcceptButtonClick with the entered word and
                    ' the search direction.
                    PluginMessage.Search( _
                        "検索文字列" _
                        , AddressOf SearchDialog_AcceptButtonClick _
                        , MySearchWord _
                        , "検索" _
                        , Nothing _
                    )
                Case "TextSearchNext"
                    '次を検索
                    If IsDispCursor(_CursorIndex) = False Then
                        With _LineInfos(LineValue)
                            _CursorIndex = .StartIndex
                        End With
                    End If
                    TextSearchNext()
                Case "TextSearchPrevious"
                    '前を検索
                    If IsDispCursor(_CursorIndex) = False Then
                        With _LineInfos(LineValue)
                            _CursorIndex = .StartIndex
                        End With
                    End If
                    TextSearchPrevious()
                ' Toggling rebuilds _Text and the row table in the other layout, then scrolls back
                ' to the origin, since old row numbers mean nothing in the new layout.
                Case "BinaryMode"
                    'バイナリモード
                    _BinaryMode = Not _BinaryMode
                    '再表示
                    CreateText()
                    vscTextViewer.Value = 0
                    hscTextViewer.Value = 0
                    Me.Refresh()
                Case "ChangeCodePage"
                    '文字コード変換
                    _CodePageUtils.CodePageValue += 1
                    If _CodePageUtils.CodePageValue > CodePageValue.UTF8 Then
                        _CodePageUtils.CodePageValue = CodePageValue.ShiftJis
                    End If
                    '再表示
                    CreateText()
                    Me.Refresh()
                Case "TextSelectAll"
                    '全選択
                    _StartIndex = 0
                    _EndIndex = _Text.Length - 1
                    Me.Refresh()
                Case "TextCopy"
                    '選択文字列をコピー
                    If _StartIndex >= 0 And _EndIndex >= 0 Then
                        Dim mi As Integer
                        Dim ln As Integer
                        If _StartIndex <= _EndIndex Then
                            mi = _StartIndex
                            ln = _EndIndex
                        ElseIf _StartIndex > _EndIndex Then
                            mi = _EndIndex
                            ln = _StartIndex
                        End If
                        If ln >= _Text.Length Then ln = _Text.Length - 1
                        Dim copyText As String = _Text.Substring(mi, ln - mi + 1)
                        Clipboard.Clear()
                        Clipboard.SetText(copyText)
                    End If
                ' Reapplies the settings after the dialog, which also lays out the file again in
                ' the new font.
                Case "ConfigDialog"
                    '設定画面表示
                    MyPlugin.ShowConfig()
                    Call InitControl()
                Case Else
                    Return False
            End Select
        Catch ex As Exception
            PluginMessage.Show(MyPlugin.GetMessage("UnknownError", ex.Message), MessageStyle.Warning, "", Nothing)
        End Try
        ' Mono gives the focus back to no control when a dialog (search, not found, settings) closes.
        If Not IsDisposed Then Focus()
        ' Returned even when the command failed, so the key stays consumed.
        Return True
    End Function

    'データ作成
    Private Sub CreateText()
        '初期化
        _Text = Nothing

        'バイナリモード判定
        If _BinaryMode = False Then
            ' The reader fills _LineInfos and _MaxWidth as a side effect; everything below depends
            ' on both.
            _Text = ReadText()
        Else
            _Text = ReadBinary()
        End If
        '検索用
        _TextUpper = _Text.ToUpper()

        'コードページ表示処理
        Dim cp As String = ""
        ' Status text is the mode plus the code page name; a code page not listed below shows only
        ' the prefix.
        If _BinaryMode = False Then
            cp = "Text/"
        Else
            cp = "Binary/"
        End If
        Select Case _CodePageUtils.CodePageValue
            Case CodePageValue.ShiftJis
                cp &= "Shift-Jis"
            Case CodePageValue.EucJp
                cp &= "EUC"
            Case CodePageValue.UTF8
                cp &= "UTF8"
            Case CodePageValue.UNICODE_LITTLEENDIAN
                cp &= "UNICODE"
            Case CodePageValue.UNICODE_BIGENDIAN
                cp &= "UNICODE(BigEndian)"
        End Select
        tsiCodePage.Text = cp
        ' A new layout makes old indexes meaningless, so searching restarts at the top.
        _CursorIndex = 0

        '再描画
        CheckScrollBar()

        '初回ロード時、行移動
        If Line > 0 Then
            ' When a start line was requested, this finds the first row of that logical line and
            ' places it five rows below the top (the setter clamps negative values). It also marks
            ' the row start as the hit, so the cursor line is drawn there. This runs on every
            ' rebuild while Line is above 0.
            For index As Integer = 0 To _LineInfos.Count - 1
                'Line行を探索
                If _LineInfos(index).LogicalLine = Line Then
                    '移動
                    LineValue = index - 5
                    _FindIndex = _LineInfos(index).StartIndex
                    Exit For
                End If
            Next
        End If

    End Sub

    'テキスト読み込み
    Private Function ReadText() As String

        '初期化
        Dim g As Graphics = picTextViewer.CreateGraphics()
        ' Decodes the whole file and splits it into rows. A row ends at a CR, an LF, the end of
        ' data, or when the column count reaches ColumnLength. ASCII counts 1 column, a tab runs
        ' to the next tab stop, and any other character counts 2.
        Dim cr As StreamReader = _CodePageUtils.GetReader(_CodePageUtils.CodePageValue)
        Dim sb As New StringBuilder
        Dim colLen As Integer = MyConfig("View/ColumnLength").Value

        '読み込み
        Dim data As String = cr.ReadToEnd()
        ' The returned StringBuilder keeps the same length as the number of data characters
        ' consumed, so _Text indexes equal data indexes; only CheckCode substitutions differ.
        _Text = ""
        _MaxWidth = 0
        _LineInfos = New List(Of LineInfo)
        Dim chIndex As Integer = 0
        Dim widthCount As Integer = 0
        Dim i As Integer = 0
        Dim lineNo As Integer = 1
        Dim textSB As New StringBuilder
        Dim ch As Char = Nothing
        ' ch keeps the last character read; at the end of data, it tells whether the file ended in
        ' a line break.
        While True
            'EOF → LOOP終了
            If i >= data.Length Then
                '最終行が改行の場合
                If ch = vbCr Or ch = vbLf Then
                    ' A file ending in a line break gets an extra empty row (Length 0, EndIndex =
                    ' StartIndex = data length), so its last line number still shows.
                    Dim _lineInfo As New LineInfo With _
                        {.LogicalLine = lineNo, _
                         .StartIndex = chIndex, _
                         .EndIndex = chIndex, _
                         .Length = 0}
                    _LineInfos.Add(_lineInfo)
                End If
                Exit While
            End If

            'データ読み込み(1byte)
            ch = data(i)
            'コードチェック
            ch = CheckCode(ch)
            ' Unsupported characters have already been turned into "?" and NUL into a space, so
            ' the display and the search text both see the substituted characters.
            sb.Append(ch)
            i += 1

            'サイズ計算
            textSB.Append(ch)
            If AscW(ch) <= 127 Then
                'asciiの場合
                If ch = vbTab Then
                    ' Advances to the next tab stop: at width 5 with tab size 4, this adds 3 and
                    ' lands on 8.
                    widthCount += _TabSize - widthCount Mod _TabSize
                Else
                    widthCount += 1
                End If
            Else
                'その他の文字(2byte)
                widthCount += 2
            End If

            'ViewerサイズOver || EOF || "\r" || "\n" → 1行表示
            If widthCount >= colLen Or i = data.Length Or ch = vbCr Or ch = vbLf Then
                'テキスト行情報生成
                Dim _lineInfo As New LineInfo With _
                    {.LogicalLine = lineNo, _
                     .StartIndex = chIndex}
                ' Width equal to the limit keeps the character; only going past it moves the
                ' character to the next row.
                If widthCount <= colLen Then
                    _lineInfo.Length = i - chIndex
                Else
                    ' With ColumnLength 80, 79 ASCII characters followed by a wide character give
                    ' width 81. The row keeps 79 characters, and the wide character is read again
                    ' as the first of the next row.
                    _lineInfo.Length = i - chIndex - 1 'Overした文字を除外した長さ
                    i -= 1 '次行へ引き継ぎ
                    ' Removing the character at i keeps the StringBuilder in step with the rewound
                    ' read position.
                    sb.Remove(i, 1) 'テキストバッファークリア
                    textSB.Remove(textSB.Length - 1, 1)
                End If
                ' Inclusive end, so a row holding characters 10–19 has Length 10 and EndIndex 19.
                _lineInfo.EndIndex = chIndex + _lineInfo.Length - 1
                ' A lone CR or LF each count as one line. For CRLF, the LF is absorbed below, so
                ' the pair counts once.
                If ch = vbCr Or ch = vbLf Then lineNo += 1 '改行の場合行+1

                '改行文字付け足し(VbCrLfの場合)
                If i < data.Length Then
                    ' The LF of a CRLF joins the row that ends at the CR, so EndIndex points at
                    ' the LF. DrawTextViewer relies on that to draw the CRLF mark.
                    If ch = vbCr And data(i) = vbLf Then
                        sb.Append(vbLf)
                        i += 1
                        _lineInfo.Length += 1
                        _lineInfo.EndIndex += 1
                    End If
                End If

                'テキストインデックス更新
                chIndex = i
                ' The width count starts over for each row, so tab stops are relative to the row
                ' start, including wrapped rows.
                widthCount = 0

                'テキスト行情報セット
                _LineInfos.Add(_lineInfo)

                '最大幅算定
                Dim size As SizeF = g.MeasureString(textSB.ToString(), Me.Font, New Point(0, 0), _SFL)
                Dim tmpMaxWidth As Integer = CInt(size.Width)
                If _MaxWidth < tmpMaxWidth Then _MaxWidth = tmpMaxWidth
                '次行へ
                textSB = New StringBuilder
            End If

        End While
        g.Dispose()
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Builds a hex dump: each row holds 16 bytes as two hex digits and a space, with "- " after
    ''' the eighth byte, then "| ", the decoded characters and a space. Rows are 0-based, and there
    ''' is one LineInfo per row.
    ''' </summary>
    Public Function ReadBinary() As String

        Dim bytesData As Byte()

        '初期化
        Dim mr As MemoryStream = _CodePageUtils.GetMemoryReader()
        Dim sb As New StringBuilder
        _Text = ""
        Dim g As Graphics = picTextViewer.CreateGraphics()
        ' Each binary row is measured, because the decoded text column varies in width.
        _MaxWidth = 0
        _LineInfos = New List(Of LineInfo)

        Dim bufIndex As Integer = 0 'バッファーIndex
        Dim lineNo As Integer = 0
        Dim startIndex As Integer = 0
        Dim textIndex As Integer = 0
        ' A fresh 16-byte buffer per row, so unused positions of the last row stay zero.
        bytesData = New Byte(15) {}
        ' Each row is decoded on its own, so a multi-byte character split across two rows is
        ' decoded in two halves.
        Dim enc As System.Text.Encoding = CodePageUtils.GetEncoding(_CodePageUtils.CodePageValue)

        '読み込み
        While True
            ' ReadByte returns −1 at the end. When the last row was already full, nothing is left
            ' to flush and the loop stops without an extra row.
            Dim ch As Integer = mr.ReadByte()
            If ch = -1 And bufIndex = 0 Then Exit While
            If ch <> -1 Then
                ' textIndex tracks the StringBuilder length, so it stays the absolute index where
                ' the next character of _Text will go.
                If bufIndex = 8 Then
                    sb.Append("- ")
                    textIndex += 2
                End If
                ' Pads to two hex digits: 10 → "0A" → "0A ", and 200 → "0C8" → "C8 ".
                Dim tmpText As String = "0" & ch.ToString("X")
                tmpText = tmpText.Substring(tmpText.Length - 2, 2) & " "
                sb.AppendFormat(tmpText)
                bytesData(bufIndex) = ch
                bufIndex += 1               '書き込み位置をインクリメント
                textIndex += 3
            End If

            ' A full row, or the end of data, flushes the row; a partial last row is padded with
            ' blanks to line up the character column.
            If bufIndex = 16 Or ch = -1 Then
                'データをゼロでパディング
                While bufIndex <> 16
                    If bufIndex = 8 Then
                        textIndex += 2
                        sb.Append("  ")
                    End If
                    sb.Append("   ")
                    bufIndex += 1
                    textIndex += 3
                End While

                ' bufIndex is 16 here after padding, so the array keeps 16 entries; its zero bytes
                ' decode like any other bytes, and NUL becomes a space through CheckCode.
                ReDim Preserve bytesData(bufIndex - 1)
                Dim buf As Integer
                Dim sr As New StreamReader(New MemoryStream(bytesData), enc)
                Dim sb2 As New StringBuilder
                While True
                    buf = sr.Read
                    If buf = -1 Then
                        Exit While
                    End If
                    Dim chtmp As Char = CheckCode(ChrW(buf))
                    ' Control characters become spaces so they can't disturb the one-line layout
                    ' of the row.
                    If Char.IsControl(chtmp) Then chtmp = " "c
                    sb2.Append(chtmp)
                End While
                Dim str2 As String = "| " & sb2.ToString & " "
                sb.Append(str2)
                textIndex += str2.Length
                ' Each row is measured on its own, since the decoded column's width depends on the
                ' characters.
                Dim rowWidth As Integer = CInt(g.MeasureString(sb.ToString(startIndex, textIndex - startIndex), Me.Font, New Point(0, 0), _SFL).Width)
                If _MaxWidth < rowWidth Then _MaxWidth = rowWidth

                'テキスト行情報生成
                Dim _lineInfo As New LineInfo
                _lineInfo.StartIndex = startIndex
                _lineInfo.Length = textIndex - startIndex
                _lineInfo.EndIndex = startIndex + _lineInfo.Length - 1
                _lineInfo.LogicalLine = lineNo
                _LineInfos.Add(_lineInfo)

                bufIndex = 0        '書き込み位置をゼロに
                lineNo += 1
                ' The next row starts where this one ended, so rows tile _Text with no gaps.
                startIndex = textIndex

                If ch = -1 Then Exit While
                bytesData = New Byte(15) {}
            End If
        End While                '次の16バイトを読み込む

        g.Dispose()
        Return sb.ToString
    End Function

    'テキストを表示
    Private Sub DrawTextViewer(ByVal g As Graphics)
        ' Paints from the first character of the top row, one row at a time. Each row is split
        ' into runs that share a color mode: 0 normal, 1 other search hits, 2 selection or current
        ' hit. A run is flushed whenever the mode changes or the row ends.
        Dim tline As Integer = 0
        Dim tcolumn As Integer = 0
        Dim lineTop As Integer = 0
        Dim lineCount As Integer = 0
        Dim from As Integer
        Dim [to] As Integer
        Dim postLine As Integer '検索範囲の長さ
        Dim preMode As Integer

        Dim outColumn As Integer '表示カラム位置
        Dim out As TextBuffer = Nothing '出力バッファー
        Dim outSB As StringBuilder '出力テキスト
        Dim outMode As Integer 'モード
        Dim tab As Integer 'カラム数(TAB計算用)
        ' True while a selection is active; a selection replaces the search-hit scan for the whole
        ' paint.
        Dim eofFlag As Boolean = False '範囲選択中か否か

        '文字列がない場合、終了
        If _Text Is Nothing Then Return

        '行情報が無い場合、終了
        If _LineInfos Is Nothing Then Return
        ' Nothing is drawn for a file with no rows.
        If _LineInfos.Count = 0 Then Return

        ' Status shows the logical line of the top row over the logical line of the last row.
        tsiLineInfo.Text = String.Format("{0}/{1}", _LineInfos(LineValue).LogicalLine, _LineInfos(_LineInfos.Count - 1).LogicalLine)

        If MyConfig("View/ViewLine").Value = True Then
            '行No表示部を付加
            Dim tmpLineSize As SizeF = g.MeasureString("000000", Me.Font, New Point(0, 0), _SFL)
            ' Leaves room for six digits plus 12 pixels: the separator is drawn 6 px left of the
            ' text, and the numbers end 12 px left of it.
            _LineLeft = CInt((tmpLineSize.Width) + 12)
        Else
            '行No表示部なし
            _LineLeft = 0
        End If

        '再描画
        Call CheckScrollBar()

        '行No表示部
        Call DrawLineColumn(g)

        'TextViewer部
        '検索文字列処理
        from = 0
        [to] = -1
        ' With a selection, from..to is fixed to the ordered anchors, and the current hit is
        ' dropped so only the selection is highlighted.
        If _StartIndex >= 0 And _EndIndex >= 0 Then
            '検索範囲選択指定
            If _StartIndex <= _EndIndex Then
                _FindIndex = -1
                from = _StartIndex
                [to] = _EndIndex
                eofFlag = True
            ElseIf _StartIndex > _EndIndex Then
                _FindIndex = -1
                from = _EndIndex
                [to] = _StartIndex
                eofFlag = True
            End If
        End If
        tline = LineValue           '論理行カウンタ
        lineTop = 2             '行表示開始位置
        outSB = New StringBuilder '出力文字列
        outMode = 0 '初期モード
        out = Nothing
        tab = 0 'カラム数
        ' The number of characters ahead that each hit search looks through: visible rows times
        ' _MaxWidth.
        postLine = (picTextViewer.Height \ Me.Font.Height) * _MaxWidth
        ' Runs are shifted left by the horizontal scroll value, in pixels.
        outColumn = -hscTextViewer.Value
        tcolumn = _LineInfos(tline).StartIndex

        'クリッピング設定
        g.SetClip(New Rectangle(_LineLeft, 0, picTextViewer.Width - _LineLeft, picTextViewer.Height))

        ' The clip rectangle set above keeps scrolled text from painting over the line-number
        ' gutter.
        Do While True
            preMode = outMode
            '行表示 → 最大幅 || EOF
            If lineTop >= picTextViewer.Height Or tcolumn >= _Text.Length Then
                If out IsNot Nothing Then DrawText(g, out)
                If _BinaryMode Then
                    Exit Do
                Else
                    Using eofBrush As New SolidBrush(MyConfig("View/Colors/Symbol").GetColor)
                        g.DrawString("[EOF]", Me.Font, eofBrush, _LineLeft + lineCount + outColumn, lineTop, _SFL)
                    End Using
                    Exit Do
                End If
            End If

            '検索文字列の出現範囲を取得
            If eofFlag = False Then
                ' A new hit is looked up only once the walk has passed the previous one; after a
                ' failed search, from is −1 and no more searches run during this paint.
                If from >= 0 And tcolumn > [to] Then
                    If Common.MySearchWord.Length > 0 Then
                        'EOFチェック(部分文字列)
                        If tcolumn + postLine >= Me.Text.Length Then postLine = Me.Text.Length - tcolumn
                        ' Case is ignored by matching the upper-cased word against _TextUpper; the
                        ' search stops before the end of the text.
                        from = _TextUpper.IndexOf(Common.MySearchWord.ToUpper, tcolumn, postLine)
                        If from >= 0 Then
                            [to] = from + Common.MySearchWord.Length - 1
                        Else
                            [to] = -1
                        End If
                    End If
                End If
            End If
            'TextBuffer初期出力処理
            If out Is Nothing Then
                ' A new run starts at the current X and row top, in the mode decided for the
                ' character that triggered the flush.
                out = New TextBuffer(lineCount, lineTop, outMode)
            End If
            'モード切り替え
            Dim ch As Char = _Text(tcolumn)
            If tcolumn >= from And tcolumn <= [to] Then
                '検索範囲内
                '検索結果→範囲選択結果の順で優先
                If (_FindIndex >= 0 And (_FindIndex >= from And _FindIndex <= [to])) Or eofFlag = True Then
                    ' The current hit and the selection use the selection colors; every other hit
                    ' uses the search colors.
                    outMode = 2
                Else
                    outMode = 1
                End If
            Else
                outMode = 0
            End If

            'モード変更 || 改行
            If outMode = preMode Then
                ' CR and LF are never drawn as text; only the CRLF mark below shows a line break.
                If ch <> vbCr And ch <> vbLf Then
                    Dim chtmp As Integer = 0
                    ' Characters up to 255 count one column and others two; the column count only
                    ' places tab stops.
                    If AscW(ch) <= 255 Then
                        If ch = vbTab Then
                            ' Expands a tab to the next stop: at column 5 with size 4, it emits 3
                            ' spaces.
                            chtmp = _TabSize - (tab Mod _TabSize)
                            tab += chtmp
                        Else
                            tab += 1
                        End If
                    Else
                        tab += 2
                    End If

                    '出力文字列生成
                    If ch <> vbTab Then
                        out.SB.Append(ch)
                    Else
                        out.SB.Append(" "c, chtmp)
                    End If
                End If

            Else
                '画面表示
                lineCount += DrawText(g, out)
                ' The character is not consumed; the loop comes back to it with out empty, so it
                ' starts the new run in the new mode.
                out = Nothing
                Continue Do
            End If

            'EOL || EOF
            If tline < _LineInfos.Count AndAlso tcolumn = _LineInfos(tline).EndIndex Then

                ' The row's last index has been reached: its run is flushed before the line-break
                ' mark is drawn.
                lineCount += DrawText(g, out)
                out = Nothing

                '行末描画
                Dim sEOLData As String = ch
                ' A final LF preceded by CR marks a CRLF row; only CRLF draws the bent arrow,
                ' while a lone CR or LF draws nothing.
                If tcolumn > 0 Then
                    If sEOLData = vbLf And _Text(_LineInfos(tline).EndIndex - 1) = vbCr Then
                        sEOLData = vbCrLf
                    End If

                End If
                Select Case sEOLData
                    Case vbCr
                    Case vbLf
                    Case vbCrLf
                        ' Three short lines form a bent arrow just right of the row's text, in the
                        ' symbol color.
                        Dim p As New Pen(MyConfig("View/Colors/Symbol").GetColor)
                        Dim p_x As Integer = _LineLeft + lineCount + outColumn + 2
                        g.DrawLine(p, p_x, lineTop + 1, p_x, lineTop + Me.Font.Height - 2)
                        g.DrawLine(p, p_x + 4, lineTop + 1, p_x, lineTop + Me.Font.Height - 2)
                        g.DrawLine(p, p_x, lineTop + 1, p_x + 4, lineTop + 1)
                        p.Dispose()
                End Select

                ' The next row starts at its own StartIndex, one font height lower, with X and the
                ' tab column reset to 0.
                tline += 1
                ' After the last row, tcolumn is moved to the end of _Text so the loop's exit test
                ' stops it.
                If tline < _LineInfos.Count Then                  '未読み込み分(present < all)
                    tab = 0
                    lineTop += Me.Font.Height
                    lineCount = 0
                    tcolumn = _LineInfos(tline).StartIndex
                Else                                            '全読み込み分(present = all)
                    '最終行
                    tcolumn = _Text.Length
                End If
            Else
                tcolumn += 1
            End If

        Loop

        '検索結果位置のカーソル線描画
        If _FindIndex >= 0 Then
            ' Underlines the row of the current hit when it is visible. For a hit on row 12 with
            ' row 10 at the top and a 16 px font, the line is at (3 × 16) − 1 + 2 = 49.
            If IsDispCursor(_FindIndex) Then
                tcolumn = GetLine(_FindIndex)
                lineTop = (tcolumn - LineValue + 1) * Me.Font.Height - 1 + 2
                Using cursorPen As New Pen(MyConfig("View/Colors/Cursor").GetColor)
                    g.DrawLine(cursorPen, _LineLeft, lineTop, picTextViewer.Width, lineTop)
                End Using
            End If
        End If

        ' Resets the gutter clip so later drawing on this Graphics isn't limited to the text area.
        g.ResetClip()

    End Sub

    'スクロールバーイネーブルチェック
    Private Sub CheckScrollBar()

        ' Vertical range is one step per row, and a page is the visible row count. When every row
        ' fits, the view is reset to the top and the bar disabled.
        If _LineInfos.Count <= Me.ScrollHeight Then
            LineValue = 0
            vscTextViewer.Enabled = False
            vscTextViewer.Maximum = _LineInfos.Count - 1
            vscTextViewer.LargeChange = Me.ScrollHeight
        Else
            vscTextViewer.Enabled = True
            vscTextViewer.Maximum = _LineInfos.Count - 1
            vscTextViewer.LargeChange = Me.ScrollHeight
        End If
        '横スクロールバー
        If _MaxWidth < picTextViewer.Width - _LineLeft Then
            ' The horizontal bar is needed only when the widest row is wider than the text area;
            ' its Maximum is then the widest row plus the gutter width.
            hscTextViewer.Enabled = False
            hscTextViewer.SmallChange = CInt(picTextViewer.Width / 4)
            hscTextViewer.LargeChange = picTextViewer.Width
        Else
            hscTextViewer.Enabled = True
            hscTextViewer.Maximum = _MaxWidth + _LineLeft
            hscTextViewer.SmallChange = CInt(picTextViewer.Width / 4)
            hscTextViewer.LargeChange = picTextViewer.Width
        End If

    End Sub

    '行Noカラムを表示
    Private Sub DrawLineColumn(ByVal g As Graphics)
        ' Numbers start at the same 2 px top margin as the text rows, so each number lines up with
        ' its row.
        Dim preLineNo As Integer = -1
        Dim tTop As Integer = 2
        Dim linePtr As Integer = vscTextViewer.Value
        Dim lb As New SolidBrush(MyConfig("View/Colors/Line").GetColor)

        If MyConfig("View/ViewLine").Value = True Then
            '行No入れ物描画
            Using separatorPen As New Pen(MyConfig("View/Colors/Separator").GetColor)
                g.DrawLine(separatorPen, _LineLeft - 6, 0, _LineLeft - 6, picTextViewer.Height)
            End Using

            '行No出力
            If _BinaryMode = False Then
                Dim tmp As TextViewer.LineInfo
                '表示範囲ループ
                preLineNo = -1
                'テキストの場合
                Do While tTop <= picTextViewer.Height And linePtr < _LineInfos.Count
                    tmp = _LineInfos(linePtr)           ' 論理行数読み込み
                    ' Wrapped rows repeat the logical line, so only the first row of each line
                    ' gets a number.
                    If preLineNo <> tmp.LogicalLine Then           ' 折り返し表示の場合、論理行未表示
                        g.DrawString(tmp.LogicalLine.ToString, Me.Font, lb, New Rectangle(0, tTop, _LineLeft - 12, Me.Font.Height), _SFR)
                    End If
                    preLineNo = tmp.LogicalLine
                    tTop += Me.Font.Height
                    linePtr += 1
                    tmp = Nothing
                Loop
            Else
                'バイナリの場合
                Do While tTop <= picTextViewer.Height And linePtr < _LineInfos.Count
                    Dim tmp As TextViewer.LineInfo = _LineInfos(linePtr)
                    ' The offset is row × 16 in six hex digits: row 26 → 416 → "0001A0".
                    Dim num As String = (tmp.LogicalLine * 16).ToString("X")
                    num = "000000" & num
                    num = num.Substring(num.Length - 6)
                    g.DrawString(num, Me.Font, lb, New Rectangle(0, tTop, _LineLeft - 12, Me.Font.Height), _SFR)
                    tTop += Me.Font.Height
                    linePtr += 1
                    tmp = Nothing
                Loop
            End If

        End If
        lb.Dispose()

    End Sub

    ' 描画処理
    Private Function DrawText(ByVal g As Graphics, ByVal out As TextBuffer) As Integer
        ' Fills the background first when the run has one, then draws the text. It disposes both
        ' brushes and returns the measured width so the caller can place the next run after it.
        Dim last As TextBuffer = out
        Dim txt As String = last.SB.ToString
        Dim size As SizeF = g.MeasureString(txt, Me.Font, New Point(0, 0), _SFL)
        Dim outColumn As Integer = 0
        outColumn = -hscTextViewer.Value
        If out.BGBrush IsNot Nothing Then
            g.FillRectangle(out.BGBrush, New Rectangle(_LineLeft + last.X + outColumn, last.Y, CInt(size.Width), Me.Font.Height))
        End If
        g.DrawString(txt, Me.Font, last.TextBrush, _LineLeft + last.X + outColumn, last.Y, _SFL)
        last.TextBrush.Dispose()
        If last.BGBrush IsNot Nothing Then last.BGBrush.Dispose()
        Return CInt(size.Width)
    End Function

    ' コードチェック
    Private Function CheckCode(ByVal ch As Char) As Char

        'CrLfTab処理
        If ch = vbCr Or ch = vbLf Or ch = vbTab Then Return ch

        ' Filters each character for display. CR, LF and tab pass through, NUL becomes a space,
        ' and printable ASCII, four Latin-1 signs and the listed Unicode ranges are kept.
        ' Everything else becomes "?": "é" (233) is not listed, so it shows as "?".
        Select Case AscW(ch)
            Case 0       'NULL
                Return " "c   '空白に変換
            Case 9, 10, 13, 32 To 127, &HA5, &HB1, &HD7, &HF7 '対応文字(ascii 0x20~0x7F)
                Return ch
            ' Surrogate code units (55296–57343) aren't in these ranges, so characters outside the
            ' basic plane show as "?".
            Case 880 To 1279, 8192 To 8959, 9312 To 9471, 9472 To 9983, _
                    12288 To 12543, 12800 To 13311, 19968 To 40959, _
                    57344 To 59647, 63744 To 64255, 65280 To 65519 '対応文字(CJK等)
                Return ch
            Case Else
                If AscW(ch) <= 255 Then
                    Return "?"c '上記以外(Ascii)
                Else
                    Return "?"c '上記以外(Unicode)
                End If
        End Select
    End Function

    ' 検索処理
    Private Sub SearchDialog_AcceptButtonClick(ByVal value As String, ByVal top As Boolean)
        ' An empty word clears the search start and the hit, which removes all highlighting.
        MySearchWord = value
        If value.Length = 0 Then
            _CursorIndex = -1
            _FindIndex = -1
            Me.Refresh()
            Return
        End If
        ' The flag from the dialog picks the direction: True searches backward.
        If Not top Then
            TextSearchNext()
        Else
            TextSearchPrevious()
        End If
    End Sub

    ''' <summary>
    ''' Searches forward from _CursorIndex. It skips a match that equals the current hit, then sets
    ''' the hit there and the cursor one past it. With matches at 10 and 40 and the cursor at 0,
    ''' successive calls give 10, then 40, then a "not found" message.
    ''' </summary>
    Private Sub TextSearchNext()
        Dim findIdx As Integer = _CursorIndex
        Dim old As Integer = _CursorIndex
        Do
            findIdx = _TextUpper.IndexOf(Common.MySearchWord.ToUpper, findIdx)
            If findIdx < 0 Then Exit Do
            ' Steps past the current hit so repeated calls move on instead of finding it again.
            If _FindIndex = findIdx Then
                findIdx += 1
                Continue Do
            End If
            _FindIndex = findIdx
            _CursorIndex = findIdx + 1
            Exit Do
        Loop
        ' A search clears the selection, because the painter would otherwise drop the hit in
        ' favour of it.
        _StartIndex = -1
        _EndIndex = -1
        JumpCursor()
        Me.Refresh()

        ' An unchanged cursor means nothing was found.
        If _CursorIndex = old Then
            PluginMessage.Show(MyPlugin.GetMessage("NotFound", Common.MySearchWord), MessageStyle.Warning, "", Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Searches backward from just before _CursorIndex. A match becomes both the hit and the new
    ''' cursor, so the next backward call starts before it; a cursor at 0 finds nothing.
    ''' </summary>
    Private Sub TextSearchPrevious()
        Dim sp As Integer = _CursorIndex
        Dim old As Integer = _CursorIndex
        If sp >= 1 Then
            sp = _TextUpper.LastIndexOf(MySearchWord.ToUpper, sp - 1)
            If sp >= 0 Then
                _FindIndex = sp
                _CursorIndex = sp
            End If
        End If
        _StartIndex = -1
        _EndIndex = -1
        JumpCursor()
        Me.Refresh()
        If _CursorIndex = old Then
            PluginMessage.Show(MyPlugin.GetMessage("NotFound", Common.MySearchWord), MessageStyle.Warning, "", Nothing)
        End If
    End Sub

    '検索指定箇所へカーソル移動
    Private Sub JumpCursor()
        ' Scrolls only when the cursor row is off screen, putting it five rows below the top (the
        ' setter clamps).
        If IsDispCursor(_CursorIndex) = False Then
            Dim line As Integer = GetLine(_CursorIndex)
            LineValue = line - 5
        End If
    End Sub

    '指定IndexがInterval(LineInfos)での行位置
    Private Function GetLine(ByVal index As Integer) As Integer
        ' Linear scan for the row whose inclusive range holds the index; it returns −1 for −1 or
        ' any index outside every row.
        For i As Integer = 0 To _LineInfos.Count - 1
            With _LineInfos(i)
                If .StartIndex <= index And index <= .EndIndex Then
                    Return i
                End If
            End With
        Next
        Return -1
    End Function
    'カーソルインデックスが画面内に表示しているか
    Private Function IsDispCursor(ByVal index As Integer) As Boolean
        ' Visible means between the top row and one page below it; an index in no row (−1) never
        ' counts as visible.
        Dim line As Integer = GetLine(index)
        Return line >= Me.LineValue And _
               line < Me.LineValue + Me.vscTextViewer.LargeChange
    End Function
    '文字切り取り
    Private Function SubString(ByVal start As Integer, ByVal length As Integer) As String
        ' Clamps both ends so a row range never reaches past _Text.
        If start < 0 Then start = 0 '開始位置保証
        If start + length > _Text.Length Then '終了位置保証
            length = _Text.Length - start
        End If
        Return _Text.Substring(start, length)
    End Function

    '座標 → テキストIndex変換
    Private Function GetTextIndex(ByVal x As Integer, ByVal y As Integer, Optional ByVal over As Boolean = False) As Integer
        ' Converts a mouse point into a _Text index. It measures growing prefixes of the row's
        ' text, with tabs expanded, until the width passes x; the character that makes it pass is
        ' the result.
        Dim line As Integer = 0
        Dim g As Graphics = picTextViewer.CreateGraphics()
        Dim sb As StringBuilder
        Dim ch As String
        Dim tab As Integer = 0
        sb = New StringBuilder
        Dim columns As Integer = 0

        ' Moves x into text coordinates by adding the horizontal scroll and removing the gutter. A
        ' point inside the gutter gets a negative x and maps to the row's first character.
        x = x + hscTextViewer.Value - _LineLeft
        '行算定
        If _LineInfos.Count = 0 Then
            g.Dispose()
            Return -1
        End If
        ' Rows are one font height tall and counted from the top row; a point below the last row
        ' maps to the last row.
        line = vscTextViewer.Value + y \ Me.Font.Height
        If line >= _LineInfos.Count Then line = _LineInfos.Count - 1
        ' A point above the view maps to the start of the first row.
        If line < 0 Then
            x = 0
            line = 0
        End If
        'x算定
        With _LineInfos(line)
            Dim text As String = Me.SubString(.StartIndex, .Length)
            Dim i As Integer
            For i = 0 To text.Length - 1
                '文字計算
                ch = text(i)
                ' "ÿ" is character 255, so everything up to 255 counts one column and the rest
                ' two, as in DrawTextViewer.
                If ch <= "ÿ" Then
                    If ch <> vbTab Then
                        sb.Append(ch)
                        columns += 1
                    Else
                        ' Tab width depends on the current column: at column 6 with size 4, it
                        ' adds 2 spaces.
                        tab = _TabSize - (columns Mod _TabSize) 'columns % TabSize = TAB位置の余り
                        sb.Append(" "c, tab)
                        columns += tab
                    End If
                Else
                    sb.Append(ch)
                    columns += 2
                End If

                If g.MeasureString(sb.ToString(), Me.Font, New Point(0, 0), _SFL).Width > x Then
                    g.Dispose()
                    Return .StartIndex + i
                End If
            Next
            g.Dispose()
            ' Past the end of the row, double-click asks for −1. Other callers get EndIndex, so
            ' dragging past a row selects up to its line break.
            If over Then Return -1

            Return .EndIndex
        End With
    End Function

    '単語選択処理
    Private Sub SelectWord(ByVal index As Integer)

        ' Grows the selection both ways from the clicked character while the character type stays
        ' the same. Control characters (type 3) stop it, so a word never crosses a line break.
        If index < 0 Or index >= _Text.Length Then Return
        Dim firstCHType As Integer = GetChType(_Text(index))
        _StartIndex = index
        _EndIndex = index
        '前方
        For i As Integer = index To 0 Step -1
            Dim cht As Integer = GetChType(_Text(i))
            ' Runs of spaces group like words: clicking a blank selects the whole blank run.
            If cht = 3 OrElse firstCHType <> cht Then Exit For
            _StartIndex = i
        Next
        '後方
        For i As Integer = index To Me.Text.Length - 1
            ' "abc_12" is selected whole, since letters, digits and "_" share type 1.
            Dim cht As Integer = GetChType(_Text(i))
            If cht = 3 OrElse firstCHType <> cht Then Exit For
            _EndIndex = i
        Next
    End Sub

    '文字種類取得
    Private Function GetChType(ByVal ch As Char) As Integer
        ' Only characters below 255 get a detailed type. ASCII punctuation that isn't a symbol,
        ' such as "." or ",", falls to type 4.
        If AscW(ch) < 255 Then
            If Char.IsWhiteSpace(ch) Then
                '空白
                Return 0
            ElseIf Char.IsLetterOrDigit(ch) Or ch = "_" Then
                '半角英数
                Return 1
            ElseIf Char.IsSymbol(ch) Then
                '半角記号
                Return 2
            ElseIf Char.IsControl(ch) Then
                '制御文字
                Return 3
            Else
                '上記以外
                Return 4
            End If
        Else
            ' Everything from 255 up is one type, so adjacent kanji, kana and other wide
            ' characters are selected together.
            Return 4 '漢字
        End If
    End Function

End Class
