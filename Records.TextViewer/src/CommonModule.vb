' Shared viewer state and the list of viewer commands live here as module-level variables visible
' across the assembly. MyCommandList stays Nothing until InitializeCommandList runs, so that call
' must come before any code reads the list.
Option Explicit On
Option Strict On

Imports System
Imports System.Windows.Forms

Imports Records.RecordsLib

'
'   共通関数モジュール
'
Friend Module Common
    '
    '   変数設定
    '
    Public MyPlugin As TextViewerPlugin
    Public MyConfig As Config
    Public MyCommandList As ConfigItemCollection
    Public MySearchWord As String

    '
    '   コマンドリスト初期化処理
    '
    Public Sub InitializeCommandList()
        ' A fresh collection replaces any earlier one, so calling this again discards the previous
        ' entries rather than adding duplicates.
        MyCommandList = New ConfigItemCollection
        With MyCommandList
            .Add("ExitViewer", "", "ビュアを終了する", False)
            .Add("TextUp", "", "１行上に移動する", False)
            .Add("TextDown", "", "１行下に移動する", False)
            .Add("TextLeft", "", "左に移動する", False)
            .Add("TextRight", "", "右に移動する", False)
            .Add("TextPageUp", "", "１ページ上に移動する", False)
            .Add("TextPageDown", "", "１ページ下に移動する", False)
            .Add("TextTop", "", "先頭行に移動する", False)
            .Add("TextEnd", "", "最終行に移動する", False)
            .Add("TextSearchDialog", "", "検索ダイアログを開く", False)
            .Add("TextSearchNext", "", "次の検索候補に移動", False)
            .Add("TextSearchPrevious", "", "前の検索候補に移動", False)
            .Add("TextSelectAll", "", "すべて選択する", False)
            .Add("BinaryMode", "", "バイナリ/テキストモード切り替え", False)
            .Add("ChangeCodePage", "", "文字コードの切り替え", False)
            .Add("TextCopy", "", "選択範囲をコピーする", False)
            .Add("Edit", "", "エディタを起動する", False)
            .Add("ConfigDialog", "", "設定画面を起動する", False)
            ' Sort is called once, after every entry is added, so new commands can be added
            ' anywhere in this block.
            .Sort()
        End With
    End Sub
End Module
