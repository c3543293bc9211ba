' Dialog that gathers one file association: a type name, a file-name list, a key with its
' modifier, and either a listed command or an application path wrapped into a Shell command.
' Callers set FileName, and Config when editing, before showing it. On Load, InitForm fills the
' combos and either loads the existing association or starts blank. Key and modifier changes run
' through ViewKeyBind, which shows the command already bound when an association is attached. On
' OK the inputs are copied into the properties, which the caller reads back once DialogResult is
' OK.
Imports Records.RecordsLib

Public Class frmFileRegister
    '----------------------------------------------------------------------
    ' 変数
    '----------------------------------------------------------------------
    Private _Event As Boolean

    '----------------------------------------------------------------------
    ' プロパティ
    '----------------------------------------------------------------------
    ' 関連付け名
    Private _Type As String = ""
    Public Property Type() As String
        Get
            Return _Type
        End Get
        Set(ByVal Value As String)
            _Type = Value
        End Set
    End Property

    ' ファイル名
    Private _FileName As String = ""
    ''' <summary>
    ''' Serves as input, since it is the default file name shown for a new entry, and as output
    ''' after OK; btnRegisteredRef_Click appends it to an existing list.
    ''' </summary>
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal Value As String)
            _FileName = Value
        End Set
    End Property

    ' 関連付けコマンド
    Private _Command As String = ""
    ''' <summary>
    ''' After OK this holds either the combo's command text or a generated Shell(...) expression,
    ''' depending on which radio button was checked.
    ''' </summary>
    Public Property Command() As String
        Get
            Return _Command
        End Get
        Set(ByVal Value As String)
            _Command = Value
        End Set
    End Property

    ' キーバインド名
    Private _Key As String = ""
    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal Value As String)
            _Key = Value
        End Set
    End Property

    ' キーバインドコントロールコード名
    Private _ControlCode As String = ""
    ''' <summary>
    ''' Holds "Normal", "Shift", "Control", "ShiftControl" or "Alt", built from the modifier
    ''' checkboxes.
    ''' </summary>
    Public Property ControlCode() As String
        Get
            Return _ControlCode
        End Get
        Set(ByVal Value As String)
            _ControlCode = Value
        End Set
    End Property

    ' 新規追加 / コピー追加
    Private _New As Boolean
    Public Property [New]() As Boolean
        Get
            Return _New
        End Get
        Set(ByVal value As Boolean)
            _New = value
        End Set
    End Property

    ' 既存の関連付け
    Private _Config As Config = Nothing
    ''' <summary>
    ''' When set before the form loads, InitForm treats the dialog as an edit of this association;
    ''' picking an entry in btnRegisteredRef_Click also replaces it.
    ''' </summary>
    Public Property Config() As Config
        Get
            Return _Config
        End Get
        Set(ByVal value As Config)
            _Config = value
        End Set
    End Property

    '----------------------------------------------------------------------
    ' コンストラクタ
    '----------------------------------------------------------------------
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' The _Event flag guards the checkbox handlers against re-entry while one of them changes
        ' another box.
        _Event = False
    End Sub

    '----------------------------------------------------------------------
    ' イベント
    '----------------------------------------------------------------------
    Private Sub frmFileRegister_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitForm()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim dr As DialogResult = Windows.Forms.DialogResult.OK
        Dim sTemp As String

        ' 入力値セット
        _Type = txtType.Text
        _FileName = txtFileName.Text
        ' SelectedValue comes from the "Value" column of the table bound in SetConfigItems, not
        ' from the displayed text.
        _Key = CStr(cboKeyBind.SelectedValue)

        ' Shift and Control can combine, so checking both gives "ShiftControl"; Alt replaces the
        ' whole string, which matches the checkbox handlers keeping Alt apart from the other two.
        _ControlCode = ""
        If chkShift.Checked = True Then
            _ControlCode &= "Shift"
        End If
        If chkControl.Checked = True Then
            _ControlCode &= "Control"
        End If
        If chkAlt.Checked = True Then
            _ControlCode = "Alt"
        End If
        If _ControlCode.Length = 0 Then
            _ControlCode = "Normal"
        End If
        If rdoCommand.Checked = True Then
            _Command = cboCommand.Text
        Else
            ' For a path such as C:\a b.exe, the space check wraps it so the result is
            ' Shell("""C:\a b.exe"" <P>"); a path without spaces gives Shell("C:\x.exe <P>").
            sTemp = txtPath.Text
            If sTemp.IndexOf(" ") >= 0 Then
                sTemp = """""" & sTemp & """"""
            End If
            _Command = "Shell(""" & sTemp & " <P>"")"
        End If

        ' チェック
        If _Type = "" Then
            PluginMessage.Show(Common.GetMessage("TypeNotInput"), MessageStyle.Exclamation, "", Nothing)
            dr = Windows.Forms.DialogResult.Cancel
        ElseIf _FileName = "" Then
            PluginMessage.Show(Common.GetMessage("FileNotInput"), MessageStyle.Exclamation, "", Nothing)
            dr = Windows.Forms.DialogResult.Cancel
        End If

        ' チェック OK
        If dr = Windows.Forms.DialogResult.OK Then
            ' DialogResult is set only when both checks pass, so on a failed check this handler
            ' leaves the form's result unchanged.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnRegisteredRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegisteredRef.Click
        Dim lvItem As ListViewItem
        Dim Lst As New List(Of ListViewItem)
        ' Each registered association becomes a row of type and file name, and the Config itself
        ' is kept in Tag so the selected row can be mapped back.
        For Each reg As Config In Common.MyConfig("RegisteredFiles").Items
            lvItem = New ListViewItem(reg("Type").Value.ToString)
            lvItem.SubItems.Add(reg("FileName").Value.ToString)
            lvItem.Tag = reg
            Lst.Add(lvItem)
        Next
        lvItem = PluginMessage.Selector("既存の関連付けに追加", "ファイルの種類,150,ファイル名,300", Lst, "関連付け", Nothing)
        If lvItem IsNot Nothing Then
            _Config = DirectCast(lvItem.Tag, Config)
            txtType.Text = CStr(_Config("Type").Value)
            ' Appends the current file name to the chosen association's list, e.g. an existing
            ' value "a" with FileName "b" becomes "a,b".
            txtFileName.Text = CStr(_Config("FileName").Value + "," + _FileName)
            ' キーバインド初期化
            cboKeyBind.SelectedValue = "Enter"
            chkShift.Checked = False
            chkControl.Checked = False
            chkAlt.Checked = False
            ' バインド表示
            ViewKeyBind()
        End If
    End Sub

    Private Sub btnRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRef.Click
        If dlgOpen.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtPath.Text = dlgOpen.FileName
        End If
    End Sub

    Private Sub cboKeyBind_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboKeyBind.SelectedIndexChanged
        ViewKeyBind()
    End Sub

    Private Sub chkShift_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShift.CheckedChanged
        ' Setting chkAlt.Checked below raises chkAlt_CheckedChanged; the flag makes that nested
        ' call return at once, so it cannot clear this box again.
        If _Event Then
            Exit Sub
        End If
        _Event = True

        ' Alt is kept apart from Shift and Control, matching how the control code is built from
        ' these boxes.
        chkAlt.Checked = False
        ViewKeyBind()

        _Event = False
    End Sub

    Private Sub chkControl_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkControl.CheckedChanged
        If _Event Then
            Exit Sub
        End If
        _Event = True

        chkAlt.Checked = False
        ViewKeyBind()

        _Event = False
    End Sub

    Private Sub chkAlt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAlt.CheckedChanged
        If _Event Then
            Exit Sub
        End If
        _Event = True

        ' Checking Alt clears both other modifiers; the _Event flag stops their handlers from
        ' clearing Alt in turn.
        chkShift.Checked = False
        chkControl.Checked = False
        ViewKeyBind()

        _Event = False
    End Sub

    Private Sub rdoCommand_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoCommand.CheckedChanged
        ' Both radio handlers fire when the choice switches, and each sets the enabled state for
        ' its own mode, so the last one to run decides.
        cboCommand.Enabled = True
        txtPath.Enabled = False
        btnRef.Enabled = False
    End Sub

    Private Sub rdoApplication_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoApplication.CheckedChanged
        cboCommand.Enabled = False
        txtPath.Enabled = True
        btnRef.Enabled = True
    End Sub

    '----------------------------------------------------------------------
    ' メソッド
    '----------------------------------------------------------------------
    Private Sub InitForm()
        SetConfigItems(cboKeyBind, PluginApp.KeyList)
        SetConfigItems(cboCommand, Common.MyCommandList)

        ' Edit mode leaves the command combo to ViewKeyBind, which fills it only if the Enter key
        ' already has a Normal binding.
        If _Config IsNot Nothing Then   ' 編集
            txtType.Text = CStr(_Config("Type").Value)
            txtFileName.Text = CStr(_Config("FileName").Value)
            cboKeyBind.SelectedValue = "Enter"
            ViewKeyBind()
        Else                            ' 新規 or コピー
            txtType.Text = ""
            txtFileName.Text = _FileName
            ' For a new entry, Text is set rather than SelectedValue, so the displayed item is
            ' matched by its text.
            cboKeyBind.Text = "Enter"
            cboCommand.Text = "Open"
        End If
    End Sub

    Private Sub SetConfigItems(ByVal cbo As ComboBox, ByVal items As ConfigItemCollection)
        With cbo
            cbo.Items.Clear()

            ' A two-column table is bound instead of adding items directly; the Text column falls
            ' back to the value when the item has no display text.
            Dim dt As New DataTable
            dt.Columns.Add("Value")
            dt.Columns.Add("Text")
            Dim dr As DataRow
            For Each item As ConfigItem In items
                dr = dt.NewRow()
                dr("Value") = item.Value
                dr("Text") = IIf(item.Text.Length > 0, item.Text, item.Value)
                dt.Rows.Add(dr)
            Next

            .DataSource = dt
        End With
    End Sub

    Public Sub ViewKeyBind()
        ' Without an attached association there are no stored bindings to show, so nothing
        ' changes.
        If _Config IsNot Nothing Then
            _ControlCode = ""
            If chkShift.Checked = True Then
                _ControlCode &= "Shift"
            End If
            If chkControl.Checked = True Then
                _ControlCode &= "Control"
            End If
            If chkAlt.Checked = True Then
                _ControlCode = "Alt"
            End If
            If _ControlCode.Length = 0 Then
                _ControlCode = "Normal"
            End If

            ' Finds the KeyBinds child whose Key equals the selected key, then reads the entry
            ' named by the modifier code, e.g. "ShiftControl"; a non-empty entry switches the
            ' dialog to command mode and shows that command.
            Dim c As Config = _Config("KeyBinds").FindChild("Key", cboKeyBind.SelectedValue)
            If c IsNot Nothing Then
                If c.Item(_ControlCode) IsNot Nothing Then
                    If c.Item(_ControlCode).Value <> "" Then    ' 登録あり
                        rdoCommand.Checked = True
                        cboCommand.Text = CStr(c(_ControlCode).Value)
                    End If
                End If
            End If
        End If
    End Sub

End Class
