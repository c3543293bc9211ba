<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFileRegister
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFileRegister))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtType = New System.Windows.Forms.TextBox()
        Me.btnRef = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rdoCommand = New System.Windows.Forms.RadioButton()
        Me.rdoApplication = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.cboKeyBind = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chkShift = New System.Windows.Forms.CheckBox()
        Me.chkControl = New System.Windows.Forms.CheckBox()
        Me.cboCommand = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.chkAlt = New System.Windows.Forms.CheckBox()
        Me.btnRegisteredRef = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "登録名"
        '
        'txtType
        '
        Me.txtType.Location = New System.Drawing.Point(91, 10)
        Me.txtType.Name = "txtType"
        Me.txtType.Size = New System.Drawing.Size(197, 19)
        Me.txtType.TabIndex = 0
        '
        'btnRef
        '
        Me.btnRef.Location = New System.Drawing.Point(465, 138)
        Me.btnRef.Name = "btnRef"
        Me.btnRef.Size = New System.Drawing.Size(27, 20)
        Me.btnRef.TabIndex = 11
        Me.btnRef.Text = "..."
        Me.btnRef.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(169, 164)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 12
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(250, 164)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 13
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(91, 139)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(368, 19)
        Me.txtPath.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 143)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "アプリケーション"
        '
        'rdoCommand
        '
        Me.rdoCommand.AutoSize = True
        Me.rdoCommand.Checked = True
        Me.rdoCommand.Location = New System.Drawing.Point(91, 87)
        Me.rdoCommand.Name = "rdoCommand"
        Me.rdoCommand.Size = New System.Drawing.Size(58, 16)
        Me.rdoCommand.TabIndex = 7
        Me.rdoCommand.TabStop = True
        Me.rdoCommand.Text = "コマンド"
        Me.rdoCommand.UseVisualStyleBackColor = True
        '
        'rdoApplication
        '
        Me.rdoApplication.AutoSize = True
        Me.rdoApplication.Location = New System.Drawing.Point(152, 87)
        Me.rdoApplication.Name = "rdoApplication"
        Me.rdoApplication.Size = New System.Drawing.Size(92, 16)
        Me.rdoApplication.TabIndex = 8
        Me.rdoApplication.Text = "アプリケーション"
        Me.rdoApplication.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 89)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 12)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "実行方法"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 38)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(51, 12)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "ファイル名"
        '
        'txtFileName
        '
        Me.txtFileName.Location = New System.Drawing.Point(91, 35)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(197, 19)
        Me.txtFileName.TabIndex = 2
        '
        'cboKeyBind
        '
        Me.cboKeyBind.DisplayMember = "Text"
        Me.cboKeyBind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboKeyBind.FormattingEnabled = True
        Me.cboKeyBind.Location = New System.Drawing.Point(91, 61)
        Me.cboKeyBind.Name = "cboKeyBind"
        Me.cboKeyBind.Size = New System.Drawing.Size(132, 20)
        Me.cboKeyBind.TabIndex = 3
        Me.cboKeyBind.ValueMember = "Value"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 64)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(62, 12)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "キーバインド"
        '
        'chkShift
        '
        Me.chkShift.AutoSize = True
        Me.chkShift.Location = New System.Drawing.Point(234, 64)
        Me.chkShift.Name = "chkShift"
        Me.chkShift.Size = New System.Drawing.Size(48, 16)
        Me.chkShift.TabIndex = 4
        Me.chkShift.Text = "Shift"
        Me.chkShift.UseVisualStyleBackColor = True
        '
        'chkControl
        '
        Me.chkControl.AutoSize = True
        Me.chkControl.Location = New System.Drawing.Point(288, 64)
        Me.chkControl.Name = "chkControl"
        Me.chkControl.Size = New System.Drawing.Size(61, 16)
        Me.chkControl.TabIndex = 5
        Me.chkControl.Text = "Control"
        Me.chkControl.UseVisualStyleBackColor = True
        '
        'cboCommand
        '
        Me.cboCommand.DisplayMember = "Text"
        Me.cboCommand.FormattingEnabled = True
        Me.cboCommand.Location = New System.Drawing.Point(91, 109)
        Me.cboCommand.Name = "cboCommand"
        Me.cboCommand.Size = New System.Drawing.Size(368, 20)
        Me.cboCommand.TabIndex = 9
        Me.cboCommand.ValueMember = "Value"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 112)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(40, 12)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "コマンド"
        '
        'dlgOpen
        '
        Me.dlgOpen.Filter = "実行ファイル|*.exe;*.com;*.bat"
        Me.dlgOpen.Title = "アプリケーションを指定して下さい。"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(294, 38)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(198, 12)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "複数ある場合はカンマで区切って下さい。"
        '
        'chkAlt
        '
        Me.chkAlt.AutoSize = True
        Me.chkAlt.Location = New System.Drawing.Point(355, 64)
        Me.chkAlt.Name = "chkAlt"
        Me.chkAlt.Size = New System.Drawing.Size(39, 16)
        Me.chkAlt.TabIndex = 6
        Me.chkAlt.Text = "Alt"
        Me.chkAlt.UseVisualStyleBackColor = True
        '
        'btnRegisteredRef
        '
        Me.btnRegisteredRef.Location = New System.Drawing.Point(294, 9)
        Me.btnRegisteredRef.Name = "btnRegisteredRef"
        Me.btnRegisteredRef.Size = New System.Drawing.Size(27, 20)
        Me.btnRegisteredRef.TabIndex = 1
        Me.btnRegisteredRef.Text = "..."
        Me.btnRegisteredRef.UseVisualStyleBackColor = True
        '
        'frmFileRegister
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(495, 194)
        Me.ControlBox = False
        Me.Controls.Add(Me.cboCommand)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.chkAlt)
        Me.Controls.Add(Me.chkControl)
        Me.Controls.Add(Me.chkShift)
        Me.Controls.Add(Me.cboKeyBind)
        Me.Controls.Add(Me.rdoApplication)
        Me.Controls.Add(Me.rdoCommand)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnRegisteredRef)
        Me.Controls.Add(Me.btnRef)
        Me.Controls.Add(Me.txtPath)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.txtType)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFileRegister"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ファイルの関連付け"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtType As System.Windows.Forms.TextBox
    Friend WithEvents btnRef As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rdoCommand As System.Windows.Forms.RadioButton
    Friend WithEvents rdoApplication As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents cboKeyBind As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkShift As System.Windows.Forms.CheckBox
    Friend WithEvents chkControl As System.Windows.Forms.CheckBox
    Friend WithEvents cboCommand As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkAlt As System.Windows.Forms.CheckBox
    Friend WithEvents btnRegisteredRef As System.Windows.Forms.Button
End Class
