<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits RecordsLib.MainFormBase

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.stsMain = New System.Windows.Forms.StatusStrip
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.mnuMain = New System.Windows.Forms.MenuStrip
        Me.mnuHome = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHome_Sep1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuHome_Config = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHome_PluginConfig = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHome_Sep2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuHome_ClosePlugin = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHome_Exit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuClose = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelp_Help = New System.Windows.Forms.ToolStripMenuItem
        Me.tlsMain = New System.Windows.Forms.ToolStrip
        Me.tsiMain_Sep1 = New System.Windows.Forms.ToolStripSeparator
        Me.timDialog = New System.Windows.Forms.Timer(Me.components)
        Me.mnuMain.SuspendLayout()
        Me.tlsMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'stsMain
        '
        Me.stsMain.Location = New System.Drawing.Point(0, 346)
        Me.stsMain.Name = "stsMain"
        Me.stsMain.Size = New System.Drawing.Size(571, 22)
        Me.stsMain.TabIndex = 0
        Me.stsMain.Text = "StatusStrip1"
        '
        'tabMain
        '
        Me.tabMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabMain.ItemSize = New System.Drawing.Size(0, 17)
        Me.tabMain.Location = New System.Drawing.Point(12, 61)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(403, 190)
        Me.tabMain.TabIndex = 2
        Me.tabMain.TabStop = False
        '
        'mnuMain
        '
        Me.mnuMain.BackColor = System.Drawing.SystemColors.Control
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHome, Me.mnuClose, Me.mnuHelp})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.mnuMain.Size = New System.Drawing.Size(571, 24)
        Me.mnuMain.TabIndex = 3
        Me.mnuMain.Text = "MenuStrip1"
        '
        'mnuHome
        '
        Me.mnuHome.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHome_Sep1, Me.mnuHome_Config, Me.mnuHome_PluginConfig, Me.mnuHome_Sep2, Me.mnuHome_ClosePlugin, Me.mnuHome_Exit})
        Me.mnuHome.Name = "mnuHome"
        Me.mnuHome.Size = New System.Drawing.Size(74, 20)
        Me.mnuHome.Text = "Records(&X)"
        '
        'mnuHome_Sep1
        '
        Me.mnuHome_Sep1.Name = "mnuHome_Sep1"
        Me.mnuHome_Sep1.Size = New System.Drawing.Size(182, 6)
        '
        'mnuHome_Config
        '
        Me.mnuHome_Config.Name = "mnuHome_Config"
        Me.mnuHome_Config.Size = New System.Drawing.Size(185, 22)
        Me.mnuHome_Config.Text = "設定(&S)"
        '
        'mnuHome_PluginConfig
        '
        Me.mnuHome_PluginConfig.Name = "mnuHome_PluginConfig"
        Me.mnuHome_PluginConfig.Size = New System.Drawing.Size(185, 22)
        Me.mnuHome_PluginConfig.Text = "プラグインの設定"
        '
        'mnuHome_Sep2
        '
        Me.mnuHome_Sep2.Name = "mnuHome_Sep2"
        Me.mnuHome_Sep2.Size = New System.Drawing.Size(182, 6)
        '
        'mnuHome_ClosePlugin
        '
        Me.mnuHome_ClosePlugin.Name = "mnuHome_ClosePlugin"
        Me.mnuHome_ClosePlugin.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.mnuHome_ClosePlugin.Size = New System.Drawing.Size(185, 22)
        Me.mnuHome_ClosePlugin.Text = "タブを閉じる(&C)"
        '
        'mnuHome_Exit
        '
        Me.mnuHome_Exit.Name = "mnuHome_Exit"
        Me.mnuHome_Exit.Size = New System.Drawing.Size(185, 22)
        Me.mnuHome_Exit.Text = "終了(&X)"
        '
        'mnuClose
        '
        Me.mnuClose.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.mnuClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.mnuClose.Image = My.Resources.Resources.Close
        Me.mnuClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuClose.Name = "mnuClose"
        Me.mnuClose.Size = New System.Drawing.Size(28, 20)
        Me.mnuClose.Text = "閉じる"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelp_Help})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(62, 20)
        Me.mnuHelp.Text = "ヘルプ(&H)"
        '
        'mnuHelp_Help
        '
        Me.mnuHelp_Help.Name = "mnuHelp_Help"
        Me.mnuHelp_Help.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.mnuHelp_Help.Size = New System.Drawing.Size(117, 22)
        Me.mnuHelp_Help.Text = "ヘルプ"
        '
        'tlsMain
        '
        Me.tlsMain.BackColor = System.Drawing.SystemColors.Control
        Me.tlsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tlsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsiMain_Sep1})
        Me.tlsMain.Location = New System.Drawing.Point(0, 24)
        Me.tlsMain.Name = "tlsMain"
        Me.tlsMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tlsMain.Size = New System.Drawing.Size(571, 25)
        Me.tlsMain.TabIndex = 4
        Me.tlsMain.Text = "ToolStrip1"
        '
        'tsiMain_Sep1
        '
        Me.tsiMain_Sep1.Name = "tsiMain_Sep1"
        Me.tsiMain_Sep1.Size = New System.Drawing.Size(6, 25)
        '
        'timDialog
        '
        Me.timDialog.Enabled = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(571, 368)
        Me.Controls.Add(Me.tlsMain)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.stsMain)
        Me.Controls.Add(Me.mnuMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.mnuMain
        Me.MinimumSize = New System.Drawing.Size(300, 300)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Records"
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.tlsMain.ResumeLayout(False)
        Me.tlsMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents stsMain As System.Windows.Forms.StatusStrip
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuHome As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHome_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlsMain As System.Windows.Forms.ToolStrip
    Friend WithEvents mnuHome_Sep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuHome_Config As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHome_Sep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiMain_Sep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuHome_PluginConfig As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHome_ClosePlugin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp_Help As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents timDialog As System.Windows.Forms.Timer
End Class
