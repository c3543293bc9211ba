<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDirectoryCompare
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDirectoryCompare))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rdoDate1 = New System.Windows.Forms.RadioButton
        Me.rdoDate3 = New System.Windows.Forms.RadioButton
        Me.rdoDate2 = New System.Windows.Forms.RadioButton
        Me.rdoDate5 = New System.Windows.Forms.RadioButton
        Me.rdoDate4 = New System.Windows.Forms.RadioButton
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.chkDir = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.rdoSize1 = New System.Windows.Forms.RadioButton
        Me.rdoSize2 = New System.Windows.Forms.RadioButton
        Me.rdoSize5 = New System.Windows.Forms.RadioButton
        Me.rdoSize4 = New System.Windows.Forms.RadioButton
        Me.rdoSize3 = New System.Windows.Forms.RadioButton
        Me.chkExist = New System.Windows.Forms.CheckBox
        Me.chkNotExist = New System.Windows.Forms.CheckBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdoDate1)
        Me.GroupBox1.Controls.Add(Me.rdoDate3)
        Me.GroupBox1.Controls.Add(Me.rdoDate2)
        Me.GroupBox1.Controls.Add(Me.rdoDate5)
        Me.GroupBox1.Controls.Add(Me.rdoDate4)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(325, 42)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "日付"
        '
        'rdoDate1
        '
        Me.rdoDate1.AutoSize = True
        Me.rdoDate1.Checked = True
        Me.rdoDate1.Location = New System.Drawing.Point(21, 18)
        Me.rdoDate1.Name = "rdoDate1"
        Me.rdoDate1.Size = New System.Drawing.Size(47, 16)
        Me.rdoDate1.TabIndex = 0
        Me.rdoDate1.TabStop = True
        Me.rdoDate1.Text = "無視"
        Me.rdoDate1.UseVisualStyleBackColor = True
        '
        'rdoDate3
        '
        Me.rdoDate3.AutoSize = True
        Me.rdoDate3.Location = New System.Drawing.Point(139, 18)
        Me.rdoDate3.Name = "rdoDate3"
        Me.rdoDate3.Size = New System.Drawing.Size(47, 16)
        Me.rdoDate3.TabIndex = 2
        Me.rdoDate3.Text = "一致"
        Me.rdoDate3.UseVisualStyleBackColor = True
        '
        'rdoDate2
        '
        Me.rdoDate2.AutoSize = True
        Me.rdoDate2.Location = New System.Drawing.Point(74, 18)
        Me.rdoDate2.Name = "rdoDate2"
        Me.rdoDate2.Size = New System.Drawing.Size(59, 16)
        Me.rdoDate2.TabIndex = 1
        Me.rdoDate2.Text = "不一致"
        Me.rdoDate2.UseVisualStyleBackColor = True
        '
        'rdoDate5
        '
        Me.rdoDate5.AutoSize = True
        Me.rdoDate5.Location = New System.Drawing.Point(252, 18)
        Me.rdoDate5.Name = "rdoDate5"
        Me.rdoDate5.Size = New System.Drawing.Size(45, 16)
        Me.rdoDate5.TabIndex = 4
        Me.rdoDate5.Text = "古い"
        Me.rdoDate5.UseVisualStyleBackColor = True
        '
        'rdoDate4
        '
        Me.rdoDate4.AutoSize = True
        Me.rdoDate4.Location = New System.Drawing.Point(192, 18)
        Me.rdoDate4.Name = "rdoDate4"
        Me.rdoDate4.Size = New System.Drawing.Size(54, 16)
        Me.rdoDate4.TabIndex = 3
        Me.rdoDate4.Text = "新しい"
        Me.rdoDate4.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(267, 177)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(186, 177)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'chkDir
        '
        Me.chkDir.AutoSize = True
        Me.chkDir.Location = New System.Drawing.Point(12, 152)
        Me.chkDir.Name = "chkDir"
        Me.chkDir.Size = New System.Drawing.Size(134, 16)
        Me.chkDir.TabIndex = 4
        Me.chkDir.Text = "ディレクトリ内も検索(&D)"
        Me.chkDir.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rdoSize1)
        Me.GroupBox2.Controls.Add(Me.rdoSize2)
        Me.GroupBox2.Controls.Add(Me.rdoSize5)
        Me.GroupBox2.Controls.Add(Me.rdoSize4)
        Me.GroupBox2.Controls.Add(Me.rdoSize3)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 60)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(325, 42)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "ファイルサイズ"
        '
        'rdoSize1
        '
        Me.rdoSize1.AutoSize = True
        Me.rdoSize1.Checked = True
        Me.rdoSize1.Location = New System.Drawing.Point(21, 18)
        Me.rdoSize1.Name = "rdoSize1"
        Me.rdoSize1.Size = New System.Drawing.Size(47, 16)
        Me.rdoSize1.TabIndex = 0
        Me.rdoSize1.TabStop = True
        Me.rdoSize1.Text = "無視"
        Me.rdoSize1.UseVisualStyleBackColor = True
        '
        'rdoSize2
        '
        Me.rdoSize2.AutoSize = True
        Me.rdoSize2.Location = New System.Drawing.Point(74, 18)
        Me.rdoSize2.Name = "rdoSize2"
        Me.rdoSize2.Size = New System.Drawing.Size(59, 16)
        Me.rdoSize2.TabIndex = 1
        Me.rdoSize2.Text = "不一致"
        Me.rdoSize2.UseVisualStyleBackColor = True
        '
        'rdoSize5
        '
        Me.rdoSize5.AutoSize = True
        Me.rdoSize5.Location = New System.Drawing.Point(252, 18)
        Me.rdoSize5.Name = "rdoSize5"
        Me.rdoSize5.Size = New System.Drawing.Size(54, 16)
        Me.rdoSize5.TabIndex = 4
        Me.rdoSize5.Text = "大きい"
        Me.rdoSize5.UseVisualStyleBackColor = True
        '
        'rdoSize4
        '
        Me.rdoSize4.AutoSize = True
        Me.rdoSize4.Location = New System.Drawing.Point(192, 18)
        Me.rdoSize4.Name = "rdoSize4"
        Me.rdoSize4.Size = New System.Drawing.Size(53, 16)
        Me.rdoSize4.TabIndex = 3
        Me.rdoSize4.Text = "小さい"
        Me.rdoSize4.UseVisualStyleBackColor = True
        '
        'rdoSize3
        '
        Me.rdoSize3.AutoSize = True
        Me.rdoSize3.Location = New System.Drawing.Point(139, 18)
        Me.rdoSize3.Name = "rdoSize3"
        Me.rdoSize3.Size = New System.Drawing.Size(47, 16)
        Me.rdoSize3.TabIndex = 2
        Me.rdoSize3.Text = "一致"
        Me.rdoSize3.UseVisualStyleBackColor = True
        '
        'chkExist
        '
        Me.chkExist.AutoSize = True
        Me.chkExist.Location = New System.Drawing.Point(12, 108)
        Me.chkExist.Name = "chkExist"
        Me.chkExist.Size = New System.Drawing.Size(130, 16)
        Me.chkExist.TabIndex = 2
        Me.chkExist.Text = "追加ファイルの抽出(&1)"
        Me.chkExist.UseVisualStyleBackColor = True
        '
        'chkNotExist
        '
        Me.chkNotExist.AutoSize = True
        Me.chkNotExist.Location = New System.Drawing.Point(12, 130)
        Me.chkNotExist.Name = "chkNotExist"
        Me.chkNotExist.Size = New System.Drawing.Size(130, 16)
        Me.chkNotExist.TabIndex = 3
        Me.chkNotExist.Text = "削除ファイルの抽出(&2)"
        Me.chkNotExist.UseVisualStyleBackColor = True
        '
        'frmDirectoryCompare
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(349, 205)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkNotExist)
        Me.Controls.Add(Me.chkExist)
        Me.Controls.Add(Me.chkDir)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDirectoryCompare"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ディレクトリ比較"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoDate1 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDate4 As System.Windows.Forms.RadioButton
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents chkDir As System.Windows.Forms.CheckBox
    Friend WithEvents rdoDate3 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDate2 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoSize1 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSize2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSize3 As System.Windows.Forms.RadioButton
    Friend WithEvents chkExist As System.Windows.Forms.CheckBox
    Friend WithEvents chkNotExist As System.Windows.Forms.CheckBox
    Friend WithEvents rdoDate5 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSize5 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSize4 As System.Windows.Forms.RadioButton
End Class
