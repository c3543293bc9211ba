<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSort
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSort))
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rdoAttribute = New System.Windows.Forms.RadioButton
        Me.rdoLastWriteTime = New System.Windows.Forms.RadioButton
        Me.rdoCreateTime = New System.Windows.Forms.RadioButton
        Me.rdoLength = New System.Windows.Forms.RadioButton
        Me.rdoFileExtension = New System.Windows.Forms.RadioButton
        Me.rdoFileName = New System.Windows.Forms.RadioButton
        Me.chkReverse = New System.Windows.Forms.CheckBox
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(17, 197)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 9
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(98, 197)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdoAttribute)
        Me.GroupBox1.Controls.Add(Me.rdoLastWriteTime)
        Me.GroupBox1.Controls.Add(Me.rdoCreateTime)
        Me.GroupBox1.Controls.Add(Me.rdoLength)
        Me.GroupBox1.Controls.Add(Me.rdoFileExtension)
        Me.GroupBox1.Controls.Add(Me.rdoFileName)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(161, 154)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "ソート方法"
        '
        'rdoAttribute
        '
        Me.rdoAttribute.AutoSize = True
        Me.rdoAttribute.Location = New System.Drawing.Point(15, 106)
        Me.rdoAttribute.Name = "rdoAttribute"
        Me.rdoAttribute.Size = New System.Drawing.Size(63, 16)
        Me.rdoAttribute.TabIndex = 6
        Me.rdoAttribute.TabStop = True
        Me.rdoAttribute.Text = "属性(&A)"
        Me.rdoAttribute.UseVisualStyleBackColor = True
        '
        'rdoLastWriteTime
        '
        Me.rdoLastWriteTime.AutoSize = True
        Me.rdoLastWriteTime.Location = New System.Drawing.Point(15, 62)
        Me.rdoLastWriteTime.Name = "rdoLastWriteTime"
        Me.rdoLastWriteTime.Size = New System.Drawing.Size(87, 16)
        Me.rdoLastWriteTime.TabIndex = 4
        Me.rdoLastWriteTime.TabStop = True
        Me.rdoLastWriteTime.Text = "更新日付(&U)"
        Me.rdoLastWriteTime.UseVisualStyleBackColor = True
        '
        'rdoCreateTime
        '
        Me.rdoCreateTime.AutoSize = True
        Me.rdoCreateTime.Location = New System.Drawing.Point(15, 128)
        Me.rdoCreateTime.Name = "rdoCreateTime"
        Me.rdoCreateTime.Size = New System.Drawing.Size(87, 16)
        Me.rdoCreateTime.TabIndex = 7
        Me.rdoCreateTime.TabStop = True
        Me.rdoCreateTime.Text = "作成日付(&C)"
        Me.rdoCreateTime.UseVisualStyleBackColor = True
        '
        'rdoLength
        '
        Me.rdoLength.AutoSize = True
        Me.rdoLength.Location = New System.Drawing.Point(15, 84)
        Me.rdoLength.Name = "rdoLength"
        Me.rdoLength.Size = New System.Drawing.Size(67, 16)
        Me.rdoLength.TabIndex = 5
        Me.rdoLength.TabStop = True
        Me.rdoLength.Text = "サイズ(&S)"
        Me.rdoLength.UseVisualStyleBackColor = True
        '
        'rdoFileExtension
        '
        Me.rdoFileExtension.AutoSize = True
        Me.rdoFileExtension.Location = New System.Drawing.Point(15, 40)
        Me.rdoFileExtension.Name = "rdoFileExtension"
        Me.rdoFileExtension.Size = New System.Drawing.Size(74, 16)
        Me.rdoFileExtension.TabIndex = 3
        Me.rdoFileExtension.TabStop = True
        Me.rdoFileExtension.Text = "拡張子(&E)"
        Me.rdoFileExtension.UseVisualStyleBackColor = True
        '
        'rdoFileName
        '
        Me.rdoFileName.AutoSize = True
        Me.rdoFileName.Location = New System.Drawing.Point(15, 18)
        Me.rdoFileName.Name = "rdoFileName"
        Me.rdoFileName.Size = New System.Drawing.Size(74, 16)
        Me.rdoFileName.TabIndex = 2
        Me.rdoFileName.TabStop = True
        Me.rdoFileName.Text = "名前順(&F)"
        Me.rdoFileName.UseVisualStyleBackColor = True
        '
        'chkReverse
        '
        Me.chkReverse.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkReverse.AutoSize = True
        Me.chkReverse.Location = New System.Drawing.Point(27, 175)
        Me.chkReverse.Name = "chkReverse"
        Me.chkReverse.Size = New System.Drawing.Size(64, 16)
        Me.chkReverse.TabIndex = 8
        Me.chkReverse.Text = "降順(&R)"
        Me.chkReverse.UseVisualStyleBackColor = True
        '
        'frmSort
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(185, 226)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkReverse)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSort"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ソート"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoAttribute As System.Windows.Forms.RadioButton
    Friend WithEvents rdoLastWriteTime As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCreateTime As System.Windows.Forms.RadioButton
    Friend WithEvents rdoLength As System.Windows.Forms.RadioButton
    Friend WithEvents rdoFileExtension As System.Windows.Forms.RadioButton
    Friend WithEvents rdoFileName As System.Windows.Forms.RadioButton
    Friend WithEvents chkReverse As System.Windows.Forms.CheckBox
End Class
