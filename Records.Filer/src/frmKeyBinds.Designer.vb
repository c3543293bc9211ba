<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKeyBinds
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

	'Windows フォーム デザイナーで必要です。
	Private components As System.ComponentModel.IContainer

	'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
	'Windows フォーム デザイナーを使用して変更できます。  
	'コード エディターを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmKeyBinds))
		Me.lsvKeyBinds = New System.Windows.Forms.ListView()
		Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.btnCancel = New System.Windows.Forms.Button()
		Me.btnApply = New System.Windows.Forms.Button()
		Me.btnImport = New System.Windows.Forms.Button()
		Me.btnExport = New System.Windows.Forms.Button()
		Me.dlgSave = New System.Windows.Forms.SaveFileDialog()
		Me.dlgOpen = New System.Windows.Forms.OpenFileDialog()
		Me.SuspendLayout()
		'
		'lsvKeyBinds
		'
		Me.lsvKeyBinds.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
		  Or System.Windows.Forms.AnchorStyles.Left) _
		  Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.lsvKeyBinds.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
		Me.lsvKeyBinds.FullRowSelect = True
		Me.lsvKeyBinds.Location = New System.Drawing.Point(12, 12)
		Me.lsvKeyBinds.Name = "lsvKeyBinds"
		Me.lsvKeyBinds.Size = New System.Drawing.Size(768, 522)
		Me.lsvKeyBinds.TabIndex = 0
		Me.lsvKeyBinds.UseCompatibleStateImageBehavior = False
		Me.lsvKeyBinds.View = System.Windows.Forms.View.Details
		'
		'ColumnHeader1
		'
		Me.ColumnHeader1.Text = "キー"
		Me.ColumnHeader1.Width = 86
		'
		'ColumnHeader2
		'
		Me.ColumnHeader2.Text = "制御"
		Me.ColumnHeader2.Width = 78
		'
		'ColumnHeader3
		'
		Me.ColumnHeader3.Text = "コマンド"
		Me.ColumnHeader3.Width = 246
		'
		'ColumnHeader4
		'
		Me.ColumnHeader4.Text = "説明"
		Me.ColumnHeader4.Width = 322
		'
		'btnCancel
		'
		Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.Location = New System.Drawing.Point(705, 540)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(75, 23)
		Me.btnCancel.TabIndex = 4
		Me.btnCancel.Text = "キャンセル"
		Me.btnCancel.UseVisualStyleBackColor = True
		'
		'btnApply
		'
		Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnApply.Location = New System.Drawing.Point(624, 540)
		Me.btnApply.Name = "btnApply"
		Me.btnApply.Size = New System.Drawing.Size(75, 23)
		Me.btnApply.TabIndex = 3
		Me.btnApply.Text = "適用"
		Me.btnApply.UseVisualStyleBackColor = True
		'
		'btnImport
		'
		Me.btnImport.Location = New System.Drawing.Point(13, 541)
		Me.btnImport.Name = "btnImport"
		Me.btnImport.Size = New System.Drawing.Size(75, 23)
		Me.btnImport.TabIndex = 1
		Me.btnImport.Text = "インポート"
		Me.btnImport.UseVisualStyleBackColor = True
		'
		'btnExport
		'
		Me.btnExport.Location = New System.Drawing.Point(94, 541)
		Me.btnExport.Name = "btnExport"
		Me.btnExport.Size = New System.Drawing.Size(75, 23)
		Me.btnExport.TabIndex = 2
		Me.btnExport.Text = "エクスポート"
		Me.btnExport.UseVisualStyleBackColor = True
		'
		'dlgSave
		'
		Me.dlgSave.DefaultExt = "config"
		Me.dlgSave.FileName = "KeyBinds.config"
		Me.dlgSave.Filter = "キーバインドファイル|*.config"
		Me.dlgSave.Title = "キーバインドのエクスポート"
		'
		'dlgOpen
		'
		Me.dlgOpen.DefaultExt = "config"
		Me.dlgOpen.FileName = "KeyBinds.config"
		Me.dlgOpen.Filter = "キーバインドファイル|*.config"
		Me.dlgOpen.Title = "キーバインドのインポート"
		'
		'frmKeyBinds
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.btnCancel
		Me.ClientSize = New System.Drawing.Size(792, 566)
		Me.Controls.Add(Me.btnExport)
		Me.Controls.Add(Me.btnImport)
		Me.Controls.Add(Me.btnApply)
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.lsvKeyBinds)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmKeyBinds"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "キーバインド一覧"
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents lsvKeyBinds As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents btnApply As System.Windows.Forms.Button
	Friend WithEvents btnImport As System.Windows.Forms.Button
	Friend WithEvents btnExport As System.Windows.Forms.Button
	Friend WithEvents dlgSave As System.Windows.Forms.SaveFileDialog
	Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
End Class
