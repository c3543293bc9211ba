' Shows a configurable dialog whose layout, buttons and result mapping all depend on the Style
' property. Callers set properties such as Message, Title, Value, Style, Header and Items, then
' show the form. Its Load handler runs InitForm, which trims the message, sizes the form to the
' text, places the input box, search group or list, centres the buttons and presets Result.
' Button, key and list handlers then write Result, Value or SelectedItem and usually close the
' form, and the caller reads those properties afterwards. For the search styles the form stays
' open and calls back into MethodInstance through the MethodInfo properties, passing arguments in
' the order of the three delegate types.
Imports System.Reflection

Public Class MessageForm

    ''' <summary>
    ''' The three delegate types give the argument lists that the handlers below pass through
    ''' MethodInfo.Invoke. Each call passes the input text and then a check box or second-radio
    ''' state; text-change calls add a MessageResult of None, Next or Previous.
    ''' </summary>
    Public Delegate Sub TextChange(ByVal value As String, ByVal top As Boolean, ByVal result As MessageResult)
    Public Delegate Sub SelectItem(ByVal value As String, ByVal top As Boolean)
    Public Delegate Sub AcceptButtonClick(ByVal value As String, ByVal top As Boolean)

    ''' <summary>
    ''' True only while a Shift press has ticked the apply-to-all check box, so KeyUp knows to undo
    ''' it and leaves a tick made by mouse alone.
    ''' </summary>
    Private _Shift As Boolean

    Public Property IconEnabled() As Boolean
    Public Property Message() As String
    ''' <summary>
    ''' Writes straight through to the sub-message label, which InitForm empties, so a value set
    ''' before the form loads is cleared and only one set afterwards is shown; the label is made
    ''' visible only for ProcessStop.
    ''' </summary>
    Public Property SubMessage() As String
        Set(ByVal value As String)
            lblSubMessage.Text = value
        End Set
        Get
            Return lblSubMessage.Text
        End Get
    End Property
    Public Property Title() As String
    ''' <summary>
    ''' Holds the initial input text on entry and the accepted text on exit; the cancel paths of the
    ''' second button clear it.
    ''' </summary>
    Public Property Value() As String
    Public Property Style() As MessageStyle
    Public Property Result() As MessageResult
    ''' <summary>
    ''' Target object for the three MethodInfo callbacks. Only the text-changed handler checks for
    ''' Nothing, so Search needs AcceptButtonClickMethod, and IncrementalSearch needs
    ''' SelectItemMethod and TextChangeMethod, before the user interacts.
    ''' </summary>
    Public Property MethodInstance() As Object
    Public Property SelectItemMethod() As MethodInfo
    Public Property TextChangeMethod() As MethodInfo
    Public Property AcceptButtonClickMethod() As MethodInfo
    Public Property Header() As String
    ''' <summary>
    ''' The row accepted in Selector, or Nothing after the second button cancels.
    ''' </summary>
    Public Property SelectedItem() As ListViewItem
    ''' <summary>
    ''' Read only for Selector and InputSelector, and walked directly by InitForm for those styles,
    ''' together with Header.
    ''' </summary>
    Public Property Items() As List(Of ListViewItem)
    ''' <summary>
    ''' Caret position placed in the input box on load; the default -1 skips caret placement.
    ''' </summary>
    Public Property InputIndex() As Integer
    ''' <summary>
    ''' Initial state of the compare-from-start check box, applied only for IncrementalSearch.
    ''' </summary>
    Public Property Checked() As Boolean

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

        _IconEnabled = False
        ' These defaults give an OK-only dialog with empty text, no result and no caret placement
        ' until the caller overrides them.
        _Message = ""
        _Title = ""
        _Value = ""
        _Style = MessageStyle.OKOnly
        _Result = MessageResult.None
        _TextChangeMethod = Nothing
        _SelectedItem = Nothing
        _InputIndex = -1
        _Checked = False

    End Sub

    Private Sub MessageForm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Activation of PluginApp.Form is attempted only when this close happens on
        ' PluginApp.Thread, so a dialog closed on another thread does not touch that form.
        If System.Threading.Thread.CurrentThread Is PluginApp.Thread Then
            If PluginApp.Form IsNot Nothing Then
                PluginApp.Form.Activate()
            End If
        End If

        ' InitForm creates the icon bitmap with ToBitmap, so this form releases it when it closes.
        If picIcon.Image IsNot Nothing Then
            picIcon.Image.Dispose()
        End If

    End Sub

    Private Sub MessageForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' For the apply-to-all styles, holding Shift ticks the check box, so a button click then
        ' yields YesAll or NoAll. For IncrementalSearch, Space, Up and Down go to the callbacks
        ' and are suppressed so they never reach the input box.
        Select Case _Style
            Case MessageStyle.YesNoAll, MessageStyle.YesNoCancelAll
                If e.Shift Then
                    chk1.Checked = True
                    _Shift = True
                    e.Handled = True
                End If
            Case MessageStyle.IncrementalSearch
                Select Case e.KeyCode
                    ' Space selects the current match instead of typing a space into the search
                    ' text.
                    Case Keys.Space
                        ' リストを選択する
                        _SelectItemMethod.Invoke(_MethodInstance, _
                            New Object() {txtInput.Text, chk1.Checked})
                        e.Handled = True
                        e.SuppressKeyPress = True
                    ' Up and Down search backwards and forwards with the current text, passing
                    ' Previous or Next where typing passes None.
                    Case Keys.Up
                        _TextChangeMethod.Invoke(_MethodInstance, _
                            New Object() {txtInput.Text, chk1.Checked, MessageResult.Previous})
                        e.Handled = True
                        e.SuppressKeyPress = True
                    Case Keys.Down
                        _TextChangeMethod.Invoke(_MethodInstance, _
                            New Object() {txtInput.Text, chk1.Checked, MessageResult.Next})
                        e.Handled = True
                        e.SuppressKeyPress = True
                End Select
        End Select
    End Sub

    Private Sub MessageForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Select Case _Style
            Case MessageStyle.YesNoAll, MessageStyle.YesNoCancelAll
                ' Only a tick made by Shift is reverted. On release e.Shift is normally False,
                ' which unticks the box, and the flag is reset so the next press starts fresh.
                If _Shift Then
                    chk1.Checked = e.Shift
                    _Shift = False
                End If
        End Select
    End Sub

    Private Sub MessageForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' フォームの初期化処理
        InitForm()
    End Sub

    Private Sub txtInput_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtInput.KeyDown
        Select Case _Style
            Case MessageStyle.InputSelector
                ' Down arrow hands focus to the list and selects its first row. The
                ' SelectedIndexChanged handler then copies that row's last column back into the
                ' input box.
                If e.KeyCode = Keys.Down AndAlso lsv1.Items.Count > 0 Then
                    lsv1.Focus()
                    lsv1.Items(0).Selected = True
                    e.Handled = True
                End If
        End Select
    End Sub

    Private Sub txtInput_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInput.TextChanged
        ' Every change to the input box reports the new text with MessageResult.None when a
        ' text-change callback is set. This includes text set by InitForm and by list selection.
        If _TextChangeMethod IsNot Nothing Then
            _TextChangeMethod.Invoke(_MethodInstance, _
                                    New Object() {txtInput.Text, chk1.Checked, MessageResult.None})
        End If
    End Sub

    Private Sub lsv1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsv1.DoubleClick
        ' A double-click accepts like the first button, so in Selector it takes the clicked row
        ' and closes.
        btn1_Click(sender, e)
    End Sub

    Private Sub lsv1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lsv1.KeyPress
        ' The pressed key is compared case-insensitively with the first letter of each row.
        ' Exactly one match selects that row and accepts it through the first button. No match
        ' does nothing, and a second match exits at once without changing the selection. With rows
        ' Apple, Banana and Avocado, pressing b accepts Banana, while a does nothing.
        Dim index As Integer = -1
        Dim s As String
        Dim item As ListViewItem

        ' キー入力に該当する項目を取得
        For Each item In lsv1.Items
            s = e.KeyChar
            s = s.ToUpper

            If item.Text.ToUpper.StartsWith(s) Then
                ' ２個以上ヒットした場合は終了
                If index >= 0 Then Exit Sub

                ' インデックスを格納
                index = item.Index

            End If
        Next

        ' 該当する項目があった場合
        If index >= 0 Then

            ' 選択されている項目を解除
            lsv1.SelectedItems.Clear()

            ' 該当する項目を選択する
            lsv1.Items(index).Selected = True

            ' ＯＫボタンのクリックイベントに伝える
            btn1_Click(sender, e)

        End If
    End Sub

    ''' <summary>
    ''' In InputSelector, selecting a row copies its last column into the input box, which in turn
    ''' fires the text-change callback if one is set. A row without extra columns gives SubItems(0),
    ''' the row text itself.
    ''' </summary>
    Private Sub lsv1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsv1.SelectedIndexChanged
        Dim item As ListViewItem

        Select Case _Style
            Case MessageStyle.InputSelector
                ' 選択されている項目があり
                If lsv1.SelectedItems.Count > 0 Then

                    ' 選択されている項目から、下位のライン情報を取得
                    item = lsv1.SelectedItems(0)

                    ' テキストボックスのテキストを変更
                    txtInput.Text = item.SubItems(item.SubItems.Count - 1).Text

                End If
        End Select
    End Sub

    ''' <summary>
    ''' The first button stores the result for the style and, for input styles, the typed text, then
    ''' closes. Search, and Selector without a selected row, leave the form open.
    ''' </summary>
    Private Sub btn1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn1.Click
        Select Case _Style
            Case MessageStyle.OKOnly, MessageStyle.OKCancel, MessageStyle.Warning, MessageStyle.Error, _
                MessageStyle.InputBox, MessageStyle.InputBoxWithFileReference, MessageStyle.IncrementalSearch
                _Result = MessageResult.OK
                _Value = txtInput.Text
            ' When the apply-to-all box is ticked, by click or by holding Shift, the answer
            ' becomes YesAll.
            Case MessageStyle.YesNo, MessageStyle.YesNoCancel, MessageStyle.YesNoAll, MessageStyle.YesNoCancelAll
                If chk1.Checked = False Then
                    _Result = MessageResult.Yes
                Else
                    _Result = MessageResult.YesAll
                End If
            Case MessageStyle.AbortRetryIgnore
                _Result = MessageResult.Abort
            Case MessageStyle.RetryCancel
                _Result = MessageResult.Retry
            ' Search sets Next or Previous from the direction radios and leaves Result unchanged
            ' if neither is checked. It then reports the text and whether upward search is chosen
            ' through the accept callback, and returns so the dialog stays open for the next find.
            Case MessageStyle.Search
                If rdo1.Checked Then
                    _Result = MessageResult.Next
                End If
                If rdo2.Checked Then
                    _Result = MessageResult.Previous
                End If
                _AcceptButtonClickMethod.Invoke(_MethodInstance, _
                            New Object() {txtInput.Text, rdo2.Checked})
                Exit Sub
            Case MessageStyle.Selector
                ' With no row selected the click is ignored and the dialog stays open.
                If lsv1.SelectedItems.Count <= 0 Then Exit Sub
                _Result = MessageResult.OK
                _SelectedItem = lsv1.SelectedItems(0)
            Case MessageStyle.InputSelector
                _Result = MessageResult.OK
                _Value = txtInput.Text
            Case MessageStyle.ProcessStop
                _Result = MessageResult.Cancel
        End Select

        Me.Close()
    End Sub

    ''' <summary>
    ''' The second button yields Cancel, No/NoAll or Retry depending on style. On cancel it clears
    ''' Value so the caller gets no typed text, and Selector also drops SelectedItem.
    ''' </summary>
    Private Sub btn2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn2.Click
        Select Case _Style
            Case MessageStyle.OKCancel, MessageStyle.RetryCancel, MessageStyle.InputBox, MessageStyle.InputBoxWithFileReference, MessageStyle.Search
                _Result = MessageResult.Cancel
                _Value = ""
            Case MessageStyle.YesNo, MessageStyle.YesNoCancel, MessageStyle.YesNoAll, MessageStyle.YesNoCancelAll
                If chk1.Checked = False Then
                    _Result = MessageResult.No
                Else
                    _Result = MessageResult.NoAll
                End If
            Case MessageStyle.AbortRetryIgnore
                _Result = MessageResult.Retry
            Case MessageStyle.Selector
                _Result = MessageResult.Cancel
                _SelectedItem = Nothing
            ' In IncrementalSearch this button searches forward with Next and returns before
            ' Close, so the dialog stays open.
            Case MessageStyle.IncrementalSearch
                ' ↓ ボタンは↓キーと同じく次を検索する
                _TextChangeMethod.Invoke(_MethodInstance, _
                    New Object() {txtInput.Text, chk1.Checked, MessageResult.Next})
                Exit Sub
        End Select

        Me.Close()
    End Sub

    ''' <summary>
    ''' The third button yields Cancel for the three-button yes/no styles and Ignore for
    ''' AbortRetryIgnore. For IncrementalSearch it runs a backward search that keeps the dialog
    ''' open.
    ''' </summary>
    Private Sub btn3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn3.Click
        Select Case _Style
            Case MessageStyle.YesNoCancel, MessageStyle.YesNoCancelAll
                _Result = MessageResult.Cancel
            Case MessageStyle.AbortRetryIgnore
                _Result = MessageResult.Ignore
            Case MessageStyle.IncrementalSearch
                ' ↑ ボタンは↑キーと同じく前を検索する
                _TextChangeMethod.Invoke(_MethodInstance, _
                    New Object() {txtInput.Text, chk1.Checked, MessageResult.Previous})
                Exit Sub
        End Select

        Me.Close()
    End Sub

    ''' <summary>
    ''' ファイル参照. 選んだファイルのパスを入力欄に入れます.
    ''' </summary>
    Private Sub btnReference_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReference.Click
        ' The current input becomes the dialog's starting file name, and the input is replaced
        ' only when the user confirms with OK; Using disposes the dialog either way.
        Using dlg As New OpenFileDialog
            dlg.FileName = txtInput.Text
            If dlg.ShowDialog(Me) = DialogResult.OK Then txtInput.Text = dlg.FileName
        End Using
    End Sub

    ''' <summary>
    ''' Lays out the whole form from the properties and is called from the Load handler. The size is
    ''' computed first, then a top-down stack of message, sub-message, input box, search group, list
    ''' and buttons, tracked by a running position t with 4-pixel gaps. It also replaces Message
    ''' with its trimmed form and presets Result for each style. List columns and items are added,
    ''' not replaced, so running it twice on one instance adds them again.
    ''' </summary>
    Public Sub InitForm()
        ' The message area is at least 400 pixels wide, the two list styles raise that floor to
        ' 500, and any longer measured line widens it further.
        Const minWidth As Integer = 400
        Dim line As String
        Dim lines As String()
        Dim btnWidth As Integer
        Dim chkIsEnabled As Boolean
        Dim btn1IsEnabled As Boolean
        Dim btn2IsEnabled As Boolean
        Dim btn3IsEnabled As Boolean
        Dim g As Graphics
        Dim maxWidth As Integer
        Dim i As Integer
        Dim x As Integer
        Dim w As Integer
        Dim h As Integer
        Dim t As Integer
        Dim ca As Integer
        Dim lineCount As Integer
        Dim lineTextWidth As Integer
        Dim parentWidth As Integer
        Dim parentHeight As Integer

        ' 最低メッセージエリア幅
        maxWidth = minWidth

        ' 標準メッセージを取得
        line = _Message

        ' 行単位に分ける
        lines = line.Split(vbCrLf)

        ' メッセージ行数カウンター[+++++]
        lineCount = 0

        ' グラフィックオブジェクト取得
        g = Me.CreateGraphics

        ' コントロール位置・大きさ関連変数の初期化
        t = 0   ' 開始縦位置
        w = 0   ' フォーム幅
        h = 0   ' フォーム高さ
        x = 0   ' アイコン幅
        ' These are the form's size before resizing, kept so the final step can shift the form to
        ' stay centred on its original area.
        parentWidth = Me.Width
        parentHeight = Me.Height
        lblSubMessage.Text = ""

        Select Case _Style
            ' CancelButton decides what Esc clicks. Single-button styles and IncrementalSearch map
            ' Esc to the first button; styles with a cancel or no choice map it to the second.
            ' AbortRetryIgnore, Selector and InputSelector get no Esc mapping here.
            Case MessageStyle.OKOnly, MessageStyle.Warning, MessageStyle.Error, MessageStyle.ProcessStop, _
                    MessageStyle.IncrementalSearch
                ' バツボタンで[OK]ボタンと同じ効果がある場合
                Me.CancelButton = btn1
            Case MessageStyle.OKCancel, MessageStyle.YesNo, MessageStyle.YesNoCancel, MessageStyle.YesNoAll, _
                    MessageStyle.YesNoCancelAll, MessageStyle.InputBox, MessageStyle.InputBoxWithFileReference, _
                    MessageStyle.Search, MessageStyle.RetryCancel
                ' バツボタンで[キャンセル]ボタンと同じ効果がある場合
                Me.CancelButton = btn2
        End Select

        ' メッセージアイコン設定
        Select Case _Style
            ' Shows an information, error, warning or question icon by style. Other styles leave
            ' IconEnabled as the caller set it.
            Case MessageStyle.OKOnly
                _IconEnabled = True
                picIcon.Image = SystemIcons.Information.ToBitmap
            Case MessageStyle.Error
                _IconEnabled = True
                picIcon.Image = SystemIcons.Error.ToBitmap
            Case MessageStyle.Warning
                _IconEnabled = True
                picIcon.Image = SystemIcons.Warning.ToBitmap
            Case MessageStyle.OKCancel, MessageStyle.AbortRetryIgnore, _
                        MessageStyle.YesNo, MessageStyle.YesNoCancel, _
                        MessageStyle.YesNoAll, MessageStyle.YesNoCancelAll, _
                        MessageStyle.RetryCancel
                _IconEnabled = True
                picIcon.Image = SystemIcons.Question.ToBitmap
        End Select

        Select Case _Style
            Case MessageStyle.Search, MessageStyle.IncrementalSearch

                maxWidth = 400
            Case MessageStyle.Selector, MessageStyle.InputSelector

                maxWidth = 500
        End Select

        ' コントロールの余白計算
        w = Me.Width - Me.ClientRectangle.Width
        ' w and h are the sizes of the border and title bar, added back later so the client area
        ' comes out exactly as laid out.
        h = Me.Height - Me.ClientRectangle.Height

        ' メッセージタイトル設定
        If _Title.Trim.Length = 0 Then
            ' An empty or whitespace-only title falls back to the fixed caption Records.
            Me.Text = "Records"
        Else
            Me.Text = _Title
        End If

        ' メッセージをクリア
        _Message = ""

        ' メッセージ行数だけループ
        For i = 0 To lines.Length - 1

            ' 行テキストを取得・トリム
            lines(i) = lines(i).Trim(vbTab, " ", _
                ChrW(&H3000), vbCr, vbLf)

            ' 行テキストがあるかどうか
            If lines(i).Length > 0 Or _Message.Length > 0 Then

                ' メッセージに行テキストを編集
                _Message += IIf(_Message.Length > 0, vbCrLf, "") + lines(i)

                ' メッセージ行数++[+++++]
                lineCount += 1

            End If

            ' Each line was trimmed of tabs, spaces, ideographic spaces and any CR or LF left by
            ' the split. Blank lines before the first text are dropped, but later ones are kept
            ' and counted: lines "", "A", "", "B" give a three-line Message with A, a blank line
            ' and B. Every line, kept or not, is measured here, and the widest sets maxWidth.
            With g.MeasureString(lines(i), Font)
                lineTextWidth = CInt(.Width)

                ' メッセージ幅
                If lineTextWidth > maxWidth Then
                    maxWidth = lineTextWidth  ' 行テキストが存在すればメッセージ幅が最大幅より大きい場合、再代入する
                End If
            End With

        Next

        g.Dispose()

        ' アイコン名称判定
        If _IconEnabled Then
            ' With an icon, the message shifts right by the icon width plus 4 pixels.
            x = picIcon.Width + 4
            picIcon.Visible = True  ' アイコン画像表示
        End If

        ' メッセージラベルの横幅計算
        Me.Width = 12 + x + maxWidth + 12 + w
        With lblMessage
            .Left = 12 + x    ' アイコンの大きさ分、開始横位置
            .Width = Me.ClientRectangle.Width - lblMessage.Left - 12    ' フォームの大きさからアイコンの大きさ、余白を除いた表示領域の横幅
            ' Label height is one font line per counted line plus 4, but at least the icon height
            ' when an icon is shown, so a one-line message is never shorter than its icon.
            .Height = Me.FontHeight * lineCount + 4    ' 行の縦幅 * 行数 + 余白
            If IconEnabled Then
                If .Height < picIcon.Height Then .Height = picIcon.Height
            End If

            .Text = _Message    ' メッセージラベルの表示内容編集

        End With
        lblMessage.Text = _Message

        ' テキストボックスの位置計算（複数行対応）
        Select Case _Style
            ' Only ProcessStop shows the sub-message below the message. Every other style hides it
            ' and starts the next control 4 pixels under the message.
            Case MessageStyle.ProcessStop
                ' 処理停止スタイル処理

                ' サブメッセージラベル位置計算・表示
                lblSubMessage.Top = lblMessage.Bottom + 4   ' メッセージ一覧ラベルの下側に４px表示
                lblSubMessage.Left = lblMessage.Left        ' メッセージ一覧ラベルと横位置を合わせる
                lblSubMessage.Visible = True                ' サブメッセージラベル表示

                t = lblSubMessage.Bottom + 4
            Case Else
                ' 処理停止スタイル以外

                ' サブメッセージラベルを非表示
                lblSubMessage.Visible = False

                ' 表示初期位置を取得
                t = lblMessage.Bottom + 4
        End Select

        ' 入力欄処理
        Select Case _Style
            ' Input styles show the text box, prefilled with Value, at the full client width minus
            ' 12-pixel margins.
            Case MessageStyle.InputBox, MessageStyle.InputBoxWithFileReference, MessageStyle.Search, MessageStyle.IncrementalSearch, _
                    MessageStyle.InputSelector
                With txtInput
                    .Visible = True                                         ' 入力欄表示
                    .Text = _Value                                          ' 入力欄テキスト編集
                    .Top = t                                                ' 入力欄縦位置決定
                    .Left = 12                                      ' 入力欄一番左側
                    .Width = Me.ClientRectangle.Width - 24                  ' 入力欄の幅決定

                    ' カーソル位置指定
                    If _InputIndex >= 0 Then .SelectionStart = _InputIndex

                    ' ファイル参照ボタン表示し場合
                    If _Style = MessageStyle.InputBoxWithFileReference Then

                        ' 入力欄の幅を縮小
                        With txtInput
                            ' With a file reference button, the box shrinks by the button width
                            ' plus a 4-pixel gap, and the button sits in that space at the same
                            ' top.
                            .Width -= btnReference.Width + 4
                        End With

                        ' ファイル参照ボタンの表示と位置指定
                        btnReference.Left = txtInput.Right + 4
                        btnReference.Top = t
                        btnReference.Visible = True

                    End If

                    t += txtInput.Height + 4                                ' 最初の高さ + 入力欄高さ

                End With
        End Select

        ' 検索用のグループ処理
        Select Case _Style
            Case MessageStyle.Search

                ' グループの位置計算（複数行対応）
                group1.Top = t              ' 検索グループ領域縦位置決定
                group1.Left = 12    ' 検索グループ領域一番左側位置
                group1.Text = "検索する方向"    ' グループセットテキスト
                group1.Visible = True
                group1.Width = Me.ClientRectangle.Width - 24    ' 検索グループ領域幅決定

                ' 検索方法の位置計算
                rdo1.Text = "下へ検索(&D)"     ' オプション１テキスト
                rdo1.Visible = True
                ' The second radio is placed just right of the first one inside the group.
                rdo2.Left = rdo1.Width + 12 ' オプション１幅 + 検索用グループ内マージン（１２pix)
                rdo2.Text = "上へ検索(&U)"
                rdo2.Visible = True

                ' 開始縦位置を検索グループ縦幅の分だけ下へ移動し、余白分下げる
                t += group1.Height + 4
        End Select

        ' 選択用のリストビュー
        Select Case _Style
            ' Both list styles show a 300-pixel-high list. Selector also focuses it and preselects
            ' the first row, so the first button can accept at once.
            Case MessageStyle.Selector, MessageStyle.InputSelector
                With lsv1
                    ' リストビュー位置計算
                    .Top = t
                    .Left = 12
                    .Visible = True
                    .Width = Me.ClientRectangle.Width - 24
                    .Height = 300
                    t += .Height + 4
                End With

                ' ヘッダの編集
                lines = _Header.Split(",")
                For i = 0 To lines.Length - 1 Step 2
                    Dim alignment As HorizontalAlignment = HorizontalAlignment.Left

                    ' ヘッダがマイナス記号で始まる場合
                    If lines(i).StartsWith("-") Then
                        lines(i) = lines(i).Substring(1)
                        alignment = HorizontalAlignment.Right
                    End If

                    ' ヘッダを追加
                    lsv1.Columns.Add(lines(i), CInt(lines(i + 1)), _
                            alignment)
                Next

                ' リストビューにアイテムを追加
                For Each item As ListViewItem In _Items
                    lsv1.Items.Add(item)
                Next

                If _Style = MessageStyle.Selector Then
                    lsv1.Focus()
                    If lsv1.Items.Count > 0 Then
                        lsv1.Items(0).Selected = True
                    End If
                End If
        End Select

        ca = 0
        ' All buttons and the check box share one row at the current t. The check box is centred
        ' on the button height, so a 23-pixel button and a 17-pixel box give an offset of 3.
        btn1.Top = t
        btn2.Top = t
        btn3.Top = t
        chk1.Top = CInt(t + (btn1.Height - chk1.Height) / 2)        ' チェックボックスはボタンの高さと同じだが、コントロールの幅が異なるため中央に移動させる。

        ' ボタンエリア高さ+余白
        t += btn1.Height + 4

        ' 高さ確定
        Me.Height = t + h

        ' 全変数の初期化
        chkIsEnabled = False
        btn1IsEnabled = False
        btn2IsEnabled = False
        btn3IsEnabled = False

        ' ボタン処理
        Select Case _Style

            ' Each style sets the captions of the buttons it uses and marks which of them, and the
            ' check box, are shown. Controls left unmarked are hidden below and left out of the
            ' width sum.
            Case MessageStyle.OKOnly, MessageStyle.Warning, MessageStyle.Error
                ' ボタン１にOKをセット
                btn1.Text = "OK"

                ' ボタン１を有効に
                btn1IsEnabled = True

            Case MessageStyle.OKCancel, MessageStyle.InputBox, MessageStyle.InputBoxWithFileReference,
                    MessageStyle.Selector, MessageStyle.InputSelector
                ' ボタン１にOKをセット
                btn1.Text = "OK"

                ' ボタン２にキャンセルをセット
                btn2.Text = "キャンセル"

                ' ボタン１及び２を有効に
                btn1IsEnabled = True
                btn2IsEnabled = True

            Case MessageStyle.YesNo, MessageStyle.YesNoAll
                ' ボタン１有効、［はい（＆Ｙ）］と言うテキストをセット
                btn1.Text = "はい(&Y)"

                ' ボタン２有効、［いいえ（＆Ｎ）］と言うテキストをセット
                btn2.Text = "いいえ(&N)"

                If _Style = MessageStyle.YesNoAll Then
                    chk1.Text = "すべてに適用(&A)"
                    chkIsEnabled = True
                End If

                ' ボタン１及び２を有効に
                btn1IsEnabled = True
                btn2IsEnabled = True

            Case MessageStyle.YesNoCancel, MessageStyle.YesNoCancelAll
                ' ボタン１有効、［はい（＆Ｙ）］と言うテキストをセット
                btn1.Text = "はい(&Y)"
                btn2.Text = "いいえ(&N)"
                btn3.Text = "キャンセル"
                If _Style = MessageStyle.YesNoCancelAll Then
                    chk1.Text = "すべてに適用(&A)"
                    chkIsEnabled = True
                End If
                ' ボタン１、２及び３を有効に
                btn1IsEnabled = True
                btn2IsEnabled = True
                btn3IsEnabled = True

            Case MessageStyle.RetryCancel
                ' ボタン１有効、［再試行（＆Ｒ）］と言うテキストをセット
                btn1.Text = "再試行(&R)"

                ' ボタン２有効、［キャンセル］と言うテキストをセット
                btn2.Text = "キャンセル"

                ' ボタン１及び２を有効に
                btn1IsEnabled = True
                btn2IsEnabled = True

            Case MessageStyle.AbortRetryIgnore
                ' ボタン１有効、［中止（＆Ａ）］と言うテキストをセット
                btn1.Text = "中止(&A)"

                ' ボタン２有効、［再試行（＆Ｒ）］と言うテキストをセット
                btn2.Text = "再試行(&R)"

                ' ボタン３有効、［無視（＆Ｉ）］と言うテキストをセット
                btn3.Text = "無視(&I)"

                ' ボタン１、２及び３を有効に
                btn1IsEnabled = True
                btn2IsEnabled = True
                btn3IsEnabled = True

            Case MessageStyle.Search
                btn1.Text = "次を検索(&F)"
                btn2.Text = "キャンセル"

                btn1IsEnabled = True
                btn2IsEnabled = True

            ' IncrementalSearch uses the check box for compare-from-start, restored from Checked,
            ' and the two arrow buttons for the next and previous match.
            Case MessageStyle.IncrementalSearch
                chk1.Text = "先頭から比較(&T)"
                btn1.Text = "OK"
                btn2.Text = ChrW(&H2193)
                btn3.Text = ChrW(&H2191)
                ' ↓ は検索を続けるボタンなので、押してもダイアログを閉じない
                btn2.DialogResult = DialogResult.None

                chkIsEnabled = True

                btn1IsEnabled = True
                btn2IsEnabled = True
                btn3IsEnabled = True

                chk1.Checked = _Checked

            ' ProcessStop shows a single button whose click sets Cancel.
            Case MessageStyle.ProcessStop

                btn1.Text = "キャンセル"

                btn1IsEnabled = True

        End Select

        chk1.Visible = chkIsEnabled
        btn1.Visible = btn1IsEnabled
        btn2.Visible = btn2IsEnabled
        btn3.Visible = btn3IsEnabled

        ' ボタンの合計幅計算
        btnWidth = 0
        ' Each shown control adds its width plus a 4-pixel gap, and the row is then centred. Two
        ' 75-pixel buttons sum to 158, so a 460-pixel client area starts them at 151. Controls are
        ' then placed left to right in the order check box, first, second and third button.
        If chkIsEnabled Then btnWidth += chk1.Width + 4
        If btn1IsEnabled Then btnWidth += btn1.Width + 4
        If btn2IsEnabled Then btnWidth += btn2.Width + 4
        If btn3IsEnabled Then btnWidth += btn3.Width + 4

        ' ボタン開始位置をフォーム全体幅 - ボタン幅の半分に設定
        ca = CInt((Me.ClientRectangle.Width - btnWidth) / 2)

        ' ボタン位置決定
        If chkIsEnabled Then chk1.Left = ca : ca += chk1.Width + 4
        If btn1IsEnabled Then btn1.Left = ca : ca += btn1.Width + 4
        If btn2IsEnabled Then btn2.Left = ca : ca += btn2.Width + 4
        If btn3IsEnabled Then btn3.Left = ca : ca += btn3.Width + 4

        ' エンターキーをヒットした場合に自動的に選択するコントロールを指定
        Select Case _Style
            ' Result is preset to the answer the caller gets if the form closes without a button
            ' handler setting one, for example through the title-bar close box. Styles not listed
            ' keep the Result they already had.
            Case MessageStyle.OKOnly, MessageStyle.Warning, MessageStyle.Error, MessageStyle.IncrementalSearch, _
                    MessageStyle.ProcessStop   ' ボタン１が既定値
                _Result = MessageResult.OK

            Case MessageStyle.OKCancel, MessageStyle.Selector, MessageStyle.InputSelector   ' ボタン２が既定値
                _Result = MessageResult.Cancel

            Case MessageStyle.YesNo, MessageStyle.YesNoCancel, MessageStyle.YesNoAll, MessageStyle.YesNoCancelAll    ' ボタン２が既定値
                _Result = MessageResult.No

            Case MessageStyle.AbortRetryIgnore
                _Result = MessageResult.Abort

            Case MessageStyle.RetryCancel   ' ボタン２が既定値
                _Result = MessageResult.Cancel

            Case MessageStyle.Search    ' ボタン１が既定値
                _Result = MessageResult.Next

        End Select

        ' 位置修正
        If _Style <> MessageStyle.IncrementalSearch Then
            ' Except for IncrementalSearch, the form moves by half its growth so it stays centred
            ' on where it was; a form that grew from 300 to 476 pixels wide moves 88 pixels left.
            Me.Left = CInt(Me.Left + (parentWidth - Me.Width) / 2)
            Me.Top = CInt(Me.Top + (parentHeight - Me.Height) / 2)
        End If

    End Sub

End Class
