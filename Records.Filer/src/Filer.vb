' A two-pane file manager control: two FileListBox panes (filLeft, filRight) with path and drive
' info bars, a log list, and a menu and toolbar built from MyConfig. The focus handlers keep
' _Current and _Opposite pointing at the focused pane and the other one. Key bindings, popup
' menus, viewer return and MyScript commands all act on _Current. Keystrokes enter through
' ProcessCmdKey and become key-binding commands, or, in log mode, navigation of the log. Path and
' sort changes are written to PluginApp.Session, and InitControl reads them back on Load or
' LoadConfig, after which it rebuilds fonts, sorting, menus, the toolbar and the layout.
Imports Records.RecordsLib
Imports Records.RecordsLib.APIWindow
Imports Records.RecordsLib.IconLib
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text.RegularExpressions

Public Partial Class Filer
	Inherits Records.RecordsLib.PluginControl

#Region "フィールド"
	''' <summary>
	''' Set by the GotFocus handlers, and for a moment by InitControl; it stays Nothing until one of
	''' those has run.
	''' </summary>
	Private _Current As FileListBox			'現在のリストボックス
	''' <summary>
	''' Once a GotFocus handler has run, this is always the pane that is not _Current.
	''' </summary>
	Private _Opposite As FileListBox		'反対側のリストボックス
	''' <summary>
	''' Pane remembered on DeActivate and focused again on Activate; InitControl clears it.
	''' </summary>
	Private _SaveFocus As FileListBox

	Private _MaximizeFileList As Boolean	'リスト拡大

	''' <summary>
	''' Read from config in InitControl; Filer_ChangeIndex copies the current file name to the
	''' status bar only when it is True.
	''' </summary>
	Private _StatusFileName As Boolean		'ステータスバーにファイル名を表示するか
	''' <summary>
	''' Read from config in InitControl; ExecuteKeyBinds checks it after an Enter binding to decide
	''' on moving the cursor down.
	''' </summary>
	Private _DownAfterOpen As Boolean		'変更またはスクリプト実行後カーソルを下に移動するか

	Private _LogHeight As Integer
#End Region

	''' <summary>
	''' Returns Nothing until a pane has gained focus or InitControl has run.
	''' </summary>
	Public ReadOnly Property Current() As FileListBox
		Get
			Return _Current
		End Get
	End Property

	Public ReadOnly Property Opposite() As FileListBox
		Get
			Return _Opposite
		End Get
	End Property

#Region "LogMode"
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
	<System.ComponentModel.Browsable(True)> _
	Public Property LogMode() As Boolean
		Get
			Return Log.LogMode
		End Get
		Set(ByVal value As Boolean)
			' In the designer the setter returns early, so no config or form access happens there.
			If Me.DesignMode Then
				Exit Property
			End If
			If Not _Current Is Nothing Then _Current.Focus()
			Log.LogMode = value
			If Log.LogMode = False Then
				' While the main form is minimized, leaving log mode does not move the splitter.
				If CType(PluginApp.Form, Form).WindowState <> FormWindowState.Minimized Then
					' Leaves room for LogHeight lines of the log font. With splLog.Height 600,
					' font height 15, LogHeight 5 and SplitterWidth 4, the result is 600 - 75 - 4
					' - 4 = 517.
					Dim HalfHeight As Integer = splLog.Height - (Log.Font.Height * MyConfig("Log/LogHeight").Value) - splLog.SplitterWidth - 4
					If HalfHeight < splLog.Panel1MinSize Then HalfHeight = splLog.Panel1MinSize
					splLog.SplitterDistance = HalfHeight
				End If
			Else
				' In log mode the file panes get a fixed 150 pixels and the log gets the rest.
				splLog.SplitterDistance = 150
			End If
		End Set
	End Property

#End Region

#Region "外部プロパティ"
	Public Property MaximizeFileList() As Boolean
		Get
			Return _MaximizeFileList
		End Get
		Set(ByVal value As Boolean)
			_MaximizeFileList = value
		End Set
	End Property
#End Region

#Region "ボタンイベント"
	Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
		Dim functionReturnValue As Boolean = False
		Dim ctrl As Boolean = False
		Dim shift As Boolean = False
		Dim alt As Boolean = False
		Dim keycode As Keys

		' keyData packs the key code and the modifier flags; they are split here so that bindings
		' can be matched on each part.
		keycode = CType(keyData And (Keys.KeyCode), Keys)
		If (keyData And Keys.Shift) <> CType(0, Keys) Then shift = True
		If (keyData And Keys.Control) <> CType(0, Keys) Then ctrl = True
		If (keyData And Keys.Alt) <> CType(0, Keys) Then alt = True

		If Not Me.LogMode Then
			functionReturnValue = ExecuteKeyBinds(keycode, shift, ctrl, alt)
		Else
			' In log mode, only a binding with an empty file path whose command is named LogMode
			' runs; every other binding is ignored.
			Dim key As KeyBind = MyKeyBinds.Find(keycode, shift, ctrl, alt)
			If Not key Is Nothing Then
				Dim kc As KeyBindCommand = key.Find(String.Empty)
				If Not kc Is Nothing Then
					If kc.Invoker.Command = "LogMode" Then
						MyScript.LogMode(-1)
						functionReturnValue = True
					End If
				End If
			End If
			' Keys left unhandled move the log selection. Enter runs the selected log entry, Tab
			' is swallowed so focus stays, and any other key goes on to the base class.
			If Not functionReturnValue Then
				functionReturnValue = True
				Select Case keycode
					Case Keys.Up
						Log.SelectedIndex -= 1
					Case Keys.Down
						Log.SelectedIndex += 1
					Case Keys.PageUp
						Log.SelectedIndex -= Log.ScrollHeight
					Case Keys.PageDown
						Log.SelectedIndex += Log.ScrollHeight
					Case Keys.Home
						Log.SelectedIndex = 0
					Case Keys.End
						Log.SelectedIndex = Log.Items.Count - 1
					Case Keys.Enter
						Log.Execute()
					Case Keys.Tab
						functionReturnValue = True
					Case Else
						functionReturnValue = False
				End Select
			End If
		End If
		' Returning True marks the key as handled, so the base class never sees it.
		If functionReturnValue Then Return True
		Return MyBase.ProcessCmdKey(msg, keyData)
	End Function

	''' <summary>
	''' Menu-char, draw-item and measure-item messages are handed to DoHandleMenuMsg with a fixed
	''' result, and the base WndProc does not see them.
	''' </summary>
	Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
		If Me.DesignMode Then Exit Sub
		Select Case m.Msg
			Case &H117 'WM_MENUCHAR
				DoHandleMenuMsg(m)
				m.Result = IntPtr.Zero
			Case &H2B, &H2C 'WM_DRAWITEM, WM_MEASUREITEM
				DoHandleMenuMsg(m)
				m.Result = CType(-1, System.IntPtr)
			Case Else
				MyBase.WndProc(m)
		End Select
	End Sub

	''' <summary>
	''' On device arrival or removal, the toolbar's drive buttons are rebuilt. Any pane whose
	''' directory no longer exists is then moved to C:\. Other device-change codes return at once.
	''' </summary>
	Public Overrides Sub ParentWndProc(ByRef m As System.Windows.Forms.Message)
		If Me.DesignMode Then Exit Sub
		Select Case m.Msg
			Case &H219 'WM_DEVICECHANGE
				Select Case m.WParam.ToInt32
					Case &H8000, &H8004 'DBT_DEVICEARRIVAL, DBT_DEVICEREMOVECOMPLETE
						CreateToolBar()
						If PluginApp.ActiveControl Is Me Then PluginApp.RefreshForm()
					Case Else
						Return
				End Select
				If Not MyVFS.ExistsDirectory(filLeft.Path) Then
					filLeft.ChangeDirectory("C:\")
				End If
				If Not MyVFS.ExistsDirectory(filRight.Path) Then
					filRight.ChangeDirectory("C:\")
				End If
		End Select

	End Sub

	''' <summary>
	''' MyScript.Filer is pointed back at this instance, and the pane saved on deactivation gets
	''' focus again.
	''' </summary>
	Private Sub Filer_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activate
		If Me.DesignMode Then Exit Sub
		MyScript.Filer = Me
		If Not _SaveFocus Is Nothing Then _SaveFocus.Focus()
		Me.Refresh()
	End Sub

	Private Sub Filer_DeActivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.DeActivate
		If Me.DesignMode Then Exit Sub
		_SaveFocus = _Current
	End Sub

	''' <summary>
	''' InitControl runs before the script's Load event, so the panes, menus and paths exist when
	''' the script runs.
	''' </summary>
	Private Sub Filer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Me.DesignMode Then Exit Sub
		InitControl()
		MyScript.CallEvent("Load")
	End Sub

	Private Sub Filer_Close(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Close
		If Me.DesignMode Then Exit Sub
		' The file watchers are turned off before the Close script event runs.
		filLeft.FileSystemWatcherEnabled = False
		filRight.FileSystemWatcherEnabled = False
		MyScript.CallEvent("Close")
	End Sub

	''' <summary>
	''' Reloading config runs the full InitControl again. That resets the saved focus and the
	''' maximize flag and reopens the session paths.
	''' </summary>
	Private Sub Filer_LoadConfig(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.LoadConfig
		InitControl()
	End Sub

	Private Sub Filer_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
		If Me.DesignMode Then Exit Sub
		' Assigning LogMode to itself reruns its setter, which recomputes the splitter for the new
		' size.
		Me.LogMode = Me.LogMode
	End Sub

	''' <summary>
	''' The path-change and focus handlers also call this directly, so the status bar follows
	''' whichever pane last changed.
	''' </summary>
	Private Sub Filer_ChangeIndex(ByVal sender As Object, ByVal e As System.EventArgs) Handles filLeft.ChangeIndex, filRight.ChangeIndex
		Dim FileList As FileListBox = DirectCast(sender, FileListBox)
		If _StatusFileName And (Not FileList.CurrentItem Is Nothing) Then
			stsLabel.Text = FileList.CurrentItem.FileName
		End If
	End Sub

	Private Sub filLeft_ChangePath(ByVal sender As Object, ByVal e As System.EventArgs) Handles filLeft.ChangePath
		If Not filLeft.IsFindResult Then
			diiLeft.Path = filLeft.Path
		Else
			' A pane that shows search results marks its path label with "(検索結果)".
			diiLeft.Path = filLeft.Path & "(検索結果)"
		End If
		dviLeft.Drive = MyVFS.GetPathRoot(filLeft.Path)
		Dim PathValidator As New PathValidator(filLeft.Path)

		Dim driveitem As DriveItem = Nothing
		' Network paths are not looked up, so driveitem stays Nothing for them.
		If Not PathValidator.IsNetwork Then driveitem = MyVFS.DriveItems.Find(PathValidator.PathRoot)

		Dim save As Boolean = False

		' With SavePath on, the path is saved if UnSaveNetworkPath is off, or else only if it is
		' on a Fixed drive. For example, with UnSaveNetworkPath on, a network path or a removable
		' drive is not saved, but a fixed drive is.
		If MyConfig("Session/SavePath").Value = True Then
			If MyConfig("Session/UnSaveNetworkPath").Value = False Then save = True
			If Not driveitem Is Nothing Then
				If driveitem.DriveItemType = DriveItemType.Fixed Then save = True
			End If
			If save Then PluginApp.Session("Filer", "LeftPath") = filLeft.Path
		End If
		If MyConfig("Tab/ViewFileName").Value = True Then
			Title = filLeft.Path
		End If
		Filer_ChangeIndex(sender, e)
	End Sub

	''' <summary>
	''' Mirrors filLeft_ChangePath for the right pane, saving under the RightPath session key.
	''' </summary>
	Private Sub filRight_ChangePath(ByVal sender As Object, ByVal e As System.EventArgs) Handles filRight.ChangePath
		If Not filRight.IsFindResult Then
			diiRight.Path = filRight.Path
		Else
			diiRight.Path = filRight.Path & "(検索結果)"
		End If
		dviRight.Drive = MyVFS.GetPathRoot(filRight.Path)
		Dim PathValidator As New PathValidator(filRight.Path)

		Dim driveitem As DriveItem = Nothing
		If Not PathValidator.IsNetwork Then driveitem = MyVFS.DriveItems.Find(PathValidator.PathRoot)

		Dim save As Boolean = False

		If MyConfig("Session/SavePath").Value = True Then
			If MyConfig("Session/UnSaveNetworkPath").Value = False Then save = True
			If Not driveitem Is Nothing Then
				If driveitem.DriveItemType = DriveItemType.Fixed Then save = True
			End If
			If save Then PluginApp.Session("Filer", "RightPath") = filRight.Path
		End If

		If MyConfig("Tab/ViewFileName").Value = True Then
			Title = filRight.Path
		End If
		Filer_ChangeIndex(sender, e)
	End Sub

	''' <summary>
	''' Saves the sort under per-side session keys; InitFileListBox reads the same keys at start-up.
	''' </summary>
	Private Sub filLeft_ChangeSort(ByVal sender As Object, ByVal e As System.EventArgs) Handles filLeft.ChangeSort
		If MyConfig("Session/SaveSort").Value = True Then
			PluginApp.Session("Filer", "SortLeft.Type") = filLeft.SortType
			PluginApp.Session("Filer", "SortLeft.Reverse") = filLeft.SortReverse
		End If
	End Sub

	Private Sub filRight_ChangeSort(ByVal sender As Object, ByVal e As System.EventArgs) Handles filRight.ChangeSort
		If MyConfig("Session/SaveSort").Value = True Then
			PluginApp.Session("Filer", "SortRight.Type") = filRight.SortType
			PluginApp.Session("Filer", "SortRight.Reverse") = filRight.SortReverse
		End If
	End Sub

	''' <summary>
	''' Copies the selected count and size of the pane into its info bar.
	''' </summary>
	Private Sub filLeft_ChangeSelectItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles filLeft.ChangeSelectItem
		diiLeft.SelectedCount = filLeft.SelectedCount
		diiLeft.SelectedSize = filLeft.SelectedSize
	End Sub

	Private Sub filRight_ChangeSelectItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles filRight.ChangeSelectItem
		diiRight.SelectedCount = filRight.SelectedCount
		diiRight.SelectedSize = filRight.SelectedSize
	End Sub

	''' <summary>
	''' The focused pane becomes _Current and shows the cursor. Both panes are refreshed so the
	''' other one stops drawing its cursor.
	''' </summary>
	Private Sub filLeft_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles filLeft.GotFocus
		_Current = filLeft
		_Opposite = filRight
		_Current.CursorVisible = True
		_Opposite.CursorVisible = False
		_Current.Refresh()
		_Opposite.Refresh()
		If MyConfig("Tab/ViewFileName").Value = True Then
			Title = filLeft.Path
		End If
		Filer_ChangeIndex(sender, e)
	End Sub

	''' <summary>
	''' Mirrors filLeft_GotFocus with the roles swapped.
	''' </summary>
	Private Sub filRight_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles filRight.GotFocus
		_Current = filRight
		_Opposite = filLeft
		_Current.CursorVisible = True
		_Opposite.CursorVisible = False
		_Current.Refresh()
		_Opposite.Refresh()
		If MyConfig("Tab/ViewFileName").Value = True Then
			Title = filRight.Path
		End If
		Filer_ChangeIndex(sender, e)
	End Sub

	''' <summary>
	''' ExecutingScript stays True while the Enter binding runs, so ExecuteKeyBinds does not apply
	''' the DownAfterOpen cursor move on a double-click.
	''' </summary>
	Private Sub FileListBox_ItemDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles filLeft.ItemDoubleClick, filRight.ItemDoubleClick
		'ダブルクリック処理
		MyScript.ExecutingScript = True
		ExecuteKeyBinds(Keys.Enter, False, False, False)
		MyScript.ExecutingScript = False
	End Sub

	''' <summary>
	''' Runs the command text stored in config under MouseBinds/RightClick.
	''' </summary>
	Private Sub FileListBox_ItemRightClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles filLeft.ItemRightClick, filRight.ItemRightClick
		'マウスの右クリック処理
		MyScript.ExecuteCommand(New ScriptInvoker(MyConfig("MouseBinds/RightClick").Value))
	End Sub
#End Region

	''' <summary>
	''' Each dropped path becomes a VFS file item, and the whole set is passed to DropCopy with the
	''' pane that got the drop. The main form is activated first.
	''' </summary>
	Private Sub filLeft_FileDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles filLeft.FileDrop, filRight.FileDrop
	'ファイルをドロップされた
		Dim files() As String
		Dim fil As FileListBox
		Dim i As Integer
		Dim drfiles As FileItemCollection

		files = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
		fil = DirectCast(sender, FileListBox)
		drfiles = New FileItemCollection
		CType(PluginApp.Form, Form).Activate()

		For i = 0 To files.Length - 1
			drfiles.Add(MyVFS.GetFile(files(i)))
		Next

		If drfiles.Count > 0 Then
			MyScript.DropCopy(fil, drfiles)
		End If
	End Sub

	''' <summary>
	''' The columns are fitted again to the new width, and then the pane is redrawn.
	''' </summary>
	Private Sub filLeft_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles filLeft.Resize
		If Me.DesignMode Then Exit Sub

		MyScript.AutoAdjustColumn(filLeft, FileListColumnStyle.None)
		filLeft.Refresh()
	End Sub

	Private Sub filRight_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles filRight.Resize
		If Me.DesignMode Then Exit Sub

		MyScript.AutoAdjustColumn(filRight, FileListColumnStyle.None)
		filRight.Refresh()
	End Sub

	''' <summary>
	''' Focus landing on an info bar is sent on to its file pane, so _Current always follows the
	''' side the user clicked.
	''' </summary>
	Private Sub diiLeft_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles diiLeft.GotFocus, dviLeft.GotFocus
		filLeft.Focus()
	End Sub

	Private Sub diiRight_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles diiRight.GotFocus, dviRight.GotFocus
		filRight.Focus()
	End Sub

	''' <summary>
	''' Tag holds the command string set by CreateMenuItem. A PluginCancelException ends the command
	''' silently; any other error is shown in a message.
	''' </summary>
	Private Sub mniMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim tsim As ToolStripMenuItem

		tsim = DirectCast(sender, ToolStripMenuItem)
		Try
			MyScript.ExecuteCommand(New ScriptInvoker(tsim.Tag))
		Catch ex As PluginCancelException
		Catch ex As PluginException
			PluginMessage.Show(ex.Message, MessageStyle.Error, "", Nothing)
		Catch ex As Exception
			PluginMessage.Show(ex.Message, MessageStyle.Error, "", Nothing)
		End Try
	End Sub

	''' <summary>
	''' The button's Tag holds the command text set by CreateToolBar; errors are handled as in
	''' mniMenuItem_Click.
	''' </summary>
	Private Sub tsiToolbarItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			Dim tsib As ToolStripButton = DirectCast(sender, ToolStripButton)
			MyScript.ExecuteCommand(New ScriptInvoker(tsib.Tag))
		Catch ex As PluginCancelException
		Catch ex As PluginException
			PluginMessage.Show(ex.Message, MessageStyle.Error, "", Nothing)
		Catch ex As Exception
			PluginMessage.Show(ex.Message, MessageStyle.Error, "", Nothing)
		End Try
	End Sub

	''' <summary>
	''' Used only for "Drag" buttons, so that their command starts on mouse down rather than on
	''' click.
	''' </summary>
	Private Sub tsiToolbarItem_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		Try
			Dim tsib As ToolStripButton = DirectCast(sender, ToolStripButton)
			MyScript.ExecuteCommand(New ScriptInvoker(tsib.Tag))
		Catch ex As PluginCancelException
		Catch ex As PluginException
			PluginMessage.Show(ex.Message, MessageStyle.Error, "", Nothing)
		Catch ex As Exception
			PluginMessage.Show(ex.Message, MessageStyle.Error, "", Nothing)
		End Try
	End Sub

	''' <summary>
	''' Resets the control from config and session. It must run before the panes are used, since it
	''' sets MyScript.Filer and opens the initial directories.
	''' </summary>
	Public Sub InitControl()
		If Title <> "Filer" Then Title = "Filer"
		MyScript.Filer = Me
		_SaveFocus = Nothing
		_MaximizeFileList = False
		_StatusFileName = CType(MyConfig("Visible/StatusFileName").Value, Boolean)
		_DownAfterOpen = CType(MyConfig("Cursor/DownAfterOpen").Value, Boolean)

		Dim fnt As Font = MyConfig("View/Fonts/FileList").GetFont()
		filLeft.Font = fnt
		filRight.Font = fnt
		InitFileListBox(filLeft)
		InitFileListBox(filRight)
		filLeft.DisableClick = False
		filRight.DisableClick = True

		' ChangeDirectory acts on _Current, so _Current is set before each call. The right pane is
		' done first so the left ends as current. A saved path that fails falls back to the root.
		Try
			_Current = filRight
			MyScript.ChangeDirectory(PluginApp.Session.GetString("Filer", "RightPath", MyVFS.GetPathRoot(MyVFS.CurrentDirectory)))
		Catch ex As Exception
			MyScript.ChangeDirectory(MyVFS.GetPathRoot(MyVFS.CurrentDirectory))
		End Try

		Try
			_Current = filLeft
			MyScript.ChangeDirectory(PluginApp.Session.GetString("Filer", "LeftPath", MyVFS.GetPathRoot(MyVFS.CurrentDirectory)))
		Catch ex As Exception
			MyScript.ChangeDirectory(MyVFS.GetPathRoot(MyVFS.CurrentDirectory))
		End Try

		If filLeft.Focused = False And filRight.Focused = False Then filLeft.Focus()
		fnt = MyConfig("View/Fonts/Info").GetFont()
		diiLeft.Font = fnt
		diiRight.Font = fnt
		dviLeft.Font = fnt
		dviRight.Font = fnt

		CreateMenu()
		CreateToolBar()

		' Messages gathered during loading are written to the log once, and then the buffer is
		' replaced with an empty one.
		If MyLoadLog.Length > 0 Then
			Log.Error(MyLoadLog.ToString())
			MyLoadLog = New System.Text.StringBuilder
		End If

		' Needs a parent control; the Filer fills it.
		Me.Width = Me.Parent.Width
		Me.Height = Me.Parent.Height
		filLeft.Focus()
		' Splits the panes evenly. A width of 806 with a splitter of 5 gives 400.5, which CInt
		' rounds to even, so 400.
		splFile.SplitterDistance = CInt((Me.ClientRectangle.Width - splFile.SplitterWidth) / 2)
		Log.Font = MyConfig("View/Fonts/Log").GetFont()
		Log.Items.Max = MyConfig("Log/LogCount").Value
		' Leaving log mode here places the splitter from the LogHeight setting.
		Me.LogMode = False
		MyScript.AutoAdjustColumn(filLeft, FileListColumnStyle.None)
		MyScript.AutoAdjustColumn(filRight, FileListColumnStyle.None)

	End Sub

#Region "メニュー"
	''' <summary>
	''' Builds a Win32 popup from the config menu whose Name is menuname and shows it at the
	''' selected row. A missing name does nothing. The IDs of the menu's own items map to their
	''' commands in miid.
	''' </summary>
	Public Sub ShowMenu(ByVal menuname As String)
		Try
			Dim menu As Config = MyConfig("Menus").FindChild("Name", menuname)
			If menu Is Nothing Then Exit Sub
			Dim id As Integer
			Dim pt As APIWindow.POINT
			Dim x As Integer
			Dim y As Integer
			Dim yi As Integer
			Dim cmii As CMINVOKECOMMANDINFO
			Dim hpop As IntPtr
			Dim miid As Dictionary(Of Integer, String)

			hpop = APIWindow.CreatePopupMenu()
			miid = New Dictionary(Of Integer, String)

			Try
				Dim cnt As Integer = 0
				Dim EmptyMenu As Boolean = False

				For Each mnui As Config In menu("MenuItems").Items
					Dim mii As New MENUITEMINFO
					' Shell entries come from AddShellMenu, which returns how many items it
					' inserted. It gets the selection, or the pane's own folder when nothing is
					' selected. In a virtual or search-result pane, a ShellMenuItem entry is
					' dropped.
					If mnui("Command").Value = "ShellMenuItem" And Not Current.IsVirtual And Not Current.IsFindResult Then
						EmptyMenu = False
						If Not Current.SelectedItem Is Nothing Then
							cnt += AddShellMenu(Me.Handle, hpop, cnt, Current.SelectedItems)
						Else
							Dim fic As New FileItemCollection
							fic.Add(New FileItem(Current.Path))
							cnt += AddShellMenu(Me.Handle, hpop, cnt, fic)
						End If
					ElseIf mnui("Command").Value <> "ShellMenuItem" And mnui("Name").Value <> "-" Then
						EmptyMenu = False
						mii.cbSize = Marshal.SizeOf(mii)
						mii.fMask = MIIM.ID Or MIIM.STRING
						mii.fType = MFT.STRING
						mii.fState = MFS.DEFAULT
						mii.wID = GetUniqueMenuID(hpop)
						mii.hSubMenu = IntPtr.Zero
						mii.hbmpChecked = IntPtr.Zero
						mii.hbmpUnchecked = IntPtr.Zero
						mii.dwItemData = IntPtr.Zero
						mii.dwTypeData = mnui("Name").Value.ToString
						mii.cch = mnui("Name").Value.ToString.Length
						mii.hbmpItem = IntPtr.Zero

						APIWindow.InsertMenuItem(hpop, cnt, True, mii)
						miid.Add(mii.wID, mnui("Command").Value)
						cnt += 1

					ElseIf mnui("Name").Value = "-" And Not EmptyMenu Then
						EmptyMenu = True
						mii.cbSize = Marshal.SizeOf(mii)
						mii.fMask = 0
						mii.fType = MFT.SEPARATOR
						mii.fState = MFS.UNCHECKED
						mii.wID = 0
						mii.hSubMenu = IntPtr.Zero
						mii.hbmpChecked = IntPtr.Zero
						mii.hbmpUnchecked = IntPtr.Zero
						mii.dwItemData = IntPtr.Zero
						mii.dwTypeData = ""
						mii.cch = 0
						mii.hbmpItem = IntPtr.Zero
						APIWindow.InsertMenuItem(hpop, cnt, True, mii)
						cnt += 1
					End If
				Next

				pt = New APIWindow.POINT
				APIWindow.ClientToScreen(Current.Handle, pt)
				x = pt.X + 128
				' Puts the menu on the selected row. With SelectedIndex 10, ScrollTop 4,
				' ItemHeight 18 and HeaderHeight 20, yi = 6 * 18 + 20 = 128 pixels below the top
				' of the pane.
				yi = (Current.SelectedIndex - Current.ScrollTop) * Current.ItemHeight + Current.HeaderHeight

				' x is 128 pixels in from the pane's left edge, or the last mouse x when that is
				' positive.
				If Current.MouseX > 0 Then x = pt.X + Current.MouseX
				y = pt.Y + yi

				id = APIWindow.TrackPopupMenu(hpop, &H102, x, y, 0, Me.Handle, Nothing) 'TPM_RETURNCMD Or TPM_RIGHTBUTTON
				' An ID of 0 means the menu was dismissed.
				If id <> 0 Then
					If miid.ContainsKey(id) Then
						MyScript.ExecuteCommand(New ScriptInvoker(miid(id)))
					Else
						cmii.cbSize = Marshal.SizeOf(cmii)
						cmii.hwnd = Me.Handle
						cmii.lpVerb = CType(id - 1, IntPtr)
						cmii.lpParameters = Nothing
						cmii.lpDirectory = Nothing
						cmii.nShow = 1
						_icm2.InvokeCommand(cmii)
					End If
				End If

				' The shell context-menu object is released and cleared after every display,
				' whatever was chosen.
				If Not _icm2 Is Nothing Then
					Marshal.ReleaseComObject(_icm2)
				End If
				_icm2 = Nothing
			Finally
				' The popup is destroyed even if building or showing it throws.
				APIWindow.DestroyMenu(hpop)
			End Try
		Catch ex As PluginCancelException
		Catch ex As PluginException
			PluginMessage.Show(ex.Message, MessageStyle.Error, "", Nothing)
		Catch ex As Exception
			PluginMessage.Show(ex.Message, MessageStyle.Error, "", Nothing)
		End Try
	End Sub
#End Region

	''' <summary>
	''' The old button images are disposed before the items are cleared and rebuilt from the Toolbar
	''' config.
	''' </summary>
	Public Sub CreateToolBar()
		For Each ts As ToolStripItem In ToolStripItems
			Dim tts As Bitmap = CType(ts.Image, Bitmap)
			If Not tts Is Nothing Then
				tts.Dispose()
			End If
		Next
		ToolStripItems.Clear()

		For Each tbb As Config In MyConfig("Toolbar").Items
			If tbb("Name").Value = "-" Or tbb("Command").Value = "Separator" Then
				ToolStripItems.Add(New ToolStripSeparator)
				Continue For
			End If
			Select Case tbb("Command").Value
				' "DriveList" expands into one button per drive, each running ChangeDirectory on
				' that drive.
				Case "DriveList"
					MyVFS.DriveItems.Refresh()
					For Each gdrive As DriveItem In MyVFS.DriveItems
						Dim dai As DriveAssocInfo = New DriveAssocInfo(gdrive)
						Dim tsib As ToolStripButton = New ToolStripButton
						' A drive such as "C:\" goes by "C:"; a mount point such as "/" has no letter
						' and goes by its root.
						Dim drive As String = New PathValidator(gdrive.Name).Drive
						With tsib
							.Text = drive.TrimEnd(":"c)
							.Tag = String.Format("ChangeDirectory(""{0}"")", drive)
							.Image = dai.SmallIcon
							.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
						End With
						AddHandler tsib.Click, AddressOf tsiToolbarItem_Click
						ToolStripItems.Add(tsib)
					Next
				Case Else
					Dim tsib As ToolStripButton = New ToolStripButton
					With tsib
						.Text = CStr(tbb("Name").Value)
						.Tag = tbb("Command").Value
						' An Icon value names an embedded resource first. If none matches, it is
						' taken as a file relative to DataPath, with an optional ",index" suffix:
						' "tools.dll,3" gives the file tools.dll and icon 3.
						If tbb("Icon").Value <> "" Then
							Try
								.DisplayStyle = ToolStripItemDisplayStyle.Image
								If Not My.Resources.ResourceManager.GetObject(CStr(tbb("Icon").Value)) Is Nothing Then
									.Image = CType(My.Resources.ResourceManager.GetObject(CStr(tbb("Icon").Value)), Bitmap)
									' Jumps past the file lookup once a resource image is found.
									GoTo NextToolBar
								End If
								Dim iIconIndex As Integer = 0
								Dim iIndex As Integer = 0
								Dim sFilename As String = MyVFS.Combine(PluginApp.DataPath, MyScript.Macro(CStr(tbb("Icon").Value), False))
								iIndex = sFilename.IndexOf(",")
								If iIndex >= 0 Then
									iIconIndex = CInt(sFilename.Substring(iIndex + 1))
									sFilename = sFilename.Substring(0, iIndex)
								End If
								.Image = IconLib.GetIcon(sFilename, iIconIndex, False)
							Catch ex1 As Exception
								' If the icon fails to load or parse, the button shows text only.
								.DisplayStyle = ToolStripItemDisplayStyle.Text
							End Try

						Else
							Try
								Dim si As New ScriptInvoker(CStr(.Tag))
								Dim fnm As String = ""
								' With no icon, Execute and Shell commands take their icon from
								' the program in their first parameter. "\"C:\Apps\a b.exe\" -x"
								' yields C:\Apps\a b.exe, and "edit.exe x.txt" yields edit.exe. A
								' value with no whitespace is kept whole.
								If si.MethodName.ToUpper = "EXECUTE" Or si.MethodName.ToUpper = "SHELL" Then
									fnm = si.Params(0).ToString
									If fnm.StartsWith("""") Then
										fnm = Regex.Replace(fnm, """(.*?)"".*", "$1")
									Else
										fnm = Regex.Replace(fnm, "(.*?)\s.*", "$1")
									End If
									.DisplayStyle = ToolStripItemDisplayStyle.Image
									.Image = IconLib.GetIcon(MyScript.Macro(fnm, False), False)
								End If
							Catch ex2 As Exception

							End Try
							If .Image Is Nothing Then .DisplayStyle = ToolStripItemDisplayStyle.Text
						End If
NextToolBar:
					End With
					If tbb("Command").Value <> "Drag" Then
						AddHandler tsib.Click, AddressOf tsiToolbarItem_Click
					Else
						AddHandler tsib.MouseDown, AddressOf tsiToolbarItem_MouseDown
					End If
					ToolStripItems.Add(tsib)
			End Select
		Next
	End Sub

	''' <summary>
	''' The handler is removed again by UnloadViewer when the viewer closes.
	''' </summary>
	Public Sub RegisterViewer(ByVal viewer As ViewerBase)
		AddHandler viewer.UnloadViewer, AddressOf UnloadViewer
	End Sub
	
	''' <summary>
	''' Mono's Invalidate(True) reaches only the direct children, so the panes inside the split
	''' containers are refreshed themselves.
	''' </summary>
	Public Overrides Sub Refresh()
		MyBase.Refresh()
		filLeft.Refresh()
		filRight.Refresh()
	End Sub

	''' <summary>
	''' Each pane's info is refreshed.
	''' </summary>
	Public Sub RefreshSelectedInfo()
		filLeft.RefreshSelectedInfo()
		filRight.RefreshSelectedInfo()
	End Sub
	Public Sub RefreshDriveInfo()
		dviLeft.Drive = MyVFS.GetPathRoot(filLeft.Path)
		dviRight.Drive = MyVFS.GetPathRoot(filRight.Path)
	End Sub
	''' <summary>
	''' The sort comes from FileList/SortType by name; a name not listed leaves stype at zero. With
	''' SaveSort on, the per-side session values override config, and the sort type is stored as an
	''' integer.
	''' </summary>
	Private Sub InitFileListBox(ByVal fil As FileListBox)
		fil.InitControl()
		MyScript.InitColumn(fil, False)

		Dim stype As FileItemsSortType
		Select Case MyConfig("FileList/SortType").Value
			Case "FileName"
				stype = FileItemsSortType.FileName
			Case "FileExtension"
				stype = FileItemsSortType.FileExtension
			Case "Length"
				stype = FileItemsSortType.Length
			Case "CreateTime"
				stype = FileItemsSortType.CreateTime
			Case "LastWriteTime"
				stype = FileItemsSortType.LastWriteTime
			Case "Attribute"
				stype = FileItemsSortType.Attribute
		End Select

		Dim sreverse As Boolean = False
		sreverse = MyConfig("FileList/SortReverse").Value

		If MyConfig("Session/SaveSort").Value = True Then
			If fil Is filLeft Then
				stype = PluginApp.Session.GetInteger("Filer", "SortLeft.Type", stype)
				sreverse = PluginApp.Session.GetBool("Filer", "SortLeft.Reverse", sreverse)
			Else
				stype = PluginApp.Session.GetInteger("Filer", "SortRight.Type", stype)
				sreverse = PluginApp.Session.GetBool("Filer", "SortRight.Reverse", sreverse)
			End If
		End If
		fil.SortType = stype
		fil.SortReverse = sreverse

	End Sub

	''' <summary>
	''' Builds the menu bar from the visible config menus. ShellMenuItem entries appear only in
	''' ShowMenu popups. Separators that follow one another are not added, though they still get the
	''' click handler.
	''' </summary>
	Private Sub CreateMenu()
		MenuItems.Clear()
		Dim mmnuroot As Config

		For Each mmnuroot In MyConfig("Menus").Items
			If mmnuroot("Visible").Value <> True Then Continue For
			Dim mmnui As New ToolStripMenuItem
			mmnui.Text = CStr(mmnuroot("Name").Value)
			Dim EmptySeparator As Boolean = False
			For Each mmnu As Config In mmnuroot("MenuItems").Items
				If mmnu("Command").Value <> "ShellMenuItem" Then
					Dim tsi As ToolStripItem = CreateMenuItem(CStr(mmnu("Name").Value), CStr(mmnu("Command").Value))
					If TypeOf tsi Is ToolStripSeparator Then
						If Not EmptySeparator Then mmnui.DropDownItems.Add(tsi)
						EmptySeparator = True
					Else
						mmnui.DropDownItems.Add(tsi)
						EmptySeparator = False
					End If
					AddHandler tsi.Click, AddressOf mniMenuItem_Click
				End If
			Next
			MenuItems.Add(mmnui)
		Next
	End Sub

	''' <summary>
	''' Returns True when a binding exists for the key, even if none of its commands matched, and
	''' also after an error. Returns False only when there is no binding, so ProcessCmdKey then
	''' passes the key to the base class.
	''' </summary>
	Private Function ExecuteKeyBinds(ByVal keycode As Keys, ByVal shift As Boolean, ByVal control As Boolean, ByVal alt As Boolean) As Boolean
		'キーバインドチェック
		Try
			Dim key As KeyBind = MyKeyBinds.Find(keycode, shift, control, alt)
			If Not key Is Nothing Then
				' The current file's full name lets a binding pick a command by file. Directories,
				' no item and log mode all use the empty string.
				Dim path As String = ""
				If Not Current.CurrentItem Is Nothing AndAlso Not Current.CurrentItem.IsDirectory Then
					path = Current.CurrentItem.FullName
				End If
				Dim kc As KeyBindCommand
				If Not LogMode Then
					kc = key.Find(path)
				Else
					kc = key.Find(String.Empty)
				End If
				If Not kc Is Nothing Then
					' The modifiers are exposed to the script only while it runs, and the Finally
					' block clears them again.
					MyScript.Key = keycode
					MyScript.Shift = shift
					MyScript.Control = control
					MyScript.Alt = alt
					MyScript.ExecuteCommand(kc.Invoker)
					' After Enter, the cursor moves down only if DownAfterOpen is set, the command
					' did not move it, and no script is running.
					If keycode = Keys.Enter And Not MyScript.CursorMoved And Not MyScript.ExecutingScript And _DownAfterOpen Then
						MyScript.CursorDown(False)
						_Current.Refresh()
					End If
				End If
				Return True
			End If
			Return False
		Catch ex1 As PluginCancelException
		Catch ex2 As PluginException
			PluginMessage.Show(ex2.Message, MessageStyle.Error, "", Nothing)
		Catch ex3 As Exception
			PluginMessage.Show(ex3.Message, MessageStyle.Error, "", Nothing)
		Finally
			MyScript.Key = Keys.None
			MyScript.Shift = False
			MyScript.Control = False
			MyScript.Alt = False
		End Try
		Return True
	End Function

	''' <summary>
	''' Either a "-" name or the "Separator" command makes a separator.
	''' </summary>
	Private Function CreateMenuItem(ByVal text As String, ByVal command As String) As ToolStripItem
		If text <> "-" And command <> "Separator" Then
			Dim mnii As New ToolStripMenuItem
			mnii.Text = text
			mnii.Tag = command
			Return mnii
		Else
			Dim tssp As New ToolStripSeparator
			Return tssp
		End If
	End Function

	''' <summary>
	''' Unhooks itself, then, if configured, selects the item the viewer was showing. If several
	''' items share that full name the last wins; if none does, the selection is unchanged.
	''' </summary>
	Private Sub UnloadViewer(ByVal sender As Object, ByVal e As EventArgs)
		Dim viewerwindow As ViewerBase = DirectCast(sender, ViewerBase)
		RemoveHandler viewerwindow.UnloadViewer, AddressOf UnloadViewer

		If MyConfig("Cursor/SelectAfterExitViewer").Value = True Then
			Dim index As Integer = 0
			For Each fobj As FileItem In Current.Items
				If fobj.FullName = viewerwindow.SelectedItem.FullName Then
					Current.SelectedIndex = index
				End If
				index += 1
			Next
		End If
	End Sub

End Class
