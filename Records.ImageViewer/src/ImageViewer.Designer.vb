<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImageViewer
    Inherits Filer.ViewerBase

    'UserControl は、コンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.vscImageViewer = New System.Windows.Forms.VScrollBar()
        Me.hscImageViewer = New System.Windows.Forms.HScrollBar()
        Me.tlsSize = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tlsScale = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tlsView = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_Scale = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_Scale_50 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_Scale_100 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_Scale_150 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_Scale_200 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_Scale_400 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_Scale_800 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_Strtech = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_StretchWidth = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_StretchHeight = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_StretchLookLarge = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_StretchFull = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_Exif = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_Reload = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsView_FullScreen = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit_RightFlip = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit_LeftFlip = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit_VerticalFlip = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit_HorizonFlip = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit_Light = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit_Dark = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit_IEMask = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit_IEMask2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlsEdit_IEMask3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.picImageViewer = New System.Windows.Forms.PictureBox()
        Me.tlsImagePrevious = New System.Windows.Forms.ToolStripButton()
        Me.tlsImageNext = New System.Windows.Forms.ToolStripButton()
        Me.tlsImageCopy = New System.Windows.Forms.ToolStripButton()
        Me.tlsImageZoomIn = New System.Windows.Forms.ToolStripButton()
        Me.tlsImageZoomOut = New System.Windows.Forms.ToolStripButton()
        Me.tlsProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.tlsImageFullScreen = New System.Windows.Forms.ToolStripButton()
        CType(Me.picImageViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'vscImageViewer
        '
        Me.vscImageViewer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.vscImageViewer.Enabled = False
        Me.vscImageViewer.Location = New System.Drawing.Point(141, 0)
        Me.vscImageViewer.Name = "vscImageViewer"
        Me.vscImageViewer.Size = New System.Drawing.Size(17, 136)
        Me.vscImageViewer.TabIndex = 0
        '
        'hscImageViewer
        '
        Me.hscImageViewer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.hscImageViewer.Enabled = False
        Me.hscImageViewer.Location = New System.Drawing.Point(0, 136)
        Me.hscImageViewer.Name = "hscImageViewer"
        Me.hscImageViewer.Size = New System.Drawing.Size(141, 17)
        Me.hscImageViewer.TabIndex = 3
        '
        'tlsSize
        '
        Me.tlsSize.Name = "tlsSize"
        Me.tlsSize.Size = New System.Drawing.Size(23, 23)
        Me.tlsSize.Text = "ToolStripStatusLabel1"
        '
        'tlsScale
        '
        Me.tlsScale.Name = "tlsScale"
        Me.tlsScale.Size = New System.Drawing.Size(23, 23)
        '
        'tlsView
        '
        Me.tlsView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tlsView_Scale, Me.tlsView_Strtech, Me.tlsView_StretchWidth, Me.tlsView_StretchHeight, Me.tlsView_StretchLookLarge, Me.tlsView_StretchFull, Me.tlsView_Exif, Me.tlsView_Reload, Me.tlsView_FullScreen})
        Me.tlsView.Name = "tlsView"
        Me.tlsView.Size = New System.Drawing.Size(32, 19)
        Me.tlsView.Text = "表示(&V)"
        '
        'tlsView_Scale
        '
        Me.tlsView_Scale.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tlsView_Scale_50, Me.tlsView_Scale_100, Me.tlsView_Scale_150, Me.tlsView_Scale_200, Me.tlsView_Scale_400, Me.tlsView_Scale_800})
        Me.tlsView_Scale.Name = "tlsView_Scale"
        Me.tlsView_Scale.Size = New System.Drawing.Size(156, 22)
        Me.tlsView_Scale.Text = "表示倍率(&S)"
        '
        'tlsView_Scale_50
        '
        Me.tlsView_Scale_50.Name = "tlsView_Scale_50"
        Me.tlsView_Scale_50.Size = New System.Drawing.Size(94, 22)
        Me.tlsView_Scale_50.Tag = "0.5"
        Me.tlsView_Scale_50.Text = "50%"
        '
        'tlsView_Scale_100
        '
        Me.tlsView_Scale_100.Name = "tlsView_Scale_100"
        Me.tlsView_Scale_100.Size = New System.Drawing.Size(94, 22)
        Me.tlsView_Scale_100.Tag = "1"
        Me.tlsView_Scale_100.Text = "100%"
        '
        'tlsView_Scale_150
        '
        Me.tlsView_Scale_150.Name = "tlsView_Scale_150"
        Me.tlsView_Scale_150.Size = New System.Drawing.Size(94, 22)
        Me.tlsView_Scale_150.Tag = "1.5"
        Me.tlsView_Scale_150.Text = "150%"
        '
        'tlsView_Scale_200
        '
        Me.tlsView_Scale_200.Name = "tlsView_Scale_200"
        Me.tlsView_Scale_200.Size = New System.Drawing.Size(94, 22)
        Me.tlsView_Scale_200.Tag = "2"
        Me.tlsView_Scale_200.Text = "200%"
        '
        'tlsView_Scale_400
        '
        Me.tlsView_Scale_400.Name = "tlsView_Scale_400"
        Me.tlsView_Scale_400.Size = New System.Drawing.Size(94, 22)
        Me.tlsView_Scale_400.Tag = "4"
        Me.tlsView_Scale_400.Text = "400%"
        '
        'tlsView_Scale_800
        '
        Me.tlsView_Scale_800.Name = "tlsView_Scale_800"
        Me.tlsView_Scale_800.Size = New System.Drawing.Size(94, 22)
        Me.tlsView_Scale_800.Tag = "8"
        Me.tlsView_Scale_800.Text = "800%"
        '
        'tlsView_Strtech
        '
        Me.tlsView_Strtech.Name = "tlsView_Strtech"
        Me.tlsView_Strtech.Size = New System.Drawing.Size(156, 22)
        Me.tlsView_Strtech.Tag = "Stretch"
        Me.tlsView_Strtech.Text = "全体表示"
        '
        'tlsView_StretchWidth
        '
        Me.tlsView_StretchWidth.Name = "tlsView_StretchWidth"
        Me.tlsView_StretchWidth.Size = New System.Drawing.Size(156, 22)
        Me.tlsView_StretchWidth.Tag = "StretchWidth"
        Me.tlsView_StretchWidth.Text = "幅に合わせる"
        '
        'tlsView_StretchHeight
        '
        Me.tlsView_StretchHeight.Name = "tlsView_StretchHeight"
        Me.tlsView_StretchHeight.Size = New System.Drawing.Size(156, 22)
        Me.tlsView_StretchHeight.Tag = "StretchHeight"
        Me.tlsView_StretchHeight.Text = "高さに合わせる"
        '
        'tlsView_StretchLookLarge
        '
        Me.tlsView_StretchLookLarge.Name = "tlsView_StretchLookLarge"
        Me.tlsView_StretchLookLarge.Size = New System.Drawing.Size(156, 22)
        Me.tlsView_StretchLookLarge.Tag = "StretchLookLarge"
        Me.tlsView_StretchLookLarge.Text = "なるべく大きく表示"
        '
        'tlsView_StretchFull
        '
        Me.tlsView_StretchFull.Name = "tlsView_StretchFull"
        Me.tlsView_StretchFull.Size = New System.Drawing.Size(156, 22)
        Me.tlsView_StretchFull.Tag = "StretchFull"
        Me.tlsView_StretchFull.Text = "引き伸ばして表示"
        '
        'tlsView_Exif
        '
        Me.tlsView_Exif.Name = "tlsView_Exif"
        Me.tlsView_Exif.Size = New System.Drawing.Size(156, 22)
        Me.tlsView_Exif.Tag = "ViewExif"
        Me.tlsView_Exif.Text = "Exif情報の表示"
        '
        'tlsView_Reload
        '
        Me.tlsView_Reload.Name = "tlsView_Reload"
        Me.tlsView_Reload.Size = New System.Drawing.Size(156, 22)
        Me.tlsView_Reload.Tag = "Reload"
        Me.tlsView_Reload.Text = "再表示(&R)"
        '
        'tlsView_FullScreen
        '
        Me.tlsView_FullScreen.Name = "tlsView_FullScreen"
        Me.tlsView_FullScreen.Size = New System.Drawing.Size(156, 22)
        Me.tlsView_FullScreen.Tag = "FullScreen"
        Me.tlsView_FullScreen.Text = "全画面表示"
        '
        'tlsEdit
        '
        Me.tlsEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tlsEdit_Copy, Me.tlsEdit_RightFlip, Me.tlsEdit_LeftFlip, Me.tlsEdit_VerticalFlip, Me.tlsEdit_HorizonFlip, Me.tlsEdit_Light, Me.tlsEdit_Dark, Me.tlsEdit_IEMask, Me.tlsEdit_IEMask2, Me.tlsEdit_IEMask3})
        Me.tlsEdit.Name = "tlsEdit"
        Me.tlsEdit.Size = New System.Drawing.Size(32, 19)
        Me.tlsEdit.Text = "編集(&E)"
        '
        'tlsEdit_Copy
        '
        Me.tlsEdit_Copy.Name = "tlsEdit_Copy"
        Me.tlsEdit_Copy.Size = New System.Drawing.Size(142, 22)
        Me.tlsEdit_Copy.Tag = "ImageCopy"
        Me.tlsEdit_Copy.Text = "コピー(&C)"
        '
        'tlsEdit_RightFlip
        '
        Me.tlsEdit_RightFlip.Name = "tlsEdit_RightFlip"
        Me.tlsEdit_RightFlip.Size = New System.Drawing.Size(142, 22)
        Me.tlsEdit_RightFlip.Tag = "ImageRightFlip"
        Me.tlsEdit_RightFlip.Text = "右回転"
        '
        'tlsEdit_LeftFlip
        '
        Me.tlsEdit_LeftFlip.Name = "tlsEdit_LeftFlip"
        Me.tlsEdit_LeftFlip.Size = New System.Drawing.Size(142, 22)
        Me.tlsEdit_LeftFlip.Tag = "ImageLeftFlip"
        Me.tlsEdit_LeftFlip.Text = "左回転"
        '
        'tlsEdit_VerticalFlip
        '
        Me.tlsEdit_VerticalFlip.Name = "tlsEdit_VerticalFlip"
        Me.tlsEdit_VerticalFlip.Size = New System.Drawing.Size(142, 22)
        Me.tlsEdit_VerticalFlip.Tag = "ImageVerticalFlip"
        Me.tlsEdit_VerticalFlip.Text = "左右反転"
        '
        'tlsEdit_HorizonFlip
        '
        Me.tlsEdit_HorizonFlip.Name = "tlsEdit_HorizonFlip"
        Me.tlsEdit_HorizonFlip.Size = New System.Drawing.Size(142, 22)
        Me.tlsEdit_HorizonFlip.Tag = "ImageHorizonFlip"
        Me.tlsEdit_HorizonFlip.Text = "上下反転"
        '
        'tlsEdit_Light
        '
        Me.tlsEdit_Light.Name = "tlsEdit_Light"
        Me.tlsEdit_Light.Size = New System.Drawing.Size(142, 22)
        Me.tlsEdit_Light.Tag = "ImageLight"
        Me.tlsEdit_Light.Text = "輝度を上げる"
        '
        'tlsEdit_Dark
        '
        Me.tlsEdit_Dark.Name = "tlsEdit_Dark"
        Me.tlsEdit_Dark.Size = New System.Drawing.Size(142, 22)
        Me.tlsEdit_Dark.Tag = "ImageDark"
        Me.tlsEdit_Dark.Text = "輝度を下げる"
        '
        'tlsEdit_IEMask
        '
        Me.tlsEdit_IEMask.Name = "tlsEdit_IEMask"
        Me.tlsEdit_IEMask.Size = New System.Drawing.Size(142, 22)
        Me.tlsEdit_IEMask.Tag = "IEMask"
        Me.tlsEdit_IEMask.Text = "IE風マスク表示"
        '
        'tlsEdit_IEMask2
        '
        Me.tlsEdit_IEMask2.Name = "tlsEdit_IEMask2"
        Me.tlsEdit_IEMask2.Size = New System.Drawing.Size(142, 22)
        Me.tlsEdit_IEMask2.Tag = "IEMask2"
        Me.tlsEdit_IEMask2.Text = "透かしを表示"
        '
        'tlsEdit_IEMask3
        '
        Me.tlsEdit_IEMask3.Name = "tlsEdit_IEMask3"
        Me.tlsEdit_IEMask3.Size = New System.Drawing.Size(142, 22)
        Me.tlsEdit_IEMask3.Tag = "IEMask3"
        Me.tlsEdit_IEMask3.Text = "透かしを削除"
        '
        'picImageViewer
        '
        Me.picImageViewer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picImageViewer.Location = New System.Drawing.Point(0, 0)
        Me.picImageViewer.Name = "picImageViewer"
        Me.picImageViewer.Size = New System.Drawing.Size(141, 136)
        Me.picImageViewer.TabIndex = 4
        Me.picImageViewer.TabStop = False
        '
        'tlsImagePrevious
        '
        Me.tlsImagePrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tlsImagePrevious.Image = My.Resources.Resources.GoPrevious
        Me.tlsImagePrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlsImagePrevious.Name = "tlsImagePrevious"
        Me.tlsImagePrevious.Size = New System.Drawing.Size(23, 23)
        Me.tlsImagePrevious.Tag = "ImagePrevious"
        Me.tlsImagePrevious.Text = "前の画像"
        '
        'tlsImageNext
        '
        Me.tlsImageNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tlsImageNext.Image = My.Resources.Resources.GoNext
        Me.tlsImageNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlsImageNext.Name = "tlsImageNext"
        Me.tlsImageNext.Size = New System.Drawing.Size(23, 23)
        Me.tlsImageNext.Tag = "ImageNext"
        Me.tlsImageNext.Text = "次の画像"
        '
        'tlsImageCopy
        '
        Me.tlsImageCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tlsImageCopy.Image = My.Resources.Resources.Copy
        Me.tlsImageCopy.Name = "tlsImageCopy"
        Me.tlsImageCopy.Size = New System.Drawing.Size(23, 23)
        Me.tlsImageCopy.Tag = "ImageCopy"
        Me.tlsImageCopy.Text = "コピー"
        '
        'tlsImageZoomIn
        '
        Me.tlsImageZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tlsImageZoomIn.Image = My.Resources.Resources.ZoomIn
        Me.tlsImageZoomIn.Name = "tlsImageZoomIn"
        Me.tlsImageZoomIn.Size = New System.Drawing.Size(23, 23)
        Me.tlsImageZoomIn.Tag = "ImageZoomIn"
        Me.tlsImageZoomIn.Text = "拡大"
        '
        'tlsImageZoomOut
        '
        Me.tlsImageZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tlsImageZoomOut.Image = My.Resources.Resources.ZoomOut
        Me.tlsImageZoomOut.Name = "tlsImageZoomOut"
        Me.tlsImageZoomOut.Size = New System.Drawing.Size(23, 23)
        Me.tlsImageZoomOut.Tag = "ImageZoomOut"
        Me.tlsImageZoomOut.Text = "縮小"
        '
        'tlsProgress
        '
        Me.tlsProgress.Name = "tlsProgress"
        Me.tlsProgress.Size = New System.Drawing.Size(100, 15)
        Me.tlsProgress.Visible = False
        '
        'tlsImageFullScreen
        '
        Me.tlsImageFullScreen.Image = My.Resources.Resources.FullScreen
        Me.tlsImageFullScreen.Name = "tlsImageFullScreen"
        Me.tlsImageFullScreen.Size = New System.Drawing.Size(23, 23)
        Me.tlsImageFullScreen.Tag = "FullScreen"
        Me.tlsImageFullScreen.Text = "全画面表示"
        '
        'ImageViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.Controls.Add(Me.picImageViewer)
        Me.Controls.Add(Me.hscImageViewer)
        Me.Controls.Add(Me.vscImageViewer)
        Me.MenuItems.Add(Me.tlsEdit)
        Me.MenuItems.Add(Me.tlsView)
        Me.Name = "ImageViewer"
        Me.Size = New System.Drawing.Size(158, 153)
        Me.StatusItems.Add(Me.tlsSize)
        Me.StatusItems.Add(Me.tlsScale)
        Me.StatusItems.Add(Me.tlsProgress)
        Me.ToolStripItems.Add(Me.tlsImagePrevious)
        Me.ToolStripItems.Add(Me.tlsImageNext)
        Me.ToolStripItems.Add(Me.tlsImageCopy)
        Me.ToolStripItems.Add(Me.tlsImageZoomIn)
        Me.ToolStripItems.Add(Me.tlsImageZoomOut)
        Me.ToolStripItems.Add(Me.tlsImageFullScreen)
        CType(Me.picImageViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents vscImageViewer As System.Windows.Forms.VScrollBar
    Friend WithEvents hscImageViewer As System.Windows.Forms.HScrollBar
    Friend WithEvents picImageViewer As System.Windows.Forms.PictureBox
    Friend WithEvents tlsImagePrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents tlsImageNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents tlsSize As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tlsScale As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tlsView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_Scale As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_Scale_50 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_Scale_100 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_Scale_150 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_Scale_200 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_Scale_400 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_Scale_800 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsEdit_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsEdit_RightFlip As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsEdit_LeftFlip As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsEdit_VerticalFlip As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsEdit_HorizonFlip As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_Strtech As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_StretchWidth As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_StretchHeight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_StretchLookLarge As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsImageCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents tlsImageZoomIn As System.Windows.Forms.ToolStripButton
    Friend WithEvents tlsImageZoomOut As System.Windows.Forms.ToolStripButton
    Friend WithEvents tlsView_Reload As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsEdit_IEMask As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsEdit_IEMask2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsEdit_IEMask3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tlsView_FullScreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsImageFullScreen As System.Windows.Forms.ToolStripButton
    Friend WithEvents tlsEdit_Light As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsEdit_Dark As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_StretchFull As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsView_Exif As System.Windows.Forms.ToolStripMenuItem

End Class
