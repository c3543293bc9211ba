' Wraps an archiver library behind the virtual-directory interface: subclasses supply the native
' entry points and command templates, and this base class turns them into listing, extracting,
' adding, deleting and renaming entries. Listing opens the archive on the shared _Handle, walks
' the entries with FindFirst and FindNext, builds a FileItem for each through GetFileItem, and
' closes in a Finally. Each modifying operation instead expands a command template through Macro
' and runs it with ExecuteCommand, without an open handle. Adding and renaming first stage files
' under TempPath so the archiver's relative names match the virtual paths, and IsInTempPath keeps
' staged paths below that folder.
Imports System.Text

Partial Public MustInherit Class CommonArchive
    Inherits VirtualDirectory

#Region "Declares"
#End Region

#Region "Members"
    ''' <summary>
    ''' Native archive handle, zero when closed. Open refuses to run while it is nonzero and Close
    ''' resets it, so every listing must pair the two calls.
    ''' </summary>
    Public _Handle As IntPtr
    ''' <summary>
    ''' Read by Macro: the PASSWORD placeholder expands to CommandPasswordOption only when this is
    ''' neither Nothing nor empty.
    ''' </summary>
    Public _Password As String
#End Region

#Region "Abstracts"
    ''' <summary>
    ''' A zero result means the archive could not be opened; Open turns that into an exception.
    ''' </summary>
    Protected MustOverride Function ArchOpen(ByVal hwnd As IntPtr, ByVal szFilename As String, ByVal dwMode As Integer) As Integer
    Protected MustOverride Function ArchClose(ByVal hArc As IntPtr) As Integer
    ''' <summary>
    ''' FindFirst and FindNext read zero as an entry found, -1 as the end of the list and any other
    ''' value as an error.
    ''' </summary>
    Protected MustOverride Function ArchFindFirst(ByVal hArc As IntPtr, ByVal wildcard As String, ByVal invididualinfo As IntPtr) As Integer
    Protected MustOverride Function ArchFindNext(ByVal hArc As IntPtr, ByVal invididualinfo As IntPtr) As Integer
    Protected MustOverride Function ArchGetFileName(ByVal hArc As IntPtr, ByVal buffer As StringBuilder, ByVal size As Integer) As Integer
    Protected MustOverride Function ArchGetOriginalSize(ByVal hArc As IntPtr) As Integer
    Protected MustOverride Function ArchGetDate(ByVal hArc As IntPtr) As UInt16
    Protected MustOverride Function ArchGetTime(ByVal hArc As IntPtr) As UInt16
    Protected MustOverride Function ArchGetAttribute(ByVal hArc As IntPtr) As Integer
    ''' <summary>
    ''' Runs a full command line, where zero means success; the buffer receives the library's text
    ''' output, which ExecuteCommand discards.
    ''' </summary>
    Protected MustOverride Function ArchCommand(ByVal hWnd As System.IntPtr, ByVal command As String, ByVal buffer As StringBuilder, ByVal size As Integer) As Integer
    ''' <summary>
    ''' CheckArchive treats any nonzero result as a recognised archive.
    ''' </summary>
    Protected MustOverride Function ArchCheckArchive(ByVal szFilename As String, ByVal iMode As Integer) As Integer

    'サブクラスの実装
    Protected MustOverride ReadOnly Property CommandCompress() As String
    ''' <summary>
    ''' Templates expanded by Macro; an empty CommandAdd or CommandDelete makes Add, CreateDirectory
    ''' or Delete throw instead of running anything.
    ''' </summary>
    Protected MustOverride ReadOnly Property CommandExtract() As String
    Protected MustOverride ReadOnly Property CommandGet() As String
    Protected MustOverride ReadOnly Property CommandAdd() As String
    Protected MustOverride ReadOnly Property CommandDelete() As String
    ''' <summary>
    ''' Inserted literally for a PASSWORD placeholder, so any placeholders written inside it are not
    ''' expanded.
    ''' </summary>
    Protected MustOverride ReadOnly Property CommandPasswordOption() As String
    Public MustOverride ReadOnly Property DLLName() As String
    Public MustOverride ReadOnly Property GetTypes() As ConfigItemCollection
    Public MustOverride ReadOnly Property OptionSFXForDos() As String
    Public MustOverride ReadOnly Property OptionSFXForWin() As String
    Public MustOverride ReadOnly Property SupportedPassword() As Boolean
#End Region

#Region "Properties"
    Public Property Handle() As IntPtr
        Get
            Return _Handle
        End Get
        Set(ByVal Value As IntPtr)
            _Handle = Value
        End Set
    End Property

    'オーバーライド
    Protected Overrides ReadOnly Property Separator() As Char
        Get
            ' Entry names from the library use forward slashes; GetFileItem replaces this
            ' character with PathValidator.Separator.
            Return "/"c
        End Get
    End Property

    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal Value As String)
            _Password = Value
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        ' Starting at zero lets the first Open pass its already-open check.
        _Handle = IntPtr.Zero
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Reports whether Windows can locate DLLName on its search path; SearchPath returns the length
    ''' of the path it found, or zero when nothing is found.
    ''' </summary>
    Public Function FindDLL() As Boolean
        Dim hModule As IntPtr
        Dim sr As UInteger
        Dim sb As New StringBuilder(1024)

        sr = APIIO.SearchPath(Nothing, DLLName, Nothing, sb.Capacity(), sb, hModule)

        If CULng(sr) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Lists the direct children of path, given relative to the archive root, by scanning every
    ''' entry. Entries whose directory equals the target are added once, and deeper entries produce
    ''' one virtual folder per distinct child name, because the archive need not store folder
    ''' entries. Returns Nothing when the archive file is missing, or when nothing was found and the
    ''' target is not itself an entry; an existing empty folder gives an empty collection.
    ''' </summary>
    Public Overrides Function GetFiles(ByVal path As String) As FileItemCollection
        Dim f As FileItem
        Dim files As New FileItemCollection
        Dim ifexists As Boolean = False
        Dim p As String = ""

        If Not IO.File.Exists(Me.Path) Then Return Nothing

        ' Open sits outside the Try, so a failed open throws without reaching Close; once the
        ' archive is open, the Finally clears _Handle even if enumeration throws, which keeps
        ' later Open calls possible.
        Call Open(Me.Path)
        Try

        '一覧を作成する
        f = FindFirst()
        ' p has the same form as FileItem.FullName, the archive path plus separator plus relative
        ' path; ChompSep trims a trailing separator, so a blank path makes p the archive itself.
        p = Common.ChompSep(Me.Path & PathValidator.Separator & path)
        Dim pt As New PathValidator(p)

        Do Until f Is Nothing
            If f.DirectoryName.Length > 0 Then
                Dim fp As New PathValidator(f.FullName)
                '仮想ディレクトリがまだ作成されていない場合は作成する
                '仮想ディレクトリは、アーカイブにディレクトリのエントリがない場合に、
                'パスから作成される。
                If pt.Count < fp.Count - 1 And p = fp.ToString(0, pt.Count) Then
                    ' Only entries at least two levels below p whose prefix equals p reach here.
                    ' With path docs, an entry docs/a/b.txt gives the prefix ending in segment a,
                    ' which becomes folder a; FindPath stops later entries under a from adding it
                    ' twice.
                    Dim item As FileItem = files.FindPath(fp.ToString(0, pt.Count + 1))

                    If item Is Nothing Then
                        item = New FileItem

                        With item
                            .IsDirectory = True
                            .FullName = fp.ToString(0, pt.Count + 1)
                            .FileName = fp(pt.Count)
                            ' The virtual folder takes its times from the first entry that
                            ' revealed it.
                            .CreateTime = f.CreateTime
                            .LastWriteTime = f.LastWriteTime
                            .AccessTime = f.AccessTime
                            .Virtual = True
                            ' Length -1 marks a folder, the same value GetFileItem uses.
                            .Length = -1

                            ' VirtualPath is relative to the archive root, and TempPath is where
                            ' Get would stage the item.
                            If path = "" Then
                                .VirtualPath = .FileName
                                .TempPath = Common.AddSep(TempPath) & .VirtualPath
                            Else
                                .VirtualPath = path & PathValidator.Separator & .FileName
                                .TempPath = Common.AddSep(TempPath) & .VirtualPath
                            End If
                        End With

                        files.Add(item)
                    End If
                End If
            End If

            ' Records that p is itself an entry, so an empty folder still yields a collection
            ' instead of Nothing.
            If p = f.FullName Then ifexists = True

            '目的のディレクトリに存在するファイルは一覧に加える
            If p = f.DirectoryName Then
                ' Skips an entry whose FullName is already listed, such as a folder added as
                ' virtual before its real entry came up.
                If files.FindPath(f.FullName) Is Nothing Then
                    files.Add(f)
                End If
            End If

            f = FindNext()
        Loop

        Finally
            Call Close()
        End Try

        If files.Count > 0 Or ifexists Then
            Return files
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Builds the compress command from CommandCompress with the given names under basepath, so the
    ''' files must already exist there. ExecuteCommand throws on any failure, so a value that comes
    ''' back is Success.
    ''' </summary>
    Public Function Compress(ByVal basepath As String, ByVal files As List(Of String), Optional ByVal [option] As String = "") As VirtualDirectoryResult
        'ファイルをTemp下に作成済み
        Dim cmd As String
        Dim r As VirtualDirectoryResult

        cmd = Macro(CommandCompress, [option], , , files, basepath)
        r = ExecuteCommand(cmd)

        If r = VirtualDirectoryResult.Success Then Return r Else Return VirtualDirectoryResult.Failure
    End Function

    'VFS向け
    Public Function Compress(ByVal items As FileItemCollection, Optional ByVal [option] As String = "") As VirtualDirectoryResult
        ' Only each item's FileName is passed, so the names resolve against items.DirectoryName,
        ' which fills the BASEPATH placeholder.
        Dim cmd As String
        Dim r As VirtualDirectoryResult
        Dim l As New List(Of String)
        Dim f As FileItem

        For Each f In items
            l.Add(f.FileName)
        Next

        cmd = Macro(CommandCompress, [option], , , l, items.DirectoryName)
        r = ExecuteCommand(cmd)

        If r = VirtualDirectoryResult.Success Then Return r Else Return VirtualDirectoryResult.Failure
    End Function

    Public Overrides Function Extract(ByVal path As String) As VirtualDirectoryResult
        ' Only outputpath is set, so OUTPUTPATH receives path, and a FILE placeholder expands to
        ' an empty pair of quotes.
        Dim cmd As String = Macro(CommandExtract, , , , , , path)
        Dim r As VirtualDirectoryResult

        r = ExecuteCommand(cmd)

        If r = VirtualDirectoryResult.Success Then Return r Else Return VirtualDirectoryResult.Failure
    End Function

    Public Overrides Function [Get](ByVal path As String) As String
        ' Extracts one entry into TempPath and returns TempPath joined with the relative path. The
        ' check rejects relative paths that resolve outside TempPath, such as ones climbing with
        ' .., before anything is extracted.
        If Not IO.Directory.Exists(TempPath) Then IO.Directory.CreateDirectory(TempPath)
        If Not IsInTempPath(path) Then Throw New PluginException("ファイルのパスが不正です。", Nothing)

        ' The FILE placeholder receives path and OUTPUTPATH receives TempPath.
        Dim cmd As String = Macro(CommandGet, , , path, , , TempPath)
        Dim r As VirtualDirectoryResult = ExecuteCommand(cmd)

        If r = VirtualDirectoryResult.Success Then
            Return Common.AddSep(TempPath) & path
        Else
            Return ""
        End If
    End Function

    'VFS向け
    Public Overrides Function Add(ByVal srcpath As String, ByVal dstpath As String) As VirtualDirectoryResult
        ' Copies srcpath into TempPath at dstpath, then runs CommandAdd with TempPath as its base,
        ' so the archiver stores the entry under the relative name dstpath. A directory source
        ' only creates an empty folder and its contents are not copied. When srcpath already is
        ' that staged location, as it is from Rename and CreateDirectory, nothing is copied.
        Dim src As New PathValidator(srcpath)
        Dim dst As New PathValidator(dstpath)

        If CommandAdd = "" Then Throw New Exception("アーカイブの追加には対応していません。")
        If Not IsInTempPath(dstpath) Then Return VirtualDirectoryResult.Failure

        '物理名をなるべく一致させる
        '物理名は現状、temp以下にしか作成しない
        '先に物理ファイルを用意する必要がある
        Dim dynampath As String = Common.AddSep(TempPath) & PluginApp.VFS.GetDirectoryName(dstpath)
        ' The parent folder must exist before File.Copy can write into it.
        IO.Directory.CreateDirectory(dynampath)
        If srcpath <> Common.AddSep(TempPath) & dstpath Then
            If IO.File.Exists(srcpath) Then
                ' Overwrites any file staged earlier at the same place.
                IO.File.Copy(srcpath, Common.AddSep(TempPath) & dstpath, True)
            ElseIf IO.Directory.Exists(srcpath) Then
                IO.Directory.CreateDirectory(Common.AddSep(TempPath) & dstpath)
            End If
        End If

        ' Here FILE expands to dstpath and BASEPATH to TempPath.
        Dim cmd As String = Macro(CommandAdd, , , dstpath, , TempPath)
        Dim r As VirtualDirectoryResult = ExecuteCommand(cmd)

        If r = VirtualDirectoryResult.Success Then Return VirtualDirectoryResult.Success Else Return VirtualDirectoryResult.Failure
    End Function

    Public Overrides Function [Delete](ByVal path As String) As VirtualDirectoryResult
        ' Removes the entry named by path from the archive through CommandDelete.
        If CommandDelete = "" Then Throw New Exception("アーカイブの削除に対応していません。")

        Dim cmd As String = Macro(CommandDelete, , , path)
        Dim r As VirtualDirectoryResult = ExecuteCommand(cmd)

        If r = VirtualDirectoryResult.Success Then
            ' If the archive file is gone after a successful delete, DirectoryNotFound tells the
            ' caller that the whole archive has disappeared.
            If Not IO.File.Exists(Me.Path) Then
                Return VirtualDirectoryResult.DirectoryNotFound
            Else
                Return VirtualDirectoryResult.Success
            End If
        Else
            Return VirtualDirectoryResult.Failure
        End If

    End Function

    ''' <summary>
    ''' Renames by a round trip within the same parent folder: extract the entry to TempPath, rename
    ''' the staged copy, delete the old entry, then add the staged copy under the new name.
    ''' </summary>
    Public Overrides Function Rename(ByVal path As String, ByVal newname As String) As VirtualDirectoryResult
        Dim src, dst As String
        Dim tmp As String
        Dim fulltmp As String
        Dim vldr As VirtualDirectoryResult

        src = Me.Get(path)
        Dim srcpath As New PathValidator(src)
        ' The staged copy moves through a random name first, so a rename that differs only in
        ' letter case still works on a case-insensitive file system.
        fulltmp = Common.AddSep(srcpath.DirectoryName) & IO.Path.GetRandomFileName()
        tmp = fulltmp
        dst = Common.AddSep(srcpath.DirectoryName) & newname
        If Not IsInTempPath(Common.AddSep(PluginApp.VFS.GetDirectoryName(path)) & newname) Then Return VirtualDirectoryResult.Failure
        ' Clears any staged item already at the new name so the Move cannot collide. This is
        ' skipped when old and new names differ only in case, because it would then delete the
        ' source itself.
        If src.ToUpper <> dst.ToUpper Then PluginApp.VFS.DeleteAll(dst)

        If IO.File.Exists(src) Then
            IO.File.Move(src, tmp) : IO.File.Move(tmp, dst)
        ElseIf IO.Directory.Exists(src) Then
            IO.Directory.Move(src, tmp) : IO.Directory.Move(tmp, dst)
        End If

        ' Delete runs before Add, so the new name is in the archive only after both steps succeed.
        If Me.Delete(path) = VirtualDirectoryResult.Failure Then Return VirtualDirectoryResult.Failure

        If Me.Add(dst, Common.AddSep(PluginApp.VFS.GetDirectoryName(path)) & newname) = VirtualDirectoryResult.Failure Then _
            Return VirtualDirectoryResult.Failure

        Return vldr
    End Function

    Public Overrides Function CreateDirectory(ByVal path As String) As VirtualDirectoryResult
        ' Makes an empty folder under TempPath and registers it through Add, passing the staged
        ' parent as the source. Because that source differs from the target, Add only recreates
        ' the empty target folder before running CommandAdd on path.
        Dim ep As New PathValidator(path)

        If CommandAdd = "" Then Throw New Exception("アーカイブのディレクトリ作成は対応していません。")
        If Not IsInTempPath(path) Then Return VirtualDirectoryResult.Failure

        IO.Directory.CreateDirectory(Common.AddSep(TempPath) & path)

        Dim r As VirtualDirectoryResult = Add(Common.AddSep(TempPath) & PluginApp.VFS.GetDirectoryName(path), path)

        Return r
    End Function

    ''' <summary>
    ''' Returns whether relpath, joined to TempPath and normalised by GetFullPath, stays inside
    ''' TempPath. Both sides get a trailing separator so that a sibling folder whose name merely
    ''' begins with TempPath's name fails the prefix test, while a relpath of . resolving to
    ''' TempPath itself passes. For example, ..\x resolves beside TempPath and returns False. Case
    ''' is ignored in the comparison.
    ''' </summary>
    Private Function IsInTempPath(ByVal relpath As String) As Boolean
        Dim baseFull As String = IO.Path.GetFullPath(Common.AddSep(TempPath))
        Dim full As String = IO.Path.GetFullPath(Common.AddSep(TempPath) & relpath)
        If Not baseFull.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then baseFull &= IO.Path.DirectorySeparatorChar
        If Not full.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then full &= IO.Path.DirectorySeparatorChar
        Return full.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function CheckArchive(ByVal path As Object) As Boolean
        Dim r As Integer = ArchCheckArchive(CStr(path), 0)

        If r = 0 Then Return False Else Return True
    End Function

    Private Sub Open(ByVal filename As String, Optional ByVal mode As Integer = 0)
        ' The window handle passed to the library comes from PluginApp.Utils.GetHandle.
        Open(filename, PluginApp.Utils.GetHandle(), mode)
    End Sub

    Private Sub Open(ByVal filename As String, ByVal hWnd As IntPtr, Optional ByVal mode As Integer = 0)
        ' Only one archive can be open per instance because the handle lives in _Handle; a second
        ' Open without a Close throws.
        If _Handle <> IntPtr.Zero Then
            'すでに開かれている場合
            Throw New Exception("アーカイブはすでに開かれています。")
        End If

        _Handle = ArchOpen(hWnd, filename, mode)

        If _Handle = IntPtr.Zero Then
            'Error
            Throw New Exception("アーカイブが開けません。")
        End If
    End Sub

    Private Sub Close()
        If _Handle <> IntPtr.Zero Then
            ' A nonzero result throws before _Handle is cleared; otherwise the handle is reset,
            ' even when nothing was open.
            If ArchClose(_Handle) <> 0 Then
                Throw New Exception("アーカイブを閉じられません。")
            End If
        End If

        _Handle = IntPtr.Zero
    End Sub

    Private Function FindFirst() As FileItem
        ' The * wildcard requests every entry, and the null info pointer means details are read
        ' afterwards through the ArchGet functions on the handle, which GetFileItem does for the
        ' current entry.
        Select Case ArchFindFirst(_Handle, "*", IntPtr.Zero)
            Case 0
                Return GetFileItem()
            Case -1
                Return Nothing
            Case Else
                Throw New Exception("ファイル一覧の取得に失敗しました。")
        End Select
    End Function

    Private Function FindNext() As FileItem
        Select Case ArchFindNext(_Handle, IntPtr.Zero)
            Case 0
                Return GetFileItem()
            Case -1
                Return Nothing
            Case Else
                Throw New Exception("ファイル一覧の取得に失敗しました。")
        End Select
    End Function

    ''' <summary>
    ''' Runs a command line that is already expanded. An empty command, from an empty template,
    ''' throws, and so does any nonzero library result, so the function either returns Success or
    ''' throws.
    ''' </summary>
    Public Function ExecuteCommand(ByVal command As String) As VirtualDirectoryResult
        Dim r As Integer
        ' Output buffer whose capacity is passed as the size; its text is not used.
        Dim sb As New StringBuilder(30000)

        If command = "" Then Throw New PluginException("未サポートのコマンドです。", Nothing)

        r = ArchCommand(PluginApp.Utils.GetHandle(), command, sb, sb.Capacity)

        If r = 0 Then Return VirtualDirectoryResult.Success Else Throw New PluginException("コマンドの実行中にエラーが発生しました。", Nothing)
    End Function

    Private Enum ArchAttribute
        [Readonly] = &H1&  '00000001 = 読み取り専用
        Hidden = &H2&      '00000010 = 隠し
        System = &H4&      '00000100 = システム
        Label = &H8&       '00001000 = ラベル
        Directory = &H10&  '00010000 = ディレクトリ
        Archive = &H20&    '00100000 = バックアップ or 書き込み
    End Enum

    ''' <summary>
    ''' Builds a FileItem for the entry the handle currently points at, after FindFirst or FindNext.
    ''' Any failed getter throws, and GetFiles passes that on after closing the archive.
    ''' </summary>
    Private Function GetFileItem() As FileItem
        Dim f As New FileItem
        Dim d, mn, mi, sc As Integer
        Dim hr As Integer
        Dim y As Integer
        Dim ret As Integer
        Dim tm As UInt16
        Dim dt16 As UInt16
        Dim fn As String
        Dim sb As StringBuilder

        sb = New StringBuilder(10000)
        ret = ArchGetAttribute(_Handle)

        If ret = -1 Then Throw New Exception("属性の取得に失敗しました。")

        ' None of these tests reads the Label bit.
        If (ret And ArchAttribute.Readonly) > 0 Then f.IsReadonly = True
        If (ret And ArchAttribute.Hidden) > 0 Then f.IsHidden = True
        If (ret And ArchAttribute.System) > 0 Then f.IsSystem = True
        If (ret And ArchAttribute.Archive) > 0 Then f.IsArchive = True
        If (ret And ArchAttribute.Directory) > 0 Then f.IsDirectory = True

        ret = ArchGetFileName(_Handle, sb, sb.Capacity)
        If ret <> 0 Then Throw New Exception("ファイル名の取得に失敗しました。")

        fn = sb.ToString()
        ' Converts the entry's slashes to the path separator and trims a trailing one, so a folder
        ' entry stored as a/ becomes a.
        fn = Common.ChompSep(fn.Replace(Separator, PathValidator.Separator))
        ' FullName is the archive file's own path extended by the entry name, which is the form
        ' GetFiles compares against its target.
        f.FullName = Path & PathValidator.Separator & fn
        f.FileName = PluginApp.VFS.GetFileName(f.FullName)
        f.Virtual = True
        f.VirtualPath = fn
        f.TempPath = Common.AddSep(TempPath) & fn
        f.Length = ArchGetOriginalSize(_Handle)
        If f.Length = -1 Then Throw New Exception("ファイルサイズの取得に失敗しました。")
        ' Folders get Length -1 even when the library reports a size.
        If f.IsDirectory Then f.Length = -1

        dt16 = ArchGetDate(_Handle)
        tm = ArchGetTime(_Handle)
        If dt16 = &HFFFF Or tm = &HFFFF Then Throw New Exception("日付の取得に失敗しました。")

        ' Date and time use the packed MS-DOS layout: a year offset in bits 15-9, the month in 8-5
        ' and the day in 4-0; the hour in 15-11, the minute in 10-5 and halved seconds in 4-0. For
        ' tm 7BC5 hex, the hour is 15, the minute 30 and the seconds 5 times 2, giving 15:30:10. A
        ' month or day of zero makes the Date constructor throw.
        y = CInt(((dt16 And 65024) >> 9) + 1980)
        mn = CInt((dt16 And 480) >> 5)
        d = CInt(dt16 And 31)
        hr = CInt((tm And 63488) >> 11)
        mi = CInt((tm And 2016) >> 5)
        sc = CInt((tm And 31) * 2)
        Dim ut As New Date(y, mn, d, hr, mi, sc)
        ' The packed format holds a single timestamp, so creation, write and access times all
        ' receive it.
        f.CreateTime = ut
        f.LastWriteTime = ut
        f.AccessTime = ut

        Return f
    End Function

    ''' <summary>
    ''' Expands placeholders in a command template. Text between two angle brackets, each either
    ''' &lt; or &gt;, is uppercased and split at a colon into a name and flags. OPTION and PASSWORD
    ''' insert raw text, while ARCHIVE, BASEPATH, TEMPPATH, VALUE, FILE and OUTPUTPATH insert quoted
    ''' values joined by spaces; FILE gives one value per name in files when that list is set. An
    ''' unknown name stays as its uppercased text, and an empty pair such as &lt;&lt; or &lt;&gt;
    ''' yields its second bracket as literal text.
    ''' </summary>
    Private Function Macro(ByVal command As String, _
                            Optional ByVal [option] As String = "", _
                            Optional ByVal value As String = "", _
                            Optional ByVal file As String = "", _
                            Optional ByVal files As List(Of String) = Nothing, _
                            Optional ByVal basepath As String = "", _
                            Optional ByVal outputpath As String = "", _
                            Optional ByVal virtualpath As String = ""
                           ) As String
        Dim i As Integer
        Dim r As String = ""
        Dim ch As String = ""

        i = 0
        Do Until i >= command.Length
            'コマンドの解析中
            ch = command.Substring(i, 1)
            If ch = "<" Or ch = ">" Then
                Dim b As String = ""
                Dim v As String = ""

                'Macro
                i += 1
                Do Until i >= command.Length
                    'マクロを取得中
                    ch = command.Substring(i, 1).ToUpper
                    If ch = "<" Or ch = ">" Then
                        If b.Length = 0 Then b = ch
                        i += 1
                        Exit Do
                    Else
                        b &= ch
                    End If
                    i += 1
                Loop

                Dim m() As String = b.Split(":"c)
                Dim l As New List(Of String)

                ' If the template ends before a closing bracket, b still holds the collected name
                ' and is expanded the same way.
                If b.Length > 0 Then
                    Select Case m(0)
                        Case "OPTION"
                            b = [option]
                        Case "ARCHIVE"
                            l.Add(Path)
                        Case "BASEPATH"
                            l.Add(basepath)
                        Case "TEMPPATH"
                            l.Add(TempPath)
                        Case "VALUE"
                            l.Add(value)
                        Case "FILE"
                            If files IsNot Nothing Then
                                Dim f As String
                                For Each f In files
                                    l.Add(f)
                                Next
                            Else
                                l.Add(file)
                            End If
                        Case "OUTPUTPATH"
                            l.Add(outputpath)
                        Case "PASSWORD"
                            If Not String.IsNullOrEmpty(Password) Then b = CommandPasswordOption Else b = ""
                    End Select
                End If

                Dim s As Boolean = False
                Dim q As Boolean = False
                Dim z As Boolean = False

                If l.Count = 0 Then
                    ' With no list value, OPTION, PASSWORD, an unknown name or a literal bracket
                    ' is inserted as it is, with no quoting and no flags.
                    v = b
                Else
                    ' Flags: S appends a backslash, Q leaves the value unquoted and R replaces
                    ' every value with the archive's file name without its extension. For example,
                    ' <FILE:QS> with files a and b gives a\ b\, and <ARCHIVE:R> for an archive
                    ' named x.lzh gives "x".
                    If m.Length = 2 Then
                        If m(1).IndexOf("S") >= 0 Then s = True
                        If m(1).IndexOf("Q") >= 0 Then q = True
                        If m(1).IndexOf("R") >= 0 Then z = True
                    End If

                    Dim l2 As String
                    For Each l2 In l
                        ' A space goes between values but not before the first one.
                        v &= IIf(v.Length > 0, " ", "")
                        If z Then
                            l2 = IO.Path.GetFileNameWithoutExtension(Path)
                        End If

                        If s Then l2 &= "\"
                        If Not q Then l2 = """" & l2 & """"

                        v &= l2
                    Next
                End If

                r &= v
            Else
                r &= ch
                i += 1
            End If
        Loop

        Return r
    End Function
#End Region
End Class
