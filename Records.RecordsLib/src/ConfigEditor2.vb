' Edits a tree of Config settings against a matching template tree. Categories appear as nodes in
' trvCategory, and the visible non-category items of the selected category become generated
' editors in pnlControls. LoadConfig must run first: it stores both trees, clears the flags,
' builds the tree and selects the root, and the resulting AfterSelect builds the first panel
' through RefreshNode. Each editor row is a ConfigControl kept in _Controls, and its controls
' carry the row index in Tag so the shared handlers can find the Config to write into. Integer
' items are validated when focus leaves them and before the tree selection moves.
Imports System.ComponentModel
Imports System.Windows.Forms
Public Class ConfigEditor2
    ''' <summary>
    ''' Template tree looked up by the path of each edited Config; most lookups use the result
    ''' directly, so each path reachable in _Config needs a template entry.
    ''' </summary>
    Private _Template As Config
    ''' <summary>
    ''' Rows of the panel now shown. A row's position in this list is the Tag value of its controls,
    ''' so rows are only appended, and RefreshNode replaces the list as a whole.
    ''' </summary>
    Private _Controls As ConfigControlCollection
    ''' <summary>
    ''' Node whose panel was last built; set in AfterSelect once RefreshNode has finished.
    ''' </summary>
    Private _CurrentNode As TreeNode

    ''' <summary>
    ''' List type for editor rows; the index of a row equals the Tag stored on each of its controls.
    ''' </summary>
    Private Class ConfigControlCollection
        Inherits System.Collections.Generic.List(Of ConfigControl)
    End Class

    ''' <summary>
    ''' One editor row: the Config it edits, its caption label (Nothing for Boolean rows, whose
    ''' checkbox carries the text), its main input, and a "..." button that only Color, Font,
    ''' Folder, Save, Open and editable DropDownCmd or DropDownRef rows get.
    ''' </summary>
    Private Class ConfigControl
        '設定
        Public Config As Config = Nothing
        'ラベル
        Public Label As Label = Nothing
        'コントロール
        Public Control As Control = Nothing
        'ボタン
        Public Button As Button = Nothing
    End Class

    ''' <summary>設定値</summary>
    Private _Config As Config

    ''' <summary>設定値</summary>
    <Browsable(False)> _
    Public ReadOnly Property Config() As Config
        Get
            ' Returns the same root object passed to LoadConfig; the editor changes it in place,
            ' so callers see the edits directly.
            Return _Config
        End Get
    End Property

    ''' <summary>キャンセル</summary>
    Private _Cancel As Boolean
    ''' <summary>
    ''' When True, CheckItem and CheckAllItem skip all validation, so the user is no longer held by
    ''' an invalid integer; LoadConfig resets it to False.
    ''' </summary>
    Public Property Cancel() As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the panel for the newly selected category. RefreshNode reads
    ''' trvCategory.SelectedNode, which already equals e.Node here, to set the Up and Down buttons.
    ''' </summary>
    Private Sub trvCategory_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvCategory.AfterSelect
        'フォルダパネルの再作成
        RefreshNode(CType(e.Node.Tag, Config))
        '現在選択されているノードを更新する
        _CurrentNode = e.Node
    End Sub

    ''' <summary>
    ''' Keeps the user on the current category while any shown integer fails validation. Selections
    ''' made from code report TreeViewAction.Unknown and pass unchecked, which lets LoadConfig, add
    ''' and import move the selection freely.
    ''' </summary>
    Private Sub trvCategory_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles trvCategory.BeforeSelect
        '選択なし
        If e.Action = TreeViewAction.Unknown Then Return
        '全てチェックする
        If CheckAllItem() Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Selects the node under the pointer for any mouse button, so the category menu handlers,
    ''' which all act on SelectedNode, work on the clicked node. Because the selection is set from
    ''' code, BeforeSelect sees Unknown and does not validate.
    ''' </summary>
    Private Sub trvCategory_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trvCategory.NodeMouseClick
        '右クリックで選択する
        trvCategory.SelectedNode = e.Node
    End Sub

    Private Sub CheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Tag holds the row index assigned when the checkbox was created; the checked state is
        ' stored straight into Value as a Boolean.
        Dim txt As CheckBox = CType(sender, CheckBox)
        'コントロールと設定を取り出す
        Dim cc As ConfigControl = _Controls(CInt(txt.Tag))
        Dim item As Config = cc.Config
        '値の更新
        item.Value = txt.Checked
    End Sub

    'テキストボックス
    Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Fires on every keystroke, so Value always mirrors the box text, including text that
        ' CheckItem would reject; checking happens only on Validating or on a tree selection
        ' change.
        Dim txt As TextBox = CType(sender, TextBox)
        'コントロールと設定を取り出す
        Dim cc As ConfigControl = _Controls(CInt(txt.Tag))
        ' After the write, UpdateLabel re-reads the selected category's Label so its node text
        ' follows any change the new value causes.
        Dim item As Config = cc.Config
        '値の更新
        item.Value = txt.Text
        'ラベル用の値を更新してあれば
        UpdateLabel()
    End Sub

    'ドロップダウン
    Private Sub DropDown_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Handles typing in editable combos; the typed text is stored as the value, so entries
        ' that are not in the list are kept as typed.
        Dim txt As ComboBox = CType(sender, ComboBox)
        'コントロールと設定を取り出す
        Dim cc As ConfigControl = _Controls(CInt(txt.Tag))
        Dim item As Config = cc.Config
        '値の更新
        item.Value = txt.Text
        'ラベル用の値を更新してあれば
        UpdateLabel()
    End Sub

    Private Sub DropDown_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' KeyUp is routed here so each key press also stores the text; the EventArgs is not read,
        ' so Nothing is passed.
        DropDown_TextChanged(sender, Nothing)
    End Sub

    'コンボボックス
    Private Sub DropDown_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Stores the bound Value column of the chosen row rather than its display text, which
        ' differs whenever the choice has a Text of its own.
        Dim txt As ComboBox = CType(sender, ComboBox)
        'コントロールと設定を取り出す
        Dim cc As ConfigControl = _Controls(CInt(txt.Tag))
        Dim item As Config = cc.Config
        '値の更新
        item.Value = txt.SelectedValue
        'ラベル用の値を更新してあれば
        UpdateLabel()
    End Sub

    'カラーダイアログ
    Private Sub ColorDialogButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctl As Control = CType(sender, Control)
        'コントロールと設定を取り出す
        Dim cc As ConfigControl = _Controls(CInt(ctl.Tag))
        Dim ctlText As Control = cc.Control
        Dim item As Config = cc.Config
        Dim frm As New ColorForm
        ' A stored colour name is preloaded only when the item holds one; the colour itself is
        ' always preloaded from GetColor.
        If item.IsColorName Then frm.ColorName = CStr(item.Value)
        frm.Color = item.GetColor
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' A non-empty name from the dialog wins over the raw colour, so the item keeps a named
            ' value when one was chosen.
            If frm.ColorName.Length > 0 Then
                item.SetColor(frm.ColorName)
            Else
                item.SetColor(frm.Color)
            End If
            ' The box shows the stored value while its background previews the colour; the
            ' foreground switches between black and white by IsLight so the text stays readable.
            ctlText.Text = CStr(item.Value)
            ctlText.BackColor = frm.Color
            If PluginApp.Utils.IsLight(frm.Color) Then
                ctlText.ForeColor = Color.Black
            Else
                ctlText.ForeColor = Color.White
            End If
        End If
    End Sub

    'フォントダイアログ
    Private Sub FontDialogButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctl As Control = CType(sender, Control)
        'コントロールと設定を取り出す
        Dim cc As ConfigControl = _Controls(CInt(ctl.Tag))
        Dim ctlText As Control = cc.Control
        Dim item As Config = cc.Config
        ' The dialog starts from the item's current font, and on OK SetFont stores the new font;
        ' the box then shows whatever string SetFont stored.
        dlgFont.Font = cc.Config.GetFont
        If dlgFont.ShowDialog = Windows.Forms.DialogResult.OK Then
            item.SetFont(dlgFont.Font)
            ctlText.Text = CStr(item.Value)
        End If
    End Sub

    'フォルダダイアログ
    Private Sub FolderDialogButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctl As Control = CType(sender, Control)
        'コントロールと設定を取り出す
        Dim cc As ConfigControl = _Controls(CInt(ctl.Tag))
        Dim ctlText As Control = cc.Control
        Dim item As Config = cc.Config
        ' Browsing starts at the current value.
        dlgFolder.SelectedPath = CStr(item.Value)
        If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            item.Value = dlgFolder.SelectedPath
            ' Setting the text also fires TextChanged, which writes the same path again and
            ' refreshes the node label.
            ctlText.Text = CStr(item.Value)
        End If
    End Sub

    '保存ダイアログ
    Private Sub SaveDialogButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctl As Control = CType(sender, Control)
        'コントロールと設定を取り出す
        Dim cc As ConfigControl = _Controls(CInt(ctl.Tag))
        Dim ctlText As Control = cc.Control
        Dim item As Config = cc.Config
        dlgSave.FileName = CStr(item.Value)
        ' DefaultExt and Filter are cleared because the import and export handlers use the same
        ' dialogs and leave the .export filter on them.
        dlgSave.DefaultExt = ""
        dlgSave.Filter = ""
        If dlgSave.ShowDialog = Windows.Forms.DialogResult.OK Then
            item.Value = dlgSave.FileName
            ctlText.Text = CStr(item.Value)
        End If
    End Sub

    '開くダイアログ
    Private Sub OpenDialogButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ctl As Control = CType(sender, Control)
        'コントロールと設定を取り出す
        Dim cc As ConfigControl = _Controls(CInt(ctl.Tag))
        Dim ctlText As Control = cc.Control
        Dim item As Config = cc.Config
        dlgOpen.FileName = CStr(item.Value)
        dlgOpen.DefaultExt = ""
        dlgOpen.Filter = ""
        If dlgOpen.ShowDialog = Windows.Forms.DialogResult.OK Then
            item.Value = dlgOpen.FileName
            ctlText.Text = CStr(item.Value)
        End If
    End Sub

    'コマンドビルダー
    Private Sub CommandBuilderButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ctl As Control = CType(sender, Control)
        'コントロールと設定を取り出す
        Dim cc As ConfigControl = _Controls(CInt(ctl.Tag))
        Dim ctlText As Control = cc.Control
        Dim item As Config = cc.Config
        Dim frm As New CommandBuilder
        ' The builder receives this Config itself; only on OK is the combo text refreshed from the
        ' value it holds afterwards.
        frm.Config = item
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            ctlText.Text = CStr(item.Value)
        End If
    End Sub


    ''' <summary>
    ''' Runs as a text box loses focus. ActiveControl is read to see where focus went; when that is
    ''' the delete button or this row's own "..." button, the check is skipped so the user can
    ''' remove the category or pick a value by dialog without first fixing the text.
    ''' </summary>
    Private Sub TextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        'コントロールと設定を取り出す
        Dim cc As ConfigControl = _Controls(CInt(CType(sender, Control).Tag))
        'ボタンを押されていれば終了
        Dim ctl As Control = Me.ActiveControl
        If Not IsNothing(ctl) Then
            If ctl Is btnCategoryDelete Or ctl Is cc.Button Then Return
        End If
        '検証
        If CheckItem(cc) Then e.Cancel = True
    End Sub

    'パネル
    Private Sub btnCategoryUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCategoryUp.Click
        ' Moves the selected category up one place. The Config swap and the node move must match
        ' so that node order keeps following the parent's Items order.
        Dim ptm As TreeNode = trvCategory.SelectedNode
        Dim ntm As TreeNode = ptm.PrevNode
        Dim config As Config = CType(ptm.Tag, Config)
        Dim configTarget As Config = CType(ptm.PrevNode.Tag, Config)
        '子の入れ替え
        SwapConfig(config, configTarget)
        ' The previous sibling is moved rather than the selected node, so the selection stays put.
        ' Example: siblings A, B, C with C selected; removing B leaves C at index 1, and inserting
        ' at 1 + 1 gives A, C, B.
        ntm.Remove()
        ptm.Parent.Nodes.Insert((ptm.Index + 1), ntm)
        '設定にフォーカスを当てる
        trvCategory.Focus()
        ' The selection did not change, so AfterSelect will not fire; the panel and the Up/Down
        ' states are refreshed here for the new position.
        RefreshNode(config)
    End Sub

    'パネル
    Private Sub btnCategoryDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCategoryDown.Click
        Dim ptm As TreeNode = trvCategory.SelectedNode
        Dim ntm As TreeNode = ptm.NextNode
        Dim config As Config = CType(ptm.Tag, Config)
        Dim configTarget As Config = CType(ptm.NextNode.Tag, Config)
        '子の入れ替え
        SwapConfig(config, configTarget)
        ' Example: siblings A, B, C with A selected; removing B leaves A at index 0, and inserting
        ' B at 0 gives B, A, C.
        ntm.Remove()
        ptm.Parent.Nodes.Insert(ptm.Index, ntm)
        '設定にフォーカスを当てる
        trvCategory.Focus()
        RefreshNode(config)
    End Sub

    'パネル
    Private Sub btnCategoryAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCategoryAdd.Click
        ' The new item is a clone of the Default held by the first template item under the
        ' selected path, added through Add, whose return value becomes the new node's Tag.
        Dim configParent As Config = CType(trvCategory.SelectedNode.Tag, Config)
        'アイテム追加
        Dim config As Config = configParent.Add(CType((_Template(configParent.Path).Items(0).Default.Clone), Config))
        'ノード追加
        Dim nodeTarget As TreeNode = CreateTree(config, trvCategory.SelectedNode.Nodes)
        trvCategory.Focus()
        ' Selecting the new node from code skips BeforeSelect's check and triggers AfterSelect,
        ' which builds its panel and recomputes the buttons from the new item count.
        trvCategory.SelectedNode = nodeTarget
    End Sub

    'パネル
    Private Sub btnCategoryDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCategoryDelete.Click
        ' Removes the Config from its parent first, then the matching node; the delete button is
        ' enabled only while the sibling count exceeds the parent template's Min.
        Dim config As Config = CType(trvCategory.SelectedNode.Tag, Config)
        'アイテム削除
        config.Remove()
        'ノードを削除する
        trvCategory.SelectedNode.Remove()
        trvCategory.Focus()
    End Sub

    'メニューから追加
    Private Sub mnuCategory_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCategory_Add.Click
        ' The menu items share the button handlers and are enabled together with them in
        ' RefreshNode, so both paths keep the same Max and Min limits.
        btnCategoryAdd_Click(sender, e)
    End Sub

    'メニューから削除
    Private Sub mnuCategory_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCategory_Delete.Click
        btnCategoryDelete_Click(sender, e)
    End Sub

    'カテゴリーのリセット
    Private Sub mnuCategory_Reset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCategory_Reset.Click
        Dim configParent As Config = CType(trvCategory.SelectedNode.Tag, Config)
        ' A Cancel answer returns before anything is cleared.
        If PluginMessage.Show("選択項目をリセットしてよろしいですか？", MessageStyle.OKCancel, "", Nothing) = MessageResult.Cancel Then Return
        '一連の操作を行う
        configParent.Items.Clear()
        trvCategory.SelectedNode.Nodes.Clear()
        Dim cc As ConfigCollenction
        ' The template found by XPath is used when there is one; otherwise the lookup falls back
        ' to Path.
        If Not _Template(configParent.XPath) Is Nothing Then
            cc = _Template(configParent.XPath).Items
        Else
            cc = _Template(configParent.Path).Items
        End If
        For Each template As Config In cc
            'アイテム追加
            Dim config As Config = DirectCast(template.Clone, Config)
            configParent.Items.Add(config)
            'ノード追加
            If (template.Type = ConfigTypes.Category And template.Visible) Then CreateTree(config, trvCategory.SelectedNode.Nodes)
        Next
        Me.trvCategory.Focus()
        ' The selection is unchanged, so the panel is rebuilt explicitly from the reset children.
        RefreshNode(CType(trvCategory.SelectedNode.Tag, Config))
    End Sub

    'インポート
    Private Sub mnuCategory_Import_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCategory_Import.Click
        Dim config As Config = CType(trvCategory.SelectedNode.Tag, Config)
        dlgOpen.DefaultExt = "export"
        dlgOpen.Filter = "エクスポートファイル|*.export"
        dlgOpen.InitialDirectory = Application.StartupPath
        If dlgOpen.ShowDialog = Windows.Forms.DialogResult.OK Then
            Try
                ' The file is first loaded into a clone of the selected config; if that throws,
                ' the live config has not been touched yet and the Catch reports the message.
                Dim temp As Config = DirectCast(config.Clone, Config)
                '読み込んでみる？ 
                temp.Load(dlgOpen.FileName, _Template(config.Path), False)
                '読み込めたら
                config.Clear()
                '読み込む
                config.Load(dlgOpen.FileName, _Template(config.Path), False)
                '作り直し
                CreateTree()
                ' Load may reshape the children, so the whole tree is rebuilt before this line and
                ' the root is reselected, which rebuilds the panel through AfterSelect.
                trvCategory.SelectedNode = trvCategory.Nodes(0)
                PluginMessage.Show("インポートが完了しました。", MessageStyle.OKOnly, "", Nothing)
            Catch ex As Exception
                PluginMessage.Show("インポートに失敗しました。:" + ex.Message, MessageStyle.Error, "", Nothing)
            End Try
        End If
    End Sub

    'エクスポート
    Private Sub mnuCategory_Export_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCategory_Export.Click
        Dim config As Config = CType(trvCategory.SelectedNode.Tag, Config)
        ' The suggested file name is the category label followed by .export.
        dlgSave.FileName = config.Label + ".export"
        dlgSave.DefaultExt = "export"
        dlgSave.Filter = "エクスポートファイル|*.export"
        dlgSave.InitialDirectory = Application.StartupPath
        If dlgSave.ShowDialog = Windows.Forms.DialogResult.OK Then
            Try
                ' Saves the entry found at the selected config's path within the root config; a
                ' failing save is reported in a message instead of being thrown.
                _Config(config.Path).Save(dlgSave.FileName)
                PluginMessage.Show("エクスポートが完了しました。", MessageStyle.OKOnly, "", Nothing)
            Catch ex As Exception
                PluginMessage.Show("エクスポートに失敗しました。:" + ex.Message, MessageStyle.Error, "", Nothing)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Every other handler relies on _Config, _Template and a populated tree, so this must run
    ''' before the editor is used.
    ''' </summary>
    Public Sub LoadConfig(ByVal config As Config, ByVal template As Config)
        '設定
        _Config = config
        _Template = template
        '変更フラグのリセット
        _Config.Modified = False
        _Cancel = False
        CreateTree()
        ' Selecting the root from code triggers AfterSelect, which builds the first panel, while
        ' BeforeSelect skips validation.
        trvCategory.SelectedNode = trvCategory.Nodes(0)
        trvCategory.Focus()
    End Sub

    Private Sub CreateTree()
        trvCategory.Nodes.Clear()
        CreateTree(_Config, trvCategory.Nodes)
        ' The root config yields exactly one top-level node, so Nodes(0) is the root; it is
        ' expanded to show its categories.
        trvCategory.Nodes(0).Expand()
    End Sub

    'ツリーを作る
    Private Function CreateTree(ByVal config As Config, ByVal nodes As TreeNodeCollection) As TreeNode
        'ノードの作成
        Dim ntm As New TreeNode
        ' The Label is shown when non-empty, otherwise the Name, the same rule UpdateLabel
        ' applies.
        ntm.Text = CStr(IIf(config.Label.Length > 0, config.Label, config.Name))
        ' Tag holds the Config itself; the handlers recover the edited object from the selected
        ' node's Tag.
        ntm.Tag = config
        nodes.Add(ntm)
        '項目の追加
        For Each item As Config In config.Items
            ' Only visible Category children become nodes, recursively; other items are edited in
            ' the panel instead. The config passed in always gets a node, whatever its type.
            If (item.Type = ConfigTypes.Category And item.Visible) Then CreateTree(item, ntm.Nodes)
        Next
        '返す
        Return ntm
    End Function

    'フォルダパネルの更新
    Private Sub RefreshNode(ByVal config As Config)
        If Not _Controls Is Nothing Then
            'ラベルも破棄する
            For i As Integer = 0 To _Controls.Count - 1
                Dim cc As ConfigControl = _Controls(i)
                ' Rows are detached from their handlers, then their label, input and button are
                ' disposed.
                If cc.Config.Type <> ConfigTypes.Category Then
                    '値の開放
                    RemoveConfigControl(cc)
                    If Not cc.Label Is Nothing Then cc.Label.Dispose()
                    If Not cc.Control Is Nothing Then cc.Control.Dispose()
                    If Not cc.Button Is Nothing Then cc.Button.Dispose()
                End If
            Next
            _Controls.Clear()
        End If
        ' A fresh list restarts row indices at 0 for the Tags of the new controls.
        _Controls = New ConfigControlCollection
        '一連の作業
        pnlControls.Controls.Clear()
        ' Height starts at 0 and is set to fit the rows only when at least one row is added.
        pnlControls.Height = 0
        ' All actions start disabled and are enabled below only where the template allows.
        btnCategoryUp.Enabled = False
        btnCategoryDown.Enabled = False
        btnCategoryAdd.Enabled = False
        btnCategoryDelete.Enabled = False
        mnuCategory_Add.Enabled = False
        mnuCategory_Delete.Enabled = False
        lblDescription.Text = _Template(config.Path).Description
        '追加機能
        If _Template(config.Path).List And _Template(config.Path).AllowAdd Then
            ' Adding is allowed for a list template with AllowAdd while the child count is below
            ' Max; with Max 3, two children enable Add and three disable it.
            If config.Items.Count < _Template(config.Path).Max Then
                btnCategoryAdd.Enabled = True
                mnuCategory_Add.Enabled = True
            End If
        End If
        '位置と削除
        If _Template(config.Path).Parent IsNot Nothing Then
            If _Template(config.Path).Parent.AllowAdd Then
                ' Delete needs more siblings than the parent template's Min; with Min 1 a category
                ' can be deleted only while it has at least one sibling.
                If config.Parent.Items.Count > _Template(config.Path).Parent.Min Then
                    btnCategoryDelete.Enabled = True
                    mnuCategory_Delete.Enabled = True
                End If
                ' Up and Down follow the node's position among its siblings.
                If trvCategory.SelectedNode.PrevNode IsNot Nothing Then
                    btnCategoryUp.Enabled = True
                End If
                If trvCategory.SelectedNode.NextNode IsNot Nothing Then
                    btnCategoryDown.Enabled = True
                End If
            End If
        End If
        '項目が無ければ終了
        If _Template(config.Path).Items.Count = 0 Then Return
        '各項目に対して
        For Each item As Config In config.Items
            ' Only visible non-category items get editors; a template with no items returns
            ' earlier, leaving the panel height at 0.
            If (item.Type <> ConfigTypes.Category) And item.Visible Then
                'コントロールを追加
                AddConfigControl(item)
            End If
        Next
        '一項目追加されていれば高さ計算
        If _Controls.Count > 0 Then
            ' Rows are stacked in order, so the last row's input has the lowest bottom; 8 pixels
            ' of margin are added.
            pnlControls.Height = _Controls(_Controls.Count - 1).Control.Bottom + 8
        End If
    End Sub

    ''' <summary>
    ''' Builds one row, stacks it under the previous row, and wires the handlers only after the
    ''' control is filled, so setting the starting value does not write back into the Config.
    ''' </summary>
    Private Sub AddConfigControl(ByVal config As Config)
        Dim cc As New ConfigControl()
        'コントロールの上端
        Dim top As Integer = 0
        '値の転写
        cc.Config = config
        '最初かそうでないか
        If _Controls.Count = 0 Then
            ' With no rows yet this is 0 + 4, so the first row starts 4 pixels down; later rows
            ' start 4 pixels below the previous input, and labels sit 2 pixels lower to line up
            ' with the text.
            top = _Controls.Count + 4
        Else
            top = _Controls(_Controls.Count - 1).Control.Bottom + 4
        End If
        'コントロールの作成
        Select Case config.Type
            ' Boolean rows get no separate label because the checkbox shows the caption; every
            ' other type needs cc.Label first, since the input is placed to its right.
            Case ConfigTypes.Boolean
            Case Else
                'ラベル
                cc.Label = AddLabel(config.Label, top + 2, 0)
        End Select
        'コントロールの追加
        Select Case config.Type
            Case ConfigTypes.Boolean
                cc.Control = AddCheckBox(cc, top)
                Dim ctl As CheckBox = CType(cc.Control, CheckBox)
                AddHandler ctl.CheckedChanged, AddressOf CheckBox_CheckedChanged
            Case ConfigTypes.Color
                ' Colour and font boxes are locked because their value is changed only through the
                ' dialog button.
                cc.Control = AddTextBox(cc, top, True)
                ' The "..." button sits 4 pixels right of the input and matches its height.
                cc.Button = AddButton(cc.Control.Right + 4, top, cc.Control.Height)
                cc.Control.BackColor = config.GetColor
                If PluginApp.Utils.IsLight(config.GetColor) Then
                    cc.Control.ForeColor = Color.Black
                Else
                    cc.Control.ForeColor = Color.White
                End If
                AddHandler cc.Button.Click, AddressOf ColorDialogButton_Click
            Case ConfigTypes.Font
                cc.Control = AddTextBox(cc, top, True)
                cc.Button = AddButton(cc.Control.Right + 4, top, cc.Control.Height)
                AddHandler cc.Button.Click, AddressOf FontDialogButton_Click
            Case ConfigTypes.Folder
                cc.Control = AddTextBox(cc, top, False)
                Dim ctl As TextBox = CType(cc.Control, TextBox)
                AddHandler ctl.Validating, AddressOf TextBox_Validating
                AddHandler ctl.TextChanged, AddressOf TextBox_TextChanged
                cc.Button = AddButton(cc.Control.Right + 4, top, cc.Control.Height)
                AddHandler cc.Button.Click, AddressOf FolderDialogButton_Click
            Case ConfigTypes.Save
                cc.Control = AddTextBox(cc, top, False)
                Dim ctl As TextBox = CType(cc.Control, TextBox)
                AddHandler ctl.Validating, AddressOf TextBox_Validating
                AddHandler ctl.TextChanged, AddressOf TextBox_TextChanged
                cc.Button = AddButton(cc.Control.Right + 4, top, cc.Control.Height)
                AddHandler cc.Button.Click, AddressOf SaveDialogButton_Click
            Case ConfigTypes.Open
                cc.Control = AddTextBox(cc, top, False)
                Dim ctl As TextBox = CType(cc.Control, TextBox)
                AddHandler ctl.Validating, AddressOf TextBox_Validating
                AddHandler ctl.TextChanged, AddressOf TextBox_TextChanged
                cc.Button = AddButton(cc.Control.Right + 4, top, cc.Control.Height)
                AddHandler cc.Button.Click, AddressOf OpenDialogButton_Click
            Case ConfigTypes.DropDown
                ' Read-only dropdowns become a plain read-only text box with no handlers, which
                ' RemoveConfigControl mirrors by returning early.
                If config.ReadOnly = True Then
                    cc.Control = AddTextBox(cc, top, True)
                Else
                    cc.Control = AddDropDown(cc, top, False)
                    Dim ctl As ComboBox = CType(cc.Control, ComboBox)
                    AddHandler ctl.TextChanged, AddressOf DropDown_TextChanged
                    AddHandler ctl.KeyUp, AddressOf DropDown_KeyUp
                    AddHandler ctl.SelectedValueChanged, AddressOf DropDown_SelectedValueChanged
                End If
            Case ConfigTypes.DropDownList
                If config.ReadOnly = True Then
                    ' A read-only DropDownList passes lock False; AddTextBox still makes it
                    ' ReadOnly from the config, but without the window background that locked
                    ' boxes get.
                    cc.Control = AddTextBox(cc, top, False)
                Else
                    ' A DropDownList combo cannot be typed into, so only the selection change is
                    ' wired.
                    cc.Control = AddDropDown(cc, top, True)
                    Dim ctl As ComboBox = CType(cc.Control, ComboBox)
                    AddHandler ctl.SelectedValueChanged, AddressOf DropDown_SelectedValueChanged
                End If
            Case ConfigTypes.DropDownCmd
                If config.ReadOnly = True Then
                    cc.Control = AddTextBox(cc, top, True)
                Else
                    cc.Control = AddDropDown(cc, top, False)
                    Dim ctl As ComboBox = CType(cc.Control, ComboBox)
                    AddHandler ctl.TextChanged, AddressOf DropDown_TextChanged
                    AddHandler ctl.KeyUp, AddressOf DropDown_KeyUp
                    AddHandler ctl.SelectedValueChanged, AddressOf DropDown_SelectedValueChanged
                    ' DropDownCmd adds a button that opens the command builder on this row's
                    ' Config.
                    cc.Button = AddButton(cc.Control.Right + 4, top, cc.Control.Height)
                    AddHandler cc.Button.Click, AddressOf CommandBuilderButton_Click
                End If
            Case ConfigTypes.DropDownRef
                If config.ReadOnly = True Then
                    cc.Control = AddTextBox(cc, top, True)
                Else
                    cc.Control = AddDropDown(cc, top, False)
                    Dim ctl As ComboBox = CType(cc.Control, ComboBox)
                    AddHandler ctl.TextChanged, AddressOf DropDown_TextChanged
                    AddHandler ctl.SelectedValueChanged, AddressOf DropDown_SelectedValueChanged
                    AddHandler ctl.KeyUp, AddressOf DropDown_KeyUp
                    cc.Button = AddButton(cc.Control.Right + 4, top, cc.Control.Height)
                    ' DropDownRef's button reuses the open-file handler, which puts the chosen
                    ' path into the combo text.
                    AddHandler cc.Button.Click, AddressOf OpenDialogButton_Click
                End If
            Case Else
                ' Any other type, including Integer and plain strings, gets a text box whose value
                ' is checked when focus leaves it.
                cc.Control = AddTextBox(cc, top, False)
                Dim ctl As TextBox = CType(cc.Control, TextBox)
                AddHandler ctl.Validating, AddressOf TextBox_Validating
                AddHandler ctl.TextChanged, AddressOf TextBox_TextChanged
        End Select
        ' Every branch above assigns Control, so each config reaches the list, and its index then
        ' equals the Tag given to its controls, which was _Controls.Count when they were made.
        If Not cc.Control Is Nothing Then
            _Controls.Add(cc)
        End If
    End Sub

    ''' <summary>
    ''' Detaches the handlers that AddConfigControl attached, following the same type and ReadOnly
    ''' branches so each cast matches the control that was created.
    ''' </summary>
    Private Sub RemoveConfigControl(ByVal item As ConfigControl)
        Dim config As Config = item.Config
        Select Case config.Type
            Case ConfigTypes.Boolean
                Dim ctl As CheckBox = CType(item.Control, CheckBox)
                RemoveHandler ctl.CheckedChanged, AddressOf CheckBox_CheckedChanged
            Case ConfigTypes.Color
                RemoveHandler item.Button.Click, AddressOf ColorDialogButton_Click
            Case ConfigTypes.Font
                RemoveHandler item.Button.Click, AddressOf FontDialogButton_Click
            Case ConfigTypes.Folder
                Dim ctl As TextBox = CType(item.Control, TextBox)
                RemoveHandler ctl.Validating, AddressOf TextBox_Validating
                RemoveHandler ctl.TextChanged, AddressOf TextBox_TextChanged
                RemoveHandler item.Button.Click, AddressOf FolderDialogButton_Click
            Case ConfigTypes.Save
                Dim ctl As TextBox = CType(item.Control, TextBox)
                RemoveHandler ctl.Validating, AddressOf TextBox_Validating
                RemoveHandler ctl.TextChanged, AddressOf TextBox_TextChanged
                RemoveHandler item.Button.Click, AddressOf SaveDialogButton_Click
            Case ConfigTypes.Open
                Dim ctl As TextBox = CType(item.Control, TextBox)
                RemoveHandler ctl.Validating, AddressOf TextBox_Validating
                RemoveHandler ctl.TextChanged, AddressOf TextBox_TextChanged
                RemoveHandler item.Button.Click, AddressOf OpenDialogButton_Click
            Case ConfigTypes.DropDown
                ' Read-only dropdown rows hold a text box with no handlers, so there is nothing to
                ' detach and a cast to ComboBox would fail.
                If config.ReadOnly = True Then Return
                Dim ctl As ComboBox = CType(item.Control, ComboBox)
                RemoveHandler ctl.SelectedValueChanged, AddressOf DropDown_SelectedValueChanged
            Case ConfigTypes.DropDownList
                If config.ReadOnly = True Then Return
                Dim ctl As ComboBox = CType(item.Control, ComboBox)
                RemoveHandler ctl.SelectedValueChanged, AddressOf DropDown_SelectedValueChanged
            Case ConfigTypes.DropDownCmd
                If config.ReadOnly = True Then Return
                Dim ctl As ComboBox = CType(item.Control, ComboBox)
                RemoveHandler ctl.TextChanged, AddressOf DropDown_TextChanged
                RemoveHandler ctl.KeyUp, AddressOf DropDown_KeyUp
                RemoveHandler ctl.SelectedValueChanged, AddressOf DropDown_SelectedValueChanged
                RemoveHandler item.Button.Click, AddressOf CommandBuilderButton_Click
            Case ConfigTypes.DropDownRef
                If config.ReadOnly = True Then Return
                Dim ctl As ComboBox = CType(item.Control, ComboBox)
                RemoveHandler ctl.TextChanged, AddressOf DropDown_TextChanged
                RemoveHandler ctl.SelectedValueChanged, AddressOf DropDown_SelectedValueChanged
                RemoveHandler item.Button.Click, AddressOf OpenDialogButton_Click
            Case Else
                Dim ctl As TextBox = CType(item.Control, TextBox)
                RemoveHandler ctl.Validating, AddressOf TextBox_Validating
                RemoveHandler ctl.TextChanged, AddressOf TextBox_TextChanged
        End Select
    End Sub

    'ラベルの追加
    Private Function AddLabel(ByVal text As String, ByVal top As Integer, ByVal height As Integer) As Label
        ' Auto-sized at the left edge, so its Right decides where the row's input starts.
        Dim lbl As New Label()
        With lbl
            .Left = 0
            .Text = text
            .AutoSize = True
            .Top = top
        End With
        pnlControls.Controls.Add(lbl)
        Return lbl
    End Function

    'テキストの追加
    Private Function AddTextBox(ByVal cc As ConfigControl, ByVal top As Integer, ByVal lock As Boolean) As TextBox
        Dim left As Integer = cc.Label.Right + 4
        ' The input starts 4 pixels right of the label but never left of 150, so short labels line
        ' up in one column. Example: panel width 400 and label Right 80 give left 150 and width
        ' 242.
        If left < 150 Then left = 150
        Dim width As Integer = pnlControls.Width - left - 8
        Dim txt As New TextBox()
        With txt
            .Left = left
            .Top = top
            .Text = CStr(cc.Config.Value)
            ' Tag is the index this row will take once AddConfigControl appends it.
            .Tag = _Controls.Count
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
            '調整
            Select Case cc.Config.Type
                ' Integers get a fixed 100-pixel right-aligned box; types with a "..." button lose
                ' 32 pixels (242 becomes 210), leaving room for the 24-pixel button and its gap.
                Case ConfigTypes.Integer
                    'インテジャーは小さく
                    width = 100
                    .TextAlign = HorizontalAlignment.Right
                Case ConfigTypes.Color, ConfigTypes.Font, ConfigTypes.Folder, ConfigTypes.Open, ConfigTypes.Save
                    'ボタン付きの場合は小さく
                    width -= 32
            End Select
            .Width = width
            'ロックイベント
            If lock = True Or cc.Config.ReadOnly Then
                ' Either flag makes the box read-only; only lock also restores the normal window
                ' background, so dialog-driven boxes do not look disabled.
                .ReadOnly = True
                If lock Then .BackColor = Color.FromKnownColor(KnownColor.Window)
            End If
        End With
        pnlControls.Controls.Add(txt)
        Return txt
    End Function

    'チェックの追加
    Private Function AddCheckBox(ByVal cc As ConfigControl, ByVal top As Integer) As CheckBox
        ' The checkbox spans the panel less 40 pixels with no label column; its state comes from
        ' converting Value with CBool.
        Dim width As Integer = pnlControls.Width - 32 - 8
        Dim chk As New CheckBox
        With chk
            .Left = 0
            .Top = top
            .Text = cc.Config.Label
            .Checked = CBool(cc.Config.Value)
            .Tag = _Controls.Count
            .Width = width
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
        End With
        pnlControls.Controls.Add(chk)
        Return chk
    End Function

    'コンボボックスの追加
    Private Function AddDropDown(ByVal cc As ConfigControl, ByVal top As Integer, ByVal lock As Boolean) As ComboBox
        Dim left As Integer = cc.Label.Right + 4
        If left < 150 Then left = 150
        Dim width As Integer = pnlControls.Width - left - 8
        Dim cmb As New ComboBox
        With cmb
            .Left = left
            .Top = top
            .Tag = _Controls.Count
            ' Cmd and Ref combos leave 32 pixels for their button.
            If cc.Config.Type = ConfigTypes.DropDownCmd Or cc.Config.Type = ConfigTypes.DropDownRef Then
                .Width = width - 32
            Else
                .Width = width
            End If
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
            ' Rows of the DataTable built below bind through these two column names.
            .DisplayMember = "Text"
            .ValueMember = "Value"
            If lock Then
                .DropDownStyle = ComboBoxStyle.DropDownList
                ' Lists that cannot be typed into are capped at 200 pixels whenever the computed
                ' width reaches 200.
                If width >= 200 Then .Width = 200
            Else
                .DropDownStyle = ComboBoxStyle.DropDown
            End If
            '予備の値があればそれをそうでなければテンプレートの値を得る
            Dim dvs As ConfigItemCollection
            ' Choices come from the config's own DefaultValues when set, otherwise from the
            ' template entry at its path.
            If Not cc.Config.DefaultValues Is Nothing Then
                dvs = cc.Config.DefaultValues
            Else
                dvs = _Template(cc.Config.Path).DefaultValues
            End If
            'データテーブルの作成
            Dim dt As New DataTable
            dt.Columns.Add("Value")
            dt.Columns.Add("Text")
            For Each dv As ConfigItem In dvs
                Dim dr As DataRow = dt.NewRow
                dr("Value") = dv.Value
                ' A blank display text falls back to the value, so every row shows something.
                dr("Text") = IIf(dv.Text.Length > 0, dv.Text, dv.Value)
                dt.Rows.Add(dr)
            Next
            '値の設定
            .DataSource = dt
        End With
        ' Values are assigned after the combo joins the panel, which gives it the binding context
        ' needed for the DataSource rows to be selectable.
        pnlControls.Controls.Add(cmb)
        ' Editable combos also get the text set directly, so a value with no matching row is still
        ' shown; a DropDownList can only show a listed row.
        If cc.Config.Type <> ConfigTypes.DropDownList Then
            'データコンボは選んだだけじゃ文字列にならない
            cmb.SelectedValue = cc.Config.Value
            cmb.Text = CStr(cc.Config.Value)
        Else
            'リストコンボは選ぶだけで値になる
            cmb.SelectedValue = cc.Config.Value
        End If
        Return cmb
    End Function

    Private Function AddButton(ByVal left As Integer, ByVal top As Integer, ByVal height As Integer) As Button
        Dim btn As New Button
        With btn
            .Left = left
            .Top = top
            ' Tag shares the index of the row being built, so the click handlers find the row.
            .Tag = _Controls.Count
            .Width = 24
            .Height = height
            ' Anchored right so it stays at the input's right edge when the panel is resized.
            .Anchor = AnchorStyles.Right Or AnchorStyles.Top
            .Text = "..."
        End With
        pnlControls.Controls.Add(btn)
        Return btn
    End Function

    ''' <summary>
    ''' Swaps two siblings in their parent's Items. Both indexes are read before either write, and
    ''' only config1 is flagged Modified.
    ''' </summary>
    Private Sub SwapConfig(ByVal config1 As Config, ByVal config2 As Config)
        Dim ix1 As Integer = config1.Parent.IndexOf(config1)
        Dim ix2 As Integer = config1.Parent.IndexOf(config2)
        config1.Modified = True
        config1.Parent.Items.Item(ix1) = config2
        config1.Parent.Items.Item(ix2) = config1
    End Sub


    'チェック
    Private Function CheckAllItem() As Boolean
        'コントロールが無ければOK
        If _Controls Is Nothing OrElse _Controls.Count = 0 Then Return False
        'キャンセルされてればチェックしない
        If _Cancel Then Return False
        ' Stops at the first failing row, so the user sees one message at a time; with no rows, or
        ' with Cancel set, it reports success.
        For i As Integer = 0 To _Controls.Count - 1
            If CheckItem(_Controls(i)) Then Return True
        Next
        '検証OK
        Return False
    End Function

    'チェック
    Private Function CheckItem(ByVal item As ConfigControl) As Boolean
        'キャンセルされてればチェックしない
        If _Cancel Then Return False
        Dim config As Config = item.Config
        Dim template As Config = _Template(config.Path)
        Dim ctlText As Control = item.Control
        ' Only Integer templates are checked; the type is read from the template and the text from
        ' the control, not from Value.
        Select Case template.Type
            Case ConfigTypes.Integer
                Dim iv As Integer
                If Not Integer.TryParse(ctlText.Text, iv) Then
                    PluginMessage.Show(String.Format("数値を入力して下さい【{0}】", config.Label), MessageStyle.Error, "", Nothing)
                    Return True
                End If
                ' The range is inclusive: with Min 1 and Max 10, both 1 and 10 pass, while 0 or 11
                ' show the range message.
                If iv < template.Min Or iv > template.Max Then
                    PluginMessage.Show(String.Format("{0}～{1}の範囲で入力して下さい【{2}】", template.Min, template.Max, config.Label), MessageStyle.Error, "", Nothing)
                    Return True
                End If
        End Select
        '検証OK
        Return False
    End Function

    '文字列の更新
    Private Sub UpdateLabel()
        Dim ptm As TreeNode = trvCategory.SelectedNode
        ' Nothing to update when no node is selected.
        If ptm Is Nothing Then Return
        Dim config As Config = CType(ptm.Tag, Config)
        'テキストの更新
        ptm.Text = CStr(IIf(config.Label.Length > 0, config.Label, config.Name))
    End Sub

End Class
