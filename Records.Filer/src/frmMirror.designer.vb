<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMirror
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
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMirror))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rdoSkip = New System.Windows.Forms.RadioButton
        Me.rdoOverWrite2 = New System.Windows.Forms.RadioButton
        Me.rdoNewest = New System.Windows.Forms.RadioButton
        Me.rdoOverWrite = New System.Windows.Forms.RadioButton
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.chkNonDelete = New System.Windows.Forms.CheckBox
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdoSkip)
        Me.GroupBox1.Controls.Add(Me.rdoOverWrite2)
        Me.GroupBox1.Controls.Add(Me.rdoNewest)
        Me.GroupBox1.Controls.Add(Me.rdoOverWrite)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(330, 109)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "同名ファイルの扱い"
        '
        'rdoSkip
        '
        Me.rdoSkip.AutoSize = True
        Me.rdoSkip.Location = New System.Drawing.Point(21, 84)
        Me.rdoSkip.Name = "rdoSkip"
        Me.rdoSkip.Size = New System.Drawing.Size(73, 16)
        Me.rdoSkip.TabIndex = 5
        Me.rdoSkip.Text = "スキップ(&K)"
        Me.rdoSkip.UseVisualStyleBackColor = True
        '
        'rdoOverWrite2
        '
        Me.rdoOverWrite2.AutoSize = True
        Me.rdoOverWrite2.Location = New System.Drawing.Point(21, 62)
        Me.rdoOverWrite2.Name = "rdoOverWrite2"
        Me.rdoOverWrite2.Size = New System.Drawing.Size(95, 16)
        Me.rdoOverWrite2.TabIndex = 3
        Me.rdoOverWrite2.Text = "強制上書き(&F)"
        Me.rdoOverWrite2.UseVisualStyleBackColor = True
        '
        'rdoNewest
        '
        Me.rdoNewest.AutoSize = True
        Me.rdoNewest.Checked = True
        Me.rdoNewest.Location = New System.Drawing.Point(21, 18)
        Me.rdoNewest.Name = "rdoNewest"
        Me.rdoNewest.Size = New System.Drawing.Size(108, 16)
        Me.rdoNewest.TabIndex = 1
        Me.rdoNewest.TabStop = True
        Me.rdoNewest.Text = "最新ならコピー(&N)"
        Me.rdoNewest.UseVisualStyleBackColor = True
        '
        'rdoOverWrite
        '
        Me.rdoOverWrite.AutoSize = True
        Me.rdoOverWrite.Location = New System.Drawing.Point(21, 40)
        Me.rdoOverWrite.Name = "rdoOverWrite"
        Me.rdoOverWrite.Size = New System.Drawing.Size(72, 16)
        Me.rdoOverWrite.TabIndex = 2
        Me.rdoOverWrite.Text = "上書き(&O)"
        Me.rdoOverWrite.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(267, 147)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(186, 147)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 11
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'chkNonDelete
        '
        Me.chkNonDelete.AutoSize = True
        Me.chkNonDelete.Location = New System.Drawing.Point(33, 127)
        Me.chkNonDelete.Name = "chkNonDelete"
        Me.chkNonDelete.Size = New System.Drawing.Size(87, 16)
        Me.chkNonDelete.TabIndex = 13
        Me.chkNonDelete.Text = "削除はしない"
        Me.chkNonDelete.UseVisualStyleBackColor = True
        '
        'frmMirror
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(349, 179)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkNonDelete)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMirror"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ミラーリング"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoOverWrite2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoNewest As System.Windows.Forms.RadioButton
    Friend WithEvents rdoOverWrite As System.Windows.Forms.RadioButton
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents rdoSkip As System.Windows.Forms.RadioButton
    Friend WithEvents chkNonDelete As System.Windows.Forms.CheckBox
End Class
