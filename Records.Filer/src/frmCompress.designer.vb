<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompress
	Inherits System.Windows.Forms.Form

	'Form は dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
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

	'Windows フォーム デザイナーで必要です。
	Private components As System.ComponentModel.IContainer

	'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
	'Windows フォーム デザイナーを使用して変更できます。  
	'コード エディターを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCompress))
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtFileName = New System.Windows.Forms.TextBox
        Me.lblExtension = New System.Windows.Forms.Label
        Me.grpFormat = New System.Windows.Forms.GroupBox
        Me.rdoFormatTar = New System.Windows.Forms.RadioButton
        Me.rdoFormatCAB = New System.Windows.Forms.RadioButton
        Me.rdoFormat7Zip = New System.Windows.Forms.RadioButton
        Me.rdoFormatZIP = New System.Windows.Forms.RadioButton
        Me.rdoFormatLHA = New System.Windows.Forms.RadioButton
        Me.grpOption = New System.Windows.Forms.GroupBox
        Me.rdoOptionSFXForWin = New System.Windows.Forms.RadioButton
        Me.rdoOptionSFXForDos = New System.Windows.Forms.RadioButton
        Me.rdoOptionSFXNone = New System.Windows.Forms.RadioButton
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtOptionPassword = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.cboOptionTypes = New System.Windows.Forms.ComboBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.chkCompressForCurrent = New System.Windows.Forms.CheckBox
        Me.grpFormat.SuspendLayout()
        Me.grpOption.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "アーカイブ名"
        '
        'txtFileName
        '
        Me.txtFileName.Location = New System.Drawing.Point(81, 6)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(229, 19)
        Me.txtFileName.TabIndex = 0
        '
        'lblExtension
        '
        Me.lblExtension.AutoSize = True
        Me.lblExtension.Location = New System.Drawing.Point(316, 9)
        Me.lblExtension.Name = "lblExtension"
        Me.lblExtension.Size = New System.Drawing.Size(28, 12)
        Me.lblExtension.TabIndex = 0
        Me.lblExtension.Text = ".LZH"
        '
        'grpFormat
        '
        Me.grpFormat.Controls.Add(Me.rdoFormatTar)
        Me.grpFormat.Controls.Add(Me.rdoFormatCAB)
        Me.grpFormat.Controls.Add(Me.rdoFormat7Zip)
        Me.grpFormat.Controls.Add(Me.rdoFormatZIP)
        Me.grpFormat.Controls.Add(Me.rdoFormatLHA)
        Me.grpFormat.Location = New System.Drawing.Point(12, 31)
        Me.grpFormat.Name = "grpFormat"
        Me.grpFormat.Size = New System.Drawing.Size(337, 44)
        Me.grpFormat.TabIndex = 1
        Me.grpFormat.TabStop = False
        Me.grpFormat.Text = "フォーマット"
        '
        'rdoFormatTar
        '
        Me.rdoFormatTar.AutoSize = True
        Me.rdoFormatTar.Enabled = False
        Me.rdoFormatTar.Location = New System.Drawing.Point(271, 18)
        Me.rdoFormatTar.Name = "rdoFormatTar"
        Me.rdoFormatTar.Size = New System.Drawing.Size(61, 16)
        Me.rdoFormatTar.TabIndex = 4
        Me.rdoFormatTar.Text = "TAR(&T)"
        Me.rdoFormatTar.UseVisualStyleBackColor = True
        '
        'rdoFormatCAB
        '
        Me.rdoFormatCAB.AutoSize = True
        Me.rdoFormatCAB.Enabled = False
        Me.rdoFormatCAB.Location = New System.Drawing.Point(202, 18)
        Me.rdoFormatCAB.Name = "rdoFormatCAB"
        Me.rdoFormatCAB.Size = New System.Drawing.Size(63, 16)
        Me.rdoFormatCAB.TabIndex = 3
        Me.rdoFormatCAB.Text = "CAB(&C)"
        Me.rdoFormatCAB.UseVisualStyleBackColor = True
        '
        'rdoFormat7Zip
        '
        Me.rdoFormat7Zip.AutoSize = True
        Me.rdoFormat7Zip.Enabled = False
        Me.rdoFormat7Zip.Location = New System.Drawing.Point(131, 18)
        Me.rdoFormat7Zip.Name = "rdoFormat7Zip"
        Me.rdoFormat7Zip.Size = New System.Drawing.Size(65, 16)
        Me.rdoFormat7Zip.TabIndex = 2
        Me.rdoFormat7Zip.Text = "7-Zip(&7)"
        Me.rdoFormat7Zip.UseVisualStyleBackColor = True
        '
        'rdoFormatZIP
        '
        Me.rdoFormatZIP.AutoSize = True
        Me.rdoFormatZIP.Enabled = False
        Me.rdoFormatZIP.Location = New System.Drawing.Point(70, 18)
        Me.rdoFormatZIP.Name = "rdoFormatZIP"
        Me.rdoFormatZIP.Size = New System.Drawing.Size(55, 16)
        Me.rdoFormatZIP.TabIndex = 1
        Me.rdoFormatZIP.Text = "ZIP(&Z)"
        Me.rdoFormatZIP.UseVisualStyleBackColor = True
        '
        'rdoFormatLHA
        '
        Me.rdoFormatLHA.AutoSize = True
        Me.rdoFormatLHA.Checked = True
        Me.rdoFormatLHA.Enabled = False
        Me.rdoFormatLHA.Location = New System.Drawing.Point(6, 18)
        Me.rdoFormatLHA.Name = "rdoFormatLHA"
        Me.rdoFormatLHA.Size = New System.Drawing.Size(59, 16)
        Me.rdoFormatLHA.TabIndex = 0
        Me.rdoFormatLHA.TabStop = True
        Me.rdoFormatLHA.Text = "LHA(&L)"
        Me.rdoFormatLHA.UseVisualStyleBackColor = True
        '
        'grpOption
        '
        Me.grpOption.Controls.Add(Me.rdoOptionSFXForWin)
        Me.grpOption.Controls.Add(Me.rdoOptionSFXForDos)
        Me.grpOption.Controls.Add(Me.rdoOptionSFXNone)
        Me.grpOption.Controls.Add(Me.Label5)
        Me.grpOption.Controls.Add(Me.txtOptionPassword)
        Me.grpOption.Controls.Add(Me.Label4)
        Me.grpOption.Controls.Add(Me.Label3)
        Me.grpOption.Controls.Add(Me.cboOptionTypes)
        Me.grpOption.Location = New System.Drawing.Point(12, 81)
        Me.grpOption.Name = "grpOption"
        Me.grpOption.Size = New System.Drawing.Size(337, 99)
        Me.grpOption.TabIndex = 2
        Me.grpOption.TabStop = False
        Me.grpOption.Text = "オプション"
        '
        'rdoOptionSFXForWin
        '
        Me.rdoOptionSFXForWin.AutoSize = True
        Me.rdoOptionSFXForWin.Location = New System.Drawing.Point(202, 44)
        Me.rdoOptionSFXForWin.Name = "rdoOptionSFXForWin"
        Me.rdoOptionSFXForWin.Size = New System.Drawing.Size(84, 16)
        Me.rdoOptionSFXForWin.TabIndex = 3
        Me.rdoOptionSFXForWin.Text = "Windows(&W)"
        Me.rdoOptionSFXForWin.UseVisualStyleBackColor = True
        '
        'rdoOptionSFXForDos
        '
        Me.rdoOptionSFXForDos.AutoSize = True
        Me.rdoOptionSFXForDos.Location = New System.Drawing.Point(138, 44)
        Me.rdoOptionSFXForDos.Name = "rdoOptionSFXForDos"
        Me.rdoOptionSFXForDos.Size = New System.Drawing.Size(62, 16)
        Me.rdoOptionSFXForDos.TabIndex = 2
        Me.rdoOptionSFXForDos.Text = "DOS(&D)"
        Me.rdoOptionSFXForDos.UseVisualStyleBackColor = True
        '
        'rdoOptionSFXNone
        '
        Me.rdoOptionSFXNone.AutoSize = True
        Me.rdoOptionSFXNone.Checked = True
        Me.rdoOptionSFXNone.Location = New System.Drawing.Point(69, 44)
        Me.rdoOptionSFXNone.Name = "rdoOptionSFXNone"
        Me.rdoOptionSFXNone.Size = New System.Drawing.Size(58, 16)
        Me.rdoOptionSFXNone.TabIndex = 1
        Me.rdoOptionSFXNone.TabStop = True
        Me.rdoOptionSFXNone.Text = "なし(&N)"
        Me.rdoOptionSFXNone.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 69)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(52, 12)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "パスワード"
        '
        'txtOptionPassword
        '
        Me.txtOptionPassword.Location = New System.Drawing.Point(69, 66)
        Me.txtOptionPassword.Name = "txtOptionPassword"
        Me.txtOptionPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtOptionPassword.Size = New System.Drawing.Size(121, 19)
        Me.txtOptionPassword.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 46)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 12)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "自己解凍"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 21)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 12)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "圧縮形式"
        '
        'cboOptionTypes
        '
        Me.cboOptionTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOptionTypes.FormattingEnabled = True
        Me.cboOptionTypes.Location = New System.Drawing.Point(69, 18)
        Me.cboOptionTypes.Name = "cboOptionTypes"
        Me.cboOptionTypes.Size = New System.Drawing.Size(121, 20)
        Me.cboOptionTypes.TabIndex = 0
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(274, 186)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(193, 186)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'chkCompressForCurrent
        '
        Me.chkCompressForCurrent.AutoSize = True
        Me.chkCompressForCurrent.Location = New System.Drawing.Point(14, 190)
        Me.chkCompressForCurrent.Name = "chkCompressForCurrent"
        Me.chkCompressForCurrent.Size = New System.Drawing.Size(92, 16)
        Me.chkCompressForCurrent.TabIndex = 3
        Me.chkCompressForCurrent.Text = "カレントに作成"
        Me.chkCompressForCurrent.UseVisualStyleBackColor = True
        '
        'frmCompress
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(358, 214)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkCompressForCurrent)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.grpOption)
        Me.Controls.Add(Me.grpFormat)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.lblExtension)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCompress"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "アーカイブの作成"
        Me.grpFormat.ResumeLayout(False)
        Me.grpFormat.PerformLayout()
        Me.grpOption.ResumeLayout(False)
        Me.grpOption.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents txtFileName As System.Windows.Forms.TextBox
	Friend WithEvents lblExtension As System.Windows.Forms.Label
	Friend WithEvents grpFormat As System.Windows.Forms.GroupBox
	Friend WithEvents rdoFormatLHA As System.Windows.Forms.RadioButton
	Friend WithEvents grpOption As System.Windows.Forms.GroupBox
	Friend WithEvents cboOptionTypes As System.Windows.Forms.ComboBox
	Friend WithEvents rdoOptionSFXForWin As System.Windows.Forms.RadioButton
	Friend WithEvents rdoOptionSFXForDos As System.Windows.Forms.RadioButton
	Friend WithEvents rdoOptionSFXNone As System.Windows.Forms.RadioButton
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents btnOK As System.Windows.Forms.Button
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents txtOptionPassword As System.Windows.Forms.TextBox
	Friend WithEvents rdoFormatZIP As System.Windows.Forms.RadioButton
	Friend WithEvents rdoFormatTar As System.Windows.Forms.RadioButton
	Friend WithEvents rdoFormatCAB As System.Windows.Forms.RadioButton
	Friend WithEvents rdoFormat7Zip As System.Windows.Forms.RadioButton
	Friend WithEvents chkCompressForCurrent As System.Windows.Forms.CheckBox
End Class
