<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCopyOption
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCopyOption))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtNewFileName = New System.Windows.Forms.TextBox()
        Me.rdoSkip = New System.Windows.Forms.RadioButton()
        Me.rdoRename = New System.Windows.Forms.RadioButton()
        Me.rdoOverWrite2 = New System.Windows.Forms.RadioButton()
        Me.rdoNewest = New System.Windows.Forms.RadioButton()
        Me.rdoOverWrite = New System.Windows.Forms.RadioButton()
        Me.lblFileName = New System.Windows.Forms.Label()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.chkAll = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(182, 172)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.txtNewFileName)
        Me.GroupBox1.Controls.Add(Me.rdoSkip)
        Me.GroupBox1.Controls.Add(Me.rdoRename)
        Me.GroupBox1.Controls.Add(Me.rdoOverWrite2)
        Me.GroupBox1.Controls.Add(Me.rdoNewest)
        Me.GroupBox1.Controls.Add(Me.rdoOverWrite)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 29)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(326, 137)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "処理方法"
        '
        'txtNewFileName
        '
        Me.txtNewFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNewFileName.Enabled = False
        Me.txtNewFileName.Location = New System.Drawing.Point(168, 83)
        Me.txtNewFileName.Name = "txtNewFileName"
        Me.txtNewFileName.Size = New System.Drawing.Size(152, 19)
        Me.txtNewFileName.TabIndex = 6
        '
        'rdoSkip
        '
        Me.rdoSkip.AutoSize = True
        Me.rdoSkip.Location = New System.Drawing.Point(21, 106)
        Me.rdoSkip.Name = "rdoSkip"
        Me.rdoSkip.Size = New System.Drawing.Size(73, 16)
        Me.rdoSkip.TabIndex = 5
        Me.rdoSkip.Text = "スキップ(&K)"
        Me.rdoSkip.UseVisualStyleBackColor = True
        '
        'rdoRename
        '
        Me.rdoRename.AutoSize = True
        Me.rdoRename.Location = New System.Drawing.Point(21, 84)
        Me.rdoRename.Name = "rdoRename"
        Me.rdoRename.Size = New System.Drawing.Size(141, 16)
        Me.rdoRename.TabIndex = 4
        Me.rdoRename.Text = "名前を変更してコピー(&R)"
        Me.rdoRename.UseVisualStyleBackColor = True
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
        'lblFileName
        '
        Me.lblFileName.AutoSize = True
        Me.lblFileName.Location = New System.Drawing.Point(12, 9)
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Size = New System.Drawing.Size(53, 12)
        Me.lblFileName.TabIndex = 0
        Me.lblFileName.Text = "FileName"
        '
        'btnStop
        '
        Me.btnStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStop.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnStop.Location = New System.Drawing.Point(263, 172)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(75, 23)
        Me.btnStop.TabIndex = 9
        Me.btnStop.Text = "中止(&S)"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'chkAll
        '
        Me.chkAll.AutoSize = True
        Me.chkAll.Location = New System.Drawing.Point(33, 176)
        Me.chkAll.Name = "chkAll"
        Me.chkAll.Size = New System.Drawing.Size(126, 16)
        Me.chkAll.TabIndex = 7
        Me.chkAll.Text = "すべてに適用(SHIFT)"
        Me.chkAll.UseMnemonic = False
        Me.chkAll.UseVisualStyleBackColor = True
        '
        'frmCopyOption
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnStop
        Me.ClientSize = New System.Drawing.Size(350, 201)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkAll)
        Me.Controls.Add(Me.lblFileName)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(1024, 235)
        Me.MinimizeBox = False
        Me.Name = "frmCopyOption"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "同名ファイルの処理"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoOverWrite As System.Windows.Forms.RadioButton
    Friend WithEvents rdoRename As System.Windows.Forms.RadioButton
    Friend WithEvents rdoOverWrite2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoNewest As System.Windows.Forms.RadioButton
    Friend WithEvents txtNewFileName As System.Windows.Forms.TextBox
    Friend WithEvents rdoSkip As System.Windows.Forms.RadioButton
    Friend WithEvents lblFileName As System.Windows.Forms.Label
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents chkAll As System.Windows.Forms.CheckBox
End Class
