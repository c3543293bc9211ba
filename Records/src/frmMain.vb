' Hosts one plugin control per tab page and rebuilds the menu, toolbar and status bar from
' whichever plugin control is selected. InitForm runs on Load. It subscribes to the plugin
' collection's Load and Unload events and the application's refresh and config events, then
' requests the "Filer" control. Plugins_Load wraps each new control in a tab, and RefreshPlugin
' makes the selected tab's control PluginApp.ActiveControl. Menus, toolbar, status bar and tab
' geometry all follow that active control, so RefreshPlugin runs after every tab add, removal,
' selection change or config reload. FullScreen moves the active control between its tab page and
' the form, and closing first asks every plugin for consent.
Imports Records.RecordsLib
Imports System.Collections.Generic
Imports System.Drawing.Printing


Partial Public Class frmMain
    Inherits MainFormBase

    ''' <summary>
    ''' Current full-screen mode; InitForm resets it to False, only the FullScreen setter changes it
    ''' afterwards, and Activated/Deactivate read it to toggle TopMost.
    ''' </summary>
    Private _FullScreen As Boolean
    ''' <summary>
    ''' Window state and bounds captured on entering full screen and written back on leaving it.
    ''' </summary>
    Private _SvWinState As FormWindowState
    Private _SvRect As Rectangle

#Region "Public"

    ''' <summary>
    ''' メインメニューの表示状態を取得、設定します。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property MenuVisible() As Boolean
        Get
            Return Me.mnuMain.Visible
        End Get
        Set(ByVal Value As Boolean)
            ' Only visibility changes here; tabMain is re-laid out on the next InitTabSize call
            ' from ChangeTheme, RefreshPlugin or leaving full screen.
            Me.mnuMain.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' ツールバーの表示状態を取得、設定します。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property ToolBarVisible() As Boolean
        Get
            Return Me.tlsMain.Visible
        End Get
        Set(ByVal Value As Boolean)
            tlsMain.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' ステータスバーの表示状態を取得、設定します。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property StatusBarVisible() As Boolean
        Get
            Return Me.stsMain.Visible
        End Get
        Set(ByVal Value As Boolean)
            Me.stsMain.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' フルスクリーン表示かを設定します。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property FullScreen() As Boolean
        Get
            Return _FullScreen
        End Get
        Set(ByVal Value As Boolean)
            ' Assigning the current value does nothing, so entering full screen twice cannot
            ' overwrite the saved bounds with the full-screen ones.
            If _FullScreen <> Value Then
                _FullScreen = Value
                Select Case _FullScreen
                    Case True
                        Dim x As Integer
                        ' The control stays hidden while it is moved and is shown again at the end
                        ' of each branch.
                        PluginApp.ActiveControl.Visible = False
                        ' The bars are taken off the form rather than hidden, so the moved control
                        ' has the whole client area; leaving full screen adds them back.
                        Controls.Remove(mnuMain)
                        Controls.Remove(tlsMain)
                        Controls.Remove(stsMain)

                        ' The active control is taken from the selected tab and put on the form,
                        ' leaving that page empty, which is how the False branch later finds where
                        ' it belongs.
                        x = tabMain.SelectedIndex
                        Dim p As PluginControl = PluginApp.ActiveControl
                        tabMain.TabPages(x).Controls.Remove(p)
                        Controls.Add(p)
                        p.Visible = True
                        p.Focus()
                        tabMain.Visible = False
                        ' The state is saved first so leaving can return to, for example,
                        ' Maximized; the form is made Normal before its bounds are read, so
                        ' _SvRect holds normal-window bounds.
                        _SvWinState = Me.WindowState
                        Me.WindowState = FormWindowState.Normal
                        _SvRect = New Rectangle
                        _SvRect.X = Me.Left
                        _SvRect.Y = Me.Top
                        _SvRect.Width = Me.Width
                        _SvRect.Height = Me.Height
                        ' Screen.GetBounds on the form's top-left corner picks the monitor
                        ' containing that point, so the window fills the monitor it was on.
                        Dim sc As Rectangle = Screen.GetBounds(New Point(Me.Left, Me.Top))
                        ' A borderless TopMost form covering the whole screen bounds hides the
                        ' taskbar; TopMost is dropped again whenever the form is deactivated.
                        Me.FormBorderStyle = FormBorderStyle.None
                        Me.TopMost = True
                        Me.Left = sc.Left
                        Me.Top = sc.Top
                        Me.Width = sc.Width
                        Me.Height = sc.Height
                        PluginApp.ActiveControl = p
                        PluginApp.ActiveControl.Visible = True
                    Case False
                        PluginApp.ActiveControl.Visible = False
                        Controls.Add(tlsMain)
                        Controls.Add(mnuMain)
                        Controls.Add(stsMain)
                        Me.FormBorderStyle = FormBorderStyle.Sizable
                        Me.TopMost = False
                        ' Bounds are restored before WindowState, so a window that was maximized
                        ' gets its normal bounds back and then maximizes again.
                        Me.Left = _SvRect.Left
                        Me.Top = _SvRect.Top
                        Me.Width = _SvRect.Width
                        Me.Height = _SvRect.Height
                        Me.WindowState = _SvWinState

                        Dim i As Integer
                        ' The first page with no controls is taken as the one emptied on entry;
                        ' adding the control to it also removes it from the form. If no page is
                        ' empty, the control stays on the form.
                        For i = 0 To tabMain.TabPages.Count - 1
                            If tabMain.TabPages(i).Controls.Count = 0 Then
                                tabMain.TabPages(i).Controls.Add(PluginApp.ActiveControl)
                                Exit For
                            End If
                        Next
                        tabMain.Visible = True
                        ' The bars are visible again, so the tab area is shrunk to fit between
                        ' them.
                        InitTabSize()
                        PluginApp.ActiveControl.Visible = True
                End Select
            End If
        End Set
    End Property

#End Region

#Region "Event"


    ''' <summary>
    ''' メインフォームのアクティベート
    ''' </summary>
    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' TopMost is held only while the form is active, so switching to another window does not
        ' leave the borderless form covering it.
        If _FullScreen = True Then
            Me.TopMost = True
        End If
    End Sub

    ''' <summary>
    ''' メインフォームの非アクティベート
    ''' </summary>
    Private Sub frmMain_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        If _FullScreen = True Then
            Me.TopMost = False
        End If
    End Sub


    ''' <summary>
    ''' メインフォームが閉じる
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' プラグインに終了してよいか聞く
        Dim p As Plugin
        ' One plugin returning False cancels the close before any control is notified, so a vetoed
        ' close never raises RaiseClose.
        For Each p In PluginApp.Plugins
            If p.AskExitApplication = False Then
                e.Cancel = True
                Exit Sub
            End If
        Next
        Dim pc As PluginControl
        For Each pc In PluginApp.Controls
            ' 終了を通知する
            pc.RaiseClose()
        Next
        ' Saves the window position and ends the application once nothing vetoes the close.
        ' Application.Exit under Mono raises no FormClosed for this modal form.
        CloseForm()
    End Sub


    ''' <summary>
    ''' メインフォームのロード
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Handlers are attached and the first tab loaded before the form is activated.
        InitForm()
        Me.Activate()
    End Sub

    ''' <summary>
    ''' WndProcをすべてのプラグインにプロパゲートする
    ''' </summary>
    ''' <param name="m"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Each message is offered to every loaded plugin control, in PluginApp.Controls order,
        ' before the form's own handling.
        Dim p As PluginControl
        For Each p In PluginApp.Controls
            p.ParentWndProc(m)
        Next
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Tabindexが変わった
    ''' </summary>
    Private Sub tabMain_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabMain.SelectedIndexChanged
        ' With no tabs left nothing is done. Otherwise the outgoing control gets RaiseDeActivate
        ' before RefreshPlugin makes the new tab's control active and raises RaiseActivate.
        If tabMain.TabCount > 0 Then
            If PluginApp.ActiveControl IsNot Nothing Then
                PluginApp.ActiveControl.RaiseDeActivate()
            End If
            RefreshPlugin()
        End If
    End Sub

    ''' <summary>
    ''' Attached in Plugins_Load. It renames the tab only while the control sits directly on a
    ''' TabPage, not while it is on the form in full screen.
    ''' </summary>
    Private Sub PluginEvent_TitleChange(ByVal sender As Object, ByVal e As EventArgs)
        Dim p As PluginControl = CType(sender, PluginControl)
        If p.Parent.GetType Is GetType(TabPage) Then
            Dim tb As TabPage = p.Parent
            tb.Text = p.Title
        End If
    End Sub

    ''' <summary>
    ''' Only the Vista styles are custom painted; XP and Standard keep the system renderer chosen in
    ''' ChangeTheme.
    ''' </summary>
    Private Sub mnuMain_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mnuMain.Paint
        Dim gr As Graphics = e.Graphics
        Select Case PluginApp.VisualStyle
            Case PluginApp.VisualStyles.XP, PluginApp.VisualStyles.Standard
                Return
            Case PluginApp.VisualStyles.VistaGlass, PluginApp.VisualStyles.VistaNonGlass
                PluginApp.Utils.DrawVistaRectangele(gr, New Rectangle(0, 0, mnuMain.Width, mnuMain.Height), PluginUtils.DVRType.Header, PluginUtils.DVRBorder.Bottom, 0)
        End Select
    End Sub

    ''' <summary>
    ''' Tag carries the PluginInfo set in RefreshPlugin. AddPage loads a control by its TypeName,
    ''' and the new tab appears through Plugins_Load.
    ''' </summary>
    Private Sub mniHome_ExecutePlugin_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim pi As PluginInfo
        pi = CType(CType(sender, ToolStripMenuItem).Tag, PluginInfo)
        AddPage(pi.TypeName)
    End Sub

    Private Sub mniHome_Config_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHome_Config.Click
        Dim frm As New frmConfig
        ' Nothing is reloaded when the dialog is cancelled. Plugins reload their settings before
        ' the theme resizes the tabs, so the Filer lays out the columns it has been given.
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            RefreshConfig()
            ChangeTheme()
            RefreshPlugin()
        End If
    End Sub

    Private Sub mniHome_PluginConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHome_PluginConfig.Click
        ' The menu item exists only when ActiveControl is set (see RefreshPlugin). The theme is
        ' applied first, then the active plugin reloads its settings, then RefreshConfig reloads
        ' every plugin and control, so the active plugin is told twice.
        If PluginApp.ActiveControl.Plugin.ShowConfig() = DialogResult.OK Then
            ChangeTheme()
            PluginApp.ActiveControl.Plugin.RaiseLoadConfig()
            RefreshConfig()
            RefreshPlugin()
        End If
    End Sub

    Private Sub mnuHome_ClosePlugin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHome_ClosePlugin.Click
        ' The Home menu entry shares the close button's handler.
        Me.mnuClose_Click(sender, e)
    End Sub

    Private Sub mnuHome_Exit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHome_Exit.Click
        Me.Close()
    End Sub

    Private Sub mnuHelp_Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp_Help.Click
        ' The help file is looked up beside the executable.
        System.Windows.Forms.Help.ShowHelp(New Control, Application.StartupPath & "\Records.chm")
    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click
        If tabMain.TabCount > 0 Then
            ' The selected tab's first control is taken as its plugin control; it is removed from
            ' the plugin collection before being disposed.
            Dim ctrl As PluginControl = CType(tabMain.SelectedTab.Controls(0), PluginControl)
            PluginApp.Plugins.RemoveControl(ctrl)
            ctrl.Dispose()
            ' アイコンの更新
            mnuClose.Visible = False
            mnuClose.Visible = True
        End If
    End Sub

    Private Sub tlsMain_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles tlsMain.Paint
        Dim gr As Graphics = e.Graphics
        Select Case PluginApp.VisualStyle
            Case PluginApp.VisualStyles.XP, PluginApp.VisualStyles.Standard
                Return
            Case PluginApp.VisualStyles.VistaGlass, PluginApp.VisualStyles.VistaNonGlass
                ' The height is one less than the strip's, so the bottom pixel row is not covered.
                PluginApp.Utils.DrawVistaRectangele(gr, New Rectangle(0, 0, tlsMain.Width, tlsMain.Height - 1), PluginUtils.DVRType.ToolBar, PluginUtils.DVRBorder.ToolBarBottom, 0)
        End Select
    End Sub


    Private Sub tsiMain_ExecutePlugin(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim pi As PluginInfo
        pi = CType(CType(sender, ToolStripButton).Tag, PluginInfo)
        AddPage(pi.TypeName)
    End Sub

#End Region

#Region "Plugins"

    ''' <summary>
    ''' プラグインコントロールが作られた
    ''' </summary>
    Private Sub Plugins_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim p As TabPage = New TabPage
        Dim ctrl As PluginControl = CType(sender, PluginControl)
        ' LoadControl raises Load with Nothing when no plugin exports the type; no tab is made.
        If ctrl Is Nothing Then Return
        ' Selecting the page can raise SelectedIndexChanged before the control is added to
        ' PluginApp.Controls, so RefreshPlugin runs once more after it is registered.
        ctrl.Dock = DockStyle.Fill
        AddHandler ctrl.TitleChange, AddressOf PluginEvent_TitleChange
        p.Text = ctrl.Title
        p.Controls.Add(ctrl)
        tabMain.TabPages.Add(p)
        tabMain.SelectedTab = p
        ctrl.Focus()
        PluginApp.Controls.Add(ctrl)
        RefreshPlugin()
    End Sub

    ''' <summary>
    ''' プラグインコントロールがアンロードされた
    ''' </summary>
    Private Sub Plugins_UnLoad(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The tab is removed only when the control sits on a TabPage. In every case the handler is
        ' detached, close raised, the control unregistered and disposed, and the menus rebuilt.
        Dim ctrl As PluginControl = CType(sender, PluginControl)
        If ctrl.Parent.GetType Is GetType(TabPage) Then
            Dim p As TabPage = ctrl.Parent
            Dim i As Integer
            For i = 0 To tabMain.TabCount - 1
                If ctrl.ParentPlugin Is tabMain.TabPages(i).Controls(0) Then
                    tabMain.SelectedIndex = i
                End If
            Next
            ' Without a parent tab the first tab is selected, as Windows does; Mono would leave the
            ' next page selected but hidden.
            If tabMain.SelectedTab Is p AndAlso tabMain.TabCount > 1 Then tabMain.SelectedIndex = If(tabMain.SelectedIndex = 0, 1, 0)
            tabMain.TabPages.Remove(p)
            ' The control is detached before the page is disposed, so disposing the page does not
            ' dispose it; it is disposed separately after RaiseClose.
            p.Controls.Remove(ctrl)
            p.Dispose()
        End If
        RemoveHandler ctrl.TitleChange, AddressOf PluginEvent_TitleChange
        ctrl.RaiseClose()
        PluginApp.Controls.Remove(ctrl)
        ctrl.Dispose()
        RefreshPlugin()
        ' Focus returns to the form after its tab is gone.
        Me.Focus()
    End Sub

#End Region

#Region "Application"
    ''' <summary>
    ''' Raised through PluginApp.OnRefreshForm, letting a plugin ask for menus and bars to be
    ''' rebuilt.
    ''' </summary>
    Private Sub Plugins_RefreshForm()
        RefreshPlugin()
    End Sub

    ''' <summary>
    ''' PluginApp.OnShowConfig opens the same dialog as the menu; the handler never reads its
    ''' arguments, so Nothing is passed.
    ''' </summary>
    Private Sub Plugins_ShowConfig()
        Me.mniHome_Config_Click(Nothing, Nothing)
    End Sub

    Private Sub timDialog_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timDialog.Tick
        ' On each timer tick the dialog manager is given the chance to show a pending dialog.
        PluginApp.DialogManager.ShowDialog()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' フォームの初期化
    ''' </summary>
    Private Sub InitForm()
        _FullScreen = False

        ' The title is "Records" followed by the application version.
        Me.Text = String.Format("{0} {1}", "Records", PluginApp.Version)
        AddHandler PluginApp.Plugins.Load, AddressOf Plugins_Load
        AddHandler PluginApp.Plugins.Unload, AddressOf Plugins_UnLoad

        AddHandler PluginApp.OnRefreshForm, AddressOf Plugins_RefreshForm
        AddHandler PluginApp.OnShowConfig, AddressOf Plugins_ShowConfig

        ChangeTheme()
        InitTabSize()


        ' Loading Filer raises Load, which becomes the first tab; the handlers above must be
        ' attached first or no tab would be made.
        PluginApp.Plugins.LoadControl("Filer")
    End Sub


    ''' <summary>
    ''' メインフォームの終了処理を行う
    ''' </summary>
    Private Sub CloseForm()
        ' The position is saved only when Session/SavePosition is True. Normal saves state and
        ' bounds; Maximized saves only the state, keeping earlier bounds; Minimized writes
        ' nothing.
        If PluginApp.Config("Session/SavePosition").Value = True Then
            Select Case Me.WindowState
                Case FormWindowState.Normal
                    PluginApp.Session("Records", "WindowState") = "Normal"
                    PluginApp.Session("Records", "Left") = CStr(Me.Left)
                    PluginApp.Session("Records", "Top") = CStr(Me.Top)
                    PluginApp.Session("Records", "Width") = CStr(Me.Width)
                    PluginApp.Session("Records", "Height") = CStr(Me.Height)
                Case FormWindowState.Maximized
                    PluginApp.Session("Records", "WindowState") = "Maxmized"
            End Select
        End If

        ' The application ends whether or not the position was saved.
        Common.ExitApplication()
    End Sub

    ''' <summary>
    ''' プラグインタブを追加する
    ''' </summary>
    ''' <param name="name"></param>
    Private Sub AddPage(ByVal name As String)
        ' The tab comes from the Load event raised by LoadControl; the return value is not used.
        Dim ctrl As PluginControl = PluginApp.Plugins.LoadControl(name)
    End Sub

    ''' <summary>
    ''' Sets the active control from the selected tab, then rebuilds menu, toolbar and status bar
    ''' from it and resizes the tab area.
    ''' </summary>
    Private Sub RefreshPlugin()
        If tabMain.TabCount > 0 Then
            ' A tab's plugin control is always its first child, as placed by Plugins_Load.
            PluginApp.ActiveControl = CType(tabMain.SelectedTab.Controls(0), PluginControl)
            PluginApp.ActiveControl.Focus()
        Else
            PluginApp.ActiveControl = Nothing
        End If
        If PluginApp.ActiveControl IsNot Nothing Then
            PluginApp.ActiveControl.RaiseActivate()
        End If

        ' メニュー
        mnuMain.Items.Clear()
        tlsMain.Items.Clear()

        Dim p As Plugin
        Dim mn As ToolStripMenuItem
        Dim tsi As ToolStripItem

        ' "Records"
        Dim col As ToolStripItemCollection = mnuHome.DropDownItems
        ' The Home drop-down gets one item per PluginInfo of every plugin, then its fixed designer
        ' items; those are fields of the form, so clearing the collection does not lose them.
        col.Clear()
        For Each p In PluginApp.Plugins
            Dim pi() As PluginInfo = p.GetPluginInfo()
            If pi Is Nothing = False Then
                Dim inf As PluginInfo
                For Each inf In p.GetPluginInfo()
                    mn = New ToolStripMenuItem
                    mn.Text = inf.Text
                    mn.Image = inf.Image
                    mn.ShortcutKeys = inf.ShortcutKeys
                    mn.Tag = inf
                    ' Magenta pixels in plugin images are drawn transparent.
                    mn.ImageTransparentColor = Color.Magenta
                    AddHandler mn.Click, AddressOf mniHome_ExecutePlugin_Click
                    Me.mnuHome.DropDownItems.Add(mn)
                Next
            End If
        Next

        col.Add(mnuHome_Sep1)
        col.Add(mnuHome_Config)
        ' The per-plugin settings item is offered only when the active plugin is not Filer and has
        ' settings; its text is the plugin Description plus "の設定".
        If PluginApp.ActiveControl IsNot Nothing AndAlso PluginApp.ActiveControl.Plugin.Name <> "Filer" AndAlso PluginApp.ActiveControl.Plugin.HasConfig = True Then
            mnuHome_PluginConfig.Text = PluginApp.ActiveControl.Plugin.Description & "の設定"
            col.Add(mnuHome_PluginConfig)
        End If

        col.Add(mnuHome_Sep2)
        col.Add(mnuHome_ClosePlugin)
        col.Add(mnuHome_Exit)

        col = Nothing

        mnuMain.Items.Add(mnuHome)
        If PluginApp.ActiveControl IsNot Nothing Then
            ' The menu order is Home, the active control's own menus, Help, then Close.
            For Each mn In PluginApp.ActiveControl.MenuItems
                mnuMain.Items.Add(mn)
            Next
        End If
        mnuMain.Items.Add(mnuHelp)

        mnuMain.Items.Add(mnuClose)

        ' ツールバー
        If PluginApp.ActiveControl IsNot Nothing Then
            ' The toolbar holds only the active control's items; with no active control it stays
            ' empty.
            For Each tsi In PluginApp.ActiveControl.ToolStripItems
                tlsMain.Items.Add(tsi)
            Next
        End If

        ' ステータスバー
        ' The status bar is always cleared, then filled from the active control if one exists.
        stsMain.Items.Clear()
        If PluginApp.ActiveControl IsNot Nothing Then
            For Each tsi In PluginApp.ActiveControl.StatusItems
                stsMain.Items.Add(tsi)
            Next
        End If
        ' An empty status strip has no height under Mono, so the tab size is taken again with the
        ' items in place.
        InitTabSize()
    End Sub

    ''' <summary>
    ''' Every plugin reloads its settings first, then every loaded control.
    ''' </summary>
    Private Sub RefreshConfig()
        ' プラグインに設定のリロードを通知する
        Dim p As Plugin
        For Each p In PluginApp.Plugins
            p.RaiseLoadConfig()
        Next
        Dim pc As PluginControl
        For Each pc In PluginApp.Controls
            pc.RaiseLoadConfig()
        Next
    End Sub

    ''' <summary>
    ''' Applies the theme, picks render modes to match the owner-drawn Paint handlers, sets bar
    ''' visibility and tab multiline mode from config, then resizes the tab area.
    ''' </summary>
    Private Sub ChangeTheme()
        Call Common.SetTheme()
        ' 設定の再読み込み
        Select Case PluginApp.VisualStyle
            Case PluginApp.VisualStyles.XP, PluginApp.VisualStyles.Standard
                mnuMain.RenderMode = ToolStripRenderMode.System
                tlsMain.RenderMode = ToolStripRenderMode.System
            Case PluginApp.VisualStyles.VistaGlass, PluginApp.VisualStyles.VistaNonGlass
                mnuMain.RenderMode = ToolStripRenderMode.ManagerRenderMode
                tlsMain.RenderMode = ToolStripRenderMode.ManagerRenderMode
        End Select
        If PluginApp.Config("Visible/Toolbar").Value = True Then
            tlsMain.Visible = True
        Else
            tlsMain.Visible = False
        End If

        If PluginApp.Config("Visible/Statusbar").Value = True Then
            stsMain.Visible = True
        Else
            stsMain.Visible = False
        End If
        ' The tab row mode is read straight from the Tab/MultiLine setting.
        tabMain.Multiline = CBool(PluginApp.Config("Tab/MultiLine").Value)
        InitTabSize()
    End Sub

    ''' <summary>
    ''' w accumulates the heights of the visible top bars and becomes the tab area's Top. For
    ''' example, client height 600 with menu 24, toolbar 25 and status 22 gives Top 49 and Height
    ''' 600-49-22=529. Hidden bars take no space.
    ''' </summary>
    Private Sub InitTabSize()
        Dim w As Integer = 0
        Dim h As Integer = Me.ClientRectangle.Height
        If mnuMain.Visible Then w += mnuMain.Height
        If tlsMain.Visible Then w += tlsMain.Height
        h -= w
        If stsMain.Visible Then h -= stsMain.Height

        With tabMain
            .Top = w
            .Left = 0
            .Width = Me.ClientRectangle.Width
            .Height = h
        End With
    End Sub

#End Region

End Class
