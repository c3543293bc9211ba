''' <summary>
''' A dialog for editing the command string held in Config.Value. On load, the text box is filled
''' from Config, and the list view shows the config's default values, narrowed as the user types.
''' Picking a list item copies its value into the text box. The insert menu splices a file path, a
''' folder path or a macro token into the text at the caret. OK writes the text back to Config.Value
''' and closes with DialogResult.OK, while Cancel closes without touching Config, which must be
''' assigned before the form loads because loading reads it at once.
''' </summary>
Public Class CommandBuilder

#Region " プロパティ "
    Private _Config As Config
    Public Property Config() As Config
        Get
            Return _Config
        End Get
        Set(ByVal value As Config)
            _Config = value
        End Set
    End Property
#End Region

#Region " イベント処理 "
    Private Sub CommandBuilder_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitForm()
    End Sub

    Private Sub txtCommand_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCommand.KeyDown
        ' Down or PageDown moves focus into the list and selects its first item, so the arrow keys
        ' carry on there; Enter accepts the text exactly as OK does.
        Select Case e.KeyCode
            Case Keys.Down, Keys.PageDown
                lsvCommandList.Focus()
                If lsvCommandList.Items.Count > 0 Then
                    lsvCommandList.Items(0).Selected = True
                    lsvCommandList.Items(0).EnsureVisible()
                    lsvCommandList.Items(0).Focused = True
                End If
            Case Keys.Enter
                btnOK_Click(sender, e)
        End Select
    End Sub

    Private Sub txtCommand_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCommand.TextChanged
        InitListView(txtCommand.Text)
    End Sub

    Private Sub btnInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInsert.Click
        ' The menu opens at the clicked button's top-left corner, since the point is in that
        ' button's coordinates.
        mnuInsert.Show(DirectCast(sender, Control), New Point(0, 0))
    End Sub

    Private Sub lsvCommandList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lsvCommandList.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                ' Up only returns to the text box when the first item is selected; on any other
                ' row the list view moves the selection itself.
                If lsvCommandList.SelectedItems.Count > 0 AndAlso lsvCommandList.SelectedItems(0).Index = 0 Then
                    txtCommand.Focus()
                End If

            Case Keys.Enter
                ' Setting the text box raises TextChanged, so the list is refiltered to the chosen
                ' value before focus goes back.
                lsvCommandList_DoubleClick(sender, e)
                txtCommand.Focus()

            ' Backspace hands focus back so the user can keep editing the command.
            Case Keys.Back
                txtCommand.Focus()

        End Select
    End Sub

    Private Sub lsvCommandList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsvCommandList.DoubleClick
        If lsvCommandList.SelectedItems.Count > 0 Then
            txtCommand.Text = lsvCommandList.SelectedItems(0).Text
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Config.Value = txtCommand.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub mnuInsert_File_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInsert_File.Click
        If dlgOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' SelectedText replaces any selection, or inserts at the caret when nothing is
            ' selected.
            txtCommand.SelectedText = dlgOpen.FileName
        End If
    End Sub
    Private Sub mnuInsert_Folder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInsert_Folder.Click
        If dlgFolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtCommand.SelectedText = dlgFolder.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' The token comes from the Tag that CreateMenu stored on the menu item; it goes in at the
    ''' caret like a file path does.
    ''' </summary>
    Private Sub mnuMacro_Item_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuInsert_File.Click
        Dim item As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        txtCommand.SelectedText = item.Tag
    End Sub

#End Region

#Region " 内部処理 "
    Private Sub InitForm()
        txtCommand.Text = Me.Config.Value

        ' An empty filter lists every default value.
        InitListView("")

        ' Each label is shown in the menu, and its paired token is the text actually inserted.
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("カーソル位置のファイル名<F>", "<F>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("カーソル位置のファイルのフルパス<P>", "<P>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("選択ファイル名<N>", "<N>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("選択ファイルのフルパス<M>", "<M>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("カレントディレクトリ<C>", "<C>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("反対側ディレクトリ<O>", "<O>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("ルートディレクトリ<R>", "<R>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("プログラム起動ディレクトリ<S>", "<S>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("何も渡さない<Null>", "<Null>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("一括リネーム時の連番<No>", "<No>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("行番号<Line>", "<Line>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("デスクトップ<Desktop>", "<Desktop>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("スタートメニュー<Start>", "<Start>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("プログラム<Programs>", "<Programs>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("マイ ドキュメント<MyDocuments>", "<MyDocuments>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("マイ ミュージック<MyMusic>", "<MyMusic>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("マイ ピクチャ<MyPictures>", "<MyPictures>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("お気に入り<Favorites>", "<Favorites>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("システム<System>", "<System>"))
        ' This token carries text after the colon that the user can edit once it is inserted.
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("入力ダイアログ<I>", "<I:メッセージ>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("ファイルダイアログ<SaveDialog>", "<SaveDialog>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("ファイルダイアログ<OpenDialog>", "<OpenDialog>"))
        mnuInsert_Macro.DropDownItems.Add(CreateMenu("ディレクトリツリー<FolderDialog>", "<FolderDialog>"))

    End Sub

    ''' <summary>
    ''' Rebuilds the list from the default values, keeping an item when the filter appears
    ''' case-insensitively in its value or in its label (the Description, or Text when the
    ''' Description is empty).
    ''' </summary>
    Private Sub InitListView(ByVal text As String)
        text = text.ToUpper()

        ' Only the part before the first parenthesis filters: typing "copy(a)" filters on "COPY",
        ' which still matches a value such as "xcopy".
        If text.IndexOf("(") >= 0 Then
            text = text.Substring(0, text.IndexOf("("))
        End If

        lsvCommandList.Items.Clear()
        ' The entry is looked up through Root's default indexer by this config's Path, and its
        ' default values supply the candidates.
        Dim colRoot As Config = _Config.Root
        Dim Config As Config = colRoot(_Config.Path)

        Dim temp As String
        For Each item As ConfigItem In Config.DefaultValues()
            Dim itemValue As String = item.Value.ToString().ToUpper()
            temp = CStr(IIf(item.Description.Length > 0, item.Description.ToUpper(), item.Text.ToUpper()))
            ' Both the value and the label are tested, so an item matches through either one.
            If text.Length = 0 OrElse (itemValue.IndexOf(text) >= 0 Or temp.IndexOf(text) >= 0) Then
                Dim lvItem As ListViewItem = lsvCommandList.Items.Add(item.Value)
                ' The second column keeps the original casing, using the same Description-or-Text
                ' choice as the filter.
                lvItem.SubItems.Add(IIf(item.Description.Length > 0, item.Description, item.Text))
            End If
        Next item
    End Sub
    ''' <summary>
    ''' Every item made here shares one click handler, which reads the tag to know what to insert.
    ''' </summary>
    Private Function CreateMenu(ByVal text As String, ByVal tag As String) As ToolStripMenuItem
        Dim item As New ToolStripMenuItem
        item.Text = text
        item.Tag = tag
        AddHandler item.Click, AddressOf mnuMacro_Item_Click
        Return item
    End Function
#End Region

End Class
