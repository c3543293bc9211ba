' Holds the handler and status callbacks that Common.InitializeCommandList pairs into viewer
' commands. Each command has a Status function that decides whether it is enabled and a Sub that
' does the work. Most of them act on the viewer control on Common.MyPlugin, while Other, Edit and
' ExitViewer pass the command name back to the host, and ChangeCodePage and TextCopy go through
' MyPlugin.CallCommand. Toggle commands also have a Check pair that flips the flag and reports the
' new state. Every handler reads Common.MyPlugin, so the plugin must be loaded before any command
' runs.
Imports System.Windows.Forms
Imports Records.RecordsLib
Imports Utils = Records.RecordsLib.PluginApp.Utils

Module CommandText

#Region "Other"

	Public Function OtherStatus(ByVal Args As RecordsLib.Args) As Boolean

		Return True

	End Function


	''' <summary>
	''' Passes the name back to the host instead of acting on the viewer; Edit and ExitViewer below
	''' do the same with their own names.
	''' </summary>
	Public Sub Other(ByVal Args As RecordsLib.Args)

		Common.MyPlugin.Host.Command.CommandExecute("Other")

	End Sub
#End Region

#Region "Edit"

	Public Function EditStatus(ByVal Args As RecordsLib.Args) As Boolean

		Return True

	End Function


	Public Sub Edit(ByVal Args As RecordsLib.Args)

		Common.MyPlugin.Host.Command.CommandExecute("Edit")

	End Sub
#End Region

#Region "ExitViewer"

	Public Function ExitViewerStatus(ByVal Args As RecordsLib.Args) As Boolean

		Return True

	End Function


	Public Sub ExitViewer(ByVal Args As RecordsLib.Args)

		Common.MyPlugin.Host.Command.CommandExecute("ExitViewer")

	End Sub
#End Region

#Region "BinaryMode"
	Public Function BinaryModeStatus(ByVal Args As RecordsLib.Args) As Boolean

		Return True

	End Function

	''' <summary>
	''' Flips the viewer flag, so running the command twice returns it to its starting state.
	''' </summary>
	Public Sub BinaryMode(ByVal Args As RecordsLib.Args)

		Common.MyPlugin.Viewer.BinaryMode = Not Common.MyPlugin.Viewer.BinaryMode

	End Sub

	Public Function BinaryModeCheckStatus(ByVal Args As RecordsLib.Args) As Boolean

		Return Common.MyPlugin.Viewer.BinaryMode

	End Function

	''' <summary>
	''' Toggles first and then reads back, so it returns the state after the change: with BinaryMode
	''' False, the call sets it True and returns True.
	''' </summary>
	Public Function BinaryModeCheck(ByVal Args As RecordsLib.Args) As Boolean

		BinaryMode(Args)

		Return BinaryModeCheckStatus(Args)

	End Function
#End Region

#Region "ChangeCodePage"
	Public Function ChangeCodePageStatus(ByVal Args As RecordsLib.Args) As Boolean

		Return True

	End Function

	''' <summary>
	''' Goes through the plugin's own CallCommand rather than the host dispatcher; TextCopy does the
	''' same.
	''' </summary>
	Public Sub ChangeCodePage(ByVal Args As RecordsLib.Args)

		Common.MyPlugin.CallCommand("ChangeCodePage")

	End Sub
#End Region

#Region "TextSelectAll"
	Public Function TextSelectAllStatus(ByVal Args As RecordsLib.Args) As Boolean

		Return True

	End Function

	Public Sub TextSelectAll(ByVal Args As RecordsLib.Args)

		Common.MyPlugin.Viewer.SelectAll()

	End Sub
#End Region

#Region "TextMove"
	Public Function TextMoveStatus(ByVal Args As RecordsLib.Args) As Boolean

		Return True

	End Function

	''' <summary>
	''' One handler serves all eight move commands and tells them apart by Args.Command, which
	''' carries the name they were registered under, e.g. TextPageDown calls Viewer.TextPageDown.
	''' </summary>
	Public Sub TextMove(ByVal Args As RecordsLib.Args)

		Select Case Args.Command
			Case "TextUp"
				Common.MyPlugin.Viewer.TextUp()
			Case "TextDown"
				Common.MyPlugin.Viewer.TextDown()
			Case "TextLeft"
				Common.MyPlugin.Viewer.TextLeft()
			Case "TextRight"
				Common.MyPlugin.Viewer.TextRight()
			Case "TextPageUp"
				Common.MyPlugin.Viewer.TextPageUp()
			Case "TextPageDown"
				Common.MyPlugin.Viewer.TextPageDown()
			Case "TextTop"
				Common.MyPlugin.Viewer.TextTop()
			Case "TextEnd"
				Common.MyPlugin.Viewer.TextEnd()
			' A name outside the eight throws before Invalidate, so nothing is repainted.
			Case Else
				Throw New ApplicationException

		End Select

		' Repaints after every successful move so the new position is drawn.
		Common.MyPlugin.Viewer.Invalidate()

	End Sub
#End Region

#Region "TextSearchDialog"
	Public Function TextSearchDialogStatus(ByVal Args As RecordsLib.Args) As Boolean

		Return True

	End Function

	Public Sub TextSearchDialog(ByVal Args As RecordsLib.Args)

		Common.MyPlugin.Viewer.SearchDialog()

	End Sub
#End Region

#Region "TextSearchNext"
	Public Function TextSearchNextStatus(ByVal Args As RecordsLib.Args) As Boolean

		' The leading True has no effect. The command is enabled only once a search word has been
		' set, and MySearchWord is Nothing until then.
		Return True And (Common.MySearchWord IsNot Nothing AndAlso 0 < Common.MySearchWord.Length)

	End Function

	Public Sub TextSearchNext(ByVal Args As RecordsLib.Args)

		Common.MyPlugin.Viewer.SearchNext()

	End Sub
#End Region
#Region "TextCopy"
	Public Function TextCopyStatus(ByVal Args As RecordsLib.Args) As Boolean

		Return True

	End Function

	Public Sub TextCopy(ByVal Args As RecordsLib.Args)

		Common.MyPlugin.CallCommand("TextCopy")

	End Sub
#End Region

#Region "FileTarget"
	Public Function FileTargetStatus(ByVal Args As RecordsLib.Args) As Boolean

		Return True
	End Function

	Public Sub FileTarget(ByVal Args As RecordsLib.Args)

		Common.MyPlugin.Viewer.FileTargetMode = Not Common.MyPlugin.Viewer.FileTargetMode

	End Sub

	Public Function FileTargetCheckStatus(ByVal Args As RecordsLib.Args) As Boolean

		Return Common.MyPlugin.Viewer.FileTargetMode
	End Function

	''' <summary>
	''' Same toggle-then-report order as BinaryModeCheck, applied to FileTargetMode.
	''' </summary>
	Public Function FileTargetCheck(ByVal Args As RecordsLib.Args) As Boolean

		FileTarget(Args)

		Return FileTargetCheckStatus(Args)

	End Function
#End Region

#Region "TextSearchPrevious"
	Public Sub TextSearchPrevious(ByVal Args As RecordsLib.Args)

		Common.MyPlugin.Viewer.SearchPrevious()

	End Sub

	''' <summary>
	''' Same rule as TextSearchNextStatus: disabled while MySearchWord is Nothing or empty, which it
	''' is right after load because TextViewerPlugin_Load sets it to an empty string.
	''' </summary>
	Public Function TextSearchPreviousStatus(ByVal Args As RecordsLib.Args) As Boolean

		Return True And (Common.MySearchWord IsNot Nothing AndAlso 0 < Common.MySearchWord.Length)

	End Function
#End Region

End Module
