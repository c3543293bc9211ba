' Exposes the script-facing operations of a two-pane file manager: navigation, marking, file
' operations, archives, viewers, editors, column layout and help generation. These operations act
' mainly on the active file list (Current) or the other pane (Opposite) of the Filer held in
' _Filer. ExecuteCommand is the central entry point: it resets _RequestReload and _CursorMoved,
' then either invokes a bound method or runs the text as script, and afterwards refreshes the
' Filer and reloads both panes if the command set _RequestReload. Path and command arguments pass
' through Macro, which expands environment variables and angle-bracket macros from the marks, the
' cursor item and the hand-off fields _ReplacePath, _Line and _No. Bulk operations on the marked
' items run as background jobs registered in MyThreads, while calls given explicit paths run
' synchronously through MyVFS. Dialog methods throw PluginCancelException when the user backs out,
' and failures surface as PluginException.
Imports Records.RecordsLib
Imports System.IO
Imports System.Reflection
Imports Records.RecordsLib.APIIO
Imports Records.RecordsLib.APIProcess
Imports System.Runtime.InteropServices

''' <summary>
''' フィラースクリプトクラス
''' </summary>
''' <remarks></remarks>
Public Class FilerScript

#Region "フィールド"

  Private _SavePath As String = ""

#End Region

#Region "プロパティ"

  ''' <summary>
  ''' キー情報を設定または取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property Key() As Keys

  ''' <summary>
  ''' SHIFTキー情報のを設定または取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property Shift() As Boolean

  ''' <summary>
  ''' CTRLキー情報のを設定または取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property Control() As Boolean

  ''' <summary>
  ''' ALTキー情報のを設定または取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property Alt() As Boolean

  ''' <summary>
  ''' スクリプトを実行しているかどうかを設定または取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property ExecutingScript() As Boolean


  ''' <summary>
  ''' フィラーを設定または取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property Filer() As Filer
    Get
      ' The backing field _Filer is declared near the end of the class. Current, Opposite, Log and
      ' the other pane accessors dereference it, so a Filer must be assigned before any command
      ' runs.
      Return _Filer
    End Get
    Set(ByVal value As Filer)
      _Filer = value
    End Set
  End Property

  ''' <summary>
  ''' アクティブなウィンドウを取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Current() As FileListBox
    Get
      ' Resolved through the Filer on every read rather than cached, so it follows whichever pane
      ' currently has focus. Opposite below works the same way.
      Return _Filer.Current
    End Get
  End Property

  ''' <summary>
  ''' 反対ウィンドウを取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Opposite() As FileListBox
    Get
      Return _Filer.Opposite
    End Get
  End Property

  ''' <summary>
  ''' 現在のディレクトリを取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property CurrentDirectory() As String
    Get
      Return Current.Path
    End Get
  End Property

  ''' <summary>
  ''' 反対側のディレクトリを取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property OppositeDirectory() As String
    Get
      Return Opposite.Path
    End Get
  End Property

  ''' <summary>
  ''' ログを取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Log() As Log
    Get
      Return _Filer.Log
    End Get
  End Property

  ''' <summary>
  ''' アクティブなウィンドウのアイテム一覧を取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Items() As Collection
    Get
      ' Builds a new VB Collection on every read, so a script gets a 1-based snapshot of the
      ' current list's membership. Adding or removing list items later does not change a
      ' collection that was already returned.
      Dim list As New Collection

      For Each item As FileItem In Current.Items
        list.Add(item)
      Next

      Return list
    End Get
  End Property

  ''' <summary>
  ''' アクティブなウィンドウの選択されたアイテムを取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property SelectedItem() As FileItem
    Get
      Return Current.SelectedItem
    End Get
  End Property

  ''' <summary>
  ''' アクティブなウィンドウの選択されたアイテムの一覧を取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property SelectedItems() As Collection
    Get
      ' Uses the same snapshot approach as Items, limited to the marked items of the current list.
      Dim items As New Collection

      For Each item As FileItem In Current.SelectedItems
        items.Add(item)
      Next

      Return items
    End Get
  End Property

  ''' <summary>
  ''' Non-Nothing only while ExecuteShortCut runs a bound command. During that time CurrentItem
  ''' returns this shortcut target instead of the cursor item, and CreateViewer opens just this one
  ''' item.
  ''' </summary>
  Private _ShortCutItem As FileItem = Nothing

  ''' <summary>
  ''' アクティブなウィンドウのカレントのアイテムを取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property CurrentItem() As FileItem
    Get
      If _ShortCutItem IsNot Nothing Then
        Return _ShortCutItem
      End If
      Return Current.CurrentItem
    End Get
  End Property

  ''' <summary>
  ''' 現在選択されているドライブ名を取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property CurrentDrive() As String
    Get
      ' Returns an empty string rather than Nothing when the current list has no drive item, so
      ' callers can compare the result directly.
      Dim di As DriveItem
      di = Current.CurrentDriveItem
      If di IsNot Nothing Then
        Return di.Name
      End If
      Return ""
    End Get
  End Property


  ''' <summary>
  ''' 現在のウィンドウが仮想ディレクトリかどうかを取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property IsVirtual() As Boolean
    Get
      Return Current.IsVirtual
    End Get
  End Property

  ''' <summary>
  ''' 現在のウィンドウが検索結果かを取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property IsFindResult() As Boolean
    Get
      Return Current.IsFindResult
    End Get
  End Property

  ''' <summary>
  ''' 選択されているかどうかを取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property IsSelected() As Boolean
    Get
      ' True only when the list reports a SelectedItem and that item also carries its Selected
      ' flag; if either check fails the result is False.
      If SelectedItem IsNot Nothing Then
        If SelectedItem.Selected Then
          Return True
        End If
      End If
      Return False
    End Get
  End Property

  ''' <summary>
  ''' アプリケーションのバージョンを取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Version() As String
    Get
      Return PluginApp.Version
    End Get
  End Property

  ''' <summary>
  ''' ステータスバーに表示されているテキストを設定または取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property StatusText() As String
    Get
      Return Filer.stsLabel.Text
    End Get
    Set(ByVal value As String)
      Filer.stsLabel.Text = value
    End Set
  End Property

  Private _Command As String

  ''' <summary>
  ''' 実行する命令を取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Command() As String
    Get
      ' Set by ExecuteCommand before the ExecuteCommand event fires, so an event script can read
      ' which command is about to run.
      Return _Command
    End Get
  End Property

  ''' <summary>
  ''' Xpath形式で設定情報を取得します.
  ''' </summary>
  ''' <param name="xpath"></param>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Default ReadOnly Property ConfigItem(ByVal xpath As String) As String
    Get
      ' Marked Default, so callers can index the script object directly with a configuration path
      ' such as "FileList/SortType". The stored value is returned as text through ToString.
      Return MyConfig.Item(xpath).Value.ToString
    End Get
  End Property

  ''' <summary>
  ''' 現在左側のウィンドウが選択されているかどうかを取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property IsLeft() As Boolean
    Get
      ' Compares object identity with the Filer's left list, so the result reflects which pane
      ' Current points to at the moment of the call.
      If Current Is Filer.filLeft Then Return True
      Return False
    End Get
  End Property

  ''' <summary>
  ''' 現在右側のウィンドウが選択されているかどうかを取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property IsRight() As Boolean
    Get
      If Current Is Filer.filRight Then Return True
      Return False
    End Get
  End Property


  ''' <summary>
  ''' ExecuteCommand clears this flag before each command, and the navigation and directory-change
  ''' methods set it. After a command it therefore tells whether the cursor position may have
  ''' changed.
  ''' </summary>
  Private _CursorMoved As Boolean

  ''' <summary>
  ''' カーソル移動があったかどうかを設定または取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property CursorMoved() As Boolean
    Get
      Return _CursorMoved
    End Get
    Set(ByVal value As Boolean)
      _CursorMoved = value
    End Set
  End Property

  ''' <summary>
  ''' カーソルのインデックスを設定または取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property CursorIndex() As Integer
    Get
      Return Current.SelectedIndex
    End Get
    Set(ByVal value As Integer)
      ' Writing the index through this property also sets CursorMoved, which assigning
      ' Current.SelectedIndex directly does not do.
      Current.SelectedIndex = value
      CursorMoved = True
    End Set
  End Property

  ''' <summary>
  ''' ExecuteCommand resets this flag at the start of each command. Methods that change files on
  ''' disk set it, and ExecuteCommand then calls Reload(True) once after the command finishes.
  ''' </summary>
  Private _RequestReload As Boolean

  ''' <summary>
  ''' 再読み込み要求を設定または取得します.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property RequestReload() As Boolean
    Get
      Return _RequestReload
    End Get
    Set(ByVal value As Boolean)
      _RequestReload = value
    End Set
  End Property

#End Region

#Region "カーソル移動"

  ''' <summary>
  ''' カーソルを一つ上に移動します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function CursorUp(Optional ByVal [select] As Boolean = False) As Boolean
    ' The six cursor methods share one pattern: remember the old index, move, update the range
    ' anchor, then report whether the index really changed. Only a real move raises the CursorMove
    ' event and sets _CursorMoved.
    Dim befroe As Integer

    With Filer
      befroe = Current.SelectedIndex
      Current.SelectedIndex -= 1

      ' With select, every mark is cleared and SelectFiles is called with the anchor and the new
      ' index, so the marked range is recomputed from the anchor on each step. For example, anchor
      ' 2 with the cursor moving from 4 to 3 calls SelectFiles(2, 3).
      If [select] Then
        Current.ClearAll()
        Current.SelectFiles(Current.SelectStart, Current.SelectedIndex)
      Else
        ' Without select the anchor follows the cursor, so a later range move starts from here.
        Current.SelectStart = Current.SelectedIndex
      End If

      ' The anchor update above runs even when the index did not change. In that case the method
      ' returns False without raising CursorMove.
      If befroe = Current.SelectedIndex Then Return False

      ' The CursorMove event script is skipped when the cursor lands on the parent-directory
      ' entry.
      If CurrentItem IsNot Nothing Then
        If Not CurrentItem.IsParent Then
          MyScript.CallEvent("CursorMove")
        End If
      End If
    End With

    _CursorMoved = True
    Return True
  End Function

  ''' <summary>
  ''' カーソルを一つ下に移動します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function CursorDown(Optional ByVal [select] As Boolean = False) As Boolean
    ' Same steps as CursorUp, with the index increased by one.
    Dim befroe As Integer

    With Filer
      befroe = Current.SelectedIndex
      Current.SelectedIndex += 1

      If [select] Then
        Current.ClearAll()
        Current.SelectFiles(Current.SelectStart, Current.SelectedIndex)
      Else
        Current.SelectStart = Current.SelectedIndex
      End If

      If befroe = Current.SelectedIndex Then Return False

      If CurrentItem IsNot Nothing Then
        If Not CurrentItem.IsParent Then
          MyScript.CallEvent("CursorMove")
        End If
      End If
    End With

    _CursorMoved = True
    Return True

  End Function

  ''' <summary>
  ''' カーソルをページ前に移動します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function CursorPageUp(Optional ByVal [select] As Boolean = False) As Boolean
    ' Same steps as CursorUp, moving back by one page.
    Dim befroe As Integer
    Dim page As Integer

    With Filer
      befroe = Current.SelectedIndex
      ' A page is ScrollHeight - 1 rows, with a minimum of 1. ScrollHeight 20 moves 19 rows;
      ' ScrollHeight 1 or 0 moves 1 row.
      page = Current.ScrollHeight - 1
      If page < 1 Then page = 1

      Current.SelectedIndex -= page

      If [select] Then
        Current.ClearAll()
        Current.SelectFiles(Current.SelectStart, Current.SelectedIndex)
      Else
        Current.SelectStart = Current.SelectedIndex
      End If

      If befroe = Current.SelectedIndex Then Return False

      If CurrentItem IsNot Nothing Then
        If Not CurrentItem.IsParent Then
          MyScript.CallEvent("CursorMove")
        End If
      End If
    End With

    _CursorMoved = True
    Return True

  End Function

  ''' <summary>
  ''' カーソルをページ後ろに移動します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function CursorPageDown(Optional ByVal [select] As Boolean = False) As Boolean
    ' Mirror of CursorPageUp that adds the page size instead of subtracting it.
    Dim befroe As Integer
    Dim page As Integer

    With Filer
      befroe = Current.SelectedIndex
      page = Current.ScrollHeight - 1
      If page < 1 Then page = 1

      Current.SelectedIndex += page

      If [select] Then
        Current.ClearAll()
        Current.SelectFiles(Current.SelectStart, Current.SelectedIndex)
      Else
        Current.SelectStart = Current.SelectedIndex
      End If

      If befroe = Current.SelectedIndex Then Return False

      If CurrentItem IsNot Nothing Then
        If Not CurrentItem.IsParent Then
          MyScript.CallEvent("CursorMove")
        End If
      End If
    End With

    _CursorMoved = True
    Return True

  End Function

  ''' <summary>
  ''' カーソルをトップに移動します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function CursorTop(Optional ByVal [select] As Boolean = False) As Boolean
    ' Jumps to index 0 and returns False when the cursor was already there.
    Dim befroe As Integer

    With Filer
      befroe = Current.SelectedIndex
      Current.SelectedIndex = 0

      If [select] Then
        Current.ClearAll()
        Current.SelectFiles(Current.SelectStart, Current.SelectedIndex)
      Else
        Current.SelectStart = Current.SelectedIndex
      End If

      If befroe = Current.SelectedIndex Then Return False

      If CurrentItem IsNot Nothing Then
        If Not CurrentItem.IsParent Then
          MyScript.CallEvent("CursorMove")
        End If
      End If
    End With

    _CursorMoved = True
    Return True

  End Function

  ''' <summary>
  ''' カーソルを最後のアイテムに移動します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function CursorEnd(Optional ByVal [select] As Boolean = False) As Boolean
    Dim befroe As Integer

    With Filer
      befroe = Current.SelectedIndex
      ' Count - 1 is the last index; for an empty list this assigns -1.
      Current.SelectedIndex = Current.Items.Count - 1

      If [select] Then
        Current.ClearAll()
        Current.SelectFiles(Current.SelectStart, Current.SelectedIndex)
      Else
        Current.SelectStart = Current.SelectedIndex
      End If

      If befroe = Current.SelectedIndex Then Return False

      If CurrentItem IsNot Nothing Then
        If Not CurrentItem.IsParent Then
          MyScript.CallEvent("CursorMove")
        End If
      End If
    End With

    _CursorMoved = True
    Return True

  End Function

  ''' <summary>
  ''' 左側のフィル一に移動します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub CursorLeft()
    ' When the left list already has focus, the call climbs to the parent directory if
    ' Cursor/CursorToParent is on, and otherwise does nothing. If the right list has focus, focus
    ' moves to the left list.
    If Me.Filer.Current Is Me.Filer.filLeft Then
      If MyConfig.Item("Cursor/CursorToParent").Value = True Then
        ChangeDirectoryToParent()
      End If
    Else
      Filer.filLeft.Focus()
      ' Points MyVFS at the newly focused list's path, then stores the name of Current's cursor
      ' item in that drive's DriveItem.CurrentFile. ChangeDrive reads this name back to place the
      ' cursor. With no cursor item an empty name is stored.
      MyVFS.ChangeDirectory(Filer.filLeft.Path)
      Dim di As DriveItem
      di = MyVFS.CurrentDriveItem
      If Not di Is Nothing Then
        If Not Me.CurrentItem Is Nothing Then
          di.CurrentFile = Me.CurrentItem.FileName
        Else
          di.CurrentFile = ""
        End If
      End If
    End If
    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' 右側のフィルレに移動します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub CursorRight()
    ' Mirror of CursorLeft for the right list.
    If Me.Filer.Current Is Me.Filer.filRight Then
      If MyConfig.Item("Cursor/CursorToParent").Value = True Then
        ChangeDirectoryToParent()
      End If
    Else
      Filer.filRight.Focus()
      MyVFS.ChangeDirectory(Filer.filRight.Path)
      Dim di As DriveItem
      di = MyVFS.CurrentDriveItem
      If Not di Is Nothing Then
        If Not Me.CurrentItem Is Nothing Then
          di.CurrentFile = Me.CurrentItem.FileName
        Else
          di.CurrentFile = ""
        End If
      End If
    End If
    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' 反対側に移動します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub CursorOpposite()
    ' Focuses the other list, then points MyVFS at Current.Path, which is read after the focus
    ' change.
    Opposite.Focus()
    MyVFS.ChangeDirectory(Current.Path)
    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' インクリメンタルサーチを行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function IncrementalSearchDialog() As Boolean
    Dim x As Integer = 0
    Dim center As Integer

    ' Horizontal center of the main form in pixels. For a form at Left 100 with Width 1000 this is
    ' CInt(100 + 500) = 600.
    center = CInt(PluginApp.Form.Left + PluginApp.Form.Width / 2)

    ' With the left list active, the dialog starts at the center. Otherwise it starts 432 pixels
    ' to the left of the center, so 600 becomes 168 in the example above.
    If Filer.filLeft Is Current Then
      x = center
    Else
      x = center - 400 - 32
    End If

    ' The dialog calls back into TextChange with a MessageResult and into SelectItem when an item
    ' is chosen. The Other/IncrementalSearchFromTop setting is passed along, and the callbacks
    ' receive it as the top flag that chooses prefix matching over substring matching.
    PluginMessage.IncrementalSearch( _
      "ファイル名", _
        AddressOf IncrementalSearchDialog_SelectItem, _
        AddressOf IncrementalSearchDialog_TextChange, _
        "インクリメンタルサーチ", _
        x, _
        MyConfig.Item("Other/IncrementalSearchFromTop").Value, _
        Nothing _
      )
    Return True
  End Function

  Private Sub IncrementalSearchDialog_SelectItem(ByVal value As String, ByVal top As Boolean)
    ' Toggles the mark on the cursor item, then jumps to the next match below it by reusing the Up
    ' branch of TextChange. Repeated confirms therefore mark matches one after another.
    Current.ReverseFile()
    IncrementalSearchDialog_TextChange(value, top, MessageResult.Up)
    Current.Refresh()
  End Sub

  Private Sub IncrementalSearchDialog_TextChange(ByVal value As String, ByVal top As Boolean, ByVal result As MessageResult)
    Dim i As Integer = 0
    ' Matching ignores case because both the typed text and each file name are uppercased.
    value = value.ToUpper
    ' None searches from the top of the list, Up from the row after the cursor downward, and Down
    ' from the row before the cursor upward. None of these branches wraps around the end of the
    ' list.
    Select Case result
      Case MessageResult.None
        For i = 0 To Current.Items.Count - 1
          Dim item As FileItem = Current.Items.Item(i)
          Dim name As String = item.FileName.ToUpper()
          ' In VB, And binds tighter than Or, so this condition reads (top And prefix match) Or
          ' (Not top And substring match). With top True, "REA" matches "README.TXT" but not
          ' "BREAD.TXT"; with top False it matches both.
          If top And name.StartsWith(value) Or _
            Not top And name.IndexOf(value) >= 0 Then
            ' The anchor moves with the cursor, so a later range selection starts from the found
            ' item.
            Current.SelectedIndex = i
            Current.SelectStart = i
            Current.CenterCursor()
            Current.Refresh()
            Exit For
          End If
        Next

      Case MessageResult.Up
        ' With the cursor on row 5 of 10, rows 6 to 9 are examined in order and the first match
        ' wins.
        For i = Current.SelectedIndex + 1 To Current.Items.Count - 1
          Dim name As String = Current.Items.Item(i).FileName.ToUpper()
          If top And name.StartsWith(value) Or _
            Not top And name.IndexOf(value) >= 0 Then
            Current.SelectedIndex = i
            Current.SelectStart = i
            Current.CenterCursor()
            Current.Refresh()
            Exit For
          End If
        Next

      Case MessageResult.Down
        ' Walks from the row above the cursor back to row 0.
        For i = Current.SelectedIndex - 1 To 0 Step -1
          Dim name As String = Current.Items.Item(i).FileName.ToUpper()
          If top And name.StartsWith(value) Or _
            Not top And name.IndexOf(value) >= 0 Then
            Current.SelectedIndex = i
            Current.SelectStart = i
            Current.CenterCursor()
            Current.Refresh()
            Exit For
          End If
        Next
    End Select
  End Sub
  ''' <summary>
  ''' インクリメンタルサーチを行います.
  ''' </summary>
  ''' <param name="name"></param>
  ''' <remarks></remarks>
  Public Sub IncrementalSearch(ByVal name As String)
    ' Matches by prefix only and ignores case. Unlike the dialog search, it wraps around the end
    ' of the list.
    name = name.ToUpper()

    ' The search starts one row past the cursor and wraps to 0 at the end; reaching the cursor
    ' again ends the loop, so the cursor item itself is never tested. With 5 items and the cursor
    ' on 3, rows 4, 0, 1 and 2 are checked.
    Dim i As Integer = Current.SelectedIndex + 1

    Do
      If i >= Current.Items.Count Then i = 0
      If i = Current.SelectedIndex Then Exit Do

      Dim item As FileItem = Current.Items.Item(i)
      Dim itemname As String = item.FileName.ToUpper()

      If itemname.StartsWith(name) Then
        Current.SelectedIndex = i
        Current.SelectStart = i
        Current.CenterCursor()
        Exit Do
      End If
      i += 1
    Loop

  End Sub

#End Region

#Region "ファイル選択"

  ''' <summary>
  ''' ファイルを選択します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub SelectFile()
    ' Marks the cursor item. With Cursor/DownAfterSelect on, it then advances one row by setting
    ' SelectedIndex directly, which raises no CursorMove event and does not set CursorMoved.
    With Filer
      Current.SelectFile()
      If MyConfig.Item("Cursor/DownAfterSelect").Value = True Then
        Current.SelectedIndex += 1
      End If
    End With
  End Sub

  ''' <summary>
  ''' ファイルの選択を反転します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ReverseFile()
    ' Same as SelectFile, except that the mark on the cursor item is toggled.
    With Filer
      Current.ReverseFile()
      If MyConfig.Item("Cursor/DownAfterSelect").Value = True Then
        Current.SelectedIndex += 1
      End If
    End With
  End Sub

  ''' <summary>
  ''' アイテムを全て選択します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub SelectAll()
    With Filer
      ' SelectAllFile passes True to the same call. After every bulk mark change in this region
      ' the anchor is reset to the cursor, so the next range selection starts there.
      Current.SelectAll(False)
      Current.SelectStart = Current.SelectedIndex
    End With
  End Sub

  ''' <summary>
  ''' アイテムの選択を全て反転します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ReverseAll()
    With Filer
      Current.ReverseAll(False)
      Current.SelectStart = Current.SelectedIndex
    End With
  End Sub

  ''' <summary>
  ''' ファイルのみ選択します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub SelectAllFile()
    With Filer
      Current.SelectAll(True)
      Current.SelectStart = Current.SelectedIndex
    End With
  End Sub

  ''' <summary>
  ''' ファイルのみ選択を反転します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ReverseAllFile()
    With Filer
      With Filer
        Current.ReverseAll(True)
        Current.SelectStart = Current.SelectedIndex
      End With
    End With
  End Sub

  ''' <summary>
  ''' 全て選択されていた状態を解除します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ClearAll()
    With Filer
      Current.ClearAll()
      Current.SelectStart = Current.SelectedIndex
    End With
  End Sub

  ''' <summary>
  ''' マスクで指定されたファイルを選択します.
  ''' </summary>
  ''' <param name="mask"></param>
  ''' <remarks></remarks>
  Public Function SelectMask(ByVal mask As String) As Boolean
    ' The mask is split on commas without trimming, so "*.txt, *.log" yields a second pattern that
    ' begins with a space.
    Dim mask_array() As String = mask.Split(",")
    Dim i As Integer
    Dim path As String
    Dim matchPath As Boolean = False
    ' Existing marks are cleared first, so afterwards exactly the matching items are marked.
    ClearAll()
    For Each item As FileItem In Current.Items
      For i = 0 To mask_array.Length - 1
        path = item.FileName.ToUpper()
        ' Uses VB Like on uppercased text: "Readme.Txt" becomes "README.TXT" and matches "*.txt",
        ' which is uppercased to "*.TXT". An item is marked by its first matching pattern and the
        ' remaining patterns are skipped.
        If path Like mask_array(i).ToUpper() Then
          item.Selected = True
          matchPath = True
          Exit For
        End If
      Next
    Next
    Current.SelectStart = Current.SelectedIndex
    ' True when at least one item was marked; DeleteMask uses this to decide whether to delete
    ' anything.
    Return matchPath
  End Function

#End Region

#Region "ファイル比較"

  Public Function CompareDialog() As Boolean
    Dim items As New List(Of Windows.Forms.ListViewItem)
    Dim selected As Windows.Forms.ListViewItem
    Dim item1, item2, item3, item4, item5, item6 As Windows.Forms.ListViewItem
    ' The Tag values 1 to 6 are the type codes that Compare switches on, in the order the rows are
    ' listed.
    item1 = New Windows.Forms.ListViewItem("名前一致のみ")
    item2 = New Windows.Forms.ListViewItem("日付が一致")
    item3 = New Windows.Forms.ListViewItem("日付が不一致")
    item4 = New Windows.Forms.ListViewItem("サイズが一致")
    item5 = New Windows.Forms.ListViewItem("サイズが不一致")
    item6 = New Windows.Forms.ListViewItem("存在しないファイル")
    item1.Tag = 1
    item2.Tag = 2
    item3.Tag = 3
    item4.Tag = 4
    item5.Tag = 5
    item6.Tag = 6
    items.Add(item1)
    items.Add(item2)
    items.Add(item3)
    items.Add(item4)
    items.Add(item5)
    items.Add(item6)

    ' Selector returns Nothing when the user cancels, which leads to the PluginCancelException
    ' below.
    selected = PluginMessage.Selector("同名ファイル選択", _
                                      "選択方法,400", _
                                      items, "同名ファイル選択")
    If selected IsNot Nothing Then
      Compare(selected.Tag)
      Return True
    End If
    Throw New PluginCancelException()
  End Function
  ''' <summary>
  ''' Marks items in the current list by comparing each one with the other list by file name,
  ''' ignoring case; parent entries are never marked. For each item only the first entry with the
  ''' same name in the other list is compared.
  ''' </summary>
  Public Sub Compare(ByVal type As Integer)
    ClearAll()
    For Each item As FileItem In Current.Items
      If Not item.IsParent Then
        Dim path As String = item.FileName.ToUpper
        Dim match As Boolean = False
        For Each itemopo As FileItem In Opposite.Items
          Dim pathop As String = itemopo.FileName.ToUpper
          If path = pathop Then
            Select Case type
              Case 1
                item.Selected = True
              Case 2
                ' Type 2 marks the item when CompareFileTime returns 0 for the two last-write
                ' times. Type 3 marks it for any other result. Types 4 and 5 do the same with
                ' Length.
                If MyVFS.CompareFileTime(item.LastWriteTime, itemopo.LastWriteTime) = 0 Then
                  item.Selected = True
                End If
              Case 3
                If MyVFS.CompareFileTime(item.LastWriteTime, itemopo.LastWriteTime) <> 0 Then
                  item.Selected = True
                End If
              Case 4
                If item.Length = itemopo.Length Then
                  item.Selected = True
                End If
              Case 5
                If item.Length <> itemopo.Length Then
                  item.Selected = True
                End If
              Case 6
                ' Type 6 only records that a same-named file exists. After the loop, the item is
                ' marked when no such file was found, so this type selects files missing from the
                ' other pane.
                match = True
            End Select
            Exit For
          End If
        Next
        If type = 6 And Not match Then
          item.Selected = True
        End If
      End If
    Next
  End Sub
#End Region

#Region "ファイル名パス操作"

  ''' <summary>
  ''' ディレクトリを変更します.
  ''' </summary>
  ''' <param name="path"></param>
  ''' <remarks></remarks>
  Public Sub ChangeDirectory(ByVal path As String)
    ' The argument is macro-expanded and ChompQ is applied before the existence check.
    path = ChompQ(Macro(path))

    With Filer
      Try
        ' A missing directory is raised as a plain Exception so it goes through the same catch,
        ' log entry and PluginException as any other failure.
        If Not MyVFS.ExistsDirectory(path) Then
          Throw New Exception(GetMessage("NotExistsDirectory").Text)
        End If

        Current.ChangeDirectory(path)
        ' The ChangeDirectory event runs after the list has changed. The history entry then
        ' records MyVFS.CurrentDirectory as it stands after that event script.
        MyScript.CallEvent("ChangeDirectory")
        MyPathHistory.Add(MyVFS.CurrentDirectory)
        AutoAdjustColumn(.Current)

      Catch ex As Exception
        ' Every failure, including those raised by Current.ChangeDirectory, is logged and rethrown
        ' as a PluginException that carries the ChangeDirectoryError message.
        Dim msg As PluginMessageItem
        msg = GetMessage("ChangeDirectoryError", ex.Message)
        log.Error(msg.Text)
        Throw New PluginException(msg)
      End Try
    End With

    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' 反対方のディレクトリを変更します.
  ''' </summary>
  ''' <param name="path"></param>
  ''' <remarks></remarks>
  Public Sub ChangeOppositeDirectory(ByVal path As String)
    ' Same flow as ChangeDirectory but for the other list: no ChangeDirectory event is raised, and
    ' the history records Opposite.Path.
    path = ChompQ(Macro(path))

    With Filer
      Try
        If Not MyVFS.ExistsDirectory(path) Then
          Throw New Exception(GetMessage("NotExistsDirectory").Text)
        End If

        Opposite.ChangeDirectory(path)
        MyPathHistory.Add(Opposite.Path)
        AutoAdjustColumn(.Opposite)

      Catch ex As Exception
        Dim msg As PluginMessageItem
        msg = GetMessage("ChangeDirectoryError", ex.Message)
        log.Error(msg.Text)
        Throw New PluginException(msg)

      Finally

      End Try
    End With

    _CursorMoved = True
  End Sub
  ''' <summary>
  ''' ドライブ名で指定されたドライブしてドライブを変更します.
  ''' </summary>
  ''' <param name="drive"></param>
  ''' <remarks></remarks>
  Public Sub ChangeDrive(ByVal drive As String)
    ' Only the drive part reported by PathValidator reaches MyVFS.ChangeDrive. The directory comes
    ' from the drive item's remembered path.
    Dim pv As New PathValidator(ChompQ(Macro(drive)))
    Dim name As String
    Dim item As DriveItem

    ' The drive list is refreshed before switching, so a drive that appeared since the last
    ' refresh can be chosen.
    MyVFS.DriveItems.Refresh()

    With Filer
      Try
        MyVFS.ChangeDrive(pv.Drive)

        item = MyVFS.CurrentDriveItem
        ' The drive item remembers its last path and cursor file (CursorLeft and CursorRight store
        ' the file name). Both are restored here, and the cursor is centered.
        name = item.CurrentFile

        Current.Path = item.CurrentPath
        Current.SetCursorPosition(name)
        Current.CenterCursor()

        MyScript.CallEvent("ChangeDirectory")
        MyPathHistory.Add(MyVFS.CurrentDirectory)
      Catch ex As Exception
        Dim msg As PluginMessageItem
        msg = GetMessage("ChangeDriveError", ex.Message)
        log.Error(msg.Text)
        Throw New PluginException(msg)
      End Try
    End With

    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' 親ディレクトリを変更します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ChangeDirectoryToParent()
    With Filer
      Try
        ' A find-result list has no real parent. ChangeDirectory(Current.Path) instead reloads its
        ' base path as an ordinary listing.
        If Not Current.IsFindResult Then
          Current.ChangeDirectoryToParent()
          MyScript.CallEvent("ChangeDirectory")
          MyPathHistory.Add(MyVFS.CurrentDirectory)
          AutoAdjustColumn(.Current)
        Else
          ChangeDirectory(Current.Path)
        End If
      Catch ex As PluginException
        ' A PluginException from a nested call already carries its message, so it is rethrown
        ' unchanged rather than wrapped a second time.
        Throw ex
      Catch ex As Exception
        Dim msg As PluginMessageItem
        msg = GetMessage("ChangeDirectoryError", ex.Message)
        log.Error(msg.Text)
        Throw New PluginException(msg)
      End Try
    End With

    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' 反対側の親ディレクトリを変更します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ChangeOppositeDirectoryToParent()
    With Filer
      Try
        If Not Opposite.IsFindResult Then
          Opposite.ChangeDirectoryToParent()
          MyPathHistory.Add(Opposite.Path)
          AutoAdjustColumn(.Opposite)
        Else
          ChangeOppositeDirectory(Opposite.Path)
        End If
      Catch ex As PluginException
        Throw ex
      Catch ex As Exception
        Dim msg As PluginMessageItem
        msg = GetMessage("ChangeDirectoryError", ex.Message)
        log.Error(msg.Text)
        Throw New PluginException(msg)
      Finally

      End Try
    End With

    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' ディレクトリのルートに変更します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ChangeDirectoryToRoot()
    With Filer
      Try
        ' Goes through ChangeDirectory, so switching to the root also raises the event, adds a
        ' history entry and adjusts the columns.
        ChangeDirectory(MyVFS.GetPathRoot(Current.Path))
      Catch ex As PluginException
        Throw ex
      Catch ex As Exception
        Dim msg As PluginMessageItem
        msg = GetMessage("ChangeDirectoryError", ex.Message)
        log.Error(msg.Text)
        Throw New PluginException(msg)
      End Try

    End With
    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' 反対側のディレクトリのルートに変更します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ChangeOppsiteDirectoryToRoot()
    With Filer
      Try
        ChangeOppositeDirectory(MyVFS.GetPathRoot(Opposite.Path))
      Catch ex As PluginException
        Throw ex
      Catch ex As Exception
        Dim msg As PluginMessageItem
        msg = GetMessage("ChangeDirectoryError", ex.Message)
        log.Error(msg.Text)
        Throw New PluginException(msg)
      End Try

    End With
    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' 再読込みを行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Reload(Optional ByVal keepselected As Boolean = False)
    With Filer
      Try
        ' Both panes are reloaded, since a command may have changed files shown in either one;
        ' keepselected is handed on to each list's Reload.
        Current.Reload(keepselected)
        Opposite.Reload(keepselected)
        AutoAdjustColumn(.Current)
        AutoAdjustColumn(.Opposite)
      Catch ex As PluginException
        Throw ex
      Catch ex As Exception
        Dim msg As PluginMessageItem
        msg = GetMessage("ChangeDirectoryError", ex.Message)
        log.Error(msg.Text)
        Throw New PluginException(msg)
      End Try
    End With
  End Sub

  ''' <summary>
  ''' 次のドライブに移動します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub NextDrive()
    Dim di As DriveItem
    Dim oi As Integer
    Try
      With Filer
        ' When the current list has no drive item, nothing happens. Otherwise the drive list is
        ' refreshed and the search starts one past the current drive's index, wrapping to 0 and
        ' skipping drives that are not ready. With drives [A (not ready), C, D] and D current, the
        ' index goes 2, 3 wrapped to 0, A skipped, 1, so C is chosen.
        di = Current.CurrentDriveItem
        If Not di Is Nothing Then
          MyVFS.DriveItems.Refresh()
          oi = MyVFS.DriveItems.IndexOf(di)
          Do
            oi += 1
            If oi >= MyVFS.DriveItems.Count Then oi = 0
            If MyVFS.DriveItems(oi).IsReady Then
              Exit Do
            End If
          Loop
          ChangeDrive(MyVFS.DriveItems(oi).Name)
        End If
      End With
    Catch ex As PluginException
      Throw ex
    Catch ex As Exception
      Throw ex
    End Try
    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' 前のドライブに移動します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub PreviousDrive()
    Dim di As DriveItem
    Dim oi As Integer
    Try
      With Filer
        ' Mirror of NextDrive that walks backwards, wrapping from 0 to the last index.
        di = Current.CurrentDriveItem
        If Not di Is Nothing Then
          MyVFS.DriveItems.Refresh()
          oi = MyVFS.DriveItems.IndexOf(di)
          Do
            oi -= 1
            If oi < 0 Then oi = MyVFS.DriveItems.Count - 1
            If MyVFS.DriveItems(oi).IsReady Then
              Exit Do
            End If
          Loop
          ChangeDrive(MyVFS.DriveItems(oi).Name)
        End If
      End With
    Catch ex As PluginException
      Throw ex
    Catch ex As Exception
      Throw ex
    End Try
    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' ディレクトリ履歴をさかのぼります.
  ''' </summary>
  ''' <remarks></remarks>
  Sub HistoryBack()
    ' History navigation is left to the list itself; this method only marks the cursor as moved.
    Current.HistoryBack()
    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' ディレクトリ履歴を戻ります.
  ''' </summary>
  ''' <remarks></remarks>
  Sub HistoryForward()
    Current.HistoryForward()
    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' 反対ききにアクティブディレクトリを設定します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub OppositeDirectoryToCurrent()
    With Filer
      ' With a selected item, the other list goes to the cursor item's own directory, which can
      ' differ from Current.Path in find results. Otherwise it takes the current path.
      If SelectedItem IsNot Nothing Then
        ChangeOppositeDirectory(CurrentItem.DirectoryName)
      Else
        ChangeOppositeDirectory(Current.Path)
      End If
    End With
    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' 現在のディレクトリを反対ウィンドウに設定します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub CurrentDirectoryToOpposite()
    With Filer
      ' Copies the other list's path into the current list and raises ChangeDirectory. No history
      ' entry is added.
      Current.Path = Opposite.Path
      MyScript.CallEvent("ChangeDirectory")
    End With
    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' 現在のウィンドウと反対ウィンドウでパスを入替えます.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub SwapPath()
    Dim path As String

    With Filer
      ' Swaps the two lists' paths through a temporary variable; no event is raised and the
      ' history is not changed.
      path = Current.Path
      Current.Path = Opposite.Path
      Opposite.Path = path
    End With
    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' 履歴一覧を表示してディレクトリを選択します.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function PathHistoryDialog() As String
    Dim items As New List(Of Windows.Forms.ListViewItem)
    Dim selectedItem As Windows.Forms.ListViewItem
    ' The history is listed newest first by walking it from the last index down to 0.
    For i As Integer = MyPathHistory.Count - 1 To 0 Step -1
      Dim h As HistoryItem = MyPathHistory.Item(i)
      items.Add(New Windows.Forms.ListViewItem(h.Value))
    Next
    selectedItem = PluginMessage.Selector("ディレクトリ履歴", _
                                          "履歴,400", _
                                          items, "ディレクトリ履歴")
    ' The chosen text goes through ChangeDirectory, so it is macro-expanded like any typed path.
    If selectedItem IsNot Nothing Then
      ChangeDirectory(selectedItem.Text)
      Return selectedItem.Text
    End If
    Throw New PluginCancelException()
  End Function

  ''' <summary>
  ''' 登録済みのディレクトリを選択します.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function RegisteredPathDialog() As String
    Dim items As New List(Of Windows.Forms.ListViewItem)
    Dim selectedItem As Windows.Forms.ListViewItem

    ' Each row holds the shortcut key, name and path. SubItems(0) is the row text itself, so the
    ' path is in SubItems(2), which is what the selection handler below reads.
    For Each pa As Config In MyConfig.Item("RegisteredPaths").Items
      Dim item As New Windows.Forms.ListViewItem
      item.Text = pa.Item("Shortcut").Value
      item.SubItems.Add(pa.Item("Name").Value)
      item.SubItems.Add(pa.Item("Path").Value)
      items.Add(item)
    Next

    selectedItem = PluginMessage.Selector("登録ディレクトリ", _
                                          ",20,名前,100,場所,350", _
                                          items, "登録ディレクトリ")
    If selectedItem IsNot Nothing Then
      ChangeDirectory(selectedItem.SubItems.Item(2).Text)
      Return selectedItem.SubItems.Item(2).Text
    End If
    Throw New PluginCancelException()
  End Function

  ''' <summary>
  ''' ドライブ一覧を表示してドライブを選択します.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function ChangeDriveDialog() As String
    Dim items As New List(Of Windows.Forms.ListViewItem)
    Dim selectedItem As Windows.Forms.ListViewItem
    Dim free As String
    Dim total As String
    MyVFS.DriveItems.Refresh()
    For Each di As DriveItem In MyVFS.DriveItems
      free = ""
      total = ""
      ' Only a drive that is both of Floppy type and lettered A or B falls to the else branch,
      ' which lists it without querying readiness or space.
      If (di.Letter <> "A" And di.Letter <> "B") Or _
        di.DriveItemType <> DriveItemType.Floppy Then

        ' Free and total sizes are read only for ready drives; other rows keep empty size cells.
        If di.IsReady Then
          free = GetSizeText(di.TotalFreeSpace)
          total = GetSizeText(di.TotalSize)
        End If
        ' "C:\" is listed as "C:"; a mount point such as "/" has no letter and keeps its root.
        items.Add(New Windows.Forms.ListViewItem( _
                  New String() {New PathValidator(di.Name).Drive, _
                                di.VolumeLabel, _
                                di.DriveItemTypeText, _
                                free, _
                                total}))
      Else
        items.Add(New Windows.Forms.ListViewItem( _
                  New String() {ChompSep(di.Name), "", "", "", ""}))
      End If
    Next
    selectedItem = PluginMessage.Selector("ドライブ一覧", _
                                          "ドライブ,50,ボリューム,150,種類,100,-空き容量,80,-合計容量,80", _
                                          items, "ドライブ一覧")
    If selectedItem IsNot Nothing Then
      ChangeDrive(selectedItem.Text)
      Return selectedItem.Text
    End If
    Throw New PluginCancelException()
  End Function

  ''' <summary>
  ''' 設定ダイアログを表示してソートを行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function SortDialog() As Boolean
    Dim sort As New frmSort
    ' The dialog starts from the list's current sort type and direction.
    sort.SortType = Current.SortType
    sort.SortReverse = Current.SortReverse
    If sort.ShowDialog() = DialogResult.OK Then
      ' The cursor item's name is read before sorting and used to restore the cursor afterwards.
      ' With no cursor item nothing is sorted, although CursorMoved is still set.
      If Not CurrentItem Is Nothing Then
        Dim name As String = CurrentItem.FileName
        Current.Sort(sort.SortType, sort.SortReverse)
        Current.SetCursorPosition(name)
      End If
      _CursorMoved = True
      Return True
    End If
    Throw New PluginCancelException()
  End Function

  ''' <summary>
  ''' ソートを行います.
  ''' </summary>
  ''' <param name="sorttype"></param>
  ''' <param name="reverse"></param>
  ''' <remarks></remarks>
  Public Sub Sort(Optional ByVal sorttype As FileItemsSortType = -1, _
                            Optional ByVal reverse As Boolean = False)

    ' Returns immediately when the requested type and direction already match the list's current
    ' sort.
    If Current.SortType = sorttype And Current.SortReverse = reverse Then
      Return
    End If

    ' An explicit type is stored on the list. The default -1 means the type and direction are read
    ' from FileList/SortType and FileList/SortReverse in the configuration.
    If sorttype >= 0 Then
      Current.SortType = sorttype
      Current.SortReverse = reverse
    Else
      Dim type As Object
      type = MyConfig.Item("FileList/SortType").Value

      ' Maps the configured text to the enum value; a value not in this list leaves sorttype at
      ' -1.
      If type = "FileName" Then
        sorttype = FileItemsSortType.FileName
      ElseIf type = "FileExtension" Then
        sorttype = FileItemsSortType.FileExtension
      ElseIf type = "Length" Then
        sorttype = FileItemsSortType.Length
      ElseIf type = "CreateTime" Then
        sorttype = FileItemsSortType.CreateTime
      ElseIf type = "LastWriteTime" Then
        sorttype = FileItemsSortType.LastWriteTime
      ElseIf type = "Attribute" Then
        sorttype = FileItemsSortType.Attribute
      End If

      reverse = MyConfig.Item("FileList/SortReverse").Value
    End If

    ' As in SortDialog, the sort runs only when a cursor item exists, and the cursor is put back
    ' on that file by name.
    If Not CurrentItem Is Nothing Then
      Dim name As String
      name = CurrentItem.FileName
      Current.Sort(sorttype, reverse)
      Current.SetCursorPosition(name)
    End If
    _CursorMoved = True
  End Sub

  ''' <summary>
  ''' パスマスクを設定します.
  ''' </summary>
  ''' <param name="mask"></param>
  ''' <remarks></remarks>
  Public Sub PathMask(ByVal mask As String)
    ' "*" means no mask and is stored as an empty string. Any other text is stored as it is after
    ' macro expansion, and the list reloads without keeping marks.
    mask = ChompQ(Macro(mask))
    If mask = "*" Then
      Current.PathMask = ""
    Else
      Current.PathMask = mask
    End If

    Current.Reload(False)
  End Sub

  ''' <summary>
  ''' パスマスクダイアログを表示してパスマスクを設定します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function PathMaskDialog() As String
    Dim items As New List(Of Windows.Forms.ListViewItem)
    Dim selectedItem As String

    ' The first row offers "*" so the user can clear the mask. The remaining rows come from the
    ' PathMasks configuration as type and format pairs.
    items.Add(New Windows.Forms.ListViewItem( _
        New String() {"", "*"}))

    For Each pm As Config In MyConfig.Item("PathMasks").Items
      items.Add(New Windows.Forms.ListViewItem( _
               New String() {pm.Item("Type").Value, pm.Item("Format").Value}))
    Next

    selectedItem = PluginMessage.InputSelector("パスマスク", _
                                          "種類,100,マスク,300", _
                                          items, Current.PathMask, "パスマスク")

    ' An empty answer is treated as cancel; any other text is applied through PathMask and
    ' returned.
    If selectedItem.Length > 0 Then
      PathMask(selectedItem)
      Return selectedItem
    End If

    Throw New PluginCancelException()
  End Function

  ''' <summary>
  ''' タスク一覧を表示します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function TaskManagerDialog() As Boolean

    Dim task As New frmTaskManager
    task.ShowDialog()
    Return True

  End Function

#End Region

#Region "実行"

  ''' <summary>
  ''' ファイルを開きます.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Open()
    ' Decides by item kind. The parent entry climbs to the parent directory; a directory, or
    ' anything MyVFS recognizes as a virtual directory, is entered; any other file goes to its
    ' association, to a key-bound shortcut target, or to the viewer.
    Dim item As FileItem = CurrentItem
    Dim assoc As FileAssocInfo
    With Filer
      If item.IsParent Then
        ChangeDirectoryToParent()
      ElseIf item.IsDirectory Then
        ChangeDirectory(item.FullName)
      ElseIf MyVFS.GetVirtualDirectory(item.FullName) IsNot Nothing Then
        ChangeDirectory(item.FullName)
      Else
        assoc = New FileAssocInfo(item)
        ' IsOpen sends the file to Execute. A shortcut is followed only when Other/ExecuteShortCut
        ' is on. Everything else falls through to View with default arguments.
        If assoc.IsOpen Then
          Execute(item.FullName)
        ElseIf assoc.IsShortCut AndAlso MyConfig.Item("Other/ExecuteShortCut").Value = True Then
          ' The WScript.Shell COM object reads the .lnk file, and its TargetPath is handed to
          ' ExecuteShortCut, which runs the key-bound command for that target.
          Dim wsh, obj As Object
          wsh = CreateObject("Scripting.FileSystemObject")
          obj = CreateObject("WScript.Shell")
          obj = obj.CreateShortcut(item.FullName)
          ExecuteShortCut(obj.TargetPath)
        Else
          View()
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' These fields carry View and Edit arguments to code that runs later. CreateViewer reads all
  ''' three; Macro reads _Line for &lt;LINE&gt; and _ReplacePath for &lt;M&gt;, &lt;N&gt;, &lt;F&gt;
  ''' and &lt;P&gt;.
  ''' </summary>
  Dim _Line As Integer
  Dim _ReplacePath As String
  Dim _ViewerType As String

  ''' <summary>
  ''' ファイルをビューアで開きます.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub View(Optional ByVal type As String = "", _
                  Optional ByVal path As String = "", _
                  Optional ByVal line As Integer = 0)
    Dim item As FileItem
    Dim assoc As FileAssocInfo

    ' When a path is given, the file at that path replaces the cursor item, and _ReplacePath makes
    ' macros in the viewer command expand to that file.
    _Line = line
    item = CurrentItem
    If path.Length > 0 Then
      path = Macro(path)
      _ReplacePath = path
      item = MyVFS.GetFile(path)
    End If

    ' An item with an empty FullName is treated as missing and raises FileNotFound.
    If item.FullName.Length = 0 Then
      Throw New PluginException(GetMessage("FileNotFound"))
    End If


    Try
      With Filer
        ' Only an untyped call navigates: a parent, directory or virtual directory is entered as
        ' Open would do it. When a type is given, directories are skipped by the Exit Sub below.
        If type = "" AndAlso item.IsParent Then
          ChangeDirectoryToParent()
        ElseIf type = "" AndAlso item.IsDirectory Then
          ChangeDirectory(item.FullName)
        ElseIf type = "" AndAlso MyVFS.GetVirtualDirectory(item.FullName) IsNot Nothing Then
          ChangeDirectory(item.FullName)
        Else
          If item.IsDirectory Then Exit Sub
          assoc = New FileAssocInfo(item)


          If assoc.IsShortCut AndAlso MyConfig.Item("Other/ExecuteShortCut").Value = True Then
            Dim wsh, obj As Object
            wsh = CreateObject("Scripting.FileSystemObject")
            obj = CreateObject("WScript.Shell")
            obj = obj.CreateShortcut(item.FullName)
            ExecuteShortCut(obj.TargetPath)
          Else
            Dim conf As Config = Nothing
            ' An empty type selects the viewer whose Type is "Default". The match against the
            ' Viewers entries ignores case because both sides are uppercased.
            _ViewerType = type
            If _ViewerType = "" Then
              _ViewerType = "Default"
            End If
            _ViewerType = _ViewerType.ToUpper
            For Each c As Config In MyConfig.Item("Viewers").Items
              If c.Item("Type").Value.ToString().ToUpper() = _ViewerType Then
                conf = c
                Exit For
              End If
            Next

            If conf Is Nothing Then
              Throw New PluginException(GetMessage("ViewerDefineError"))
            Else
              ' The matched entry's Command string runs through ExecuteCommand. _ViewerType, _Line
              ' and _ReplacePath must already hold this call's values at that point.
              ExecuteCommand(New ScriptInvoker(CStr(conf.Item("Command").Value)))
            End If
          End If
        End If
      End With
    Finally
      ' _ReplacePath is cleared even when the command fails, so it does not carry over into later
      ' macro expansions. _Line is reset by CreateViewer instead.
      _ReplacePath = Nothing
    End Try

  End Sub

  ''' <summary>
  ''' ファイルを直接実行します.
  ''' </summary>
  ''' <param name="path"></param>
  ''' <remarks></remarks>
  Public Sub Execute(ByVal path As String, Optional ByVal params As String = "")
    Dim currdir As String
    Dim ret As Integer

    ' Entries of a virtual listing are fetched before expansion, because Macro with extract True
    ' substitutes their TempPath.
    ExtractVirtualDirectory()

    ' extract True makes <C>, <M> and <P> use temporary paths when the listing is virtual.
    path = ChompQ(Macro(path, True))
    params = Macro(params, True)
    ' The process working directory is saved here and restored once the launch succeeds.
    currdir = CurDir()

    ret = MyVFS.Execute("", path, params)

    ' A return value of 32 or less from MyVFS.Execute is treated as failure and raises
    ' ExecuteFailure.
    If ret <= 32 Then
      Throw New PluginException(GetMessage("ExecuteFailure", path))
    End If

    ChDir(currdir)
  End Sub

  ''' <summary>
  ''' リダイレクトしないでプログラムを実行します.
  ''' </summary>
  ''' <param name="command"></param>
  ''' <remarks></remarks>
  Public Sub Shell(ByVal command As String, Optional ByVal focus As Boolean = True)
    ' Runs a command line without redirection through Process.Start.
    Dim params As String()
    Dim info As ProcessStartInfo
    Dim dir As String
    Dim pv As PathValidator

    ExtractVirtualDirectory()
    command = Macro(command, True)
    ' SplitParam breaks the expanded line on spaces; a line that yields no token at all is
    ' rejected.
    params = SplitParam(command, " ")


    If params.Length = 0 Then
      Throw New PluginException(GetMessage("InvalidParams"))
    End If

    info = New ProcessStartInfo()
    With info
      ' The program is the first token with surrounding double quotes trimmed. The arguments are
      ' the rest of the expanded line after that token and one separator character, kept verbatim.
      ' For "notepad C:\a.txt" the program is notepad and the arguments are C:\a.txt.
      .FileName = params(0).Trim(""""c)
      If params.Length > 1 Then
        .Arguments = command.Substring(params(0).Length + 1)
      End If

      ' The working directory is the program's own directory when the name has one. Otherwise it
      ' is the temporary folder of a virtual listing, or else the current path if PathValidator
      ' reports it as local; in any other case it is left unset.
      dir = MyVFS.GetDirectoryName(.FileName)
      If dir <> "" Then
        .WorkingDirectory = dir
      ElseIf Current.Items.Virtual Then
        .WorkingDirectory = Current.Items.TempPath
      Else
        pv = New PathValidator(Current.Path)
        If pv.IsLocal Then
          .WorkingDirectory = Current.Path
        End If
      End If
    End With

    System.Diagnostics.Process.Start(info)
  End Sub

  ''' <summary>
  ''' アプリケーションを再起動します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Restart()
    ' A restart is refused while any background job is still registered in MyThreads.
    If MyThreads.Count = 0 Then
      Application.Restart()
    Else
      Throw New PluginException(GetMessage("TaskExistError"))
    End If
  End Sub

  ''' <summary>
  ''' アプリケーションの場合はアプリケーションを終了します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub [Exit]()

    ' With only one control hosted, the whole application exits, after a confirmation if
    ' Other/AskExitApplication is on, and only when no background job is running. With more than
    ' one control, just this Filer is removed, after its own optional confirmation.
    If PluginApp.Controls.Count = 1 Then
      If MyThreads.Count = 0 Then
        If MyConfig.Item("Other/AskExitApplication").Value = True Then
          If PluginMessage.Show(GetMessage("ExitQuestion"), _
                                MessageStyle.YesNo Or _
                                MessageStyle.Question, _
                                "アプリケーションの終了") = MessageResult.Yes Then

            Application.Exit()
          End If
        Else
          Application.Exit()
        End If
      Else
        Throw New PluginException(GetMessage("TaskExistError"))
      End If
    Else
      If MyConfig.Item("Other/AskExitTab").Value = True Then
        If PluginMessage.Show(GetMessage("TabExitQuestion"), _
                              MessageStyle.YesNo Or _
                              MessageStyle.Question) = MessageResult.Yes Then
          PluginApp.Plugins.RemoveControl(Me.Filer)
        End If
      Else
        PluginApp.Plugins.RemoveControl(Me.Filer)
      End If
    End If
  End Sub

  ''' <summary>
  ''' アプリケーションを終了します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ApplicationExit()
    ' Same checks as the single-control branch of Exit, applied regardless of how many controls
    ' are open.
    If MyThreads.Count = 0 Then
      If MyConfig.Item("Other/AskExitApplication").Value = True Then
        If PluginMessage.Show(GetMessage("ExitQuestion"), _
                              MessageStyle.YesNo Or _
                              MessageStyle.Question, _
                              "アプリケーションの終了") = MessageResult.Yes Then

          Application.Exit()
        End If
      Else
        Application.Exit()
      End If
    Else
      Throw New PluginException(GetMessage("TaskExistError"))
    End If

  End Sub

  ''' <summary>
  ''' Opens a file in an editor. An Editors entry whose Type matches the requested type is run
  ''' directly. Failing that, the shell Edit verb is tried on &lt;P&gt;, and the DEFAULT entry is
  ''' the fallback when that launch reports failure.
  ''' </summary>
  Public Sub Edit(Optional ByVal type As String = "", _
                  Optional ByVal path As String = "", _
                  Optional ByVal line As Integer = 1)
    Dim def As Config = Nothing
    Dim ret As Integer

    _Line = line
    Try
      ' An existing file is resolved through MyVFS.Get before it becomes _ReplacePath; a path that
      ' does not exist is used as given.
      If path.Length > 0 Then
        path = Macro(path)
        If MyVFS.ExistsFile(path) Then
          _ReplacePath = MyVFS.Get(path)
        Else
          _ReplacePath = path
        End If
      End If

      type = type.ToUpper
      For Each c As Config In MyConfig.Item("Editors").Items

        ' The DEFAULT entry is remembered while scanning but only used after the Edit verb fails.
        ' An explicit "default" type matches it directly in the loop.
        If c.Item("Type").Value.ToString().ToUpper() = "DEFAULT" Then
          def = c
        End If
        If c.Item("Type").Value.ToString().ToUpper() = type Then
          ExecuteCommand(New ScriptInvoker(CStr(c.Item("Command").Value)))
          Exit Sub
        End If
      Next

      ' Macro("<P>") yields _ReplacePath when a path was passed, and otherwise the cursor item's
      ' path.
      ret = MyVFS.Execute("Edit", _
                          ChompQ(Macro("<P>")), "")

      ' Results from 0 to 31 count as failure. Any other value means the Edit verb launched, and
      ' nothing else runs.
      Select Case ret
        Case 0 To 31 ' Error!
          If def IsNot Nothing Then
            ExecuteCommand(New ScriptInvoker(CStr(def.Item("Command").Value)))
          Else
            Throw New PluginException(GetMessage("EditorDefineError"))
          End If
      End Select

    Finally
      ' Both hand-off fields are reset whatever the outcome.
      _Line = 0
      _ReplacePath = Nothing
    End Try

  End Sub

  ''' <summary>
  ''' 新しいフィラーを作成します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub NewFiler(Optional ByVal leftpath As String = "", _
                      Optional ByVal rightpath As String = "")
    Dim fil As Filer
    Try
      ' Both paths are expanded before the new Filer is created; an expansion error is reported
      ' with the ChangeDirectoryError message.
      leftpath = ChompQ(Macro(leftpath))
      rightpath = ChompQ(Macro(rightpath))
    Catch ex As Exception
      Throw New PluginException(GetMessage("ChangeDirectoryError", ex.Message).Text)
    End Try

    ' CreateControl returning Nothing means no Filer could be created, which is reported as
    ' UnknownError.
    fil = PluginApp.Plugins.CreateControl("Filer")
    If fil Is Nothing Then
      Throw New PluginException(GetMessage("UnknownError"))
    End If


    fil.ParentPlugin = Me.Filer

    PluginApp.Plugins.LoadControl(fil)

    ' An empty path leaves that pane wherever LoadControl placed it.
    If leftpath <> "" Then
      fil.filLeft.ChangeDirectory(leftpath)
    End If
    If rightpath <> "" Then
      fil.filRight.ChangeDirectory(rightpath)
    End If
  End Sub

  ''' <summary>
  ''' アクティブなディレクトリでコマンドプロンプトを開きます.
  ''' </summary>
  ''' <param name="value"></param>
  ''' <remarks></remarks>
  Public Sub CommandDirect(ByVal value As String)
    ' The text is expanded without extraction and run as a script command. A cancel is swallowed
    ' silently; other errors are shown in a message box instead of propagating.
    value = Macro(value, False)
    Try
      If value.Length > 0 Then
        ExecuteCommand(New ScriptInvoker(value))
      End If
    Catch ex1 As PluginCancelException
    Catch ex As Exception
      PluginMessage.Show(ex.Message, MessageStyle.Exclamation)
    End Try
  End Sub
  ''' <summary>
  ''' Looks up the key binding for the key and modifiers last stored in MyScript. When a binding
  ''' exists, _ShortCutItem is set to the target, so CurrentItem, and through it macros and
  ''' CreateViewer, see the target during the command; the Finally block clears it. Returns True
  ''' whenever a binding exists, even if no command in it matches the path.
  ''' </summary>
  Private Function ExecuteShortCut(ByVal path As String) As Boolean
    Dim bind As KeyBind

    bind = MyKeyBinds.Find(MyScript.Key, MyScript.Shift, MyScript.Control, MyScript.Alt)
    If bind IsNot Nothing Then
      _ShortCutItem = New FileItem(path)
      Try
        Dim cmd As KeyBindCommand
        cmd = bind.Find(path)
        If cmd IsNot Nothing Then
          ExecuteCommand(cmd.Invoker)
        End If
        Return True
      Finally
        _ShortCutItem = Nothing
      End Try
    End If
    Return False
  End Function
  ''' <summary>
  ''' GetItem, GetSelectedItem and the two count functions read the current list directly, without
  ''' the Collection copy that Items and SelectedItems make.
  ''' </summary>
  Public Function GetItem(ByVal index As Integer) As FileItem
    Return Current.Items.Item(index)
  End Function

  Public Function GetSelectedItem(ByVal index As Integer) As FileItem
    Return Current.SelectedItems.Item(index)
  End Function

  Public Function GetItemCount() As Integer
    Return Current.Items.Count()
  End Function

  Public Function GetSelectedItemCount() As Integer
    Return Current.SelectedItems.Count
  End Function

  ''' <summary>
  ''' Running number behind the &lt;NO&gt; macro. RenameSequenceDialog seeds it and adds the
  ''' dialog's step after each rename.
  ''' </summary>
  Private _No As Integer

#End Region

#Region "ファイル操作"

  ''' <summary>
  ''' ファイルのコピーを行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Copy(Optional ByVal srcpath As String = "", Optional ByVal dstpath As String = "")
    ' With no arguments, the marked items are copied by a background FilerScriptCopy job and the
    ' marks are cleared immediately. With both paths, the copy runs synchronously through MyVFS
    ' and a reload is requested. Passing only one path raises NotEnoughParameter.
    If srcpath.Length = 0 And dstpath.Length = 0 Then
      Dim sc As New FilerScriptCopy(Me.Filer, False)
      MyThreads.Add(sc)
      sc.Start(True)
      ClearAll()
    Else
      If srcpath.Length = 0 Or dstpath.Length = 0 Then
        Throw New PluginException(GetMessage("NotEnoughParameter"))
      End If
      srcpath = ChompQ(Macro(srcpath))
      dstpath = ChompQ(Macro(dstpath))
      Try
        Log.Print(GetMessage("CopyTo", srcpath, dstpath).Text)
        MyVFS.Copy(srcpath, dstpath)
      Catch ex As Exception
        Dim msg As PluginMessageItem
        msg = GetMessage("CopyFailure", srcpath, ex.Message)
        log.Error(msg.Text)
        Throw New PluginException(msg)
      End Try
      _RequestReload = True
    End If
  End Sub
  ''' <summary>
  ''' Copies dropped items into dst as a background job. When Other/DropFileNameEdit is on, the
  ''' job's DropFileNameEdit flag is set.
  ''' </summary>
  Public Sub DropCopy(ByVal dst As FileListBox, ByVal items As FileItemCollection)
    Dim sc As New FilerScriptCopy(Me.Filer, dst, items, False)
    If MyConfig.Item("Other/DropFileNameEdit").Value = True Then
      sc.DropFileNameEdit = True
    End If
    MyThreads.Add(sc)
    sc.Start(True)
    ClearAll()
  End Sub

  ''' <summary>
  ''' ファイルの移動を行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Move(Optional ByVal srcpath As String = "", Optional ByVal dstpath As String = "")
    ' Same shape as Copy; the True passed to FilerScriptCopy is what makes the job a move.
    If srcpath.Length = 0 And dstpath.Length = 0 Then
      Dim sc As New FilerScriptCopy(_Filer, True)
      MyThreads.Add(sc)
      sc.Start(True)
      ClearAll()
    Else
      If srcpath.Length = 0 Or dstpath.Length = 0 Then
        Throw New PluginException(GetMessage("NotEnoughParameter"))
      End If
      srcpath = ChompQ(Macro(srcpath))
      dstpath = ChompQ(Macro(dstpath))
      Try
        Log.Print(GetMessage("MoveTo", srcpath, dstpath).Text)
        MyVFS.Move(srcpath, dstpath)
      Catch ex As Exception
        Dim msg As PluginMessageItem
        msg = GetMessage("MoveFailure", srcpath, ex.Message)
        log.Error(msg.Text)
        Throw New PluginException(msg)
      End Try
      _RequestReload = True
    End If
  End Sub

  ''' <summary>
  ''' ファイルの削除を行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Delete(Optional ByVal path As String = "")
    Dim item As FileItem
    Dim fn As Boolean = True
    ' With no path, the marked items are deleted by a background job. With a path, the file or
    ' directory is deleted synchronously; the two branches differ only in the log message.
    If path.Length = 0 Then
      Dim sc As New FilerScriptDelete(_Filer)
      MyThreads.Add(sc)
      sc.Start(True)
      ClearAll()
    Else
      path = ChompQ(Macro(path))
      Try
        item = MyVFS.GetFile(path)
        If Not item.IsDirectory Then
          Log.Print(GetMessage("Delete", path).Text)
          MyVFS.Delete(path)
        Else
          Log.Print(GetMessage("DeleteDirectory", path).Text)
          MyVFS.Delete(path)
        End If
      Catch ex As Exception
        Dim msg As PluginMessageItem
        msg = GetMessage("DeleteFailure", path, ex.Message)
        log.Error(msg.Text)
        Throw New PluginException(msg)
      End Try
      _RequestReload = True
    End If
  End Sub

  ''' <summary>
  ''' マスクで指定されたファイルの削除を行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub DeleteMask(ByVal mask As String)
    Dim fn As Boolean = True

    ' Deletes only when the mask marked at least one item. SelectMask has already cleared all
    ' marks, so an unmatched mask deletes nothing.
    If SelectMask(mask) Then
      Delete()
    End If

  End Sub
  ''' <summary>
  ''' ゴミ箱に入れます.
  ''' </summary>
  ''' <param name="path"></param>
  ''' <remarks></remarks>
  Public Sub SendToRecycled(Optional ByVal path As String = "")
    Dim item As FileItem
    Dim fn As Boolean = True
    Dim pv As PathValidator
    ' Without a path, a virtual listing is refused with a message, and a normal one is sent to the
    ' Recycle Bin by a background job.
    If path.Length = 0 Then
      If Current.Items.Virtual = False Then
        Dim sc As New FilerScriptSendToRecycled(_Filer)
        MyThreads.Add(sc)
        sc.Start(True)
        ClearAll()
      Else
        PluginMessage.Show(GetMessage("SendToRecycledInVirtualDirectory"), MessageStyle.Exclamation)
      End If
    Else
      path = ChompQ(Macro(path))
      pv = New PathValidator(path)
      ' With a path, a path that exists and that PathValidator reports as virtual is refused.
      If MyVFS.Exists(path) And pv.IsVirtual Then
        Throw New PluginException(GetMessage("SendToRecycledInVirtualDirectory"))
      End If
      Try
        Log.Print(GetMessage("SendToRecycled", path).Text)
        item = New FileItem(path)
        If Not item.IsDirectory Then
          ' The VB runtime's FileSystem calls move the item to the Recycle Bin and show only error
          ' dialogs.
          My.Computer.FileSystem.DeleteFile(item.FullName, _
            Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
            Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
        Else
          My.Computer.FileSystem.DeleteDirectory(item.FullName, _
            Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
            Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
        End If
      Catch ex As Exception
        Dim msg As PluginMessageItem
        msg = GetMessage("SendToRecycledFailure", path, ex.Message)
        log.Error(msg.Text)
        Throw New PluginException(msg)
      End Try
      _RequestReload = True
    End If
  End Sub

  ''' <summary>
  ''' ファイルの名前の変更を行います.
  ''' </summary>
  ''' <param name="oldname"></param>
  ''' <param name="newname"></param>
  ''' <remarks></remarks>
  Public Sub Rename(ByVal oldname As String, ByVal newname As String)
    ' Both names are macro-expanded; the log line shows only the file name of the old path.
    oldname = ChompQ(Macro(oldname))
    newname = ChompQ(Macro(newname))
    With Filer
      Try
        Log.Print(GetMessage("Rename", MyVFS.GetFileName(oldname), newname).Text)
        MyVFS.Rename(oldname, newname)
      Catch ex As Exception
        Dim msg As PluginMessageItem
        msg = GetMessage("RenameFailure", oldname, ex.Message)
        log.Error(msg.Text)
        Throw New PluginException(msg)
      End Try
    End With
    _RequestReload = True
  End Sub

  ''' <summary>
  ''' ディレクトリの作成を行います.
  ''' </summary>
  ''' <param name="directoryname"></param>
  ''' <remarks></remarks>
  Public Sub CreateDirectory(ByVal directoryname As String)
    directoryname = ChompQ(Macro(directoryname))

    Try
      ' The directory is created and the current list reloaded immediately, and a further reload
      ' of both panes is requested for when the command finishes.
      MyVFS.CreateDirectory(directoryname)
      Log.Print(GetMessage("CreateDirectory", directoryname).Text)
      Current.Reload()
    Catch ex As Exception
      Dim msg As PluginMessageItem
      msg = GetMessage("CreateDirectoryFailure", directoryname, ex.Message)
      log.Error(msg.Text)
      Throw New PluginException(msg)
    End Try
    _RequestReload = True
  End Sub
  ''' <summary>
  ''' リネームダイアログを表示してファイル名などの修正を行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function RenameDialog() As Boolean
    Dim item As FileItem

    ' At least one marked item is required. With one item, the dialog edits a clone, so the real
    ' item changes only after each change has been applied on disk. With several items, the dialog
    ' runs in multi mode.
    If Current.SelectedItems.Count = 0 Then
      PluginMessage.Show(GetMessage("NotSelectedError"))
      Throw New PluginCancelException()
    End If

    Dim ren As New frmRename
    If Current.SelectedItems.Count = 1 Then
      ren.Item = CType(Current.SelectedItems.Item(0).Clone(), FileItem)
    Else
      ren.Multi = True
    End If

    If ren.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Dim sc As FilerScriptAttribute
      Dim attr As FileItemAttribute
      If ren.Multi = False Then
        item = Current.SelectedItems.Item(0)


        ' A single item without the sub-directory options is handled inline. When SubAttribute or
        ' SubTime is set, a background FilerScriptAttribute job does the work instead.
        If ren.SubAttribute = False And ren.SubTime = False Then
          ' The list's file watcher is off while the changes are applied, and it is switched back
          ' on at every exit, including each error path.
          Current.FileSystemWatcherEnabled = False

          Try
            ' Renames only when the name differs. The in-memory item is then updated, so the
            ' attribute and time calls below use the new full path.
            If item.FileName <> ren.Item.FileName Then
              Log.Print(GetMessage("Rename", item.FileName, ren.Item.FileName).Text)
              MyVFS.Rename(item.FullName, ren.Item.FileName)
            End If
          Catch ex1 As PluginException
            Current.FileSystemWatcherEnabled = True
            Throw ex1
          Catch ex As Exception
            Current.FileSystemWatcherEnabled = True
            PluginMessage.Show(GetMessage("RenameFailure", item.FileName, ex.Message))
            Throw New PluginCancelException()
          End Try
          item.FileName = ren.Item.FileName
          item.FullName = AddSep(item.DirectoryName) & item.FileName

          Try
            ' When either time changed, the attributes are first cleared to 0, both times are set,
            ' and the dialog's attributes are written back, so a read-only attribute cannot get in
            ' the way of setting the times.
            If item.CreateTime <> ren.Item.CreateTime Or _
               item.LastWriteTime <> ren.Item.LastWriteTime Then
              MyVFS.SetAttribute(item.FullName, 0)

              MyVFS.SetLastWriteTime(item.FullName, ren.Item.LastWriteTime)
              MyVFS.SetCreateTime(item.FullName, ren.Item.CreateTime)

              MyVFS.SetAttribute(item.FullName, ren.Item.Attribute)
            Else
              If item.Attribute <> ren.Item.Attribute Then
                MyVFS.SetAttribute(item.FullName, ren.Item.Attribute)
              End If
            End If
          Catch ex1 As PluginException
            Current.FileSystemWatcherEnabled = True
            Throw ex1
          Catch ex As Exception

            Current.FileSystemWatcherEnabled = True
            PluginMessage.Show(GetMessage("AttributeFailure", item.FileName, ex.Message))
            Throw New PluginCancelException()
          End Try
          item.Attribute = ren.Item.Attribute
          item.CreateTime = ren.Item.CreateTime
          item.LastWriteTime = ren.Item.LastWriteTime

          ' The reload keeps marks, and the cursor is put back on the item by its full name.
          Current.Reload(True)
          Current.SetCursorPosition(item.FullName)
          Current.FileSystemWatcherEnabled = True
        Else
          sc = New FilerScriptAttribute(_Filer)

          sc.SubAttribute = ren.SubAttribute
          sc.SubTime = ren.SubTime

          sc.Attribute = ren.Item.Attribute
          sc.LastWriteTime = ren.Item.LastWriteTime
          sc.CreateTime = ren.Item.CreateTime

          MyThreads.Add(sc)
          sc.Start(True)
          ClearAll()
        End If
      Else
        ' Multi mode refuses virtual listings.
        If Current.IsVirtual Then
          PluginMessage.Show(GetMessage("CurrentIsVirtualDirectory"), MessageStyle.Exclamation)
          Throw New PluginCancelException()
        End If


        Current.FileSystemWatcherEnabled = False

        For Each item In Current.SelectedItems

          Try
            ' Each file's attributes are cleared first so the time updates below are not blocked;
            ' the final attribute value is written afterwards.
            MyVFS.SetAttribute(item.FullName, 0)

            ' Date.MinValue from the dialog means that time was left unchanged.
            If ren.LastWriteTime <> Date.MinValue Then
              MyVFS.SetLastWriteTime(item.FullName, ren.Item.LastWriteTime)
              item.LastWriteTime = ren.Item.LastWriteTime
            End If

            If ren.CreateTime <> Date.MinValue Then
              MyVFS.SetCreateTime(item.FullName, ren.Item.CreateTime)
              item.CreateTime = ren.Item.CreateTime
            End If

            attr = item.Attribute

            ' Each checkbox is tri-state: Checked sets the bit, Unchecked clears it, and
            ' Indeterminate keeps the file's own value. For example, Readonly|Archive with
            ' Readonly unchecked, Hidden checked and Archive indeterminate becomes Hidden|Archive.
            If ren.AttributeReadonly = CheckState.Checked Then attr = attr Or FileItemAttribute.Readonly
            If ren.AttributeReadonly = CheckState.Unchecked Then attr = attr And (Not FileItemAttribute.Readonly)
            If ren.AttributeHidden = CheckState.Checked Then attr = attr Or FileItemAttribute.Hidden
            If ren.AttributeHidden = CheckState.Unchecked Then attr = attr And (Not FileItemAttribute.Hidden)
            If ren.AttributeSystem = CheckState.Checked Then attr = attr Or FileItemAttribute.System
            If ren.AttributeSystem = CheckState.Unchecked Then attr = attr And (Not FileItemAttribute.System)
            If ren.AttributeArchive = CheckState.Checked Then attr = attr Or FileItemAttribute.Archive
            If ren.AttributeArchive = CheckState.Unchecked Then attr = attr And (Not FileItemAttribute.Archive)

            MyVFS.SetAttribute(item.FullName, attr)
            item.Attribute = attr


            Dim name As String
            name = item.FileName
            ' For "Photo.Jpg", UpperCase gives "PHOTO.JPG" and LowerCaseExtension gives
            ' "Photo.jpg". With no rename type the name stays as it is, and only the log line is
            ' written.
            Select Case ren.Rename
              Case FileRenameType.UpperCase
                name = item.FileName.ToUpper()
                MyVFS.Rename(item.FullName, name)
              Case FileRenameType.LowerCase
                name = item.FileName.ToLower()
                MyVFS.Rename(item.FullName, name)
              Case FileRenameType.UpperCaseExtension
                name = item.FileBaseName & item.FileExtension.ToUpper()
                MyVFS.Rename(item.FullName, name)
              Case FileRenameType.LowerCaseExtension
                name = item.FileBaseName & item.FileExtension.ToLower()
                MyVFS.Rename(item.FullName, name)
            End Select
            Log.Print(GetMessage("Rename", item.FileName, name).Text)
            item.FileName = name
            item.FullName = AddSep(item.DirectoryName) & name
          Catch ex1 As PluginException
            Current.FileSystemWatcherEnabled = True
            Throw ex1
          Catch ex As Exception
            Current.FileSystemWatcherEnabled = True
            PluginMessage.Show(GetMessage("RenameFailure", item.FileName, ex.Message))
            Throw New PluginCancelException()
          End Try
        Next


        ' The watcher is re-enabled only after every item is done, followed by one reload that
        ' keeps marks.
        Current.FileSystemWatcherEnabled = True
        Current.Reload(True)
      End If

      Return True
    Else
      Throw New PluginCancelException()
    End If


  End Function
  ''' <summary>
  ''' リネームダイアログを表示してファイル名などの修正を行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function RenameSequenceDialog(Optional ByVal pattern As String = "") As Boolean
    Dim filename As String
    Dim fn, ext As String
    Dim newitems As FileItemCollection

    ' Requires at least two marked items and a listing that is not virtual.
    If Current.SelectedItems.Count < 2 Then
      PluginMessage.Show(GetMessage("NotMultiSelectedError"))
      Throw New PluginCancelException()
    End If
    If Current.IsVirtual Then
      PluginMessage.Show(GetMessage("CurrentIsVirtualDirectory"), MessageStyle.Exclamation)
      Throw New PluginCancelException()
    End If

    Dim ren As New frmRenameSeq
    ren.FileName = pattern

    ' リネームダイアログを開きます
    If ren.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
      ' The counter starts at the dialog's number option and grows by the dialog's step after each
      ' successful rename.
      _No = ren.NoOption
      ' The marked set is cloned before ClearAll, so the loop walks a stable list while marks and
      ' names change.
      newitems = Current.SelectedItems.Clone()
      Current.ClearAll()
      For Each item As FileItem In newitems
        ' The cursor is moved to each item before its pattern is expanded, so macros based on the
        ' cursor refer to that item.
        Current.SetCursorPosition(item.FileName)
        Current.CenterCursor()
        Try

          filename = ren.FileName
          ' The pattern is expanded again for every item, so "<NO:000>" with start 1 and step 1
          ' gives 001, 002, 003.
          filename = ChompQ(Macro(filename))

          'ファイル名と拡張子に分ける
          If Not item.IsDirectory Then
            ' Files are split into base name and extension; a directory keeps its whole name as
            ' the base.
            fn = Path.GetFileNameWithoutExtension(filename)
            ext = Path.GetExtension(filename)
          Else
            fn = filename
            ext = ""
          End If

          '基本名大文字小文字変換
          Select Case (ren.BaseOption)
            Case 1
              fn = fn.ToUpper()
            Case 2
              fn = fn.ToLower()
            Case 3
              ' Option 3 capitalizes the base name: "PHOTO001" becomes "Photo001".
              fn = fn.Substring(0, 1).ToUpper() & fn.Substring(1).ToLower()
          End Select


          '拡張子大文字小文字変換
          Select Case (ren.ExtOption)
            Case 1
              ext = ext.ToUpper()
            Case 2
              ext = ext.ToLower()
            Case 3
              If ext.Length >= 2 Then
                ' The extension includes its dot, so the first two characters are uppercased:
                ' ".JPG" becomes ".Jpg". An extension shorter than two characters is left alone.
                ext = ext.Substring(0, 2).ToUpper() & ext.Substring(2).ToLower()
              End If
          End Select


          filename = fn & ext


          Log.Print(GetMessage("Rename", item.FileName, filename).Text)
          MyVFS.Rename(item.FullName, filename)
          _No += ren.AddOption
        Catch ex As Exception
          ' The first failure stops the sequence. Earlier renames stay in place, and a reload is
          ' requested so the list shows them.
          PluginMessage.Show(GetMessage("RenameFailure", item.FileName, ex.Message).Text, MessageStyle.Exclamation)
          _RequestReload = True
          Throw New PluginCancelException()
        End Try

      Next

      _RequestReload = True
      Return True
    End If
    Throw New PluginCancelException()
  End Function

  ''' <summary>
  ''' ディレクトリ作成ダイアログを表示しディレクトリの作成を行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function CreateDirectoryDialog() As String
    Dim name As String
    ' The entered name is created. With Cursor/CreateDirectoryAndMove on, the list enters the new
    ' directory; otherwise both panes reload and the cursor moves to the new entry.
    name = PluginMessage.Input(GetMessage("DirectoryNameQuestion"), _
                               "新しいディレクトリ", "ディレクトリの作成")
    If name <> "" Then
      Try
        CreateDirectory(name)
        If MyConfig.Item("Cursor/CreateDirectoryAndMove").Value = True Then
          ChangeDirectory(name)
        Else
          Reload(True)
          SetCursorPosition(name)
        End If
      Catch ex1 As PluginException
        Throw ex1
      Catch ex As Exception
        Throw ex
      End Try
      Return name
    End If
    Throw New PluginCancelException()
  End Function

  ''' <summary>
  ''' ミラーリングダイアログを表示してコピーを行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function MirroringDialog() As Boolean
    ' Requires a selection and two different pane paths. The chosen copy option and no-delete flag
    ' go to a background FilerScriptMirroring job.
    If Current.SelectedItem Is Nothing Then
      PluginMessage.Show(GetMessage("NotSelectedError"))
      Throw New PluginCancelException()
    End If
    If Current.Path = Opposite.Path Then
      PluginMessage.Show(GetMessage("SameMovePathError", Current.Path), MessageStyle.Exclamation)
      Throw New PluginCancelException()
    End If

    Dim mi As New frmMirror
    If mi.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Dim sc As New FilerScriptMirroring(Me.Filer)
      sc.CopyOption = mi.CopyOption
      sc.NonDelete = mi.NonDelete
      MyThreads.Add(sc)
      sc.Start(True)
      ClearAll()
      Return True
    End If
    Throw New PluginCancelException()
  End Function
  ''' <summary>
  ''' Script form of MirroringDialog with the same checks. Only copy options 1, 2, 3 and 5 are
  ''' accepted; any other value raises InvalidParams.
  ''' </summary>
  Public Sub Mirroring(ByVal type As Integer, Optional ByVal nondelete As Boolean = False)
    If Current.SelectedItem Is Nothing Then
      Throw New PluginException(GetMessage("NotSelectedError"))
    End If
    If Current.Path = Opposite.Path Then
      Throw New PluginException(GetMessage("SameMovePathError", Current.Path))
    End If
    Select Case type
      Case 1, 2, 3, 5
      Case Else
        Throw New PluginException(GetMessage("InvalidParams"))
    End Select

    Dim sc As New FilerScriptMirroring(Me.Filer)
    sc.CopyOption = type
    sc.NonDelete = nondelete
    MyThreads.Add(sc)
    sc.Start(True)
    ClearAll()
  End Sub

  ''' <summary>
  ''' クリップボードにコピーします.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ClipCopy()
    Clipboard.Clear()
    ' <M:qn> lists the full paths of the marked items, unquoted and one per line; Macro trims the
    ' final line break.
    Clipboard.SetText(Macro("<M:qn>"))
  End Sub

  ''' <summary>
  ''' クリップボードにカットします.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ClipCut()
    Clipboard.Clear()
    ' A first line of "<Cut>" marks the clipboard contents as a cut for ClipPaste.
    Clipboard.SetText("<Cut>" & ControlChars.CrLf & Macro("<M:qn>"))
  End Sub

  ''' <summary>
  ''' クリップボードにペーストします.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ClipPaste()
    If Clipboard.ContainsText Then
      ' Line feeds are removed and the text is split on carriage returns, so both CRLF and bare CR
      ' separators work.
      Dim value As String = Clipboard.GetText.Replace(ControlChars.Lf, "")
      Dim items() As String = value.Split(ControlChars.Cr)
      Dim notfound As New FileItemCollection

      Dim f As Boolean = False
      For Each i As String In items
        ' The "<Cut>" line switches the paste to a move. Paths that exist are collected; others
        ' are skipped.
        If i = "<Cut>" Then
          f = True
        ElseIf MyVFS.Exists(i) Then
          Dim item As New FileItem(MyVFS.Get(i))
          notfound.Add(item)
        End If
      Next

      With Filer
        If notfound.Count > 0 Then
          ' Starts a copy job without the cut marker and a move job with it, using the same True
          ' flag that Move passes. Nothing starts when none of the listed paths exists.
          If Not f Then
            Dim sc As New FilerScriptCopy(Me.Filer, Current, notfound, False)
            MyThreads.Add(sc)
            sc.Start(True)
          Else
            Dim sc As New FilerScriptCopy(Me.Filer, Current, notfound, True)
            MyThreads.Add(sc)
            sc.Start(True)
          End If
        End If
      End With

    End If
  End Sub

#End Region

#Region "圧縮・解凍"

  ''' <summary>
  ''' パスで指定されたファイルを圧縮します.
  ''' </summary>
  ''' <param name="type"></param>
  ''' <param name="archive"></param>
  ''' <param name="files"></param>
  ''' <remarks></remarks>
  Public Sub Compress(ByVal type As String, ByVal archive As String, ByVal files As String, Optional ByVal options As String = "")
    Dim dir As String

    ' files is split on spaces, and each name is resolved relative to the current path. The
    ' directory of the last name becomes the base directory passed to Compress.
    Dim paths() As String = SplitParam(files, " ")
    Dim arc As CommonArchive = Nothing


    ' The archive handler is chosen by type name; an unknown type raises UnknownType.
    arc = MyVFS.CreateVirtualDirectory(type)
    If arc Is Nothing Then
      Throw New PluginException(GetMessage("UnknownType", type))
    End If

    arc.Path = archive

    dir = ""
    Dim filelist As New List(Of String)
    For Each file As String In paths

      dir = MyVFS.Get(AddSep(Current.Path) & file)
      filelist.Add(file)
    Next

    ' A True result from Compress raises CompressFailure.
    If arc.Compress(MyVFS.GetDirectoryName(dir), filelist, options) Then
      Throw New PluginException(GetMessage("CompressFailure"))
    End If
  End Sub

  ''' <summary>
  ''' ダイアログを表示して圧縮を行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function CompressDialog() As Boolean

    ' Requires a selection. The archive name defaults to the cursor item's base name.
    If Current.SelectedItem Is Nothing Then
      PluginMessage.Show(GetMessage("NotSelectedError"))
      Throw New PluginCancelException()
    End If

    Dim com As New frmCompress
    If CurrentItem IsNot Nothing Then
      com.FileName = CurrentItem.FileBaseName
    Else
      com.FileName = Current.SelectedItem.FileBaseName
    End If
    If com.ShowDialog() = Windows.Forms.DialogResult.OK Then

      ' The destination pane, current or opposite depending on the dialog, must be neither virtual
      ' nor a find result.
      If Not com.CreateForCurrent Then
        If Opposite.SelectedItems.Virtual Then
          PluginMessage.Show(GetMessage("OppositeIsVirtualDirectory"))
          Throw New PluginCancelException()
        End If
        If Opposite.IsFindResult Then
          PluginMessage.Show(GetMessage("OppositeIsFindResult"))
          Throw New PluginCancelException()
        End If
      Else
        If Current.SelectedItems.Virtual Then
          PluginMessage.Show(GetMessage("OppositeIsVirtualDirectory"))
          Throw New PluginCancelException()
        End If
        If Current.IsFindResult Then
          PluginMessage.Show(GetMessage("OppositeIsFindResult"))
          Throw New PluginCancelException()
        End If
      End If
      Dim arc As CommonArchive
      arc = com.Archive


      If Not com.CreateForCurrent Then
        arc.Path = AddSep(Opposite.Path) & com.FileName
      Else
        arc.Path = AddSep(Current.Path) & com.FileName
      End If

      arc.Password = com.Password

      Dim dir As String = ""
      Dim items As New List(Of String)
      For Each i As FileItem In Current.SelectedItems
        dir = MyVFS.Get(i.FileName)
        items.Add(i.FileName)
      Next

      ' A True result from Compress is reported as a failure and cancels. Success requests a
      ' reload and clears the marks.
      If arc.Compress(MyVFS.GetDirectoryName(dir), items, com.Option) Then
        PluginMessage.Show(GetMessage("CompressFailure"))
        Throw New PluginCancelException()
      End If

      _RequestReload = True
      ClearAll()
      Return True
    Else
      Throw New PluginCancelException()
    End If
  End Function

  ''' <summary>
  ''' パスで指定されたファイルを解凍します.
  ''' </summary>
  ''' <param name="srcpath"></param>
  ''' <param name="dstpath"></param>
  ''' <remarks></remarks>
  Public Sub Extract(Optional ByVal srcpath As String = "", Optional ByVal dstpath As String = "")
    If srcpath = "" And dstpath = "" Then
      ' With no arguments, each marked archive is extracted into the other pane, and the first
      ' marked item must be a file. With both paths given, a single archive is extracted
      ' synchronously to dstpath.
      If Current.SelectedItem Is Nothing OrElse Current.SelectedItem.IsDirectory = True Then
        Throw New PluginException(GetMessage("NotSelectedError"))
      End If

      If Opposite.SelectedItems.Virtual Then
        Throw New PluginException(GetMessage("OppositeIsVirtualDirectory"))
      End If

      If Opposite.IsFindResult Then
        Throw New PluginException(GetMessage("OppositeIsFindResult"))
      End If

      For Each item As FileItem In Current.SelectedItems
        Dim dir As VirtualDirectory
        dir = MyVFS.GetVirtualDirectory(item.FullName)
        If dir IsNot Nothing Then
          Dim files As FileItemCollection
          files = MyVFS.GetFiles(item.FullName)
          Dim path As String = Opposite.Path
          Dim createdir As Boolean = False

          ' For Archive/ExtractWithCreateDirectory, "Allway" always extracts into a new folder
          ' named after the archive's base name, while "Fuzzy" does so only when the archive's
          ' listing does not hold exactly one entry. With Fuzzy, pics.zip listing three entries
          ' goes to Opposite.Path\pics, and a single-entry archive is extracted straight into the
          ' opposite path.
          If MyConfig.Item("Archive/ExtractWithCreateDirectory").Value = "Allway" Then
            createdir = True
          End If
          If MyConfig.Item("Archive/ExtractWithCreateDirectory").Value = "Fuzzy" And files.Count <> 1 Then
            createdir = True
          End If

          If createdir Then
            path = AddSep(path) & item.FileBaseName
            MyVFS.CreateDirectory(path)
          End If
          Try
            dir.Extract(path)
          Catch ex As Exception
            Log.Error(GetMessage("VirtualDirectoryExtractError", item.FileName).Text)
            ' An extraction error is logged and stops the remaining archives. Items that are not
            ' archives are logged and skipped.
            Exit For
          End Try
        Else
          Log.Error(GetMessage("NotVirtualDirectory", item.FileName).Text)
        End If
      Next

      ' The main form is activated again once extraction is finished.
      PluginApp.Form.Activate()
      ClearAll()
    Else
      If srcpath.Length = 0 Or dstpath.Length = 0 Then
        Throw New PluginException(GetMessage("NotEnoughParameter"))
      End If
      srcpath = ChompQ(Macro(srcpath))
      dstpath = ChompQ(Macro(dstpath))

      Dim dir As VirtualDirectory
      dir = MyVFS.GetVirtualDirectory(srcpath)
      If dir IsNot Nothing Then
        Try
          dir.Extract(dstpath)
        Catch ex As Exception
          Throw New PluginException(GetMessage("VirtualDirectoryExtractError", srcpath).Text)
        End Try
      Else
        Throw New PluginException(GetMessage("NotVirtualDirectory", srcpath).Text)
      End If
    End If
    _RequestReload = True
  End Sub

#End Region

#Region "ウィンドウコントロール"

  ''' <summary>
  ''' メインウィンドウの最大化を行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub MaximizeWindow(Optional ByVal flg As Integer = -1)
    ' flg -1 toggles, 1 maximizes, and any other value restores the normal state. LogMode,
    ' MaximizeLeft, MaximizeRight and ThumbnailMode use the same flag convention.
    If (flg = -1 And PluginApp.Form.WindowState <> FormWindowState.Maximized) Or flg = 1 Then
      PluginApp.Form.WindowState = FormWindowState.Maximized
    Else
      PluginApp.Form.WindowState = FormWindowState.Normal
    End If
  End Sub

  ''' <summary>
  ''' メインウィンドウの最小化を行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub MinimizeWindow()
    PluginApp.Form.WindowState = FormWindowState.Minimized
  End Sub

  ''' <summary>
  ''' ログに切り替えます.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub LogMode(Optional ByVal flg As Integer = -1)
    ' Switching the log on focuses the log; switching it off focuses the current list. The log is
    ' repainted in both cases.
    If (flg = -1 And Me.Filer.LogMode = False) Or flg = 1 Then
      Me.Filer.LogMode = True
      Log.Focus()
    Else
      Me.Filer.LogMode = False
      Current.Focus()
    End If
    Me.Filer.Log.Refresh()
  End Sub

  ''' <summary>
  ''' メニューを表示します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Menu(ByVal menuname As String)
    Me.Filer.ShowMenu(menuname)
  End Sub

  ''' <summary>
  ''' 左側の最大化を行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub MaximizeLeft(Optional ByVal flg As Integer = -1)
    ' Does nothing when the Filer is narrower than 300 pixels. Maximizing puts the splitter 200
    ' pixels from the right edge (for a width of 1000, at 800) and refits the left columns.
    ' Restoring centers the splitter at Width / 2 and refits both lists.
    If Me.Filer.Width >= 300 Then
      With Filer
        If (flg = -1 And .MaximizeFileList = False) Or flg = 1 Then
          .splFile.SplitterDistance = .Width - 200
          AutoAdjustColumn(.filLeft)
          .MaximizeFileList = True
        Else

          .splFile.SplitterDistance = CInt(.Width / 2)
          AutoAdjustColumn(.filLeft)
          AutoAdjustColumn(.filRight)
          .MaximizeFileList = False
        End If
      End With
    End If
  End Sub

  ''' <summary>
  ''' 右側の最大化を行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub MaximizeRight(Optional ByVal flg As Integer = -1)
    If Me.Filer.Width >= 300 Then
      With Filer
        If (flg = -1 And .MaximizeFileList = False) Or flg = 1 Then
          ' Mirror of MaximizeLeft: the splitter moves to 200, giving the right list the rest of
          ' the width.
          .splFile.SplitterDistance = 200
          AutoAdjustColumn(.filRight)
          .MaximizeFileList = True
        Else
          .splFile.SplitterDistance = CInt(Filer.Width / 2)
          AutoAdjustColumn(.filLeft)
          AutoAdjustColumn(.filRight)
          .MaximizeFileList = False
        End If
      End With
    End If
  End Sub
#End Region

#Region "カラム操作"
  ''' <summary>
  ''' Rebuilds the list's columns from View/Columns in configuration order, one column per entry,
  ''' with Index equal to its position. AutoAdjustColumn relies on this one-to-one order.
  ''' </summary>
  Public Sub InitColumn(ByVal fil As FileListBox, Optional ByVal max As Boolean = False)
    If fil.Columns Is Nothing Then Return
    fil.Columns.Clear()
    Dim i As Integer = 0
    Dim a As Integer = 0
    Dim column As FileListColumn


    For Each conf As Config In MyConfig.Item("View/Columns").Items
      column = New FileListColumn
      With column
        .Align = Windows.Forms.HorizontalAlignment.Left
        .Width = conf.Item("Width").Value
        .Index = i


        ' A Type not listed here leaves Style and Text as the new column had them.
        Select Case (conf.Item("Type").Value)
          Case "Icon"
            .Style = FileListColumnStyle.Icon
            .Text = ""
          Case "FileName"
            .Style = FileListColumnStyle.FileName
            .Text = "ファイル名"
          Case "FileBaseName"
            .Style = FileListColumnStyle.FileBaseName
            .Text = "ファイル名"
          Case "FileExtension"
            .Style = FileListColumnStyle.FileExtension
            .Text = "種類"
          Case "Length"
            .Align = Windows.Forms.HorizontalAlignment.Right
            .Style = FileListColumnStyle.Length
            .Text = "サイズ"
          Case "LengthL"
            .Align = Windows.Forms.HorizontalAlignment.Right
            .Style = FileListColumnStyle.LengthL
            .Text = "サイズ"
          Case "CreateTime"
            .Style = FileListColumnStyle.CreateTime
            .Text = "作成日時"
          Case "LastWriteTime"
            .Style = FileListColumnStyle.LastWriteTime
            .Text = "更新日時"
          Case "CreateTimeS"
            .Style = FileListColumnStyle.CreateTimeS
            .Text = "作成日時"
          Case "LastWriteTimeS"
            .Style = FileListColumnStyle.LastWriteTimeS
            .Text = "更新日時"
          Case "Attribute"
            .Style = FileListColumnStyle.Attribute
            .Text = "属性"
          Case "Information"
            .Style = FileListColumnStyle.Information
            .Text = ""
        End Select
        ' Widths below 12 pixels are raised to 12.
        If .Width < 12 Then .Width = 12
      End With

      fil.Columns.Add(column)
      i += 1
    Next

    AutoAdjustColumn(fil)
  End Sub

  ''' <summary>
  ''' Picks one column style to stretch over the remaining width, sizes every other column from the
  ''' configuration, and enforces a 12-pixel minimum. With FileList/AutoAdjustColumn off, only icon
  ''' widths are recalculated.
  ''' </summary>
  Public Sub AutoAdjustColumn(ByVal fil As FileListBox, Optional ByVal style As FileListColumnStyle = FileListColumnStyle.None)
    Dim temp As FileListColumnStyle = style
    If fil.Columns Is Nothing Then Return

    If MyConfig.Item("FileList/AutoAdjustColumn").Value Then
      Dim total As Integer
      Dim width As Integer
      Dim scroll As Integer
      Dim i As Integer


      ' When no style is requested, an Information column takes the stretch if any item has
      ' non-empty Infomation text.
      If fil.Items IsNot Nothing And temp = FileListColumnStyle.None Then
        For Each c As FileListColumn In fil.Columns
          If c.Style = FileListColumnStyle.Information Then
            For Each item2 As FileItem In fil.Items
              If item2.Infomation.Length > 0 Then
                temp = FileListColumnStyle.Information
                Exit For
              End If
            Next
            Exit For
          End If
        Next
      End If
      total = 0
      ' Scrollbar width is reserved only when FileList/ScrollBar is on.
      scroll = IIf(MyConfig.Item("FileList/ScrollBar").Value = True, fil.ScrollBarWidth, 0)


      For Each conf As Config In MyConfig.Item("View/Columns").Items
        Select Case CStr(conf.Item("Type").Value)
          Case "FileName"
            ' Otherwise the first FileName or FileBaseName column is the one that stretches, and
            ' its width is left out of the total; any later such column counts as fixed.
            If temp = FileListColumnStyle.None Then
              temp = FileListColumnStyle.FileName
            Else
              total += conf.Item("Width").Value
            End If
          Case "FileBaseName"
            If temp = FileListColumnStyle.None Then
              temp = FileListColumnStyle.FileBaseName
            Else
              total += conf.Item("Width").Value
            End If
          Case "Information"
            If temp <> FileListColumnStyle.Information Then
              total += conf.Item("Width").Value
            End If
          ' Icon columns count as 12, 16 or the thumbnail size instead of their configured width.
          Case "Icon"
            If Not fil.ThumbnailMode Then
              If MyConfig.Item("Icon/SmallIcon").Value = True Then
                total += 12
              Else
                total += 16
              End If
            Else
              total += MyConfig.Item("Icon/ThumbnailSize").Value
            End If
          Case Else
            total += conf.Item("Width").Value
        End Select
      Next
      Dim c2 As FileListColumn
      i = 0
      ' Example: a list 600 wide with a small icon (12), Length (80), LastWriteTime (120) and a
      ' 17-pixel scrollbar gives a total of 212. The FileName column then gets 600 - 212 - 17 =
      ' 371, or its configured width if that is larger.
      width = fil.Width - total - scroll

      For Each conf As Config In MyConfig.Item("View/Columns").Items
        ' Columns are matched to configuration entries by position, so fil.Columns must hold one
        ' column per View/Columns entry in the same order.
        c2 = fil.Columns.Item(i)

        If temp = c2.Style Then
          If width >= conf.Item("Width").Value Then
            c2.Width = width
          Else
            c2.Width = conf.Item("Width").Value
          End If
        ElseIf c2.Style = FileListColumnStyle.Icon Then
          If Not fil.ThumbnailMode Then
            If MyConfig.Item("Icon/SmallIcon").Value = True Then
              c2.Width = 12
            Else
              c2.Width = 16
            End If
          Else
            c2.Width = MyConfig.Item("Icon/ThumbnailSize").Value
          End If
        Else
          c2.Width = conf.Item("Width").Value
        End If
        If c2.Width < 12 Then c2.Width = 12

        i += 1
      Next

    Else
      ' With auto adjust off, configured widths stay as they are, but icon columns still follow
      ' the current icon mode.
      Dim i As Integer = 0
      Dim c As FileListColumn

      For Each conf As Config In MyConfig.Item("View/Columns").Items
        c = fil.Columns.Item(i)
        If c.Style = FileListColumnStyle.Icon Then
          If Not fil.ThumbnailMode Then
            If MyConfig.Item("Icon/SmallIcon").Value = True Then
              c.Width = 12
            Else
              c.Width = 16
            End If
          Else
            c.Width = MyConfig.Item("Icon/ThumbnailSize").Value
          End If
        End If
        If c.Width < 12 Then c.Width = 12
        i += 1
      Next

    End If

  End Sub
  ''' <summary>
  ''' サムネイル表示にするか取得・設定します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ThumbnailMode(Optional ByVal flg As Integer = -1)
    ' Toggles or sets thumbnail mode (flg works as in MaximizeWindow), then refits the columns,
    ' since the icon column width depends on the mode.
    If (flg = -1 And Current.ThumbnailMode = False) Or flg = 1 Then
      Current.ThumbnailMode = True
    Else
      Current.ThumbnailMode = False
    End If
    AutoAdjustColumn(Current)
    Current.CenterCursor()
  End Sub

#End Region

#Region "その他操作"

  ''' <summary>
  ''' 各種キャッシュを開放します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ClearCache()
    ' Runs only when a Filer is attached, because the completion message is written to its log.
    If _Filer IsNot Nothing Then
      PluginApp.Utils.ClearCache(0)
      Log.Info(GetMessage("Finish").Text)
    End If
  End Sub

  ''' <summary>
  ''' ログウィンドウをクリアします.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ClearLog()
    Log.Items.Clear()
  End Sub

  ''' <summary>
  ''' クリップボードに設定します.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub SetClipboard(ByVal text As String)
    ' The clipboard is cleared first. An empty expansion leaves it empty, since Clipboard.SetText
    ' rejects an empty string.
    Clipboard.Clear()
    text = Macro(text)
    If text.Length > 0 Then
      Clipboard.SetText(text, TextDataFormat.UnicodeText)
    End If
  End Sub

  ''' <summary>
  ''' クリップボードを取得します.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetClipboard() As String
    ' Returns an empty string when the clipboard holds no text.
    If Clipboard.ContainsText Then
      Return Clipboard.GetText(TextDataFormat.UnicodeText)
    End If
    Return ""
  End Function

  ''' <summary>
  ''' ファイルを登録します.
  ''' </summary>
  ''' <returns></returns>
  Public Function FileRegisterDialog() As Boolean
    Dim shortname As String
    ' Matching uses the marked item's uppercased file name. With no selection, or a directory
    ' selected, the default pattern is "*.*".
    If Current.SelectedItem Is Nothing OrElse Current.SelectedItem.IsDirectory Then
      shortname = ""
    Else
      shortname = Current.SelectedItem.FileName.ToUpper
    End If

    Dim fr As New frmFileRegister
    If shortname.Length > 0 Then
      Dim names() As String
      For Each fi As Config In MyConfig.Item("RegisteredFiles").Items
        names = fi.Item("FileName").Value.ToString().Split(",")
        For i As Integer = 0 To names.Length - 1
          names(i) = names(i).Trim.ToUpper
          ' Each entry's comma-separated patterns are trimmed, uppercased and tested with Like.
          ' Exit For leaves only the inner loop, so the last matching entry is the one passed to
          ' the dialog.
          If shortname Like names(i) Then
            fr.Config = fi
            Exit For
          End If
        Next
      Next
      ' When fr.Type is still empty, the default pattern is built from the extension: Report.PDF
      ' gives "*.pdf".
      If fr.Type = "" Then
        fr.FileName = "*" & Current.SelectedItem.FileExtension.ToLower
      End If
    Else
      fr.FileName = "*.*"
    End If

    If fr.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Dim keybinds As Config
      If fr.Config IsNot Nothing Then
        Dim ii As Config
        ' For an existing entry, the binding for the chosen key is updated in the slot named by
        ' ControlCode; if the key has no binding yet, a new one is added.
        ii = fr.Config.Item("KeyBinds").FindChild("Key", fr.Key)

        fr.Config.Item("Type").Value = fr.Type
        fr.Config.Item("FileName").Value = fr.FileName
        If ii IsNot Nothing Then
          ii.Item(fr.ControlCode).Value = fr.Command
        Else
          With PluginApp.Utils.AddKeyBind(fr.Config.Item("KeyBinds"), fr.Key, MyCommandList)
            .Item(fr.ControlCode).Value = fr.Command
          End With
        End If
      Else
        ' Without a match, a new RegisteredFile category is created with a KeyBinds child that is
        ' a list and allows additions.
        With MyConfig.Item("RegisteredFiles").AddCategory("RegisteredFile", "@FirstItemValue")
          .Add("Type", "種類", fr.Type)
          .Add("FileName", "ファイル名", fr.FileName)
          keybinds = .AddCategory("KeyBinds", "キー設定")
          keybinds.List = True
          keybinds.AllowAdd = True
          With PluginApp.Utils.AddKeyBind(keybinds, fr.Key, MyCommandList)
            .Item(fr.ControlCode).Value = fr.Command
          End With
        End With
      End If

      ' The key binding table is rebuilt after the configuration change; its return value is not
      ' used.
      Dim n As String = CreateKeybindTable()

      Return True
    End If
    Throw New PluginCancelException
  End Function

  ''' <summary>
  ''' ディレクトリの登録を行います.
  ''' </summary>
  ''' <returns></returns>
  Public Function PathRegisterDialog() As Boolean
    ' Only a real directory under the cursor, not the parent entry, can be registered, and a path
    ' already in RegisteredPaths is refused.
    If CurrentItem Is Nothing OrElse _
       CurrentItem.IsParent OrElse _
       CurrentItem.IsDirectory = False Then
      PluginMessage.Show(GetMessage("NotSelectedDirectoryError"))
      Throw New PluginCancelException
    End If

    If MyConfig.Item("RegisteredPaths").Items.Find("Path", CurrentItem.FullName) IsNot Nothing Then
      PluginMessage.Show(GetMessage("AllReadyRegistered"))
      Throw New PluginCancelException
    End If


    Dim pr As New frmPathRegister
    ' When the name starts with a letter, that letter, uppercased, is proposed as the shortcut
    ' key.
    If Char.IsLetter(CurrentItem.FileName(0)) Then
      pr.ShortCutKey = CurrentItem.FileName.Substring(0, 1).ToUpper
    End If
    pr.ShortCutName = CurrentItem.FileName
    pr.Path = CurrentItem.FullName
    If pr.ShowDialog() = Windows.Forms.DialogResult.OK Then
      With MyConfig.Item("RegisteredPaths").AddCategory("RegisteredPath", "@FirstItemValue")
        .Add("Name", "名前", pr.ShortCutName)
        .Add("Shortcut", "ショートカット", pr.ShortCutKey.ToUpper)
        .Add("Path", "場所", CurrentItem.FullName, ConfigTypes.DirectoryName)
      End With

      Return True
    End If
    Throw New PluginCancelException
  End Function

  ''' <summary>
  ''' ディレクトリの容量表示を行います.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub DirectoryInformation()
    Dim item As FileItem
    Dim sacpercluster As UInt32
    Dim bytspershector As UInt32
    Dim freecluster As UInt32
    Dim totalcluster As UInt32
    Dim filecount, dircount As Integer
    Dim use, total As Long
    Dim blocksize As Integer
    Dim path As PathValidator
    Dim result As Boolean = False

    If Current.SelectedItem Is Nothing Then
      PluginMessage.Show(GetMessage("NotSelectedError"))
      Return
    End If


    ' Shows a cancelable progress message and disables the main form while the marked directories
    ' are scanned. Each directory gets its byte total in Length and a usage summary in Infomation.
    Dim bar As MessageForm = PluginMessage.ProcessStop(GetMessage("DirectoryCalculat"), "")

    blocksize = 1
    path = New PathValidator(Current.Path)

    PluginApp.Form.Enabled = False

    Try

      ' GetDiskFreeSpace returns sectors per cluster and bytes per sector for the drive root, and
      ' their product is the cluster size. If the call fails, the block size stays 1 and the used
      ' size equals the byte total.
      result = GetDiskFreeSpace(path.PathRoot, _
                                sacpercluster, bytspershector, _
                                freecluster, totalcluster)

      If result Then
        blocksize = sacpercluster * bytspershector
      End If

      For Each item In Current.SelectedItems
        filecount = 0
        dircount = 0
        If item.IsDirectory Then
          ' Each marked directory is read through a DirectoryReader. Files add to the totals, and
          ' directories other than the parent entry are counted.
          Dim dr As New DirectoryReader(item.FullName, "*", Records.RecordsLib.FileItemsSortType.None, False)
          Dim i As Integer
          total = 0
          use = 0
          i = 0
          Do

            Dim f As FileItem = dr.Read
            If f Is Nothing Then Exit Do

            If f.IsDirectory = False Then
              Dim l As Long = f.Length
              total += l
              ' Used space rounds each file up to whole clusters. With 4096-byte clusters, a
              ' 5000-byte file counts (5000 + 4095) \ 4096 = 2 clusters, or 8192 bytes; an empty
              ' file counts 0.
              use += ((l + blocksize - 1) \ blocksize) * blocksize
              filecount += 1
            Else
              If f.IsParent = False Then
                dircount += 1
              End If
            End If

            i += 1
            ' Every 101 entries, the progress text shows the current file name, the cancel state
            ' is checked, and pending UI events are processed.
            If i > 100 Then
              i = 0
              bar.SubMessage = f.FileName
              If bar.Result = MessageResult.Cancel Then
                Exit Do
              End If
              Application.DoEvents()
            End If

          Loop

          ' A cancel stops the scan before the partial totals are written to the item.
          If bar.Result = MessageResult.Cancel Then Exit For

          item.Length = total
          item.Infomation = String.Format("{0} Use({1} Files,{2} Dirs)", _
                                          GetSizeTextDetail(use), filecount, dircount)
        End If
        If bar.Result = MessageResult.Cancel Then Exit For

      Next
    Catch ex As Exception
      PluginMessage.Show(GetMessage("UnknownError", ex.Message))
    End Try

    ' The catch above shows any error and does not rethrow, so the form is re-enabled and the
    ' progress window closed afterwards.
    PluginApp.Form.Enabled = True

    CType(bar, Form).Close()

    ClearAll()
    ' Columns are refitted so the Information column can widen for the new text.
    AutoAdjustColumn(Current)
  End Sub

#End Region

#Region "スライドショー"
  ''' <summary>
  ''' Creates a viewer plugin by name and fills it with every non-directory item from the current
  ''' list that the viewer supports, starting at the first. If none is supported, NotSelectedError
  ''' is raised.
  ''' </summary>
  Public Sub SlideShow(ByVal name As String)
    Dim view As ViewerBase
    view = PluginApp.Plugins.CreateControl(name)
    If view Is Nothing Then
      Throw New PluginException(GetMessage("ViewerNotFound"))
    End If
    Me.Filer.RegisterViewer(view)
    view.Type = ""
    view.ParentPlugin = Me.Filer

    For Each item As FileItem In Current.Items
      If item.IsDirectory = False AndAlso view.IsSupport(item.FullName) Then
        view.Items.Add(item)
      End If
    Next

    If view.Items.Count = 0 Then
      Throw New PluginException(GetMessage("NotSelectedError"))
    End If

    PluginApp.Plugins.LoadControl(view)
    view.SelectedIndex = 0

  End Sub

#End Region

#Region "ビューア"

  ''' <summary>
  ''' Creates the named viewer and hands over the type, line and path set by View. A replacement
  ''' path opens just that file, and a shortcut target opens just the target. Otherwise every
  ''' supported file in the list is loaded, and the viewer starts at the cursor item.
  ''' </summary>
  Public Sub CreateViewer(ByVal name As String)
    Dim view As ViewerBase
    view = PluginApp.Plugins.CreateControl(name)
    If view Is Nothing Then
      Throw New PluginException(GetMessage("ViewerNotFound"))
    End If

    Me.Filer.RegisterViewer(view)
    ' view.Type comes from _ViewerType, which View sets before running the viewer command.
    view.Type = _ViewerType.ToUpper
    view.FilerScript = Me
    view.ParentPlugin = Me.Filer
    view.Line = _Line
    ' _Line is consumed here, so a later viewer does not inherit it.
    _Line = 0

    If _ReplacePath IsNot Nothing Then
      Dim item As FileItem
      item = MyVFS.GetFile(_ReplacePath)
      PluginApp.Plugins.LoadControl(view)
      view.Items.Add(item)
      view.SelectedIndex = 0
      _ReplacePath = Nothing
    Else
      Dim item As FileItem = CurrentItem
      Dim selindex As Integer = 0
      Dim index As Integer = -1
      If _ShortCutItem IsNot Nothing Then
        view.Items.Add(CurrentItem)
        index = 0
      Else
        For Each fi As FileItem In Current.Items
          If fi.IsDirectory = False Then
            If view.IsSupport(fi.FullName) Then
              view.Items.Add(fi)
              ' index counts only the items added, so it is the cursor item's position in the
              ' viewer's list, not in the file list.
              If item Is fi Then
                index = selindex
              End If
              selindex += 1
            End If
          End If
        Next
      End If
      ' If the cursor item is not among the supported files, index stays -1 and NotSelectedError
      ' is raised.
      If index = -1 Then
        Throw New PluginException(GetMessage("NotSelectedError"))
      End If
      PluginApp.Plugins.LoadControl(view)
      view.SelectedIndex = index
    End If

  End Sub

#End Region

#Region "キーバインド"

  Public Function KeyBindsDialog() As Boolean
    Dim kb As New frmKeyBinds
    ' The dialog is shown modeless, so the method returns immediately.
    kb.Show()
    Return True
  End Function

#End Region

#Region "ファイル検索"
  ''' <summary>
  ''' The current list is emptied and marked as a find result before the background search starts
  ''' with the dialog's criteria. The Information column is then given the stretch.
  ''' </summary>
  Public Function FindFileDialog() As Boolean
    Dim find As New frmFindFile
    If find.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Current.Clear()
      Current.IsFindResult = True

      Dim sc As New FilerScriptFindFile(Me.Filer)
      sc.Files = find.Files
      sc.Keywords = find.Keywords
      sc.FindMethod = find.FindMethod
      sc.NotIgnore = find.NotIgnore
      sc.ExtractCondition = find.ExtractCondition
      sc.FromDate = find.FromDate
      sc.ToDate = find.ToDate
      sc.FromSize = find.FromSize
      sc.ToSize = find.ToSize
      sc.LogMesesage = find.LogMessage
      MyThreads.Add(sc)
      sc.Start(True)

      AutoAdjustColumn(Current, FileListColumnStyle.Information)
      Return True
    End If
    Throw New PluginCancelException
  End Function

  Public Sub FindFile(ByVal mask As String, Optional ByVal keyword As String = "", _
                      Optional ByVal findmethod As Integer = 0, _
                      Optional ByVal notignore As Boolean = False, _
                      Optional ByVal extractcondition As Integer = 0, _
                      Optional ByVal days As Integer = 0, _
                      Optional ByVal fromsize As Integer = -1, _
                      Optional ByVal tosize As Integer = -1)
    Dim sc As New FilerScriptFindFile(Me.Filer)

    Try
      Dim files As New List(Of String)
      Dim keywords As New List(Of String)

      ' Masks are split on commas or spaces, trimmed and uppercased; empty pieces are dropped.
      For Each file As String In mask.Split(","c, " "c)
        If file.Trim.Length > 0 Then
          files.Add(file.Trim.ToUpper)
        End If
      Next

      keywords = New List(Of String)
      For Each key As String In keyword.Split(" ")
        If key.Trim.Length > 0 Then

          ' Unless notignore is set or findmethod is 2, each keyword is normalized: uppercased,
          ' hiragana converted to katakana, then full-width converted to half-width. For example,
          ' "ｆｏｏ" becomes "FOO".
          If Not notignore AndAlso findmethod <> 2 Then
            key = key.ToUpper()
            key = StrConv(key, VbStrConv.Katakana)
            key = StrConv(key, VbStrConv.Narrow)
          End If
          keywords.Add(key)
        End If
      Next

      Current.Clear()
      Current.IsFindResult = True
      sc.Files = files
      sc.Keywords = keywords
      sc.FindMethod = findmethod
      sc.NotIgnore = notignore
      sc.ExtractCondition = extractcondition
      ' days limits the search to files newer than now minus that many days. Sizes are given in
      ' KB, so 10 becomes 10240 bytes, and a negative size sets no bound.
      If days > 0 Then
        sc.FromDate = Now.AddDays(-days)
      End If
      If fromsize >= 0 Then
        sc.FromSize = fromsize * 1024L
      End If
      If tosize >= 0 Then
        sc.ToSize = tosize * 1024L
      End If
      sc.LogMesesage = ""
    Catch ex As Exception
      Throw New PluginException(GetMessage("UnknownError", ex.Message))
    End Try
    MyThreads.Add(sc)
    sc.Start(True)

    AutoAdjustColumn(Current, FileListColumnStyle.Information)
  End Sub
#End Region

#Region "ショートカット"
  Public Sub CreateShortcut(Optional ByVal srcpath As String = "", Optional ByVal dstpath As String = "")
    ' With no arguments, the cursor item gets a shortcut in the other pane named after its base
    ' name plus ".lnk", after checks on the selection, virtual listings and find results. Explicit
    ' paths skip these checks.
    If srcpath = "" And dstpath = "" Then
      If Current.SelectedItem Is Nothing Then
        Throw New PluginException(GetMessage("NotSelectedError"))
      End If

      If Current.SelectedItems.Virtual Then
        Throw New PluginException(GetMessage("CurrentIsVirtualDirectory"))
      End If

      If Opposite.SelectedItems.Virtual Then
        Throw New PluginException(GetMessage("OppositeIsVirtualDirectory"))
      End If

      If Opposite.IsFindResult Then
        Throw New PluginException(GetMessage("OppositeIsFindResult"))
      End If

      srcpath = CurrentItem.FullName
      dstpath = AddSep(Opposite.Path) & CurrentItem.FileBaseName & ".lnk"
    End If
    Dim wsh, obj As Object
    wsh = CreateObject("Scripting.FileSystemObject")
    obj = CreateObject("WScript.Shell")
    ' WScript.Shell creates and saves the .lnk file; the target's folder becomes its working
    ' directory.
    obj = obj.CreateShortcut(dstpath)
    obj.TargetPath = srcpath
    obj.WorkingDirectory = Path.GetDirectoryName(srcpath)
    obj.Save()
    obj = Nothing
    _RequestReload = True

  End Sub
#End Region

#Region "属性"
  ''' <summary>
  ''' Uses the marked item's real path obtained through MyVFS.Get, or the macro-expanded argument
  ''' when one is given.
  ''' </summary>
  Public Function PropertyDialog(Optional ByVal path As String = "") As Boolean
    If path.Length = 0 Then
      If Current.SelectedItem Is Nothing Then
        PluginMessage.Show(GetMessage("NotSelectedError"))
        Throw New PluginCancelException
      End If
      path = MyVFS.Get(Current.SelectedItem.FullName)
    Else
      path = ChompQ(Macro(path))
    End If

    Dim shInfo As SHELLEXECUTEINFO
    shInfo = New SHELLEXECUTEINFO
    ' cbSize must equal the structure's marshalled size for ShellExecuteEx to accept it.
    shInfo.cbSize = Marshal.SizeOf(shInfo)
    shInfo.fMask = &H44C

    shInfo.hWnd = IntPtr.Zero
    shInfo.lpFile = path
    ' The "properties" verb opens the shell Properties dialog for the file. A False return is
    ' reported and cancels.
    shInfo.lpVerb = "properties"
    shInfo.lpParameters = ""
    shInfo.lpDirectory = ""
    shInfo.nShow = 0
    shInfo.hInstApp = IntPtr.Zero
    shInfo.lpIDList = IntPtr.Zero
    shInfo.lpClass = ""
    shInfo.hkeyClass = IntPtr.Zero
    shInfo.dwHotKey = 0
    shInfo.hIcon = IntPtr.Zero
    shInfo.hProcess = IntPtr.Zero


    If Not ShellExecuteEx(shInfo) Then
      PluginMessage.Show(GetMessage("UnknownError", "プロパティ取得エラー"))
      Throw New PluginCancelException
    End If
    Return True
  End Function
#End Region

#Region "ドラッグ&ドロップ"

  ''' <summary>
  ''' Builds a FileDrop data object from the real paths of the marked items and starts a drag that
  ''' allows copy or move. Nothing happens when no item is marked.
  ''' </summary>
  Public Sub Drag()
    If Current.SelectedItems.Count = 0 Then Return
    Dim dataObj As DataObject
    Dim filenames(Current.SelectedItems.Count - 1) As String
    For k As Integer = 0 To Current.SelectedItems.Count - 1
      filenames(k) = MyVFS.Get(Current.SelectedItems.Item(k).FullName)
    Next
    dataObj = New DataObject(DataFormats.FileDrop, filenames)
    Current.DoDragDrop(dataObj, DragDropEffects.Copy Or DragDropEffects.Move)
  End Sub
#End Region

#Region "ドライブリストを消す"

  ''' <summary>
  ''' DriveList, Separator and ShellMenuItem have empty bodies. Invoked through ExecuteCommand, they
  ''' only lead to the refresh that follows every invoked method.
  ''' </summary>
  Public Sub DriveList()

  End Sub

#End Region

#Region "セパレータ"

  Public Sub Separator()

  End Sub

#End Region

#Region "シェルメニュー"

  Public Sub ShellMenuItem()

  End Sub

#End Region

#Region "Columns"

  ''' <summary>
  ''' Writes the current list's column widths back to View/Columns, matched by position.
  ''' </summary>
  Public Sub SaveColumns()
    Dim i As Integer = 0
    Dim c As FileListColumn
    For Each conf As Config In MyConfig.Item("View/Columns").Items
      c = Current.Columns(i)
      conf.Item("Width").Value = c.Width
      i += 1
    Next
  End Sub

  ''' <summary>
  ''' Rebuilds the columns of both lists from the configuration.
  ''' </summary>
  Public Sub ResetColumns()
    InitColumn(Filer.filLeft)
    InitColumn(Filer.filRight)
  End Sub

#End Region

#Region "ディレクトリ比較"
  ''' <summary>
  ''' Works like FindFileDialog: the current list is emptied and marked as a find result before a
  ''' background comparison fills it.
  ''' </summary>
  Public Function DirectoryCompareDialog() As Boolean
    Dim dc As New frmDirectoryCompare
    If dc.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Current.Clear()
      Current.IsFindResult = True

      Dim sc As New FilerScriptDirectoryCompare(Me.Filer)

      sc.DateOption = dc.DateOption
      sc.SizeOption = dc.SizeOption
      sc.Exist = dc.Exist
      sc.NotExist = dc.NotExist
      sc.Dir = dc.Dir
      MyThreads.Add(sc)
      sc.Start(True)

      AutoAdjustColumn(Current, FileListColumnStyle.Information)
      Return True
    End If
    Throw New PluginCancelException
  End Function

  ''' <summary>
  ''' Script form of DirectoryCompareDialog with the options passed directly.
  ''' </summary>
  Public Sub DirectoryCompare(ByVal dateoption As Integer, ByVal sizeoption As Integer, _
                              ByVal exist As Boolean, ByVal notexist As Boolean, ByVal dir As Boolean)

    Current.Clear()
    Current.IsFindResult = True

    Dim sc As New FilerScriptDirectoryCompare(Me.Filer)

    sc.DateOption = dateoption
    sc.SizeOption = sizeoption
    sc.Exist = exist
    sc.NotExist = notexist
    sc.Dir = dir
    MyThreads.Add(sc)
    sc.Start(True)

    AutoAdjustColumn(Current, FileListColumnStyle.Information)
  End Sub
#End Region

#Region "ファイル作成"
  ''' <summary>
  ''' Rejects virtual and find-result listings, then creates the file, reloads, and puts the cursor
  ''' on the new file.
  ''' </summary>
  Public Function CreateFileDialog() As Boolean
    If Current.SelectedItems.Virtual Then
      PluginMessage.Show(GetMessage("CurrentIsVirtualDirectory"))
      Throw New PluginCancelException()
    End If

    If Current.IsFindResult Then
      PluginMessage.Show(GetMessage("CurrentIsFindResult"))
      Throw New PluginCancelException()
    End If

    Dim cf As New frmCreateFile
    If cf.ShowDialog() = Windows.Forms.DialogResult.OK Then
      CreateFile(cf.FileName, cf.Template)
      Reload(True)
      Current.SetCursorPosition(cf.FileName)
      Return True
    End If
    Throw New PluginCancelException()
  End Function

  Public Sub CreateFile(ByVal filename As String, Optional ByVal templatefile As String = "")
    Dim n As String
    filename = ChompQ(Macro(filename))

    ' The target path is the expanded name combined with the current path.
    n = MyVFS.Combine(Current.Path, filename)
    If Current.SelectedItems.Virtual Then
      Throw New PluginException(GetMessage("CurrentIsVirtualDirectory"))
    End If

    If Current.IsFindResult Then
      Throw New PluginException(GetMessage("CurrentIsFindResult"))
    End If

    If templatefile = "" Then
      If MyVFS.Exists(n) Then
        Throw New PluginException(GetMessage("AllReadyExists", filename))
      End If
      ' Without a template, an empty file is created and its handle closed at once.
      Dim sw As FileStream = File.Create(n)
      sw.Close()
    Else
      If MyVFS.Exists(n) Then
        Throw New PluginException(GetMessage("AllReadyExists", filename))
      End If
      ' With a template, the file is copied from the Template folder beside the executable through
      ' the two-path form of Copy, which runs synchronously and requests a reload.
      Copy(MyVFS.Combine(Application.StartupPath, "Template") & "\" & templatefile, n)
    End If
    _RequestReload = True
  End Sub


#End Region

#Region "カーソル位置の設定"
  Public Sub SetCursorPosition(ByVal filename As String)
    Current.SetCursorPosition(filename)
  End Sub
#End Region

#Region "描画"

  ''' <summary>
  ''' Refreshes the selection summary, then repaints the Filer.
  ''' </summary>
  Public Sub Refresh()
    Filer.RefreshSelectedInfo()
    Filer.Refresh()
  End Sub

#End Region

#Region "何もしない"
  Public Sub Nop()

  End Sub

#End Region

#Region "オンラインヘルプ作成"
  ''' <summary>
  ''' Builds an HTML table for the chosen kind of help and puts it on the clipboard. Canceling the
  ''' selector leaves the clipboard untouched.
  ''' </summary>
  Public Sub CreateHelpDialog()
    Dim items As New List(Of Windows.Forms.ListViewItem)
    Dim selected As Windows.Forms.ListViewItem
    Dim item1, item2, item3, item4, item5 As Windows.Forms.ListViewItem
    Dim html As String

    item1 = New Windows.Forms.ListViewItem("ファイラ・コマンド")
    item2 = New Windows.Forms.ListViewItem("ファイラ・メニュー")
    item3 = New Windows.Forms.ListViewItem("ファイラ・ツールバー")
    item4 = New Windows.Forms.ListViewItem("テキストビュア・コマンド")
    item5 = New Windows.Forms.ListViewItem("イメージビュア・コマンド")
    item1.Tag = 1
    item2.Tag = 2
    item3.Tag = 3
    item4.Tag = 4
    item5.Tag = 5
    items.Add(item1)
    items.Add(item2)
    items.Add(item3)
    items.Add(item4)
    items.Add(item5)

    selected = PluginMessage.Selector("作成するヘルプの選択", _
            "種類,400", _
            items, "ヘルプ作成")
    html = ""
    If selected IsNot Nothing Then
      Select Case selected.Tag
        Case 1
          html = CreateKeyHelpMain(MyConfig.Item("KeyBinds").Items, True)
        Case 2
          html = CreateMenuHelpMain(MyConfig.Item("Menus").Items, True)
        Case 3
          html = CreateToolbarHelpMain(MyConfig.Item("Toolbar").Items, True)
        Case 4
          ' Viewer help uses the KeyBinds of the named plugin and omits links.
          Dim p As Plugin = PluginApp.Plugins.FindPlugin("TextViewer")
          html = CreateKeyHelpMain(p.Config.Item("KeyBinds").Items, False)
        Case 5
          Dim p As Plugin = PluginApp.Plugins.FindPlugin("ImageViewer")
          html = CreateKeyHelpMain(p.Config.Item("KeyBinds").Items, False)
      End Select
      Clipboard.Clear()
      Clipboard.SetText(html)
    End If
  End Sub

  Public Function CreateKeyHelpMain(ByVal items As ConfigCollenction, ByVal link As Boolean) As String
    Dim commandlist As ConfigItemCollection
    Dim result As String = ""

    result &= "    <h2>キーバインド一覧</h2>" & ControlChars.CrLf
    result &= "    <div>" & ControlChars.CrLf
    result &= "        <table class=""simple"">" & ControlChars.CrLf
    result &= "            <tr>" & ControlChars.CrLf
    result &= "                <th class=""simple"">キーバインド</th>" & ControlChars.CrLf
    result &= "                <th class=""simple"">機能</th>" & ControlChars.CrLf
    result &= "                <th class=""simple"">実行コマンド</th>" & ControlChars.CrLf
    result &= "            </tr>" & ControlChars.CrLf

    ' Command descriptions come from the DefaultValues of the first entry's Normal slot, so items
    ' must hold at least one entry.
    commandlist = items.Item(0).Item("Normal").DefaultValues

    Dim key As String
    Dim item As ConfigItem
    For Each conf As Config In items
      ' The key code is mapped to display text through PluginApp.KeyList, and each non-empty
      ' modifier slot produces one row.
      item = PluginApp.KeyList.Item(conf.Item("Key").Value)
      key = item.Text

      If conf.Item("Normal").Value <> "" Then
        result &= CreateKeyHelpSub(key, "", conf.Item("Normal").Value, commandlist, link)
      End If
      If conf.Item("Shift").Value <> "" Then
        result &= CreateKeyHelpSub(key, "Shift", conf.Item("Shift").Value, commandlist, link)
      End If
      If conf.Item("Control").Value <> "" Then
        result &= CreateKeyHelpSub(key, "Control", conf.Item("Control").Value, commandlist, link)
      End If
      If conf.Item("ShiftControl").Value <> "" Then
        result &= CreateKeyHelpSub(key, "Shift+Ctrl", conf.Item("ShiftControl").Value, commandlist, link)
      End If
      If conf.Item("Alt").Value <> "" Then
        result &= CreateKeyHelpSub(key, "Alt", conf.Item("Alt").Value, commandlist, link)
      End If

    Next

    result &= "        </table>" & ControlChars.CrLf
    result &= "    </div>" & ControlChars.CrLf

    Return result
  End Function

  Private Function CreateKeyHelpSub(ByVal key As String, ByVal ctrlcode As String, ByVal command As String, ByVal commandlist As ConfigItemCollection, ByVal link As Boolean) As String
    Dim ci As ConfigItem
    Dim desctext, result, commandbase As String
    Dim i As Integer
    Dim commandname As String = ""

    desctext = ""
    commandbase = command

    ' The command name is the text before the first "(": View("TEXT") gives View, and a command
    ' without parentheses is its own name.
    i = commandbase.IndexOf("(")
    result = ""

    If i >= 0 Then
      commandname = commandbase.Substring(0, i)
    Else
      commandname = commandbase
    End If

    ' Lookup tries the full command first, then the bare name when there is no match or no
    ' description. If neither is found, the row says -VBScript-.
    ci = commandlist.Find(command)

    If ci Is Nothing OrElse ci.Description.Length = 0 Then
      ci = commandlist.Find(commandname)
    End If

    If ci IsNot Nothing Then
      desctext = ci.Description
    Else
      desctext = "-VBScript-"
    End If
    If ctrlcode.Length > 0 Then ctrlcode &= " + "

    ' Ampersands are escaped first, so the entities added for < and > are not escaped a second
    ' time.
    command = command.Replace("&", "&amp;")
    command = command.Replace("<", "&lt;")
    command = command.Replace(">", "&gt;")

    result &= "            <tr>" & ControlChars.CrLf
    result &= "                <td class=""simple"">" & ctrlcode & key & "</td>" & ControlChars.CrLf
    result &= "                <td class=""simple"">" & desctext & "</td>" & ControlChars.CrLf
    ' The link points to the script reference page named after the command. With link False, this
    ' table writes no command cell.
    If link Then
      result &= "                <td class=""simple""><a href=""../060スクリプト/010クラス/FilerScript/" & commandname & ".html"">" & command & "</a></td>" & ControlChars.CrLf
    End If
    result &= "            </tr>" & ControlChars.CrLf

    Return result
  End Function

  Public Function CreateMenuHelpMain(ByVal items As ConfigCollenction, ByVal link As Boolean) As String
    Dim commandlist As ConfigItemCollection
    Dim result As String = ""
    Dim name As String
    commandlist = items.Item(0).Item("MenuItems/MenuItem/Command").DefaultValues

    For Each conf As Config In items
      name = conf.Item("Name").Value
      ' A menu name such as "File(F)" is shown as "File"; a "(" at position 0 is kept.
      If name.IndexOf("(") > 0 Then
        name = name.Substring(0, name.IndexOf("("))
      End If
      result &= "    <h2>" & name & "メニュー</h2>" & ControlChars.CrLf
      result &= "    <div>" & ControlChars.CrLf
      result &= "        <table class=""simple"">" & ControlChars.CrLf
      result &= "            <tr>" & ControlChars.CrLf
      result &= "                <th class=""simple"">メニュー項目</th>" & ControlChars.CrLf
      result &= "                <th class=""simple"">機能</th>" & ControlChars.CrLf
      result &= "                <th class=""simple"">実行コマンド</th>" & ControlChars.CrLf
      result &= "            </tr>" & ControlChars.CrLf

      For Each conf2 As Config In conf.Item("MenuItems").Items
        ' Separator entries named "-" are skipped.
        If conf2.Item("Name").Value <> "-" Then
          result &= CreateMenuHelpSub(conf2.Item("Name").Value, conf2.Item("Command").Value, commandlist, link)
        End If
      Next

      result &= "        </table>" & ControlChars.CrLf
      result &= "    </div>" & ControlChars.CrLf
    Next

    Return result
  End Function
  ''' <summary>
  ''' Same lookup and escaping as CreateKeyHelpSub; without a link, the command is written as plain
  ''' text.
  ''' </summary>
  Private Function CreateMenuHelpSub(ByVal name As String, ByVal command As String, ByVal commandlist As ConfigItemCollection, ByVal link As Boolean) As String
    Dim ci As ConfigItem
    Dim desctext, commandbase, result As String
    Dim i As Integer
    Dim commandname As String = ""

    desctext = ""
    commandbase = command

    i = commandbase.IndexOf("(")
    result = ""

    If i >= 0 Then
      commandname = commandbase.Substring(0, i)
    Else
      commandname = commandbase
    End If

    ci = commandlist.Find(command)
    If ci Is Nothing OrElse ci.Description.Length = 0 Then
      ci = commandlist.Find(commandname)
    End If
    command = command.Replace("&", "&amp;")
    command = command.Replace("<", "&lt;")
    command = command.Replace(">", "&gt;")

    If ci IsNot Nothing Then
      desctext = ci.Description
    Else
      desctext = "-VBScript-"
    End If

    result &= "            <tr>" & ControlChars.CrLf
    result &= "                <td class=""simple"">" & name & "</td>" & ControlChars.CrLf
    result &= "                <td class=""simple"">" & desctext & "</td>" & ControlChars.CrLf
    If link Then
      result &= "                <td class=""simple""><a href=""../060スクリプト/010クラス/FilerScript/" & commandname & ".html"">" & command & "</a></td>" & ControlChars.CrLf
    Else
      result &= "                <td class=""simple"">" & command & "</td>" & ControlChars.CrLf
    End If

    result &= "            </tr>" & ControlChars.CrLf

    Return result
  End Function

  ''' <summary>
  ''' Builds the toolbar table with description and command columns. Separators are skipped, and
  ''' descriptions come from the first entry's Command defaults.
  ''' </summary>
  Public Function CreateToolbarHelpMain(ByVal items As ConfigCollenction, ByVal link As Boolean) As String
    Dim commandlist As ConfigItemCollection
    Dim result As String = ""

    commandlist = items.Item(0).Item("Command").DefaultValues

    result &= "    <h2>ツールバー</h2>" & ControlChars.CrLf
    result &= "    <div>" & ControlChars.CrLf
    result &= "        <table class=""simple"">" & ControlChars.CrLf
    result &= "            <tr>" & ControlChars.CrLf
    result &= "                <th class=""simple"">機能</th>" & ControlChars.CrLf
    result &= "                <th class=""simple"">実行コマンド</th>" & ControlChars.CrLf
    result &= "            </tr>" & ControlChars.CrLf

    For Each conf As Config In items
      If conf.Item("Name").Value <> "-" Then
        result &= CreateToolbarHelpSub(conf.Item("Name").Value, conf.Item("Command").Value, commandlist, link)
      End If
    Next

    result &= "        </table>" & ControlChars.CrLf
    result &= "    </div>" & ControlChars.CrLf

    Return result
  End Function
  Private Function CreateToolbarHelpSub(ByVal name As String, ByVal command As String, ByVal commandlist As ConfigItemCollection, ByVal link As Boolean) As String
    Dim ci As ConfigItem
    Dim desctext, commandbase, result As String
    Dim i As Integer
    Dim commandname As String = ""

    desctext = ""
    commandbase = command

    i = commandbase.IndexOf("(")
    result = ""

    If i >= 0 Then
      commandname = commandbase.Substring(0, i)
    Else
      commandname = commandbase
    End If

    ci = commandlist.Find(command)
    If ci Is Nothing OrElse ci.Description.Length = 0 Then
      ci = commandlist.Find(commandname)
    End If
    command = command.Replace("&", "&amp;")
    command = command.Replace("<", "&lt;")
    command = command.Replace(">", "&gt;")

    If ci IsNot Nothing Then
      desctext = ci.Description
    Else
      desctext = "-VBScript-"
    End If

    result &= "            <tr>" & ControlChars.CrLf
    result &= "                <td class=""simple"">" & desctext & "</td>" & ControlChars.CrLf
    If link Then
      result &= "                <td class=""simple""><a href=""../060スクリプト/010クラス/FilerScript/" & commandname & ".html"">" & command & "</a></td>" & ControlChars.CrLf
    Else
      result &= "                <td class=""simple"">" & command & "</td>" & ControlChars.CrLf
    End If
    result &= "            </tr>" & ControlChars.CrLf

    Return result
  End Function
#End Region

#Region "ログ出力"
  ''' <summary>
  ''' _DisableInput is set while the text is expanded, so an &lt;I&gt; macro does not open an input
  ''' prompt, and it is reset in Finally. Info, Warning and Error below work the same way.
  ''' </summary>
  Public Sub Print(ByVal text As String)
    _DisableInput = True
    Try
      Log.Print(Macro(text))
    Finally
      _DisableInput = False
    End Try
  End Sub
  Public Sub Info(ByVal text As String)
    _DisableInput = True
    Try
      Log.Info(Macro(text))
    Finally
      _DisableInput = False
    End Try
  End Sub
  Public Sub Warning(ByVal text As String)
    _DisableInput = True
    Try
      Log.Warning(Macro(text))
    Finally
      _DisableInput = False
    End Try
  End Sub
  Public Sub [Error](ByVal text As String)
    _DisableInput = True
    Try
      Log.Error(Macro(text))
    Finally
      _DisableInput = False
    End Try
  End Sub
#End Region

#Region "設定"

  ''' <summary>
  ''' 設定を行います.
  ''' </summary>
  ''' <returns></returns>
  Public Function ConfigDialog() As Boolean
    PluginApp.ShowConfig()
    Return True
  End Function

#End Region


  ''' <summary>
  ''' The methods from here to Quit are alternative names that forward unchanged to the main
  ''' implementations.
  ''' </summary>
  Public Sub Backup(ByVal type As Integer, Optional ByVal nondelete As Boolean = False)
    Mirroring(type, nondelete)
  End Sub

  Public Function BackupDialog() As Boolean
    Return MirroringDialog()
  End Function

  Public Sub CD(ByVal path As String)
    ChangeDirectory(path)
  End Sub

  Public Function JumpDialog() As String
    Return RegisteredPathDialog()
  End Function

  Public Sub DirectoryCalculatorDialog()
    DirectoryInformation()
  End Sub

  Public Function HelpDialog() As Boolean
    Return KeyBindsDialog()
  End Function

  Public Sub Kill(Optional ByVal path As String = "")
    Delete(path)
  End Sub

  Public Function LogDriveDialog() As String
    Return ChangeDriveDialog()
  End Function

  Public Function LocationHistoryDialog() As String
    Return PathHistoryDialog()
  End Function

  Public Sub MakeDirectory(Optional ByVal path As String = "")
    CreateDirectory(path)
  End Sub

  Public Function MakeDirectoryDialog() As String
    Return CreateDirectoryDialog()
  End Function

  Public Sub Nove(Optional ByVal srcpath As String = "", Optional ByVal dstpath As String = "")
    Move(srcpath, dstpath)
  End Sub

  Public Sub Pack(ByVal type As String, ByVal archive As String, ByVal files As String)
    Compress(type, archive, files)
  End Sub

  Public Function PackDialog() As Boolean
    Return CompressDialog()
  End Function

  Public Sub UnPack(Optional ByVal srcpath As String = "", Optional ByVal dstpath As String = "")
    Extract(srcpath, dstpath)
  End Sub

  Public Function WhereDialog() As Boolean
    Return FindFileDialog()
  End Function

  Public Sub Quit()
    [Exit]()
  End Sub

#Region "マクロ"

  ''' <summary>
  ''' Expands %VAR% environment variables, then replaces each macro written between angle brackets.
  ''' The macro name is uppercased and split on ":"; the first part picks the source, and a second
  ''' part holds flags, or a parameter for I, FOLDERDIALOG and NO. Values are joined with spaces and
  ''' passed through AddQ unless the Q flag is present. Trailing CR and LF are trimmed, and an
  ''' &lt;I&gt; marker opens an input box with the caret at that position.
  ''' </summary>
  Public Function Macro(ByVal value As String, Optional ByVal extract As Boolean = False) As String
    Dim result As String = ""
    Dim input As String = Common.GetMessage("Input").Text
    Dim nopad As String = "0"
    Dim pos As Integer = -1
    Dim suffix As String = ""
    Dim i As Integer
    Dim m As String


    If value Is Nothing Then value = ""
    ' Environment variables are expanded before macros, so "%TEMP%\<F>" works.
    value = Environment.ExpandEnvironmentVariables(value)

    i = 0

    Do While i < value.Length
      m = value.Substring(i, 1)
      'Macro
      If m = "<" Or m = ">" Then
        Dim macroname As String = ""
        Dim r As String = ""
        Dim args() As String
        Dim items As List(Of String)
        Dim defaultitem As String
        Dim fn, basename, ext, dir, noquote, trimsep, trimroot, newline, line As Boolean
        Dim k As Integer

        ' Either bracket opens a macro, and the name runs to the next bracket, uppercased as it is
        ' read. When the second bracket follows immediately, it becomes the name, so "<>" gives
        ' the name ">".
        i += 1
        Do While i < value.Length
          m = value.Substring(i, 1).ToUpper()
          If m = "<" Or m = ">" Then
            If macroname.Length = 0 Then
              macroname = m
            End If
            i += 1
            Exit Do
          End If
          macroname &= m
          i += 1
        Loop


        ' "M:FQ" gives the parts M and FQ. A name with more than one colon yields more than two
        ' parts, and its flags are then ignored.
        args = macroname.Split(":")

        items = New List(Of String)
        If macroname.Length > 0 Then
          Select Case args(0)
            Case "DESKTOP"
              ' The special-folder macros and S expand to folder paths with AddSep applied.
              items.Add(AddSep(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)))
            Case "START"
              items.Add(AddSep(Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)))
            Case "PROGRAMS"
              items.Add(AddSep(Environment.GetFolderPath(Environment.SpecialFolder.Programs)))
            Case "MYDOCUMENTS"
              items.Add(AddSep(Environment.GetFolderPath(Environment.SpecialFolder.Personal)))
            Case "FAVORITES"
              items.Add(AddSep(Environment.GetFolderPath(Environment.SpecialFolder.Favorites)))
            Case "MYMUSIC"
              items.Add(AddSep(Environment.GetFolderPath(Environment.SpecialFolder.MyMusic)))
            Case "MYPICTURES"
              items.Add(AddSep(Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)))
            Case "SYSTEM"
              items.Add(AddSep(Environment.GetFolderPath(Environment.SpecialFolder.System)))
            Case "S"
              items.Add(AddSep(Application.StartupPath))
            ' R is the root of the current path.
            Case "R"
              items.Add(AddSep(MyVFS.GetPathRoot(Current.Path)))
            Case "M", "N", "F", "P"
              ' When View or Edit has set _ReplacePath, M, N, F and P all give that one path, even
              ' N and F. Otherwise something must be marked: N and M list every marked item, while
              ' F and P use the cursor item.
              If _ReplacePath IsNot Nothing Then
                items.Add(_ReplacePath)
              Else
                Dim selitem As FileItem
                If SelectedItems.Count = 0 Then
                  Dim msgitem As PluginMessageItem
                  msgitem = GetMessage("NotSelectedError")
                  Throw New PluginException(msgitem)
                End If
                Select Case args(0)
                  Case "N"
                    For Each selitem In Current.SelectedItems
                      items.Add(selitem.FileName)
                    Next
                  Case "M"
                    For Each selitem In Current.SelectedItems
                      ' With extract True and a virtual listing, M and P use the extracted
                      ' TempPath instead of the archive path.
                      If Not extract Or Not Current.Items.Virtual Then
                        items.Add(selitem.FullName)
                      Else
                        items.Add(selitem.TempPath)
                      End If
                    Next
                  Case "F"
                    If SelectedItem Is Nothing Then Exit Select
                    items.Add(CurrentItem.FileName)
                  Case "P"
                    If SelectedItem Is Nothing Then Exit Select
                    If Not extract Or Not Current.Items.Virtual Then
                      items.Add(CurrentItem.FullName)
                    Else
                      items.Add(CurrentItem.TempPath)
                    End If


                End Select

              End If
            ' C is the current path, or the listing's temporary folder when extract is True and
            ' the listing is virtual.
            Case "C"
              If Not extract Then
                items.Add(AddSep(Current.Path))
              Else
                If Current.Items.Virtual Then
                  items.Add(AddSep(Current.Items.TempPath))
                Else
                  items.Add(AddSep(Current.Path))
                End If
              End If
            Case "O"
              items.Add(AddSep(Opposite.Path))
            Case "NULL"
              items.Add("")
            ' Any other name is passed on as a "<NAME>" token. NO, I, LINE and the three dialogs
            ' are handled by these tokens in the loop below; any other unknown token comes out as
            ' literal text.
            Case Else
              items.Add("<" & args(0) & ">")

          End Select
        End If

        fn = False
        basename = False
        ext = False
        dir = False
        noquote = False
        trimsep = False
        trimroot = False
        newline = False
        line = False
        defaultitem = ""

        ' When there are no values, for example F with no SelectedItem, the macro expands to
        ' nothing.
        If items.Count = 0 Then
          r = ""
          GoTo MacroBreak
        End If

        If args.Length = 2 Then

          Select Case args(0)
            Case "I", "FOLDERDIALOG"
              input = args(1)
            Case "NO"
              nopad = args(1)
            Case Else
              For k = 0 To args(1).Length - 1
                Select Case args(1).Substring(k, 1).ToUpper()
                  Case "F"
                    fn = True
                  Case "R"
                    basename = True
                  Case "E"
                    ext = True
                  Case "D"
                    dir = True
                  Case "Q"
                    noquote = True
                  Case "S"
                    trimsep = True
                  Case "T"
                    trimroot = True
                  Case "N"
                    newline = True
                  Case "L"
                    line = True
                End Select
              Next
          End Select
        End If

        ' Examples: <NO:000> with _No at 7 gives "007". <I:NAME> records the current output length
        ' as the caret position and outputs nothing.
        Dim name As String
        For Each name In items
          Select Case name
            Case "<NO>"
              r = _No.ToString(nopad)
            Case "<I>"
              pos = result.Length
            Case "<LINE>"
              r = _Line
            ' The dialog macros return the chosen path with AddSep applied, and raise
            ' PluginCancelException when the dialog is canceled.
            Case "<SAVEDIALOG>"
              Dim sd As New SaveFileDialog
              sd.InitialDirectory = Current.Path
              sd.Title = "ファイル名を指定して下さい"
              sd.RestoreDirectory = True
              If input.Length > 0 Then
                sd.Title = input
              End If
              If sd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                r = AddSep(sd.FileName)
              Else
                Throw New PluginCancelException
              End If
            Case "<OPENDIALOG>"
              Dim sd As New OpenFileDialog
              sd.InitialDirectory = Current.Path
              sd.Title = "ファイル名を指定して下さい"
              sd.RestoreDirectory = True
              If input.Length > 0 Then
                sd.Title = input
              End If
              If sd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                r = AddSep(sd.FileName)
              Else
                Throw New PluginCancelException
              End If
            Case "<FOLDERDIALOG>"
              Dim sd As New FolderBrowserDialog
              sd.SelectedPath = Current.Path
              sd.ShowNewFolderButton = True
              sd.Description = "ディレクトリ選択"
              If input.Length > 0 Then
                sd.Description = input
              End If
              If sd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                r = AddSep(sd.SelectedPath)
              Else
                Throw New PluginCancelException
              End If
            Case Else
              ' Values are joined with one space, unless N is given, in which case each value ends
              ' with CRLF instead.
              If Not newline Then
                r += IIf(r.Length > 0, " ", "")
              End If

              ' Flags apply in a fixed order: F, R, E, L, D, S, T, then quoting and the line
              ' break. For example, marked items C:\x\a.txt and C:\x\b.txt with <M:FQ> give "a.txt
              ' b.txt".
              If fn Then
                name = MyVFS.GetFileName(name)
              End If
              If basename Then
                name = MyVFS.GetFileNameWithoutExtension(name)
              End If
              If ext Then
                name = MyVFS.GetExtension(name)
              End If
              ' L appends "+" and the line number when _Line is positive.
              If line And _Line > 0 Then
                name &= "+" & _Line
              End If
              If dir Then
                name = AddSep(MyVFS.GetDirectoryName(name))
              End If
              If trimsep Then
                name = name.TrimEnd("\"c)
              End If
              ' T trims the trailing separator except on a drive root: "C:\dir\" becomes "C:\dir",
              ' while "C:\" stays as it is.
              If trimroot And Not name.EndsWith(":\") Then
                name = name.TrimEnd("\"c)
              End If

              name &= suffix

              If Not noquote And name.Length > 0 Then
                name = AddQ(name)
              End If


              If newline Then
                name &= vbCrLf
              End If


              r += name


          End Select
        Next


MacroBreak:


        result &= r
      Else
        result &= m
        i += 1
      End If

    Loop

    ' All trailing CR and LF characters are removed, so the last line break added by N never
    ' survives.
    result = result.TrimEnd(ControlChars.CrLf.ToCharArray())


    If pos >= 0 And _DisableInput = False Then
      result = PluginMessage.Input(input, result, "", pos)

      If result = "" Then
        Throw New PluginCancelException
      End If
    End If

    Return result
  End Function

#End Region

#Region "コマンド実行"

  ''' <summary>
  ''' Set by Print, Info, Warning and Error so that their Macro calls never prompt for input.
  ''' </summary>
  Private _DisableInput As Boolean

  ''' <summary>
  ''' Runs one command. It resets the reload and cursor flags, records the command for the
  ''' ExecuteCommand event, then either calls the bound method or runs the text as script.
  ''' Afterwards it refreshes the Filer and reloads if the command requested it.
  ''' </summary>
  Public Function ExecuteCommand(ByVal cmd As ScriptInvoker) As Boolean

    Try
      _RequestReload = False
      _Command = cmd.Command
      ' The event fires after _RequestReload is reset but before _CursorMoved is cleared. A reload
      ' requested by the event script therefore still counts, while a cursor move made by it does
      ' not.
      MyScript.CallEvent("ExecuteCommand")
      _CursorMoved = False
      If cmd.Method IsNot Nothing Then
        ' Cursor and mark commands take a short path that only repaints the current list, skipping
        ' the drive info refresh and the reload. Exit Try jumps straight to Return True.
        Select Case cmd.MethodName
          Case "CursorUp"
            ' Params(0) is the command's first argument, used here as the select flag.
            CursorUp(cmd.Params(0))
            Current.Refresh()
            Exit Try
          Case "CursorDown"
            CursorDown(cmd.Params(0))
            Current.Refresh()
            Exit Try
          Case "CursorPageUp"
            CursorPageUp(cmd.Params(0))
            Current.Refresh()
            Exit Try
          Case "CursorPageDown"
            CursorPageDown(cmd.Params(0))
            Current.Refresh()
            Exit Try
          Case "CursorTop"
            CursorTop(cmd.Params(0))
            Current.Refresh()
            Exit Try
          Case "CursorEnd"
            CursorEnd(cmd.Params(0))
            Current.Refresh()
            Exit Try
          Case "ReverseFile"
            ReverseFile()
            Current.Refresh()
            Exit Try
          Case "SelectFile"
            SelectFile()
            Current.Refresh()
            Exit Try

        End Select
        ' Any other method is invoked by reflection. Its exceptions arrive wrapped in a
        ' TargetInvocationException and are unwrapped below.
        cmd.Invoke()

        Filer.RefreshSelectedInfo()
        Filer.RefreshDriveInfo()

        If _RequestReload Then
          Reload(True)
        End If

        Filer.Refresh()
      Else
        ' Without a bound method, the text runs as script with ExecutingScript set to True for the
        ' duration. The Filer is checked for Nothing before the refresh steps.
        _ExecutingScript = True
        Try
          PluginApp.Script.Run(cmd.Command)
        Finally
          _ExecutingScript = False
        End Try

        If Filer IsNot Nothing Then
          Filer.RefreshSelectedInfo()
          Filer.RefreshDriveInfo()

          If _RequestReload Then
            Reload(True)
          End If

          Filer.Refresh()
        End If
      End If
    Catch ex As TargetInvocationException
      ' Reflection wrappers are unwrapped so callers see the original exception. Cancels and
      ' plugin errors pass through unchanged, and anything else becomes a PluginException carrying
      ' its message.
      Throw ex.InnerException
    Catch ex As PluginCancelException
      Throw ex
    Catch ex As PluginException
      Throw ex
    Catch ex As Exception
      Throw New PluginException(ex.Message)
    End Try
    Return True
  End Function

  ''' <summary>
  ''' Runs the script stored under Script/Event/&lt;name&gt; when it is not empty, then repaints the
  ''' Filer. Errors are shown in a message box and not rethrown, so an event script cannot abort the
  ''' operation that raised the event.
  ''' </summary>
  Public Sub CallEvent(ByVal eventname As String)
    Try
      Dim conf As Config
      conf = MyConfig.Item("Script/Event/" & eventname)

      If conf.Value <> "" Then
        _ExecutingScript = True
        Try
          PluginApp.Script.Run(CStr(conf.Value))
        Finally
          _ExecutingScript = False
        End Try
        If Filer IsNot Nothing Then
          Filer.Refresh()
        End If
      End If
    Catch ex As TargetInvocationException
      PluginMessage.Show(ex.InnerException.Message, MessageStyle.Exclamation)
    Catch ex As Exception
      PluginMessage.Show(ex.Message, MessageStyle.Exclamation)
    End Try
  End Sub

#End Region

#Region "プロパティ"
  ''' <summary>
  ''' The Filer this script object acts on, set through the Filer property.
  ''' </summary>
  Private _Filer As Filer
#End Region

  ''' <summary>
  ''' For a virtual listing, fetches every entry other than the parent through MyVFS.Get, so Execute
  ''' and Shell can expand macros with extraction afterwards.
  ''' </summary>
  Private Sub ExtractVirtualDirectory()
    If Current.Items.Virtual Then
      For Each item As FileItem In Current.Items
        If Not item.IsParent Then
          MyVFS.Get(item.FullName)
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Writes the icon cache count and the loaded icon count to the log.
  ''' </summary>
  Public Sub Information()
    Log.Print("アイコンキャッシュ数:{0}", MyIconCache.Count)
    Log.Print("アクティブアイコン数:{0}", IconLib.IconLoad)
  End Sub

  ''' <summary>
  ''' Releases the cached icons, then forces a garbage collection.
  ''' </summary>
  Public Sub ClearMemory()
    MyIconCache.Release()
    GC.Collect()
  End Sub
End Class
