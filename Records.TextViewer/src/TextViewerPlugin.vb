' Wires the text viewer into the host. On load it publishes itself, its configuration and an empty
' search word through the Common module. CreateConfig builds the default settings tree and key
' map: it fills the command list first, then binds keys to command names from that list under
' Normal, Control or Shift slots. Settings are grouped into a basic category, a view category with
' font and colour subcategories, and a key-binding list.
Imports System.Windows.Forms
Imports Records.RecordsLib
Imports Records.RecordsLib.PluginApp

Public Class TextViewerPlugin
	Inherits RecordsLib.Plugin

	''' <summary>
	''' Must run before any command handler, since every handler reaches the viewer through
	''' Common.MyPlugin; the empty search word keeps search next and previous disabled until a word
	''' is set.
	''' </summary>
	Private Sub TextViewerPlugin_Load() Handles MyBase.Load

		Common.MyPlugin = Me

		Common.MyConfig = Config
        Common.MySearchWord = ""

    End Sub

    Private Sub TextViewerPlugin_LoadConfig() Handles MyBase.LoadConfig
    End Sub

    Private Sub TextViewerPlugin_UnLoad() Handles MyBase.Unload
    End Sub

    ''' <summary>
    ''' Builds the command list first because every AddKeyBind call below receives MyCommandList.
    ''' </summary>
    Public Overrides Function CreateConfig() As RecordsLib.Config
        Common.InitializeCommandList()

        Dim keyBinds As RecordsLib.Config
        Dim myConfig As RecordsLib.Config = New Config

        With myConfig
            With .AddCategory("Common", "基本", "基本的な設定")

                ' Integer defaults are boxed with CObj before being passed; this one is 1024, and
                ' its label gives the unit as KB.
                .Add("BufferSize", "テキスト最大サイズ(KB)", CObj(1024I))
                .Add("DoubleClickToExit", "ダブルクリックで終了", True)

            End With

            With .AddCategory("View", "デザイン", "デザインに関する設定")
                .Add("ColumnLength", "表示桁数", CObj(120I))
                .Add("TabSize", "タブサイズ", CObj(4I))
                .Add("ViewLine", "行番号を表示", True)

                ' Opened inside the View block, so Fonts and Colors become subcategories of View
                ' rather than top-level ones.
                With .AddCategory("Fonts", "フォント", "フォントの設定")
                    .Add("Text", "テキスト", "ＭＳ ゴシック,9", ConfigTypes.Font)
                    .Add("Binary", "バイナリ", "ＭＳ ゴシック,9", ConfigTypes.Font)
                End With

                With .AddCategory("Colors", "色", "色の設定")
                    ' Colour defaults are names such as WindowText or Highlight, stored as strings
                    ' and typed as Color.
                    .Add("Text", "テキスト", "WindowText", ConfigTypes.Color)
                    .Add("Background", "背景色", "Window", ConfigTypes.Color)
                    .Add("FindText", "検索語の文字色", "WindowText", ConfigTypes.Color)
                    .Add("FindBackground", "検索語の背景色", "Yellow", ConfigTypes.Color)
                    .Add("SelectedText", "選択項目の文字色", "HighlightText", ConfigTypes.Color)
                    .Add("SelectedBackground", "選択項目の背景色", "Highlight", ConfigTypes.Color)
                    .Add("Cursor", "カーソル", "Blue", ConfigTypes.Color)
                    .Add("Symbol", "記号", "Purple", ConfigTypes.Color)
                    .Add("Line", "行番号", "Green", ConfigTypes.Color)
                    .Add("Separator", "境界線", "ControlDark", ConfigTypes.Color)
                End With

            End With

            ' Marked as a list that allows adding entries, unlike the fixed categories above.
            keyBinds = .AddCategory("KeyBinds", "キー設定", "キー毎のコマンドの割り当て")
            keyBinds.List = True
            keyBinds.AllowAdd = True

            ' Each AddKeyBind returns an entry whose Normal, Control and Shift items hold a
            ' command name; slots not set here keep whatever AddKeyBind gives them.
            With Utils.AddKeyBind(keyBinds, "Enter", MyCommandList)
                .Item("Normal").Value = "ExitViewer"
            End With

            With Utils.AddKeyBind(keyBinds, "E", MyCommandList)
                .Item("Normal").Value = "Edit"
            End With

            With Utils.AddKeyBind(keyBinds, "Up", MyCommandList)
                .Item("Normal").Value = "TextUp"
            End With

            With Utils.AddKeyBind(keyBinds, "Down", MyCommandList)
                .Item("Normal").Value = "TextDown"
            End With

            With Utils.AddKeyBind(keyBinds, "Left", MyCommandList)
                .Item("Normal").Value = "TextLeft"
            End With

            With Utils.AddKeyBind(keyBinds, "Right", MyCommandList)
                .Item("Normal").Value = "TextRight"
            End With

            With Utils.AddKeyBind(keyBinds, "PageUp", MyCommandList)
                .Item("Normal").Value = "TextPageUp"
            End With

            With Utils.AddKeyBind(keyBinds, "PageDown", MyCommandList)
                .Item("Normal").Value = "TextPageDown"
            End With

            ' Home and End move to the top or the end with or without Control.
            With Utils.AddKeyBind(keyBinds, "Home", MyCommandList)
                .Item("Normal").Value = "TextTop"
                .Item("Control").Value = "TextTop"
            End With

            With Utils.AddKeyBind(keyBinds, "End", MyCommandList)
                .Item("Normal").Value = "TextEnd"
                .Item("Control").Value = "TextEnd"
            End With

            With Utils.AddKeyBind(keyBinds, "F", MyCommandList)
                .Item("Control").Value = "TextSearchDialog"
            End With

            ' F3 searches forward and Shift+F3 backward; both stay disabled while the search word
            ' is empty.
            With Utils.AddKeyBind(keyBinds, "F3", MyCommandList)
                .Item("Normal").Value = "TextSearchNext"
                .Item("Shift").Value = "TextSearchPrevious"
            End With

            With Utils.AddKeyBind(keyBinds, "A", MyCommandList)
                .Item("Control").Value = "TextSelectAll"
            End With

            With Utils.AddKeyBind(keyBinds, "B", MyCommandList)
                .Item("Normal").Value = "BinaryMode"
            End With

            ' Plain C changes the code page, while Control+C copies.
            With Utils.AddKeyBind(keyBinds, "C", MyCommandList)
                .Item("Normal").Value = "ChangeCodePage"
                .Item("Control").Value = "TextCopy"
            End With

            ' Enter, Q and Esc all close the viewer through the ExitViewer command.
            With Utils.AddKeyBind(keyBinds, "Q", MyCommandList)
                .Item("Normal").Value = "ExitViewer"
            End With

            With Utils.AddKeyBind(keyBinds, "Esc", MyCommandList)
                .Item("Normal").Value = "ExitViewer"
            End With

            With Utils.AddKeyBind(keyBinds, "F1", MyCommandList)
                .Item("Shift").Value = "ConfigDialog"
            End With

        End With

        Return myConfig

    End Function
End Class
