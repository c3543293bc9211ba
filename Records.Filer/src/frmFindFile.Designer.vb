<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFindFile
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFindFile))
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblDate1Month = New System.Windows.Forms.Label
        Me.lblDate1Week = New System.Windows.Forms.Label
        Me.lblDate1Day = New System.Windows.Forms.Label
        Me.rdoDate1Month = New System.Windows.Forms.RadioButton
        Me.rdoDate1Week = New System.Windows.Forms.RadioButton
        Me.rdoDate1Day = New System.Windows.Forms.RadioButton
        Me.rdoDateValue = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtToDate = New System.Windows.Forms.MaskedTextBox
        Me.txtFromDate = New System.Windows.Forms.MaskedTextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtToSize = New System.Windows.Forms.TextBox
        Me.txtFromSize = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnSearch = New System.Windows.Forms.Button
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtKeyword = New System.Windows.Forms.TextBox
        Me.cboFileName = New System.Windows.Forms.ComboBox
        Me.cboFindMethod = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.chkNotIgnore = New System.Windows.Forms.CheckBox
        Me.cboExtractCondition = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(51, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ファイル名"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(67, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(267, 12)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "※ワイルドカード可、カンマまたはスペースで区切れます。"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblDate1Month)
        Me.GroupBox1.Controls.Add(Me.lblDate1Week)
        Me.GroupBox1.Controls.Add(Me.lblDate1Day)
        Me.GroupBox1.Controls.Add(Me.rdoDate1Month)
        Me.GroupBox1.Controls.Add(Me.rdoDate1Week)
        Me.GroupBox1.Controls.Add(Me.rdoDate1Day)
        Me.GroupBox1.Controls.Add(Me.rdoDateValue)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtToDate)
        Me.GroupBox1.Controls.Add(Me.txtFromDate)
        Me.GroupBox1.Location = New System.Drawing.Point(18, 135)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(348, 112)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "日付"
        '
        'lblDate1Month
        '
        Me.lblDate1Month.AutoSize = True
        Me.lblDate1Month.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblDate1Month.Location = New System.Drawing.Point(96, 89)
        Me.lblDate1Month.Name = "lblDate1Month"
        Me.lblDate1Month.Size = New System.Drawing.Size(83, 12)
        Me.lblDate1Month.TabIndex = 3
        Me.lblDate1Month.Text = "yyyy/mm/dd ～"
        '
        'lblDate1Week
        '
        Me.lblDate1Week.AutoSize = True
        Me.lblDate1Week.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblDate1Week.Location = New System.Drawing.Point(96, 67)
        Me.lblDate1Week.Name = "lblDate1Week"
        Me.lblDate1Week.Size = New System.Drawing.Size(83, 12)
        Me.lblDate1Week.TabIndex = 3
        Me.lblDate1Week.Text = "yyyy/mm/dd ～"
        '
        'lblDate1Day
        '
        Me.lblDate1Day.AutoSize = True
        Me.lblDate1Day.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblDate1Day.Location = New System.Drawing.Point(96, 45)
        Me.lblDate1Day.Name = "lblDate1Day"
        Me.lblDate1Day.Size = New System.Drawing.Size(83, 12)
        Me.lblDate1Day.TabIndex = 3
        Me.lblDate1Day.Text = "yyyy/mm/dd ～"
        '
        'rdoDate1Month
        '
        Me.rdoDate1Month.AutoSize = True
        Me.rdoDate1Month.Location = New System.Drawing.Point(6, 87)
        Me.rdoDate1Month.Name = "rdoDate1Month"
        Me.rdoDate1Month.Size = New System.Drawing.Size(79, 16)
        Me.rdoDate1Month.TabIndex = 3
        Me.rdoDate1Month.Text = "過去一ヶ月"
        Me.rdoDate1Month.UseVisualStyleBackColor = True
        '
        'rdoDate1Week
        '
        Me.rdoDate1Week.AutoSize = True
        Me.rdoDate1Week.Location = New System.Drawing.Point(6, 65)
        Me.rdoDate1Week.Name = "rdoDate1Week"
        Me.rdoDate1Week.Size = New System.Drawing.Size(77, 16)
        Me.rdoDate1Week.TabIndex = 2
        Me.rdoDate1Week.Text = "過去1週間"
        Me.rdoDate1Week.UseVisualStyleBackColor = True
        '
        'rdoDate1Day
        '
        Me.rdoDate1Day.AutoSize = True
        Me.rdoDate1Day.Location = New System.Drawing.Point(6, 43)
        Me.rdoDate1Day.Name = "rdoDate1Day"
        Me.rdoDate1Day.Size = New System.Drawing.Size(65, 16)
        Me.rdoDate1Day.TabIndex = 1
        Me.rdoDate1Day.Text = "過去1日"
        Me.rdoDate1Day.UseVisualStyleBackColor = True
        '
        'rdoDateValue
        '
        Me.rdoDateValue.AutoSize = True
        Me.rdoDateValue.Checked = True
        Me.rdoDateValue.Cursor = System.Windows.Forms.Cursors.Default
        Me.rdoDateValue.Location = New System.Drawing.Point(6, 21)
        Me.rdoDateValue.Name = "rdoDateValue"
        Me.rdoDateValue.Size = New System.Drawing.Size(71, 16)
        Me.rdoDateValue.TabIndex = 0
        Me.rdoDateValue.TabStop = True
        Me.rdoDateValue.Text = "日付指定"
        Me.rdoDateValue.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(181, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(17, 12)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "～"
        '
        'txtToDate
        '
        Me.txtToDate.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtToDate.Location = New System.Drawing.Point(204, 20)
        Me.txtToDate.Mask = "0000/00/00"
        Me.txtToDate.Name = "txtToDate"
        Me.txtToDate.Size = New System.Drawing.Size(80, 19)
        Me.txtToDate.TabIndex = 5
        '
        'txtFromDate
        '
        Me.txtFromDate.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtFromDate.Location = New System.Drawing.Point(95, 20)
        Me.txtFromDate.Mask = "0000/00/00"
        Me.txtFromDate.Name = "txtFromDate"
        Me.txtFromDate.Size = New System.Drawing.Size(80, 19)
        Me.txtFromDate.TabIndex = 4
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.txtToSize)
        Me.GroupBox2.Controls.Add(Me.txtFromSize)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 253)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(348, 67)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "サイズ"
        '
        'txtToSize
        '
        Me.txtToSize.Location = New System.Drawing.Point(135, 18)
        Me.txtToSize.Name = "txtToSize"
        Me.txtToSize.Size = New System.Drawing.Size(100, 19)
        Me.txtToSize.TabIndex = 1
        Me.txtToSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtFromSize
        '
        Me.txtFromSize.Location = New System.Drawing.Point(6, 18)
        Me.txtFromSize.Name = "txtFromSize"
        Me.txtFromSize.Size = New System.Drawing.Size(100, 19)
        Me.txtFromSize.TabIndex = 0
        Me.txtFromSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(112, 21)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(17, 12)
        Me.Label7.TabIndex = 1
        Me.Label7.Text = "～"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 40)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(257, 12)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "※デフォルトKB、末尾にMB/GBで単位が変わります。"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(289, 326)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnSearch
        '
        Me.btnSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSearch.Location = New System.Drawing.Point(208, 326)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(75, 23)
        Me.btnSearch.TabIndex = 8
        Me.btnSearch.Text = "検索開始"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 52)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(53, 12)
        Me.Label9.TabIndex = 5
        Me.Label9.Text = "キーワード"
        '
        'txtKeyword
        '
        Me.txtKeyword.Location = New System.Drawing.Point(69, 49)
        Me.txtKeyword.MaxLength = 128
        Me.txtKeyword.Name = "txtKeyword"
        Me.txtKeyword.Size = New System.Drawing.Size(291, 19)
        Me.txtKeyword.TabIndex = 1
        '
        'cboFileName
        '
        Me.cboFileName.FormattingEnabled = True
        Me.cboFileName.Location = New System.Drawing.Point(69, 11)
        Me.cboFileName.Name = "cboFileName"
        Me.cboFileName.Size = New System.Drawing.Size(291, 20)
        Me.cboFileName.TabIndex = 0
        '
        'cboFindMethod
        '
        Me.cboFindMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFindMethod.FormattingEnabled = True
        Me.cboFindMethod.Items.AddRange(New Object() {"通常", "ワイルドカード", "正規表現"})
        Me.cboFindMethod.Location = New System.Drawing.Point(127, 86)
        Me.cboFindMethod.Name = "cboFindMethod"
        Me.cboFindMethod.Size = New System.Drawing.Size(161, 20)
        Me.cboFindMethod.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(70, 89)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 12)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "検索方法"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(67, 71)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(160, 12)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "※スペースで複数に区切れます。"
        '
        'chkNotIgnore
        '
        Me.chkNotIgnore.AutoSize = True
        Me.chkNotIgnore.Location = New System.Drawing.Point(294, 89)
        Me.chkNotIgnore.Name = "chkNotIgnore"
        Me.chkNotIgnore.Size = New System.Drawing.Size(72, 16)
        Me.chkNotIgnore.TabIndex = 4
        Me.chkNotIgnore.Text = "完全一致"
        Me.chkNotIgnore.UseVisualStyleBackColor = True
        '
        'cboExtractCondition
        '
        Me.cboExtractCondition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboExtractCondition.FormattingEnabled = True
        Me.cboExtractCondition.Items.AddRange(New Object() {"いずれかをファイル内に含む", "すべてをファイル内に含む", "いずれかを行内に含む・GREP", "すべてを行内に含む・GREP"})
        Me.cboExtractCondition.Location = New System.Drawing.Point(127, 112)
        Me.cboExtractCondition.Name = "cboExtractCondition"
        Me.cboExtractCondition.Size = New System.Drawing.Size(233, 20)
        Me.cboExtractCondition.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(70, 115)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(53, 12)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "抽出条件"
        '
        'frmFindFile
        '
        Me.AcceptButton = Me.btnSearch
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(374, 354)
        Me.ControlBox = False
        Me.Controls.Add(Me.cboExtractCondition)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.chkNotIgnore)
        Me.Controls.Add(Me.cboFindMethod)
        Me.Controls.Add(Me.cboFileName)
        Me.Controls.Add(Me.txtKeyword)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFindFile"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ファイル検索"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents txtToDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtFromDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblDate1Month As System.Windows.Forms.Label
    Friend WithEvents lblDate1Week As System.Windows.Forms.Label
    Friend WithEvents lblDate1Day As System.Windows.Forms.Label
    Friend WithEvents rdoDate1Month As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDate1Week As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDate1Day As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDateValue As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtToSize As System.Windows.Forms.TextBox
    Friend WithEvents txtFromSize As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtKeyword As System.Windows.Forms.TextBox
    Friend WithEvents cboFileName As System.Windows.Forms.ComboBox
    Friend WithEvents cboFindMethod As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkNotIgnore As System.Windows.Forms.CheckBox
    Friend WithEvents cboExtractCondition As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
