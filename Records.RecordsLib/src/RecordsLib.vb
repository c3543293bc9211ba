' Models drives, directory listings and paths for a file browser. DriveItemCollection lists the
' machine's drives and carries each drive's remembered folder and file across a Refresh.
' FileItemCollection reads one directory through the Win32 find API into FileItem records, and its
' nested comparer orders them with the ".." entry first and, for most keys, directories before
' files. FileAssocInfo reads a FileItem's type description and open and shortcut flags from
' HKEY_CLASSES_ROOT. Small icons set on a FileItem are counted in IconLib.IconLoad, and Release
' disposes them again. PathValidator splits a path into a root plus segments, resolves "." and
' "..", and finds where the chain of existing directories ends.
Imports System.IO
Imports System.Text

#Region "DriveItem"
''' <summary>
''' A list of drives whose lookups match by name prefix. Refresh rebuilds it from the system while
''' keeping each drive's navigation state.
''' </summary>
Public Class DriveItemCollection
    Inherits List(Of DriveItem)
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The argument is upper-cased before the prefix search, so "c" or "c:" finds the item named
    ''' "C:\". Returns Nothing when no drive matches.
    ''' </summary>
    Public Function Find(ByVal drive As String) As DriveItem
        Dim index As Integer = Me.IndexOf(drive.ToUpper)
        If index >= 0 Then
            Return Me(index)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns the index of the first item whose Name starts with the argument, or -1. The
    ''' comparison is case-sensitive, so a caller that wants letter-only matching must upper-case
    ''' first, as Find does.
    ''' </summary>
    Public Function IndexOf(ByVal drive As String) As Integer
        For i As Integer = 0 To Me.Count - 1
            Dim item As DriveItem = Me(i)
            If item.Name.StartsWith(drive) Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Matches on equal Name rather than on object identity, so a new DriveItem for the same drive
    ''' finds the stored one.
    ''' </summary>
    Public Function IndexOf(ByVal driveinfo As DriveItem) As Integer
        For i As Integer = 0 To Me.Count - 1
            If driveinfo.Name = Me(i).Name Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' The current items are copied out before Clear so their CurrentPath and CurrentFile can be
    ''' moved onto the freshly enumerated drives. Drives that are gone are dropped, and new drives
    ''' keep the root path their constructor set.
    ''' </summary>
    Public Sub Refresh()
        Dim olditems As New DriveItemCollection
        Dim newitems As DriveItemCollection = GetDrives()
        For i As Integer = 0 To Me.Count - 1
            olditems.Add(Me(i))
        Next
        Me.Clear()
        For Each newitem As DriveItem In newitems
            ' Looks up by the full name, such as "D:\", so a drive that reappears after removal
            ' gets back its last folder and file.
            Dim olditem As DriveItem = olditems.Find(newitem.Name)
            If Not olditem Is Nothing Then
                newitem.CurrentPath = olditem.CurrentPath
                newitem.CurrentFile = olditem.CurrentFile
            End If
            Me.Add(newitem)
        Next
    End Sub
    ''' <summary>
    ''' Builds one DriveItem per entry of DriveInfo.GetDrives, in the order the system returns them,
    ''' without checking whether each drive is ready.
    ''' </summary>
    Public Shared Function GetDrives() As DriveItemCollection
        Dim driveitems As New DriveItemCollection
        For Each info As DriveInfo In DriveInfo.GetDrives()
            Dim item As New DriveItem(info)
            driveitems.Add(item)
        Next
        Return driveitems
    End Function
End Class
''' <summary>
''' Holds a drive's name plus the folder and file the browser last showed on it. The live properties
''' build a new DriveInfo from Name on every read, so each one reflects the drive's state at that
''' moment rather than a cached value.
''' </summary>
Public Class DriveItem
    Private _Name As String
    Private _CurrentPath As String
    Private _CurrentFile As String
    Private _LastScrollTop As String
    Private _LargeIcon As Bitmap
    Private _SmallIcon As Bitmap
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Public ReadOnly Property Letter() As String
        Get
            ' Takes the first character of Name, giving "C" for "C:\". Throws when Name is empty.
            Return Me.Name.Substring(0, 1)
        End Get
    End Property
    Public Property VolumeLabel() As String
        Get
            ' The label is read only when the drive is ready, because DriveInfo.VolumeLabel throws
            ' for a drive without media. An empty string is returned otherwise.
            Dim drvinfo As DriveInfo = GetDriveInfo()
            If drvinfo.IsReady Then
                Return drvinfo.VolumeLabel
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
        End Set
    End Property
    Public ReadOnly Property DriveItemType() As DriveItemType
        Get
            Dim drvinfo As DriveInfo = GetDriveInfo()
            ' Maps the framework's DriveType onto the library's own enum. NoRootDirectory and any
            ' other value fall through to Unknown.
            Select Case drvinfo.DriveType
                Case DriveType.Fixed
                    Return DriveItemType.Fixed
                Case DriveType.CDRom
                    Return DriveItemType.CDRom
                Case DriveType.Network
                    Return DriveItemType.Network
                Case DriveType.Removable
                    Return DriveItemType.Removable
                Case DriveType.Ram
                    Return DriveItemType.Ram
                Case Else
                    Return DriveItemType.Unknown
            End Select
        End Get
    End Property
    Public ReadOnly Property DriveItemTypeText() As String
        Get
            ' Gives a Japanese display label for each DriveItemType. Any value outside the listed
            ' cases gets the last label.
            Select Case Me.DriveItemType
                Case DriveItemType.Fixed
                    Return "ローカルディスク"
                Case DriveItemType.CDRom
                    Return "CDドライブ"
                Case DriveItemType.Network
                    Return "ネットワーク"
                Case DriveItemType.Removable
                    Return "リムーバブル"
                Case DriveItemType.Ram
                    Return "RAMディスク"
                Case Else
                    Return "不明"
            End Select
        End Get
    End Property
    Public Property CurrentPath() As String
        Get
            Return _CurrentPath
        End Get
        Set(ByVal value As String)
            _CurrentPath = value
        End Set
    End Property
    Public Property CurrentFile() As String
        Get
            Return _CurrentFile
        End Get
        Set(ByVal value As String)
            _CurrentFile = value
        End Set
    End Property
    Public ReadOnly Property IsReady() As Boolean
        Get
            Dim drvinfo As DriveInfo = GetDriveInfo()
            Return drvinfo.IsReady
        End Get
    End Property
    ''' <summary>
    ''' Unlike VolumeLabel, these two read DriveInfo without checking IsReady, and DriveInfo throws
    ''' for a drive that is not ready. Callers therefore test IsReady first.
    ''' </summary>
    Public ReadOnly Property TotalFreeSpace() As Long
        Get
            Dim drvinfo As DriveInfo = GetDriveInfo()
            Return drvinfo.TotalFreeSpace
        End Get
    End Property
    Public ReadOnly Property TotalSize() As Long
        Get
            Dim drvinfo As DriveInfo = GetDriveInfo()
            Return drvinfo.TotalSize
        End Get
    End Property
    Public Property LargeIcon() As Bitmap
        Get
            Return _LargeIcon
        End Get
        Set(ByVal value As Bitmap)
            _LargeIcon = value
        End Set
    End Property
    Public Property SmallIcon() As Bitmap
        Get
            Return _SmallIcon
        End Get
        Set(ByVal value As Bitmap)
            _SmallIcon = value
        End Set
    End Property
    ''' <summary>
    ''' Starts CurrentPath at the drive's root directory and leaves CurrentFile empty. Icons are
    ''' left for the caller to load.
    ''' </summary>
    Public Sub New(ByVal info As DriveInfo)
        Me._Name = info.Name
        Me._CurrentPath = info.RootDirectory.FullName
        Me._CurrentFile = ""
        Me._LargeIcon = Nothing
        Me._SmallIcon = Nothing
    End Sub
    ''' <summary>
    ''' Builds the DriveInfo from a drive string such as "C" or "C:\". DriveInfo throws for a string
    ''' that does not name a drive.
    ''' </summary>
    Public Sub New(ByVal drive As String)
        Me.New(New DriveInfo(drive))
    End Sub
    Private Function GetDriveInfo() As DriveInfo
        Return New DriveInfo(Me._Name)
    End Function
End Class
#End Region

#Region "FileAssocInfo"
''' <summary>
''' Describes the registered type of one FileItem. It is filled once by the FileItem constructor and
''' not refreshed afterwards.
''' </summary>
Public Class FileAssocInfo

    Private _FileItem As FileItem
    Private _Extension As String
    Private _FileType As String
    Private _TypeName As String
    Private _IsOpen As Boolean
    Private _IsShortCut As Boolean

    Public Property FileItem() As FileItem
        Get
            Return _FileItem
        End Get
        Set(ByVal value As FileItem)
            _FileItem = value
        End Set
    End Property  '対象ファイルオブジェクト
    Public Property Extension() As String
        Get
            Return _Extension
        End Get
        Set(ByVal value As String)
            _Extension = value
        End Set
    End Property  '拡張子
    Public Property FileType() As String
        Get
            Return _FileType
        End Get
        Set(ByVal value As String)
            _FileType = value
        End Set
    End Property  '登録されているファイルタイプ
    Public Property TypeName() As String
        Get
            Return _TypeName
        End Get
        Set(ByVal value As String)
            _TypeName = value
        End Set
    End Property  'ファイルタイプの説明文字列
    Public Property IsOpen() As Boolean
        Get
            Return _IsOpen
        End Get
        Set(ByVal value As Boolean)
            _IsOpen = value
        End Set
    End Property  'ファイルオープンコマンドが登録されているか？
    Public Property IsShortCut() As Boolean
        Get
            Return _IsShortCut
        End Get
        Set(ByVal value As Boolean)
            _IsShortCut = value
        End Set
    End Property      'ショートカットファイルか？

    Public Sub New()
        _FileItem = Nothing
        _Extension = ""
        _FileType = ""
        _TypeName = ""
        _IsOpen = False
        _IsShortCut = False
    End Sub

    ''' <summary>
    ''' Folders use the "Folder" class key. Files look up the default value of the lower-cased
    ''' extension key. When none is registered, TypeName shows the extension itself and IsOpen
    ''' stays False on Windows.
    ''' </summary>
    Public Sub New(ByVal item As FileItem)
        Me.New()

        _FileItem = item
        _Extension = ""

        ' Directories skip the extension lookup entirely, so Extension stays empty for them.
        If _FileItem.IsDirectory Then
            _FileType = "Folder"
            SetAssocInfo()
        Else
            ' Takes the item's extension as stored on the FileItem and lower-cases it. It is used
            ' as a key name under HKEY_CLASSES_ROOT, and that key's default value, when present,
            ' names the type key that SetAssocInfo reads.
            _Extension = _FileItem.FileExtension.ToLower
            _FileType = GetValue(_Extension, "")

            ' An empty result covers both a missing key and a missing default value, because
            ' GetValue returns "" for each.
            If _FileType.Length > 0 Then
                SetAssocInfo()
            Else
                _TypeName = _Extension
                ' Linux has no registry of file types: its desktop opens a file through ShellExecute,
                ' and a .lnk file is a shortcut as CreateShortcut saves it.
                _IsShortCut = Environment.OSVersion.Platform = PlatformID.Unix And _Extension = ".lnk"
                _IsOpen = Environment.OSVersion.Platform = PlatformID.Unix And Not _IsShortCut
            End If

        End If
    End Sub

    ''' <summary>
    ''' True only when the key under HKEY_CLASSES_ROOT exists and has a value with the given name;
    ''' an empty name tests the key's default value. The Finally block closes the key on both the
    ''' True and the False return.
    ''' </summary>
    Private Function ExistKey(ByVal category As String, Optional ByVal name As String = "") As Boolean
        Dim rkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(category)
        If rkey Is Nothing Then Return False

        Try
            If rkey.GetValue(name) Is Nothing Then
                Return False
            Else
                Return True
            End If
        Finally
            rkey.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads a value under HKEY_CLASSES_ROOT and returns "" when either the key or the value is
    ''' absent. A value that is not a string is converted with CStr.
    ''' </summary>
    Private Function GetValue(ByVal category As String, Optional ByVal name As String = "") As String
        Dim rvalue As String = ""
        Dim rkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(category)
        If rkey Is Nothing Then Return ""

        rvalue = CStr(rkey.GetValue(name, ""))
        rkey.Close()
        Return rvalue
    End Function

    ''' <summary>
    ''' Needs _FileType set first. Reads the type key's default value as the description, sets
    ''' IsOpen when an open command is present, and checks the IsShortcut marker for .lnk files.
    ''' </summary>
    Private Sub SetAssocInfo()
        '説明文字列
        _TypeName = GetValue(_FileType, "")

        'アイコンパス
        Dim hpath As String = GetValue(_FileType + "\DefaultIcon", "")
        Dim hary() As String = hpath.Split(New Char() {","c})

        '実行コマンド
        Dim com As String = GetValue(FileType + "\shell\open\command", "")
        ' Only the presence of a command string matters. It is not parsed or run here.
        If com.Length > 0 Then
            _IsOpen = True
        End If

        'ショートカットファイルか？
        If ExistKey(_FileType, "IsShortcut") And _Extension = ".lnk" Then
            _IsShortCut = True
        End If
    End Sub

    Private Function ConvertPath(ByVal path As String) As String
        path = path.Replace("%1", _FileItem.FullName)
        path = path.Replace("%*", "")
        Return path
    End Function
End Class
#End Region

#Region "FileItemCollection"
''' <summary>
''' A directory listing of FileItems together with the directory it came from. Virtual starts True
''' and only the listing constructor clears it, so an instance built empty and filled by hand counts
''' as virtual.
''' </summary>
Public Class FileItemCollection
    Inherits List(Of FileItem)
    Implements ICloneable

    Dim _DirectoryName As String = ""
    Dim _TempPath As String = ""
    Dim _Virtual As Boolean = True

    Public Property DirectoryName() As String
        Get
            Return _DirectoryName
        End Get
        Set(ByVal value As String)
            _DirectoryName = value
        End Set
    End Property
    Public Property Virtual() As Boolean
        Get
            Return _Virtual
        End Get
        Set(ByVal value As Boolean)
            _Virtual = value
        End Set
    End Property
    Public Property TempPath() As String
        Get
            Return _TempPath
        End Get
        Set(ByVal value As String)
            _TempPath = value
        End Set
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Lists path through FindFirstFile and FindNextFile, using the given wildcard mask after
    ''' upper-casing it. When parent is set and the directory has a parent, a ".." entry is added
    ''' first.
    ''' </summary>
    Public Sub New(ByVal path As String, Optional ByVal mask As String = "*", Optional ByVal parent As Boolean = False)
        Me.New()

        mask = mask.ToUpper

        Dim dir As New System.IO.DirectoryInfo(path)
        If parent And dir.Parent IsNot Nothing Then
            ' The ".." item is built from the listed directory itself, so its FullName and dates
            ' are those of path, not of its parent. Only FileName is replaced; since the item is a
            ' directory, FileBaseName becomes ".." and the extension is empty.
            Dim item As New FileItem(dir)
            item.IsParent = True
            item.FileName = ".."
            Me.Add(item)
        End If

        Dim data As New APIIO.WIN32_FIND_DATA
        ' The search handle must be closed with FindClose. The Finally block does this even when
        ' building an item throws.
        Dim hDR As IntPtr = APIIO.FindFirstFile(PluginApp.VFS.Combine(path, mask), data)
        If (hDR <> APIIO.INVALID_HANDLE_VALUE) Then
            Try
                ' FindFirstFile has already filled data with the first entry, so each pass handles
                ' the current entry before fetching the next. The loop ends when FindNextFile
                ' returns False.
                Do
                    ' Skips the "." and ".." entries that the find API returns; the parent entry
                    ' added above takes the place of "..".
                    If data.cFileName <> "." And data.cFileName <> ".." Then
                        Me.Add(New FileItem(path, data))
                    End If
                    If Not APIIO.FindNextFile(hDR, data) Then Exit Do
                Loop

            Finally
                APIIO.FindClose(hDR)
            End Try
        Else
            ' An invalid handle, for example a missing or inaccessible directory, throws from the
            ' constructor, so DirectoryName and Virtual are never set for a failed listing.
            Throw New Exception("ファイル一覧が取得出来ません。")
        End If

        _DirectoryName = path
        _Virtual = False
    End Sub

    ''' <summary>
    ''' Makes a deep copy of the list. Each FileItem is cloned, and a clone carries no icons;
    ''' TempPath is not copied, so it starts empty.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim files As New FileItemCollection
        files.DirectoryName = Me.DirectoryName
        files.Virtual = Me.Virtual

        For i As Integer = 0 To Me.Count - 1
            files.Add(CType(Me(i).Clone, FileItem))
        Next
        Return files
    End Function

    ''' <summary>
    ''' Wraps List.Sort with a FileListItemComparer. An exception raised while sorting is caught and
    ''' not rethrown, so the call returns normally.
    ''' </summary>
    Public Sub Sort(ByVal sorttype As FileItemsSortType, Optional ByVal reverse As Boolean = False)
        Dim comparer As New FileListItemComparer(sorttype, reverse)
        Try
            MyBase.Sort(comparer)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Searches the list in order, comparing FullName exactly and case-sensitively. Returns Nothing
    ''' when no item matches.
    ''' </summary>
    Public Function FindPath(ByVal path As String) As FileItem
        Dim Index As Integer = 0

        For Index = 0 To Count - 1
            Dim file As FileItem = Me(Index)
            If file.FullName = path Then
                Return file
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Disposes the icons of every item through FileItem.Release. The items themselves stay in the
    ''' list.
    ''' </summary>
    Public Sub Release()
        For i As Integer = 0 To Me.Count - 1
            Dim item As FileItem = Me(i)
            item.Release()
        Next
    End Sub
    Public Sub Debug()
        For i As Integer = 0 To Me.Count - 1
            Dim item As FileItem = Me(i)
        Next
    End Sub
    ''' <summary>
    ''' Shorthand for the listing constructor, and it throws the same exceptions.
    ''' </summary>
    Public Shared Function GetFiles(ByVal path As String, Optional ByVal mask As String = "*", Optional ByVal parent As Boolean = False) As FileItemCollection
        Return New FileItemCollection(path, mask, parent)
    End Function

    ''' <summary>
    ''' Orders FileItems for display. Each instance keeps the sort key and the direction chosen when
    ''' it was built.
    ''' </summary>
    Public Class FileListItemComparer
        Implements IComparer(Of FileItem)

        Dim _SortType As FileItemsSortType
        Dim _Reverse As Boolean
        Public Sub New(ByVal sorttype As FileItemsSortType, Optional ByVal reverse As Boolean = False)
            _SortType = sorttype
            _Reverse = reverse
        End Sub
        Public Function Compare(ByVal fi1 As FileItem, ByVal fi2 As FileItem) As Integer Implements IComparer(Of FileItem).Compare
            Dim result As Integer = 0

            ' Parent entries sort before everything else in every mode and direction, and two
            ' parent entries compare as equal.
            If fi1.IsParent And Not fi2.IsParent Then
                Return -1
            ElseIf fi1.IsParent And fi2.IsParent Then
                Return 0
            ElseIf Not fi1.IsParent And fi2.IsParent Then
                Return 1
            End If

            ' For every key except FileNameAndDirectory, directories and files form separate
            ' groups and are only compared within their own group.
            If _SortType <> FileItemsSortType.FileNameAndDirectory Then
                If fi1.IsDirectory = fi2.IsDirectory Then
                    Select Case _SortType
                        Case FileItemsSortType.FileName
                            ' Case-insensitive because both names are upper-cased before a
                            ' culture-sensitive String.Compare.
                            result = String.Compare(fi1.FileName.ToUpper, fi2.FileName.ToUpper)
                        Case FileItemsSortType.FileExtension
                            ' A tie on extension falls back to the name, so "b.txt" and "a.txt"
                            ' come out as "a.txt", then "b.txt".
                            result = String.Compare(fi1.FileExtension.ToUpper, fi2.FileExtension.ToUpper)
                            If result = 0 Then
                                result = String.Compare(fi1.FileName.ToUpper, fi2.FileName.ToUpper)
                            End If
                        ' The smaller file comes first, and equal lengths fall back to the name.
                        ' Every directory carries Length -1, so directories always tie here and
                        ' end up ordered by name.
                        Case FileItemsSortType.Length
                            If fi1.Length < fi2.Length Then result = -1
                            If fi1.Length > fi2.Length Then result = 1
                            If fi1.Length = fi2.Length Then
                                result = String.Compare(fi1.FileName.ToUpper, fi2.FileName.ToUpper)
                            End If
                        Case FileItemsSortType.CreateTime
                            ' The arguments are swapped, so the newest item comes first before any
                            ' reversal.
                            result = DateTime.Compare(fi2.CreateTime, fi1.CreateTime)
                        Case FileItemsSortType.LastWriteTime
                            result = DateTime.Compare(fi2.LastWriteTime, fi1.LastWriteTime)
                        Case FileItemsSortType.Attribute
                            ' Items that have a flag come first, with the flags checked in the
                            ' order System, Hidden, Readonly, Archive, and the first flag that
                            ' differs decides. For example, a hidden file comes before a plain
                            ' file even when the plain one is read-only.
                            If fi1.IsSystem <> fi2.IsSystem Then
                                result = CInt(IIf(fi1.IsSystem, -1, 1))
                            ElseIf fi1.IsHidden <> fi2.IsHidden Then
                                result = CInt(IIf(fi1.IsHidden, -1, 1))
                            ElseIf fi1.IsReadonly <> fi2.IsReadonly Then
                                result = CInt(IIf(fi1.IsReadonly, -1, 1))
                            ElseIf fi1.IsArchive <> fi2.IsArchive Then
                                result = CInt(IIf(fi1.IsArchive, -1, 1))
                            Else
                                result = String.Compare(fi1.FileName.ToUpper, fi2.FileName.ToUpper)
                            End If
                    End Select
                ElseIf fi1.IsDirectory And Not fi2.IsDirectory Then
                    Return -1
                Else
                    Return 1
                End If
                ' Reversal negates only the result within a group. For example, lengths 100 and
                ' 200 give -1 normally and 1 when reversed.
                If _Reverse Then
                    result = 0 - result
                End If
            Else
                ' Compares by name only, mixing directories with files, and _Reverse is not
                ' applied in this branch.
                Select Case _SortType
                    Case FileItemsSortType.FileNameAndDirectory
                        result = String.Compare(fi1.FileName.ToUpper, fi2.FileName.ToUpper)
                End Select

            End If
            Return result

        End Function

    End Class

End Class
#End Region

#Region "FileItem"
Partial Public Class FileItem
    Implements ICloneable

    Private _FullName As String
    Private _FileName As String
    Private _FileBaseName As String
    Private _FileExtension As String
    Private _Length As Long
    Private _AccessTime As Date
    Private _CreateTime As Date
    Private _LastWriteTime As Date
    Private _IsArchive As Boolean
    Private _IsReadonly As Boolean
    Private _IsHidden As Boolean
    Private _IsSystem As Boolean
    Private _IsReparsePoint As Boolean
    Private _IsDirectory As Boolean
    Private _IsParent As Boolean
    Private _Selected As Boolean
    Private _LargeIcon As Bitmap
    Private _SmallIcon As Bitmap
    Private _OverlaySmall As Boolean
    Private _OverlayLarge As Boolean
    Private _Virtual As Boolean
    Private _VirtualPath As String
    Private _TempPath As String
    Private _Infomation As String

    ''' <summary>
    ''' Cleared by the constructor and set to True by Release.
    ''' </summary>
    Private _Break As Boolean

    Public Property FullName() As String
        Get
            Return _FullName
        End Get
        Set(ByVal value As String)
            _FullName = value
        End Set
    End Property
    ''' <summary>
    ''' Assigning a name also sets FileBaseName and FileExtension: directories get the whole name,
    ''' and files are split through the VFS helpers. IsDirectory must therefore already be set when
    ''' FileName is assigned, and the SetInfo methods keep that order.
    ''' </summary>
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
            If _IsDirectory Then
                _FileBaseName = value
                _FileExtension = ""
            Else
                _FileBaseName = PluginApp.VFS.GetFileNameWithoutExtension(value)
                _FileExtension = PluginApp.VFS.GetExtension(value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' This setter and the FileExtension setter change only their own field; FileName is not
    ''' rebuilt from them.
    ''' </summary>
    Public Property FileBaseName() As String
        Get
            Return _FileBaseName
        End Get
        Set(ByVal value As String)
            _FileBaseName = value
        End Set
    End Property
    Public Property FileExtension() As String
        Get
            Return _FileExtension
        End Get
        Set(ByVal value As String)
            _FileExtension = value
        End Set
    End Property
    ''' <summary>
    ''' Returns "" for an item without a FullName instead of passing an empty path to the VFS
    ''' helper.
    ''' </summary>
    Public ReadOnly Property DirectoryName() As String
        Get
            If FullName = "" Then Return ""
            Return PluginApp.VFS.GetDirectoryName(FullName)
        End Get
    End Property
    ''' <summary>
    ''' Gives the name of the folder that contains the item, taken as the last part of its directory
    ''' path through the VFS helpers.
    ''' </summary>
    Public ReadOnly Property ParentName() As String
        Get
            Return PluginApp.VFS.GetFileName(PluginApp.VFS.GetDirectoryName(FullName))
        End Get
    End Property
    Public Property Length() As Long
        Get
            Return _Length
        End Get
        Set(ByVal value As Long)
            _Length = value
        End Set
    End Property
    Public Property AccessTime() As DateTime
        Get
            Return _AccessTime
        End Get
        Set(ByVal value As DateTime)
            _AccessTime = value
        End Set
    End Property
    Public Property CreateTime() As DateTime
        Get
            Return _CreateTime
        End Get
        Set(ByVal value As DateTime)
            _CreateTime = value
        End Set
    End Property
    Public Property LastWriteTime() As DateTime
        Get
            Return _LastWriteTime
        End Get
        Set(ByVal value As DateTime)
            _LastWriteTime = value
        End Set
    End Property
    ''' <summary>
    ''' Builds and decodes only four flags: Readonly, Hidden, System and Archive. IsReparsePoint and
    ''' IsDirectory are not part of it, so setting Readonly Or Hidden turns those two on and clears
    ''' System and Archive.
    ''' </summary>
    Public Property Attribute() As FileItemAttribute
        Get
            Dim att As FileItemAttribute = FileItemAttribute.None
            If _IsReadonly Then att = att Or FileItemAttribute.Readonly
            If _IsHidden Then att = att Or FileItemAttribute.Hidden
            If _IsSystem Then att = att Or FileItemAttribute.System
            If _IsArchive Then att = att Or FileItemAttribute.Archive
            Return att
        End Get
        Set(ByVal value As FileItemAttribute)
            ' Each flag is true when its bit is present, that is, when value And the flag is
            ' greater than zero.
            _IsReadonly = CBool(IIf((value And FileItemAttribute.Readonly) > 0, True, False))
            _IsHidden = CBool(IIf((value And FileItemAttribute.Hidden) > 0, True, False))
            _IsSystem = CBool(IIf((value And FileItemAttribute.System) > 0, True, False))
            _IsArchive = CBool(IIf((value And FileItemAttribute.Archive) > 0, True, False))
        End Set
    End Property
    Public Property IsArchive() As Boolean
        Get
            Return _IsArchive
        End Get
        Set(ByVal value As Boolean)
            _IsArchive = value
        End Set
    End Property
    Public Property IsReadonly() As Boolean
        Get
            Return _IsReadonly
        End Get
        Set(ByVal value As Boolean)
            _IsReadonly = value
        End Set
    End Property
    Public Property IsHidden() As Boolean
        Get
            Return _IsHidden
        End Get
        Set(ByVal value As Boolean)
            _IsHidden = value
        End Set
    End Property
    Public Property IsSystem() As Boolean
        Get
            Return _IsSystem
        End Get
        Set(ByVal value As Boolean)
            _IsSystem = value
        End Set
    End Property
    Public Property IsReparsePoint() As Boolean
        Get
            Return _IsReparsePoint
        End Get
        Set(ByVal value As Boolean)
            _IsReparsePoint = value
        End Set
    End Property
    Public Property IsDirectory() As Boolean
        Get
            Return _IsDirectory
        End Get
        Set(ByVal value As Boolean)
            _IsDirectory = value
        End Set
    End Property
    Public Property IsParent() As Boolean
        Get
            Return _IsParent
        End Get
        Set(ByVal value As Boolean)
            _IsParent = value
        End Set
    End Property
    Public Property Selected() As Boolean
        Get
            Return _Selected
        End Get
        Set(ByVal value As Boolean)
            _Selected = value
        End Set
    End Property
    Public Property LargeIcon() As Bitmap
        Get
            Return _LargeIcon
        End Get
        Set(ByVal value As Bitmap)
            _LargeIcon = value
        End Set
    End Property
    Public Property SmallIcon() As Bitmap
        Get
            Return _SmallIcon
        End Get
        Set(ByVal value As Bitmap)
            ' Each non-null assignment raises IconLib.IconLoad by one, and Release lowers it by
            ' one for each small icon it disposes. Assigning Nothing leaves the counter unchanged.
            If value IsNot Nothing Then
                IconLib.IconLoad += 1
            End If

            _SmallIcon = value
        End Set
    End Property

    Public Property OverlaySmall() As Boolean
        Get
            Return _OverlaySmall
        End Get
        Set(ByVal value As Boolean)
            _OverlaySmall = value
        End Set
    End Property
    Public Property OverlayLarge() As Boolean
        Get
            Return _OverlayLarge
        End Get
        Set(ByVal value As Boolean)
            _OverlayLarge = value
        End Set
    End Property
    Public Property [Virtual]() As Boolean
        Get
            Return _Virtual
        End Get
        Set(ByVal value As Boolean)
            _Virtual = value
        End Set
    End Property
    Public Property VirtualPath() As String
        Get
            Return _VirtualPath
        End Get
        Set(ByVal value As String)
            _VirtualPath = value
        End Set
    End Property
    Public Property TempPath() As String
        Get
            Return _TempPath
        End Get
        Set(ByVal value As String)
            _TempPath = value
        End Set
    End Property
    Public Property Infomation() As String
        Get
            Return _Infomation
        End Get
        Set(ByVal value As String)
            _Infomation = value
        End Set
    End Property

    Public Property [Break]() As Boolean
        Get
            Return _Break
        End Get
        Set(ByVal value As Boolean)
            _Break = value
        End Set
    End Property
    ''' <summary>
    ''' Gives every field a definite value. The three times start at the current local time, so an
    ''' item whose path does not exist still has dates.
    ''' </summary>
    Public Sub New()
        _FullName = ""
        _FileName = ""
        _FileBaseName = ""
        _FileExtension = ""
        _Length = 0
        _AccessTime = Now
        _CreateTime = Now
        _LastWriteTime = Now
        _IsArchive = False
        _IsReadonly = False
        _IsHidden = False
        _IsSystem = False
        _IsReparsePoint = False
        _IsDirectory = False
        _IsParent = False
        _Selected = False
        _LargeIcon = Nothing
        _SmallIcon = Nothing
        _OverlaySmall = False
        _OverlayLarge = False
        _Virtual = False
        _VirtualPath = ""
        _TempPath = ""
        _Infomation = ""
        _Break = False

    End Sub
    ''' <summary>
    ''' Fills the item from the file system only when path names an existing file or directory.
    ''' Otherwise the item keeps the defaults set by the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal path As String)
        Me.New()
        SetInfo(path)

    End Sub
    Public Sub New(ByVal info As FileSystemInfo)
        Me.New()
        SetInfo(info)
    End Sub
    ''' <summary>
    ''' Builds an item from one find-API entry, forming FullName from the parent path and the
    ''' entry's name.
    ''' </summary>
    Public Sub New(ByVal parentpath As String, ByVal data As APIIO.WIN32_FIND_DATA)
        Me.New()
        SetInfo(parentpath, data)
    End Sub
    Private Sub SetInfo(ByVal path As String)
        If File.Exists(path) Then
            Dim fileinfo As New FileInfo(path)
            SetInfo(fileinfo)
        ElseIf Directory.Exists(path) Then
            Dim dirinfo As New DirectoryInfo(path)
            SetInfo(dirinfo)
        End If
    End Sub

    Private Sub SetInfo(ByVal info As FileSystemInfo)
        ' Tests each attribute bit after converting to Integer. Only flags that are present are
        ' set; the others keep their False default.
        If (CInt(info.Attributes) And FileAttributes.Archive) > 0 Then _IsArchive = True
        If (CInt(info.Attributes) And FileAttributes.ReadOnly) > 0 Then _IsReadonly = True
        If (CInt(info.Attributes) And FileAttributes.Hidden) > 0 Then _IsHidden = True
        If (CInt(info.Attributes) And FileAttributes.System) > 0 Then _IsSystem = True
        If (CInt(info.Attributes) And FileAttributes.Directory) > 0 Then
            _IsDirectory = True
            ' A Length of -1 marks a directory, the same as in the find-data path.
            _Length = -1
        Else
            ' Only a FileInfo passes this cast. Any other FileSystemInfo without the Directory
            ' attribute throws.
            Dim finfo As FileInfo = CType(info, FileInfo)
            _Length = finfo.Length
        End If
        _FullName = info.FullName
        ' Assigned through the property after _IsDirectory is set, so the base name and extension
        ' come out right.
        FileName = info.Name
        _AccessTime = info.LastAccessTime
        _CreateTime = info.CreationTime
        _LastWriteTime = info.LastWriteTime

    End Sub

    ''' <summary>
    ''' FindFirstFile の結果から設定します. Length -1 はフォルダです.
    ''' </summary>
    Private Sub SetInfo(ByVal parentpath As String, ByVal data As APIIO.WIN32_FIND_DATA)
        ' Reads the flags straight from dwFileAttributes. Unlike the FileSystemInfo path, this one
        ' also records IsReparsePoint.
        _IsArchive = (data.dwFileAttributes And FileAttributes.Archive) > 0
        _IsReadonly = (data.dwFileAttributes And FileAttributes.ReadOnly) > 0
        _IsHidden = (data.dwFileAttributes And FileAttributes.Hidden) > 0
        _IsSystem = (data.dwFileAttributes And FileAttributes.System) > 0
        _IsReparsePoint = (data.dwFileAttributes And FileAttributes.ReparsePoint) > 0
        _IsDirectory = (data.dwFileAttributes And FileAttributes.Directory) > 0
        If _IsDirectory Then
            _Length = -1
        Else
            ' The high word is widened to Long before the shift, so the shift is done in 64 bits.
            ' For example, high 1 and low 5 give 4294967296 + 5 = 4294967301.
            _Length = (CLng(data.nFileSizeHigh) << 32) Or data.nFileSizeLow
        End If
        _FullName = PluginApp.VFS.Combine(parentpath, data.cFileName)
        FileName = data.cFileName
        _AccessTime = FromFileTime(data.ftLastAccessTime)
        _CreateTime = FromFileTime(data.ftCreationTime)
        _LastWriteTime = FromFileTime(data.ftLastWriteTime)
    End Sub

    ''' <summary>
    ''' Joins the two 32-bit halves the same way as the file size, then converts the FILETIME to
    ''' local time with Date.FromFileTime.
    ''' </summary>
    Private Shared Function FromFileTime(ByVal time As APIIO.FILETIME) As Date
        Return Date.FromFileTime((CLng(time.dwHighDateTime) << 32) Or time.dwLowDateTime)
    End Function

    ''' <summary>
    ''' FileName is assigned while the copy's IsDirectory is still False, and the next two lines
    ''' then overwrite the derived base name and extension with the source's values. The copy starts
    ''' without icons, which leaves IconLib.IconLoad unchanged, and Break is not copied.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim file As New FileItem
        file.FullName = Me._FullName
        file.FileName = Me._FileName
        file.FileBaseName = Me._FileBaseName
        file.FileExtension = Me._FileExtension
        file.Length = Me._Length
        file.AccessTime = Me._AccessTime
        file.CreateTime = Me._CreateTime
        file.LastWriteTime = Me._LastWriteTime
        file.IsArchive = Me._IsArchive
        file.IsReadonly = Me._IsReadonly
        file.IsHidden = Me._IsHidden
        file.IsSystem = Me._IsSystem
        file.IsReparsePoint = Me._IsReparsePoint
        file.IsDirectory = Me._IsDirectory
        file.IsParent = Me._IsParent
        file.Selected = Me._Selected
        file.LargeIcon = Nothing
        file.SmallIcon = Nothing
        file.OverlaySmall = Me._OverlaySmall
        file.OverlayLarge = Me._OverlayLarge
        file.Virtual = Me._Virtual
        file.VirtualPath = Me._VirtualPath
        file.TempPath = Me._TempPath
        file.Infomation = Me._Infomation
        Return file
    End Function

    ''' <summary>
    ''' Disposes both bitmaps, balancing the IconLoad increment for the small icon, then clears the
    ''' overlays and icon references and sets Break. A second call finds the references already
    ''' Nothing and disposes nothing.
    ''' </summary>
    Public Sub Release()
        If _SmallIcon IsNot Nothing Then
            _SmallIcon.Dispose()
            IconLib.IconLoad -= 1
        End If
        If _LargeIcon IsNot Nothing Then
            _LargeIcon.Dispose()
        End If
        _OverlaySmall = False
        _OverlayLarge = False
        _SmallIcon = Nothing
        _LargeIcon = Nothing
        _Break = True
    End Sub
    Public Sub Test()
        MsgBox("AAA")
    End Sub

End Class
#End Region

#Region "PathValidator"
''' <summary>
''' Holds a path as a list of segments. Item 0 is the root when the path has one, and the remaining
''' items are folder and file names with "." removed and ".." resolved.
''' </summary>
Public Class PathValidator
    Inherits List(Of String)
    ''' <summary>
    ''' Taken from the platform: "\" on Windows and "/" on Unix-like systems. The network prefix is
    ''' two separators.
    ''' </summary>
    Shared _Separator As String = System.IO.Path.DirectorySeparatorChar
    Shared _NetWorkSymbol As String = System.IO.Path.DirectorySeparatorChar + System.IO.Path.DirectorySeparatorChar

    Dim _FullName As String

    Public Shared ReadOnly Property Separator() As String
        Get
            Return _Separator
        End Get
    End Property

    Public Shared ReadOnly Property NetWorkSymbol() As String
        Get
            Return _NetWorkSymbol
        End Get
    End Property

    Public Property FullName() As String
        Get
            Return _FullName
        End Get
        Set(ByVal value As String)
            _FullName = value
        End Set
    End Property
    Public ReadOnly Property FileName() As String
        Get
            Return PluginApp.VFS.GetFileName(_FullName)
        End Get
    End Property
    Public ReadOnly Property FileNameWithoutExtension() As String
        Get
            Return PluginApp.VFS.GetFileNameWithoutExtension(_FullName)
        End Get
    End Property
    Public ReadOnly Property DirectoryName() As String
        Get
            Return PluginApp.VFS.GetDirectoryName(_FullName)
        End Get
    End Property
    Public ReadOnly Property Extension() As String
        Get
            Return PluginApp.VFS.GetExtension(_FullName)
        End Get
    End Property
    Public ReadOnly Property PathRoot() As String
        Get
            Return PluginApp.VFS.GetPathRoot(_FullName)
        End Get
    End Property
    ''' <summary>
    ''' Returns the first two characters of the root, such as "C:" from "C:\", or "/" for a root
    ''' path. Returns "" for network and relative paths.
    ''' </summary>
    Public ReadOnly Property Drive() As String
        Get
            If IsLocal Then
                Return Me.Item(0).Substring(0, Math.Min(2, Me.Item(0).Length))
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property IsAbsolute() As Boolean
        Get
            If IsNetwork Or IsLocal Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' True when the second character is a colon, as in "C:\x", or for a path from the root "/".
    ''' </summary>
    Public ReadOnly Property IsLocal() As Boolean
        Get
            If _FullName.IndexOf(":") = 1 Or (_FullName.StartsWith("/") And Not IsNetwork) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property IsNetwork() As Boolean
        Get
            If _FullName.StartsWith(_NetWorkSymbol) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' True when neither a file nor a directory exists at FullName, whatever the form of the path.
    ''' </summary>
    Public ReadOnly Property IsVirtual() As Boolean
        Get
            If File.Exists(_FullName) Or Directory.Exists(_FullName) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Tries longer and longer prefixes, starting with the root plus one segment, and returns the
    ''' first that is not an existing directory, or "" when every prefix exists. For example, with
    ''' items "C:\", "data", "box", "f.txt", where C:\data exists but holds no folder named box, the
    ''' result is the prefix ending in "box".
    ''' </summary>
    Public ReadOnly Property VirtualDirectory() As String
        Get
            Dim s As String
            For i As Integer = 1 To Count - 1
                s = ToString(0, i + 1)
                If System.IO.Directory.Exists(s) = False Then
                    Return s
                End If
            Next
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Runs the same search but returns the segments that follow the first missing directory; in
    ''' the example above that is "f.txt". When every prefix exists, the whole FullName is returned.
    ''' </summary>
    Public ReadOnly Property VirtualPath() As String
        Get
            Dim s As String
            For i As Integer = 1 To Count - 1
                s = ToString(0, i + 1)
                If System.IO.Directory.Exists(s) = False Then
                    Return ToString(i + 1)
                End If
            Next
            Return _FullName
        End Get
    End Property


    ''' <summary>
    ''' A path starting with two separators or with a drive colon keeps everything up to and
    ''' including the first separator at or after index 2 as item 0. For example, "\\srv\sh\f" gives
    ''' "\\srv\", then "sh" and "f".
    ''' </summary>
    Public Sub New(ByVal path As String)
        Dim ary() As String
        If path.Length >= 2 AndAlso (path.StartsWith(_NetWorkSymbol) Or path.Chars(1) = ":") Then
            Dim l As Integer = path.IndexOf(_Separator, 2)
            If l >= 0 Then
                Me.Add(path.Substring(0, l + 1))
                path = path.Substring(l + 1)
            Else
                ' With no separator after the root, as in "C:", the whole string becomes item 0
                ' and nothing is left to split.
                Me.Add(path)
                path = ""
            End If
        ElseIf path.StartsWith("/") Then
            Me.Add("/")
            path = path.Substring(1)
        End If
        ' Splits the rest on the separator character. Empty pieces from doubled or trailing
        ' separators are dropped by the loop.
        ary = path.Split(CType(_Separator, Char))
        For Each s As String In ary
            If s = "." Then
            ElseIf s = ".." Then
                ' ".." removes the last segment, and that segment can be the root itself; on an
                ' empty list, ".." is kept as a literal segment. For example, "C:\a\.\b\..\c"
                ' yields "C:\", "a", "c".
                If Count > 0 Then
                    Me.RemoveAt(Count - 1)
                Else
                    Me.Add(s)
                End If
            ElseIf s.Length > 0 Then
                Add(s)
            End If
        Next
        ' FullName holds the normalized form rebuilt by ToString, not the string that was passed
        ' in.
        _FullName = Me.ToString
    End Sub
    Public Overloads Function ToString() As String
        Return ToString(0, Count)
    End Function
    ''' <summary>
    ''' Joins up to length items, starting at startindex, with the separator, passing each item
    ''' through Common.ChompSep. A length of -1 means up to the end, and the loop stops at the last
    ''' item.
    ''' </summary>
    Public Overloads Function ToString(ByVal startindex As Integer, Optional ByVal length As Integer = -1) As String
        Dim sb As New StringBuilder
        Dim i As Integer = 0
        If length = -1 Then length = Count
        ' i is still 0 here, so a length of 1 appends item 0 as stored, without passing it through
        ' ChompSep.
        If i = 0 And length = 1 Then
            sb.Append(Me.Item(0))
        Else
            For i = startindex To startindex + length - 1
                If i >= Count Then Exit For
                If i > startindex Then
                    sb.Append(_Separator)
                End If
                sb.Append(Common.ChompSep(Me.Item(i)))
            Next
        End If
        Dim FullName As String = sb.ToString
        Return sb.ToString
    End Function
    Public Sub Debug()
        For i As Integer = 0 To Count - 1
        Next
    End Sub
End Class
#End Region
