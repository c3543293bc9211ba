<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRename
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
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtNewFileName As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkSystem As System.Windows.Forms.CheckBox
    Friend WithEvents chkArchive As System.Windows.Forms.CheckBox
    Friend WithEvents chkHidden As System.Windows.Forms.CheckBox
    Friend WithEvents chkReadonly As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtCreateTime As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtLastWriteTime As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents chkSubTime As System.Windows.Forms.CheckBox
    Friend WithEvents chkSubAttribute As System.Windows.Forms.CheckBox
    Friend WithEvents btnFileName As System.Windows.Forms.Button
    Friend WithEvents mnuFileName As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mniFileName_Upper As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mniFileName_Lower As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mniFileName_ExtUpper As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mniFileName_ExtLower As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnCreateTime As System.Windows.Forms.Button
    Friend WithEvents btnLastWriteTime As System.Windows.Forms.Button
    Friend WithEvents mnuLastWriteTime As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mniLastWriteTime_Now As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mniLastWriteTime_Zero As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCreateTime As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mniCreateTime_Now As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mniCreateTime_Zero As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mniFileName_None As System.Windows.Forms.ToolStripMenuItem
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRename))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnFileName = New System.Windows.Forms.Button()
        Me.txtNewFileName = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkSystem = New System.Windows.Forms.CheckBox()
        Me.chkArchive = New System.Windows.Forms.CheckBox()
        Me.chkHidden = New System.Windows.Forms.CheckBox()
        Me.chkReadonly = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.btnCreateTime = New System.Windows.Forms.Button()
        Me.btnLastWriteTime = New System.Windows.Forms.Button()
        Me.txtCreateTime = New System.Windows.Forms.MaskedTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtLastWriteTime = New System.Windows.Forms.MaskedTextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.chkSubTime = New System.Windows.Forms.CheckBox()
        Me.chkSubAttribute = New System.Windows.Forms.CheckBox()
        Me.mnuFileName = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mniFileName_None = New System.Windows.Forms.ToolStripMenuItem()
        Me.mniFileName_Upper = New System.Windows.Forms.ToolStripMenuItem()
        Me.mniFileName_Lower = New System.Windows.Forms.ToolStripMenuItem()
        Me.mniFileName_ExtUpper = New System.Windows.Forms.ToolStripMenuItem()
        Me.mniFileName_ExtLower = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLastWriteTime = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mniLastWriteTime_Now = New System.Windows.Forms.ToolStripMenuItem()
        Me.mniLastWriteTime_Zero = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCreateTime = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mniCreateTime_Now = New System.Windows.Forms.ToolStripMenuItem()
        Me.mniCreateTime_Zero = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.mnuFileName.SuspendLayout()
        Me.mnuLastWriteTime.SuspendLayout()
        Me.mnuCreateTime.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.btnFileName)
        Me.GroupBox1.Controls.Add(Me.txtNewFileName)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(254, 49)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "ファイル名"
        '
        'btnFileName
        '
        Me.btnFileName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFileName.Location = New System.Drawing.Point(226, 18)
        Me.btnFileName.Name = "btnFileName"
        Me.btnFileName.Size = New System.Drawing.Size(22, 19)
        Me.btnFileName.TabIndex = 2
        Me.btnFileName.Text = "..."
        Me.btnFileName.UseVisualStyleBackColor = True
        '
        'txtNewFileName
        '
        Me.txtNewFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNewFileName.Location = New System.Drawing.Point(6, 18)
        Me.txtNewFileName.Name = "txtNewFileName"
        Me.txtNewFileName.Size = New System.Drawing.Size(216, 19)
        Me.txtNewFileName.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.chkSystem)
        Me.GroupBox2.Controls.Add(Me.chkArchive)
        Me.GroupBox2.Controls.Add(Me.chkHidden)
        Me.GroupBox2.Controls.Add(Me.chkReadonly)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 67)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(254, 65)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "属性"
        '
        'chkSystem
        '
        Me.chkSystem.AutoSize = True
        Me.chkSystem.Location = New System.Drawing.Point(6, 40)
        Me.chkSystem.Name = "chkSystem"
        Me.chkSystem.Size = New System.Drawing.Size(77, 16)
        Me.chkSystem.TabIndex = 5
        Me.chkSystem.Text = "システム(&S)"
        Me.chkSystem.UseVisualStyleBackColor = True
        '
        'chkArchive
        '
        Me.chkArchive.AutoSize = True
        Me.chkArchive.Location = New System.Drawing.Point(119, 40)
        Me.chkArchive.Name = "chkArchive"
        Me.chkArchive.Size = New System.Drawing.Size(86, 16)
        Me.chkArchive.TabIndex = 6
        Me.chkArchive.Text = "アーカイブ(&A)"
        Me.chkArchive.UseVisualStyleBackColor = True
        '
        'chkHidden
        '
        Me.chkHidden.AutoSize = True
        Me.chkHidden.Location = New System.Drawing.Point(119, 18)
        Me.chkHidden.Name = "chkHidden"
        Me.chkHidden.Size = New System.Drawing.Size(107, 16)
        Me.chkHidden.TabIndex = 4
        Me.chkHidden.Text = "隠しファイル用(&H)"
        Me.chkHidden.UseVisualStyleBackColor = True
        '
        'chkReadonly
        '
        Me.chkReadonly.AutoSize = True
        Me.chkReadonly.Location = New System.Drawing.Point(6, 18)
        Me.chkReadonly.Name = "chkReadonly"
        Me.chkReadonly.Size = New System.Drawing.Size(107, 16)
        Me.chkReadonly.TabIndex = 3
        Me.chkReadonly.Text = "読み取り専用(&R)"
        Me.chkReadonly.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.btnCreateTime)
        Me.GroupBox3.Controls.Add(Me.btnLastWriteTime)
        Me.GroupBox3.Controls.Add(Me.txtCreateTime)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.txtLastWriteTime)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 160)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(254, 71)
        Me.GroupBox3.TabIndex = 8
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "時間"
        '
        'btnCreateTime
        '
        Me.btnCreateTime.Location = New System.Drawing.Point(222, 43)
        Me.btnCreateTime.Name = "btnCreateTime"
        Me.btnCreateTime.Size = New System.Drawing.Size(23, 19)
        Me.btnCreateTime.TabIndex = 12
        Me.btnCreateTime.Text = "..."
        Me.btnCreateTime.UseVisualStyleBackColor = True
        '
        'btnLastWriteTime
        '
        Me.btnLastWriteTime.Location = New System.Drawing.Point(222, 18)
        Me.btnLastWriteTime.Name = "btnLastWriteTime"
        Me.btnLastWriteTime.Size = New System.Drawing.Size(23, 19)
        Me.btnLastWriteTime.TabIndex = 10
        Me.btnLastWriteTime.Text = "..."
        Me.btnLastWriteTime.UseVisualStyleBackColor = True
        '
        'txtCreateTime
        '
        Me.txtCreateTime.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtCreateTime.Location = New System.Drawing.Point(82, 43)
        Me.txtCreateTime.Mask = "0000/00/00 00:00:00"
        Me.txtCreateTime.Name = "txtCreateTime"
        Me.txtCreateTime.Size = New System.Drawing.Size(138, 19)
        Me.txtCreateTime.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "作成日時(&C)"
        '
        'txtLastWriteTime
        '
        Me.txtLastWriteTime.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtLastWriteTime.Location = New System.Drawing.Point(82, 18)
        Me.txtLastWriteTime.Mask = "0000/00/00 00:00:00"
        Me.txtLastWriteTime.Name = "txtLastWriteTime"
        Me.txtLastWriteTime.Size = New System.Drawing.Size(138, 19)
        Me.txtLastWriteTime.TabIndex = 9
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 12)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "更新日付(&U)"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(189, 259)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 15
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(108, 259)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 14
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'chkSubTime
        '
        Me.chkSubTime.AutoSize = True
        Me.chkSubTime.Location = New System.Drawing.Point(18, 237)
        Me.chkSubTime.Name = "chkSubTime"
        Me.chkSubTime.Size = New System.Drawing.Size(134, 16)
        Me.chkSubTime.TabIndex = 13
        Me.chkSubTime.Text = "サブディレクトリにも適用"
        Me.chkSubTime.UseVisualStyleBackColor = True
        Me.chkSubTime.Visible = False
        '
        'chkSubAttribute
        '
        Me.chkSubAttribute.AutoSize = True
        Me.chkSubAttribute.Location = New System.Drawing.Point(18, 138)
        Me.chkSubAttribute.Name = "chkSubAttribute"
        Me.chkSubAttribute.Size = New System.Drawing.Size(134, 16)
        Me.chkSubAttribute.TabIndex = 7
        Me.chkSubAttribute.Text = "サブディレクトリにも適用"
        Me.chkSubAttribute.UseVisualStyleBackColor = True
        Me.chkSubAttribute.Visible = False
        '
        'mnuFileName
        '
        Me.mnuFileName.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mniFileName_None, Me.mniFileName_Upper, Me.mniFileName_Lower, Me.mniFileName_ExtUpper, Me.mniFileName_ExtLower})
        Me.mnuFileName.Name = "mnuFileName"
        Me.mnuFileName.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.mnuFileName.Size = New System.Drawing.Size(180, 114)
        '
        'mniFileName_None
        '
        Me.mniFileName_None.Name = "mniFileName_None"
        Me.mniFileName_None.Size = New System.Drawing.Size(179, 22)
        Me.mniFileName_None.Text = "何もしない"
        Me.mniFileName_None.Visible = False
        '
        'mniFileName_Upper
        '
        Me.mniFileName_Upper.Name = "mniFileName_Upper"
        Me.mniFileName_Upper.Size = New System.Drawing.Size(179, 22)
        Me.mniFileName_Upper.Text = "すべて大文字にする"
        '
        'mniFileName_Lower
        '
        Me.mniFileName_Lower.Name = "mniFileName_Lower"
        Me.mniFileName_Lower.Size = New System.Drawing.Size(179, 22)
        Me.mniFileName_Lower.Text = "すべて小文字にする"
        '
        'mniFileName_ExtUpper
        '
        Me.mniFileName_ExtUpper.Name = "mniFileName_ExtUpper"
        Me.mniFileName_ExtUpper.Size = New System.Drawing.Size(179, 22)
        Me.mniFileName_ExtUpper.Text = "拡張子を大文字にする"
        '
        'mniFileName_ExtLower
        '
        Me.mniFileName_ExtLower.Name = "mniFileName_ExtLower"
        Me.mniFileName_ExtLower.Size = New System.Drawing.Size(179, 22)
        Me.mniFileName_ExtLower.Text = "拡張子を小文字にする"
        '
        'mnuLastWriteTime
        '
        Me.mnuLastWriteTime.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mniLastWriteTime_Now, Me.mniLastWriteTime_Zero})
        Me.mnuLastWriteTime.Name = "mnuLastWriteTime"
        Me.mnuLastWriteTime.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.mnuLastWriteTime.Size = New System.Drawing.Size(119, 48)
        '
        'mniLastWriteTime_Now
        '
        Me.mniLastWriteTime_Now.Name = "mniLastWriteTime_Now"
        Me.mniLastWriteTime_Now.Size = New System.Drawing.Size(118, 22)
        Me.mniLastWriteTime_Now.Text = "現在時刻"
        '
        'mniLastWriteTime_Zero
        '
        Me.mniLastWriteTime_Zero.Name = "mniLastWriteTime_Zero"
        Me.mniLastWriteTime_Zero.Size = New System.Drawing.Size(118, 22)
        Me.mniLastWriteTime_Zero.Text = "00:00:00"
        '
        'mnuCreateTime
        '
        Me.mnuCreateTime.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mniCreateTime_Now, Me.mniCreateTime_Zero})
        Me.mnuCreateTime.Name = "mnuLastWriteTime"
        Me.mnuCreateTime.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.mnuCreateTime.Size = New System.Drawing.Size(119, 48)
        '
        'mniCreateTime_Now
        '
        Me.mniCreateTime_Now.Name = "mniCreateTime_Now"
        Me.mniCreateTime_Now.Size = New System.Drawing.Size(118, 22)
        Me.mniCreateTime_Now.Text = "現在時刻"
        '
        'mniCreateTime_Zero
        '
        Me.mniCreateTime_Zero.Name = "mniCreateTime_Zero"
        Me.mniCreateTime_Zero.Size = New System.Drawing.Size(118, 22)
        Me.mniCreateTime_Zero.Text = "00:00:00"
        '
        'frmRename
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(273, 288)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkSubAttribute)
        Me.Controls.Add(Me.chkSubTime)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(1024, 322)
        Me.MinimizeBox = False
        Me.Name = "frmRename"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "名前の変更"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.mnuFileName.ResumeLayout(False)
        Me.mnuLastWriteTime.ResumeLayout(False)
        Me.mnuCreateTime.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
