Imports System.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigEditor2
    Inherits System.Windows.Forms.UserControl

    'UserControl は Dispose をオーバーライドしてコンポーネントのリストをクリーンアップします。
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
        Me.components = New System.ComponentModel.Container()
        Me.trvCategory = New System.Windows.Forms.TreeView()
        Me.mnuCategory = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuCategory_Add = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCategory_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCategory_Reset = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCategory_Import = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCategory_Export = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlDetail = New System.Windows.Forms.Panel()
        Me.btnCategoryUp = New System.Windows.Forms.Button()
        Me.btnCategoryDown = New System.Windows.Forms.Button()
        Me.btnCategoryDelete = New System.Windows.Forms.Button()
        Me.btnCategoryAdd = New System.Windows.Forms.Button()
        Me.dlgColor = New System.Windows.Forms.ColorDialog()
        Me.dlgFont = New System.Windows.Forms.FontDialog()
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog()
        Me.dlgSave = New System.Windows.Forms.SaveFileDialog()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.pnlControls = New System.Windows.Forms.Panel()
        Me.mnuCategory.SuspendLayout()
        Me.pnlDetail.SuspendLayout()
        Me.SuspendLayout()
        '
        'trvCategory
        '
        Me.trvCategory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.trvCategory.ContextMenuStrip = Me.mnuCategory
        Me.trvCategory.Location = New System.Drawing.Point(3, 3)
        Me.trvCategory.Name = "trvCategory"
        Me.trvCategory.PathSeparator = "/"
        Me.trvCategory.Size = New System.Drawing.Size(240, 336)
        Me.trvCategory.TabIndex = 0
        '
        'mnuCategory
        '
        Me.mnuCategory.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCategory_Add, Me.mnuCategory_Delete, Me.mnuCategory_Reset, Me.mnuCategory_Import, Me.mnuCategory_Export})
        Me.mnuCategory.Name = "mnuCategory"
        Me.mnuCategory.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.mnuCategory.Size = New System.Drawing.Size(140, 114)
        '
        'mnuCategory_Add
        '
        Me.mnuCategory_Add.Name = "mnuCategory_Add"
        Me.mnuCategory_Add.Size = New System.Drawing.Size(139, 22)
        Me.mnuCategory_Add.Text = "追加"
        '
        'mnuCategory_Delete
        '
        Me.mnuCategory_Delete.Name = "mnuCategory_Delete"
        Me.mnuCategory_Delete.Size = New System.Drawing.Size(139, 22)
        Me.mnuCategory_Delete.Text = "削除"
        '
        'mnuCategory_Reset
        '
        Me.mnuCategory_Reset.Name = "mnuCategory_Reset"
        Me.mnuCategory_Reset.Size = New System.Drawing.Size(139, 22)
        Me.mnuCategory_Reset.Text = "リセット(&R)"
        '
        'mnuCategory_Import
        '
        Me.mnuCategory_Import.Name = "mnuCategory_Import"
        Me.mnuCategory_Import.Size = New System.Drawing.Size(139, 22)
        Me.mnuCategory_Import.Text = "インポート(&I)"
        '
        'mnuCategory_Export
        '
        Me.mnuCategory_Export.Name = "mnuCategory_Export"
        Me.mnuCategory_Export.Size = New System.Drawing.Size(139, 22)
        Me.mnuCategory_Export.Text = "エクスポート(&E)"
        '
        'pnlDetail
        '
        Me.pnlDetail.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlDetail.AutoScroll = True
        Me.pnlDetail.Controls.Add(Me.pnlControls)
        Me.pnlDetail.Location = New System.Drawing.Point(249, 32)
        Me.pnlDetail.Name = "pnlDetail"
        Me.pnlDetail.Size = New System.Drawing.Size(268, 307)
        Me.pnlDetail.TabIndex = 1
        '
        'btnCategoryUp
        '
        Me.btnCategoryUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCategoryUp.Location = New System.Drawing.Point(83, 345)
        Me.btnCategoryUp.Name = "btnCategoryUp"
        Me.btnCategoryUp.Size = New System.Drawing.Size(26, 23)
        Me.btnCategoryUp.TabIndex = 6
        Me.btnCategoryUp.TabStop = False
        Me.btnCategoryUp.Text = "↑"
        Me.btnCategoryUp.UseVisualStyleBackColor = True
        '
        'btnCategoryDown
        '
        Me.btnCategoryDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCategoryDown.Location = New System.Drawing.Point(115, 345)
        Me.btnCategoryDown.Name = "btnCategoryDown"
        Me.btnCategoryDown.Size = New System.Drawing.Size(26, 23)
        Me.btnCategoryDown.TabIndex = 7
        Me.btnCategoryDown.TabStop = False
        Me.btnCategoryDown.Text = "↓"
        Me.btnCategoryDown.UseVisualStyleBackColor = True
        '
        'btnCategoryDelete
        '
        Me.btnCategoryDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCategoryDelete.Location = New System.Drawing.Point(147, 345)
        Me.btnCategoryDelete.Name = "btnCategoryDelete"
        Me.btnCategoryDelete.Size = New System.Drawing.Size(45, 23)
        Me.btnCategoryDelete.TabIndex = 8
        Me.btnCategoryDelete.TabStop = False
        Me.btnCategoryDelete.Text = "削除"
        Me.btnCategoryDelete.UseVisualStyleBackColor = True
        '
        'btnCategoryAdd
        '
        Me.btnCategoryAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCategoryAdd.Location = New System.Drawing.Point(198, 345)
        Me.btnCategoryAdd.Name = "btnCategoryAdd"
        Me.btnCategoryAdd.Size = New System.Drawing.Size(45, 23)
        Me.btnCategoryAdd.TabIndex = 9
        Me.btnCategoryAdd.TabStop = False
        Me.btnCategoryAdd.Text = "追加"
        Me.btnCategoryAdd.UseVisualStyleBackColor = True
        '
        'dlgColor
        '
        Me.dlgColor.FullOpen = True
        '
        'dlgSave
        '
        Me.dlgSave.CheckPathExists = False
        Me.dlgSave.OverwritePrompt = False
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblDescription.Location = New System.Drawing.Point(250, 4)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(267, 25)
        Me.lblDescription.TabIndex = 10
        '
        'pnlControls
        '
        Me.pnlControls.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlControls.Location = New System.Drawing.Point(0, 0)
        Me.pnlControls.Name = "pnlControls"
        Me.pnlControls.Size = New System.Drawing.Size(268, 292)
        Me.pnlControls.TabIndex = 0
        '
        'ConfigEditor2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.btnCategoryUp)
        Me.Controls.Add(Me.btnCategoryDown)
        Me.Controls.Add(Me.btnCategoryDelete)
        Me.Controls.Add(Me.btnCategoryAdd)
        Me.Controls.Add(Me.pnlDetail)
        Me.Controls.Add(Me.trvCategory)
        Me.Name = "ConfigEditor2"
        Me.Size = New System.Drawing.Size(520, 380)
        Me.mnuCategory.ResumeLayout(False)
        Me.pnlDetail.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents trvCategory As System.Windows.Forms.TreeView
    Friend WithEvents pnlDetail As System.Windows.Forms.Panel
    Friend WithEvents btnCategoryUp As System.Windows.Forms.Button
    Friend WithEvents btnCategoryDown As System.Windows.Forms.Button
    Friend WithEvents btnCategoryDelete As System.Windows.Forms.Button
    Friend WithEvents btnCategoryAdd As System.Windows.Forms.Button
    Friend WithEvents dlgColor As System.Windows.Forms.ColorDialog
    Friend WithEvents dlgFont As System.Windows.Forms.FontDialog
    Friend WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents dlgSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents mnuCategory As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuCategory_Add As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCategory_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCategory_Reset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCategory_Import As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCategory_Export As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents pnlControls As System.Windows.Forms.Panel

End Class
