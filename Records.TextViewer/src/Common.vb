' Keeps the module-wide state that the command handlers and the plugin class share: the running
' plugin instance, its configuration, the current search word and the command list.
' TextViewerPlugin_Load fills the first three. CreateConfig calls InitializeCommandList before it
' builds key bindings, because those bindings are made against MyCommandList. Handlers in
' CommandText reach the viewer only through MyPlugin, so they depend on that load having happened.
Imports System.Windows.Forms
Imports Records.RecordsLib
Imports Utils = Records.RecordsLib.PluginApp.Utils

Module Common

	Private myPlugin_ As TextViewerPlugin

	Public Property MyPlugin() As TextViewerPlugin
		Get
			Return myPlugin_
		End Get
		Set(ByVal value As TextViewerPlugin)
			myPlugin_ = value
		End Set
	End Property


	Private myConfig_ As Config

	Public Property MyConfig() As Config
		Get
			Return myConfig_
		End Get
		Set(ByVal value As Config)
			myConfig_ = value
		End Set
	End Property


	''' <summary>
	''' Read by the search status functions; a Nothing or empty value keeps search next and previous
	''' disabled.
	''' </summary>
	Private mySearchWord_ As String

	Public Property MySearchWord() As String
		Get
			Return mySearchWord_
		End Get
		Set(ByVal value As String)
			mySearchWord_ = value
		End Set
	End Property


	''' <summary>
	''' The field is ReadOnly, but the list inside it is refilled by InitializeCommandList, so every
	''' holder of this reference sees the current entries.
	''' </summary>
	Public ReadOnly MyCommandList As Utils.CommandList = New Utils.CommandList()

	Public Sub InitializeCommandList()

		' Clearing first lets the method run more than once without adding each command twice.
		MyCommandList.Clear()

		' All entries share this category; the third argument of each Add is the command name that
		' key bindings store and that TextMove receives as Args.Command.
		Dim CATEGORY_NAME As String = "TextViewer"


		' TextViewer操作コマンドの登録

		MyCommandList.Add(CATEGORY_NAME, "ほかのビューアを開く", "Other", New Utils.BoolDelegate(AddressOf CommandText.Other, AddressOf CommandText.OtherStatus))
		MyCommandList.Add(CATEGORY_NAME, "編集", "Edit", New Utils.BoolDelegate(AddressOf CommandText.Edit, AddressOf CommandText.EditStatus))
		MyCommandList.Add(CATEGORY_NAME, "見ない", "ExitViewer", New Utils.BoolDelegate(AddressOf CommandText.ExitViewer, AddressOf CommandText.ExitViewerStatus))
		' Toggle commands get a CheckDelegate pair besides the BoolDelegate, so they can also
		' report an on/off state; FileTarget below is registered the same way.
		MyCommandList.Add(CATEGORY_NAME, "バイナリ表示", "BinaryMode", New Utils.BoolDelegate(AddressOf CommandText.BinaryMode, AddressOf CommandText.BinaryModeStatus) _
			 , New Utils.CheckDelegate(AddressOf CommandText.BinaryModeCheck, AddressOf CommandText.BinaryModeCheckStatus))

		MyCommandList.Add(CATEGORY_NAME, "文字コード変更", "ChangeCodePage", New Utils.BoolDelegate(AddressOf CommandText.ChangeCodePage, AddressOf CommandText.ChangeCodePageStatus))
		MyCommandList.Add(CATEGORY_NAME, "テキスト複製", "TextCopy", New Utils.BoolDelegate(AddressOf CommandText.TextCopy, AddressOf CommandText.TextCopyStatus))
		MyCommandList.Add(CATEGORY_NAME, "対象ファイルに繰り返し移動", "FileTarget", New Utils.BoolDelegate(AddressOf CommandText.FileTarget, AddressOf CommandText.FileTargetStatus), New Utils.CheckDelegate(AddressOf CommandText.FileTargetCheck, AddressOf CommandText.FileTargetCheckStatus))
		MyCommandList.Add(CATEGORY_NAME, "全選択", "TextSelectAll", New Utils.BoolDelegate(AddressOf CommandText.TextSelectAll, AddressOf CommandText.TextSelectAllStatus))
		MyCommandList.Add(CATEGORY_NAME, "検索", "TextSearchDialog", New Utils.BoolDelegate(AddressOf CommandText.TextSearchDialog, AddressOf CommandText.TextSearchDialogStatus))
		MyCommandList.Add(CATEGORY_NAME, "次を検索", "TextSearchNext", New Utils.BoolDelegate(AddressOf CommandText.TextSearchNext, AddressOf CommandText.TextSearchNextStatus))


		' The eight move entries share one handler and one status function, and only the name
		' differs; TextMove switches on that name.
		MyCommandList.Add(CATEGORY_NAME, "１行上へ移動", "TextUp", New Utils.BoolDelegate(AddressOf CommandText.TextMove, AddressOf CommandText.TextMoveStatus))
		MyCommandList.Add(CATEGORY_NAME, "１行下へ移動", "TextDown", New Utils.BoolDelegate(AddressOf CommandText.TextMove, AddressOf CommandText.TextMoveStatus))
		MyCommandList.Add(CATEGORY_NAME, "１行左へ移動", "TextLeft", New Utils.BoolDelegate(AddressOf CommandText.TextMove, AddressOf CommandText.TextMoveStatus))
		MyCommandList.Add(CATEGORY_NAME, "１行右へ移動", "TextRight", New Utils.BoolDelegate(AddressOf CommandText.TextMove, AddressOf CommandText.TextMoveStatus))
		MyCommandList.Add(CATEGORY_NAME, "前のページへ移動", "TextPageUp", New Utils.BoolDelegate(AddressOf CommandText.TextMove, AddressOf CommandText.TextMoveStatus))
		MyCommandList.Add(CATEGORY_NAME, "次のページへ移動", "TextPageDown", New Utils.BoolDelegate(AddressOf CommandText.TextMove, AddressOf CommandText.TextMoveStatus))
		MyCommandList.Add(CATEGORY_NAME, "先頭行へ移動", "TextTop", New Utils.BoolDelegate(AddressOf CommandText.TextMove, AddressOf CommandText.TextMoveStatus))
		MyCommandList.Add(CATEGORY_NAME, "最終行へ移動", "TextEnd", New Utils.BoolDelegate(AddressOf CommandText.TextMove, AddressOf CommandText.TextMoveStatus))

		' Its status function applies the same search-word rule as TextSearchNext.
		MyCommandList.Add(CATEGORY_NAME, "前を検索", "TextSearchPrevious", New Utils.BoolDelegate(AddressOf CommandText.TextSearchPrevious, AddressOf CommandText.TextSearchPreviousStatus))

	End Sub

End Module
