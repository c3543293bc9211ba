<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MessageForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするよう dispose をオーバーライドします。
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MessageForm))
        Me.txtInput = New System.Windows.Forms.TextBox
        Me.btnReference = New System.Windows.Forms.Button
        Me.picIcon = New System.Windows.Forms.PictureBox
        Me.chk1 = New System.Windows.Forms.CheckBox
        Me.btn1 = New System.Windows.Forms.Button
        Me.btn2 = New System.Windows.Forms.Button
        Me.btn3 = New System.Windows.Forms.Button
        Me.group1 = New System.Windows.Forms.GroupBox
        Me.rdo3 = New System.Windows.Forms.RadioButton
        Me.rdo2 = New System.Windows.Forms.RadioButton
        Me.rdo1 = New System.Windows.Forms.RadioButton
        Me.lsv1 = New System.Windows.Forms.ListView
        Me.lblMessage = New System.Windows.Forms.Label
        Me.lblSubMessage = New System.Windows.Forms.Label
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtInput
        '
        Me.txtInput.Location = New System.Drawing.Point(12, 50)
        Me.txtInput.Name = "txtInput"
        Me.txtInput.Size = New System.Drawing.Size(490, 19)
        Me.txtInput.TabIndex = 0
        Me.txtInput.Visible = False
        '
        'btnReference
        '
        Me.btnReference.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReference.Location = New System.Drawing.Point(505, 49)
        Me.btnReference.Name = "btnReference"
        Me.btnReference.Size = New System.Drawing.Size(21, 19)
        Me.btnReference.TabIndex = 1
        Me.btnReference.Text = "..."
        Me.btnReference.UseVisualStyleBackColor = True
        Me.btnReference.Visible = False
        '
        'picIcon
        '
        Me.picIcon.Location = New System.Drawing.Point(4, 4)
        Me.picIcon.Name = "picIcon"
        Me.picIcon.Size = New System.Drawing.Size(32, 32)
        Me.picIcon.TabIndex = 5
        Me.picIcon.TabStop = False
        Me.picIcon.Visible = False
        '
        'chk1
        '
        Me.chk1.AutoSize = True
        Me.chk1.Location = New System.Drawing.Point(12, 138)
        Me.chk1.Name = "chk1"
        Me.chk1.Size = New System.Drawing.Size(86, 16)
        Me.chk1.TabIndex = 7
        Me.chk1.Text = "すべてに適用"
        Me.chk1.UseVisualStyleBackColor = True
        Me.chk1.Visible = False
        '
        'btn1
        '
        Me.btn1.Location = New System.Drawing.Point(288, 134)
        Me.btn1.Name = "btn1"
        Me.btn1.Size = New System.Drawing.Size(75, 23)
        Me.btn1.TabIndex = 8
        Me.btn1.Text = "Button1"
        Me.btn1.UseVisualStyleBackColor = True
        Me.btn1.Visible = False
        '
        'btn2
        '
        Me.btn2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn2.Location = New System.Drawing.Point(369, 134)
        Me.btn2.Name = "btn2"
        Me.btn2.Size = New System.Drawing.Size(75, 23)
        Me.btn2.TabIndex = 9
        Me.btn2.Text = "Button2"
        Me.btn2.UseVisualStyleBackColor = True
        Me.btn2.Visible = False
        '
        'btn3
        '
        Me.btn3.Location = New System.Drawing.Point(450, 134)
        Me.btn3.Name = "btn3"
        Me.btn3.Size = New System.Drawing.Size(75, 23)
        Me.btn3.TabIndex = 10
        Me.btn3.Text = "Button3"
        Me.btn3.UseVisualStyleBackColor = True
        Me.btn3.Visible = False
        '
        'group1
        '
        Me.group1.Controls.Add(Me.rdo3)
        Me.group1.Controls.Add(Me.rdo2)
        Me.group1.Controls.Add(Me.rdo1)
        Me.group1.Location = New System.Drawing.Point(12, 75)
        Me.group1.Name = "group1"
        Me.group1.Size = New System.Drawing.Size(231, 44)
        Me.group1.TabIndex = 2
        Me.group1.TabStop = False
        Me.group1.Text = "group1"
        Me.group1.Visible = False
        '
        'rdo3
        '
        Me.rdo3.AutoSize = True
        Me.rdo3.Location = New System.Drawing.Point(109, 18)
        Me.rdo3.Name = "rdo3"
        Me.rdo3.Size = New System.Drawing.Size(45, 16)
        Me.rdo3.TabIndex = 5
        Me.rdo3.Text = "rdo3"
        Me.rdo3.UseVisualStyleBackColor = True
        Me.rdo3.Visible = False
        '
        'rdo2
        '
        Me.rdo2.AutoSize = True
        Me.rdo2.Location = New System.Drawing.Point(58, 18)
        Me.rdo2.Name = "rdo2"
        Me.rdo2.Size = New System.Drawing.Size(45, 16)
        Me.rdo2.TabIndex = 4
        Me.rdo2.Text = "rdo2"
        Me.rdo2.UseVisualStyleBackColor = True
        Me.rdo2.Visible = False
        '
        'rdo1
        '
        Me.rdo1.AutoSize = True
        Me.rdo1.Checked = True
        Me.rdo1.Location = New System.Drawing.Point(7, 19)
        Me.rdo1.Name = "rdo1"
        Me.rdo1.Size = New System.Drawing.Size(45, 16)
        Me.rdo1.TabIndex = 3
        Me.rdo1.TabStop = True
        Me.rdo1.Text = "rdo1"
        Me.rdo1.UseVisualStyleBackColor = True
        Me.rdo1.Visible = False
        '
        'lsv1
        '
        Me.lsv1.FullRowSelect = True
        Me.lsv1.Location = New System.Drawing.Point(249, 80)
        Me.lsv1.Name = "lsv1"
        Me.lsv1.Size = New System.Drawing.Size(278, 48)
        Me.lsv1.TabIndex = 6
        Me.lsv1.UseCompatibleStateImageBehavior = False
        Me.lsv1.View = System.Windows.Forms.View.Details
        Me.lsv1.Visible = False
        '
        'lblMessage
        '
        Me.lblMessage.AutoEllipsis = True
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Location = New System.Drawing.Point(50, 12)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(50, 12)
        Me.lblMessage.TabIndex = 11
        Me.lblMessage.Text = "Message"
        '
        'lblSubMessage
        '
        Me.lblSubMessage.AutoEllipsis = True
        Me.lblSubMessage.AutoSize = True
        Me.lblSubMessage.Location = New System.Drawing.Point(50, 32)
        Me.lblSubMessage.Name = "lblSubMessage"
        Me.lblSubMessage.Size = New System.Drawing.Size(69, 12)
        Me.lblSubMessage.TabIndex = 11
        Me.lblSubMessage.Text = "SubMessage"
        '
        'MessageForm
        '
        Me.AcceptButton = Me.btn1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btn2
        Me.ClientSize = New System.Drawing.Size(539, 163)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblSubMessage)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.lsv1)
        Me.Controls.Add(Me.group1)
        Me.Controls.Add(Me.btn3)
        Me.Controls.Add(Me.btn2)
        Me.Controls.Add(Me.btn1)
        Me.Controls.Add(Me.chk1)
        Me.Controls.Add(Me.picIcon)
        Me.Controls.Add(Me.btnReference)
        Me.Controls.Add(Me.txtInput)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MessageForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " "
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group1.ResumeLayout(False)
        Me.group1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtInput As System.Windows.Forms.TextBox
    Friend WithEvents btnReference As System.Windows.Forms.Button
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents chk1 As System.Windows.Forms.CheckBox
    Friend WithEvents btn1 As System.Windows.Forms.Button
    Friend WithEvents btn2 As System.Windows.Forms.Button
    Friend WithEvents btn3 As System.Windows.Forms.Button
    Friend WithEvents group1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdo3 As System.Windows.Forms.RadioButton
    Friend WithEvents rdo2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdo1 As System.Windows.Forms.RadioButton
    Friend WithEvents lsv1 As System.Windows.Forms.ListView
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents lblSubMessage As System.Windows.Forms.Label

End Class
