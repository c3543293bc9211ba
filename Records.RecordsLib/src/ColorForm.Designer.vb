<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ColorForm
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
        Me.components = New System.ComponentModel.Container
        Me.tabColor = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.lsvSystemColor = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.imgColor = New System.Windows.Forms.ImageList(Me.components)
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.lsvWebColor = New System.Windows.Forms.ListView
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.picCustomColor = New System.Windows.Forms.PictureBox
        Me.picR = New System.Windows.Forms.PictureBox
        Me.picG = New System.Windows.Forms.PictureBox
        Me.picB = New System.Windows.Forms.PictureBox
        Me.picV = New System.Windows.Forms.PictureBox
        Me.picS = New System.Windows.Forms.PictureBox
        Me.picH = New System.Windows.Forms.PictureBox
        Me.txtV = New System.Windows.Forms.TextBox
        Me.txtB = New System.Windows.Forms.TextBox
        Me.txtS = New System.Windows.Forms.TextBox
        Me.txtG = New System.Windows.Forms.TextBox
        Me.txtH = New System.Windows.Forms.TextBox
        Me.txtR = New System.Windows.Forms.TextBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.txtRGB = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.tabColor.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.picCustomColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picG, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picH, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tabColor
        '
        Me.tabColor.Controls.Add(Me.TabPage1)
        Me.tabColor.Controls.Add(Me.TabPage2)
        Me.tabColor.Controls.Add(Me.TabPage3)
        Me.tabColor.Location = New System.Drawing.Point(4, 4)
        Me.tabColor.Name = "tabColor"
        Me.tabColor.SelectedIndex = 0
        Me.tabColor.Size = New System.Drawing.Size(339, 261)
        Me.tabColor.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lsvSystemColor)
        Me.TabPage1.Location = New System.Drawing.Point(4, 21)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(331, 236)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "システムカラー"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'lsvSystemColor
        '
        Me.lsvSystemColor.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lsvSystemColor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lsvSystemColor.FullRowSelect = True
        Me.lsvSystemColor.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lsvSystemColor.Location = New System.Drawing.Point(3, 3)
        Me.lsvSystemColor.MultiSelect = False
        Me.lsvSystemColor.Name = "lsvSystemColor"
        Me.lsvSystemColor.Size = New System.Drawing.Size(325, 230)
        Me.lsvSystemColor.SmallImageList = Me.imgColor
        Me.lsvSystemColor.TabIndex = 0
        Me.lsvSystemColor.UseCompatibleStateImageBehavior = False
        Me.lsvSystemColor.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "名前"
        Me.ColumnHeader1.Width = 280
        '
        'imgColor
        '
        Me.imgColor.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imgColor.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgColor.TransparentColor = System.Drawing.Color.Transparent
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lsvWebColor)
        Me.TabPage2.Location = New System.Drawing.Point(4, 21)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(331, 236)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "定義済みカラー"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lsvWebColor
        '
        Me.lsvWebColor.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.lsvWebColor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lsvWebColor.FullRowSelect = True
        Me.lsvWebColor.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lsvWebColor.Location = New System.Drawing.Point(3, 3)
        Me.lsvWebColor.MultiSelect = False
        Me.lsvWebColor.Name = "lsvWebColor"
        Me.lsvWebColor.Size = New System.Drawing.Size(325, 230)
        Me.lsvWebColor.SmallImageList = Me.imgColor
        Me.lsvWebColor.TabIndex = 1
        Me.lsvWebColor.UseCompatibleStateImageBehavior = False
        Me.lsvWebColor.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "名前"
        Me.ColumnHeader2.Width = 280
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label6)
        Me.TabPage3.Controls.Add(Me.Label3)
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Controls.Add(Me.Label2)
        Me.TabPage3.Controls.Add(Me.Label4)
        Me.TabPage3.Controls.Add(Me.Label7)
        Me.TabPage3.Controls.Add(Me.Label1)
        Me.TabPage3.Controls.Add(Me.picCustomColor)
        Me.TabPage3.Controls.Add(Me.picR)
        Me.TabPage3.Controls.Add(Me.picG)
        Me.TabPage3.Controls.Add(Me.picB)
        Me.TabPage3.Controls.Add(Me.picV)
        Me.TabPage3.Controls.Add(Me.picS)
        Me.TabPage3.Controls.Add(Me.picH)
        Me.TabPage3.Controls.Add(Me.txtV)
        Me.TabPage3.Controls.Add(Me.txtB)
        Me.TabPage3.Controls.Add(Me.txtS)
        Me.TabPage3.Controls.Add(Me.txtG)
        Me.TabPage3.Controls.Add(Me.txtH)
        Me.TabPage3.Controls.Add(Me.txtRGB)
        Me.TabPage3.Controls.Add(Me.txtR)
        Me.TabPage3.Location = New System.Drawing.Point(4, 21)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(331, 236)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "カスタムカラー"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 178)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(13, 12)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "V"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 103)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(13, 12)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "B"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(9, 153)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 12)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "S"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 78)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(13, 12)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "G"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 128)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(13, 12)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "H"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(13, 12)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "R"
        '
        'picCustomColor
        '
        Me.picCustomColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picCustomColor.Location = New System.Drawing.Point(28, 12)
        Me.picCustomColor.Name = "picCustomColor"
        Me.picCustomColor.Size = New System.Drawing.Size(32, 32)
        Me.picCustomColor.TabIndex = 3
        Me.picCustomColor.TabStop = False
        '
        'picR
        '
        Me.picR.Location = New System.Drawing.Point(71, 50)
        Me.picR.Name = "picR"
        Me.picR.Size = New System.Drawing.Size(256, 19)
        Me.picR.TabIndex = 1
        Me.picR.TabStop = False
        '
        'picG
        '
        Me.picG.Location = New System.Drawing.Point(71, 75)
        Me.picG.Name = "picG"
        Me.picG.Size = New System.Drawing.Size(256, 19)
        Me.picG.TabIndex = 1
        Me.picG.TabStop = False
        '
        'picB
        '
        Me.picB.Location = New System.Drawing.Point(71, 100)
        Me.picB.Name = "picB"
        Me.picB.Size = New System.Drawing.Size(256, 19)
        Me.picB.TabIndex = 1
        Me.picB.TabStop = False
        '
        'picV
        '
        Me.picV.Location = New System.Drawing.Point(71, 175)
        Me.picV.Name = "picV"
        Me.picV.Size = New System.Drawing.Size(256, 19)
        Me.picV.TabIndex = 1
        Me.picV.TabStop = False
        '
        'picS
        '
        Me.picS.Location = New System.Drawing.Point(71, 150)
        Me.picS.Name = "picS"
        Me.picS.Size = New System.Drawing.Size(256, 19)
        Me.picS.TabIndex = 1
        Me.picS.TabStop = False
        '
        'picH
        '
        Me.picH.Location = New System.Drawing.Point(71, 125)
        Me.picH.Name = "picH"
        Me.picH.Size = New System.Drawing.Size(256, 19)
        Me.picH.TabIndex = 1
        Me.picH.TabStop = False
        '
        'txtV
        '
        Me.txtV.Location = New System.Drawing.Point(28, 175)
        Me.txtV.MaxLength = 3
        Me.txtV.Name = "txtV"
        Me.txtV.Size = New System.Drawing.Size(36, 19)
        Me.txtV.TabIndex = 6
        Me.txtV.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtB
        '
        Me.txtB.Location = New System.Drawing.Point(28, 100)
        Me.txtB.MaxLength = 3
        Me.txtB.Name = "txtB"
        Me.txtB.Size = New System.Drawing.Size(36, 19)
        Me.txtB.TabIndex = 3
        Me.txtB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtS
        '
        Me.txtS.Location = New System.Drawing.Point(28, 150)
        Me.txtS.MaxLength = 3
        Me.txtS.Name = "txtS"
        Me.txtS.Size = New System.Drawing.Size(36, 19)
        Me.txtS.TabIndex = 5
        Me.txtS.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtG
        '
        Me.txtG.Location = New System.Drawing.Point(28, 75)
        Me.txtG.MaxLength = 3
        Me.txtG.Name = "txtG"
        Me.txtG.Size = New System.Drawing.Size(36, 19)
        Me.txtG.TabIndex = 2
        Me.txtG.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtH
        '
        Me.txtH.Location = New System.Drawing.Point(28, 125)
        Me.txtH.MaxLength = 3
        Me.txtH.Name = "txtH"
        Me.txtH.Size = New System.Drawing.Size(36, 19)
        Me.txtH.TabIndex = 4
        Me.txtH.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtR
        '
        Me.txtR.Location = New System.Drawing.Point(28, 50)
        Me.txtR.MaxLength = 3
        Me.txtR.Name = "txtR"
        Me.txtR.Size = New System.Drawing.Size(36, 19)
        Me.txtR.TabIndex = 1
        Me.txtR.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(268, 271)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(187, 271)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'txtRGB
        '
        Me.txtRGB.Location = New System.Drawing.Point(104, 19)
        Me.txtRGB.MaxLength = 6
        Me.txtRGB.Name = "txtRGB"
        Me.txtRGB.Size = New System.Drawing.Size(64, 19)
        Me.txtRGB.TabIndex = 0
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(69, 22)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(29, 12)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "RGB"
        '
        'ColorForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(347, 300)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.tabColor)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ColorForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "色の設定"
        Me.tabColor.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        CType(Me.picCustomColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picG, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picH, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabColor As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lsvSystemColor As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents imgColor As System.Windows.Forms.ImageList
    Friend WithEvents lsvWebColor As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents picH As System.Windows.Forms.PictureBox
    Friend WithEvents txtR As System.Windows.Forms.TextBox
    Friend WithEvents picCustomColor As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents picR As System.Windows.Forms.PictureBox
    Friend WithEvents picG As System.Windows.Forms.PictureBox
    Friend WithEvents picB As System.Windows.Forms.PictureBox
    Friend WithEvents picV As System.Windows.Forms.PictureBox
    Friend WithEvents picS As System.Windows.Forms.PictureBox
    Friend WithEvents txtV As System.Windows.Forms.TextBox
    Friend WithEvents txtB As System.Windows.Forms.TextBox
    Friend WithEvents txtS As System.Windows.Forms.TextBox
    Friend WithEvents txtG As System.Windows.Forms.TextBox
    Friend WithEvents txtH As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtRGB As System.Windows.Forms.TextBox
End Class
