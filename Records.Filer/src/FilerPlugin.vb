' Sets up a file-manager plugin, listed as "Filer", inside the RecordsLib host. The class handles
' the host's Load, LoadConfig, Loaded and Unload events and overrides the members the host calls
' for plugin info, script objects, exit permission and the default settings tree. Load creates the
' shared objects: MyThreads, MyPathHistory, MyLoadLog, the started icon loader and MyScript.
' LoadConfig then applies settings to those objects, so it needs Load to have run first, and
' Loaded needs MyScript from Load to fire the script's AppLoad event. Unload aborts every thread
' still listed in MyThreads, stops icon loading and fires AppClose, and AskExitApplication refuses
' to exit while that list is non-empty. CreateConfig fills the command, collection and icon lists,
' then builds each setting category, list template and default key, mouse, menu and toolbar
' binding whose paths, such as "Icon/ThumbnailSize", the handlers read back through MyConfig.
Imports System.Text

Imports Records.RecordsLib

''' <summary>
''' The My… fields this class assigns are declared outside it, so any other code that reads them
''' sees the objects Load creates and LoadConfig reconfigures.
''' </summary>
Public Class FilerPlugin
    Inherits RecordsLib.Plugin

    ''' <summary>
    ''' Every step runs inside one Try, so an exception at any step skips the remaining ones. The
    ''' fields after the failing step then stay as they were, and LoadConfig, Loaded and Unload
    ''' dereference several of them.
    ''' </summary>
    Private Sub FilerPlugin_Load() Handles Me.Load
        Try
            ' 初期化
            MyPlugin = Me
            MyConfig = Me.Config
            ' Running work is tracked here. AskExitApplication blocks exit while it holds
            ' anything, and Unload empties it by aborting each entry.
            MyThreads = New FilerThreadCollection
            ' Created empty here. Its Max and Duplicate settings are applied in LoadConfig, not at
            ' construction.
            MyPathHistory = New HistoryItemCollection
            ' This is the host's VFS object, not a copy made here. The start directory, the root of
            ' the current drive, is set on that shared object.
            MyVFS = PluginApp.VFS
            MyVFS.ChangeDirectory(MyVFS.GetPathRoot(MyVFS.CurrentDirectory))
            ' Collects text rather than showing it: LoadConfig appends the result of
            ' CreateKeybindTable, and Loaded appends the message of a failed AppLoad script call.
            MyLoadLog = New StringBuilder
            MyIconLoaderLock = New Object
            ' Starting at Nothing lets the first LoadConfig skip its Release call and simply build
            ' the cache. Later runs release the previous cache before replacing it.
            MyIconCache = Nothing
            MyIconLoader = New IconLoader()
            ' The loader is started before its ThumbnailSize is assigned on the next line.
            ' LoadConfig assigns the size again, so a changed setting reaches the already running
            ' loader.
            MyIconLoader.Start()
            ' Reads the "ThumbnailSize" item of the "Icon" category that CreateConfig defines with
            ' default 48. Renaming either name there breaks this lookup.
            MyIconLoader.ThumbnailSize = MyConfig("Icon/ThumbnailSize").Value

            InitContexMenut()

            ' Created last in the Try. If an earlier step throws, MyScript stays unset, and
            ' Loaded, Unload and GetScriptInfo all use it.
            MyScript = New FilerScript

        Catch ex As Exception
            ' The box shows the exception message followed directly by its stack trace, with no
            ' separator between them.
            MsgBox("初期化に失敗しました。" & ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Re-applies every setting that lives outside MyConfig. It dereferences MyPathHistory,
    ''' MyIconLoader and MyLoadLog, which only Load creates. Running it again swaps in a freshly
    ''' built icon cache after releasing the old one.
    ''' </summary>
    Private Sub FilerPlugin_LoadConfig() Handles Me.LoadConfig
        ' The expanded setting gets a fixed "Records\VFS" subfolder appended. For example,
        ' "C:\Temp" becomes "C:\Temp\Records\VFS", and a value like "%TEMP%" is expanded
        ' before the join. This sets TempPath on the same object the Load handler stored as MyVFS.
        PluginApp.VFS.TempPath = IO.Path.Combine(Environment.ExpandEnvironmentVariables(MyConfig("Cache/TempPath").Value), "Records", "VFS")

        With MyPathHistory
            ' PathHistoryCount is bounded by CreateConfig to 1–1000 with default 100, so Max
            ' always receives a value in that range from a validated config.
            .Max = MyConfig("Other/PathHistoryCount").Value
            .Duplicate = False
        End With

        ' On the first run after Load this is Nothing, so only later runs release a cache here.
        If Not MyIconCache Is Nothing Then
            MyIconCache.Release()
        End If

        ' The cache size comes from "Icon/IconCache", whose default is 0 and which has no Min or
        ' Max. Whatever integer the user enters is passed straight to the constructor.
        MyIconCache = New IconCache(MyConfig("Icon/IconCache").Value)

        ' Same assignment as in Load. Repeating it here is what carries a changed thumbnail size
        ' to the loader started in Load.
        MyIconLoader.ThumbnailSize = MyConfig("Icon/ThumbnailSize").Value

        Dim loadMsg As String

        ' The returned text is appended, never cleared, so each run of this handler adds another
        ' block to MyLoadLog.
        loadMsg = CreateKeybindTable()
        MyLoadLog.Append(loadMsg)
    End Sub

    ''' <summary>
    ''' Unlike Load, a failure here produces no message box. Only ex.Message, without a stack trace,
    ''' is added to MyLoadLog.
    ''' </summary>
    Private Sub FilerPlugin_Loaded() Handles Me.Loaded
        Try
            ' 初期化が全部終わった後に呼ばれます。
            ' ここでアプリケーション起動のイベントを呼ぶ
            MyScript.CallEvent("AppLoad")
        Catch ex As Exception
            MyLoadLog.Append(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Teardown runs in a fixed order: worker threads first, then the icon loader and cache, and
    ''' the script's AppClose event last, after background work has been told to stop.
    ''' </summary>
    Private Sub FilerPlugin_UnLoad() Handles Me.Unload
        ' Each pass removes index 0 before calling Abort. The loop therefore shrinks the list
        ' itself rather than relying on an aborted thread to remove its own entry. For example,
        ' three threads give three passes and Count reaches 0.
        While MyThreads.Count > 0
            Dim t As FilerThread
            t = MyThreads(0)
            MyThreads.RemoveAt(0)
            t.Abort()
        End While

        ' Only the loader's presence is checked. The cache is released in the same branch on the
        ' assumption that LoadConfig has already created it.
        If MyIconLoader IsNot Nothing Then
            MyIconLoader.Abort()
            MyIconCache.Release()
        End If

        ' Fires the script function configured under Script/Event "AppClose". The event name
        ' passed here must match that item name in CreateConfig.
        MyScript.CallEvent("AppClose")
    End Sub

    ''' <summary>
    ''' Returns a single entry: the name "Filer", a display title, the key combination Control+N
    ''' built by OR-ing the two Keys flags, and the Filer resource image.
    ''' </summary>
    Public Overrides Function GetPluginInfo() As RecordsLib.PluginInfo()
        Return New PluginInfo() { _
            New PluginInfo("Filer", "２画面ファイラ", _
                            Windows.Forms.Keys.Control Or Windows.Forms.Keys.N, _
                            My.Resources.Filer)}
    End Function

    ''' <summary>
    ''' With two copy threads still in MyThreads, for example, the user gets the TaskExistError
    ''' message and False is returned, so the host is told not to exit. An empty list returns True.
    ''' </summary>
    Public Overrides Function AskExitApplication() As Boolean
        If MyThreads.Count > 0 Then
            PluginMessage.Show(GetMessage("TaskExistError"), MessageStyle.OK Or MessageStyle.Error)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Hands the host the MyScript instance under the name "Filer". Because MyScript is created in
    ''' Load, calling this before Load succeeds would pass Nothing.
    ''' </summary>
    Public Overrides Function GetScriptInfo() As RecordsLib.PluginScriptInfo()
        Return New PluginScriptInfo() { _
            New PluginScriptInfo("Filer", MyScript)}
    End Function

    ''' <summary>
    ''' The Add calls below read MyCommandList, MyIconList and the other My… selection lists as
    ''' DefaultValues, so the three initialisers run before any category is built. The tree returned
    ''' is a fresh Config each call, and the slash paths the handlers read (e.g. "Cache/TempPath",
    ''' "Other/PathHistoryCount") depend on the category and item names used here.
    ''' </summary>
    Public Overrides Function CreateConfig() As RecordsLib.Config
        ' デフォルトコマンドリストの作成
        InitializeCommandList()

        ' デフォルトアーカイブリストの初期化
        InitializeCollection()

        ' 標準アイコンリスト初期化
        InitializeIconList()

        ' このプラグインで使う設定を作成します
        Dim cfg As New RecordsLib.Config
        With cfg
            ' cfgFileList ends up holding the AttrFilter subcategory nested inside FileList, not
            ' the FileList category itself.
            Dim cfgFileList As RecordsLib.Config
            With .AddCategory("FileList", "ファイルリスト", "ファイルリストに関する設定")
                ' A CollectionSelect item takes its choices from DefaultValues. Here the default
                ' "FileExtension" is one of the options supplied by MySortType.
                With .Add("SortType", "ファイル並び順", "FileExtension", ConfigTypes.CollectionSelect)
                    .DefaultValues = MySortType
                End With
                .Add("SortReverse", "降順で表示", False)
                .Add("AutoAdjustColumn", "列幅の自動調整", True)
                .Add("ScrollBar", "縦スクロールバー表示", True)
                .Add("HScrollBar", "横スクロールバー表示", True)
                .Add("MiniScrollBar", "ミニスクロールバー表示(操作不可)", False)
                .Add("ReverseSortDate", "日付ソート時に古い日付を先頭にする", False)
                .Add("AutoReload", "ファイルシステム監視", True)
                .Add("AutoReload2", "HDD以外のファイルシステム監視", False)
                ' Interval in milliseconds, default 1000, accepted from 100 to 10000.
                With .Add("WatcherInterval", "ファイルシステム再更新間隔(msec)", 1000)
                    .Min = 100
                    .Max = 10000
                End With
                ' The four attribute flags default to False, so out of the box no file is hidden
                ' by attribute. The category description says a True flag hides files with that
                ' attribute.
                cfgFileList = .AddCategory("AttrFilter", "属性フィルター", "指定した属性のファイル/ディレクトリを非表示にします")
                cfgFileList.Add("ReadOnly", "読み取り専用ファイル", False)
                cfgFileList.Add("Hidden", "隠しファイル", False)
                cfgFileList.Add("System", "システムファイル", False)
                cfgFileList.Add("Archive", "アーカイブ", False)
            End With
            Dim cfgLog As RecordsLib.Config
            ' Built through a variable instead of a With block. The effect is the same: LogHeight
            ' (1–20 lines, default 6) and LogCount (1–10000 entries, default 1000) sit under
            ' "Log".
            cfgLog = .AddCategory("Log", "ログウィンドウ", "ログウィンドウに関する設定")
            With cfgLog.Add("LogHeight", "ログウィンドウの行数", 6)
                .Min = 1
                .Max = 20
            End With
            With cfgLog.Add("LogCount", "ログ件数", 1000)
                .Min = 1
                .Max = 10000
            End With
            With .AddCategory("Icon", "アイコン", "アイコンに関する設定")
                .Add("LoadIcon", "アイコン情報の取得", True)
                .Add("LoadIcon2", "HDD以外のアイコン情報の取得", True)
                .Add("IconLoader", "遅延アイコン読み込み", True)
                ' Default 48, chosen from MyThumbnailSize. Both Load and LoadConfig read this item
                ' and hand it to the icon loader.
                With .Add("ThumbnailSize", "サムネイルサイズ", 48, ConfigTypes.CollectionSelect)
                    .DefaultValues = MyThumbnailSize
                End With
                ' Default 0 and left unbounded. LoadConfig passes this number unchanged to the
                ' IconCache constructor.
                .Add("IconCache", "アイコンキャッシュ数", 0)
                .Add("IconOverlay", "アイコンオーバーレイを表示", True)
                .Add("SmallIcon", "通常時のアイコンを縮小する", False)
            End With
            With .AddCategory("Cursor", "カーソル制御", "ファイル選択カーソルの制御")
                .Add("DownAfterOpen", "Enter押した後にカーソルダウン", True)
                .Add("DownAfterSelect", "ファイル選択後にカーソルダウン", True)
                .Add("SelectAfterExitViewer", "ビュア終了時のファイルにカーソル移動", False)
                .Add("CursorToParent", "左右カーソルで親ディレクトリに移動", False)
                .Add("CreateDirectoryAndMove", "ディレクトリ作成後移動", True)
            End With
            With .AddCategory("FileOperation", "ファイル操作", "ファイル操作時の制御")
                .Add("AskBeforeCopy", "Copy時に確認する", False)
                .Add("AskBeforeMove", "Move時に確認する", True)
                .Add("AskBeforeDelete", "Delete時に確認する", True)
                .Add("CopyAttribute", "ディレクトリのCopy時に属性もCopyする", True)
                .Add("CopyDate", "ディレクトリのCopy時に日付もCopyする", False)
                With .Add("RenameStyle", "Rename時のカーソル状態", "BeforeExtension", ConfigTypes.CollectionSelect)
                    .DefaultValues = MyRenameStyle
                End With
                .Add("PutLogSuccess", "処理中の詳細ログ出力(Success)", True)
                .Add("PutLogSkip", "処理中の詳細ログ出力(Skip)", True)
                .Add("PutLogError", "処理中の詳細ログ出力(Error)", True)
                .Add("PutLogEnd", "正常終了時のログ出力", True)
            End With

            With .AddCategory("Window", "ウィンドウ", "ウィンドウサイズのデフォルト値")
                ' Default window rectangle at x 32, y 32, 960 wide and 640 high.
                .Add("Left", "起動時のX座標", 32)
                .Add("Top", "起動時のY座標", 32)
                .Add("Width", "起動時の横幅", 960)
                .Add("Height", "起動時の高さ", 640)

            End With
            With .AddCategory("CodePage", "文字コード", "文字コードに関する設定")
                ' Value is in kilobytes, as the label says, with a default of 10.
                .Add("CodePageSize", "文字コード判別サイズ(KB)", 10)
            End With
            With .AddCategory("Session", "状態保存", "アプリケーション終了時に保存される内容")
                ' UnSaveNetworkPath defaults to True, so paths not on a hard disk are excluded
                ' from saving even when SavePath is on.
                .Add("SavePath", "終了パスを保存する", True)
                .Add("UnSaveNetworkPath", "HDD以外の終了パスを保存しない", True)
                .Add("SavePosition", "ウィンドウ位置を保存する", False)
                .Add("SaveDialogs", "子画面の状態を保存", False)
                .Add("SaveSort", "ソート状態を保存", False)
            End With
            With .AddCategory("Archive", "アーカイブ", "アーカイブに関する設定")
                .Add("CompressForCurrent", "アーカイブをカレントに作成", False)
                ' The ZIP default and the "None" default for ExtractWithCreateDirectory must be
                ' members of MyDefaultArchive and MyExtractWithCreateDirectory respectively to be
                ' selectable.
                With .Add("DefaultArchive", "デフォルトアーカイブ", "ZIP", ConfigTypes.CollectionSelect)
                    .DefaultValues = MyDefaultArchive
                End With
                With .Add("ExtractWithCreateDirectory", "アーカイブ展開時のディレクトリ作成", "None", ConfigTypes.CollectionSelect)
                    .DefaultValues = MyExtractWithCreateDirectory
                End With
            End With
            With .AddCategory("Tab", "タブ", "タブの表示設定")
                .Add("ViewFileName", "タブにディレクトリ名を表示", False)
                .Add("MultiLine", "複数行表示", False)
            End With
            With .AddCategory("Cache", "一時ファイル", "一時ファイルに関する設定")
                ' The default is the system temp folder at the time CreateConfig runs. LoadConfig
                ' later expands environment variables in the stored value and appends Records\VFS
                ' to it.
                .Add("TempPath", "一時ファイル保存先", IO.Path.GetTempPath(), ConfigTypes.Folder)
                ' Retention in days, from 0 to 365, with default 0.
                With .Add("SaveDays", "保存期間", 0)
                    .Min = 0
                    .Max = 365
                End With
            End With
            With .AddCategory("Visible", "表示スイッチ", "表示有無の設定")
                .Add("Toolbar", "ツールバーを表示", True)
                .Add("Statusbar", "ステータスバーを表示", True)
                .Add("StatusFileName", "ステータスバーにファイル名を表示", True)
            End With
            With .AddCategory("Other", "その他", "その他の設定")
                .Add("IncrementalSearchFromTop", "インクリメンタルサーチ・先頭から比較", False)
                ' This is the source of MyPathHistory.Max in LoadConfig. Default 100, range
                ' 1–1000.
                With .Add("PathHistoryCount", "パスヒストリー件数", 100)
                    .Min = 1
                    .Max = 1000
                End With
                .Add("DropFileNameEdit", "ドロップされたファイル名の連番([～])を削除する", False)
                .Add("ExecuteShortCut", "Open/Viewでショートカットファイルの場合リンク先を取得する", False)
                .Add("AskExitTab", "タブを閉じる時に確認をする", True)
                .Add("AskExitApplication", "アプリケーション終了時に確認をする", True)
            End With
            With .AddCategory("View", "デザイン", "デザインに関する設定")
                ' Default theme "Vista2", chosen from MyTheme. ViewStyle and SelectStyle below
                ' both default to "Normal" from their own lists.
                With .Add("Theme", "テーマ", "Vista2", ConfigTypes.CollectionSelect)
                    .DefaultValues = MyTheme
                End With
                With .Add("ViewStyle", "背景の表示方法", "Normal", ConfigTypes.CollectionSelect)
                    .DefaultValues = MyViewStyle
                End With
                With .Add("SelectStyle", "選択アイテムの表示方法", "Normal", ConfigTypes.CollectionSelect)
                    .DefaultValues = MySelectStyle
                End With
                With .AddCategory("Fonts", "フォント", "フォントの設定")
                    ' Font settings are stored as a single "name,size" string, here a Japanese
                    ' gothic face at 9.
                    .Add("FileList", "ファイルリスト", "ＭＳ ゴシック,9", ConfigTypes.Font)
                    .Add("Info", "情報", "ＭＳ ゴシック,9", ConfigTypes.Font)
                    .Add("Log", "ログ", "ＭＳ ゴシック,9", ConfigTypes.Font)
                End With
                With .AddCategory("Colors", "色", "色の設定")
                    ' Colours are stored as name strings, system names such as "WindowText" or
                    ' "Highlight" and plain names such as "Green". File-list, log and mini
                    ' scrollbar colours share this one category, so each item name must be unique
                    ' within it.
                    .Add("FileList", "ファイル名", "WindowText", ConfigTypes.Color)
                    .Add("Directory", "ディレクトリ名", "WindowText", ConfigTypes.Color)
                    .Add("ReadOnly", "読み取り専用ファイル", "Green", ConfigTypes.Color)
                    .Add("System", "システムファイル", "Purple", ConfigTypes.Color)
                    .Add("Hidden", "隠しファイル", "Blue", ConfigTypes.Color)
                    .Add("Background", "背景色", "Window", ConfigTypes.Color)
                    .Add("Background2", "背景色2", "AliceBlue", ConfigTypes.Color)
                    .Add("Virtual", "仮想ディレクトリ背景色", "WhiteSmoke", ConfigTypes.Color)
                    .Add("SelectedFile", "選択ファイル", "HighlightText", ConfigTypes.Color)
                    .Add("SelectedFileBackground", "選択ファイル背景色", "Highlight", ConfigTypes.Color)
                    .Add("Cursor", "カーソル", "DarkBlue", ConfigTypes.Color)

                    .Add("Log", "ログ", "WindowText", ConfigTypes.Color)
                    .Add("Info", "情報ログ", "Blue", ConfigTypes.Color)
                    .Add("Warning", "警告ログ", "Green", ConfigTypes.Color)
                    .Add("Error", "エラーログ", "Red", ConfigTypes.Color)
                    .Add("LogBackground", "ログ背景色", "Control", ConfigTypes.Color)
                    .Add("LogSelected", "ログ選択行", "HighlightText", ConfigTypes.Color)
                    .Add("LogSelectedBackground", "ログ選択行背景色", "Highlight", ConfigTypes.Color)

                    .Add("MiniScrollBar", "ミニスクロールバー色", "ScrollBar", ConfigTypes.Color)

                End With
                With .AddCategory("Columns", "列設定", "ファイル一覧に表示する項目の選択")
                    ' The list category carries Min 1 and Max 7 and allows adding entries. The six
                    ' Column entries below are the default layout: icon, base name, extension,
                    ' length, last-write time and information.
                    .List = True
                    .Min = 1
                    .Max = 7
                    .AllowAdd = True
                    With .AddCategory("Column", "@FirstItemValue", "")
                        With .Add("Type", "種類", "Icon", ConfigTypes.CollectionSelect)
                            .DefaultValues = MyColumns
                        End With
                        ' Only this first column's Width has bounds (12–1000). The other five
                        ' widths are added with no Min or Max.
                        With .Add("Width", "幅", 16)
                            .Min = 12
                            .Max = 1000
                        End With
                    End With
                    With .AddCategory("Column", "@FirstItemValue", "")
                        With .Add("Type", "種類", "FileBaseName", ConfigTypes.CollectionSelect)
                            .DefaultValues = MyColumns
                        End With
                        .Add("Width", "幅", 100)
                    End With
                    With .AddCategory("Column", "@FirstItemValue", "")
                        With .Add("Type", "種類", "FileExtension", ConfigTypes.CollectionSelect)
                            .DefaultValues = MyColumns
                        End With
                        .Add("Width", "幅", 50)
                    End With
                    With .AddCategory("Column", "@FirstItemValue", "")
                        With .Add("Type", "種類", "Length", ConfigTypes.CollectionSelect)
                            .DefaultValues = MyColumns
                        End With
                        .Add("Width", "幅", 60)
                    End With
                    With .AddCategory("Column", "@FirstItemValue", "")
                        With .Add("Type", "種類", "LastWriteTimeS", ConfigTypes.CollectionSelect)
                            .DefaultValues = MyColumns
                        End With
                        .Add("Width", "幅", 96)
                    End With
                    With .AddCategory("Column", "@FirstItemValue", "")
                        With .Add("Type", "種類", "Information", ConfigTypes.CollectionSelect)
                            .DefaultValues = MyColumns
                        End With
                        .Add("Width", "幅", 12)
                    End With
                End With
            End With
            With .AddCategory("Editors", "エディタ", "エディタの登録")
                .List = True
                .AllowAdd = True
                ' The template is built standalone and attached as .Default of the first Editor
                ' entry, not of the Editors list. Its values, a placeholder type name and an empty
                ' command, differ from the shipped entries. Viewers, RegisteredPaths, PathMasks,
                ' RegisteredFiles, Menus and Toolbar repeat this pattern.
                Dim cfgEditor As New RecordsLib.Config("Editor", "@FirstItemValue")


                With cfgEditor
                    .Add("Type", "種類", "新しいエディタ")
                    .Add("Command", "コマンド", "", ConfigTypes.MultiText)
                End With
                With .AddCategory("Editor", "@FirstItemValue", "")
                    .Add("Type", "種類", "Default")
                    ' Doubled quotes inside the VB literal yield the stored command
                    ' Shell("notepad.exe <P>"), a call in the plugin's command syntax with a
                    ' placeholder token.
                    .Add("Command", "コマンド", "Shell(""notepad.exe <P>"")", ConfigTypes.MultiText)
                    .Default = cfgEditor
                End With
                With .AddCategory("Editor", "@FirstItemValue", "")
                    .Add("Type", "種類", "Text")
                    .Add("Command", "コマンド", "Shell(""notepad.exe <P>"")", ConfigTypes.MultiText)
                End With
                ' Only the first entry's Command item receives MyCommandList as its selectable
                ' values. The Viewers block below does the same.
                .Items(0)("Command").DefaultValues = MyCommandList
            End With
            With .AddCategory("Viewers", "ビュア", "ビュアの登録")
                .List = True
                .AllowAdd = True
                Dim cfgViewer As New RecordsLib.Config("Viewer", "@FirstItemValue")
                With cfgViewer
                    .Add("Type", "種類", "新しいビュア")
                    .Add("Command", "コマンド", "", ConfigTypes.MultiText)
                End With

                With .AddCategory("Viewer", "@FirstItemValue", "")
                    .Add("Type", "種類", "Default")
                    .Add("Command", "コマンド", "CreateViewer(""TextViewer"")", ConfigTypes.MultiText)
                    .Default = cfgViewer
                End With
                With .AddCategory("Viewer", "@FirstItemValue", "")
                    .Add("Type", "種類", "Text")
                    ' The Type names "Text" and "Image" are what the keyed commands View("Text")
                    ' and View("Image") in RegisteredFiles refer to. Renaming a Type here without
                    ' changing those commands leaves no viewer entry carrying the name they pass.
                    .Add("Command", "コマンド", "CreateViewer(""TextViewer"")", ConfigTypes.MultiText)
                End With
                With .AddCategory("Viewer", "@FirstItemValue", "")
                    .Add("Type", "種類", "Image")
                    .Add("Command", "コマンド", "CreateViewer(""ImageViewer"")", ConfigTypes.MultiText)
                End With
                .Items(0)("Command").DefaultValues = MyCommandList
            End With
            ' The description notes these settings take effect only after a restart. Path and
            ' ScriptType default to an empty file name and "VBScript".
            With .AddCategory("Script", "スクリプト関連", "スクリプト関連の設定(設定の反映には再起動が必要)")
                .Add("Path", "スクリプトファイル", "", ConfigTypes.Filename)
                With .Add("ScriptType", "スクリプトの種類", "VBScript", ConfigTypes.CollectionSelect)
                    .DefaultValues = MyScriptType
                End With
                ' Each item maps an event name to a script function name, and all default to
                ' empty. "AppLoad" and "AppClose" are the names Loaded and Unload pass to
                ' MyScript.CallEvent, so renaming those items breaks that link.
                With .AddCategory("Event", "イベント定義", "イベントで実行する関数の指定")
                    .Add("AppLoad", "アプリケーション起動", "")
                    .Add("Load", "ファイラ読込", "")
                    .Add("Close", "ファイラ終了", "")
                    .Add("AppClose", "アプリケーション終了", "")
                    .Add("CursorMove", "カーソル移動後", "")
                    .Add("ExecuteCommand", "コマンド実行前", "")
                    .Add("ChangeDirectory", "ディレクトリ変更後", "")
                End With
            End With
            With .AddCategory("RegisteredPaths", "登録ディレクトリ", "ディレクトリの登録")
                .List = True
                .AllowAdd = True
                Dim cfgPath As New RecordsLib.Config("RegisteredPath", "@FirstItemValue")
                With cfgPath
                    .Add("Name", "名前", "新しい登録ディレクトリ")
                    .Add("Shortcut", "ショートカット", "")
                    .Add("Path", "場所", "", ConfigTypes.Folder)
                End With
                With .AddCategory("RegisteredPath", "@FirstItemValue", "")
                    .Add("Name", "名前", "デスクトップ")
                    .Add("Shortcut", "ショートカット", "")
                    ' Registered paths default to bracketed tokens such as "<Desktop>", "<S>" and
                    ' "<Programs>" rather than literal folders.
                    .Add("Path", "場所", "<Desktop>", ConfigTypes.Folder)
                    .Default = cfgPath
                End With
                With .AddCategory("RegisteredPath", "@FirstItemValue", "")
                    .Add("Name", "名前", "起動ディレクトリ")
                    .Add("Shortcut", "ショートカット", "")
                    .Add("Path", "場所", "<S>", ConfigTypes.Folder)
                End With
                With .AddCategory("RegisteredPath", "@FirstItemValue", "")
                    .Add("Name", "名前", "プログラム")
                    .Add("Shortcut", "ショートカット", "")
                    .Add("Path", "場所", "<Programs>", ConfigTypes.Folder)
                End With
                With .AddCategory("RegisteredPath", "@FirstItemValue", "")
                    .Add("Name", "名前", "マイ ドキュメント")
                    .Add("Shortcut", "ショートカット", "")
                    .Add("Path", "場所", "<MyDocuments>", ConfigTypes.Folder)
                End With
                With .AddCategory("RegisteredPath", "@FirstItemValue", "")
                    .Add("Name", "名前", "お気に入り")
                    .Add("Shortcut", "ショートカット", "")
                    .Add("Path", "場所", "<Favorites>", ConfigTypes.Folder)
                End With
            End With
            ' Formats are comma-separated wildcard lists. The description says a leading "!" hides
            ' matches, as in the "!*.bak" entry below, while the other entries list patterns to
            ' show.
            With .AddCategory("PathMasks", "パスマスク", "パスマスクの登録、先頭に!で非表示")
                .List = True
                .AllowAdd = True
                Dim cfgPathMask As New RecordsLib.Config("PathMask", "@FirstItemValue")
                With cfgPathMask
                    .Add("Type", "種類", "新しいパスマスク")
                    .Add("Format", "フォーマット", "*.ext")
                End With
                With .AddCategory("PathMask", "@FirstItemValue", "")
                    .Add("Type", "種類", "実行ファイル")
                    .Add("Format", "フォーマット", "*.exe,*.com,*.bat")
                    .Default = cfgPathMask
                End With
                With .AddCategory("PathMask", "@FirstItemValue", "")
                    .Add("Type", "種類", "テキストファイル")
                    .Add("Format", "フォーマット", "*.txt,*.ini,*.log,*.config,*.html,*.htm,*.css,*.js,*.vb,*.vbs,*.bas,*.frm,*.ctl,*.cls,*.cs,*.cpp,*.cxx,*.c,*.hpp,*.hxx,*.h,*.xml,*.xslt,*.asp,*.aspx,*.cgi")
                End With
                With .AddCategory("PathMask", "@FirstItemValue", "")
                    .Add("Type", "種類", "画像ファイル")
                    .Add("Format", "フォーマット", "*.bmp,*.gif,*.png,*.jpg,*.jpeg,*.tif,*.tiff,*.ico")
                End With
                With .AddCategory("PathMask", "@FirstItemValue", "")
                    .Add("Type", "種類", "ドキュメントファイル")
                    .Add("Format", "フォーマット", "*.doc,*.xls,*.ppt,*.pdf")
                End With

                With .AddCategory("PathMask", "@FirstItemValue", "")
                    .Add("Type", "種類", "無視ファイル")
                    .Add("Format", "フォーマット", "!*.bak")
                End With
            End With
            Dim cfgKeyBinds As RecordsLib.Config
            Dim kb As RecordsLib.ConfigItem
            Dim cfgKeyBind As RecordsLib.Config
            ' cfgKeyBinds and cfgKeyBind are reused later for the per-file-type key lists in
            ' RegisteredFiles. By then this top-level KeyBinds category is complete, so
            ' overwriting the variables does not affect it.
            cfgKeyBinds = .AddCategory("KeyBinds", "キー設定", "キー毎のコマンドの割り当て")
            With cfgKeyBinds
                cfgKeyBinds.List = True
                ' Adds one row per key name in PluginApp.KeyList and marks each row's Key item
                ' ReadOnly, so users can change the commands but not which key a row belongs to.
                ' Every FindChild lookup below depends on that key name having been added by this
                ' loop.
                For Each kb In PluginApp.KeyList
                    cfgKeyBind = RecordsLib.PluginApp.Utils.AddKeyBind(cfgKeyBinds, kb.Value, MyCommandList)
                    cfgKeyBind("Key").ReadOnly = True
                Next
                ' Each row has five binding columns: Normal, Shift, Control, ShiftControl and Alt.
                ' Only row 0 gets MyCommandList as selectable values.
                cfgKeyBinds.Items(0)("Normal").DefaultValues = MyCommandList
                cfgKeyBinds.Items(0)("Shift").DefaultValues = MyCommandList
                cfgKeyBinds.Items(0)("Control").DefaultValues = MyCommandList
                cfgKeyBinds.Items(0)("ShiftControl").DefaultValues = MyCommandList
                cfgKeyBinds.Items(0)("Alt").DefaultValues = MyCommandList
                ' Defaults are written by key name and modifier column. For example, Enter runs
                ' View, Shift+Enter runs Open and Alt+Enter runs PropertyDialog, and any column
                ' not set here keeps whatever AddKeyBind gave it.
                cfgKeyBinds.FindChild("Key", "Enter")("Normal").Value = "View"
                cfgKeyBinds.FindChild("Key", "Enter")("Shift").Value = "Open"
                cfgKeyBinds.FindChild("Key", "Enter")("Alt").Value = "PropertyDialog"
                cfgKeyBinds.FindChild("Key", "BackSpace")("Normal").Value = "ChangeDirectoryToParent"
                cfgKeyBinds.FindChild("Key", "Space")("Normal").Value = "ReverseFile"
                cfgKeyBinds.FindChild("Key", "Up")("Normal").Value = "CursorUp"
                ' Commands may take arguments in call syntax. Shift+Up stores "CursorUp(True)",
                ' and Up with Control runs the same LogMode command as Down with Control and the
                ' Minus key.
                cfgKeyBinds.FindChild("Key", "Up")("Shift").Value = "CursorUp(True)"
                cfgKeyBinds.FindChild("Key", "Up")("Control").Value = "LogMode"
                cfgKeyBinds.FindChild("Key", "Down")("Normal").Value = "CursorDown"
                cfgKeyBinds.FindChild("Key", "Down")("Shift").Value = "CursorDown(True)"
                cfgKeyBinds.FindChild("Key", "Down")("Control").Value = "LogMode"
                cfgKeyBinds.FindChild("Key", "PageUp")("Normal").Value = "CursorPageUp"
                cfgKeyBinds.FindChild("Key", "PageUp")("Shift").Value = "CursorPageUp(True)"
                cfgKeyBinds.FindChild("Key", "PageUp")("Alt").Value = "MaximizeWindow"
                cfgKeyBinds.FindChild("Key", "PageDown")("Normal").Value = "CursorPageDown"
                cfgKeyBinds.FindChild("Key", "PageDown")("Shift").Value = "CursorPageDown(True)"
                cfgKeyBinds.FindChild("Key", "PageDown")("Alt").Value = "MinimizeWindow"
                cfgKeyBinds.FindChild("Key", "Right")("Normal").Value = "CursorRight"
                cfgKeyBinds.FindChild("Key", "Right")("Shift").Value = "NextDrive"
                cfgKeyBinds.FindChild("Key", "Right")("Control").Value = "MaximizeLeft"
                cfgKeyBinds.FindChild("Key", "Right")("Alt").Value = "HistoryForward"
                cfgKeyBinds.FindChild("Key", "Left")("Normal").Value = "CursorLeft"
                cfgKeyBinds.FindChild("Key", "Left")("Shift").Value = "PreviousDrive"
                cfgKeyBinds.FindChild("Key", "Left")("Control").Value = "MaximizeRight"
                cfgKeyBinds.FindChild("Key", "Left")("Alt").Value = "HistoryBack"
                cfgKeyBinds.FindChild("Key", "Home")("Normal").Value = "ClearAll"
                cfgKeyBinds.FindChild("Key", "Home")("Shift").Value = "Reload"
                cfgKeyBinds.FindChild("Key", "Home")("Control").Value = "CursorTop"
                cfgKeyBinds.FindChild("Key", "End")("Control").Value = "CursorEnd"
                cfgKeyBinds.FindChild("Key", "A")("Normal").Value = "ReverseAllFile"
                cfgKeyBinds.FindChild("Key", "A")("Shift").Value = "ReverseAll"
                cfgKeyBinds.FindChild("Key", "A")("Control").Value = "SelectAll"
                cfgKeyBinds.FindChild("Key", "B")("Normal").Value = "BackupDialog"
                cfgKeyBinds.FindChild("Key", "C")("Normal").Value = "Copy"
                cfgKeyBinds.FindChild("Key", "C")("Control").Value = "ClipCopy"
                cfgKeyBinds.FindChild("Key", "D")("Normal").Value = "ChangeDriveDialog"
                cfgKeyBinds.FindChild("Key", "D")("Shift").Value = "DirectoryCompareDialog"
                cfgKeyBinds.FindChild("Key", "E")("Normal").Value = "Edit"
                cfgKeyBinds.FindChild("Key", "F")("Normal").Value = "IncrementalSearchDialog"
                cfgKeyBinds.FindChild("Key", "F")("Control").Value = "FindFileDialog"
                ' Doubled quotes store the command as SlideShow("ImageViewer"), passing a viewer
                ' name as a string argument.
                cfgKeyBinds.FindChild("Key", "G")("Normal").Value = "SlideShow(""ImageViewer"")"
                cfgKeyBinds.FindChild("Key", "I")("Normal").Value = "DirectoryInformation"
                cfgKeyBinds.FindChild("Key", "H")("Normal").Value = "HelpDialog"
                cfgKeyBinds.FindChild("Key", "J")("Normal").Value = "JumpDialog"
                cfgKeyBinds.FindChild("Key", "K")("Normal").Value = "Kill"
                cfgKeyBinds.FindChild("Key", "K")("Shift").Value = "DeleteMask(""*.bak"")"
                cfgKeyBinds.FindChild("Key", "L")("Normal").Value = "LocationHistoryDialog"
                cfgKeyBinds.FindChild("Key", "N")("Normal").Value = "Nove"
                cfgKeyBinds.FindChild("Key", "M")("Normal").Value = "MakeDirectoryDialog"
                ' Shift+M stores MakeDirectory("<O><F:r>"), whose argument is built from bracketed
                ' tokens rather than a literal name.
                cfgKeyBinds.FindChild("Key", "M")("Shift").Value = "MakeDirectory(""<O><F:r>"")"
                cfgKeyBinds.FindChild("Key", "O")("Normal").Value = "OppositeDirectoryToCurrent"
                cfgKeyBinds.FindChild("Key", "O")("Shift").Value = "CurrentDirectoryToOpposite"
                cfgKeyBinds.FindChild("Key", "P")("Normal").Value = "PackDialog"
                cfgKeyBinds.FindChild("Key", "P")("Shift").Value = "PathMaskDialog"
                cfgKeyBinds.FindChild("Key", "Q")("Normal").Value = "Quit"
                cfgKeyBinds.FindChild("Key", "Q")("Shift").Value = "Restart"
                cfgKeyBinds.FindChild("Key", "R")("Normal").Value = "RenameDialog"
                cfgKeyBinds.FindChild("Key", "R")("Shift").Value = "RenameSequenceDialog"
                cfgKeyBinds.FindChild("Key", "S")("Normal").Value = "SortDialog"
                cfgKeyBinds.FindChild("Key", "T")("Normal").Value = "CreateShortcut"
                cfgKeyBinds.FindChild("Key", "U")("Normal").Value = "UnPack"
                cfgKeyBinds.FindChild("Key", "V")("Normal").Value = "View(""Text"")"
                cfgKeyBinds.FindChild("Key", "V")("Control").Value = "ClipPaste"
                cfgKeyBinds.FindChild("Key", "W")("Normal").Value = "WhereDialog"
                cfgKeyBinds.FindChild("Key", "W")("Shift").Value = "CompareDialog"
                ' The argument "ツール(&T)" equals the Name of the fourth Menus entry below. Renaming
                ' that menu without this string leaves the binding naming a menu that this tree no
                ' longer defines.
                cfgKeyBinds.FindChild("Key", "X")("Normal").Value = "Menu(""ツール(&T)"")"
                cfgKeyBinds.FindChild("Key", "X")("Control").Value = "ClipCut"
                cfgKeyBinds.FindChild("Key", "Y")("Normal").Value = "PathMaskDialog"
                ' The "<I:...>" form carries a prompt text after the colon. F4, the Shell entries
                ' in the menus and RegisteredFiles use the same form.
                cfgKeyBinds.FindChild("Key", "Z")("Normal").Value = "CommandDirect(""<I:内部コマンド/スクリプトを実行>"")"
                cfgKeyBinds.FindChild("Key", "F1")("Shift").Value = "ConfigDialog"
                cfgKeyBinds.FindChild("Key", "F2")("Normal").Value = "RenameDialog"
                cfgKeyBinds.FindChild("Key", "F3")("Normal").Value = "FindFileDialog"
                cfgKeyBinds.FindChild("Key", "F4")("Normal").Value = "ChangeDirectory(""<I:ディレクトリの入力>"")"
                cfgKeyBinds.FindChild("Key", "F4")("Shift").Value = "ChangeDirectory(""<FolderDialog:ディレクトリの変更>"")"
                cfgKeyBinds.FindChild("Key", "F5")("Normal").Value = "Reload"
                cfgKeyBinds.FindChild("Key", "Tilde")("Normal").Value = "ThumbnailMode"
                cfgKeyBinds.FindChild("Key", "Minus")("Normal").Value = "LogMode"
                cfgKeyBinds.FindChild("Key", "Esc")("Normal").Value = "TaskManagerDialog"
                cfgKeyBinds.FindChild("Key", "Pipe")("Normal").Value = "ChangeDirectoryToRoot"
                ' Digit keys select drives. D1 maps to A:, and from D3 upward digit n maps to the
                ' letter n−1 places into the alphabet, so D3 gives C: and D5 gives E:.
                cfgKeyBinds.FindChild("Key", "D1")("Normal").Value = "ChangeDrive(""A:"")"
                cfgKeyBinds.FindChild("Key", "D3")("Normal").Value = "ChangeDrive(""C:"")"
                cfgKeyBinds.FindChild("Key", "D4")("Normal").Value = "ChangeDrive(""D:"")"
                cfgKeyBinds.FindChild("Key", "D5")("Normal").Value = "ChangeDrive(""E:"")"
                cfgKeyBinds.FindChild("Key", "D6")("Normal").Value = "ChangeDrive(""F:"")"
                cfgKeyBinds.FindChild("Key", "D7")("Normal").Value = "ChangeDrive(""G:"")"
                cfgKeyBinds.FindChild("Key", "D8")("Normal").Value = "ChangeDrive(""H:"")"
                cfgKeyBinds.FindChild("Key", "D9")("Normal").Value = "ChangeDrive(""I:"")"
                cfgKeyBinds.FindChild("Key", "Del")("Normal").Value = "SendToRecycled"
            End With
            With .AddCategory("MouseBinds", "マウス操作", "マウス操作の設定")
                ' The default right-click command opens the menu named "編集(&E)", the first Menus
                ' entry below. As with the X key, this string must track that menu's Name.
                With .Add("RightClick", "右クリック", "Menu(""編集(&E)"")", ConfigTypes.MultiText)
                    .DefaultValues = MyCommandList
                End With
                .Add("DisableFocusAndSelect", "フォーカス移動時のクリックを無効とする", True)
                .Add("DisableClickAndSelect", "クリックで選択しない", False)
            End With
            With .AddCategory("RegisteredFiles", "ファイルの関連付け", "ファイルの関連付け")
                .List = True
                .AllowAdd = True
                ' The template nests its own KeyBinds list with an Enter row whose Normal command
                ' is "Open". Each registered file type thus gets an independent, extendable key
                ' table built by the same AddKeyBind helper.
                Dim cfgRegisteredFile As New RecordsLib.Config("RegisteredFile", "@FirstItemValue")
                With cfgRegisteredFile
                    .Add("Type", "種類", "新しい関連付け")
                    .Add("FileName", "ファイル名", "*.ext")
                    cfgKeyBinds = .AddCategory("KeyBinds", "キー設定", "")
                    cfgKeyBinds.List = True
                    cfgKeyBinds.AllowAdd = True
                    cfgKeyBind = RecordsLib.PluginApp.Utils.AddKeyBind(cfgKeyBinds, "Enter", MyCommandList)
                    cfgKeyBind("Normal").Value = "Open"
                End With
                ' The description says FileName accepts several comma-separated patterns, as in
                ' "*.exe,*.msi,*.msp".
                With .AddCategory("RegisteredFile", "@FirstItemValue", "ファイルの種類、カンマで複数指定出来ます。")
                    .Add("Type", "種類", "実行ファイル")
                    .Add("FileName", "ファイル名", "*.exe,*.msi,*.msp")
                    cfgKeyBinds = .AddCategory("KeyBinds", "キー設定", "キー毎のコマンドの関連付け")
                    cfgKeyBinds.List = True
                    cfgKeyBinds.AllowAdd = True
                    cfgKeyBind = RecordsLib.PluginApp.Utils.AddKeyBind(cfgKeyBinds, "Enter", MyCommandList)
                    cfgKeyBind("Normal").Value = "Open"
                    cfgKeyBind("Shift").Value = "Shell(""<P><I:パラメータ入力>"")"
                    ' The RegisteredFile template is attached as Default of this first entry,
                    ' matching how the other lists hang their templates on item 0.
                    .Default = cfgRegisteredFile
                End With
                With .AddCategory("RegisteredFile", "@FirstItemValue", "")
                    .Add("Type", "種類", "コンソール実行ファイル")
                    .Add("FileName", "ファイル名", "*.com,*.bat")
                    cfgKeyBinds = .AddCategory("KeyBinds", "キー設定", "")
                    cfgKeyBinds.List = True
                    cfgKeyBinds.AllowAdd = True
                    ' Only the Shift column is set for console files. Enter's Normal column keeps
                    ' whatever AddKeyBind supplies for a new row.
                    cfgKeyBind = RecordsLib.PluginApp.Utils.AddKeyBind(cfgKeyBinds, "Enter", MyCommandList)
                    cfgKeyBind("Shift").Value = "Shell(""<P><I:パラメータ入力>"")"
                End With
                With .AddCategory("RegisteredFile", "@FirstItemValue", "")
                    .Add("Type", "種類", "テキストファイル")
                    .Add("FileName", "ファイル名", "*.txt,*.ini,*.log,*.config,*.html,*.htm,*.css,*.js,*.vb,*.vbs,*.bas,*.frm,*.ctl,*.cls,*.cs,*.cpp,*.cxx,*.c,*.hpp,*.hxx,*.h,*.xml,*.xslt,*.asp,*.aspx,*.cgi")
                    cfgKeyBinds = .AddCategory("KeyBinds", "キー設定", "")
                    cfgKeyBinds.List = True
                    cfgKeyBinds.AllowAdd = True
                    cfgKeyBind = RecordsLib.PluginApp.Utils.AddKeyBind(cfgKeyBinds, "Enter", MyCommandList)
                    ' Text files map Enter to View("Text") and E to Edit("Text"), which name the
                    ' "Text" entries under Viewers and Editors.
                    cfgKeyBind("Normal").Value = "View(""Text"")"
                    cfgKeyBind = RecordsLib.PluginApp.Utils.AddKeyBind(cfgKeyBinds, "E", MyCommandList)
                    cfgKeyBind("Normal").Value = "Edit(""Text"")"
                End With
                With .AddCategory("RegisteredFile", "@FirstItemValue", "")
                    .Add("Type", "種類", "イメージ")
                    .Add("FileName", "ファイル名", "*.bmp,*.gif,*.png,*.jpg,*.jpeg,*.tif,*.tiff,*.ico")
                    cfgKeyBinds = .AddCategory("KeyBinds", "キー設定", "")
                    cfgKeyBinds.List = True
                    cfgKeyBinds.AllowAdd = True
                    cfgKeyBind = RecordsLib.PluginApp.Utils.AddKeyBind(cfgKeyBinds, "Enter", MyCommandList)
                    cfgKeyBind("Normal").Value = "View(""Image"")"
                    cfgKeyBind = RecordsLib.PluginApp.Utils.AddKeyBind(cfgKeyBinds, "E", MyCommandList)
                    ' Images get E bound to Edit with no argument, since the Editors list defines
                    ' no "Image" type.
                    cfgKeyBind("Normal").Value = "Edit"
                End With
            End With
            With .AddCategory("Menus", "メニュー", "メニューの設定")
                .List = True
                .AllowAdd = True
                ' A menu template nests a MenuItems list that itself holds one MenuItem template.
                ' New menus therefore start with one placeholder item whose command is empty.
                Dim cfgMenu As New RecordsLib.Config("Menu", "@FirstItemValue")
                With cfgMenu
                    .Add("Name", "メニュー名", "新しいメニュー")
                    .Add("Visible", "表示", True)
                    Dim cfgMenuItems As RecordsLib.Config
                    cfgMenuItems = .AddCategory("MenuItems", "メニュー項目", "メニューの項目を登録します。")
                    cfgMenuItems.List = True
                    cfgMenuItems.AllowAdd = True
                    Dim cfgMenuItem As RecordsLib.Config
                    cfgMenuItem = cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                    cfgMenuItem.Add("Name", "名前", "新しいアイテム")
                    cfgMenuItem.Add("Command", "コマンド", "", ConfigTypes.MultiText)
                End With
                With .AddCategory("Menu", "@FirstItemValue", "メニュー情報を指定します。")
                    .Add("Name", "メニュー名", "編集(&E)")
                    .Add("Visible", "表示", True)
                    Dim cfgMenuItems As RecordsLib.Config
                    cfgMenuItems = .AddCategory("MenuItems", "メニュー項目", "メニューの項目を登録します。")
                    cfgMenuItems.List = True
                    cfgMenuItems.AllowAdd = True
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "コピー(&C)")
                        .Add("Command", "コマンド", "Copy", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "移動(&M)")
                        .Add("Command", "コマンド", "Move", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "削除(&D)")
                        .Add("Command", "コマンド", "Delete", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "ごみ箱")
                        .Add("Command", "コマンド", "SendToRecycled", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "ディレクトリの作成")
                        .Add("Command", "コマンド", "CreateDirectoryDialog", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        ' An item named "-" with an empty command is used as a separator entry in
                        ' every menu and in the toolbar.
                        .Add("Name", "名前", "-")
                        .Add("Command", "コマンド", "", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "シェル項目")
                        .Add("Command", "コマンド", "ShellMenuItem", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "-")
                        .Add("Command", "コマンド", "", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "検索(&F)")
                        .Add("Command", "コマンド", "FindFileDialog", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "ディレクトリ比較")
                        .Add("Command", "コマンド", "DirectoryCompareDialog", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "ディレクトリの容量計算")
                        .Add("Command", "コマンド", "DirectoryInformation", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "-")
                        .Add("Command", "コマンド", "", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "すべて選択(&A)")
                        .Add("Command", "コマンド", "SelectAll", ConfigTypes.MultiText)
                    End With
                    ' Set inside the first menu's With block, so the template hangs on the
                    ' "編集(&E)" entry.
                    .Default = cfgMenu
                End With
                With .AddCategory("Menu", "@FirstItemValue", "")
                    .Add("Name", "メニュー名", "表示(&V)")
                    .Add("Visible", "表示", True)
                    Dim cfgMenuItems As RecordsLib.Config
                    cfgMenuItems = .AddCategory("MenuItems", "メニュー項目", "")
                    cfgMenuItems.List = True
                    cfgMenuItems.AllowAdd = True
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "ドライブリスト(&D)")
                        .Add("Command", "コマンド", "ChangeDriveDialog", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "ソート(&S)")
                        .Add("Command", "コマンド", "SortDialog", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "パスマスク(&P)")
                        .Add("Command", "コマンド", "PathMaskDialog", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "登録ディレクトリ(&R)")
                        .Add("Command", "コマンド", "RegisteredPathDialog", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "履歴(&H)")
                        .Add("Command", "コマンド", "PathHistoryDialog", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "パスヒストリー(&P)")
                        .Add("Command", "コマンド", "PathHistoryDialog", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "キーバインドリスト")
                        .Add("Command", "コマンド", "KeyBindsDialog", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "ログ表示切替")
                        .Add("Command", "コマンド", "LogMode", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "サムネイル表示切替")
                        .Add("Command", "コマンド", "ThumbnailMode", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "-")
                        .Add("Command", "コマンド", "", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "最新の情報に更新")
                        .Add("Command", "コマンド", "Reload", ConfigTypes.MultiText)
                    End With
                End With
                With .AddCategory("Menu", "@FirstItemValue", "")
                    .Add("Name", "メニュー名", "ツール(&T)")
                    .Add("Visible", "表示", True)
                    Dim cfgMenuItems As RecordsLib.Config
                    cfgMenuItems = .AddCategory("MenuItems", "メニュー項目", "")
                    cfgMenuItems.List = True
                    cfgMenuItems.AllowAdd = True
                    Dim cfgMenuItem As RecordsLib.Config
                    ' The first item of this menu is built through a variable rather than a With
                    ' block. It is added to cfgMenuItems in the same way, so its position stays
                    ' first.
                    cfgMenuItem = cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                    cfgMenuItem.Add("Name", "名前", "マイコンピュータで開く")
                    cfgMenuItem.Add("Command", "コマンド", "Shell(""explorer.exe /select,<P>"")", ConfigTypes.MultiText)
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "親ディレクトリを新しいタブで開く(&N)")
                        ' NewFiler receives two token arguments, "<P:d>" and "<O>", as quoted
                        ' strings inside the command text.
                        .Add("Command", "コマンド", "NewFiler(""<P:d>"", ""<O>"")", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "-")
                        .Add("Command", "コマンド", "", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "シェル項目")
                        .Add("Command", "コマンド", "ShellMenuItem", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "-")
                        .Add("Command", "コマンド", "", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "圧縮(&P)")
                        .Add("Command", "コマンド", "PackDialog", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "解凍(&U)")
                        .Add("Command", "コマンド", "UnPack", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "-")
                        .Add("Command", "コマンド", "", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "コマンドプロンプト")
                        .Add("Command", "コマンド", "Shell(""cmd.exe"")", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "実行コマンドの入力")
                        .Add("Command", "コマンド", "Shell(""<I:コマンド入力>"")", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "ファイル名付き実行コマンドの入力")
                        .Add("Command", "コマンド", "Shell(""<I:コマンド入力><P>"")", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "新規ファイルの作成")
                        .Add("Command", "コマンド", "CreateFileDialog", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "テキストエディタ")
                        ' Edit is called with both a Type name, "Text", and a "<Null>" token as
                        ' its second argument.
                        .Add("Command", "コマンド", "Edit(""Text"",""<Null>"")", ConfigTypes.MultiText)
                    End With
                End With
                With .AddCategory("Menu", "@FirstItemValue", "")
                    .Add("Name", "メニュー名", "登録(&R)")
                    .Add("Visible", "表示", True)
                    Dim cfgMenuItems As RecordsLib.Config
                    cfgMenuItems = .AddCategory("MenuItems", "メニュー項目", "")
                    cfgMenuItems.List = True
                    cfgMenuItems.AllowAdd = True
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "ファイルの関連付けに追加(&F)")
                        .Add("Command", "コマンド", "FileRegisterDialog", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "登録ディレクトリに追加(&D)")
                        .Add("Command", "コマンド", "PathRegisterDialog", ConfigTypes.MultiText)
                    End With
                End With
                With .AddCategory("Menu", "@FirstItemValue", "")
                    .Add("Name", "メニュー名", "その他(&O)")
                    .Add("Visible", "表示", True)
                    Dim cfgMenuItems As RecordsLib.Config
                    cfgMenuItems = .AddCategory("MenuItems", "メニュー項目", "")
                    cfgMenuItems.List = True
                    cfgMenuItems.AllowAdd = True
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "ログクリア")
                        .Add("Command", "コマンド", "ClearLog", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "一時ファイルをクリア")
                        .Add("Command", "コマンド", "ClearCache", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "列幅の保存")
                        .Add("Command", "コマンド", "SaveColumns", ConfigTypes.MultiText)
                    End With
                    With cfgMenuItems.AddCategory("MenuItem", "@FirstItemValue", "")
                        .Add("Name", "名前", "列幅の復元")
                        .Add("Command", "コマンド", "ResetColumns", ConfigTypes.MultiText)
                    End With
                End With
                ' Walks Menus item 0, then its MenuItems, then that list's item 0, to reach the
                ' Command of the "コピー(&C)" entry. That is the only menu item given MyCommandList
                ' as selectable values.
                .Items(0).Item("MenuItems").Items(0).Item("Command").DefaultValues = MyCommandList
            End With
            With .AddCategory("Toolbar", "ツールバー", "ツールバーの設定")
                .List = True
                .AllowAdd = True
                ' Toolbar items add an IconFile setting to Name and Command. The template leaves
                ' the icon empty and uses a placeholder command string.
                Dim cfgToolbarItem As New RecordsLib.Config("ToolbarItem", "@FirstItemValue")
                With cfgToolbarItem
                    .Add("Name", "名前", "新しいボタン")
                    .Add("Command", "コマンド", "新しいコマンド", ConfigTypes.MultiText)
                    .Add("Icon", "アイコン", "", ConfigTypes.IconFile)
                End With
                With .AddCategory("ToolbarItem", "@FirstItemValue", "実行されるコマンドを登録します。")
                    .Add("Name", "名前", "ドライブ一覧")
                    .Add("Command", "コマンド", "DriveList", ConfigTypes.MultiText)
                    .Add("Icon", "アイコン", "", ConfigTypes.IconFile)
                    .Default = cfgToolbarItem
                End With
                With .AddCategory("ToolbarItem", "@FirstItemValue", "")
                    .Add("Name", "名前", "-")
                    .Add("Command", "コマンド", "", ConfigTypes.MultiText)
                    .Add("Icon", "アイコン", "", ConfigTypes.IconFile)
                End With
                With .AddCategory("ToolbarItem", "@FirstItemValue", "")
                    .Add("Name", "名前", "タスクマネージャ")
                    .Add("Command", "コマンド", "TaskManagerDialog", ConfigTypes.MultiText)
                    ' Icon values take several forms: a short name such as "Task" or "Copy", a
                    ' file path with a trailing comma and index, or an environment-variable path
                    ' such as "%comspec%".
                    .Add("Icon", "アイコン", "Task", ConfigTypes.IconFile)
                End With
                With .AddCategory("ToolbarItem", "@FirstItemValue", "")
                    .Add("Name", "名前", "-")
                    .Add("Command", "コマンド", "", ConfigTypes.MultiText)
                    .Add("Icon", "アイコン", "", ConfigTypes.IconFile)
                End With
                With .AddCategory("ToolbarItem", "@FirstItemValue", "")
                    .Add("Name", "名前", "親ディレクトリ")
                    .Add("Command", "コマンド", "ChangeDirectoryToParent", ConfigTypes.MultiText)
                    .Add("Icon", "アイコン", "ChDirToParent", ConfigTypes.IconFile)
                End With
                With .AddCategory("ToolbarItem", "@FirstItemValue", "")
                    .Add("Name", "名前", "ドラッグ")
                    .Add("Command", "コマンド", "Drag", ConfigTypes.MultiText)
                    .Add("Icon", "アイコン", "Drag", ConfigTypes.IconFile)
                End With
                With .AddCategory("ToolbarItem", "@FirstItemValue", "")
                    .Add("Name", "名前", "検索")
                    .Add("Command", "コマンド", "FindFileDialog", ConfigTypes.MultiText)
                    .Add("Icon", "アイコン", "Search", ConfigTypes.IconFile)
                End With
                With .AddCategory("ToolbarItem", "@FirstItemValue", "")
                    .Add("Name", "名前", "-")
                    .Add("Command", "コマンド", "", ConfigTypes.MultiText)
                    .Add("Icon", "アイコン", "", ConfigTypes.IconFile)
                End With
                With .AddCategory("ToolbarItem", "@FirstItemValue", "")
                    .Add("Name", "名前", "コピー")
                    .Add("Command", "コマンド", "Copy", ConfigTypes.MultiText)
                    .Add("Icon", "アイコン", "Copy", ConfigTypes.IconFile)
                End With
                With .AddCategory("ToolbarItem", "@FirstItemValue", "")
                    .Add("Name", "名前", "削除")
                    .Add("Command", "コマンド", "Delete", ConfigTypes.MultiText)
                    .Add("Icon", "アイコン", "Delete", ConfigTypes.IconFile)
                End With
                With .AddCategory("ToolbarItem", "@FirstItemValue", "")
                    .Add("Name", "名前", "-")
                    .Add("Command", "コマンド", "", ConfigTypes.MultiText)
                    .Add("Icon", "アイコン", "", ConfigTypes.IconFile)
                End With
                With .AddCategory("ToolbarItem", "@FirstItemValue", "")
                    .Add("Name", "名前", "お気に入り")
                    .Add("Command", "コマンド", "ChangeDirectory(""<Favorites>"")", ConfigTypes.MultiText)
                    .Add("Icon", "アイコン", "%windir%\system32\shell32.dll,43", ConfigTypes.IconFile)
                End With
                With .AddCategory("ToolbarItem", "@FirstItemValue", "")
                    .Add("Name", "名前", "コマンドプロンプト")
                    .Add("Command", "コマンド", "Shell(""cmd.exe"")", ConfigTypes.MultiText)
                    .Add("Icon", "アイコン", "%comspec%", ConfigTypes.IconFile)
                End With
                ' Only the first toolbar item gets MyCommandList for Command and MyIconList for
                ' Icon as selectable values.
                .Items(0).Item("Command").DefaultValues = MyCommandList
                .Items(0).Item("Icon").DefaultValues = MyIconList
            End With
        End With
        ' The caller receives the whole tree, and each handler later reads the current settings
        ' from it through MyConfig by the category and item names built here.
        Return cfg
    End Function


End Class
