<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextViewer
    Inherits Records.Filer.ViewerBase

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.vscTextViewer = New System.Windows.Forms.VScrollBar()
        Me.hscTextViewer = New System.Windows.Forms.HScrollBar()
        Me.picTextViewer = New System.Windows.Forms.PictureBox()
        Me.tsiCodePage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tlsEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit_TextCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit_TextSelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tlsEdit_TextSearchDialog = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit_TextSearchNext = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit_TextSearchPrevious = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_ChangeCodePage = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_BinaryMode = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsTextCopy = New System.Windows.Forms.ToolStripButton()
        Me.tlsTextSearch = New System.Windows.Forms.ToolStripButton()
        Me.tsiLineInfo = New System.Windows.Forms.ToolStripStatusLabel()
        CType(Me.picTextViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'vscTextViewer
        '
        Me.vscTextViewer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.vscTextViewer.Enabled = False
        Me.vscTextViewer.Location = New System.Drawing.Point(150, 0)
        Me.vscTextViewer.Name = "vscTextViewer"
        Me.vscTextViewer.Size = New System.Drawing.Size(17, 138)
        Me.vscTextViewer.TabIndex = 0
        '
        'hscTextViewer
        '
        Me.hscTextViewer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.hscTextViewer.Enabled = False
        Me.hscTextViewer.Location = New System.Drawing.Point(0, 138)
        Me.hscTextViewer.Name = "hscTextViewer"
        Me.hscTextViewer.Size = New System.Drawing.Size(150, 17)
        Me.hscTextViewer.TabIndex = 3
        '
        'picTextViewer
        '
        Me.picTextViewer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picTextViewer.Location = New System.Drawing.Point(0, 0)
        Me.picTextViewer.Name = "picTextViewer"
        Me.picTextViewer.Size = New System.Drawing.Size(150, 138)
        Me.picTextViewer.TabIndex = 2
        Me.picTextViewer.TabStop = False
        '
        'tsiCodePage
        '
        Me.tsiCodePage.Name = "tsiCodePage"
        Me.tsiCodePage.Size = New System.Drawing.Size(23, 23)
        Me.tsiCodePage.Text = "文字コード"
        '
        'tlsEdit
        '
        Me.tlsEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tlsEdit_TextCopy, Me.tlsEdit_TextSelectAll, Me.ToolStripSeparator1, Me.tlsEdit_TextSearchDialog, Me.tlsEdit_TextSearchNext, Me.tlsEdit_TextSearchPrevious})
        Me.tlsEdit.Name = "tlsEdit"
        Me.tlsEdit.Size = New System.Drawing.Size(32, 19)
        Me.tlsEdit.Text = "編集(&E)"
        '
        'tlsEdit_TextCopy
        '
        Me.tlsEdit_TextCopy.Name = "tlsEdit_TextCopy"
        Me.tlsEdit_TextCopy.Size = New System.Drawing.Size(139, 22)
        Me.tlsEdit_TextCopy.Tag = "TextCopy"
        Me.tlsEdit_TextCopy.Text = "コピー(&C)"
        '
        'tlsEdit_TextSelectAll
        '
        Me.tlsEdit_TextSelectAll.Name = "tlsEdit_TextSelectAll"
        Me.tlsEdit_TextSelectAll.Size = New System.Drawing.Size(139, 22)
        Me.tlsEdit_TextSelectAll.Tag = "TextSelectAll"
        Me.tlsEdit_TextSelectAll.Text = "すべて選択(&A)"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(136, 6)
        '
        'tlsEdit_TextSearchDialog
        '
        Me.tlsEdit_TextSearchDialog.Name = "tlsEdit_TextSearchDialog"
        Me.tlsEdit_TextSearchDialog.Size = New System.Drawing.Size(139, 22)
        Me.tlsEdit_TextSearchDialog.Tag = "TextSearchDialog"
        Me.tlsEdit_TextSearchDialog.Text = "検索(&F)"
        '
        'tlsEdit_TextSearchNext
        '
        Me.tlsEdit_TextSearchNext.Name = "tlsEdit_TextSearchNext"
        Me.tlsEdit_TextSearchNext.Size = New System.Drawing.Size(139, 22)
        Me.tlsEdit_TextSearchNext.Tag = "TextSearchNext"
        Me.tlsEdit_TextSearchNext.Text = "次を検索(&N)"
        '
        'tlsEdit_TextSearchPrevious
        '
        Me.tlsEdit_TextSearchPrevious.Name = "tlsEdit_TextSearchPrevious"
        Me.tlsEdit_TextSearchPrevious.Size = New System.Drawing.Size(139, 22)
        Me.tlsEdit_TextSearchPrevious.Tag = "TextSearchPrevious"
        Me.tlsEdit_TextSearchPrevious.Text = "前を検索(&P)"
        '
        'tlsView
        '
        Me.tlsView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tlsView_ChangeCodePage, Me.tlsView_BinaryMode})
        Me.tlsView.Name = "tlsView"
        Me.tlsView.Size = New System.Drawing.Size(32, 19)
        Me.tlsView.Text = "表示(&V)"
        '
        'tlsView_ChangeCodePage
        '
        Me.tlsView_ChangeCodePage.Name = "tlsView_ChangeCodePage"
        Me.tlsView_ChangeCodePage.Size = New System.Drawing.Size(191, 22)
        Me.tlsView_ChangeCodePage.Tag = "ChangeCodePage"
        Me.tlsView_ChangeCodePage.Text = "文字コード切り替え(&C)"
        '
        'tlsView_BinaryMode
        '
        Me.tlsView_BinaryMode.Name = "tlsView_BinaryMode"
        Me.tlsView_BinaryMode.Size = New System.Drawing.Size(191, 22)
        Me.tlsView_BinaryMode.Tag = "BinaryMode"
        Me.tlsView_BinaryMode.Text = "バイナリモード切り替え(&B)"
        '
        'tlsTextCopy
        '
        Me.tlsTextCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tlsTextCopy.Image = My.Resources.Resources.Copy
        Me.tlsTextCopy.Name = "tlsTextCopy"
        Me.tlsTextCopy.Size = New System.Drawing.Size(23, 23)
        Me.tlsTextCopy.Tag = "TextCopy"
        Me.tlsTextCopy.Text = "コピー"
        '
        'tlsTextSearch
        '
        Me.tlsTextSearch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tlsTextSearch.Image = My.Resources.Resources.Search
        Me.tlsTextSearch.Name = "tlsTextSearch"
        Me.tlsTextSearch.Size = New System.Drawing.Size(23, 23)
        Me.tlsTextSearch.Tag = "TextSearchDialog"
        Me.tlsTextSearch.Text = "検索"
        '
        'tsiLineInfo
        '
        Me.tsiLineInfo.Margin = New System.Windows.Forms.Padding(64, 3, 0, 2)
        Me.tsiLineInfo.Name = "tsiLineInfo"
        Me.tsiLineInfo.Size = New System.Drawing.Size(23, 23)
        Me.tsiLineInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.Controls.Add(Me.vscTextViewer)
        Me.Controls.Add(Me.hscTextViewer)
        Me.Controls.Add(Me.picTextViewer)
        Me.MenuItems.Add(Me.tlsEdit)
        Me.MenuItems.Add(Me.tlsView)
        Me.Name = "TextViewer"
        Me.Size = New System.Drawing.Size(167, 155)
        Me.StatusItems.Add(Me.tsiCodePage)
        Me.StatusItems.Add(Me.tsiLineInfo)
        Me.ToolStripItems.Add(Me.tlsTextCopy)
        Me.ToolStripItems.Add(Me.tlsTextSearch)
        CType(Me.picTextViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents vscTextViewer As System.Windows.Forms.VScrollBar
    Friend WithEvents hscTextViewer As System.Windows.Forms.HScrollBar
    Friend WithEvents picTextViewer As System.Windows.Forms.PictureBox
    Friend WithEvents tsiCodePage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tlsEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsEdit_TextCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsEdit_TextSelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tlsEdit_TextSearchDialog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsEdit_TextSearchNext As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsEdit_TextSearchPrevious As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_ChangeCodePage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_BinaryMode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsTextCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents tlsTextSearch As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsiLineInfo As System.Windows.Forms.ToolStripStatusLabel

End Class
