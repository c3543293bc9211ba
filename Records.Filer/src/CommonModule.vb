' Holds the filer's process-wide state and the helpers the rest of the filer calls. The
' module-level fields are shared by every caller. The Initialize routines fill the option lists
' (commands, icons, styles, sort types, columns and so on), each replacing its collection
' outright. CreateKeybindTable reads MyConfig and rebuilds MyKeyBinds through AddCommand, so
' MyConfig must be loaded before it runs. The remaining functions are small path,
' argument-splitting and size-formatting helpers, several of which delegate to Utils, MyVFS or
' MyPlugin, so those must be set before they are used.
Imports Records.RecordsLib
Imports Records.RecordsLib.PluginApp

Module Common

    ''' <summary>
    ''' The four size units are successive powers of 1024: 2^10, 2^20, 2^30 and 2^40. TERA_VALUE is
    ''' beyond the Integer range, which is why all four are declared Long; the size formatters below
    ''' compare against them from largest to smallest.
    ''' </summary>
    Public Const KIRO_VALUE As Long = 1024
    Public Const MEGA_VALUE As Long = 1048576
    Public Const GIGA_VALUE As Long = 1073741824
    Public Const TERA_VALUE As Long = 1099511627776

    '-----------------------------------------------------------
    ' プロセス内共通変数
    '-----------------------------------------------------------
    Public MyPlugin As FilerPlugin
    ''' <summary>
    ''' Like the other fields here, these are Nothing until some code assigns them. The collection
    ''' fields are replaced wholesale by the Initialize routines, and MyKeyBinds is rebuilt by
    ''' CreateKeybindTable, so any reference cached before those calls goes stale.
    ''' </summary>
    Public MyConfig As Config
    Public MyScript As FilerScript
    Public MyThreads As FilerThreadCollection
    Public MyVFS As VirtualFileSystem
    Public MyPathHistory As HistoryItemCollection
    Public MyViewStyle As ConfigItemCollection
    Public MySelectStyle As ConfigItemCollection
    Public MyCommandList As ConfigItemCollection
    Public MyIconList As ConfigItemCollection
    Public MySortType As ConfigItemCollection
    Public MyColumns As ConfigItemCollection
    Public MyControlCode As ConfigItemCollection
    Public MyRenameStyle As ConfigItemCollection
    Public MyDefaultArchive As ConfigItemCollection
    Public MyExtractWithCreateDirectory As ConfigItemCollection
    Public MyTheme As ConfigItemCollection
    Public MyThumbnailSize As ConfigItemCollection
    Public MyScriptType As ConfigItemCollection
    Public MyKeyBinds As KeyBindCollection
    Public MyLoadLog As System.Text.StringBuilder

    'アイコンロード用プロセス
    Public MyIconLoader As IconLoader
    Public MyIconLoaderLock As Object

    'アイコンサムネイルキャッシュ
    Public MyIconCache As IconCache

    'アイコン表示中はリネームできない
    Public MyIconLock As Boolean

    '-----------------------------------------------------------
    ' コマンドリストコレクションの初期化
    '-----------------------------------------------------------
    Public Sub InitializeCommandList()
        ' A new collection is built on each call, so calling this again discards any earlier
        ' entries rather than appending duplicates.
        MyCommandList = New ConfigItemCollection
        With MyCommandList
            ' Every entry passes an empty second argument. The first argument is either a bare
            ' command name or a sample call with literal arguments, and the third is its Japanese
            ' description.
            .Add("CursorUp", "", "カーソルを上に移動")
            .Add("CursorUp(True)", "", "選択しながらカーソルを上に移動")
            .Add("CursorDown", "", "カーソルを下に移動")
            .Add("CursorDown(True)", "", "選択しながらカーソルを下に移動")
            .Add("CursorPageUp", "", "カーソルを1ページ上に移動")
            .Add("CursorPageUp(True)", "", "選択しながらカーソルを1ページ上に移動")
            .Add("CursorPageDown", "", "カーソルを１ページ下に移動")
            .Add("CursorPageDown(True)", "", "選択しながらカーソルを１ページ下に移動")
            .Add("CursorTop", "", "カーソルを先頭行へ移動")
            .Add("CursorEnd", "", "カーソルを最終行へ移動")
            .Add("CursorLeft", "", "カーソルを左パスへ移動")
            .Add("CursorRight", "", "カーソルを右パスへ移動")
            .Add("IncrementalSearch", "", "インクリメンタルサーチ")
            ' Entries with quoted arguments are listed as separate items from their bare forms, so
            ' one command can appear several times with different argument examples.
            .Add("IncrementalSearch(""A"")", "", "インクリメンタルサーチ")
            .Add("IncrementalSearchDialog", "", "インクリメンタルサーチダイアログ")
            .Add("OppositeDirectoryToCurrent", "", "反対側パスをカレントと同じにする")
            .Add("CurrentDirectoryToOpposite", "", "カレントパスを反対側をと同じにする")
            .Add("CursorOpposite", "", "カーソルを反対側パスへ移動")
            .Add("SwapPath", "", "左右のパスを入れ替える")
            .Add("SelectFile", "", "カーソル位置のファイルを選択する")
            .Add("ReverseFile", "", "カーソル位置のファイルを選択/解除する")
            .Add("SelectAll", "", "カレントパスの全てを選択状態にする")
            .Add("ReverseAll", "", "カレントパスの全ての選択状態を反転する")
            .Add("SelectAllFile", "", "カレントパスのファイルのみ選択状態にする")
            .Add("ReverseAllFile", "", "カレントパスのファイルのみ選択状態を反転する")
            .Add("ClearAll", "", "カレントパスの全ての選択状態を解除する")
            .Add("CompareDialog", "", "ファイル比較ダイアログ")
            .Add("DirectoryCompareDialog", "", "ディレクトリ比較ダイアログ")
            .Add("SelectMask", "", "マスクパターンに一致したファイルを選択する")
            .Add("SelectMask(""*.bak"")", "", "マスクパターンに一致したファイルを選択する")
            .Add("NextDrive", "", "次のドライブへ変更")
            .Add("PreviousDrive", "", "前のドライブへ変更")
            .Add("HistoryForward", "", "履歴を１つ進める")
            .Add("HistoryBack", "", "履歴を１つ戻る")
            .Add("ChangeDirectory", "", "ディレクトリの変更")
            .Add("ChangeDirectory(""<MyDocuments>"")", "", "マイドキュメントを開く")
            .Add("ChangeDirectory(""<Favorites>"")", "", "お気に入りを開く")
            .Add("ChangeDirectoryToParent", "", "親ディレクトリへ移動する")
            .Add("ChangeDirectoryToRoot", "", "ルートディレクトリに移動する")
            .Add("ChangeOppositeDirectory", "", "反対側のディレクトリの変更")
            .Add("ChangeOppositeDirectoryToParent", "", "反対側を親ディレクトリへ移動する")
            .Add("ChangeOppsiteDirectoryToRoot", "", "反対側をルートディレクトリに移動する")
            .Add("ChangeDrive", "", "ドライブの変更")
            ' One entry per drive letter A through Z, each a ChangeDrive call with the letter and
            ' colon as its string argument.
            .Add("ChangeDrive(""A:"")", "", "Aドライブを開く")
            .Add("ChangeDrive(""B:"")", "", "Bドライブを開く")
            .Add("ChangeDrive(""C:"")", "", "Cドライブを開く")
            .Add("ChangeDrive(""D:"")", "", "Dドライブを開く")
            .Add("ChangeDrive(""E:"")", "", "Eドライブを開く")
            .Add("ChangeDrive(""F:"")", "", "Fドライブを開く")
            .Add("ChangeDrive(""G:"")", "", "Gドライブを開く")
            .Add("ChangeDrive(""H:"")", "", "Hドライブを開く")
            .Add("ChangeDrive(""I:"")", "", "Iドライブを開く")
            .Add("ChangeDrive(""J:"")", "", "Jドライブを開く")
            .Add("ChangeDrive(""K:"")", "", "Kドライブを開く")
            .Add("ChangeDrive(""L:"")", "", "Lドライブを開く")
            .Add("ChangeDrive(""M:"")", "", "Mドライブを開く")
            .Add("ChangeDrive(""N:"")", "", "Nドライブを開く")
            .Add("ChangeDrive(""O:"")", "", "Oドライブを開く")
            .Add("ChangeDrive(""P:"")", "", "Pドライブを開く")
            .Add("ChangeDrive(""Q:"")", "", "Qドライブを開く")
            .Add("ChangeDrive(""R:"")", "", "Rドライブを開く")
            .Add("ChangeDrive(""S:"")", "", "Sドライブを開く")
            .Add("ChangeDrive(""T:"")", "", "Tドライブを開く")
            .Add("ChangeDrive(""U:"")", "", "Uドライブを開く")
            .Add("ChangeDrive(""V:"")", "", "Vドライブを開く")
            .Add("ChangeDrive(""W:"")", "", "Wドライブを開く")
            .Add("ChangeDrive(""X:"")", "", "Xドライブを開く")
            .Add("ChangeDrive(""Y:"")", "", "Yドライブを開く")
            .Add("ChangeDrive(""Z:"")", "", "Zドライブを開く")
            .Add("ChangeDriveDialog", "", "ドライブ選択ダイアログ")
            .Add("Reload", "", "最新の情報に更新")
            .Add("Sort", "", "ソート方法の指定")
            .Add("SortDialog", "", "ソートダイアログ")
            .Add("PathHistoryDialog", "", "パスヒストリーダイアログ")
            .Add("PathMask", "", "パスマスク")
            .Add("PathMaskDialog", "", "パスマスクダイアログ")
            .Add("RegisteredPathDialog", "", "登録ディレクトリダイアログ")
            .Add("Copy", "", "ファイルのコピー")
            .Add("Move", "", "ファイルの移動")
            .Add("Delete", "", "ファイルの削除")
            .Add("DeleteMask", "", "マスクパターンによるファイルの削除")
            .Add("SendToRecycled", "", "ゴミ箱を使った削除")
            .Add("Rename", "", "ファイル名の変更")
            .Add("RenameDialog", "", "ファイル名変更ダイアログ")
            .Add("RenameSequenceDialog", "", "連番リネームダイアログ")
            .Add("CreateDirectory", "", "ディレクトリの作成")
            .Add("CreateDirectoryDialog", "", "ディレクトリ作成ダイアログ")
            .Add("MirroringDialog", "", "ミラーリングダイアログ")
            .Add("ClipCopy", "", "ファイルをクリップボードにコピー")
            .Add("ClipCut", "", "ファイルをクリップボードに切り取り")
            .Add("ClipPaste", "", "ファイルをクリップボードから貼り付け")
            .Add("Open", "", "ファイルをエクスプローラの関連付けで実行する")
            .Add("View", "", "ファイルをビュアで開く")
            .Add("View(""Text"")", "", "ファイルをテキストビュアで開く")
            .Add("View(""Image"")", "", "ファイルをイメージビュアで開く")
            .Add("SlideShow(""ImageViewer"")", "", "スライドショー")
            .Add("Edit", "", "エディタを起動する")
            .Add("Edit(""Text"")", "", "テキストエディタを起動する")
            .Add("Execute", "", "指定したファイルを実行する")
            ' Inside these sample strings, doubled quotes are how VB writes one literal quote, so
            ' the stored text is, for example, Execute("notepad.exe","<P>").
            .Add("Execute(""notepad.exe"",""<P>"")", "", "ファイルの実行")
            .Add("Shell", "", "ファイルの実行")
            .Add("Shell(""<I:コマンド入力>"")", "", "実行コマンドの入力")
            .Add("Shell(""<I:コマンド入力><P>"")", "", "ファイル名付き実行コマンドの入力")
            .Add("Shell(""notepad.exe <P>"")", "", "指定したファイルを実行する")
            .Add("Shell(""cmd.exe"")", "", "コマンドプロンプト")
            .Add("Restart", "", "アプリケーションの再起動")
            .Add("Exit", "", "アプリケーションの終了")
            .Add("TaskManagerDialog", "", "タスクマネージャダイアログ")
            .Add("NewFiler", "", "新しいタブでファイラを起動する")
            .Add("CommandDirect", "", "直接コマンドを入力して実行")
            .Add("Extract", "", "アーカイブの展開")
            .Add("Compress", "", "アーカイブの作成")
            .Add("CompressDialog", "", "アーカイブ作成ダイアログ")
            .Add("Print(""message"")", "", "ログウィンドウに通常ログを出力")
            .Add("Info(""message"")", "", "ログウィンドウにインフォメーションログを出力")
            .Add("Warning(""message"")", "", "ログウィンドウに警告ログを出力")
            .Add("Error(""message"")", "", "ログウィンドウにエラーログを出力")
            .Add("MaximizeWindow", "", "ウィンドウの最大化")
            .Add("MinimizeWindow", "", "ウィンドウの最小化")
            .Add("LogMode", "", "ログ表示切り替え")
            .Add("Menu", "", "コンテキストメニュー表示")
            .Add("Menu(""編集(&E)"")", "", "コンテキストメニュー表示")
            .Add("ShellMenu", "", "エクスプローラーのコンテキストメニューの表示")
            .Add("MaximizeRight", "", "右ファイルリストの最大化(トグル)")
            .Add("MaximizeLeft", "", "左ファイルリスト最大化(トグル)")
            .Add("ThumbnailMode", "", "サムネイル表示切り替え")
            .Add("CreateViewer", "", "ビュアを起動")
            .Add("CreateViewer(""TextViewer"")", "", "テキストビュアの起動")
            .Add("CreateViewer(""ImageViewer"")", "", "イメージビュアの起動")
            .Add("ClearCache", "", "アーカイブキャッシュを削除")
            .Add("ClearLog", "", "ログをクリアする")
            .Add("SetClipboard", "", "クリップボードに文字列を設定する")
            .Add("GetClipboard", "", "クリップボードから文字列を取得する")
            .Add("FileRegisterDialog", "", "ファイルの関連付けダイアログ")
            .Add("PathRegisterDialog", "", "登録ディレクトリ登録ダイアログ")
            .Add("DirectoryInformation", "", "ディレクトリの使用量を計算する")
            .Add("KeyBindsDialog", "", "キーバインド一覧ダイアログ")
            .Add("FindFileDialog", "", "ファイル検索ダイアログ")
            .Add("CreateShortcut", "", "ショートカットの作成")
            .Add("PropertyDialog", "", "プロパティの表示")
            .Add("PropertyDialog(""C:\"")", "", "プロパティの表示")
            .Add("Drag", "", "ドラッグ")
            .Add("SaveColumns", "", "列幅の保存")
            .Add("ResetColumns", "", "列幅の復元")
            .Add("ConfigDialog", "", "設定ダイアログ")
            .Add("CreateFileDialog", "", "新規ファイルの作成ダイアログ")
            .Add("CreateFile(""<I:ファイル名の入力>.txt"")", "", "新規ファイルの作成")
            .Add("SetCursorPosition(""filename"")", "", "指定位置へカーソルを移動")
            .Add("Nop", "", "無効コマンド")
            .Add("ShellMenuItem", "", "エクスプローラーのメニュー項目を追加")
            ' From here down, several names reuse the descriptions of earlier commands (for
            ' example CD matches ChangeDirectory and Quit matches Exit), so the list offers more
            ' than one name for the same action.
            .Add("BackupDialog", "", "ミラーリングダイアログ")
            .Add("CD", "", "ディレクトリの変更")
            .Add("JumpDialog", "", "登録ディレクトリダイアログ")
            .Add("HelpDialog", "", "キーバインド一覧ダイアログ")
            .Add("Kill", "", "ファイルの削除")
            .Add("LocationHistoryDialog", "", "パスヒストリーダイアログ")
            .Add("LogDriveDialog", "", "ドライブ選択ダイアログ")
            .Add("MakeDirectory", "", "ディレクトリの作成")
            .Add("MakeDirectoryDialog", "", "ディレクトリ作成ダイアログ")
            .Add("Nove", "", "ファイルの移動")
            .Add("Pack", "", "アーカイブの作成")
            .Add("PackDialog", "", "アーカイブ作成ダイアログ")
            .Add("UnPack", "", "アーカイブの展開")
            .Add("WhereDialog", "", "ファイル検索ダイアログ")
            .Add("Quit", "", "アプリケーションの終了")
            .Add("DriveList", "", "ドライブ一覧")
            .Add("Separator", "", "セパレータ")
        End With
        ' Sorting after the Adds means the final order comes from ConfigItemCollection's sort
        ' rule, not from the order of the Add lines above, so new commands can be added anywhere
        ' in the block.
        MyCommandList.Sort()
    End Sub

    '-----------------------------------------------------------
    ' アイコンリストコレクションの初期化
    '-----------------------------------------------------------
    Public Sub InitializeIconList()
        ' Like the command list, this is rebuilt from scratch on each call. Unlike
        ' InitializeCommandList, it does not sort, so insertion order is kept.
        MyIconList = New ConfigItemCollection
        With MyIconList
            ' The empty first entry gives the list a blank choice ahead of the named icons.
            .Add("", "", "")
            .Add("ChDirToParent", "", "")
            .Add("Copy", "", "")
            .Add("Cut", "", "")
            .Add("Drag", "", "")
            .Add("Delete", "", "")
            .Add("Drag", "", "")
            .Add("GoNext", "", "")
            .Add("GoPaste", "", "")
            .Add("Previous", "", "")
            .Add("Save", "", "")
            .Add("Search", "", "")
            .Add("Shortcuts", "", "")
            .Add("Task", "", "")
        End With
    End Sub

    '------------------------------------------------------------
    ' プリセット用コレクションの生成
    '------------------------------------------------------------
    Public Sub InitializeCollection()
        '表示スタイル
        MyViewStyle = New ConfigItemCollection
        With MyViewStyle
            ' Where two strings are passed, the first is the ASCII key and the second its Japanese
            ' label. The key is the form compared elsewhere, so renaming a key changes what
            ' matches, while changing a label does not.
            .Add("Normal", "通常")
            .Add("StripePants", "縞模様")
        End With

        'セレクトスタイル
        MySelectStyle = New ConfigItemCollection
        With MySelectStyle
            .Add("Normal", "通常")
            .Add("SeeThrough", "半透明")
        End With

        'ソート種類
        MySortType = New ConfigItemCollection
        With MySortType
            .Add("FileName", "ファイル名")
            .Add("FileExtension", "拡張子")
            .Add("Length", "サイズ")
            .Add("CreateTime", "作成日時")
            .Add("LastWriteTime", "更新日時")
            .Add("Attribute", "属性")
        End With

        'カラム表示
        MyColumns = New ConfigItemCollection
        With MyColumns
            .Add("Icon", "アイコン")
            .Add("FileName", "ファイル名(拡張子付)")
            .Add("FileBaseName", "ファイル名")
            .Add("FileExtension", "拡張子")
            .Add("LengthL", "サイズ(詳細)")
            .Add("Length", "サイズ")
            .Add("CreateTime", "作成日時(詳細)")
            .Add("LastWriteTime", "更新日時(詳細)")
            .Add("CreateTimeS", "作成日時")
            .Add("LastWriteTimeS", "更新日時")
            .Add("Attribute", "属性")
            .Add("Information", "その他情報")
        End With

        'コントロールコード
        MyControlCode = New ConfigItemCollection
        With MyControlCode
            ' The blank first entry stands for no modifier, ahead of Shift, Control and
            ' ShiftControl. These names mirror the modifier slot names that CreateKeybindTable
            ' reads from each key-binding config.
            .Add("", "")
            .Add("Shift")
            .Add("Control")
            .Add("ShiftControl")
        End With

        'リネームスタイル
        MyRenameStyle = New ConfigItemCollection
        With MyRenameStyle
            .Add("None", "全選択状態")
            .Add("BeforeExtension", "拡張子の前")
            .Add("BeforeExtensionAndSelection", "拡張子の前まで選択状態")
        End With

        'デフォルトのアーカイブ
        MyDefaultArchive = New ConfigItemCollection
        With MyDefaultArchive
            ' These entries pass only a key and no label.
            .Add("LHA")
            .Add("ZIP")
            .Add("7-Zip")
            .Add("CAB")
            .Add("TAR")
        End With

        'アーカイブ展開時の強制ディレクトリ作成
        MyExtractWithCreateDirectory = New ConfigItemCollection
        With MyExtractWithCreateDirectory
            .Add("None", "なし")
            .Add("Allway", "常に作成")
            .Add("Fuzzy", "ルートに複数あった場合に作成")
        End With

        'テーマ
        MyTheme = New ConfigItemCollection
        With MyTheme
            .Add("Classic", "クラシック")
            .Add("XP", "XP")
            .Add("Vista", "Vista")
            .Add("Vista2", "Vista(Blue)")
        End With

        'サムネイルサイズ
        MyThumbnailSize = New ConfigItemCollection
        With MyThumbnailSize
            ' The keys are pixel sizes held as strings, and the labels show the square dimensions.
            .Add("32", "32x32")
            .Add("48", "48x48")
            .Add("64", "64x64")
        End With

        'スクリプト種類
        MyScriptType = New ConfigItemCollection
        With MyScriptType
            .Add("VBScript")
            .Add("JavaScript")
        End With

    End Sub

    '------------------------------------------------------------
    ' キーバインドテーブルの作成
    '------------------------------------------------------------
    Public Function CreateKeybindTable() As String

        ' sb accumulates one line per failed binding. ci and ret are reused on every pass of both
        ' loops to hold the key's display text for those messages.
        Dim sb As New System.Text.StringBuilder
        Dim ci As ConfigItem
        Dim ret As String

        ' MyKeyBinds is replaced before any AddCommand call, so bindings from a previous call
        ' never survive into the new table.
        MyKeyBinds = New KeyBindCollection

        ' First pass: the global bindings. Each item carries a Key and up to five command strings,
        ' one for each of the Normal, Shift, Control, ShiftControl and Alt slots. They are
        ' registered with an empty file name.
        For Each cfg As Config In MyConfig("KeyBinds").Items

            Dim keycode As Keys = Utils.GetKeyCode(CType(cfg("Key").Value, String))
            ' Each slot is trimmed, so a slot holding only spaces counts as empty and is skipped
            ' below.
            Dim n As String = Trim(CType(cfg("Normal").Value, String))
            Dim s As String = Trim(CType(cfg("Shift").Value, String))
            Dim c As String = Trim(CType(cfg("Control").Value, String))
            Dim sc As String = Trim(CType(cfg("ShiftControl").Value, String))
            Dim a As String = Trim(CType(cfg("Alt").Value, String))
            ' The raw Key value is looked up in PluginApp.KeyList only to get its display text for
            ' error lines; the binding itself uses keycode from Utils.GetKeyCode.
            ci = PluginApp.KeyList.Item(cfg("Key").Value)
            ret = ci.Text
            ' Each flag starts True, so an empty slot never produces an error line; only a slot
            ' that was tried and whose AddCommand returned False is reported.
            Dim ret_n As Boolean = True
            Dim ret_s As Boolean = True
            Dim ret_c As Boolean = True
            Dim ret_sc As Boolean = True
            Dim ret_a As Boolean = True
            ' The three Boolean arguments are shift, control and alt. The five calls cover no
            ' modifier, Shift, Control, Shift+Control and Alt alone; no slot combines Alt with
            ' another modifier.
            If n.Length > 0 Then ret_n = AddCommand(keycode, False, False, False, "", n)
            If s.Length > 0 Then ret_s = AddCommand(keycode, True, False, False, "", s)
            If c.Length > 0 Then ret_c = AddCommand(keycode, False, True, False, "", c)
            If sc.Length > 0 Then ret_sc = AddCommand(keycode, True, True, False, "", sc)
            If a.Length > 0 Then ret_a = AddCommand(keycode, False, False, True, "", a)

            ' The message is the key's display text, the fixed compile-error text and the failing
            ' command string. One line is added per failed slot, so one key can contribute up to
            ' five lines.
            If Not ret_n Then
                sb.AppendLine(String.Format("{0}のコンパイルエラー(コマンド={1})", ret, n))
            End If

            If Not ret_s Then
                sb.AppendLine(String.Format("{0}のコンパイルエラー(コマンド={1})", ret, s))
            End If

            If Not ret_c Then
                sb.AppendLine(String.Format("{0}のコンパイルエラー(コマンド={1})", ret, c))
            End If

            If Not ret_sc Then
                sb.AppendLine(String.Format("{0}のコンパイルエラー(コマンド={1})", ret, sc))
            End If

            If Not ret_a Then
                sb.AppendLine(String.Format("{0}のコンパイルエラー(コマンド={1})", ret, a))
            End If
        Next

        ' Second pass: per-file bindings. Each registered file has its own KeyBinds list, handled
        ' exactly like the global pass except that the file name is passed to AddCommand. That
        ' file name is upper-cased, so differences in letter case do not matter.
        For Each cfg As Config In MyConfig("RegisteredFiles").Items
            For Each sub_cfg As Config In cfg("KeyBinds").Items
                Dim fname As String = cfg("FileName").Value.ToString.ToUpper
                Dim keycode As Keys = Utils.GetKeyCode(CType(sub_cfg("Key").Value, String))
                Dim n As String = Trim(CType(sub_cfg("Normal").Value, String))
                Dim s As String = Trim(CType(sub_cfg("Shift").Value, String))
                Dim c As String = Trim(CType(sub_cfg("Control").Value, String))
                Dim sc As String = Trim(CType(sub_cfg("ShiftControl").Value, String))
                Dim a As String = Trim(CType(sub_cfg("Alt").Value, String))
                ci = PluginApp.KeyList.Item(sub_cfg("Key").Value)
                ret = ci.Text
                Dim ret_n As Boolean = True
                Dim ret_s As Boolean = True
                Dim ret_c As Boolean = True
                Dim ret_sc As Boolean = True
                Dim ret_a As Boolean = True
                ' Since AddCommand reuses an existing KeyBind for the same key and modifiers, a
                ' file-specific command on a key that already has a global command is appended to
                ' that same KeyBind, distinguished only by its file name.
                If n.Length > 0 Then ret_n = AddCommand(keycode, False, False, False, fname, n)
                If s.Length > 0 Then ret_s = AddCommand(keycode, True, False, False, fname, s)
                If c.Length > 0 Then ret_c = AddCommand(keycode, False, True, False, fname, c)
                If sc.Length > 0 Then ret_sc = AddCommand(keycode, True, True, False, fname, sc)
                If a.Length > 0 Then ret_a = AddCommand(keycode, False, False, True, fname, a)

                If Not ret_n Then
                    ' The per-file message puts the upper-cased file name first, then the key text
                    ' and the command, so failures can be traced to the registered file.
                    sb.AppendLine(String.Format("{0}の関連付けでコンパイルエラー(キー={1} コマンド={2})", fname, ret, n))
                End If

                If Not ret_s Then
                    sb.AppendLine(String.Format("{0}の関連付けでコンパイルエラー(キー={1} コマンド={2})", fname, ret, s))
                End If

                If Not ret_c Then
                    sb.AppendLine(String.Format("{0}の関連付けでコンパイルエラー(キー={1} コマンド={2})", fname, ret, c))
                End If

                If Not ret_sc Then
                    sb.AppendLine(String.Format("{0}の関連付けでコンパイルエラー(キー={1} コマンド={2})", fname, ret, sc))
                End If

                If Not ret_a Then
                    sb.AppendLine(String.Format("{0}の関連付けでコンパイルエラー(キー={1} コマンド={2})", fname, ret, a))
                End If

            Next
        Next

        ' An empty string means every non-empty slot was added without an exception. Otherwise the
        ' text is the newline-separated list of failures in config order, globals first.
        Return sb.ToString
    End Function
    '------------------------------------------------------------
    ' ショートパスを取得
    '------------------------------------------------------------
    Public Function GetShortPath(ByVal fullpath As String) As String
        ' This candidate keeps only the root and the file name. If it equals the input, the path
        ' has no intermediate directories, so there is nothing to shorten.
        Dim shortpath As String = CStr(MyVFS.GetPathRoot(fullpath)) & CStr(MyVFS.GetFileName(fullpath))
        ' The comparison is an ordinary string equality, so the root and file name that MyVFS
        ' returns must rebuild the path exactly for this branch to be taken.
        If fullpath = shortpath Then
            Return fullpath
        Else
            ' The directories between root and name are replaced by "...". For example, if MyVFS
            ' gave "C:\" and "c.txt" for "C:\a\b\c.txt", the result would be "C:\...c.txt".
            Return CStr(MyVFS.GetPathRoot(fullpath)) & "..." & CStr(MyVFS.GetFileName(fullpath))
        End If
    End Function

    '------------------------------------------------------------
    ' COM オブジェクトの割り当てを解除する
    '------------------------------------------------------------
    Public Sub ReleaseObject(ByVal obj As Object)
        ' The object is released only when it is non-null and is a COM object, so callers may pass
        ' any object or Nothing without a check.
        If obj IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(obj) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        End If
    End Sub

    '------------------------------------------------------------
    ' 最後に\があることを保証
    '------------------------------------------------------------
    Public Function AddSep(ByVal path As String) As String
        ' This and the three wrappers below add no logic of their own and simply pass through to
        ' the matching Utils routine.
        Return Utils.AddSep(path)
    End Function

    '------------------------------------------------------------
    ' 最後の\を削除する
    '------------------------------------------------------------
    Public Function ChompSep(ByVal path As String) As String
        Return Utils.ChompSep(path)
    End Function

    '------------------------------------------------------------
    ' 両端に"があることを保証
    '------------------------------------------------------------
    Public Function AddQ(ByVal path As String) As String
        Return Utils.AddQ(path)
    End Function

    '------------------------------------------------------------
    ' 両端の"を削除する
    '------------------------------------------------------------
    Public Function ChompQ(ByVal path As String) As String
        Return Utils.ChompQ(path)
    End Function

    '------------------------------------------------------------
    ' スプリット
    '------------------------------------------------------------
    Public Function SplitParam(ByVal value As String, Optional ByVal splitchar As String = ",") As String()
        ' The function scans one character at a time. Spaces outside quotes are dropped entirely,
        ' not just trimmed, so "a b, c" yields "ab" and "c". Inside quotes, characters are copied
        ' as they are.
        Dim ret As New ArrayList
        Dim tmp As String = ""
        For i As Integer = 0 To value.Length - 1
            Dim c As String = CStr(value.Chars(i))
            ' splitchar is compared against a single character, so only a one-character separator
            ' can ever match. Each separator ends the current token even when it is empty, so
            ' "a,,b" yields "a", "", "b".
            If c = splitchar Then
                ret.Add(tmp.Trim)
                tmp = ""
            ElseIf c = " " Then
                Continue For
            Else
                tmp &= c
                ' At an opening quote the inner loop copies every following character, spaces
                ' included, until a quote that is not followed by another quote. The quotes
                ' themselves stay in the token, so "x y", z yields the token with its quotes
                ' followed by z.
                If c = """" Then
                    i += 1
                    Do While i < value.Length
                        c = value.Substring(i, 1)
                        tmp &= c
                        If c = """" Then
                            If i < value.Length - 1 Then
                                ' A doubled quote inside a quoted run collapses to one: the first
                                ' quote is already appended, and the second is skipped by this
                                ' increment together with the one at the bottom of the loop. For
                                ' example, "a""b" comes out as "a"b".
                                If value.Substring(i + 1, 1) = """" Then
                                    i += 1
                                Else
                                    ' The loop exits with i on the closing quote, and the For
                                    ' loop's Next then moves past it. An unterminated quote
                                    ' instead copies the rest of the input into the token.
                                    Exit Do
                                End If
                            Else
                                Exit Do
                            End If
                        End If
                        i += 1
                    Loop
                End If
            End If
        Next
        ' The last token is added only if it is non-empty. So a trailing separator adds nothing
        ' ("a," yields just "a"), and empty input gives an empty array.
        If tmp.Length > 0 Then
            ret.Add(tmp)
        End If
        ' The ArrayList is converted to a typed String array so that callers get String() rather
        ' than Object().
        Return CType(ret.ToArray(GetType(String)), String())
    End Function

    '------------------------------------------------------------
    ' メッセージの取得
    '------------------------------------------------------------
    Public Function GetMessage(ByVal messageid As String, ByVal ParamArray params As Object()) As PluginMessageItem
        ' Forwards to MyPlugin, which must be assigned before any message is requested.
        Return MyPlugin.GetMessage(messageid, params)
    End Function

    '------------------------------------------------------------
    ' サイズテキストを取得
    '------------------------------------------------------------
    Public Function GetSizeText(ByVal value As Long) As String
        ' Negative input is treated as an unknown size. Everything else is scaled by the largest
        ' unit it reaches and shown with one decimal, or two for TB.
        If value < 0 Then
            Return "unknown"
        ElseIf value >= TERA_VALUE Then
            Return String.Format("{0:###0.00}TB", CDbl(value) / CDbl(TERA_VALUE))
        ElseIf value >= GIGA_VALUE Then
            Return String.Format("{0:###0.0}GB", CDbl(value) / CDbl(GIGA_VALUE))
        ElseIf value >= MEGA_VALUE Then
            Return String.Format("{0:###0.0}MB", CDbl(value) / CDbl(MEGA_VALUE))
        Else
            ' Values below one MEGA_VALUE, even those below 1024, are always shown in KB. For
            ' example, 512 gives "0.5KB" and 1536 gives "1.5KB".
            Return String.Format("{0:###0.0}KB", CDbl(value) / CDbl(KIRO_VALUE))
        End If
    End Function

    '------------------------------------------------------------
    ' 詳細サイズデータ文字列の取得
    '------------------------------------------------------------
    Public Function GetSizeTextDetail(ByVal value As Long) As String
        ' Unlike GetSizeText, this has no negative check. Negative and small values fall into the
        ' last branch, which shows the raw byte count with digit grouping, so 123456 gives
        ' "123,456" and -5 gives "-5". From MEGA_VALUE upward it switches to a scaled figure, so
        ' 2097152 gives "2.0M".
        If value >= TERA_VALUE Then
            Return String.Format("{0:#,##0.0}T", CDbl(value) / CDbl(TERA_VALUE))
        ElseIf value >= GIGA_VALUE Then
            Return String.Format("{0:#,##0.0}G", CDbl(value) / CDbl(GIGA_VALUE))
        ElseIf value >= MEGA_VALUE Then
            Return String.Format("{0:#,##0.0}M", CDbl(value) / CDbl(MEGA_VALUE))
        Else
            Return String.Format("{0:#,###,##0}", value)
        End If
    End Function


    '-----------------------------------------------------------
    ' コマンドの追加
    '-----------------------------------------------------------
    Private Function AddCommand(ByVal keycode As Keys, ByVal shift As Boolean, ByVal control As Boolean, ByVal alt As Boolean,
                                ByVal filename As String, ByVal command As String) As Boolean

        Try
            ' The command object is built before looking up the KeyBind. If constructing it
            ' throws, no empty KeyBind is left behind in MyKeyBinds.
            Dim kc As KeyBindCommand = New KeyBindCommand(filename, command)
            ' Bindings are matched on key plus all three modifier flags, so each key and modifier
            ' combination has at most one KeyBind, and repeated calls stack commands onto it in
            ' call order.
            Dim kb As KeyBind = MyKeyBinds.Find(keycode, shift, control, alt)
            If kb Is Nothing Then
                kb = New KeyBind(keycode, shift, control, alt)
                MyKeyBinds.Add(kb)
            End If
            kb.Commands.Add(kc)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

End Module
