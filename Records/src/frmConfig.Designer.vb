<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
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

	'Windows フォーム デザイナで必要です。
	Private components As System.ComponentModel.IContainer

	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'Windows フォーム デザイナを使用して変更できます。  
	'コード エディタを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
		Me.btnCancel = New System.Windows.Forms.Button
		Me.btnOK = New System.Windows.Forms.Button
		Me.tabConfig = New System.Windows.Forms.TabControl
		Me.tbpSetting = New System.Windows.Forms.TabPage
		Me.btnSavePath = New System.Windows.Forms.Button
		Me.txtSavePath = New System.Windows.Forms.TextBox
		Me.chkSavePath = New System.Windows.Forms.CheckBox
		Me.tbpMain = New System.Windows.Forms.TabPage
		Me.cfgEdit = New Records.RecordsLib.ConfigEditor2
		Me.tbpPlugins = New System.Windows.Forms.TabPage
		Me.btnPluginConfig = New System.Windows.Forms.Button
		Me.lstPlugins = New System.Windows.Forms.ListBox
		Me.dlgSavePath = New System.Windows.Forms.FolderBrowserDialog
		Me.btnHelp = New System.Windows.Forms.Button
		Me.tabConfig.SuspendLayout()
		Me.tbpSetting.SuspendLayout()
		Me.tbpMain.SuspendLayout()
		Me.tbpPlugins.SuspendLayout()
		Me.SuspendLayout()
		'
		'btnCancel
		'
		Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.Location = New System.Drawing.Point(709, 490)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(75, 23)
		Me.btnCancel.TabIndex = 5
		Me.btnCancel.Text = "キャンセル"
		Me.btnCancel.UseVisualStyleBackColor = True
		'
		'btnOK
		'
		Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnOK.Location = New System.Drawing.Point(628, 490)
		Me.btnOK.Name = "btnOK"
		Me.btnOK.Size = New System.Drawing.Size(75, 23)
		Me.btnOK.TabIndex = 4
		Me.btnOK.Text = "OK"
		Me.btnOK.UseVisualStyleBackColor = True
		'
		'tabConfig
		'
		Me.tabConfig.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tabConfig.Controls.Add(Me.tbpSetting)
		Me.tabConfig.Controls.Add(Me.tbpMain)
		Me.tabConfig.Controls.Add(Me.tbpPlugins)
		Me.tabConfig.Location = New System.Drawing.Point(4, 6)
		Me.tabConfig.Name = "tabConfig"
		Me.tabConfig.SelectedIndex = 0
		Me.tabConfig.Size = New System.Drawing.Size(790, 478)
		Me.tabConfig.TabIndex = 3
		'
		'tbpSetting
		'
		Me.tbpSetting.Controls.Add(Me.btnSavePath)
		Me.tbpSetting.Controls.Add(Me.txtSavePath)
		Me.tbpSetting.Controls.Add(Me.chkSavePath)
		Me.tbpSetting.Location = New System.Drawing.Point(4, 21)
		Me.tbpSetting.Name = "tbpSetting"
		Me.tbpSetting.Size = New System.Drawing.Size(782, 453)
		Me.tbpSetting.TabIndex = 2
		Me.tbpSetting.Text = "環境"
		Me.tbpSetting.UseVisualStyleBackColor = True
		'
		'btnSavePath
		'
		Me.btnSavePath.Location = New System.Drawing.Point(574, 20)
		Me.btnSavePath.Name = "btnSavePath"
		Me.btnSavePath.Size = New System.Drawing.Size(20, 19)
		Me.btnSavePath.TabIndex = 2
		Me.btnSavePath.Text = "..."
		Me.btnSavePath.UseVisualStyleBackColor = True
		'
		'txtSavePath
		'
		Me.txtSavePath.Location = New System.Drawing.Point(231, 20)
		Me.txtSavePath.Name = "txtSavePath"
		Me.txtSavePath.ReadOnly = True
		Me.txtSavePath.Size = New System.Drawing.Size(337, 19)
		Me.txtSavePath.TabIndex = 1
		'
		'chkSavePath
		'
		Me.chkSavePath.AutoSize = True
		Me.chkSavePath.Location = New System.Drawing.Point(4, 22)
		Me.chkSavePath.Name = "chkSavePath"
		Me.chkSavePath.Size = New System.Drawing.Size(221, 16)
		Me.chkSavePath.TabIndex = 0
		Me.chkSavePath.Text = "設定ファイルのパスを指定する（要再起動)"
		Me.chkSavePath.UseVisualStyleBackColor = True
		'
		'tbpMain
		'
		Me.tbpMain.Controls.Add(Me.cfgEdit)
		Me.tbpMain.Location = New System.Drawing.Point(4, 21)
		Me.tbpMain.Name = "tbpMain"
		Me.tbpMain.Padding = New System.Windows.Forms.Padding(3)
		Me.tbpMain.Size = New System.Drawing.Size(782, 453)
		Me.tbpMain.TabIndex = 0
		Me.tbpMain.Text = "設定"
		Me.tbpMain.UseVisualStyleBackColor = True
		'
		'cfgEdit
		'
		Me.cfgEdit.Cancel = False
		Me.cfgEdit.Dock = System.Windows.Forms.DockStyle.Top
		Me.cfgEdit.Location = New System.Drawing.Point(3, 3)
		Me.cfgEdit.Name = "cfgEdit"
		Me.cfgEdit.Size = New System.Drawing.Size(776, 441)
		Me.cfgEdit.TabIndex = 0
		'
		'tbpPlugins
		'
		Me.tbpPlugins.Controls.Add(Me.btnPluginConfig)
		Me.tbpPlugins.Controls.Add(Me.lstPlugins)
		Me.tbpPlugins.Location = New System.Drawing.Point(4, 21)
		Me.tbpPlugins.Name = "tbpPlugins"
		Me.tbpPlugins.Padding = New System.Windows.Forms.Padding(3)
		Me.tbpPlugins.Size = New System.Drawing.Size(782, 453)
		Me.tbpPlugins.TabIndex = 1
		Me.tbpPlugins.Text = "プラグイン"
		Me.tbpPlugins.UseVisualStyleBackColor = True
		'
		'btnPluginConfig
		'
		Me.btnPluginConfig.Enabled = False
		Me.btnPluginConfig.Location = New System.Drawing.Point(216, 6)
		Me.btnPluginConfig.Name = "btnPluginConfig"
		Me.btnPluginConfig.Size = New System.Drawing.Size(107, 23)
		Me.btnPluginConfig.TabIndex = 6
		Me.btnPluginConfig.Text = "設定"
		Me.btnPluginConfig.UseVisualStyleBackColor = True
		'
		'lstPlugins
		'
		Me.lstPlugins.FormattingEnabled = True
		Me.lstPlugins.ItemHeight = 12
		Me.lstPlugins.Location = New System.Drawing.Point(8, 9)
		Me.lstPlugins.Name = "lstPlugins"
		Me.lstPlugins.Size = New System.Drawing.Size(202, 340)
		Me.lstPlugins.TabIndex = 6
		'
		'dlgSavePath
		'
		Me.dlgSavePath.RootFolder = System.Environment.SpecialFolder.MyComputer
		'
		'btnHelp
		'
		Me.btnHelp.Location = New System.Drawing.Point(547, 490)
		Me.btnHelp.Name = "btnHelp"
		Me.btnHelp.Size = New System.Drawing.Size(75, 23)
		Me.btnHelp.TabIndex = 3
		Me.btnHelp.Text = "ヘルプ"
		Me.btnHelp.UseVisualStyleBackColor = True
		'
		'frmConfig
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.btnCancel
		Me.ClientSize = New System.Drawing.Size(794, 518)
		Me.Controls.Add(Me.btnHelp)
		Me.Controls.Add(Me.tabConfig)
		Me.Controls.Add(Me.btnOK)
		Me.Controls.Add(Me.btnCancel)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmConfig"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "設定"
		Me.tabConfig.ResumeLayout(False)
		Me.tbpSetting.ResumeLayout(False)
		Me.tbpSetting.PerformLayout()
		Me.tbpMain.ResumeLayout(False)
		Me.tbpPlugins.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents btnOK As System.Windows.Forms.Button
	Friend WithEvents tabConfig As System.Windows.Forms.TabControl
	Friend WithEvents tbpMain As System.Windows.Forms.TabPage
	Friend WithEvents tbpPlugins As System.Windows.Forms.TabPage
	Friend WithEvents btnPluginConfig As System.Windows.Forms.Button
	Friend WithEvents lstPlugins As System.Windows.Forms.ListBox
	Friend WithEvents tbpSetting As System.Windows.Forms.TabPage
	Friend WithEvents btnSavePath As System.Windows.Forms.Button
	Friend WithEvents txtSavePath As System.Windows.Forms.TextBox
	Friend WithEvents chkSavePath As System.Windows.Forms.CheckBox
	Friend WithEvents dlgSavePath As System.Windows.Forms.FolderBrowserDialog
	Friend WithEvents btnHelp As System.Windows.Forms.Button
	Friend WithEvents cfgEdit As Records.RecordsLib.ConfigEditor2

End Class
