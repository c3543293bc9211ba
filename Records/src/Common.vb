' Starts the application and sets up its shared state in PluginApp before the main window opens.
' Main makes the executable's folder the working directory, runs InitializeApplication, then shows
' PluginApp.Form modally, so initialization must assign that form first. Initialization builds the
' version text, chooses where the session and data live, loads and initializes plugins, takes the
' configuration from the "Filer" plugin, and sizes the main form from the session or the config.
' ExitApplication shuts down each plugin, then writes the session back to its file.
Imports Records.RecordsLib
Imports System.IO

Module Common
    Public TemplateConfig As Config

    Public Sub Main()
        ' Relative paths used later then resolve against the executable's folder.
        ChDir(Application.StartupPath)
        InitializeApplication()

        PluginApp.Form.ShowDialog()
    End Sub

    Public Sub InitializeApplication()
        Dim ver As Version = My.Application.Info.Version
        PluginApp.Version = String.Format("{1}.{2}.{3}", _
            "Records", ver.Major, ver.Minor, ver.Build)
        If ver.Revision > 0 Then
            PluginApp.Version += "β"
            If ver.Revision > 1 Then PluginApp.Version &= CStr(ver.Revision)
        End If
        ver = Nothing

        'VisualStyleの設定をする
        If VisualStyles.VisualStyleInformation.IsEnabledByUser Then
            Application.EnableVisualStyles()
        End If

        ' A "Records.User" file switches to per-user storage, where the session sits in the user's
        ' app-data folder and the data path comes from the session, defaulting to that folder.
        ' Otherwise both sit beside the executable.
        If PluginApp.VFS.ExistsFile("Records.User") Then
            PluginApp.SessionPath = Application.UserAppDataPath
            PluginApp.Session.Load(PluginApp.SessionFile)
            PluginApp.DataPath = PluginApp.Session.GetString("Records", "DataPath", PluginApp.SessionPath)
        Else
            PluginApp.SessionPath = Application.StartupPath
            PluginApp.Session.Load(PluginApp.SessionFile)
            PluginApp.DataPath = Application.StartupPath
        End If

        'プラグインを読み込む
        PluginApp.Plugins.LoadPlugins(Application.StartupPath)
        'プラグインを初期化する
        PluginApp.Plugins.InitializePlugins()

        ' The configuration and its template come from the "Filer" plugin, so that plugin has to
        ' be among those just loaded.
        Dim filer As Plugin = PluginApp.Plugins.FindPlugin("Filer")
        PluginApp.Config = filer.Config
        TemplateConfig = filer.CreateConfig()
        PluginApp.Script.InitScript()

        'プラグインが読み込まれたイベント
        PluginApp.Plugins.Loaded()

        'ConfigからMainFormを設定する
        Dim mf As New frmMain
        ' With SavePosition on, the bounds stored in the session win, and the Window values in the
        ' config serve only as defaults.
        If PluginApp.Config("Session/SavePosition").Value = True Then
            mf.Left = CInt(PluginApp.Session.GetInteger("Records", "Left", PluginApp.Config("Window/Left").Value))
            mf.Top = CInt(PluginApp.Session.GetInteger("Records", "Top", PluginApp.Config("Window/Top").Value))
            mf.Width = CInt(PluginApp.Session.GetInteger("Records", "Width", PluginApp.Config("Window/Width").Value))
            mf.Height = CInt(PluginApp.Session.GetInteger("Records", "Height", PluginApp.Config("Window/Height").Value))

            If PluginApp.Session("Records", "WindowState") = "Maxmized" Then mf.WindowState = FormWindowState.Maximized
        Else
            mf.Left = CInt(PluginApp.Config("Window/Left").Value)
            mf.Top = CInt(PluginApp.Config("Window/Top").Value)
            mf.Width = CInt(PluginApp.Config("Window/Width").Value)
            mf.Height = CInt(PluginApp.Config("Window/Height").Value)
        End If

        PluginApp.Form = mf     'メインフォームを設定

        ' A value of zero days turns cache clearing off, and any positive value is passed on as
        ' the number of days.
        If PluginApp.Config("Cache/SaveDays").Value > 0 Then PluginApp.Utils.ClearCache(PluginApp.Config("Cache/SaveDays").Value)
    End Sub

    Public Sub ExitApplication()
        ' Plugins are shut down before the session is written.
        For Each pl As Plugin In PluginApp.Plugins
            pl.ExitPlugin()
        Next pl

        PluginApp.Session.Save(PluginApp.SessionFile)
    End Sub

    ''' <summary>
    ''' Rebuilds the option definitions from scratch and snapshots them as TemplateConfig. If
    ''' Records.config exists in the data path, its values are laid over them, and the result is
    ''' marked as unmodified.
    ''' </summary>
    Private Sub CreateConfig()
        Dim cn As Integer = 0
        With PluginApp.Config
            .Clear()

            'Window
            With .AddCategory("Window", "ウィンドウ", "")
                .Add("SavePosition", "終了位置を保存する", False, ConfigTypes.CheckBox)
                .Add("Left", "起動時のX座標", 32, ConfigTypes.Number)
                .Add("Top", "起動時のY座標", 32, ConfigTypes.Number)
                .Add("Width", "起動時の横幅", 960, ConfigTypes.Number)
                .Add("Height", "起動時の高さ", 700, ConfigTypes.Number)
                .Add("VistaModoki", "似非Vista", False, ConfigTypes.Number)
            End With

            'Plugins
            With .AddCategory("LoadPlugins", "起動プラグイン", "起動時にロードするプラグインにチェックを入れて下さい。")
                Dim def As Boolean
                ' Adds one checkbox per plugin type across all plugins, and only the "Filer" type
                ' starts checked.
                For Each pl As Plugin In PluginApp.Plugins
                    For Each pi As PluginInfo In pl.PluginInfos
                        def = False
                        If pi.TypeName = "Filer" Then def = True
                        .Add(pi.TypeName, pi.Text, def, ConfigTypes.CheckBox)
                    Next pi
                Next pl
            End With

            'Folder
            With .AddCategory("Cache", "一時ファイル", "仮想ディレクトリ使用時の一時ファイルについての設定です。")
                .Add("TempPath", "一時ファイル保存先", "C:\Temp", ConfigTypes.Folder)
                With .Add("SaveDays", "保存期間", 7, ConfigTypes.Number)
                    ' Limits the cache lifetime to between 0 and 365 days.
                    .Min = 0 : .Max = 365
                End With
            End With
        End With

        Dim config As String = PluginApp.DataPath & "\Records.config"
        ' The clone is taken before the file is loaded, so it keeps the built-in defaults.
        TemplateConfig = PluginApp.Config.Clone()

        If IO.File.Exists(config) Then
            PluginApp.Config.Load(config, TemplateConfig, True)
        End If

        ' Cleared so that values loaded from the file do not count as user changes.
        PluginApp.Config.Modified = False
    End Sub

    Public Sub SetTheme()
        ' Theme names not listed here leave the current visual style unchanged.
        Select Case PluginApp.Config("View/Theme").Value
            Case "Classic" : PluginApp.VisualStyle = PluginApp.VisualStyles.Classic
            Case "XP"      : PluginApp.VisualStyle = PluginApp.VisualStyles.XP
            Case "Vista"   : PluginApp.VisualStyle = PluginApp.VisualStyles.Vista
            Case "Vista2"  : PluginApp.VisualStyle = PluginApp.VisualStyles.Vista2
        End Select
    End Sub

    Public Sub Test()

    End Sub
End Module
