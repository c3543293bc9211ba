' A dialog that edits one file item's name, attributes and timestamps, or gathers shared settings
' for several items at once. The caller sets Item and Multi before showing the form, because
' InitForm reads both in the Load handler. In single mode InitForm copies the item into the
' controls. In multi mode it swaps in a blank FileItem, disables the name box and puts the
' attribute boxes into the indeterminate state. On OK, btnOK_Click writes the validated input back
' into Item, saves the dialog width and closes with DialogResult.OK. The caller then reads Item
' and the read-only properties.
Imports Records.RecordsLib

Partial Public Class frmRename

    #Region "メンバー変数とプロパティの定義"

    '--------------------------------------------------------------------------------
    'メンバー変数の定義
    '--------------------------------------------------------------------------------
    Private _Item As Records.RecordsLib.FileItem = Nothing      '処理対象のアイテム
    ''' <summary>
    ''' Read by InitForm at load, by every case-menu handler and by the OK handler, so it must be
    ''' set before the form is shown.
    ''' </summary>
    Private _Multi As Boolean = False                           '複数のファイル名を変更する場合にTrue

    '--------------------------------------------------------------------------------
    'プロパティの定義
    '--------------------------------------------------------------------------------
    '処理対象のアイテム
    Public Property Item() As Records.RecordsLib.FileItem
        Get
            ' In multi mode InitForm replaces this with a new FileItem, so the caller gets back a
            ' different object from the one it set.
            Return _Item
        End Get
        Set(ByVal value As RecordsLib.FileItem)
            _Item = value
        End Set
    End Property

    '属性をサブディレクトリに反映する場合にTrue
    Public ReadOnly Property SubAttribute() As Boolean
        Get
            ' Checking this box or chkSubTime disables name editing through CheckSubState.
            ' InitForm makes both boxes visible only for a single item that is a directory.
            Return chkSubAttribute.Checked
        End Get
    End Property

    '時間をサブディレクトリに反映する場合にTrue
    Public ReadOnly Property SubTime() As Boolean
        Get
            Return chkSubTime.Checked
        End Get
    End Property

    '複数のファイル名を変更する場合にTrue
    Public Property Multi() As Boolean
        Get
            Return _Multi
        End Get
        Set(ByVal value As Boolean)
            _Multi = value
        End Set
    End Property


    '読み込み専用ファイル属性の状態
    Public ReadOnly Property AttributeReadonly() As CheckState
        Get
            ' Returned as a CheckState rather than a Boolean, so the Indeterminate state that
            ' InitForm sets in multi mode still reaches the caller if the user leaves the box
            ' alone.
            Return chkReadonly.CheckState
        End Get
    End Property

    '隠しファイル属性の状態
    Public ReadOnly Property AttributeHidden() As CheckState
        Get
            Return chkHidden.CheckState
        End Get
    End Property

    'システムファイル属性の状態
    Public ReadOnly Property AttributeSystem() As CheckState
        Get
            Return chkSystem.CheckState
        End Get
    End Property

    'アーカイブ属性の状態
    Public ReadOnly Property AttributeArchive() As CheckState
        Get
            Return chkArchive.CheckState
        End Get
    End Property

    '作成日時
    Public ReadOnly Property CreateTime() As DateTime
        Get
            ' Empty text gives DateTime.MinValue. Non-empty text that fails to parse also gives
            ' MinValue, because TryParse sets ret to that value on failure.
            If txtCreateTime.Text.Length > 0 Then
                Dim ret As DateTime
                DateTime.TryParse(txtCreateTime.Text, ret)
                Return ret
            Else
                Return DateTime.MinValue
            End If
        End Get
    End Property

    '更新日日時
    Public ReadOnly Property LastWriteTime() As DateTime
        Get
            If txtLastWriteTime.Text.Length > 0 Then
                Dim ret As DateTime
                DateTime.TryParse(txtLastWriteTime.Text, ret)
                Return ret
            Else
                Return DateTime.MinValue
            End If
        End Get
    End Property

    '変換処理の指定
    Public ReadOnly Property Rename() As Integer
        Get
            ' Code 1 means all upper, 2 all lower, 3 extension upper, 4 extension lower, and 0
            ' means no change. Only multi mode sets these menu checks, so in single mode the
            ' result stays at whatever the designer state gives.
            If mniFileName_Upper.Checked Then
                Return 1
            ElseIf mniFileName_Lower.Checked Then
                Return 2
            ElseIf mniFileName_ExtUpper.Checked Then
                Return 3
            ElseIf mniFileName_ExtLower.Checked Then
                Return 4
            Else
                Return 0
            End If
        End Get
    End Property

    '--------------------------------------------------------------------------------
    'コンストラクタ
    '--------------------------------------------------------------------------------
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Dim intValue As Integer = CInt(PluginApp.Session.GetInteger("Filer", "RenameDialog.Width", 0))
        ' A stored width of 0, which is the default when no value has been saved, leaves the
        ' designer width unchanged.
        If intValue > 0 Then Me.Width = intValue

        ' The caller assigns Item and Multi after construction and before the Load event fires.
        _Item = Nothing
        _Multi = False

    End Sub

    #End Region


    #Region "イベント処理"

    '--------------------------------------------------------------------------------
    'ダイアログの初期設定
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub frmRename_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' InitForm runs here rather than in the constructor, so it sees the Item and Multi values
        ' set after New. In single mode a Nothing Item fails at the With block.
        InitForm()

    End Sub

    '--------------------------------------------------------------------------------
    '更新日時が入力された場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub txtLastWriteTime_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtLastWriteTime.TextChanged

        ' Programmatic changes from the "now" and "00:00:00" menu items also raise TextChanged, so
        ' they count as edits. InitForm clears this flag after filling the box, so the initial
        ' text is not treated as input.
        txtLastWriteTime.Modified = True

    End Sub

    '--------------------------------------------------------------------------------
    '作成日時が入力された場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub txtCreateTime_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtCreateTime.TextChanged

        ' Same pattern as the last-write box: btnOK_Click applies the creation time only when this
        ' flag is set.
        txtCreateTime.Modified = True

    End Sub

    '--------------------------------------------------------------------------------
    ''すべて大文字にする'メニューがクリックされた場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub mniFileName_Upper_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mniFileName_Upper.Click

        ' A single item is converted in place in the text box. In multi mode the choice is only
        ' recorded as the sole checked menu item, which the Rename property reports as code 1.
        If Not _Multi Then
            txtNewFileName.Text = txtNewFileName.Text.ToUpper
        Else
            ClearMenuCheck()
            mniFileName_Upper.Checked = True
        End If

    End Sub

    '--------------------------------------------------------------------------------
    ''すべて小文字にする'メニューがクリックされた場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub mniFileName_Lower_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mniFileName_Lower.Click

        If Not _Multi Then
            txtNewFileName.Text = txtNewFileName.Text.ToLower
        Else
            ClearMenuCheck()
            mniFileName_Lower.Checked = True
        End If

    End Sub

    '--------------------------------------------------------------------------------
    ''拡張子を大文字にする'メニューがクリックされた場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub mniFileName_ExtUpper_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mniFileName_ExtUpper.Click

        If Not _Multi Then
            ' The base name is kept as is and only the extension's case changes. For example, if
            ' MyVFS splits "a.txt" into "a" and ".txt", the result is "a.TXT".
            Dim name As String = MyVFS.GetFileNameWithoutExtension(txtNewFileName.Text)
            Dim ext As String = MyVFS.GetExtension(txtNewFileName.Text).ToUpper
            txtNewFileName.Text = name & ext
        Else
            ClearMenuCheck()
            mniFileName_ExtUpper.Checked = True
        End If

    End Sub

    '--------------------------------------------------------------------------------
    ''拡張子を小文字にする'メニューがクリックされた場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub mniFileName_ExtLower_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mniFileName_ExtLower.Click

        If Not _Multi Then
            ' Mirror of the upper-case handler. With the same split, "A.TXT" becomes "A.txt", and
            ' multi mode records code 4.
            Dim name As String = MyVFS.GetFileNameWithoutExtension(txtNewFileName.Text)
            Dim ext As String = MyVFS.GetExtension(txtNewFileName.Text).ToLower
            txtNewFileName.Text = name & ext
        Else
            ClearMenuCheck()
            mniFileName_ExtLower.Checked = True
        End If

    End Sub

    '--------------------------------------------------------------------------------
    ''現在時刻'メニューがクリックされた場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub mniLastWriteTime_Now_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mniLastWriteTime_Now.Click

        ' Uses the same 14-digit pattern that InitForm writes. The TextChanged handler marks the
        ' box Modified, so OK applies this value.
        txtLastWriteTime.Text = Format(Now, "yyyyMMddHHmmss")

    End Sub

    '--------------------------------------------------------------------------------
    ''00:00:00'メニューがクリックされた場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub mniLastWriteTime_Zero_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mniLastWriteTime_Zero.Click

        ' Built from year, month and day only, so the time is 00:00:00 and the formatted text ends
        ' in "000000".
        Dim d As New DateTime(Now.Year, Now.Month, Now.Day)
        txtLastWriteTime.Text = Format(d, "yyyyMMddHHmmss")

    End Sub

    '--------------------------------------------------------------------------------
    ''現在時刻'メニューがクリックされた場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub mniCreateTime_Now_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mniCreateTime_Now.Click

        txtCreateTime.Text = Format(Now, "yyyyMMddHHmmss")

    End Sub

    '--------------------------------------------------------------------------------
    ''00:00:00'メニューがクリックされた場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub mniCreateTime_Zero_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mniCreateTime_Zero.Click

        ' Same midnight-of-today value as the last-write menu, written to the creation box
        ' instead.
        Dim d As New DateTime(Now.Year, Now.Month, Now.Day)
        txtCreateTime.Text = Format(d, "yyyyMMddHHmmss")

    End Sub

    '--------------------------------------------------------------------------------
    '"..."ボタン'ファイル名'がクリックされた場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub btnFileName_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFileName.Click

        ' Opens the menu at offset (0,0) relative to the button, which is the button's top-left
        ' corner.
        Me.mnuFileName.Show(btnFileName, 0, 0)

    End Sub

    '--------------------------------------------------------------------------------
    '"..."ボタン更新日時がクリックされた場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub btnLastWriteTime_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLastWriteTime.Click

        Me.mnuLastWriteTime.Show(btnLastWriteTime, 0, 0)

    End Sub

    '--------------------------------------------------------------------------------
    '"..."ボタン作成日時がクリックされた場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub btnCreateTime_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCreateTime.Click

        Me.mnuCreateTime.Show(btnCreateTime, 0, 0)

    End Sub

    '--------------------------------------------------------------------------------
    '"OK"ボタンがクリックされた場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click

        ' f is only another reference to _Item, so every assignment below changes the Item the
        ' caller reads. Fields are written as they pass validation. An early Return therefore
        ' leaves the name and attributes already set on Item, and the next OK writes them again.
        Dim f As Records.RecordsLib.FileItem = _Item

        '新しい名前のチェック
        If Not _Multi And txtNewFileName.Text.Length = 0 Then
            ' An empty name is rejected only for a single item. In multi mode the Else branch
            ' assigns the text to FileName even when it is empty.
            PluginMessage.Show(MyPlugin.GetMessage("NoInputFileNameError"), MessageStyle.OKOnly, "", Nothing)
            Return
        Else
            Try
                ' Any exception from the FileName setter is reported as an invalid name, and the
                ' dialog stays open.
                f.FileName = txtNewFileName.Text
            Catch ex As Exception
                PluginMessage.Show(MyPlugin.GetMessage("InvalidFileName"), MessageStyle.OKOnly, "", Nothing)
                Return
            End Try
        End If

        '属性のチェック
        f.IsReadonly = chkReadonly.Checked
        ' Checked reduces each box to a Boolean, so the indeterminate state of multi mode is lost
        ' on the item. The Attribute* properties still report it.
        f.IsHidden = chkHidden.Checked
        f.IsSystem = chkSystem.Checked
        f.IsArchive = chkArchive.Checked

        '書き込み時間のチェック
        If txtLastWriteTime.Modified Then
            ' Stripping "/" and ":" and trimming is used only to test for a blank field; TryParse
            ' still gets the raw text. And does not short-circuit, so TryParse always runs and
            ' writes its result into f.LastWriteTime through the ByRef argument. In multi mode a
            ' field such as "/ :" reduces to "", the error is skipped, and f.LastWriteTime becomes
            ' MinValue. In single mode any text that fails to parse shows the error.
            Dim str As String = txtLastWriteTime.Text.Replace("/", "")
            str = str.Replace(":", "")
            str = str.Trim
            If (str.Length > 0 Or Not _Multi) And Not DateTime.TryParse(txtLastWriteTime.Text, f.LastWriteTime) Then
                PluginMessage.Show(MyPlugin.GetMessage("LastWriteTimeError"), MessageStyle.OKOnly, "", Nothing)
                Return
            End If
        End If

        '作成時間のチェック
        If txtCreateTime.Modified Then
            ' Same rule as for the last-write time: multi mode accepts a blank field, and single
            ' mode requires text that parses.
            Dim str As String = txtCreateTime.Text.Replace("/", "")
            str = str.Replace(":", "")
            str = str.Trim
            If (str.Length > 0 Or Not _Multi) And Not DateTime.TryParse(txtCreateTime.Text, f.CreateTime) Then
                PluginMessage.Show(MyPlugin.GetMessage("CreateTimeError"), MessageStyle.OKOnly, "", Nothing)
                Return
            End If
        End If

        ' Drops only the local reference; _Item keeps the edited values for the caller.
        f = Nothing

        '設定情報の保存
        SaveForm()

        '終了
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    '--------------------------------------------------------------------------------
    '"キャンセル"ボタンがクリックされた場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click

        ' Nothing has been written to Item at this point, so a single item keeps its original
        ' values.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    '--------------------------------------------------------------------------------
    ''サブディレクトリに反映'チェックボックスの状態が変更された場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub chkSubAttribute_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSubAttribute.CheckedChanged

        ' Both sub-option boxes share CheckSubState, so either one alone is enough to lock the
        ' name fields.
        CheckSubState()

    End Sub

    '--------------------------------------------------------------------------------
    ''サブディレクトリに反映'チェックボックスの状態が変更された場合の処理
    '
    'Parameters:  sender  - イベントのソース
    '             e       - イベントデータを含むオブジェクト
    '--------------------------------------------------------------------------------
    Private Sub chkSubTime_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSubTime.CheckedChanged

        CheckSubState()

    End Sub

    #End Region


    #Region "独自メソッド"

    '--------------------------------------------------------------------------------
    'ダイアログボックスの初期設定
    '--------------------------------------------------------------------------------
    Private Sub InitForm()

        '名前
        If Not _Multi Then
            With _Item
                txtNewFileName.Text = .FileName
                ' With "BeforeExtension" the caret goes right after the base name. If FileBaseName
                ' is "report" for "report.txt", the caret sits at index 6, before ".txt".
                ' "BeforeExtensionAndSelection" selects those same 6 characters instead. Any other
                ' value leaves the caret where the text box puts it.
                Select Case MyConfig("FileOperation/RenameStyle").Value
                    Case "BeforeExtension"
                        txtNewFileName.SelectionStart = .FileBaseName.Length
                    Case "BeforeExtensionAndSelection"
                        txtNewFileName.SelectionStart = 0
                        txtNewFileName.SelectionLength = .FileBaseName.Length
                End Select

                '属性
                chkReadonly.Checked = .IsReadonly
                chkHidden.Checked = .IsHidden
                chkSystem.Checked = .IsSystem
                chkArchive.Checked = .IsArchive

                '時間
                txtCreateTime.Text = Format(.CreateTime, "yyyyMMddHHmmss")
                txtLastWriteTime.Text = Format(.LastWriteTime, "yyyyMMddHHmmss")

                'サブディレクトリに反映
                If .IsDirectory Then
                    ' These boxes are only ever made visible here, and only for a single
                    ' directory.
                    chkSubAttribute.Visible = True
                    chkSubTime.Visible = True
                End If
            End With
        Else
            '複数のファイル名を変更する場合
            _Item = New RecordsLib.FileItem
            ' The name box is disabled because in multi mode the name change is chosen through the
            ' case menu and read back through the Rename property. mniFileName_None starts
            ' checked, so Rename returns 0 until another option is picked.
            txtNewFileName.Enabled = False
            chkReadonly.CheckState = CheckState.Indeterminate
            chkHidden.CheckState = CheckState.Indeterminate
            chkSystem.CheckState = CheckState.Indeterminate
            chkArchive.CheckState = CheckState.Indeterminate
            mniFileName_None.Visible = True
            mniFileName_None.Checked = True
            txtCreateTime.Text = ""
            txtLastWriteTime.Text = ""
        End If

        ' Must come after the text boxes are filled, because filling them raised TextChanged and
        ' set Modified to True.
        txtLastWriteTime.Modified = False
        txtCreateTime.Modified = False

    End Sub


    '--------------------------------------------------------------------------------
    '設定情報の保存
    '--------------------------------------------------------------------------------
    Private Sub SaveForm()

        ' The constructor reads this width back when the dialog is next created.
        PluginApp.Session("Filer.RenameDialog.Width") = Me.Width

    End Sub


    '--------------------------------------------------------------------------------
    'サブディレクトリに反映するオプションが設定された場合の処理
    '--------------------------------------------------------------------------------
    Private Sub CheckSubState()

        ' Either option disables the name box and its menu button. Clearing both enables them
        ' again, in multi mode as well.
        If chkSubAttribute.Checked Or chkSubTime.Checked Then
            txtNewFileName.Enabled = False
            btnFileName.Enabled = False
        Else
            txtNewFileName.Enabled = True
            btnFileName.Enabled = True
        End If

    End Sub

    '--------------------------------------------------------------------------------
    'チェックされたメニュー項目をなくす
    '--------------------------------------------------------------------------------
    Private Sub ClearMenuCheck()

        ' Clears every case option, including None. The calling handler then checks its own item,
        ' so exactly one stays checked and Rename sees a single choice.
        mniFileName_None.Checked = False
        mniFileName_Upper.Checked = False
        mniFileName_Lower.Checked = False
        mniFileName_ExtUpper.Checked = False
        mniFileName_ExtLower.Checked = False

    End Sub

    #End Region

End Class
