<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileListBox
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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
    Friend WithEvents picFileList As System.Windows.Forms.PictureBox
    Friend WithEvents vscFileList As System.Windows.Forms.VScrollBar
    Friend WithEvents fswFileList As System.IO.FileSystemWatcher
    Friend WithEvents timFileList As System.Windows.Forms.Timer
    Friend WithEvents hscFileList As System.Windows.Forms.HScrollBar
    Friend WithEvents timIconLoader As System.Windows.Forms.Timer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.picFileList = New System.Windows.Forms.PictureBox
        Me.vscFileList = New System.Windows.Forms.VScrollBar
        Me.fswFileList = New System.IO.FileSystemWatcher
        Me.timFileList = New System.Windows.Forms.Timer(Me.components)
        Me.hscFileList = New System.Windows.Forms.HScrollBar
        Me.timIconLoader = New System.Windows.Forms.Timer(Me.components)
        CType(Me.picFileList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fswFileList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picFileList
        '
        Me.picFileList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picFileList.Location = New System.Drawing.Point(0, 0)
        Me.picFileList.Name = "picFileList"
        Me.picFileList.Size = New System.Drawing.Size(137, 129)
        Me.picFileList.TabIndex = 0
        Me.picFileList.TabStop = False
        '
        'vscFileList
        '
        Me.vscFileList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.vscFileList.LargeChange = 5
        Me.vscFileList.Location = New System.Drawing.Point(120, 0)
        Me.vscFileList.Maximum = 10
        Me.vscFileList.Name = "vscFileList"
        Me.vscFileList.Size = New System.Drawing.Size(17, 129)
        Me.vscFileList.TabIndex = 1
        Me.vscFileList.Visible = False
        '
        'fswFileList
        '
        Me.fswFileList.EnableRaisingEvents = True
        Me.fswFileList.NotifyFilter = CType(((((System.IO.NotifyFilters.FileName Or System.IO.NotifyFilters.DirectoryName) _
                    Or System.IO.NotifyFilters.Attributes) _
                    Or System.IO.NotifyFilters.Size) _
                    Or System.IO.NotifyFilters.LastWrite), System.IO.NotifyFilters)
        Me.fswFileList.SynchronizingObject = Me
        '
        'timFileList
        '
        Me.timFileList.Interval = 200
        '
        'hscFileList
        '
        Me.hscFileList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.hscFileList.LargeChange = 5
        Me.hscFileList.Location = New System.Drawing.Point(0, 112)
        Me.hscFileList.Maximum = 10
        Me.hscFileList.Name = "hscFileList"
        Me.hscFileList.Size = New System.Drawing.Size(120, 17)
        Me.hscFileList.TabIndex = 2
        Me.hscFileList.Visible = False
        '
        'timIconLoader
        '
        Me.timIconLoader.Interval = 50
        '
        'FileListBox
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.hscFileList)
        Me.Controls.Add(Me.vscFileList)
        Me.Controls.Add(Me.picFileList)
        Me.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "FileListBox"
        Me.Size = New System.Drawing.Size(137, 129)
        CType(Me.picFileList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fswFileList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
