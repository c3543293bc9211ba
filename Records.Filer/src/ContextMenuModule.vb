' Wraps Windows shell COM interfaces so the filer can show Explorer's context menu for files and
' get shell icons as bitmaps. Each routine resolves a path the same way: the desktop IShellFolder
' parses the directory into an absolute PIDL, binds to that folder's IShellFolder, parses the file
' name into a child PIDL, then asks the folder for a UI object (IContextMenu, IExtractIcon) or for
' IShellIconOverlay. PopupShellMenu and AddShellMenu store the menu they build in _icm2, and
' DoHandleMenuMsg uses it to forward menu messages while that menu is open. InitContexMenut must
' run before GetOverlayIcon, which otherwise returns Nothing because the image list handles are
' still zero.
Imports Common
Imports Common.MyScript
Imports Records.RecordsLib
Imports System.Runtime.InteropServices

Module ContextMenuModule
    ''' <summary>
    ''' Base for IDs from GetUniqueMenuID. 32768 is &amp;H8000, one above the 1..&amp;H7FFF range
    ''' handed to the shell in QueryContextMenu, so IDs built on it sit above every shell command
    ''' ID.
    ''' </summary>
    Private Const ShellComID As Integer = 32768

    ''' <summary>
    ''' Last IContextMenu2 built by PopupShellMenu or AddShellMenu, kept after those calls return so
    ''' DoHandleMenuMsg can reach it; each new menu replaces it.
    ''' </summary>
    Public _icm2 As IContextMenu2
    ''' <summary>
    ''' Handles of the system small and large image lists, filled by InitContexMenut and indexed by
    ''' GetOverlayIcon.
    ''' </summary>
    Public hImageList As IntPtr = IntPtr.Zero
    Public hImageListLarge As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' With SYSICONINDEX, SHGetFileInfo returns the system image list handle rather than an icon,
    ''' so any existing path serves and the drive root is used. The zero check makes repeat calls do
    ''' nothing, and the large list is fetched only together with the small one.
    ''' </summary>
    Public Sub InitContexMenut()
        Dim fi As New SHFILEINFO()

        If hImageList = IntPtr.Zero Then
            hImageList = APISH.SHGetFileInfo("C:\", _
                0, fi, Marshal.SizeOf(fi), SHGFI.SMALLICON Or SHGFI.SYSICONINDEX)

            hImageListLarge = APISH.SHGetFileInfo("C:\", _
                0, fi, Marshal.SizeOf(fi), SHGFI.LARGEICON Or SHGFI.SYSICONINDEX)
        End If
    End Sub


#Region "ContextMenu"
    ''' <summary>
    ''' Shows the shell context menu for one full path at screen point X,Y, owned by hwnd, and runs
    ''' the chosen command. A fresh popup receives shell items with IDs 1..&amp;H7FFF.
    ''' TrackPopupMenu with TPM_RETURNCMD returns the picked ID instead of posting WM_COMMAND, or 0
    ''' when the menu is dismissed. Both paths return 0.
    ''' </summary>
    Public Function PopupShellMenu(ByVal hwnd As IntPtr, _
                                   ByVal strFiles As String, _
                                   ByVal X As Integer, _
                                   ByVal Y As Integer) As Integer
        Dim nResult As Integer

        Dim info As New CMINVOKECOMMANDINFO()

        Dim nCount As Integer
        Dim hPopup As IntPtr


        Dim pcm As IContextMenu = Nothing
        Dim pcm2 As IContextMenu2 = Nothing

        Dim CFlag As Integer
        Dim psfFParent, psfFolder As IShellFolder

        Dim nParseEaten As Integer = 0
        Dim uCFlag As Integer = 0
        Dim pidlFParent, pidlFolder, ppv As IntPtr
        ppv = Nothing
        pidlFolder = Nothing
        pidlFParent = Nothing
        hPopup = IntPtr.Zero
        psfFParent = Nothing
        psfFolder = Nothing

        Dim Result As Integer
        Dim strPath As String = String.Empty
        Dim strFile As String = String.Empty

        ' For "C:\dir\a.txt", strPath is "C:\dir", which the desktop parses into an absolute PIDL,
        ' and strFile is "a.txt", which is parsed relative to that folder.
        strFile = System.IO.Path.GetFileName(strFiles)
        strPath = System.IO.Path.GetDirectoryName(strFiles)

        nParseEaten = 1
        uCFlag = 0
        pidlFParent = Nothing
        Try
        ' Both PIDLs, the popup and the three COM objects are freed in Finally, which also runs on
        ' the early Return 0.
        APISH.SHGetDesktopFolder(psfFParent) ' get the desktop folder
        psfFParent.ParseDisplayName(hwnd, _
                                    IntPtr.Zero, _
                                    strPath, _
                                    nParseEaten, _
                                    pidlFParent, _
                                    uCFlag)

        psfFolder = Nothing
        psfFParent.BindToObject(pidlFParent, _
                                IntPtr.Zero, _
                                IID.IID_IShellFolder, _
                                psfFolder)

        nParseEaten = 1
        uCFlag = 0

        If psfFolder IsNot Nothing Then
        psfFolder.ParseDisplayName(hwnd, _
                                   IntPtr.Zero, _
                                   strFile, _
                                   nParseEaten, _
                                   pidlFolder, _
                                   uCFlag)

        ppv = IntPtr.Zero
        ' The single child PIDL (count 1) yields a raw IContextMenu pointer in ppv. If binding
        ' failed, ppv stays zero and the method returns 0.
        psfFolder.GetUIObjectOf(hwnd, _
                                1, _
                                pidlFolder, _
                                IID.IID_IContextMenu, _
                                CFlag, _
                                ppv)
        End If

        If ppv <> IntPtr.Zero Then pcm = Marshal.GetObjectForIUnknown(ppv)

        If Not (IsNothing(pcm)) Then
            Const ID_SHELLMENUMIN As Integer = 1
            Const ID_SHELLMENUMAX As Integer = &H7FFF
            hPopup = APIWindow.CreatePopupMenu()

            ' The RCW is turned back into an IContextMenu pointer so QueryInterface can ask for
            ' IContextMenu2, which adds the HandleMenuMsg that DoHandleMenuMsg calls.
            Dim ppInterfaceObjPtr As IntPtr = _
                Marshal.GetComInterfaceForObject(pcm, _
                                                 GetType(IContextMenu))

            Dim ppContextMenu2 As IntPtr
            Marshal.QueryInterface(ppInterfaceObjPtr, _
                                   IID.IID_IContextMenu2, _
                                   ppContextMenu2)
            pcm2 = System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(ppContextMenu2)

            ' Fills the empty popup from position 0. CMF_EXPLORE asks for the entries Explorer
            ' shows in its tree-and-list view.
            pcm2.QueryContextMenu(hPopup, _
                                  CType(0, UInt32), _
                                  CType(ID_SHELLMENUMIN, UInt32), _
                                  CType(ID_SHELLMENUMAX, UInt32), _
                                  CType(CMF.CMF_EXPLORE, UInt32))

            ' Stored before TrackPopupMenu because the modal menu loop sends messages such as
            ' WM_INITMENUPOPUP and WM_DRAWITEM. The owner window must route these through
            ' DoHandleMenuMsg while the menu is up.
            _icm2 = pcm2

            Result = APIWindow.TrackPopupMenu(hPopup, _
                                              CType(TPM.TPM_RETURNCMD Or TPM.TPM_LEFTALIGN Or TPM.TPM_RIGHTBUTTON, UInt32), _
                                              CInt(X), _
                                              CInt(Y), _
                                              0, _
                                              hwnd, _
                                              IntPtr.Zero)
            If (Result <> 0) Then
                info.cbSize = Marshal.SizeOf(info)
                info.hwnd = hwnd
                ' lpVerb carries a command offset, not a string: the chosen ID minus idCmdFirst.
                ' Picking the item with ID 6 sends offset 5. nShow 1 is SW_SHOWNORMAL.
                info.lpVerb = CType(Result - ID_SHELLMENUMIN, IntPtr)
                info.lpParameters = IntPtr.Zero
                info.lpDirectory = IntPtr.Zero
                info.nShow = 1

                pcm2.InvokeCommand(info)
            End If
            ' Zeroing the handle after destroying it keeps Finally from destroying it again.
            APIWindow.DestroyMenu(hPopup)
            hPopup = IntPtr.Zero
        Else
            Return 0
        End If
        Finally
            If hPopup <> IntPtr.Zero Then APIWindow.DestroyMenu(hPopup)
            If pidlFolder <> IntPtr.Zero Then Marshal.FreeCoTaskMem(pidlFolder)
            If pidlFParent <> IntPtr.Zero Then Marshal.FreeCoTaskMem(pidlFParent)
            If pcm IsNot Nothing Then Marshal.ReleaseComObject(pcm)
            If psfFolder IsNot Nothing Then Marshal.ReleaseComObject(psfFolder)
            If psfFParent IsNot Nothing Then Marshal.ReleaseComObject(psfFParent)
        End Try
        Return nResult
    End Function

    ''' <summary>
    ''' Inserts the shell context menu for several files into an existing menu hMenu at position
    ''' idx, then strips some entries from idx onward. Every item is parsed relative to the
    ''' directory of items(0), so all items must share that folder, and at least one item is
    ''' required. Returns the number of entries the shell inserted, or 0 when no context menu was
    ''' obtained.
    ''' </summary>
    Public Function AddShellMenu(ByVal hwnd As IntPtr, ByVal hMenu As IntPtr, ByVal idx As Integer, ByVal items As FileItemCollection) As Integer
        Dim iniCount As Integer = 0
        Dim nCount As Integer
        Dim info As New CMINVOKECOMMANDINFO()

        Dim pcm As IContextMenu = Nothing
        Dim pcm2 As IContextMenu2 = Nothing

        Dim CFlag As Integer
        Dim psfFParent As IShellFolder = Nothing
        Dim psfFolder As IShellFolder = Nothing

        Dim nParseEaten As Integer = 0
        Dim uCFlag As Integer = 0

        Dim pidlFParent As IntPtr = IntPtr.Zero
        Dim pidlFolder As IntPtr = IntPtr.Zero
        Dim pidlList() As IntPtr
        Dim ppv As IntPtr

        Dim strPath As String = String.Empty
        Dim strFile As String = String.Empty

        iniCount = 0
        nCount = 0

        Dim nItem As Integer = 0
        ' One slot per item. Each slot receives a child PIDL from ParseDisplayName, and every
        ' non-zero slot is freed in Finally.
        ReDim pidlList(items.Count - 1)


        Try
            strFile = items(0).FileName
            strPath = items(0).DirectoryName
            nParseEaten = 1
            uCFlag = 0
            pidlFParent = Nothing
            APISH.SHGetDesktopFolder(psfFParent) ' get the desktop folder
            If psfFParent Is Nothing Then Return 0 ' no shell here: no shell entries
            psfFParent.ParseDisplayName(hwnd, _
                                        IntPtr.Zero, _
                                        strPath, _
                                        nParseEaten, _
                                        pidlFParent, _
                                        uCFlag)
            psfFolder = Nothing
            psfFParent.BindToObject(pidlFParent, _
                                    IntPtr.Zero, _
                                    IID.IID_IShellFolder, _
                                    psfFolder)
            nParseEaten = 1
            uCFlag = 0
            ' nItem ends as the number of parsed items and is passed below as the PIDL count.
            For Each item As FileItem In items
                psfFolder.ParseDisplayName(hwnd, _
                                           IntPtr.Zero, _
                                           item.FileName, _
                                           nParseEaten, _
                                           pidlList(nItem), _
                                           uCFlag)

                nItem += 1
            Next
            psfFolder.ParseDisplayName(hwnd _
                                       , IntPtr.Zero _
                                       , strFile _
                                       , nParseEaten _
                                       , pidlFolder _
                                       , uCFlag)
            ppv = IntPtr.Zero
            ' Passing the first array slot with count nItem asks the folder for one IContextMenu
            ' that covers all the selected items together.
            psfFolder.GetUIObjectOf(hwnd _
                                    , nItem _
                                    , pidlList(0) _
                                    , IID.IID_IContextMenu _
                                    , CFlag _
                                    , ppv)

            pcm = Marshal.GetObjectForIUnknown(ppv)

            If Not (IsNothing(pcm)) Then

                Dim ppInterfaceObjPtr As IntPtr = _
                    Marshal.GetComInterfaceForObject(pcm, _
                                                     GetType(IContextMenu))

                Dim ppContextMenu2 As IntPtr
                Marshal.QueryInterface(ppInterfaceObjPtr, _
                                       IID.IID_IContextMenu2, _
                                       ppContextMenu2)
                pcm2 = System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(ppContextMenu2)
                ' GetObjectForIUnknown holds its own reference, so the raw pointers from
                ' QueryInterface and GetComInterfaceForObject are released at once.
                Marshal.Release(ppContextMenu2)
                Marshal.Release(ppInterfaceObjPtr)

                ' Counting before and after QueryContextMenu gives the number of shell entries.
                ' Shell IDs use 1..&H7FFF, so the caller's own items need IDs outside that range,
                ' such as those from GetUniqueMenuID.
                iniCount = APIWindow.GetMenuItemCount(hMenu)

                pcm2.QueryContextMenu(hMenu, _
                                      CType(idx, UInt32), _
                                      CType(1, UInt32), _
                                      CType(&H7FFF, UInt32), _
                                      CType(CMF.CMF_EXPLORE, UInt32))

                _icm2 = pcm2
                nCount = APIWindow.GetMenuItemCount(hMenu)
            End If

            ' Walks positions from the last down to idx so that removing by position never shifts
            ' an entry that is still to be checked. Entries before idx are left alone. When no
            ' menu was obtained, nCount is 0 and the loop does not run for any idx of 0 or more.
            For id As Integer = nCount - 1 To idx Step -1
                Dim minfo As New MENUITEMINFO
                Dim fRemove As Boolean

                minfo.cbSize = Marshal.SizeOf(minfo)
                minfo.fMask = MIIM.ID Or MIIM.STRING Or MIIM.FTYPE
                '文字列の長さを取得する場合は fMask に MIIM_STRING を、cch の値を 0 にする
                If APIWindow.GetMenuItemInfo(hMenu, CType(id, UInt32), 1, minfo) Then
                    ' The first GetMenuItemInfo call fills cch with the caption length. One more
                    ' character leaves room for the terminating null, and the space-filled string
                    ' is the buffer the second call writes into.
                    minfo.cch += 1
                    minfo.dwTypeData = New String(ChrW(&H20), CInt(minfo.cch))
                    If APIWindow.GetMenuItemInfo(hMenu, CType(id, UInt32), 1, minfo) Then
                        fRemove = False

                        ' An entry is removed if any one test matches: its caption is one of the
                        ' Japanese labels for cut, copy, delete, create shortcut, rename or
                        ' Explorer; its ID is one of the listed values; or it is a separator.
                        Select Case CStr(minfo.dwTypeData)
                            Case "切り取り(&T)", "コピー(&C)", "削除(&D)", _
                                 "ショートカットの作成(&S)", "名前の変更(&M)", "エクスプローラ(&X)"
                                fRemove = True
                        End Select

                        Select Case minfo.wID
                            Case 17, 18, 25, 26, &H6F '切り取りコピー　削除
                                fRemove = True
                        End Select

                        If minfo.fType And MFT.MFT_SEPARATOR Then
                            fRemove = True
                        End If

                        If fRemove Then APIWindow.RemoveMenu(hMenu, CType(id, UInt32), MF.MF_BYPOSITION)
                    End If
                End If
            Next

        Finally
            ' All resources are released here, so exceptions during parsing or binding still free
            ' the PIDLs and COM objects.
            If ppv <> IntPtr.Zero Then Marshal.Release(ppv)
            For Each pidl As IntPtr In pidlList
                If pidl <> IntPtr.Zero Then Marshal.FreeCoTaskMem(pidl)
            Next
            If pidlFolder <> IntPtr.Zero Then Marshal.FreeCoTaskMem(pidlFolder)
            If pidlFParent <> IntPtr.Zero Then Marshal.FreeCoTaskMem(pidlFParent)
            If pcm IsNot Nothing Then Marshal.ReleaseComObject(pcm)
            If psfFParent IsNot Nothing Then Marshal.ReleaseComObject(psfFParent)
            If psfFolder IsNot Nothing Then Marshal.ReleaseComObject(psfFolder)
        End Try
        ' nCount is read before the removal loop, so removed entries still count. For a 3-item
        ' menu where the shell adds 10 entries, the result is 10, however many were stripped.
        Return nCount - iniCount
    End Function

    ''' <summary>
    ''' Returns a command ID not used by any item in hMenu. It first tries ShellComID plus the item
    ''' count, e.g. 32773 for 5 items. On a clash it draws ShellComID plus a random 0..&amp;H7FFE,
    ''' rescans the whole menu from the top, and repeats until nothing matches.
    ''' </summary>
    Public Function GetUniqueMenuID(ByVal hMenu As IntPtr) As Integer
        Dim nCount As Integer = APIWindow.GetMenuItemCount(hMenu)
        Dim nId As Integer = ShellComID + nCount

Retry:
        For i As Integer = 0 To nCount - 1
            Dim info As New MENUITEMINFO

            info.cbSize = Marshal.SizeOf(info)
            info.fMask = MIIM.ID
            info.dwTypeData = Nothing
            ' Items are read by position (fByPosition 1), and only the ID is requested, so no text
            ' buffer is needed.
            If APIWindow.GetMenuItemInfo(hMenu, CType(i, UInt32), 1, info) Then
                If nId = info.wID Then
                    nId = ShellComID + Int(Rnd() * &H7FFF)
                    GoTo Retry
                End If
            End If
        Next
        Return nId
    End Function

    ''' <summary>
    ''' Returns the shell overlay image for a full path as a bitmap. Returns Nothing when
    ''' InitContexMenut has not run, when the folder has no IShellIconOverlay, when no overlay
    ''' applies, or when any step throws, since the exception is swallowed.
    ''' </summary>
    Public Function GetOverlayIcon(ByVal hwnd As IntPtr, ByVal strFiles As String, Optional ByVal large As Boolean = False) As Drawing.Bitmap
        Dim bmp As Drawing.Bitmap = Nothing

        If hImageList = System.IntPtr.Zero Then Return Nothing

        Dim hIcon As IntPtr
        Dim psfFParent As IShellFolder = Nothing
        Dim psfFolder As IShellFolder = Nothing

        Dim psioFolder As IShellIconOverlay = Nothing

        hIcon = IntPtr.Zero

        Try
            Dim uCFlag As Integer
            Dim nParseEaten As Integer = 0
            Dim pidlFParent As IntPtr = Nothing
            Dim pidlFolder As IntPtr = Nothing

            Dim strPath As String = String.Empty
            Dim strFile As String = String.Empty

            strPath = System.IO.Path.GetDirectoryName(strFiles)
            strFile = System.IO.Path.GetFileName(strFiles)


            APISH.SHGetDesktopFolder(psfFParent)

            psfFParent.ParseDisplayName(hwnd, _
                                        IntPtr.Zero, _
                                        strPath, _
                                        nParseEaten, _
                                        pidlFParent, _
                                        uCFlag)
            ' 親フォルダを得る
            psfFolder = Nothing
            psfFParent.BindToObject(pidlFParent, _
                                    IntPtr.Zero, _
                                    IID.IID_IShellFolder, _
                                    psfFolder)
            ' 子PIDLを得る
            nParseEaten = 1
            uCFlag = 0

            psfFolder.ParseDisplayName(hwnd, _
                                       IntPtr.Zero, _
                                       strFile, _
                                       nParseEaten, _
                                       pidlFolder, _
                                       uCFlag)

            ' IShellIconOverlay is requested from the parent folder object, which then answers for
            ' the child PIDL.
            Dim ppInterfaceObjPtr As IntPtr = _
                Marshal.GetComInterfaceForObject(psfFolder, _
                                                 GetType(IShellFolder))
            Dim ppv As IntPtr = IntPtr.Zero

            Marshal.QueryInterface(ppInterfaceObjPtr, _
                                   IID.IID_IShellIconOverlay, _
                                   ppv)
            ' The parent PIDL is freed here because it is declared inside Try, so Finally cannot
            ' reach it.
            Marshal.Release(ppInterfaceObjPtr)
            If pidlFParent <> IntPtr.Zero Then Marshal.FreeCoTaskMem(pidlFParent)

            If ppv <> IntPtr.Zero Then
                psioFolder = Marshal.GetObjectForIUnknown(ppv)
                Marshal.Release(ppv)
                Dim nIndex As Integer = 0

                ' A return of 0 (S_OK) means an overlay applies. nIndex is then used as an index
                ' into the small or large system image list, chosen by large.
                Dim hr3 As Integer = psioFolder.GetOverlayIconIndex(pidlFolder, nIndex)
                If hr3 = 0 Then
                    If Not large Then
                        hIcon = APIGraphic.ImageList_GetIcon(hImageList, nIndex, 0)
                    Else
                        hIcon = APIGraphic.ImageList_GetIcon(hImageListLarge, nIndex, 0)
                    End If

                    If hIcon <> IntPtr.Zero Then
                        Dim ico As Icon
                        ' ToBitmap draws into a new bitmap, so Finally can destroy the icon handle
                        ' while the returned bitmap stays usable.
                        ico = System.Drawing.Icon.FromHandle(hIcon)
                        bmp = ico.ToBitmap()
                    End If
                End If
            End If
            If pidlFolder <> IntPtr.Zero Then Marshal.FreeCoTaskMem(pidlFolder)
        Catch e As Exception
        Finally
            If hIcon <> IntPtr.Zero Then APIGraphic.DestroyIcon(hIcon)
            If psioFolder IsNot Nothing Then Marshal.ReleaseComObject(psioFolder)
            If psfFolder IsNot Nothing Then Marshal.ReleaseComObject(psfFolder)
            If psfFParent IsNot Nothing Then Marshal.ReleaseComObject(psfFParent)
        End Try
        Return bmp
    End Function

    ''' <summary>
    ''' Returns the shell icon of a full path as a bitmap through the item's IExtractIcon:
    ''' GetIconLocation names the icon source and index, then Extract creates the handle. Any
    ''' exception gives Nothing. Handles are destroyed in Finally, after their image has been copied
    ''' into the bitmap.
    ''' </summary>
    Public Function GetIcon(ByVal hwnd As IntPtr, _
                            ByVal path As String, _
                            Optional ByVal large As Boolean = False) As Drawing.Bitmap
        Dim Result As Integer
        Dim bmp As Drawing.Bitmap = Nothing

        Dim hIconLarge As IntPtr = Nothing
        Dim hIcon As IntPtr = Nothing
        Dim ic As Integer = 0

        Dim psfFParent As IShellFolder = Nothing
        Dim psfFolder As IShellFolder = Nothing

        Dim peiIcon As IExtractIcon = Nothing

        Dim fileinfo As SHFILEINFO = Nothing

        Try
            Dim uCFlag As Integer
            Dim nParseEaten As Integer = 0
            Dim pidlFParent As IntPtr = Nothing
            Dim pidlFolder As IntPtr = Nothing

            Dim strPath As String = String.Empty
            Dim strFile As String = String.Empty

            strPath = System.IO.Path.GetDirectoryName(path)
            strFile = System.IO.Path.GetFileName(path)


            APISH.SHGetDesktopFolder(psfFParent)

            psfFParent.ParseDisplayName(hwnd, _
                                        IntPtr.Zero, _
                                        strPath, _
                                        nParseEaten, _
                                        pidlFParent, _
                                        uCFlag)
            ' 親フォルダを得る
            psfFolder = Nothing
            psfFParent.BindToObject(pidlFParent, _
                                    IntPtr.Zero, _
                                    IID.IID_IShellFolder, _
                                    psfFolder)
            ' 子PIDLを得る
            nParseEaten = 1
            uCFlag = 0

            psfFolder.ParseDisplayName(hwnd, _
                                       IntPtr.Zero, _
                                       strFile, _
                                       nParseEaten, _
                                       pidlFolder, _
                                       uCFlag)


            Dim ppv As IntPtr = IntPtr.Zero
            psfFolder.GetUIObjectOf(hwnd, _
                                    1, _
                                    pidlFolder, _
                                    IID.IID_IExtractIcon, _
                                    ic, _
                                    ppv)
            peiIcon = Marshal.GetObjectForIUnknown(ppv)

            If peiIcon IsNot Nothing Then
                Dim iIndex As Integer = 0
                Dim szIcon As New System.Text.StringBuilder(260)
                Dim uFlags As GIL

                If Not large Then
                    ' GIL.IN_FORSHELL asks for the icon as a shell folder view would show it. A
                    ' Result of 0 (S_OK) is required before extracting.
                    Result = peiIcon.GetIconLocation(GIL.IN_FORSHELL, _
                                                     szIcon, _
                                                     260, _
                                                     iIndex, _
                                                     uFlags)

                    If Result = 0 Then

                        Dim fileIcon As String = szIcon.ToString()
                        Result = peiIcon.Extract(fileIcon, _
                                                 iIndex, _
                                                 IntPtr.Zero, _
                                                 hIcon, _
                                                 16)

                        If Result = 0 And hIcon <> IntPtr.Zero Then
                            Dim ico As Icon
                            ico = System.Drawing.Icon.FromHandle(hIcon)
                            bmp = ico.ToBitmap()
                        End If
                    End If
                Else
                    Result = peiIcon.GetIconLocation(GIL.IN_FORSHELL, _
                                                     szIcon, _
                                                     260, _
                                                     iIndex, _
                                                     uFlags)
                    ' nIconSize packs two sizes: the low word for the large icon and the high word
                    ' for the small one. &H100020 gives large 32 pixels (&H20) and small 16
                    ' (&H10), but only the large handle is requested.
                    If Result = 0 Then Result = peiIcon.Extract(szIcon.ToString(), _
                                             iIndex, _
                                             hIconLarge, _
                                             IntPtr.Zero, _
                                             &H100020)
                    If Result = 0 And hIconLarge <> IntPtr.Zero Then
                        Dim ico As Icon
                        ico = System.Drawing.Icon.FromHandle(hIconLarge)
                        bmp = ico.ToBitmap()
                    End If
                End If
            End If
        Catch e As Exception
        Finally
            If hIconLarge <> IntPtr.Zero Then APIGraphic.DestroyIcon(hIconLarge)
            If hIcon <> IntPtr.Zero Then APIGraphic.DestroyIcon(hIcon)
            If peiIcon IsNot Nothing Then Marshal.ReleaseComObject(peiIcon)
            If psfFolder IsNot Nothing Then Marshal.ReleaseComObject(psfFolder)
            If psfFParent IsNot Nothing Then Marshal.ReleaseComObject(psfFParent)
        End Try
        Return bmp
    End Function

    ''' <summary>
    ''' Passes a window message to the last shell menu so the shell can fill and draw the menu parts
    ''' it owns. Returns HandleMenuMsg's HRESULT, or -1 when no menu has been built yet or the call
    ''' throws; the exception message is printed. Because conversions are checked, a WParam or
    ''' LParam outside Int32, or a negative value reaching CUInt, throws and takes the -1 path.
    ''' </summary>
    Public Function DoHandleMenuMsg(ByVal m As System.Windows.Forms.Message) As Object
        Try
            If _icm2 IsNot Nothing Then
                Return _icm2.HandleMenuMsg(CUInt(m.Msg), CUInt(CInt(m.WParam)), CUInt(CInt(m.LParam)))

            End If
        Catch e As Exception
            MyScript.Print(e.Message)
        End Try

        Return -1
    End Function
#End Region

End Module
