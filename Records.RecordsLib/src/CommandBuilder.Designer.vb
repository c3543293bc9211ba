<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CommandBuilder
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
        Me.txtCommand = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lsvCommandList = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnInsert = New System.Windows.Forms.Button
        Me.mnuInsert = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuInsert_File = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuInsert_Folder = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuInsert_Macro = New System.Windows.Forms.ToolStripMenuItem
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog
        Me.mnuInsert.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtCommand
        '
        Me.txtCommand.Location = New System.Drawing.Point(59, 10)
        Me.txtCommand.Name = "txtCommand"
        Me.txtCommand.Size = New System.Drawing.Size(345, 19)
        Me.txtCommand.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "コマンド"
        '
        'lsvCommandList
        '
        Me.lsvCommandList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lsvCommandList.Location = New System.Drawing.Point(59, 35)
        Me.lsvCommandList.MultiSelect = False
        Me.lsvCommandList.Name = "lsvCommandList"
        Me.lsvCommandList.Size = New System.Drawing.Size(376, 195)
        Me.lsvCommandList.TabIndex = 3
        Me.lsvCommandList.UseCompatibleStateImageBehavior = False
        Me.lsvCommandList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "コマンド"
        Me.ColumnHeader1.Width = 149
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "説明"
        Me.ColumnHeader2.Width = 194
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(279, 236)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(360, 236)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnInsert
        '
        Me.btnInsert.Location = New System.Drawing.Point(410, 10)
        Me.btnInsert.Name = "btnInsert"
        Me.btnInsert.Size = New System.Drawing.Size(25, 19)
        Me.btnInsert.TabIndex = 1
        Me.btnInsert.Text = "..."
        Me.btnInsert.UseVisualStyleBackColor = True
        '
        'mnuInsert
        '
        Me.mnuInsert.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuInsert_File, Me.mnuInsert_Folder, Me.mnuInsert_Macro})
        Me.mnuInsert.Name = "mnuInsert"
        Me.mnuInsert.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.mnuInsert.Size = New System.Drawing.Size(183, 70)
        '
        'mnuInsert_File
        '
        Me.mnuInsert_File.Name = "mnuInsert_File"
        Me.mnuInsert_File.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.mnuInsert_File.Size = New System.Drawing.Size(182, 22)
        Me.mnuInsert_File.Text = "ファイルの挿入(&I)"
        '
        'mnuInsert_Folder
        '
        Me.mnuInsert_Folder.Name = "mnuInsert_Folder"
        Me.mnuInsert_Folder.Size = New System.Drawing.Size(182, 22)
        Me.mnuInsert_Folder.Text = "フォルダの参照"
        '
        'mnuInsert_Macro
        '
        Me.mnuInsert_Macro.Name = "mnuInsert_Macro"
        Me.mnuInsert_Macro.Size = New System.Drawing.Size(182, 22)
        Me.mnuInsert_Macro.Text = "マクロの挿入(&M)"
        '
        'CommandBuilder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(444, 265)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnInsert)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lsvCommandList)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.txtCommand)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CommandBuilder"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "コマンド作成"
        Me.mnuInsert.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtCommand As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lsvCommandList As System.Windows.Forms.ListView
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnInsert As System.Windows.Forms.Button
    Friend WithEvents mnuInsert As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuInsert_File As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuInsert_Macro As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuInsert_Folder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
End Class
