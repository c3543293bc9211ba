' Presents real folders and the contents of supported archive files as one path space. Each
' operation first resolves its path with GetFullPath against the current directory and the
' per-drive remembered paths, then tries the real file system. When the path is not a real file or
' folder, it opens the archive named by PathValidator.VirtualDirectory through GetVirtualDirectory
' and hands the inner VirtualPath to that VirtualDirectory subclass. The constructor records which
' archive handlers find their DLL, and only those formats are probed or opened. Get turns an
' archive entry into a real file path, and Copy, Move and Execute build on it.
Imports Microsoft.VisualBasic.FileSystem
Imports System.IO

Public Class VirtualFileSystem
    ''' <summary>
    ''' This is the base for relative and separator-rooted paths in GetFullPath and the source of
    ''' CurrentDrive. ChangeDirectory also copies it into the drive's DriveItem.CurrentPath.
    ''' </summary>
    Private _CurrentDirectory As String
    Private _DriveItems As DriveItemCollection
    ''' <summary>
    ''' Root folder for temp copies of archives; the VirtualDirectory.Path setter builds TempPath
    ''' from PluginApp.VFS.TempPath.
    ''' </summary>
    Private _TempPath As String

    ''' <summary>
    ''' Set only in the constructor, from each handler's FindDLL. They gate GetFileType and
    ''' CreateVirtualDirectory, so a format whose DLL is missing is never probed or opened.
    ''' </summary>
    Private _SupportedUNLHA As Boolean
    Private _SupportedUNZIP As Boolean
    Private _SupportedSEVENZIP As Boolean
    Private _SupportedUNRAR As Boolean
    Private _SupportedCAB As Boolean
    Private _SupportedTAR As Boolean

#Region "UseDrive"
    ''' <summary>
    ''' カレントパスを取得します。
    ''' </summary>
    Public Property CurrentDirectory() As String
        Get
            Return _CurrentDirectory
        End Get
        Set(ByVal value As String)
            _CurrentDirectory = value
        End Set
    End Property

    ''' <summary>
    ''' カレントドライブを取得します。
    ''' </summary>
    Public ReadOnly Property CurrentDrive() As String
        Get
            ' Only paths that PathValidator reports as local yield a root. Otherwise the result is
            ' "", which CurrentDriveItem and ChangeDirectory treat as having no drive.
            Dim pv As New PathValidator(_CurrentDirectory)
            If pv.IsLocal = True Then
                Return GetPathRoot(_CurrentDirectory)
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' カレントドライブのDriveItemを取得します。
    ''' </summary>
    Public ReadOnly Property CurrentDriveItem() As DriveItem
        Get
            If CurrentDrive <> "" Then
                ' The drive list is searched by the root string, for example "C:\".
                Dim di As DriveItem = Me.DriveItems.Find(CurrentDrive)
                If di IsNot Nothing Then
                    Return di
                End If
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Driveの一覧を取得します。
    ''' </summary>
    Public ReadOnly Property DriveItems() As DriveItemCollection
        Get
            Return _DriveItems
        End Get
    End Property
#End Region

#Region "UseTemp"
    ''' <summary>
    ''' 一時フォルダのパスを設定します。
    ''' </summary>
    Public Property TempPath() As String
        Get
            Return _TempPath
        End Get
        Set(ByVal value As String)
            _TempPath = value
        End Set
    End Property
#End Region

#Region "UseConfig"
    ''' <summary>
    ''' UNLHAがサポートされているかを取得します。
    ''' </summary>
    Public ReadOnly Property SupportedUNLHA() As Boolean
        Get
            Return _SupportedUNLHA
        End Get
    End Property

    ''' <summary>
    ''' UNZIPがサポートされているかを取得します。
    ''' </summary>
    Public ReadOnly Property SupportedUNZIP() As Boolean
        Get
            Return _SupportedUNZIP
        End Get
    End Property

    ''' <summary>
    ''' SEVENZIPがサポートされているかを取得します。
    ''' </summary>
    Public ReadOnly Property SupportedSEVENZIP() As Boolean
        Get
            Return _SupportedSEVENZIP
        End Get
    End Property

    ''' <summary>
    ''' UNRARがサポートされているかを取得します。
    ''' </summary>
    Public ReadOnly Property SupportedUNRAR() As Boolean
        Get
            Return _SupportedUNRAR
        End Get
    End Property

    ''' <summary>
    ''' CABがサポートされているかを取得します。
    ''' </summary>
    Public ReadOnly Property SupportedCAB() As Boolean
        Get
            Return _SupportedCAB
        End Get
    End Property

    ''' <summary>
    ''' TARがサポートされているかを取得します。
    ''' </summary>
    Public ReadOnly Property SupportedTAR() As Boolean
        Get
            Return _SupportedTAR
        End Get
    End Property
#End Region

    ''' <summary>
    ''' VirtualFileSystemのインスタンスを初期化します。
    ''' </summary>
    Public Sub New()
        ' The starting directory is the process current directory at construction time.
        _CurrentDirectory = CurDir()
        _DriveItems = DriveItemCollection.GetDrives
        ' The temp folder is "Records" under the system temp path, created when missing; a failure
        ' there propagates out of the constructor.
        _TempPath = Common.AddSep(System.IO.Path.GetTempPath) + "Records"

        If System.IO.Directory.Exists(_TempPath) = False Then
            System.IO.Directory.CreateDirectory(_TempPath)
        End If

        ' These instances exist only to call FindDLL and are not kept.
        Dim lha As New RecordsLib.UnLha
        Dim zip As New RecordsLib.UnZip
        Dim sevenzip As New RecordsLib.SevenZip
        Dim cab As New RecordsLib.Cab
        Dim unrar As New RecordsLib.UnRar
        Dim tar As New RecordsLib.Tar

        _SupportedUNLHA = False
        _SupportedUNZIP = False
        _SupportedSEVENZIP = False
        _SupportedCAB = False
        _SupportedUNRAR = False
        _SupportedTAR = False

        If lha.FindDLL Then _SupportedUNLHA = True
        If zip.FindDLL Then _SupportedUNZIP = True
        If sevenzip.FindDLL Then _SupportedSEVENZIP = True
        If cab.FindDLL Then _SupportedCAB = True
        If unrar.FindDLL Then _SupportedUNRAR = True
        If tar.FindDLL Then _SupportedTAR = True
    End Sub

    ''' <summary>
    ''' カレントドライブを変更します。
    ''' </summary>
    ''' <param name="drive">ドライブ名をCC:\なしで渡します。</param>
    Public Sub ChangeDrive(ByVal drive As String)
        ' Validates the drive, then switches to the path that drive last remembered.
        ' ChangeDirectory checks that path still exists and stores it back; a non-local name
        ' throws.
        Dim pv As New PathValidator(drive)
        If pv.IsLocal = True Then
            Dim di As DriveItem = _DriveItems.Find(pv.Drive)
            If di Is Nothing Then _
                Throw New PluginException("ドライブが見つかりません。", Nothing)
            If di.IsReady = False Then _
                Throw New PluginException("ドライブの準備が出来ていません。", Nothing)
            _CurrentDirectory = di.CurrentPath
            ChangeDirectory(di.CurrentPath)
        Else
            Throw New PluginException("ドライブではありません。", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' カレントへディレクトリを変更します。
    ''' </summary>
    ''' <param name="path">パスをCC:\形式かフルパスで指定します。</param>
    Public Sub ChangeDirectory(ByVal path As String)
        ' The path is made absolute first, so "D:" or a relative name works. Drive presence and
        ' readiness are checked only for local paths.
        Dim pv As New PathValidator(GetFullPath(path))
        If pv.IsLocal = True Then
            Dim di As DriveItem = _DriveItems.Find(pv.Drive)
            If di Is Nothing Then _
                Throw New PluginException("ドライブが見つかりません。", Nothing)
            If di.IsReady = False Then _
                Throw New PluginException("ドライブの準備が出来ていません。", Nothing)
        End If
        ' ExistsDirectory also accepts folders inside archives, so the current directory can end
        ' up inside an archive.
        If ExistsDirectory(pv.ToString) Then
            _CurrentDirectory = pv.FullName
            ' Remembers the new directory on its drive, so a later ChangeDrive, or a bare "X:"
            ' passed to GetFullPath, returns here.
            If CurrentDrive <> "" Then
                Dim di As DriveItem
                di = _DriveItems.Find(CurrentDrive)
                di.CurrentPath = _CurrentDirectory
            End If
        Else
            Throw New PluginException("存在しないパスです。", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' ディレクトリ内のFileItemCollectionを返します。
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks>エラーの場合はnullを返します。</remarks>
    Public Function GetFiles(ByVal path As String, Optional ByVal mask As String = "*", Optional ByVal parent As Boolean = False) As FileItemCollection
        Dim i As Integer
        Dim pv As New PathValidator(GetFullPath(path))
        Dim fic As FileItemCollection = Nothing
        ' A real folder is listed from disk; anything else is treated as an archive listing. Any
        ' exception becomes a Nothing result, which callers must test for.
        Try
            If Directory.Exists(pv.FullName) Then
                fic = New RecordsLib.FileItemCollection(pv.FullName, mask, parent)
            Else
                fic = GetVirtualFiles(pv.VirtualDirectory, pv.VirtualPath, mask, parent)
            End If
        Catch ex As Exception
            fic = Nothing
        End Try
        Return fic
    End Function

    ''' <summary>
    ''' パスに対するFileItemを返します。
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks>実際に無かったり、重複で複数存在する場合はnullを返します。</remarks>
    Public Function GetFile(ByVal path As String) As FileItem
        Dim i As Integer
        Dim pv As New PathValidator(GetFullPath(path))
        ' A real file or folder gets a fresh FileItem. Otherwise the parent folder inside the
        ' archive is listed and the first entry whose FileName equals the requested name is
        ' returned.
        If Directory.Exists(pv.FullName) Or File.Exists(pv.FullName) Then
            Return New FileItem(pv.FullName)
        Else
            Dim fic As FileItemCollection
            Dim tpv As New PathValidator(pv.DirectoryName)
            fic = GetVirtualFiles(pv.VirtualDirectory, tpv.VirtualPath)
            If fic IsNot Nothing AndAlso fic.Count > 0 Then
                For Each fii As FileItem In fic
                    If fii.FileName = pv.FileName Then
                        Return fii
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' パスが存在するかを取得します。
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    Public Function Exists(ByVal path As String) As Boolean
        ' OrElse skips the directory probe when the file probe already succeeded, because each
        ' probe may open an archive.
        If ExistsFile(path) OrElse ExistsDirectory(path) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' ディレクトリが存在するかを取得します。
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    Public Function ExistsDirectory(ByVal path As String) As Boolean
        Dim i As Integer
        Dim pv As New PathValidator(GetFullPath(path))
        ' For an archive path, any non-Nothing listing counts as existing, even an empty one.
        If Directory.Exists(pv.ToString) Then
            Return True
        Else
            Dim fic As FileItemCollection
            fic = GetVirtualFiles(pv.VirtualDirectory, pv.VirtualPath)
            If fic IsNot Nothing Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' ファイルが存在するかを取得します。
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    Public Function ExistsFile(ByVal path As String) As Boolean
        Dim i As Integer
        Dim pv As New PathValidator(GetFullPath(path))
        If File.Exists(pv.ToString) Then
            Return True
        Else
            Dim fic As FileItemCollection
            Dim tpv As New PathValidator(pv.DirectoryName)
            ' Uses the same strategy as GetFile: list the parent folder inside the archive and
            ' look for the name.
            fic = GetVirtualFiles(pv.VirtualDirectory, tpv.VirtualPath)
            If fic IsNot Nothing Then
                For Each fii As FileItem In fic
                    If fii.FileName = pv.FileName Then
                        Return True
                    End If
                Next
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' フルパスの中で、最も深い階層のフォルダを返します。
    ''' </summary>
    ''' <param name="path">フルパス</param>
    ''' <returns>パス</returns>
    ''' <remarks>
    ''' 見つからない場合はカレントのルートを返します。
    ''' パフォーマンス向上のため、カレントフォルダに近いものは対象にしない様にしても良いです。
    ''' </remarks>
    Public Function FindLiveDirectory(ByVal path As String) As String
        Dim pv As New PathValidator(path)
        Dim i As Integer
        ' Tries prefixes pv.ToString(0, i) from i = Count - 1 down to 1. It returns the first
        ' prefix that exists and can also be enumerated by FileItemCollection; if that constructor
        ' throws, the next shorter prefix is tried.
        For i = pv.Count - 1 To 1 Step -1
            If ExistsDirectory(pv.ToString(0, i)) Then
                Try
                    Dim fic As New FileItemCollection(pv.ToString(0, i), "*", False)
                    Return pv.ToString(0, i)
                Catch ex As Exception
                End Try
            End If
        Next
        ' If no prefix qualifies, the result is the root of the current directory, not of the
        ' given path.
        Return GetPathRoot(_CurrentDirectory)
    End Function

    Public Function GetVirtualDirectory(ByVal path As String) As VirtualDirectory
        Dim vd2 As VirtualDirectory = Nothing

        Try
            ' Only an existing real file can be opened, and its format is found by content through
            ' GetFileType. An unknown or unsupported format, or any exception, gives Nothing.
            If File.Exists(path) Then
                Dim fileType As String
                fileType = GetFileType(path)
                vd2 = CreateVirtualDirectory(fileType)
            End If
            If vd2 IsNot Nothing Then
                ' Assigning Path also fixes the archive's TempPath, which GetVirtualFiles copies
                ' onto the listing.
                vd2.Path = path
            End If
        Catch ex As Exception
        End Try

        Return vd2
    End Function

    Public Function CreateVirtualDirectory(ByVal type As String) As VirtualDirectory
        Dim vd As VirtualDirectory = Nothing
        ' The type is compared upper-cased. "LHA" and "SFXLHA" both map to UnLha, while "" and
        ' other unknown names fall through to Nothing.
        Dim filetype As String = type.ToUpper
        If filetype = "LHA" Then
            If Me.SupportedUNLHA Then vd = New UnLha
        ElseIf filetype = "SFXLHA" Then
            If Me.SupportedUNLHA Then vd = New UnLha
        ElseIf filetype = "ZIP" Then
            If Me.SupportedUNZIP Then vd = New UnZip
        ElseIf filetype = "7Z" Then
            If Me.SupportedSEVENZIP Then vd = New SevenZip
        ElseIf filetype = "CAB" Then
            If Me.SupportedCAB Then vd = New Cab
        ElseIf filetype = "RAR" Then
            If Me.SupportedUNRAR Then vd = New UnRar
        ElseIf filetype = "TAR" Then
            If Me.SupportedTAR Then vd = New Tar
        End If
        Return vd
    End Function

    ''' <summary>
    ''' パスを返します。
    ''' </summary>
    ''' <param name="path">フルパス</param>
    ''' <returns>path</returns>
    ''' <remarks>
    ''' 仮想ディレクトリの場合、一時パスを返します。
    ''' </remarks>
    Public Function [Get](ByVal path) As String
        Dim fi As FileItem
        Dim pv As New PathValidator(GetFullPath(path))
        fi = GetFile(pv.FullName)
        If fi IsNot Nothing Then
            If fi.Virtual = False Then
                '仮想ディレクトリではない場合はそのまま返す。
                Return pv.FullName
            Else
                '仮想ディレクトリの場合
                Dim vd As RecordsLib.VirtualDirectory
                Dim ft As Boolean
                Dim fi2 As FileItem

                ' Opens the archive that holds the entry, so vd.Get can extract it if the cache is
                ' stale.
                vd = GetVirtualDirectory(pv.VirtualDirectory)
                ' Looks up an existing temp copy of the entry at its TempPath; the result is
                ' Nothing when none has been made yet.
                fi2 = GetFile(fi.TempPath)

                'キャッシュ未設定ならtrue
                ft = True
                If fi2 IsNot Nothing AndAlso _
                CompareFileTime(fi.LastWriteTime, fi2.LastWriteTime) = 0 Then
                    ft = False
                End If

                If ft Then
                    ' The archive handler returns the path of the file it produced for this inner
                    ' path.
                    Return vd.Get(pv.VirtualPath)
                Else
                    '一時ファイルが作成済みならキャッシュを返す=再圧縮が無い
                    Return fi.TempPath
                End If
            End If
        Else
            '指定パスが取得出来ないのでエラーにする
            Throw New PluginException("ファイルが存在しません。", Nothing)
        End If
    End Function

#Region "ReadWrite"
    ''' <summary>
    ''' ファイルをコピーします。
    ''' </summary>
    ''' <param name="srcpath">複製元ファイル名</param>
    ''' <param name="dstpath">複製先ファイル名</param>
    Public Sub Copy(ByVal srcpath As String, ByVal dstpath As String)
        Dim pvsrc As New PathValidator(GetFullPath(srcpath))
        Dim pvdst As New PathValidator(GetFullPath(dstpath))
        ' The source is resolved through Get, so an archive entry is first made into a real file
        ' that File.Copy or vd.Add can read.
        srcpath = Me.Get(pvsrc.FullName)
        dstpath = pvdst.FullName

        ' If the destination's parent is a real folder, File.Copy runs with overwrite. Otherwise
        ' the file is added into the archive that contains the destination, and the call throws
        ' when no archive can be opened.
        If Directory.Exists(pvdst.DirectoryName) Then
            '複製先がDriveの場合
            File.Copy(srcpath, pvdst.FullName, True)
        Else
            '仮想ディレクトリにはパス単位でコピーする
            Dim vd As RecordsLib.VirtualDirectory
            vd = GetVirtualDirectory(pvdst.VirtualDirectory)
            If vd IsNot Nothing Then
                vd.Add(srcpath, pvdst.VirtualPath)
            Else
                Throw New PluginException(String.Format("コピー出来ません。{0} to {1}", srcpath, dstpath), Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' ファイルを移動します。
    ''' </summary>
    ''' <param name="srcpath">移動元ファイル名</param>
    ''' <param name="dstpath">移動先ファイル名</param>
    ''' <remarks>
    ''' ドライブ間をまたぐ場合は内部で一旦コピーしてから削除して移動します。
    ''' なので、大きなファイルは移動と言うよりコピーな状態になります。
    ''' </remarks>
    Public Sub Move(ByVal srcpath As String, ByVal dstpath As String)
        Dim pvsrc As New PathValidator(GetFullPath(srcpath))
        Dim pvdst As New PathValidator(GetFullPath(dstpath))
        ' The comparison ignores case, so "a.txt" to "A.TXT" is rejected as the same place. Rename
        ' handles case-only changes.
        If pvsrc.FullName.ToUpper = pvdst.FullName.ToUpper Then
            Throw New PluginException("移動先が同じです。", Nothing)
        End If
        ' The fast path applies only to a real source file and a real destination folder. An
        ' existing target is deleted first so that File.Move does not fail on it.
        If File.Exists(pvsrc.FullName) And Directory.Exists(pvdst.DirectoryName) Then
            If File.Exists(pvdst.FullName) Then File.Delete(pvdst.FullName)
            File.Move(pvsrc.FullName, pvdst.FullName)
        Else
            'ドライブ間にまたがる場合は、一旦コピーしてから削除する
            Copy(srcpath, dstpath)
            Delete(srcpath)
        End If
    End Sub

    ''' <summary>
    ''' パスを削除します。
    ''' </summary>
    ''' <param name="path">削除するパス</param>
    Public Sub Delete(ByVal path As String)
        ' Directory.Delete is called without the recursive flag, so it removes only an empty
        ' folder. An archive path whose archive cannot be opened is left untouched without an
        ' error.
        Dim pvsrc As New PathValidator(GetFullPath(path))
        If File.Exists(pvsrc.FullName) Then
            File.Delete(pvsrc.FullName)
        ElseIf Directory.Exists(pvsrc.FullName) Then
            Directory.Delete(pvsrc.FullName)
        Else
            Dim vd As RecordsLib.VirtualDirectory
            vd = GetVirtualDirectory(pvsrc.VirtualDirectory)
            If vd IsNot Nothing Then
                vd.Delete(pvsrc.VirtualPath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' パス名を変更します。
    ''' </summary>
    ''' <param name="path">リネームする前のパス</param>
    ''' <param name="newname">リネームする新しいファイル名(パスは含まない)</param>
    ''' <remarks>
    ''' リネーム後のパス名に他のパス情報(ディレクトリ名)が含まれていたらエラーを発生する。
    ''' </remarks>
    Public Function Rename(ByVal path As String, ByVal newname As String) As String
        Dim pvsrc As New PathValidator(GetFullPath(path))
        path = pvsrc.FullName
        Dim pvdst As String
        ' The target stays in the source's folder; only the last name changes.
        pvdst = Common.AddSep(pvsrc.DirectoryName) + newname
        Dim tmpath As String = Common.AddSep(pvsrc.DirectoryName) + System.IO.Path.GetRandomFileName()
        ' A separator in newname is rejected before any file is touched.
        If newname.IndexOf(PathValidator.Separator) >= 0 Then
            Throw New Exception("不正な文字が入っています。")
        End If
        If File.Exists(path) Then
            ' When the names differ only by case, for example "a.txt" to "A.TXT", the rename goes
            ' through a random name in the same folder.
            If path.ToUpper <> pvdst.ToUpper Then
                'System.IO.Directoryと名前が被ります。
                System.IO.File.Move(path, pvdst)
            Else
                'ファイル小文字<->大文字問題回避
                System.IO.File.Move(path, tmpath)
                System.IO.File.Move(tmpath, pvdst)
            End If
        ElseIf Directory.Exists(path) Then
            If path.ToUpper <> pvdst.ToUpper Then
                Directory.Move(path, pvdst)
            Else
                'フォルダ小文字<->大文字問題回避
                Directory.Move(path, tmpath)
                Directory.Move(tmpath, pvdst)
            End If
        Else
            Dim vd As RecordsLib.VirtualDirectory
            vd = GetVirtualDirectory(pvsrc.VirtualDirectory)
            If vd IsNot Nothing Then
                vd.Rename(pvsrc.VirtualPath, newname)
            End If
        End If

        ' The computed target is returned even when the rename went to an archive or nothing was
        ' found.
        Return pvdst
    End Function

    ''' <summary>
    ''' ファイル属性変更します。
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="attributes"></param>
    ''' <remarks>
    ''' プログラムから扱っている属性のみ設定可能です。
    ''' </remarks>
    Public Sub SetAttribute(ByVal path As String, ByVal attributes As FileItemAttribute)
        Dim pvsrc As New PathValidator(GetFullPath(path))
        path = pvsrc.FullName
        If File.Exists(path) Or Directory.Exists(path) Then
            Dim attr As FileAttribute = FileAttribute.Normal
            ' Each selected flag is added once and starts from Normal, so the sum equals the union
            ' of the flags. Passing FileItemAttribute.None leaves only Normal, which clears
            ' read-only, hidden and system.
            If (attributes And FileItemAttribute.ReadOnly) > 0 Then
                attr += FileAttribute.ReadOnly
            End If
            If (attributes And FileItemAttribute.Hidden) > 0 Then
                attr += FileAttribute.Hidden
            End If
            If (attributes And FileItemAttribute.System) > 0 Then
                attr += FileAttribute.System
            End If
            If (attributes And FileItemAttribute.Archieve) > 0 Then
                attr += FileAttribute.Archive
            End If

            IO.File.SetAttributes(path, attr)
        Else
            Throw New PluginException("仮想ディレクトリの属性の変更はサポートしていません。", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' 作成時間を設定します。
    ''' </summary>
    ''' <param name="path">変更するパス</param>
    ''' <param name="newtime">変更する時間</param>
    ''' <remarks>仮想ディレクトリの場合、変更出来ません。</remarks>
    Public Sub SetCreateTime(ByVal path As String, ByVal newtime As Date)
        ' Only real files and folders can be changed; a path that is neither is assumed to be
        ' virtual and throws.
        Dim pvsrc As New PathValidator(GetFullPath(path))
        path = pvsrc.FullName
        If File.Exists(path) Then
            IO.File.SetCreationTime(path, newtime)
        ElseIf Directory.Exists(path) Then
            IO.Directory.SetCreationTime(path, newtime)
        Else
            Throw New PluginException("仮想ディレクトリの時間の変更はサポートしていません。", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' 最終書込時間を設定します。
    ''' </summary>
    ''' <param name="path">変更するパス</param>
    ''' <param name="newtime">変更する時間</param>
    ''' <remarks>仮想ディレクトリの場合、変更出来ません。</remarks>
    Public Sub SetLastWriteTime(ByVal path As String, ByVal newtime As Date)
        Dim pvsrc As New PathValidator(GetFullPath(path))
        path = pvsrc.FullName
        If File.Exists(path) Then
            IO.File.SetLastWriteTime(path, newtime)
        ElseIf Directory.Exists(path) Then
            IO.Directory.SetLastWriteTime(path, newtime)
        Else
            Throw New PluginException("仮想ディレクトリの時間の変更はサポートしていません。", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' ディレクトリを作成します。
    ''' </summary>
    ''' <param name="path"></param>
    Public Sub CreateDirectory(ByVal path)
        Dim pvsrc As New PathValidator(GetFullPath(path))
        ' A real parent folder means a real directory is created. Otherwise the directory is
        ' created inside the containing archive, and the call throws when none opens.
        If Directory.Exists(pvsrc.DirectoryName) Then
            Directory.CreateDirectory(pvsrc.FullName)
        Else
            Dim vd As RecordsLib.VirtualDirectory
            vd = GetVirtualDirectory(pvsrc.VirtualDirectory)
            If vd IsNot Nothing Then
                vd.CreateDirectory(pvsrc.VirtualPath)
            Else
                Throw New PluginException("ディレクトリが作成できません。", Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' パスを削除します。
    ''' </summary>
    ''' <remarks>削除は削除出来ないものも強制的に行われます。</remarks>
    Public Sub DeleteAll(ByVal path As String)
        ' Resolved once so that File.Exists and Directory.Exists test the same absolute path that
        ' SetAttribute re-resolves.
        path = GetFullPath(path)
        If File.Exists(path) Then
            ' Attributes are reset first so that a read-only file can still be deleted.
            SetAttribute(path, FileItemAttribute.None)
            File.Delete(path)
        ElseIf Directory.Exists(path) Then
            Dim fic As FileItem
            Dim dr As New DirectoryReader(path, "*", FileItemsSortType.None, False)
            fic = dr.Read
            ' DirectoryReader.Read returns Nothing when there are no more entries. Each entry has
            ' its attributes reset; only files, and the parent entry, are passed to Delete.
            Do Until fic Is Nothing
                SetAttribute(fic.FullName, FileItemAttribute.None)
                If fic.IsDirectory = False Or fic.IsParent Then
                    Delete(fic.FullName)
                End If
                fic = dr.Read
            Loop
        End If
    End Sub

    ''' <summary>
    ''' ファイルを実行します。
    ''' </summary>
    Public Function Execute(ByVal command As String, ByVal path As String, Optional ByVal params As String = "") As Integer
        Dim pv As New PathValidator(GetFullPath(path))
        ' An archive entry is first resolved to a real temp file. The working directory given to
        ' ShellExecute is the folder of that resolved path.
        path = Me.Get(path)
        Return APIProcess.ShellExecute(APIWindow.GetDesktopWindow(), command, path, params, GetDirectoryName(path), 1)
    End Function
#End Region

    Public Function CompareFileTime(ByVal time1 As Date, ByVal time2 As Date) As Integer
        Dim num1 As Long
        Dim num2 As Long

        ' For convertion step
        num1 = time1.Ticks \ (10 ^ 7) 'Long
        num2 = time2.Ticks \ (10 ^ 7) 'Long

        ' The result is the difference in seconds, narrowed to Integer.
        Return CType(num1 - num2, Integer)
    End Function

#Region "IO.Path"
    Public Function GetFileType(ByVal path As String) As String
        Dim arc As CommonArchive

        ' Formats are probed in a fixed order (LHA, ZIP, 7Z, CAB, RAR, TAR) and the first
        ' CheckArchive that accepts wins. "" means none matched, and CreateVirtualDirectory maps
        ' it to Nothing.
        If Me.SupportedUNLHA Then
            arc = New UnLha
            If arc.CheckArchive(path) Then
                Return "LHA"
            End If
        End If
        If Me.SupportedUNZIP Then
            arc = New UnZip
            If arc.CheckArchive(path) Then
                Return "ZIP"
            End If
        End If
        If Me.SupportedSEVENZIP Then
            arc = New SevenZip
            If arc.CheckArchive(path) Then
                Return "7Z"
            End If
        End If
        If Me.SupportedCAB Then
            arc = New Cab
            If arc.CheckArchive(path) Then
                Return "CAB"
            End If
        End If
        If Me.SupportedUNRAR Then
            arc = New UnRar
            If arc.CheckArchive(path) Then
                Return "RAR"
            End If
        End If
        If Me.SupportedTAR Then
            arc = New Tar
            If arc.CheckArchive(path) Then
                Return "TAR"
            End If
        End If

        Return ""
    End Function

    Public Function IsVirtualDirectory(ByVal path As String)
        Dim pv As New PathValidator(path)
        ' No As clause is declared, so the result is returned as Object.
        Return pv.IsVirtual
    End Function

    ''' <summary>
    ''' These are thin wrappers over System.IO.Path for callers of this class.
    ''' </summary>
    Public Function GetDirectoryName(ByVal path As String) As String
        Return IO.Path.GetDirectoryName(path)
    End Function

    Public Function GetExtension(ByVal path As String) As String
        Dim fn As String = GetFileName(path)
        ' A name starting with "." has no extension here, so ".profile" gives "".
        If fn.StartsWith(".") Then
            Return ""
        End If
        Return IO.Path.GetExtension(fn)
    End Function

    Public Function GetFileName(ByVal path As String) As String
        Return IO.Path.GetFileName(path)
    End Function

    Public Function GetFileNameWithoutExtension(ByVal path As String) As String
        Dim fn As String = GetFileName(path)
        ' For the same reason, ".profile" is returned whole rather than as "".
        If fn.StartsWith(".") Then
            Return fn
        End If
        Return IO.Path.GetFileNameWithoutExtension(fn)
    End Function

    Public Function GetPathRoot(ByVal path As String) As String
        Return IO.Path.GetPathRoot(path)
    End Function

    ''' <summary>
    ''' パスをフルパスに変換します。
    ''' </summary>
    ''' <param name="path">パス</param>
    ''' <returns>フルパス</returns>
    Public Function GetFullPath(ByVal path As String) As String
        '@1@0互換コード
        '現在のドライブを含むか、ドライブ名だけきた場合
        If path.Length = 2 AndAlso _
        path.Chars(1) = ":"c Then
            '現在のドライブのカレントパスに置き換える事で@1式パスは自動解決される
            Dim di As DriveItem = _DriveItems.Find(path)
            ' A bare drive such as "D:" is replaced by the path that drive last remembered.
            path = di.CurrentPath
        End If
        '相対パス時、短縮パスの場合
        If path.StartsWith(PathValidator.Separator) And Not _
        path.StartsWith(PathValidator.NetWorkSymbol) Then
            ' A path starting with a separator, but not with the network symbol, is rooted at the
            ' current directory's root passed through Common.ChompSep.
            path = Common.ChompSep(GetPathRoot(_CurrentDirectory)) + path
        End If
        Dim pv As New PathValidator(path)
        ' Any other non-absolute path is appended to the current directory.
        If pv.IsAbsolute = False Then
            'フルパス
            pv = New PathValidator(Common.AddSep(_CurrentDirectory) + path)
        End If
        Return pv.ToString
    End Function

    Public Function Combine(ByVal path1 As String, ByVal path2 As String) As String
        Return IO.Path.Combine(path1, path2)
    End Function
#End Region

    Private Function GetVirtualFiles(ByVal path As String, ByVal virtualpath As String, Optional ByVal mask As String = "*", Optional ByVal parent As Boolean = False) As FileItemCollection
        ' Returns Nothing when path is not an existing file in a supported archive format.
        Dim vd As VirtualDirectory = GetVirtualDirectory(path)
        If vd IsNot Nothing Then
            Return vd.GetVirtualFiles(virtualpath, mask, parent)
        End If
        Return Nothing
    End Function

    Private Function CheckBuffer(ByRef buf As Byte(), ByVal startindex As Integer, ByVal ascstring As String) As Boolean
        Dim enc As System.Text.Encoding
        enc = System.Text.Encoding.GetEncoding(932)

        Dim newbuf As Byte()
        ' The expected text is encoded with code page 932 and compared byte by byte from
        ' startindex. The result is False as soon as buf runs out or any byte differs.
        newbuf = enc.GetBytes(ascstring)
        Dim i As Integer = startindex
        For j As Integer = 0 To ascstring.Length - 1
            If i >= buf.Length Then
                Return False
            End If
            If buf(i) <> newbuf(j) Then
                Return False
            End If
            i += 1
        Next
        Return True
    End Function
End Class
