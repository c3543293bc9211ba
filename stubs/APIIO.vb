' Stand-in for the Windows API module APIIO (kernel32 file functions), which this machine lacks:
' managed replacements over System.IO with the members that the parts call.
Imports System.IO
Imports System.Text

''' <summary>
''' FindFirstFile lists the matching entries of a folder at once into a queue, which is kept in
''' _Finds under a handle from a counter, and returns the first entry. FindNextFile dequeues the
''' rest, and FindClose drops the queue. Unlike kernel32, no call here sets the thread's last error,
''' so a failure shows only in a return value.
''' </summary>
Public Class APIIO
    Public Shared ReadOnly INVALID_HANDLE_VALUE As New IntPtr(-1)

    Public Structure FILETIME
        Public dwLowDateTime As UInteger
        Public dwHighDateTime As UInteger
    End Structure

    Public Structure WIN32_FIND_DATA
        Public dwFileAttributes As FileAttributes
        Public ftCreationTime As FILETIME
        Public ftLastAccessTime As FILETIME
        Public ftLastWriteTime As FILETIME
        Public nFileSizeHigh As UInteger
        Public nFileSizeLow As UInteger
        Public cFileName As String
        Public cAlternateFileName As String
    End Structure

    Private Shared _Finds As New Dictionary(Of IntPtr, Queue(Of KeyValuePair(Of String, FileSystemInfo)))
    Private Shared _LastHandle As Integer = 0

    ''' <summary>
    ''' Lists the folder of lpFileName whose names match its last part ("*" and "?", any case),
    ''' with "." and ".." for a folder that is not a root, hidden entries included.
    ''' </summary>
    Public Shared Function FindFirstFile(ByVal lpFileName As String, ByRef lpFindFileData As WIN32_FIND_DATA) As IntPtr
        Dim i As Integer = lpFileName.LastIndexOfAny(New Char() {"/"c, "\"c})
        ' A name with no folder part fails here, where Windows would search the current folder.
        If i < 0 Then Return INVALID_HANDLE_VALUE
        Dim folder As String = lpFileName.Substring(0, i + 1)
        Dim mask As String = lpFileName.Substring(i + 1)
        If mask = "*.*" Then mask = "*"
        mask = mask.Replace("[", "[[]").Replace("#", "[#]")
        Dim dir As New DirectoryInfo(folder)
        If Not dir.Exists Then Return INVALID_HANDLE_VALUE

        Dim found As New Queue(Of KeyValuePair(Of String, FileSystemInfo))
        Dim entries As New List(Of KeyValuePair(Of String, FileSystemInfo))
        If dir.Parent IsNot Nothing Then
            entries.Add(New KeyValuePair(Of String, FileSystemInfo)(".", dir))
            entries.Add(New KeyValuePair(Of String, FileSystemInfo)("..", dir.Parent))
        End If
        Try
            For Each info As FileSystemInfo In dir.GetFileSystemInfos()
                entries.Add(New KeyValuePair(Of String, FileSystemInfo)(info.Name, info))
            Next
        Catch ex As Exception
            Return INVALID_HANDLE_VALUE
        End Try
        For Each entry As KeyValuePair(Of String, FileSystemInfo) In entries
            If entry.Key.ToUpper Like mask.ToUpper Then found.Enqueue(entry)
        Next
        If found.Count = 0 Then Return INVALID_HANDLE_VALUE

        Dim handle As IntPtr
        SyncLock _Finds
            _LastHandle += 1
            handle = New IntPtr(_LastHandle)
            _Finds.Add(handle, found)
        End SyncLock
        FindNextFile(handle, lpFindFileData)
        Return handle
    End Function

    Public Shared Function FindNextFile(ByVal hFindFile As IntPtr, ByRef lpFindFileData As WIN32_FIND_DATA) As Boolean
        Dim found As Queue(Of KeyValuePair(Of String, FileSystemInfo)) = Nothing
        SyncLock _Finds
            If Not _Finds.TryGetValue(hFindFile, found) OrElse found.Count = 0 Then Return False
        End SyncLock
        Dim entry As KeyValuePair(Of String, FileSystemInfo) = found.Dequeue()
        Dim info As FileSystemInfo = entry.Value
        Dim data As New WIN32_FIND_DATA
        data.cFileName = entry.Key
        ' Always empty, where Windows may give the entry's 8.3 short name.
        data.cAlternateFileName = ""
        Try
            data.dwFileAttributes = info.Attributes
            data.ftCreationTime = ToFileTime(info.CreationTime)
            data.ftLastAccessTime = ToFileTime(info.LastAccessTime)
            data.ftLastWriteTime = ToFileTime(info.LastWriteTime)
            If TypeOf info Is FileInfo Then
                Dim length As Long = CType(info, FileInfo).Length
                data.nFileSizeHigh = CUInt(length >> 32)
                data.nFileSizeLow = CUInt(length And &HFFFFFFFFL)
            End If
        Catch ex As IOException
            ' A link whose target is gone keeps its name and no more.
            data.dwFileAttributes = FileAttributes.Normal
        End Try
        lpFindFileData = data
        Return True
    End Function

    Public Shared Function FindClose(ByVal hFindFile As IntPtr) As Boolean
        SyncLock _Finds
            Return _Finds.Remove(hFindFile)
        End SyncLock
    End Function

    Private Shared Function ToFileTime(ByVal time As DateTime) As FILETIME
        Dim ft As New FILETIME
        Dim value As Long = time.ToFileTimeUtc()
        ft.dwHighDateTime = CUInt(value >> 32)
        ft.dwLowDateTime = CUInt(value And &HFFFFFFFFL)
        Return ft
    End Function

    ''' <summary>
    ''' Looks for lpFileName (any case) in lpPath, else in the program's folder, the current
    ''' folder and the folders of PATH. Returns the length of the path put in lpBuffer, or 0. A DLL
    ''' that RecordsRecordsLib.dll.config maps (dllmap) is loaded by Mono from the library it
    ''' maps it to, so that library is looked for.
    ''' </summary>
    Public Shared Function SearchPath(ByVal lpPath As String, ByVal lpFileName As String, ByVal lpExtension As String, ByVal nBufferLength As Integer, ByVal lpBuffer As StringBuilder, ByRef lpFilePart As IntPtr) As UInteger
        Dim folders As New List(Of String)
        If lpPath IsNot Nothing Then
            folders.AddRange(lpPath.Split(Path.PathSeparator))
        Else
            ' Unlike Windows, the system folder and the Windows folder are not searched when no
            ' lpPath is given.
            folders.Add(AppDomain.CurrentDomain.BaseDirectory)
            folders.Add(Directory.GetCurrentDirectory())
            folders.AddRange((If(Environment.GetEnvironmentVariable("PATH"), "")).Split(Path.PathSeparator))
        End If
        Dim name As String = lpFileName
        If lpExtension IsNot Nothing AndAlso Path.GetExtension(name) = "" Then name &= lpExtension
        If File.Exists(GetType(APIIO).Assembly.Location & ".config") Then
            Dim config As New Xml.XmlDocument
            config.Load(GetType(APIIO).Assembly.Location & ".config")
            For Each map As Xml.XmlElement In config.SelectNodes("/configuration/dllmap")
                If String.Compare(map.GetAttribute("dll").Replace("i:", ""), name, True) = 0 Then name = map.GetAttribute("target")
            Next
        End If
        For Each folder As String In folders
            If folder = "" OrElse Not Directory.Exists(folder) Then Continue For
            For Each file As String In Directory.GetFiles(folder)
                If String.Compare(Path.GetFileName(file), name, True) = 0 Then
                    Dim full As String = Path.GetFullPath(file)
                    If full.Length >= nBufferLength Then Return CUInt(full.Length + 1)
                    lpBuffer.Length = 0
                    lpBuffer.Append(full)
                    ' lpFilePart is left unchanged, unlike Windows, which points it at the
                    ' file-name part of lpBuffer.
                    Return CUInt(full.Length)
                End If
            Next
        Next
        Return 0
    End Function

    Public Shared Function GetDiskFreeSpaceEx(ByVal lpDirectoryName As String, ByRef lpFreeBytesAvailable As ULong, ByRef lpTotalNumberOfBytes As ULong, ByRef lpTotalNumberOfFreeBytes As ULong) As Boolean
        Dim drive As DriveInfo = FindDrive(lpDirectoryName)
        If drive Is Nothing OrElse Not drive.IsReady Then Return False
        lpFreeBytesAvailable = CULng(drive.AvailableFreeSpace)
        lpTotalNumberOfBytes = CULng(drive.TotalSize)
        lpTotalNumberOfFreeBytes = CULng(drive.TotalFreeSpace)
        Return True
    End Function

    ''' <summary>
    ''' The file system gives no cluster size here, so a cluster is one 4096-byte block.
    ''' </summary>
    Public Shared Function GetDiskFreeSpace(ByVal lpRootPathName As String, ByRef lpSectorsPerCluster As UInteger, ByRef lpBytesPerSector As UInteger, ByRef lpNumberOfFreeClusters As UInteger, ByRef lpTotalNumberOfClusters As UInteger) As Boolean
        Dim drive As DriveInfo = FindDrive(lpRootPathName)
        If drive Is Nothing OrElse Not drive.IsReady Then Return False
        lpSectorsPerCluster = 8
        lpBytesPerSector = 512
        lpNumberOfFreeClusters = CUInt(Math.Min(drive.TotalFreeSpace \ 4096, UInteger.MaxValue))
        lpTotalNumberOfClusters = CUInt(Math.Min(drive.TotalSize \ 4096, UInteger.MaxValue))
        Return True
    End Function

    ''' <summary>
    ''' The mounted drive whose root is the longest start of path.
    ''' </summary>
    Private Shared Function FindDrive(ByVal path As String) As DriveInfo
        Dim best As DriveInfo = Nothing
        If path Is Nothing Then Return Nothing
        path = path.Replace("\", "/")
        If Not path.EndsWith("/") Then path &= "/"
        For Each drive As DriveInfo In DriveInfo.GetDrives()
            Dim root As String = drive.Name
            If Not root.EndsWith("/") Then root &= "/"
            If path.StartsWith(root) AndAlso (best Is Nothing OrElse root.Length > best.Name.Length) Then best = drive
        Next
        Return best
    End Function
End Class
