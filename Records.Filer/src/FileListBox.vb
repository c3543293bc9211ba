' Shows a folder's contents as a scrolling, owner-drawn file list: it reads a directory through
' the shared virtual file system, filters and sorts the items, and paints a column header and rows
' onto a picture box. Mouse and key handlers drive the cursor, the multi-selection, column
' resizing and header-click sorting. InitControl must run first, because it creates the lock,
' columns, history and background reader and loads colours and options from configuration. Setting
' Path aborts any background read and calls ReadPath, which replaces Items and resets the cursor
' and scrolling, while watcher events, the background reader and two timers feed reloads and icon
' loading. Selection lives in each FileItem's Selected flag, and the selection methods recount
' totals through RefreshSelectedInfo.
Imports Records.RecordsLib

Public Class FileListBox
    Inherits UserControl

    ''' <summary>
    ''' Mouse state machine. MouseDown sets HeaderClick, HeaderDrag or DragStart. MouseMove resizes
    ''' the hovered column during HeaderDrag and turns DragStart into Draging after 16 pixels of
    ''' movement. MouseUp acts on the state and then resets it to None.
    ''' </summary>
    Private Enum _Events
        None
        HeaderDrag
        HeaderClick
        SelectFile
        DragStart
        Draging
    End Enum

    ''' <summary>
    ''' Narrowest a column may become, in pixels; both DrawHeader and header dragging clamp widths
    ''' to this value.
    ''' </summary>
    Private ReadOnly _MinimumWidth As Integer = 12

    ''' <summary>
    ''' Guards Items and the Selected flags during selection, sorting, reading and counting; it is
    ''' created in InitControl, so every method that locks it needs InitControl to have run.
    ''' </summary>
    Private _Lock As Object
    ''' <summary>
    ''' Re-entrancy flag for painting: while it is True the Paint handler returns at once, and
    ''' ChangeDirectoryToParent holds it True so the intermediate synchronous Refresh calls draw
    ''' nothing.
    ''' </summary>
    Private _Draw As Boolean
    Private _MouseEvent As _Events
    ''' <summary>
    ''' Where a column resize or item drag began. For a header drag X is in content coordinates
    ''' (horizontal scroll added); for an item drag it is the raw client X.
    ''' </summary>
    Private _DragStartX As Integer
    Private _DragStartY As Integer
    ''' <summary>
    ''' Index of the header column under the mouse, or -1 for none; it selects the highlighted
    ''' header, the column being resized and the column whose sort is applied on release.
    ''' </summary>
    Private _HoverColumn As Integer
    ''' <summary>
    ''' Modifier key state, updated by key events and re-read from the asynchronous key state on
    ''' every mouse press and release over a row.
    ''' </summary>
    Private _IsCtrl As Boolean
    Private _IsShift As Boolean
    ''' <summary>
    ''' Set when a reload was requested while the background reader was busy; the list timer starts
    ''' the pending read once the reader is idle, coalescing bursts of watcher events into one read.
    ''' </summary>
    Private _FileReload As Boolean

    ''' <summary>
    ''' Set by FindReusltUpdate; the next list timer tick updates the scrollbar range and repaints
    ''' once.
    ''' </summary>
    Private _FindResultUpdate As Boolean
    ''' <summary>
    ''' The shared loader taken from Common.MyIconLoader; WithEvents connects its LoadIcon event to
    ''' a repaint.
    ''' </summary>
    Private WithEvents _IconLoader As IconLoader

    Dim _IconUpdateLock As Object = Nothing

    ''' <summary>
    ''' _LoadIcon governs icon loading on local drives, _LoadIcon2 on other drives and on paths with
    ''' no drive item, both in painting and in the icon timer.
    ''' </summary>
    Private _LoadIcon As Boolean
    Private _LoadIcon2 As Boolean
    ''' <summary>
    ''' When True, Paint draws a slim proportional indicator at the right edge; InitControl switches
    ''' it off whenever the vertical scrollbar is configured.
    ''' </summary>
    Private _MiniScrollBar As Boolean

    ''' <summary>
    ''' Style names read from configuration; DrawFileList compares _ViewStyle with "StripePants" and
    ''' _SelectStyle with "SeeThrough" to pick row backgrounds.
    ''' </summary>
    Private _ViewStyle As String
    Private _SelectStyle As String
    ''' <summary>
    ''' Thumbnail cell size used to centre large icons and choose an icon inset; ItemHeight reads
    ''' the same setting from configuration on each call.
    ''' </summary>
    Private _ThumbnailSize As Integer

    ''' <summary>
    ''' Colours are read only in InitControl, so a configuration change reaches the list only after
    ''' InitControl runs again.
    ''' </summary>
    Private _CLCursor As Color
    Private _CLText As Color
    Private _CLDir As Color
    Private _CLRO As Color
    Private _CLHID As Color
    Private _CLSYS As Color
    Private _CLBG As Color
    Private _CLBG2 As Color
    Private _CLSL As Color
    Private _CLSLBG As Color
    Private _CLMSCB As Color

    ''' <summary>
    ''' _IconOverlay draws shell overlays onto item icons once per item; _DelayIconLoad leaves small
    ''' icons to the background loader instead of fetching them while painting; _SmallIcon draws
    ''' icons at 12 by 12.
    ''' </summary>
    Private _IconOverlay As Boolean
    Private _DelayIconLoad As Boolean
    Private _SmallIcon As Boolean
    ''' <summary>
    ''' When True, a plain click only moves the range anchor and leaves selection flags untouched.
    ''' </summary>
    Private _DisableClickAndSelect As Boolean

    ''' <summary>
    ''' Attribute filters: when a flag is True, SubmitPashMask removes every item that has that
    ''' attribute.
    ''' </summary>
    Private _AF_Readonly As Boolean
    Private _AF_Hidden As Boolean
    Private _AF_System As Boolean
    Private _AF_Archive As Boolean

    ''' <summary>
    ''' Reads directories on another thread; its CompleateRead event calls Reload, which marshals
    ''' itself onto the UI thread.
    ''' </summary>
    Private WithEvents _BGReader As BackgroundDirectoryReader

    ''' <summary>
    ''' Raised by the SelectedIndex setter only when the clamped index differs from the previous
    ''' one.
    ''' </summary>
    Public Event ChangeIndex As ChangeIndexEventHandler
    Public Delegate Sub ChangeIndexEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Raised after ReadPath and Reload, and when IsFindResult is set while a non-empty path
    ''' exists.
    ''' </summary>
    Public Event ChangePath As ChangePathEventHandler
    Public Delegate Sub ChangePathEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Raised inside the list lock after each Sort of a loaded list, so handlers run while the lock
    ''' is held.
    ''' </summary>
    Public Event ChangeSort As ChangeSortEventHandler
    Public Delegate Sub ChangeSortEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Raised by RefreshSelectedInfo after the count and size are recomputed, still inside the list
    ''' lock.
    ''' </summary>
    Public Event ChangeSelectItem As ChangeSelectItemEventHandler
    Public Delegate Sub ChangeSelectItemEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Raised for a left double click on the row area when the preceding press left the state at
    ''' DragStart.
    ''' </summary>
    Public Event ItemDoubleClick As ItemDoubleClickEventHandler
    Public Delegate Sub ItemDoubleClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Raised on a right-button release over a row; MouseX holds the click's X only while the
    ''' handlers run.
    ''' </summary>
    Public Event ItemRightClick As ItemRightClickEventHandler
    Public Delegate Sub ItemRightClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Raised only when none of the dropped files already lives in this folder or in a virtual
    ''' list's temporary path.
    ''' </summary>
    Public Event FileDrop As FileDropEventHandler
    Public Delegate Sub FileDropEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

    Public Delegate Sub FindResultUpdateDelegate()
    ''' <summary>
    ''' Used by the icon loader handler to re-enter itself on the UI thread through Invoke.
    ''' </summary>
    Public Delegate Sub LoadIconDelegate()


    ''' <summary>
    ''' Row of the cursor; clamped into the item range and kept on screen by the setter.
    ''' </summary>
    Private _SelectedIndex As Integer
    ''' <summary>
    ''' Setter clamps the value, scrolls so the cursor keeps one row of margin, then stores the
    ''' drive's cursor. With 100 items, 20 visible rows and ScrollTop 0, setting 25 exceeds
    ''' ScrollBottom - 1 = 18, so ScrollTop becomes 25 - 20 + 2 = 7 and rows 7 to 26 show. Setting 3
    ''' while ScrollTop is 7 gives ScrollTop 2.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property SelectedIndex() As Integer
        Get
            Return _SelectedIndex
        End Get
        Set(ByVal value As Integer)
            Dim oldindex As Integer = _SelectedIndex
            ' With no list loaded, the index is forced to 0 and nothing is scrolled or raised.
            If _Items Is Nothing Then
                _SelectedIndex = 0
                Exit Property
            End If
            _SelectedIndex = value
            If _SelectedIndex < 0 Then _SelectedIndex = 0
            ' Past the end the index goes to the scrollbar maximum, which ReadPath,
            ' FindResultReload and the list timer keep at Count - 1, or 0 for an empty list.
            If _SelectedIndex >= _Items.Count Then _SelectedIndex = vscFileList.Maximum
            If _SelectedIndex < _ScrollTop + 1 Then
                _ScrollTop = _SelectedIndex - 1
            End If
            If _SelectedIndex > ScrollBottom - 1 Then
                _ScrollTop = _SelectedIndex - ScrollHeight + 2
            End If

            If _ScrollTop < 0 Then _ScrollTop = 0

            ' Assigning through the property clamps the top so the last page stays full.
            Me.ScrollTop = _ScrollTop
            ' Records the path and cursor file name on the cached drive item.
            SaveCursor()

            ' The event compares with the value held before clamping, so setting the current index
            ' again raises nothing.
            If _SelectedIndex <> oldindex Then
                RaiseEvent ChangeIndex(Me, New System.EventArgs)

            End If
        End Set
    End Property

    Private _ScrollTop As Integer
    ''' <summary>
    ''' First visible row. The setter clamps it so the last page is full: with scrollbar maximum 99
    ''' and 20 visible rows the top can be at most 80; negative values become 0.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property ScrollTop() As Integer
        Get
            If Items Is Nothing Then Return 0
            Return _ScrollTop
        End Get
        Set(ByVal value As Integer)
            If Items Is Nothing Then
                _ScrollTop = 0
                Exit Property
            End If
            _ScrollTop = value
            If _ScrollTop >= vscFileList.Maximum + 1 - ScrollHeight Then
                _ScrollTop = vscFileList.Maximum + 1 - ScrollHeight
            End If
            If _ScrollTop < 0 Then _ScrollTop = 0
        End Set
    End Property

    ''' <summary>
    ''' Index of the last visible row, clipped to the last item: top 90 with 20 rows over 100 items
    ''' gives 109, clipped to 99.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ScrollBottom() As Integer
        Get
            If _Items Is Nothing Then Return 0
            Dim i As Integer = _ScrollTop + ScrollHeight - 1
            If i >= _Items.Count Then i = _Items.Count - 1
            Return i
        End Get
    End Property

    ''' <summary>
    ''' Number of whole rows that fit below the header. With a 400-pixel box, header 20 and rows 16:
    ''' 380 \ 16 = 23; a visible 17-pixel horizontal bar removes 15 more pixels, giving 22. The
    ''' result is at least 1 so paging and clamping never see zero.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ScrollHeight() As Integer
        Get
            Dim val As Integer = Me.picFileList.Height - HeaderHeight
            If hscFileList.Visible Then
                val -= hscFileList.Height - 2
            End If
            Dim result As Integer = val \ ItemHeight
            If result <= 0 Then result = 1

            Return result
        End Get
    End Property


    ''' <summary>
    ''' Replaced wholesale by ReadPath; stays Nothing until the first read, and many members return
    ''' early on Nothing.
    ''' </summary>
    Private _Items As FileItemCollection = Nothing
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Items() As FileItemCollection
        Get
            Return _Items
        End Get
    End Property

    Private _Columns As FileListColumns = Nothing
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Columns() As FileListColumns
        Get
            Return _Columns
        End Get
    End Property

    Private _Path As String
    ''' <summary>
    ''' Setter ignores Nothing, drops any pending reload, aborts the background reader and reads the
    ''' folder synchronously through ReadPath.
    ''' </summary>
    <System.ComponentModel.Category("表示"), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.DesignerSerializationVisibility( _
        System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then Exit Property
            _FileReload = False
            _BGReader.Abort()

            _Path = value
            ReadPath()
        End Set
    End Property

    Private _ScrollBars As ScrollBars

    ''' <summary>
    ''' Which scrollbars may appear; Paint still hides each bar when the content fits.
    ''' </summary>
    <System.ComponentModel.Category("表示"), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.DesignerSerializationVisibility( _
        System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property ScrollBars() As ScrollBars
        Get
            Return _ScrollBars
        End Get
        Set(ByVal value As ScrollBars)
            _ScrollBars = value
        End Set
    End Property


    Private _SortType As FileItemsSortType
    ''' <summary>
    ''' Setting this only stores the value; Sort applies an order, and ReadPath reuses the stored
    ''' one.
    ''' </summary>
    <System.ComponentModel.Category("表示"), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.DesignerSerializationVisibility( _
        System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property SortType() As FileItemsSortType
        Get
            Return _SortType
        End Get
        Set(ByVal value As FileItemsSortType)
            _SortType = value
        End Set
    End Property

    Private _SortReverse As Boolean
    ''' <summary>
    ''' Setting this only stores the direction; the header arrow and the next Sort read it.
    ''' </summary>
    <System.ComponentModel.Browsable(True), _
        System.ComponentModel.DesignerSerializationVisibility( _
        System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property SortReverse() As Boolean
        Get
            Return _SortReverse
        End Get
        Set(ByVal value As Boolean)
            _SortReverse = value
        End Set
    End Property

    ''' <summary>
    ''' Item under the cursor, or the last item when the index is past the end; Nothing for a
    ''' missing or empty list.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property CurrentItem() As FileItem
        Get
            If _Items Is Nothing OrElse Items.Count <= 0 Then
                Return Nothing
            Else
                If _SelectedIndex < Items.Count Then
                    Return Items(_SelectedIndex)
                Else
                    Return Items(Items.Count - 1)
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' First entry of SelectedItems, so the cursor item stands in when nothing is flagged.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SelectedItem() As FileItem
        Get
            Dim col As FileItemCollection = SelectedItems
            If col.Count > 0 Then
                Return col(0)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Flagged items in list order, carrying the list's directory name and virtual flag. When
    ''' nothing is flagged it holds the cursor item instead, unless that item is the parent entry,
    ''' in which case it is empty.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SelectedItems() As FileItemCollection
        Get
            Dim col As New FileItemCollection()
            col.DirectoryName = _Items.DirectoryName
            col.Virtual = _Items.Virtual

            For Each item As FileItem In _Items
                If item.Selected Then col.Add(item)
            Next

            If col.Count = 0 And CurrentItem IsNot Nothing Then

                If Not CurrentItem.IsParent Then

                    col.Add(_Items(_SelectedIndex))
                End If
            End If
            Return col
        End Get
    End Property

    Private _SelectedSize As Long
    ''' <summary>
    ''' Total bytes of flagged items with a positive length, recomputed by RefreshSelectedInfo;
    ''' directories with negative length add nothing.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SelectedSize() As Long
        Get
            Return _SelectedSize
        End Get
    End Property
    Private _SelectedCount As Long
    ''' <summary>
    ''' Number of flagged items, recomputed by RefreshSelectedInfo.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SelectedCount() As Long
        Get
            Return _SelectedCount
        End Get
    End Property

    Private _PathMask As String
    ''' <summary>
    ''' Comma-separated name patterns applied by SubmitPashMask on the next ReadPath; setting it
    ''' does not refilter the current list.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property PathMask() As String
        Get
            Return _PathMask
        End Get
        Set(ByVal value As String)
            _PathMask = value

        End Set
    End Property

    Private _CursorVisible As Boolean
    ''' <summary>
    ''' When True, DrawFileList underlines the cursor row across every text column.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property CursorVisible() As Boolean
        Get
            Return _CursorVisible
        End Get
        Set(ByVal value As Boolean)
            _CursorVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Font height plus 8 pixels of padding; a 12-pixel font gives a 20-pixel header.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property HeaderHeight() As Integer
        Get
            Return Me.FontHeight + 8
        End Get
    End Property

    ''' <summary>
    ''' Row height: the font height, raised to 16 (or 12 with small icons) when any Icon column
    ''' exists and the font is shorter; thumbnail mode replaces it with the configured thumbnail
    ''' size. A 12-pixel font with an Icon column gives 16.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ItemHeight() As Integer
        Get
            Dim result As Integer = Me.Font.Height

            For Each column As FileListColumn In Me.Columns
                If column.Style = FileListColumnStyle.Icon Then
                    If Not _SmallIcon Then
                        If Me.Font.Height < 16 Then
                            result = 16
                            Exit For
                        End If
                    Else

                        If Me.Font.Height < 12 Then
                            result = 12
                            Exit For
                        End If
                    End If
                End If
            Next

            If _ThumbnailMode Then
                result = CInt(Common.MyConfig("Icon/ThumbnailSize").Value)
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Looks up the drive of Path in the file system's drive list, only for local paths; ReadPath
    ''' caches the result in _DriveItem.
    ''' </summary>
    Public ReadOnly Property CurrentDriveItem() As DriveItem
        Get
            Dim v As New PathValidator(_Path)

            If v.IsLocal Then

                Dim item As DriveItem = Common.MyVFS.DriveItems.Find(v.Drive)

                If item IsNot Nothing Then
                    Return item
                End If
            End If
            Return Nothing
        End Get
    End Property

    Private _SelectStart As Integer
    ''' <summary>
    ''' Anchor row for shift-click ranges; moved by SelectFile, ClearFile, ReverseFile,
    ''' SetCursorPosition and plain clicks, but not by SelectFiles.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property SelectStart() As Integer
        Get
            Return _SelectStart
        End Get
        Set(ByVal value As Integer)
            _SelectStart = value

        End Set
    End Property

    ''' <summary>
    ''' True while the list holds search results added through AddCustomItem instead of a folder
    ''' read; Reload then keeps the items, and ReadPath sets it back to False.
    ''' </summary>
    Private _IsFindResult As Boolean

    ''' <summary>
    ''' Mirrors Items.Virtual; with no list the getter falls through and returns False, and the
    ''' setter does nothing.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property IsVirtual() As Boolean
        Get
            If Items IsNot Nothing Then
                Return Items.Virtual
            End If
        End Get
        Set(ByVal value As Boolean)
            If Items IsNot Nothing Then
                _Items.Virtual = value
            End If
        End Set

    End Property

    ''' <summary>
    ''' Setting it raises ChangePath so listeners refresh their view of this pane, but only when a
    ''' path is set.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property IsFindResult() As Boolean
        Get
            Return _IsFindResult
        End Get
        Set(ByVal value As Boolean)
            _IsFindResult = value
            If _Path IsNot Nothing AndAlso _Path.Length > 0 Then
                RaiseEvent ChangePath(Me, New System.EventArgs)
            End If

        End Set
    End Property
    Private _CustomName As String



    Private _MouseX As Integer
    ''' <summary>
    ''' X of a right click; nonzero only while ItemRightClick handlers run.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property MouseX() As Integer
        Get
            Return _MouseX
        End Get
    End Property

    Private _ThumbnailMode As Boolean
    ''' <summary>
    ''' Switches row height and icon drawing to thumbnail sizes; only stored here, so a repaint is
    ''' needed to show it.
    ''' </summary>
    Public Property ThumbnailMode() As Boolean
        Get
            Return _ThumbnailMode
        End Get
        Set(ByVal value As Boolean)
            _ThumbnailMode = value
        End Set
    End Property

    ''' <summary>
    ''' Width of the vertical scrollbar, whether or not it is currently visible.
    ''' </summary>
    Public ReadOnly Property ScrollBarWidth() As Integer
        Get
            Return vscFileList.Width
        End Get
    End Property

    ''' <summary>
    ''' Back and forward history of visited paths, each with the cursor's file name; the index
    ''' points at the current entry and the list holds at most 20 entries.
    ''' </summary>
    Private _LocalHistory As LocalHistoryItemCollection = Nothing
    Private _LocalHistoryIndex As Integer

    Private _DisableClick As Boolean
    ''' <summary>
    ''' The setter takes effect only when MouseBinds/DisableFocusAndSelect is on: losing focus arms
    ''' it, and the next press on a row then only moves the cursor and focuses. MouseUp clears the
    ''' field directly.
    ''' </summary>
    Public Property DisableClick() As Boolean
        Get
            Return _DisableClick
        End Get
        Set(ByVal value As Boolean)
            If Common.MyConfig IsNot Nothing Then
                If Common.MyConfig("MouseBinds/DisableFocusAndSelect").Value = True Then _DisableClick = value
            End If
        End Set
    End Property

    Private _DriveItem As DriveItem
    ''' <summary>
    ''' Drive of the current path, cached by ReadPath before the watcher is configured.
    ''' </summary>
    Public ReadOnly Property DriveItem() As DriveItem
        Get
            Return _DriveItem
        End Get
    End Property

    ''' <summary>
    ''' The setter first turns watching off, then turns it on only for an existing real directory
    ''' with auto reload enabled: local drives use FileList/AutoReload, other drives and paths
    ''' without a drive item use FileList/AutoReload2.
    ''' </summary>
    Public Property FileSystemWatcherEnabled() As Boolean
        Get
            Return fswFileList.EnableRaisingEvents
        End Get
        Set(ByVal value As Boolean)

            fswFileList.EnableRaisingEvents = False
            If Not value Then Exit Property

            If (Not _DriveItem Is Nothing AndAlso _
                (_DriveItem.DriveItemType = DriveItemType.Local And _
                 Common.MyConfig("FileList/AutoReload").Value = True)) Or _
               (Not _DriveItem Is Nothing AndAlso _
                (Not _DriveItem.DriveItemType = DriveItemType.Local And _
                 Common.MyConfig("FileList/AutoReload2").Value = True)) Or _
               (_DriveItem Is Nothing AndAlso _
                Common.MyConfig("FileList/AutoReload2").Value = True) Then
                ' Virtual paths that are not real directories cannot be watched, so watching stays
                ' off for them.
                If System.IO.Directory.Exists(_Path) Then
                    fswFileList.Path = _Path
                    fswFileList.EnableRaisingEvents = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The shared icon loader is let go, so its LoadIcon no longer reaches a closed list.
    ''' </summary>
    Private Sub FileListBox_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ClearIcon()
        _IconLoader = Nothing
    End Sub


    ''' <summary>
    ''' Does nothing at run time beyond the design-mode check; setup happens in InitControl.
    ''' </summary>
    Private Sub FileList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If CheckDesignMode() Then Return



    End Sub

    ''' <summary>
    ''' Makes this pane's path the file system's current directory so relative operations resolve
    ''' here, re-enables clicks and repaints for the focused selection style.
    ''' </summary>
    Private Sub FileListBox_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        Common.MyVFS.CurrentDirectory = _Path
        DisableClick = False
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Arms DisableClick so a first click back into the pane can be limited to focusing, then
    ''' repaints for the unfocused style.
    ''' </summary>
    Private Sub FileListBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        DisableClick = True
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Records modifiers before key handling.
    ''' </summary>
    Private Sub FileListBox_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        _IsShift = e.Shift
        _IsCtrl = e.Control

    End Sub

    Private Sub FileListBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        _IsShift = e.Shift
        _IsCtrl = e.Control

    End Sub

    ''' <summary>
    ''' Pins the vertical bar to the right edge and the horizontal bar to the bottom; their lengths
    ''' are set during Paint.
    ''' </summary>
    Private Sub FileList_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        vscFileList.Left = Me.Width - vscFileList.Width
        hscFileList.Top = Me.Height - hscFileList.Height
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' One wheel notch is 120; a delta of -240 with three lines per notch scrolls down 6 rows. CInt
    ''' rounds, so a delta of 60 or less in either direction scrolls nothing.
    ''' </summary>
    Private Sub FileListBox_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        Dim delta As Integer = CInt(e.Delta / 120)
        ScrollTop -= delta * SystemInformation.MouseWheelScrollLines
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Offers a copy only for file drops; other data is refused.
    ''' </summary>
    Private Sub FileListBox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Compares each dropped file's folder, upper-cased, with this pane's path and with a virtual
    ''' list's temporary path; the first match returns without raising FileDrop.
    ''' </summary>
    Private Sub FileListBox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim d() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())

        For i As Integer = 0 To d.Length - 1
            Dim s As String = System.IO.Path.GetDirectoryName(d(i)).ToUpper
            If _Items.Virtual AndAlso _Items.TempPath.ToUpper = s Then Exit Sub
            If s = _Path.ToUpper Then Exit Sub

        Next

        RaiseEvent FileDrop(sender, e)
    End Sub

    ''' <summary>
    ''' A click on the drawing area gives the control focus so keys and GotFocus apply to this pane.
    ''' </summary>
    Private Sub picFileList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picFileList.Click
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Requires the DragStart state, so double clicks on the header are ignored; resetting the
    ''' state makes the following MouseUp skip its DragStart handling.
    ''' </summary>
    Private Sub picFileList_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picFileList.MouseDoubleClick
        If e.Y >= HeaderHeight And e.Button = MouseButtons.Left AndAlso _SelectedIndex >= 0 And _MouseEvent = _Events.DragStart Then
            _MouseEvent = _Events.None
            RaiseEvent ItemDoubleClick(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Header presses start a click, or a resize when within 4 pixels of a column's right edge; px
    ''' adds the horizontal offset because column positions are in content coordinates. Row presses
    ''' map Y to an index: header 20, rows 16, Y 70 and ScrollTop 10 give (50 \ 16) + 10 = 13.
    ''' </summary>
    Private Sub picFileList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picFileList.MouseDown
        Dim px As Integer = e.X + hscFileList.Value
        Dim i As Integer

        If e.Y < HeaderHeight And e.Button = MouseButtons.Left Then
            _MouseEvent = _Events.HeaderClick
            For i = 0 To _Columns.Count - 1

                Dim c As FileListColumn = _Columns(i)
                Dim p As Integer = c.Left + c.Width
                If px >= p - 4 And px <= p + 4 AndAlso e.Y < HeaderHeight Then
                    _MouseEvent = _Events.HeaderDrag
                    _HoverColumn = i
                    _DragStartX = px
                    _DragStartY = e.Y
                    Exit For
                End If
            Next

            Me.Refresh()
        End If

        If e.Y >= HeaderHeight Then
            Dim p As Integer = (e.Y - HeaderHeight) \ ItemHeight
            Dim index As Integer = p + _ScrollTop

            _IsShift = False
            _IsCtrl = False
            ' A negative asynchronous key state means the key is down now, which holds even if the
            ' key event went to another control.
            If APIKeyboard.GetAsyncKeyState(Keys.ShiftKey) < 0 Then
                _IsShift = True
            End If
            If APIKeyboard.GetAsyncKeyState(Keys.ControlKey) < 0 Then
                _IsCtrl = True
            End If
            If index >= 0 And index < _Items.Count Then
                Me.SelectedIndex = index
                ' The first press into an armed pane only moves the cursor and focuses, with no
                ' selection change or drag start.
                If DisableClick Then
                    DisableClick = False
                    Me.Focus()
                    Refresh()
                    Exit Sub
                End If

                _MouseEvent = _Events.DragStart
                ' A plain click on an unflagged row clears the others before flagging it; on an
                ' already flagged row the selection is kept so it can be dragged, and MouseUp
                ' narrows it if no drag happens.
                If Not _IsShift And Not _IsCtrl Then
                    If _DisableClickAndSelect Then
                        _SelectStart = index
                    Else

                        If Not Me.Items(SelectedIndex).Selected Then ClearAll()
                        SelectFile(index)
                    End If
                ElseIf Not _IsShift And _IsCtrl Then
                    ReverseFile(index)
                ElseIf _IsShift And Not _IsCtrl Then
                    ' Shift selects from the anchor to the clicked row, replacing earlier flags;
                    ' the anchor itself stays put.
                    ClearAll()
                    SelectFiles(_SelectStart, index)
                End If

                ' Origin for the 16-pixel drag threshold checked in MouseMove.
                _DragStartX = e.X
                _DragStartY = e.Y
            End If
            Me.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Acts on the state left by MouseDown and MouseMove, then resets the state and DisableClick
    ''' whatever the case.
    ''' </summary>
    Private Sub picFileList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picFileList.MouseUp

        Select Case _MouseEvent
            Case _Events.HeaderDrag
                _MouseEvent = _Events.None
                picFileList.Cursor = Cursors.Default

                Me.Refresh()
            ' Maps the pressed column to a sort type; Icon maps to Type, which marks an unsortable
            ' column, and None and Information leave the enum at its default.
            Case _Events.HeaderClick
                Dim reverse As Boolean = False
                _MouseEvent = _Events.None
                If _HoverColumn >= 0 Then
                    Dim type As FileItemsSortType

                    Select Case _Columns(_HoverColumn).Style
                        Case FileListColumnStyle.None 'none
                        Case FileListColumnStyle.Icon 'icon
                            type = FileItemsSortType.Type
                        Case FileListColumnStyle.Information 'information
                        Case FileListColumnStyle.CreateTime 'createtime
                            type = FileItemsSortType.CreateTime
                        Case FileListColumnStyle.LastWriteTime
                            type = FileItemsSortType.LastWriteTime
                        Case FileListColumnStyle.Length 'length
                            type = FileItemsSortType.Length
                        Case FileListColumnStyle.LengthL
                            type = FileItemsSortType.Length
                        Case FileListColumnStyle.Attribute 'attributes
                            type = FileItemsSortType.Attributes
                        Case FileListColumnStyle.FileBaseName 'basename
                            type = FileItemsSortType.FileName
                        Case FileListColumnStyle.FileName 'filename
                            type = FileItemsSortType.FileName
                        Case FileListColumnStyle.FileExtension 'extension
                            type = FileItemsSortType.Extension
                        Case FileListColumnStyle.CreateTimeS 'createtime
                            type = FileItemsSortType.CreateTime
                        Case FileListColumnStyle.LastWriteTimeS
                            type = FileItemsSortType.LastWriteTime
                    End Select
                    If Not type = FileItemsSortType.Type Then
                        ' Clicking the active sort column flips the direction; any other column
                        ' sorts with reverse False.
                        If type = SortType Then
                            reverse = Not SortReverse
                        End If
                        Sort(type, reverse)
                    End If
                    Me.Refresh()
                End If
            ' A release without dragging: a plain left click now collapses the selection to the
            ' cursor row, covering the case where MouseDown kept a multi-selection; a right button
            ' raises ItemRightClick.
            Case _Events.DragStart
                _MouseEvent = _Events.None
                If e.Button = MouseButtons.Left Then
                    _IsShift = False
                    _IsCtrl = False
                    If APIKeyboard.GetAsyncKeyState(Keys.ShiftKey) < 0 Then
                        _IsShift = True
                    End If
                    If APIKeyboard.GetAsyncKeyState(Keys.ControlKey) < 0 Then
                        _IsCtrl = True
                    End If
                    If Not _IsShift And Not _IsCtrl Then
                        If _DisableClickAndSelect Then
                        Else
                            ClearAll()
                            SelectFile(SelectedIndex)

                            Refresh()
                        End If
                    End If
                Else
                    _MouseX = e.X
                    RaiseEvent ItemRightClick(sender, e)
                    _MouseX = 0
                End If
            ' The drag was handed to the script in MouseMove, so release only resets the state.
            Case _Events.Draging
                _MouseEvent = _Events.None
        End Select

        Me.Refresh()
        _MouseEvent = _Events.None
        _DisableClick = False

    End Sub

    ''' <summary>
    ''' In state None it tracks the hovered header and shows a split cursor near column edges; in
    ''' HeaderDrag it resizes; in DragStart it watches the threshold.
    ''' </summary>
    Private Sub picFileList_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picFileList.MouseMove
        Dim px As Integer = e.X + hscFileList.Value
        Dim i As Integer

        Select Case _MouseEvent
            Case _Events.None
                picFileList.Cursor = Cursors.Default
                _HoverColumn = -1
                If e.Y < HeaderHeight Then
                    For i = 0 To _Columns.Count - 1
                        Dim c As FileListColumn = _Columns(i)

                        Dim p As Integer = c.Left + c.Width
                        ' The first column whose span plus 4 pixels contains px becomes the
                        ' hovered one.
                        If _HoverColumn = -1 And px >= c.Left And px <= c.Left + c.Width + 4 Then
                            _HoverColumn = i

                        End If


                        If px >= p - 4 And px <= p + 4 AndAlso e.Y < HeaderHeight Then
                            picFileList.Cursor = Cursors.VSplit
                        End If
                    Next
                End If
                Me.Refresh()
                Exit Select
            ' Width grows by the mouse movement since the last event, and the origin moves to px
            ' so moves are not counted twice: width 100, origin 300 and px 310 give 110 with
            ' origin 310. Below the minimum the width is 12 and the origin becomes the column's
            ' right edge.
            Case _Events.HeaderDrag
                If e.Button = MouseButtons.Left Then
                    With _Columns(_HoverColumn)
                        Dim newWidth As Integer
                        newWidth = .Width + (px - _DragStartX)

                        If newWidth >= _MinimumWidth Then
                            .Width = newWidth
                            _DragStartX = px
                        Else
                            .Width = _MinimumWidth
                            _DragStartX = .Left + .Width
                        End If
                        ' And and AndAlso bind tighter than Or, so this reads: no scrollbars, or
                        ' vertical only with the pointer over the bar's area. Either way the
                        ' column is set to end at the vertical bar's left edge.
                        If _ScrollBars = ScrollBars.None Or _
                        _ScrollBars = ScrollBars.Vertical AndAlso px >= picFileList.Width - vscFileList.Width Then
                            .Width = picFileList.Width - vscFileList.Width - .Left
                            _DragStartX = px
                        End If
                    End With
                End If
                Me.Refresh()
            Case _Events.DragStart
                ' A move of more than 16 pixels on either axis starts a drag through the script;
                ' switching to Draging makes it start only once per press.
                If Math.Abs(e.X - _DragStartX) > 16 Or Math.Abs(e.Y - _DragStartY) > 16 Then
                    _MouseEvent = _Events.Draging

                    Common.MyScript.Drag()

                End If
        End Select

    End Sub

    ''' <summary>
    ''' Draws the headers, sizes and shows the scrollbars, draws the visible rows and the optional
    ''' mini bar; _Draw blocks re-entry from Refresh calls made while painting.
    ''' </summary>
    Private Sub picFileList_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picFileList.Paint
        If CheckDesignMode() Then
            e.Graphics.Clear(Color.DarkGray)
            Exit Sub
        End If

        If _Draw Then Exit Sub
        _Draw = True
        If _Items Is Nothing Then Exit Sub


        Dim headerWidth As Integer
        Dim h As Integer
        Dim w As Integer

        ' Only virtual and find-result lists clear to the configured virtual colour; otherwise the
        ' control's background from InitControl shows.
        If Not IsVirtual And Not IsFindResult Then
        Else
            e.Graphics.Clear(Common.MyConfig("View/Colors/Virtual").GetColor)
        End If

        ' Lays columns out left to right in content coordinates: widths 20, 150 and 80 give Left
        ' values 0, 20 and 170 and a total header width of 250.
        For i As Integer = 0 To _Columns.Count - 1
            Dim c As FileListColumn = _Columns(i)

            Dim FirstColumn As Boolean = False
            Dim LastColumn As Boolean = False

            If i = 0 Then FirstColumn = True
            If i = _Columns.Count - 1 Then LastColumn = True

            c.Left = headerWidth
            headerWidth += DrawHeader(e.Graphics, c)
        Next
        ' Passing Nothing draws the filler cell from the last column to the right edge.
        DrawHeader(e.Graphics, Nothing)

        vscFileList.LargeChange = ScrollHeight


        hscFileList.LargeChange = Me.Width
        ' Horizontal range is the header width plus 16 pixels, with one page equal to the control
        ' width.
        hscFileList.Maximum = headerWidth + 16
        w = Me.ClientRectangle.Width
        h = Me.ClientRectangle.Height
        ' The vertical bar appears only when there are more items than visible rows, and its width
        ' is taken from the space left for the horizontal bar.
        If _ScrollBars = ScrollBars.Vertical Or _
           _ScrollBars = ScrollBars.Both Then

            If _Items.Count > ScrollHeight Then
                vscFileList.Visible = True
                w -= vscFileList.Width
            Else
                vscFileList.Visible = False
            End If
        Else
            vscFileList.Visible = False
        End If

        If _ScrollBars = ScrollBars.Horizontal Or _
           _ScrollBars = ScrollBars.Both Then

            ' Hiding the horizontal bar resets its offset so no column stays scrolled out of view.
            If headerWidth > w Then
                hscFileList.Visible = True
                h -= hscFileList.Height
            Else
                hscFileList.Visible = False
                hscFileList.Value = 0
            End If
        Else
            hscFileList.Visible = False
        End If

        ' Showing the horizontal bar shrinks ScrollHeight, so the vertical bar is checked again:
        ' 23 items in 23 rows fit until the horizontal bar appears and leaves 22 rows.
        If _ScrollBars <> ScrollBars.None Then
            If _ScrollBars = ScrollBars.Vertical Or _
               _ScrollBars = ScrollBars.Both Then

                If vscFileList.Visible = False And _
                   _Items.Count > ScrollHeight Then
                    vscFileList.Visible = True
                    w -= vscFileList.Width
                End If
            End If
            vscFileList.Height = h
            hscFileList.Width = w
        Else
            hscFileList.Value = 0

        End If


        ' The scrollbar is synced to ScrollTop after drawing; its ValueChanged handler sees equal
        ' values and does not repaint again.
        If _Items.Count > 0 Then
            DrawFileList(e.Graphics)
            vscFileList.Value = _ScrollTop
        End If

        ' Thumb size and position scale with the item count: 378 pixels of track over 200 items is
        ' 1.89 per item, so 22 visible rows give a 42-pixel thumb and ScrollTop 40 places it 76
        ' pixels down.
        If _MiniScrollBar AndAlso (_Items.Count > ScrollHeight) Then
            Dim totalLength As Integer = CInt(Me.Height - HeaderHeight - 2)
            Dim itemlength As Double = totalLength / CDbl(_Items.Count)
            Dim barheight As Integer
            Dim barpos As Integer
            barheight = CInt(itemlength * ScrollHeight)
            barpos = CInt(itemlength * ScrollTop)
            If barheight <= 0 Then barheight = 1
            PluginApp.Utils.DrawVistaRectangele(e.Graphics, New Rectangle(Me.Width - 7, HeaderHeight + 1 + barpos, 6, barheight), PluginUtils.DVRType.MinimumScrollbar, PluginUtils.DVRBorder.LeftTopBottom, _CLMSCB.ToArgb)

        End If

        _Draw = False
    End Sub

    ''' <summary>
    ''' Clears the header hover highlight when the pointer leaves.
    ''' </summary>
    Private Sub picFileList_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picFileList.MouseLeave
        _HoverColumn = -1
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Horizontal scrolling only shifts drawing, so a repaint is enough.
    ''' </summary>
    Private Sub hscFileList_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hscFileList.ValueChanged
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Only differing values repaint, which keeps Paint's own Value assignment from starting
    ''' another repaint.
    ''' </summary>
    Private Sub vscFileList_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles vscFileList.ValueChanged
        If ScrollTop <> vscFileList.Value Then
            ScrollTop = vscFileList.Value
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The loader raises this from its own thread, so the handler re-invokes itself on the UI
    ''' thread before refreshing.
    ''' </summary>
    Private Sub _IconLoader_LoadIcon() Handles _IconLoader.LoadIcon
        If Me.InvokeRequired Then

            Invoke(New LoadIconDelegate(AddressOf _IconLoader_LoadIcon))
        Else
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Only entries whose parent equals Path as a string trigger a reload, so changes in subfolders
    ''' are ignored.
    ''' </summary>
    Private Sub fswFileList_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fswFileList.Changed
        If Common.MyVFS.GetDirectoryName(e.FullPath) = Path Then
            FSWReload()
        End If
    End Sub

    Private Sub fswFileList_Created(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fswFileList.Created
        If Common.MyVFS.GetDirectoryName(e.FullPath) = Path Then
            FSWReload()
        End If
    End Sub

    Private Sub fswFileList_Deleted(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fswFileList.Deleted
        If Common.MyVFS.GetDirectoryName(e.FullPath) = Path Then
            FSWReload()
        End If
    End Sub

    Private Sub fswFileList_Renamed(ByVal sender As Object, ByVal e As System.IO.RenamedEventArgs) Handles fswFileList.Renamed
        If Common.MyVFS.GetDirectoryName(e.FullPath) = Path Then
            FSWReload()
        End If
    End Sub

    ''' <summary>
    ''' Starts a background read when the reader is idle and nothing is pending; otherwise it marks
    ''' a reload pending for the list timer, so a burst of events leads to at most one further read.
    ''' </summary>
    Private Sub FSWReload()
        If Not _FileReload And Not _BGReader.Busy Then
            _BGReader.Start(_Path, "*")
        Else
            _FileReload = True

        End If
    End Sub

    ''' <summary>
    ''' Starts a pending reload once the reader is idle and applies batched find-result updates on
    ''' the UI thread.
    ''' </summary>
    Private Sub timFileList_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timFileList.Tick
        If _FileReload AndAlso Not _BGReader.Busy Then
            _FileReload = False
            _BGReader.Start(_Path, "*")
        End If

        If _FindResultUpdate Then
            _FindResultUpdate = False
            vscFileList.Maximum = _Items.Count - 1
            Me.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Every 20 ms, when the loader is idle and empty and icons are enabled for this drive kind, it
    ''' queues visible rows that still lack icons: up to 4 small icons per tick, or one large icon
    ''' in thumbnail mode. Nothing is queued without an Icon column.
    ''' </summary>
    Private Sub timIconLoader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timIconLoader.Tick
        If Not _IconLoader Is Nothing Then


            If _IconLoader.Busy Then Exit Sub
            Dim b As Boolean = True
            b = False
            If _Columns.HasIcon Then
                If Not _DriveItem Is Nothing AndAlso _DriveItem.DriveItemType = DriveItemType.Local Then
                    b = _LoadIcon
                Else
                    b = _LoadIcon2
                End If
            End If

            If _IconLoader.ItemCount > 0 Or Not b Then
                Exit Sub
            End If


            Dim last As Integer
            Dim cou As Integer
            Dim result As Integer = _ScrollTop
            last = ScrollBottom
            cou = 0
            While result <= last
                Dim item As FileItem = _Items(result)
                If Not item.IsParent AndAlso Not item.Virtual Then
                    If Not _ThumbnailMode Then
                        ' The shared lock is the one painting holds while reading and setting item
                        ' icons, so the check and the queueing see a consistent icon state.
                        SyncLock Common.MyIconLoaderLock
                            If item.SmallIcon Is Nothing Then
                                _IconLoader.AddItem(item, 0)

                                cou += 1
                                If cou = 4 Then Exit While
                            End If
                        End SyncLock

                    Else
                        SyncLock Common.MyIconLoaderLock
                            If item.LargeIcon Is Nothing Then
                                _IconLoader.AddItem(item, 1)
                                Exit While
                            End If
                        End SyncLock
                    End If
                End If
                result += 1
            End While
        End If
    End Sub

    ''' <summary>
    ''' A finished background read is applied through Reload(True), which keeps flagged items;
    ''' ReadPath picks up the reader's items.
    ''' </summary>
    Private Sub _BGReader_CompleateRead() Handles _BGReader.CompleateRead
        Reload(True)
    End Sub

    ''' <summary>
    ''' Creates the per-control state and loads every option and colour from configuration; it must
    ''' run before Path is set or the control is painted. ClearAll does nothing on the first call
    ''' because no list exists yet.
    ''' </summary>
    Public Sub InitControl()
        _Draw = False

        _Lock = New System.Object
        _Columns = New FileListColumns

        _ScrollTop = 0
        _SelectedIndex = 0
        _SelectStart = 0
        _PathMask = ""
        ClearAll()
        _MouseEvent = _Events.None
        _HoverColumn = -1
        _MouseX = 0
        _MiniScrollBar = CBool(Common.MyConfig("FileList/MiniScrollBar").Value)
        ' Both bars configured gives Both, one gives that bar, none gives None; the mini bar
        ' setting survives only when the vertical bar is off.
        If Common.MyConfig("FileList/ScrollBar").Value = True And Common.MyConfig("FileList/HScrollBar").Value = True Then
            _MiniScrollBar = False
            ScrollBars = ScrollBars.Both
        ElseIf Common.MyConfig("FileList/ScrollBar").Value = True Then
            _MiniScrollBar = False
            ScrollBars = ScrollBars.Vertical
        ElseIf Common.MyConfig("FileList/HScrollBar").Value = True Then
            ScrollBars = ScrollBars.Horizontal
        Else
            ScrollBars = ScrollBars.None
        End If
        _FileReload = False


        _ThumbnailMode = False
        _IconUpdateLock = New Object()

        ' The watcher reload timer's interval comes from FileList/WatcherInterval.
        timFileList.Interval = CInt(Common.MyConfig("FileList/WatcherInterval").Value)
        timFileList.Enabled = True

        _DelayIconLoad = CBool(Common.MyConfig("Icon/IconLoader").Value)
        _SmallIcon = CBool(Common.MyConfig("Icon/SmallIcon").Value)
        _DisableClickAndSelect = CBool(Common.MyConfig("MouseBinds/DisableClickAndSelect").Value)
        ' History is created only once, so calling InitControl again keeps earlier navigation.
        If _LocalHistory Is Nothing Then
            _LocalHistory = New LocalHistoryItemCollection
            _LocalHistoryIndex = 0
        End If

        _IconLoader = Common.MyIconLoader


        DisableClick = False
        timIconLoader.Interval = 20
        timIconLoader.Enabled = True

        ' A new reader is created on each call, and WithEvents connects its CompleateRead event to
        ' this control.
        _BGReader = New BackgroundDirectoryReader

        _ViewStyle = CStr(Common.MyConfig("View/ViewStyle").Value)
        _SelectStyle = CStr(Common.MyConfig("View/SelectStyle").Value)

        _LoadIcon = CBool(Common.MyConfig("Icon/LoadIcon").Value)
        _LoadIcon2 = CBool(Common.MyConfig("Icon/LoadIcon2").Value)

        _ThumbnailSize = CInt(Common.MyConfig("Icon/ThumbnailSize").Value)

        _CLCursor = Common.MyConfig("View/Colors/Cursor").GetColor
        _CLText = Common.MyConfig("View/Colors/FileList").GetColor
        _CLDir = Common.MyConfig("View/Colors/Directory").GetColor
        _CLRO = Common.MyConfig("View/Colors/ReadOnly").GetColor
        _CLHID = Common.MyConfig("View/Colors/Hidden").GetColor
        _CLSYS = Common.MyConfig("View/Colors/System").GetColor
        _CLBG = Common.MyConfig("View/Colors/Background").GetColor
        _CLBG2 = Common.MyConfig("View/Colors/Background2").GetColor
        _CLSL = Common.MyConfig("View/Colors/SelectedFile").GetColor
        _CLSLBG = Common.MyConfig("View/Colors/SelectedFileBackground").GetColor
        _CLMSCB = Common.MyConfig("View/Colors/MiniScrollBar").GetColor

        _IconOverlay = CBool(Common.MyConfig("Icon/IconOverlay").Value)


        _AF_Readonly = CBool(Common.MyConfig("FileList/AttrFilter/ReadOnly").Value)
        _AF_Hidden = CBool(Common.MyConfig("FileList/AttrFilter/Hidden").Value)
        _AF_System = CBool(Common.MyConfig("FileList/AttrFilter/System").Value)
        _AF_Archive = CBool(Common.MyConfig("FileList/AttrFilter/Archive").Value)

        Me.BackColor = _CLBG
    End Sub

    ''' <summary>
    ''' Saves the cursor file into the current history entry, resolves a relative path against this
    ''' pane's path (the shared current directory may belong to another pane), loads the resolved
    ''' folder, then drops forward entries and appends. History A, B, C at B followed by a move to D
    ''' becomes A, B, D at index 2; beyond 20 entries the oldest goes.
    ''' </summary>
    Public Sub ChangeDirectory(ByVal path As String)
        If _LocalHistory.Count > 0 AndAlso CurrentItem IsNot Nothing Then
            _LocalHistory(_LocalHistoryIndex).FileName = CurrentItem.FileName
        End If
        Dim pv As New PathValidator(path)
        If pv.IsAbsolute = False AndAlso _Path IsNot Nothing Then
            MyVFS.ChangeDirectory(_Path)
        End If

        MyVFS.ChangeDirectory(path)
        Me.Path = Common.MyVFS.CurrentDirectory
        Dim li As New LocalHistoryItem(Me.Path, "")

        If _LocalHistoryIndex < _LocalHistory.Count - 1 Then
            _LocalHistory.RemoveRange(_LocalHistoryIndex + 1, _LocalHistory.Count - _LocalHistoryIndex - 1)
        End If
        _LocalHistory.Add(li)
        If _LocalHistory.Count > 20 Then
            _LocalHistory.RemoveAt(0)
        End If

        _LocalHistoryIndex = _LocalHistory.Count - 1

    End Sub

    ''' <summary>
    ''' Moves up one level and places the cursor on the folder just left, centred; _Draw suppresses
    ''' the paints in between. Nothing happens when there is no parent directory.
    ''' </summary>
    Public Sub ChangeDirectoryToParent()
        Dim fn As String = MyVFS.GetFileName(Me.Path)
        Dim p As String = MyVFS.GetDirectoryName(Me.Path)
        _Draw = True

        If Not p Is Nothing Then
            ChangeDirectory(p)
            SetCursorPosition(fn)
            CenterCursor()

        End If
        _Draw = False


    End Sub

    ''' <summary>
    ''' Saves the cursor file into the current entry, then steps back past folders that no longer
    ''' exist and restores the remembered cursor file. Path is set directly, so history is not
    ''' modified; if no earlier folder exists the index ends at 0 with the path unchanged.
    ''' </summary>
    Public Sub HistoryBack()
        If _LocalHistory.Count = 0 Then Exit Sub
        If _LocalHistory.Count > 0 AndAlso CurrentItem IsNot Nothing Then
            _LocalHistory(_LocalHistoryIndex).FileName = CurrentItem.FileName
        End If
        While _LocalHistoryIndex > 0
            _LocalHistoryIndex -= 1
            If MyVFS.ExistsDirectory(_LocalHistory.Item(_LocalHistoryIndex).Path) Then
                Me.Path = _LocalHistory.Item(_LocalHistoryIndex).Path
                If _LocalHistory.Item(_LocalHistoryIndex).FileName = "" Then Exit While
                SetCursorPosition(_LocalHistory.Item(_LocalHistoryIndex).FileName)
                Exit While
            End If
        End While

    End Sub
    ''' <summary>
    ''' Mirror of HistoryBack, stepping forward past folders that no longer exist.
    ''' </summary>
    Public Sub HistoryForward()
        If _LocalHistory.Count = 0 Then Exit Sub
        If _LocalHistory.Count > 0 AndAlso CurrentItem IsNot Nothing Then
            _LocalHistory(_LocalHistoryIndex).FileName = CurrentItem.FileName
        End If
        While _LocalHistoryIndex < _LocalHistory.Count - 1
            _LocalHistoryIndex += 1
            If MyVFS.ExistsDirectory(_LocalHistory.Item(_LocalHistoryIndex).Path) Then
                Me.Path = _LocalHistory.Item(_LocalHistoryIndex).Path
                If _LocalHistory.Item(_LocalHistoryIndex).FileName = "" Then Exit While
                SetCursorPosition(_LocalHistory.Item(_LocalHistoryIndex).FileName)
                Exit While
            End If
        End While

    End Sub

    ''' <summary>
    ''' With -1 it flags the cursor row; otherwise it moves the cursor field directly, without the
    ''' clamping, scrolling or ChangeIndex of the property. The parent entry is never flagged, and
    ''' the anchor moves to the index.
    ''' </summary>
    Public Sub SelectFile(Optional ByVal index As Integer = -1)

        If _Items Is Nothing Then Exit Sub
        If index = -1 Then
            index = SelectedIndex
        Else
            _SelectedIndex = index

        End If

        _SelectStart = index
        Dim f As FileItem
        SyncLock _Lock
            f = Me.Items(index)
            If Not f.IsParent Then
                f.Selected = True
            End If

        End SyncLock
        RefreshSelectedInfo()
    End Sub

    ''' <summary>
    ''' Unlike SelectFile it moves the cursor through the property, so the view scrolls and
    ''' ChangeIndex can be raised; it does not take the list lock.
    ''' </summary>
    Public Sub ClearFile(Optional ByVal index As Integer = -1)
        If _Items Is Nothing Then Exit Sub
        If index = -1 Then
            index = SelectedIndex
        Else
            SelectedIndex = index

        End If

        _SelectStart = index
        Dim f As FileItem
        f = Me.Items(index)
        If Not f.IsParent Then
            f.Selected = False
        End If


        RefreshSelectedInfo()
    End Sub

    ''' <summary>
    ''' Flags an inclusive range in either direction: 5 to 2 flags 5, 4, 3 and 2. The anchor is not
    ''' moved, so repeated shift-clicks extend from the same start.
    ''' </summary>
    Public Sub SelectFiles(ByVal startindex As Integer, ByVal endindex As Integer)
        If _Items Is Nothing Then Exit Sub
        SyncLock _Lock
            Dim f As FileItem
            Do
                f = _Items(startindex)
                If Not f.IsParent Then
                    f.Selected = True
                End If

                If startindex = endindex Then Exit Do
                startindex += IIf(startindex < endindex, 1, -1)

            Loop
        End SyncLock
        RefreshSelectedInfo()
    End Sub

    ''' <summary>
    ''' Toggles one item, with -1 meaning the cursor row; the parent entry is left alone and the
    ''' anchor moves to the index.
    ''' </summary>
    Public Sub ReverseFile(Optional ByVal index As Integer = -1)
        If _Items Is Nothing Then Exit Sub
        If index = -1 Then
            index = _SelectedIndex
        Else
            _SelectedIndex = index

        End If

        _SelectStart = index
        Dim f As FileItem
        SyncLock _Lock
            f = Me.Items(index)
            If Not f.IsParent Then
                f.Selected = Not f.Selected
            End If

        End SyncLock
        RefreshSelectedInfo()
    End Sub


    ''' <summary>
    ''' With fileonly set, directories are skipped; the parent entry is never toggled.
    ''' </summary>
    Public Sub ReverseAll(Optional ByVal fileonly As Boolean = False)
        If _Items Is Nothing Then Exit Sub
        SyncLock _Lock
            For Each f As FileItem In _Items
                If Not f.IsParent And (Not f.IsDirectory Or Not fileonly) Then
                    f.Selected = Not f.Selected
                End If
            Next
        End SyncLock
        RefreshSelectedInfo()
    End Sub

    ''' <summary>
    ''' With fileonly set, only non-directories are flagged; the parent entry is never flagged.
    ''' </summary>
    Public Sub SelectAll(Optional ByVal fileonly As Boolean = False)
        If _Items Is Nothing Then Exit Sub

        SyncLock _Lock
            For Each f As FileItem In _Items
                If Not f.IsParent And (Not f.IsDirectory Or Not fileonly) Then
                    f.Selected = True
                End If
            Next
        End SyncLock
        RefreshSelectedInfo()
    End Sub

    ''' <summary>
    ''' Clears every flag, the parent entry's included, then recounts.
    ''' </summary>
    Public Sub ClearAll()
        If _Items Is Nothing Then Exit Sub
        If _Items IsNot Nothing Then
            SyncLock _Lock
                For Each f As FileItem In _Items
                    f.Selected = False
                Next
            End SyncLock
            RefreshSelectedInfo()
        End If
    End Sub

    ''' <summary>
    ''' Moves cursor and anchor to the first item whose FileName matches exactly; returns False when
    ''' nothing matches, and also with no list, where Nothing converts to False.
    ''' </summary>
    Public Function SetCursorPosition(ByVal filename As String) As Boolean
        If _Items Is Nothing Then Return Nothing
        For i As Integer = 0 To _Items.Count - 1
            If _Items(i).FileName = filename Then
                SelectedIndex = i
                SelectStart = i
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Cursor 50 with 20 visible rows gives ScrollTop 40; the setter clamps near either end.
    ''' </summary>
    Public Sub CenterCursor()
        ScrollTop = SelectedIndex - ScrollHeight \ 2


    End Sub

    ''' <summary>
    ''' Stores the requested type and direction, which the header arrow shows. With
    ''' FileList/ReverseSortDate on, the direction passed to Items.Sort is inverted for the two date
    ''' types only.
    ''' </summary>
    Public Sub Sort(ByVal sorttype As FileItemsSortType, ByVal reverse As Boolean)
        _SortType = sorttype
        _SortReverse = reverse

        If _Items IsNot Nothing Then
            SyncLock _Lock
                If Common.MyConfig("FileList/ReverseSortDate").Value = True AndAlso _
                    (sorttype = FileItemsSortType.CreateTime Or sorttype = FileItemsSortType.LastWriteTime) Then
                    reverse = Not reverse
                End If


                _Items.Sort(sorttype, reverse)

                RaiseEvent ChangeSort(Me, New System.EventArgs)
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Re-reads the folder unless showing find results, then restores the scroll position and the
    ''' cursor, by file name or else by the old index clipped to the new last item. Calls from other
    ''' threads are marshalled through Invoke.
    ''' </summary>
    Public Delegate Sub ReloadDelegate(ByVal keepselected As Boolean)
    Public Sub Reload(Optional ByVal keepselected As Boolean = False)
        If Not Me.InvokeRequired Then
            Dim oldfn As String
            Dim oldsi As Integer


            Dim oldItems As FileItemCollection = Me.Items
            Dim oldst As Integer = ScrollTop
            oldsi = Me.SelectedIndex
            oldfn = ""


            If CurrentItem IsNot Nothing Then oldfn = CurrentItem.FileName
            If Not _IsFindResult Then
                ReadPath()
                ' Selection is carried over by full path: each new item takes the flag of the old
                ' item with the same FullName, and new names start unflagged.
                If keepselected Then
                    For Each item As FileItem In _Items
                        Dim o As FileItem = oldItems.FindPath(item.FullName)
                        If o IsNot Nothing Then

                            item.Selected = o.Selected
                        End If

                    Next

                End If
            End If


            ' Scroll is restored before the cursor so the SelectedIndex setter scrolls only if the
            ' cursor would be off-screen. A cursor on b.txt at row 5 moves to row 4 if b.txt now
            ' sorts there.
            ScrollTop = oldst
            If Not SetCursorPosition(oldfn) Then
                If oldsi >= _Items.Count Then oldsi = _Items.Count - 1
                Me.SelectedIndex = oldsi
                SelectStart = oldsi

            End If
            Me.Refresh()

            RaiseEvent ChangePath(Me, New System.EventArgs)
        Else
            Me.Invoke(New ReloadDelegate(AddressOf Reload), New Object() {keepselected})
        End If

    End Sub

    ''' <summary>
    ''' Only sets a flag; the next list timer tick updates the scrollbar range and repaints once, so
    ''' many added results cost one repaint.
    ''' </summary>
    Public Sub FindReusltUpdate()
        _FindResultUpdate = True
    End Sub

    ''' <summary>
    ''' Drops results whose path no longer exists, walking backwards so removals do not shift
    ''' unvisited indices; reassigning SelectedIndex clamps it to the new range, and a reload is
    ''' marked pending for the timer.
    ''' </summary>
    Public Sub FindResultReload()
        SyncLock _Lock
            Dim i As Integer
            For i = _Items.Count - 1 To 0 Step -1

                If Not MyVFS.Exists(_Items(i).FullName) Then
                    _Items.RemoveAt(i)
                End If
            Next
            vscFileList.Maximum = Items.Count - 1
            Me.SelectedIndex = _SelectedIndex

        End SyncLock
        _FileReload = True
    End Sub

    ''' <summary>
    ''' Records the current path and cursor file on the cached drive item, with an empty file name
    ''' for an empty list; nothing is recorded without a drive item.
    ''' </summary>
    Public Sub SaveCursor()
        If Me.DriveItem IsNot Nothing Then
            DriveItem.CurrentPath = _Path
            If Not Me.CurrentItem Is Nothing Then
                DriveItem.CurrentFile = CurrentItem.FileName
            Else
                DriveItem.CurrentFile = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calls Release on the items, empties the list, resets the scroll range, cursor and anchor,
    ''' and stops watching and any pending reload; it needs an existing list.
    ''' </summary>
    Public Sub Clear()
        _Items.Release()
        _Items.Clear()
        vscFileList.Minimum = 0
        vscFileList.Maximum = 0
        vscFileList.Value = 0
        _ScrollTop = 0
        _SelectedIndex = 0
        _SelectStart = 0

        fswFileList.EnableRaisingEvents = False
        _FileReload = False
    End Sub

    ''' <summary>
    ''' Appends only while the list is in find-result mode and ignores the item otherwise; the
    ''' scrollbar range follows through FindReusltUpdate.
    ''' </summary>
    Public Sub AddCustomItem(ByVal item As FileItem)
        SyncLock _Lock
            If IsFindResult Then
                _Items.Add(item)
                If SelectedIndex < 0 Then SelectedIndex = 0
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Recounts flags and sizes over the whole list, then raises ChangeSelectItem while the lock is
    ''' still held.
    ''' </summary>
    Public Sub RefreshSelectedInfo()
        SyncLock _Lock
            _SelectedCount = 0
            _SelectedSize = 0
            For Each fi As FileItem In _Items
                If fi.Selected Then
                    _SelectedCount += 1
                    If fi.Length > 0 Then _SelectedSize += fi.Length
                End If
            Next
            RaiseEvent ChangeSelectItem(Me, New System.EventArgs)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Calls Release on the old items and stops the icon loader before replacing the list, uses the
    ''' background reader's items when it has any and otherwise reads synchronously. A read that
    ''' throws shows the message and yields an empty list for the path; find-result mode is always
    ''' cleared.
    ''' </summary>
    Private Sub ReadPath()
        SyncLock _Lock
            ClearIcon()
            If Not _IconLoader Is Nothing Then
                _IconLoader.Stop()
            End If
            Dim col As FileItemCollection = Nothing
            Me._IsFindResult = False

            Try
                If Common.MyVFS.ExistsDirectory(_Path) Then
                    ' The drive item is cached before the watcher is configured because the
                    ' watcher setter chooses its setting by drive kind.
                    _DriveItem = CurrentDriveItem
                    FileSystemWatcherEnabled = True
                    If _BGReader.Items Is Nothing Then
                        _FileReload = False
                        col = Common.MyVFS.GetFiles(_Path, "*", True)
                    Else
                        col = _BGReader.Items
                        _BGReader.Abort()
                    End If

                End If
            Catch ex As Exception
                PluginMessage.Show(ex.Message, MessageStyle.Information)
                col = New FileItemCollection()
                col.DirectoryName = _Path
            End Try
            ' col stays Nothing when the directory does not exist. The user is
            ' told, and the read is retried with the path that FindLiveDirectory returns.
            If col Is Nothing Then
                PluginMessage.Show(Common.MyPlugin.GetMessage("DirectoryNotFound"), MessageStyle.Information)

                ' FindLiveDirectory gives the path back when no other folder can be listed; the
                ' pane is then shown empty rather than read again.
                Dim live As String = Common.MyVFS.FindLiveDirectory(_Path)
                If live <> _Path Then
                    _Path = live
                    ReadPath()
                    Exit Sub
                End If
                col = New FileItemCollection
                col.Virtual = False
            End If

            If col Is Nothing Then Throw New Exception

            If Not col Is Nothing Then
                _Items = col
                ' Filters are applied before sorting. The cursor, anchor and scroll position are
                ' then reset to the top. For an empty list the scrollbar range is reset to 0.
                SubmitPashMask()
                Sort(_SortType, _SortReverse)
                Me.SelectedIndex = 0
                SelectStart = 0
                ScrollTop = 0
                If col.Count > 0 Then
                    vscFileList.Minimum = 0
                    vscFileList.Maximum = _Items.Count - 1
                    vscFileList.Value = 0
                Else
                    vscFileList.Minimum = 0
                    vscFileList.Maximum = 0
                    vscFileList.Value = 0
                    Me.SelectedIndex = 0
                End If
            End If

            RefreshSelectedInfo()
            RaiseEvent ChangePath(Me, New System.EventArgs)

            ' The loader restarts only after the new list, order and scroll state are in place.
            If Not _IconLoader Is Nothing Then
                _IconLoader.Restart()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Draws rows ScrollTop to ScrollBottom: the background or selection first, then each column
    ''' from the left edge shifted by the horizontal offset, then the cursor underline. A failing
    ''' row is reported and drawing continues with the next.
    ''' </summary>
    Private Sub DrawFileList(ByVal g As Drawing.Graphics)
        Dim last As Integer
        Dim cou As Integer = 0
        Dim rowHeight As Integer
        Dim TextPositionY As Integer

        Dim LoadIcon As Boolean

        Dim cx As Integer = 0
        Dim cy As Integer = HeaderHeight


        LoadIcon = True
        If Not _DriveItem Is Nothing AndAlso _DriveItem.DriveItemType = DriveItemType.Local Then
            LoadIcon = _LoadIcon
        Else

            LoadIcon = _LoadIcon2
        End If

        Dim format As New Drawing.StringFormat(Drawing.StringFormat.GenericTypographic)
        format.FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
        format.Trimming = StringTrimming.EllipsisCharacter
        format.LineAlignment = StringAlignment.Center

        Dim rigthformat As New Drawing.StringFormat(Drawing.StringFormat.GenericTypographic)
        rigthformat.FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
        rigthformat.Trimming = StringTrimming.EllipsisCharacter
        rigthformat.Alignment = StringAlignment.Far
        rigthformat.LineAlignment = StringAlignment.Center

        rowHeight = ItemHeight
        ' Baseline for the cursor underline: a 16-pixel row with a 12-pixel font gives (16 - 12) /
        ' 2 + 12 - 1 = 13 pixels below the row top.
        TextPositionY = CInt((rowHeight - Me.FontHeight) / 2 + Me.FontHeight - 1)

        Dim offset As Integer
        Dim iconsize As Integer

        ' Thumbnail inset by configured size: 48 gives 8 pixels, 64 gives 16, any other size 0;
        ' the inset shifts every icon drawn in the row.
        If _ThumbnailMode Then

            Select Case _ThumbnailSize
                Case 32
                    iconsize = 0
                Case 48
                    iconsize = 8

                Case 64
                    iconsize = 16

                Case Else

                    iconsize = 0
            End Select
        Else
            iconsize = 0
        End If


        last = ScrollBottom
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

        While True


            Dim i As Integer = cou + _ScrollTop

            If i > last Then Exit While

            Try

                Dim item As FileItem = Me.Items(i)


                Dim cl As Color
                cx = -hscFileList.Value

                ' Later checks win, so the system colour beats hidden, hidden beats read-only and
                ' read-only beats the directory colour.
                cl = _CLText
                If item.IsDirectory Then cl = _CLDir
                If item.IsReadonly Then cl = _CLRO
                If item.IsHidden Then cl = _CLHID
                If item.IsSystem Then cl = _CLSYS

                Dim cb As Color = _CLBG

                ' Unflagged rows get a stripe on odd indices in the "StripePants" style; flagged
                ' rows use a translucent fill, the themed fill (active or inactive by focus), or
                ' flat colours that also change the text colour.
                If Not item.Selected Then
                    Select Case _ViewStyle
                        Case "StripePants"
                            If i Mod 2 = 1 Then

                                Using bgbrush As New SolidBrush(_CLBG2)
                                    g.FillRectangle(bgbrush, cx, cy, Me.ClientSize.Width, rowHeight)
                                End Using
                            End If
                    End Select
                Else
                    If _SelectStyle = "SeeThrough" Then
                        PluginApp.Utils.DrawVistaRectangele(g, New Rectangle(cx, cy, Me.ClientSize.Width, rowHeight), PluginUtils.DVRType.MinimumScrollbar, PluginUtils.DVRBorder.LeftTopBottom, _CLSLBG.ToArgb)

                    ElseIf PluginApp.VisualStyle = PluginApp.VisualStyles.Vista Or _
                    PluginApp.VisualStyle = PluginApp.VisualStyles.VistaClass Then
                        If Me.Focused Then
                            PluginApp.Utils.DrawVistaRectangele(g, New Rectangle(cx, cy, Me.ClientSize.Width, rowHeight), PluginUtils.DVRType.ItemSelectActive, PluginUtils.DVRBorder.LeftTopBottom, 0)
                        Else
                            PluginApp.Utils.DrawVistaRectangele(g, New Rectangle(cx, cy, Me.ClientSize.Width, rowHeight), PluginUtils.DVRType.ItemSelectInActive, PluginUtils.DVRBorder.LeftTopBottom, 0)
                        End If


                    Else
                        cl = _CLSL
                        cb = _CLSLBG
                        Using slbrush As New SolidBrush(cb)
                            g.FillRectangle(slbrush, cx, cy, Me.ClientSize.Width, rowHeight)
                        End Using

                    End If
                End If

                For Each c As FileListColumn In _Columns
                    Dim pad As Integer = 0

                    Dim s As String = ""

                    ' Text is inset 4 pixels from the column's left edge.
                    Dim r As New Rectangle(cx + 4, cy, c.Width - 4, rowHeight)

                    Select Case c.Style
                        Case FileListColumnStyle.Icon '"Icon"
                            s = ""
                        Case FileListColumnStyle.FileName
                            s = item.FileName
                        Case FileListColumnStyle.FileBaseName
                            s = item.FileBaseName
                        Case FileListColumnStyle.FileExtension
                            s = item.FileExtension
                        Case FileListColumnStyle.Length
                            ' A directory with negative length shows as <DIR>; files, and
                            ' directories with a known size, show the size text.
                            If Not item.IsDirectory Or item.Length >= 0 Then
                                s = Common.GetSizeTextDetail(item.Length)
                            Else
                                s = "<DIR>"
                            End If
                        Case FileListColumnStyle.LengthL
                            If Not item.IsDirectory Or item.Length >= 0 Then
                                s = String.Format("{0:#,###,###,###,##0}", item.Length)
                            Else
                                s = "<DIR>"
                            End If
                        Case FileListColumnStyle.CreateTime
                            s = String.Format("{0:yyyy/MM/dd HH:mm}", item.CreateTime)
                        Case FileListColumnStyle.LastWriteTime
                            s = String.Format("{0:yyyy/MM/dd HH:mm}", item.LastWriteTime)
                        Case FileListColumnStyle.CreateTimeS
                            s = String.Format("{0:yy/MM/dd HH:mm}", item.CreateTime)
                        Case FileListColumnStyle.LastWriteTimeS
                            s = String.Format("{0:yy/MM/dd HH:mm}", item.LastWriteTime)
                        Case FileListColumnStyle.Attribute
                            If item.IsDirectory Then s += "D"
                            If item.IsSystem Then s += "S"
                            If item.IsHidden Then s += "H"
                            If item.IsReadonly Then s += "R"
                            If item.IsArchive Then s += "A"
                            If item.IsReparsePoint Then s += "J"

                        Case FileListColumnStyle.Information
                            s = item.Infomation
                    End Select
                    If c.Style = FileListColumnStyle.Icon Then
                        SyncLock Common.MyIconLoaderLock

                            ' The parent entry gets the built-in bitmap once, with a clone as its
                            ' large icon, so later paints reuse it.
                            If item.IsParent Then
                                If item.SmallIcon Is Nothing Then
                                    item.SmallIcon = CType( _
                                    My.Resources.ResourceManager.GetObject("ChDirToParent"), _
                                    Bitmap _
                                    )

                                    item.LargeIcon = CType( _
                                    item.SmallIcon.Clone, _
                                    Bitmap _
                                    )
                                End If

                            ElseIf Not item.Virtual Then
                                ' The icon cache fills what it can; outside thumbnail mode with
                                ' delayed loading off, a missing small icon is fetched right here
                                ' during painting.
                                If LoadIcon Then
                                    Common.MyIconCache.SetIcon(item)
                                    If Not _ThumbnailMode And item.SmallIcon Is Nothing And Not _DelayIconLoad Then
                                        item.SmallIcon = PluginApp.Utils.GetIcon(item.FullName, False)
                                    End If
                                End If
                            End If
                            If _ThumbnailMode And Not item.LargeIcon Is Nothing Then
                                ' The overlay is drawn into the item's own bitmap and the item is
                                ' flagged, so repeated paints do not stack it; large icons take it
                                ' at the bottom-left, small ones at the top-left.
                                If Not item.IsParent AndAlso Not item.OverlayLarge AndAlso _IconOverlay Then

                                    item.OverlayLarge = True
                                    Dim iOverlay As System.Drawing.Bitmap = IconLoader.GetOverlayIcon(item.FullName, True)

                                    If Not iOverlay Is Nothing Then
                                        Dim g2 As Drawing.Graphics

                                        g2 = System.Drawing.Graphics.FromImage(item.LargeIcon)

                                        g2.DrawImage(iOverlay, 0, item.LargeIcon.Height - iOverlay.Height)
                                        g2.Dispose()
                                        iOverlay.Dispose()
                                    End If


                                End If
                                Dim ioffset As Integer = 0
                                Dim joffset As Integer = 0
                                ' Centres the large icon in the thumbnail cell: a 48-pixel icon in
                                ' a 64-pixel cell is offset 8 pixels each way.
                                ioffset = CInt((_ThumbnailSize - item.LargeIcon.Width) / 2)
                                joffset = CInt((_ThumbnailSize - item.LargeIcon.Height) / 2)
                                g.DrawImage(item.LargeIcon, cx + ioffset, cy + joffset)
                            ElseIf Not _ThumbnailMode And Not item.SmallIcon Is Nothing Then
                                If Not item.IsParent AndAlso Not item.OverlaySmall AndAlso _IconOverlay Then

                                    item.OverlaySmall = True

                                    Dim iOverlay2 As System.Drawing.Bitmap = ContextMenuModule.GetOverlayIcon(IntPtr.Zero, item.FullName, False)

                                    If Not iOverlay2 Is Nothing Then
                                        Dim g2 As Drawing.Graphics

                                        g2 = System.Drawing.Graphics.FromImage(item.SmallIcon)

                                        g2.DrawImage(iOverlay2, 0, 0)
                                        g2.Dispose()
                                        iOverlay2.Dispose()
                                    End If
                                End If


                                If Not _SmallIcon Then
                                    g.DrawImage(item.SmallIcon, cx + iconsize, cy + iconsize)
                                Else
                                    g.DrawImage(item.SmallIcon, cx + iconsize, cy + iconsize, 12, 12)
                                End If
                            Else

                                ' Without a loaded icon a generic folder or file icon stands in
                                ' and is disposed after drawing.
                                Dim iconx As System.Drawing.Bitmap
                                If item.IsDirectory Then
                                    If Not _ThumbnailMode Then
                                        iconx = IconLib.GetFolderIcon(False)
                                    Else
                                        iconx = IconLib.GetFolderIcon(True)
                                    End If
                                Else
                                    If Not _ThumbnailMode Then
                                        iconx = IconLib.GetDefaultIcon(False)
                                    Else
                                        iconx = IconLib.GetDefaultIcon(True)
                                    End If
                                End If
                                If Not _SmallIcon Then
                                    g.DrawImage(iconx, cx + iconsize, cy + iconsize)
                                Else
                                    If _ThumbnailMode Then
                                        g.DrawImage(iconx, cx + iconsize, cy + iconsize)
                                    Else
                                        g.DrawImage(iconx, cx + iconsize, cy + iconsize, 12, 12)
                                    End If
                                End If
                                iconx.Dispose()
                            End If
                        End SyncLock

                    Else
                        Select Case c.Align
                            Case HorizontalAlignment.Left
                                Using textbrush As New SolidBrush(cl)
                                    g.DrawString(s, Me.Font, textbrush, r, format)
                                End Using
                            Case HorizontalAlignment.Right
                                Using textbrush As New SolidBrush(cl)
                                    g.DrawString(s, Me.Font, textbrush, r, rigthformat)
                                End Using
                        End Select
                    End If


                    ' The cursor row gets an underline across every text column when CursorVisible
                    ' is on.
                    If c.Style <> FileListColumnStyle.Icon AndAlso i = _SelectedIndex And _CursorVisible = True Then
                        Dim cy2 As Integer = cy + TextPositionY

                        Using cursorpen As New Drawing.Pen(_CLCursor, 1)
                            g.DrawLine(cursorpen, cx, cy2, cx + c.Width - 1, cy2)
                        End Using
                    End If

                    cx += c.Width

                Next
            Catch ex As Exception
                MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            End Try
            cy += rowHeight
            cou += 1
        End While
        ' Both formats are created per paint and disposed here.
        format.Dispose()
        rigthformat.Dispose()

    End Sub

    ''' <summary>
    ''' Draws one header cell and returns its width for layout. Nothing means the filler cell from
    ''' the last column to the right edge: last column Left 170 and width 80 with a 400-pixel box
    ''' give Left 250 and width 150; a width of zero or less returns 0.
    ''' </summary>
    Private Function DrawHeader(ByVal g As Drawing.Graphics, ByVal column As FileListColumn) As Integer
        Dim HaveBlank As Boolean = False
        If Not column Is Nothing Then
            ' Clamping changes the stored column, so a width below the minimum persists after
            ' drawing.
            If column.Width < _MinimumWidth Then
                column.Width = _MinimumWidth
            End If
        Else

            column = New FileListColumn
            With column
                .Style = FileListColumnStyle.None
                .Left = _Columns(_Columns.Count - 1).Left + _Columns(_Columns.Count - 1).Width
                .Width = Me.picFileList.ClientRectangle.Width - .Left + hscFileList.Value
                .Index = -1
                If .Width <= 0 Then Return 0
            End With
            HaveBlank = True
        End If
        ' Drawing uses a clone shifted by the horizontal offset, so the stored Left stays in
        ' content coordinates for hit-testing.
        Dim c As FileListColumn = column.Clone
        With c
            c.Left -= hscFileList.Value

            Dim blankrect As New Rectangle(c.Left, 0, c.Width, HeaderHeight)
            Dim rect As New Rectangle(c.Left, 0, c.Width, HeaderHeight)
            Dim crect As New Rectangle(c.Left + 1, 1, c.Width - 2, HeaderHeight - 2)

            ' Type marks a column without a sort order: it gets no arrow and no sorted look.
            Dim t As FileItemsSortType = FileItemsSortType.Type

            Select Case c.Style
                Case FileListColumnStyle.None 'none

                Case FileListColumnStyle.Icon 'icon

                Case FileListColumnStyle.Information 'information

                Case FileListColumnStyle.FileBaseName
                    t = FileItemsSortType.FileName
                Case FileListColumnStyle.FileName
                    t = FileItemsSortType.FileName
                Case FileListColumnStyle.FileExtension
                    t = FileItemsSortType.Extension
                Case FileListColumnStyle.CreateTime
                    t = FileItemsSortType.CreateTime
                Case FileListColumnStyle.CreateTimeS
                    t = FileItemsSortType.CreateTime
                Case FileListColumnStyle.LastWriteTime
                    t = FileItemsSortType.LastWriteTime
                Case FileListColumnStyle.LastWriteTimeS
                    t = FileItemsSortType.LastWriteTime
                Case FileListColumnStyle.Length
                    t = FileItemsSortType.Length
                Case FileListColumnStyle.LengthL
                    t = FileItemsSortType.Length
                Case FileListColumnStyle.Attribute
                    t = FileItemsSortType.Attributes
            End Select

            Select Case PluginApp.VisualStyle
                Case PluginApp.VisualStyles.Classic
                    Using headerBrush As New SolidBrush(PluginApp.Colors.Control)
                        g.FillRectangle(headerBrush, rect)
                    End Using

                    Using headerPen As New Pen(PluginApp.Colors.ControlLightLight)
                        g.DrawLine(headerPen, blankrect.Left, blankrect.Top, blankrect.Right - 1, blankrect.Top)
                    End Using
                    Using headerPen As New Pen(PluginApp.Colors.ControlDark)
                        g.DrawLine(headerPen, crect.Left, crect.Bottom - 1, blankrect.Right - 1, crect.Bottom - 1)
                    End Using
                    Using headerPen As New Pen(PluginApp.Colors.ControlDarkDark)
                        g.DrawLine(headerPen, blankrect.Left, blankrect.Bottom - 1, blankrect.Right - 1, blankrect.Bottom - 1)
                    End Using

                    Using headerPen As New Pen(PluginApp.Colors.ControlLightLight)
                        g.DrawLine(headerPen, blankrect.Left, blankrect.Top, blankrect.Left, crect.Bottom - 1)
                    End Using
                    If Not HaveBlank Then
                        Using headerPen As New Pen(PluginApp.Colors.ControlDark)
                            g.DrawLine(headerPen, crect.Right - 1, crect.Top, crect.Right - 1, crect.Bottom - 1)
                        End Using
                        Using headerPen As New Pen(PluginApp.Colors.Black)
                            g.DrawLine(headerPen, blankrect.Right - 1, blankrect.Top, blankrect.Right - 1, blankrect.Bottom - 1)
                        End Using
                    End If
                Case PluginApp.VisualStyles.ClassicXP
                    Dim cs As Color
                    Dim ce As Color

                    ' Hovered headers draw lighter with a warm gradient, pressed ones darker;
                    ' others use the plain control colour.
                    If _HoverColumn < 0 Or _HoverColumn <> .Index Then
                        Using headerBrush As New SolidBrush(PluginApp.Colors.Control)
                            g.FillRectangle(headerBrush, rect)
                        End Using
                        cs = PluginApp.Colors.Control
                        ce = PluginApp.Colors.ControlDark
                    Else
                        If _MouseEvent <> _Events.HeaderClick Then
                            Using headerBrush As New SolidBrush(PluginApp.Colors.ControlLightLight)
                                g.FillRectangle(headerBrush, rect)
                            End Using
                            cs = PluginApp.Colors.Khaki
                            ce = PluginApp.Colors.Orange
                        Else
                            Using headerBrush As New SolidBrush(PluginApp.Colors.ControlDark)
                                g.FillRectangle(headerBrush, rect)
                            End Using
                            cs = PluginApp.Colors.ControlDark
                            ce = PluginApp.Colors.ControlDarkDark
                        End If
                    End If

                    If .Left > 0 Then
                        Using headerPen As New Pen(PluginApp.Colors.ControlLightLight)
                            g.DrawLine(headerPen, blankrect.Left, blankrect.Top + 3, blankrect.Left, blankrect.Bottom - 3)
                        End Using
                    End If
                    If Not HaveBlank Then
                        Using headerPen As New Pen(PluginApp.Colors.ControlDark)
                            g.DrawLine(headerPen, blankrect.Right - 1, blankrect.Top + 3, blankrect.Right - 1, blankrect.Bottom - 3)
                        End Using
                    End If

                    g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
                    g.PixelOffsetMode = Drawing.Drawing2D.PixelOffsetMode.HighQuality
                    ' The gradient is a 3-pixel strip along the bottom of the cell.
                    Dim blank As Int32 = HeaderHeight - 3

                    Dim gradarea As New Rectangle(.Left, blank, .Width, 3)

                    Dim gradbrush As New System.Drawing.Drawing2D.LinearGradientBrush(gradarea, cs, ce, Drawing.Drawing2D.LinearGradientMode.Vertical)

                    g.FillRectangle(gradbrush, gradarea)

                    g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.Default
                    g.PixelOffsetMode = Drawing.Drawing2D.PixelOffsetMode.Default

                Case PluginApp.VisualStyles.Vista, PluginApp.VisualStyles.VistaClass
                    If _HoverColumn < 0 Or _HoverColumn <> .Index Then

                        ' The column matching the current sort is drawn in the selected look when
                        ' not hovered.
                        If (_SortType <> t Or t = FileItemsSortType.Type) Then
                            PluginApp.Utils.DrawVistaRectangele(g, rect, PluginUtils.DVRType.UnSelectedBottom, PluginUtils.DVRBorder.LeftRight, 0)
                        Else

                            PluginApp.Utils.DrawVistaRectangele(g, rect, PluginUtils.DVRType.SelectedBottom, PluginUtils.DVRBorder.LeftRight, 0)

                        End If

                    Else
                        If _MouseEvent <> _Events.HeaderClick Then
                            PluginApp.Utils.DrawVistaRectangele(g, rect, PluginUtils.DVRType.NextSelectedBottom, PluginUtils.DVRBorder.LeftRightBottom, 0)
                        Else
                            PluginApp.Utils.DrawVistaRectangele(g, rect, PluginUtils.DVRType.PushSelectedBottom, PluginUtils.DVRBorder.LeftRightBottom, 0)

                        End If
                    End If
            End Select
            Dim offset As Integer = 0

            ' A pressed header shifts its text and arrow by one pixel.
            If _HoverColumn = .Index And _MouseEvent = _Events.HeaderClick Then
                offset = 1
            End If
            Dim texts As System.Drawing.SizeF = g.MeasureString(.Text, Me.Font, New Point(0, 0), Drawing.StringFormat.GenericTypographic)

            Using headerBrush As New SolidBrush(PluginApp.Colors.WindowText)
                g.DrawString(c.Text, Me.Font, headerBrush, .Left + 4 + offset, 4 + offset, Drawing.StringFormat.GenericTypographic)
            End Using

            ' The arrow sits 8 pixels after the caption; without reverse its apex points up, with
            ' reverse down.
            If _SortType = t And t <> FileItemsSortType.Type Then
                Dim sj As Integer
                sj = CInt(.Left + texts.Width + 8 + offset)
                Dim slx As Integer = 6
                Dim p1 As New Pen(Color.FromArgb(128, 0, 0, 0))
                Dim p2 As New Pen(Color.FromArgb(224, 255, 255, 255))

                If Not _SortReverse Then
                    g.DrawLine(p1, sj, HeaderHeight - 8, sj + 3, slx)
                    g.DrawLine(p1, sj + 3, slx, sj + 6, HeaderHeight - 8)

                    g.DrawLine(p2, sj, HeaderHeight - 8, sj + 6, HeaderHeight - 8)
                Else
                    g.DrawLine(p1, sj, slx, sj + 6, slx)
                    g.DrawLine(p1, sj, slx, sj + 3, HeaderHeight - 8)
                    g.DrawLine(p2, sj + 3, HeaderHeight - 8, sj + 6, slx)
                End If
            End If

            g.ResetClip()
            Return .Width

        End With

    End Function

    ''' <summary>
    ''' First removes items having any filtered attribute, then applies PathMask to files only,
    ''' directories always passing. Patterns are trimmed and upper-cased and matched with Like; a
    ''' leading "!" negates one. With "*.TXT,!*.BAK", a.txt stays, a.bak goes, and a.doc stays
    ''' because the negated pattern did not match.
    ''' </summary>
    Private Sub SubmitPashMask()

        Dim filter As Boolean
        ' Walking backwards keeps indices of unvisited items valid while removing.
        For i As Integer = _Items.Count - 1 To 0 Step -1
            Dim f As FileItem = _Items(i)
            filter = True
            If _AF_Readonly AndAlso f.IsReadonly Then
                filter = False
            End If
            If _AF_Hidden AndAlso f.IsHidden Then
                filter = False
            End If
            If _AF_System AndAlso f.IsSystem Then
                filter = False
            End If
            If _AF_Archive AndAlso f.IsArchive Then
                filter = False
            End If
            If Not filter Then
                _Items.RemoveAt(i)
            End If
        Next

        If _PathMask.Length > 0 Then

            Dim p() As String = _PathMask.Split(","c)

            Dim r() As Boolean

            If p.Length > 0 Then
                ReDim r(p.Length - 1)
                For n As Integer = 0 To p.Length - 1
                    p(n) = p(n).Trim.ToUpper
                    r(n) = False
                    If p(n).StartsWith("!") Then
                        p(n) = p(n).Substring(1)
                        r(n) = True
                    End If
                Next

                Dim b As Boolean
                Dim s As String
                For i As Integer = _Items.Count - 1 To 0 Step -1
                    Dim item As FileItem = _Items(i)
                    b = False

                    s = item.FileName.ToUpper
                    If Not item.IsDirectory Then
                        ' The first positive match keeps the file and the first negated match
                        ' drops it; with no decisive match the outcome is the value left by the
                        ' patterns checked, so a file matching none of all-positive patterns is
                        ' removed.
                        For n As Integer = 0 To p.Length - 1
                            If Not r(n) Then
                                If s Like p(n) Then
                                    b = True
                                    Exit For
                                End If
                            Else
                                b = True

                                If s Like p(n) Then
                                    b = False
                                    Exit For
                                End If
                            End If

                        Next

                        If Not b Then
                            _Items.RemoveAt(i)
                        End If
                    End If
                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' Calls Items.Release under the shared icon loader lock, the lock painting and the icon timer
    ''' hold while touching item icons.
    ''' </summary>
    Private Sub ClearIcon()
        SyncLock Common.MyIconLoaderLock
            If Not _Items Is Nothing Then
                _Items.Release()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Reports True in the designer and also while the plugin host is missing or columns or items
    ''' are not ready, so Load and Paint skip work before InitControl and the first read.
    ''' </summary>
    Private Function CheckDesignMode() As Boolean
        If Me.DesignMode Then Return True
        If Common.MyPlugin Is Nothing Then

            Return True
        End If
        If _Columns Is Nothing Then Return True

        If _Columns.Count = 0 Then Return True

        If _Items Is Nothing Then Return True
        Return False
    End Function


End Class
