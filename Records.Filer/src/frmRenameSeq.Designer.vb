<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRenameSeq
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRenameSeq))
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rdoBaseCap = New System.Windows.Forms.RadioButton
        Me.rdoBaseLower = New System.Windows.Forms.RadioButton
        Me.rdoBaseUpper = New System.Windows.Forms.RadioButton
        Me.rdoBaseNone = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.rdoExtCap = New System.Windows.Forms.RadioButton
        Me.rdoExtLower = New System.Windows.Forms.RadioButton
        Me.rdoExtNone = New System.Windows.Forms.RadioButton
        Me.rdoExtUpper = New System.Windows.Forms.RadioButton
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.cboFileName = New System.Windows.Forms.ComboBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtStartNum = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtAddNum = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "命名規則"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdoBaseCap)
        Me.GroupBox1.Controls.Add(Me.rdoBaseLower)
        Me.GroupBox1.Controls.Add(Me.rdoBaseUpper)
        Me.GroupBox1.Controls.Add(Me.rdoBaseNone)
        Me.GroupBox1.Location = New System.Drawing.Point(14, 71)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(112, 112)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "ファイル名主部"
        '
        'rdoBaseCap
        '
        Me.rdoBaseCap.AutoSize = True
        Me.rdoBaseCap.Location = New System.Drawing.Point(7, 85)
        Me.rdoBaseCap.Name = "rdoBaseCap"
        Me.rdoBaseCap.Size = New System.Drawing.Size(83, 16)
        Me.rdoBaseCap.TabIndex = 3
        Me.rdoBaseCap.TabStop = True
        Me.rdoBaseCap.Text = "先頭大文字"
        Me.rdoBaseCap.UseVisualStyleBackColor = True
        '
        'rdoBaseLower
        '
        Me.rdoBaseLower.AutoSize = True
        Me.rdoBaseLower.Location = New System.Drawing.Point(7, 63)
        Me.rdoBaseLower.Name = "rdoBaseLower"
        Me.rdoBaseLower.Size = New System.Drawing.Size(59, 16)
        Me.rdoBaseLower.TabIndex = 2
        Me.rdoBaseLower.TabStop = True
        Me.rdoBaseLower.Text = "小文字"
        Me.rdoBaseLower.UseVisualStyleBackColor = True
        '
        'rdoBaseUpper
        '
        Me.rdoBaseUpper.AutoSize = True
        Me.rdoBaseUpper.Location = New System.Drawing.Point(7, 41)
        Me.rdoBaseUpper.Name = "rdoBaseUpper"
        Me.rdoBaseUpper.Size = New System.Drawing.Size(59, 16)
        Me.rdoBaseUpper.TabIndex = 1
        Me.rdoBaseUpper.TabStop = True
        Me.rdoBaseUpper.Text = "大文字"
        Me.rdoBaseUpper.UseVisualStyleBackColor = True
        '
        'rdoBaseNone
        '
        Me.rdoBaseNone.AutoSize = True
        Me.rdoBaseNone.Checked = True
        Me.rdoBaseNone.Location = New System.Drawing.Point(7, 19)
        Me.rdoBaseNone.Name = "rdoBaseNone"
        Me.rdoBaseNone.Size = New System.Drawing.Size(91, 16)
        Me.rdoBaseNone.TabIndex = 0
        Me.rdoBaseNone.TabStop = True
        Me.rdoBaseNone.Text = "命名規則通り"
        Me.rdoBaseNone.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rdoExtCap)
        Me.GroupBox2.Controls.Add(Me.rdoExtLower)
        Me.GroupBox2.Controls.Add(Me.rdoExtNone)
        Me.GroupBox2.Controls.Add(Me.rdoExtUpper)
        Me.GroupBox2.Location = New System.Drawing.Point(132, 71)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(112, 112)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "拡張子"
        '
        'rdoExtCap
        '
        Me.rdoExtCap.AutoSize = True
        Me.rdoExtCap.Location = New System.Drawing.Point(7, 85)
        Me.rdoExtCap.Name = "rdoExtCap"
        Me.rdoExtCap.Size = New System.Drawing.Size(83, 16)
        Me.rdoExtCap.TabIndex = 3
        Me.rdoExtCap.TabStop = True
        Me.rdoExtCap.Text = "先頭大文字"
        Me.rdoExtCap.UseVisualStyleBackColor = True
        '
        'rdoExtLower
        '
        Me.rdoExtLower.AutoSize = True
        Me.rdoExtLower.Location = New System.Drawing.Point(7, 63)
        Me.rdoExtLower.Name = "rdoExtLower"
        Me.rdoExtLower.Size = New System.Drawing.Size(59, 16)
        Me.rdoExtLower.TabIndex = 2
        Me.rdoExtLower.TabStop = True
        Me.rdoExtLower.Text = "小文字"
        Me.rdoExtLower.UseVisualStyleBackColor = True
        '
        'rdoExtNone
        '
        Me.rdoExtNone.AutoSize = True
        Me.rdoExtNone.Checked = True
        Me.rdoExtNone.Location = New System.Drawing.Point(7, 18)
        Me.rdoExtNone.Name = "rdoExtNone"
        Me.rdoExtNone.Size = New System.Drawing.Size(91, 16)
        Me.rdoExtNone.TabIndex = 0
        Me.rdoExtNone.TabStop = True
        Me.rdoExtNone.Text = "命名規則通り"
        Me.rdoExtNone.UseVisualStyleBackColor = True
        '
        'rdoExtUpper
        '
        Me.rdoExtUpper.AutoSize = True
        Me.rdoExtUpper.Location = New System.Drawing.Point(7, 40)
        Me.rdoExtUpper.Name = "rdoExtUpper"
        Me.rdoExtUpper.Size = New System.Drawing.Size(59, 16)
        Me.rdoExtUpper.TabIndex = 1
        Me.rdoExtUpper.TabStop = True
        Me.rdoExtUpper.Text = "大文字"
        Me.rdoExtUpper.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.txtAddNum)
        Me.GroupBox3.Controls.Add(Me.txtStartNum)
        Me.GroupBox3.Location = New System.Drawing.Point(250, 71)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(120, 112)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "連番(<No>使用時)"
        '
        'cboFileName
        '
        Me.cboFileName.FormattingEnabled = True
        Me.cboFileName.Items.AddRange(New Object() {"File<No:0000>.ext", "<F:r><F:e>", "<F:r>_<No><F:e>", "<F:r>_<No:0000><F:e>"})
        Me.cboFileName.Location = New System.Drawing.Point(77, 12)
        Me.cboFileName.Name = "cboFileName"
        Me.cboFileName.Size = New System.Drawing.Size(293, 20)
        Me.cboFileName.TabIndex = 0
        Me.cboFileName.Text = "File<No:0000>.ext"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(297, 189)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(216, 189)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(59, 35)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(128, 24)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "<F:r> - 元ファイル主部" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "<F:e> - 元ファイル拡" & _
            "張子"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(193, 35)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(135, 24)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "<No> - 連番" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "<No:0000> - 0で桁数指定"
        '
        'txtStartNum
        '
        Me.txtStartNum.Location = New System.Drawing.Point(66, 16)
        Me.txtStartNum.MaxLength = 6
        Me.txtStartNum.Name = "txtStartNum"
        Me.txtStartNum.Size = New System.Drawing.Size(45, 19)
        Me.txtStartNum.TabIndex = 0
        Me.txtStartNum.Text = "1"
        Me.txtStartNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 19)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 12)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "開始番号"
        '
        'txtAddNum
        '
        Me.txtAddNum.Location = New System.Drawing.Point(66, 41)
        Me.txtAddNum.MaxLength = 6
        Me.txtAddNum.Name = "txtAddNum"
        Me.txtAddNum.Size = New System.Drawing.Size(45, 19)
        Me.txtAddNum.TabIndex = 1
        Me.txtAddNum.Text = "1"
        Me.txtAddNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 44)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(29, 12)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "増分"
        '
        'frmRenameSeq
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(379, 220)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.cboFileName)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRenameSeq"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "連番リネーム"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoBaseCap As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBaseLower As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBaseUpper As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoExtCap As System.Windows.Forms.RadioButton
    Friend WithEvents rdoExtLower As System.Windows.Forms.RadioButton
    Friend WithEvents rdoExtNone As System.Windows.Forms.RadioButton
    Friend WithEvents rdoExtUpper As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cboFileName As System.Windows.Forms.ComboBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents rdoBaseNone As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtAddNum As System.Windows.Forms.TextBox
    Friend WithEvents txtStartNum As System.Windows.Forms.TextBox
End Class
