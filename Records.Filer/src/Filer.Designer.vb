Imports Records.RecordsLib

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Filer
	Inherits Records.RecordsLib.PluginControl

	'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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
		Me.splLog = New System.Windows.Forms.SplitContainer
		Me.splFile = New System.Windows.Forms.SplitContainer
		Me.diiLeft = New Records.Filer.PathInfo
		Me.dviLeft = New Records.Filer.DriveInfo
		Me.filLeft = New Records.Filer.FileListBox
		Me.diiRight = New Records.Filer.PathInfo
		Me.dviRight = New Records.Filer.DriveInfo
		Me.filRight = New Records.Filer.FileListBox
		Me.Log = New Records.Filer.Log
		Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
		Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton
		Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
		Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel
		Me.ToolStripStatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel
		Me.stsLabel = New System.Windows.Forms.ToolStripStatusLabel
		Me.splLog.Panel1.SuspendLayout()
		Me.splLog.Panel2.SuspendLayout()
		Me.splLog.SuspendLayout()
		Me.splFile.Panel1.SuspendLayout()
		Me.splFile.Panel2.SuspendLayout()
		Me.splFile.SuspendLayout()
		Me.SuspendLayout()
		'
		'splLog
		'
		Me.splLog.Dock = System.Windows.Forms.DockStyle.Fill
		Me.splLog.Location = New System.Drawing.Point(0, 0)
		Me.splLog.Name = "splLog"
		Me.splLog.Orientation = System.Windows.Forms.Orientation.Horizontal
		'
		'splLog.Panel1
		'
		Me.splLog.Panel1.Controls.Add(Me.splFile)
		Me.splLog.Panel1MinSize = 100
		'
		'splLog.Panel2
		'
		Me.splLog.Panel2.Controls.Add(Me.Log)
		Me.splLog.Panel2MinSize = 12
		Me.splLog.Size = New System.Drawing.Size(600, 500)
		Me.splLog.SplitterDistance = 432
		Me.splLog.TabIndex = 7
		Me.splLog.TabStop = False
		'
		'splFile
		'
		Me.splFile.Dock = System.Windows.Forms.DockStyle.Fill
		Me.splFile.Location = New System.Drawing.Point(0, 0)
		Me.splFile.Name = "splFile"
		'
		'splFile.Panel1
		'
		Me.splFile.Panel1.Controls.Add(Me.diiLeft)
		Me.splFile.Panel1.Controls.Add(Me.dviLeft)
		Me.splFile.Panel1.Controls.Add(Me.filLeft)
		Me.splFile.Panel1MinSize = 90
		'
		'splFile.Panel2
		'
		Me.splFile.Panel2.Controls.Add(Me.diiRight)
		Me.splFile.Panel2.Controls.Add(Me.dviRight)
		Me.splFile.Panel2.Controls.Add(Me.filRight)
		Me.splFile.Panel2MinSize = 90
		Me.splFile.Size = New System.Drawing.Size(600, 432)
		Me.splFile.SplitterDistance = 300
		Me.splFile.TabIndex = 8
		Me.splFile.TabStop = False
		'
		'diiLeft
		'
		Me.diiLeft.Dock = System.Windows.Forms.DockStyle.Top
		Me.diiLeft.ForeColor = System.Drawing.SystemColors.ControlText
		Me.diiLeft.Location = New System.Drawing.Point(0, 0)
		Me.diiLeft.Margin = New System.Windows.Forms.Padding(0)
		Me.diiLeft.Name = "diiLeft"
		Me.diiLeft.Path = Nothing
		Me.diiLeft.SelectedCount = 0
		Me.diiLeft.SelectedSize = 0
		Me.diiLeft.Size = New System.Drawing.Size(300, 24)
		Me.diiLeft.TabIndex = 2
		Me.diiLeft.TabStop = False
		'
		'dviLeft
		'
		Me.dviLeft.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.dviLeft.Drive = Nothing
		Me.dviLeft.ForeColor = System.Drawing.SystemColors.ControlText
		Me.dviLeft.Location = New System.Drawing.Point(0, 408)
		Me.dviLeft.Margin = New System.Windows.Forms.Padding(0)
		Me.dviLeft.Name = "dviLeft"
		Me.dviLeft.Size = New System.Drawing.Size(300, 24)
		Me.dviLeft.TabIndex = 3
		Me.dviLeft.TabStop = False
		'
		'filLeft
		'
		Me.filLeft.AllowDrop = True
		Me.filLeft.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.filLeft.CursorVisible = False
		Me.filLeft.DisableClick = False
		Me.filLeft.ImeMode = System.Windows.Forms.ImeMode.Off
		Me.filLeft.IsFindResult = False
		Me.filLeft.IsVirtual = False
		Me.filLeft.Location = New System.Drawing.Point(0, 24)
		Me.filLeft.Margin = New System.Windows.Forms.Padding(0)
		Me.filLeft.Name = "filLeft"
		Me.filLeft.Path = Nothing
		Me.filLeft.PathMask = Nothing
		Me.filLeft.ScrollBars = System.Windows.Forms.ScrollBars.None
		Me.filLeft.ScrollTop = 0
		Me.filLeft.SelectedIndex = 0
		Me.filLeft.SelectStart = 0
		Me.filLeft.Size = New System.Drawing.Size(300, 384)
		Me.filLeft.SortReverse = False
		Me.filLeft.SortType = CType(0, Records.RecordsLib.FileItemsSortType)
		Me.filLeft.TabIndex = 0
		Me.filLeft.ThumbnailMode = False
		'
		'diiRight
		'
		Me.diiRight.Dock = System.Windows.Forms.DockStyle.Top
		Me.diiRight.ForeColor = System.Drawing.SystemColors.ControlText
		Me.diiRight.Location = New System.Drawing.Point(0, 0)
		Me.diiRight.Margin = New System.Windows.Forms.Padding(0)
		Me.diiRight.Name = "diiRight"
		Me.diiRight.Path = Nothing
		Me.diiRight.SelectedCount = 0
		Me.diiRight.SelectedSize = 0
		Me.diiRight.Size = New System.Drawing.Size(296, 24)
		Me.diiRight.TabIndex = 4
		Me.diiRight.TabStop = False
		'
		'dviRight
		'
		Me.dviRight.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.dviRight.Drive = Nothing
		Me.dviRight.ForeColor = System.Drawing.SystemColors.ControlText
		Me.dviRight.Location = New System.Drawing.Point(0, 408)
		Me.dviRight.Margin = New System.Windows.Forms.Padding(0)
		Me.dviRight.Name = "dviRight"
		Me.dviRight.Size = New System.Drawing.Size(296, 24)
		Me.dviRight.TabIndex = 5
		Me.dviRight.TabStop = False
		'
		'filRight
		'
		Me.filRight.AllowDrop = True
		Me.filRight.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.filRight.CursorVisible = False
		Me.filRight.DisableClick = False
		Me.filRight.ImeMode = System.Windows.Forms.ImeMode.Off
		Me.filRight.IsFindResult = False
		Me.filRight.IsVirtual = False
		Me.filRight.Location = New System.Drawing.Point(0, 24)
		Me.filRight.Margin = New System.Windows.Forms.Padding(0)
		Me.filRight.Name = "filRight"
		Me.filRight.Path = Nothing
		Me.filRight.PathMask = Nothing
		Me.filRight.ScrollBars = System.Windows.Forms.ScrollBars.None
		Me.filRight.ScrollTop = 0
		Me.filRight.SelectedIndex = 0
		Me.filRight.SelectStart = 0
		Me.filRight.Size = New System.Drawing.Size(296, 384)
		Me.filRight.SortReverse = False
		Me.filRight.SortType = CType(0, Records.RecordsLib.FileItemsSortType)
		Me.filRight.TabIndex = 1
		Me.filRight.ThumbnailMode = False
		'
		'Log
		'
		Me.Log.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Log.ImeMode = System.Windows.Forms.ImeMode.Off
		Me.Log.Location = New System.Drawing.Point(0, 0)
		Me.Log.LogMode = False
		Me.Log.Name = "Log"
		Me.Log.SelectedIndex = -1
		Me.Log.Size = New System.Drawing.Size(600, 64)
		Me.Log.TabIndex = 6
		Me.Log.TabStop = False
		'
		'ToolStripStatusLabel1
		'
		Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
		Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(23, 23)
		Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
		'
		'ToolStripDropDownButton1
		'
		Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
		Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(23, 23)
		Me.ToolStripDropDownButton1.Text = "ToolStripDropDownButton1"
		'
		'ToolStripStatusLabel2
		'
		Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
		Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(23, 23)
		Me.ToolStripStatusLabel2.Text = "Test"
		'
		'ToolStripStatusLabel3
		'
		Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
		Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(23, 23)
		Me.ToolStripStatusLabel3.Text = "Test"
		'
		'ToolStripStatusLabel4
		'
		Me.ToolStripStatusLabel4.Name = "ToolStripStatusLabel4"
		Me.ToolStripStatusLabel4.Size = New System.Drawing.Size(23, 23)
		Me.ToolStripStatusLabel4.Text = "Test"
		'
		'stsLabel
		'
		Me.stsLabel.Name = "stsLabel"
		Me.stsLabel.Size = New System.Drawing.Size(23, 23)
		'
		'Filer
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
		Me.Controls.Add(Me.splLog)
		Me.Name = "Filer"
		Me.Size = New System.Drawing.Size(600, 500)
		Me.StatusItems.Add(Me.stsLabel)
		Me.Title = "Filer"
		Me.splLog.Panel1.ResumeLayout(False)
		Me.splLog.Panel2.ResumeLayout(False)
		Me.splLog.ResumeLayout(False)
		Me.splFile.Panel1.ResumeLayout(False)
		Me.splFile.Panel2.ResumeLayout(False)
		Me.splFile.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents splLog As System.Windows.Forms.SplitContainer
	Friend WithEvents splFile As System.Windows.Forms.SplitContainer
	Friend WithEvents filLeft As Records.Filer.FileListBox
	Friend WithEvents filRight As Records.Filer.FileListBox
	Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
	Friend WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
	Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
	Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
	Friend WithEvents ToolStripStatusLabel4 As System.Windows.Forms.ToolStripStatusLabel
	Friend WithEvents Log As Records.Filer.Log
	Friend WithEvents dviLeft As Records.Filer.DriveInfo
	Friend WithEvents dviRight As Records.Filer.DriveInfo
	Friend WithEvents diiLeft As Records.Filer.PathInfo
	Friend WithEvents diiRight As Records.Filer.PathInfo
	Friend WithEvents stsLabel As System.Windows.Forms.ToolStripStatusLabel

End Class
