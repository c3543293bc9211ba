' Stand-in for the archive DLLs UNLHA32.DLL, 7-zip32.dll, tar32.dll, unrar32.dll and cab32.dll, which
' this machine lacks: stubs/forward.c exports their entry points under each DLL's prefix (Unlha,
' SevenZip, Tar, Unrar, Cab) and hands every call here with that prefix. The work is done with
' SharpCompress: 7-zip32 reads ZIP and 7z and writes ZIP, tar32 reads and writes tar (gzip, bzip2),
' unrar32 reads RAR. What SharpCompress cannot do (LHA, CAB, writing 7z or an encrypted ZIP) is
' answered with the DLL's error code.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports SharpCompress.Archives
Imports SharpCompress.Archives.Zip
Imports SharpCompress.Common
Imports SharpCompress.Readers
Imports SharpCompress.Writers

Public NotInheritable Class ArchiveDLL
    Private Const ERROR_NOT_ARC_FILE As Integer = &H8019
    Private Const ERROR_COMMAND_NAME As Integer = &H801C
    Private Const ERROR_HARC_ISNOT_OPENED As Integer = &H8021
    Private Const ERROR_NOT_SUPPORT As Integer = &H8023
    Private Const ERROR_CANNOT_WRITE As Integer = &H8013

    ''' <summary>An open archive: its entries and the one FindFirst/FindNext reached.</summary>
    Private Class Opened
        Public Entries As New List(Of IEntry)
        Public Index As Integer
    End Class

    Private Shared ReadOnly _Opened As New Dictionary(Of Integer, Opened)
    Private Shared _Last As Integer

    Private Shared ReadOnly Property Options As ExtractionOptions
        Get
            Return New ExtractionOptions With {.ExtractFullPath = True, .Overwrite = True, .PreserveFileTime = True}
        End Get
    End Property

#Region "Archive and entries"
    ''' <summary>Whether the DLL of this prefix reads archives of this type.</summary>
    Private Shared Function Reads(ByVal dll As String, ByVal type As ArchiveType?) As Boolean
        Select Case dll
            Case "SevenZip" : Return type.Equals(ArchiveType.Zip) OrElse type.Equals(ArchiveType.SevenZip)
            Case "Tar" : Return type.Equals(ArchiveType.Tar) OrElse type.Equals(ArchiveType.GZip)
            Case "Unrar" : Return type.Equals(ArchiveType.Rar)
        End Select
        Return False
    End Function

    ''' <summary>The archive with its directory of entries; Nothing for a compressed tar or another file.</summary>
    Private Shared Function Indexed(ByVal file As String) As IArchive
        Try
            Dim archive As IArchive = ArchiveFactory.Open(file)
            If archive.Type <> ArchiveType.GZip Then Return archive
            archive.Dispose()
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>The type of the archive file, a gzip or bzip2 tar as Tar; Nothing if it is none.</summary>
    Private Shared Function Kind(ByVal file As String) As ArchiveType?
        Dim archive As IArchive = Indexed(file)
        If archive IsNot Nothing Then
            Using archive
                Return archive.Type
            End Using
        End If
        Try
            Using reader As IReader = ReaderFactory.Open(file)
                Return reader.ArchiveType
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each entry of the archive with a writer that extracts it under a folder. A compressed tar is
    ''' read as a stream, the other archives through their directory.
    ''' </summary>
    Private Shared Iterator Function Read(ByVal file As String) As IEnumerable(Of KeyValuePair(Of IEntry, Action(Of String)))
        Dim archive As IArchive = Indexed(file)
        If archive IsNot Nothing Then
            Using archive
                For Each entry As IArchiveEntry In archive.Entries
                    Yield New KeyValuePair(Of IEntry, Action(Of String))(entry, Sub(folder) entry.WriteToDirectory(folder, Options))
                Next
            End Using
        Else
            Using reader As IReader = ReaderFactory.Open(file)
                While reader.MoveToNextEntry()
                    Yield New KeyValuePair(Of IEntry, Action(Of String))(reader.Entry, Sub(folder) reader.WriteEntryToDirectory(folder, Options))
                End While
            End Using
        End If
    End Function

    ''' <summary>The entry name as the DLL gives it, with "/" between folders.</summary>
    Private Shared Function Key(ByVal entry As IEntry) As String
        Return entry.Key.Replace("\", "/")
    End Function

    ''' <summary>Whether the entry is the one named, or (with inner) lies in the folder named.</summary>
    Private Shared Function Matches(ByVal entry As IEntry, ByVal name As String, ByVal inner As Boolean) As Boolean
        Return Key(entry).TrimEnd("/"c) = name OrElse (inner AndAlso Key(entry).StartsWith(name & "/"))
    End Function

    Private Shared Function Current(ByVal harc As IntPtr) As IEntry
        SyncLock _Opened
            Dim arc As Opened = Nothing
            If _Opened.TryGetValue(harc.ToInt32, arc) AndAlso arc.Index < arc.Entries.Count Then Return arc.Entries(arc.Index)
        End SyncLock
        Return Nothing
    End Function

    ''' <summary>The entry's time as MS-DOS packs it: the date in the high word, the time in the low word.</summary>
    Private Shared Function DosTime(ByVal harc As IntPtr) As Integer
        Dim entry As IEntry = Current(harc)
        If entry Is Nothing Then Return -1
        Dim t As Date = If(entry.LastModifiedTime, New Date(1980, 1, 1))
        If t.Kind = DateTimeKind.Utc Then t = t.ToLocalTime()
        If t.Year < 1980 Then t = New Date(1980, 1, 1)
        Return ((t.Year - 1980) << 25) Or (t.Month << 21) Or (t.Day << 16) Or (t.Hour << 11) Or (t.Minute << 5) Or (t.Second \ 2)
    End Function
#End Region

#Region "Entry points"
    Public Shared Function CheckArchive(ByVal dll As String, ByVal file As String, ByVal mode As Integer) As Integer
        Return If(Reads(dll, Kind(file)), 1, 0)
    End Function

    ''' <summary>SevenZipGetArchiveType: 1 for ZIP, 2 for 7z, 0 for another file.</summary>
    Public Shared Function GetArchiveType(ByVal file As String) As Integer
        Select Case Kind(file)
            Case ArchiveType.Zip : Return 1
            Case ArchiveType.SevenZip : Return 2
        End Select
        Return 0
    End Function

    Public Shared Function OpenArchive(ByVal dll As String, ByVal hwnd As IntPtr, ByVal file As String, ByVal mode As Integer) As Integer
        Try
            If Not Reads(dll, Kind(file)) Then Return 0
            Dim arc As New Opened
            For Each item As KeyValuePair(Of IEntry, Action(Of String)) In Read(file)
                arc.Entries.Add(item.Key)
            Next
            SyncLock _Opened
                _Last += 1
                _Opened.Add(_Last, arc)
                Return _Last
            End SyncLock
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Shared Function CloseArchive(ByVal dll As String, ByVal harc As IntPtr) As Integer
        SyncLock _Opened
            Return If(_Opened.Remove(harc.ToInt32), 0, ERROR_HARC_ISNOT_OPENED)
        End SyncLock
    End Function

    ''' <summary>0 for an entry, -1 past the last one. Every entry matches, as the callers pass "*".</summary>
    Public Shared Function FindFirst(ByVal dll As String, ByVal harc As IntPtr, ByVal wildcard As String) As Integer
        SyncLock _Opened
            If Not _Opened.ContainsKey(harc.ToInt32) Then Return ERROR_HARC_ISNOT_OPENED
            _Opened(harc.ToInt32).Index = -1
        End SyncLock
        Return FindNext(dll, harc)
    End Function

    Public Shared Function FindNext(ByVal dll As String, ByVal harc As IntPtr) As Integer
        SyncLock _Opened
            Dim arc As Opened = Nothing
            If Not _Opened.TryGetValue(harc.ToInt32, arc) Then Return ERROR_HARC_ISNOT_OPENED
            arc.Index = Math.Min(arc.Index + 1, arc.Entries.Count)
            Return If(arc.Index < arc.Entries.Count, 0, -1)
        End SyncLock
    End Function

    ''' <summary>Writes the name, UTF-8 as Mono marshals ANSI strings, into the caller's buffer.</summary>
    Public Shared Function GetFileName(ByVal dll As String, ByVal harc As IntPtr, ByVal buffer As IntPtr, ByVal size As Integer) As Integer
        Dim entry As IEntry = Current(harc)
        If entry Is Nothing Then Return ERROR_HARC_ISNOT_OPENED
        Dim bytes() As Byte = Encoding.UTF8.GetBytes(Key(entry) & ChrW(0))
        If bytes.Length > size Then Return ERROR_NOT_SUPPORT
        Marshal.Copy(bytes, 0, buffer, bytes.Length)
        Return 0
    End Function

    Public Shared Function GetOriginalSize(ByVal dll As String, ByVal harc As IntPtr) As Integer
        Dim entry As IEntry = Current(harc)
        If entry Is Nothing Then Return -1
        Return CInt(Math.Min(entry.Size, Integer.MaxValue))
    End Function

    Public Shared Function GetDate(ByVal dll As String, ByVal harc As IntPtr) As Integer
        Dim t As Integer = DosTime(harc)
        Return If(t = -1, &HFFFF, (t >> 16) And &HFFFF)
    End Function

    Public Shared Function GetTime(ByVal dll As String, ByVal harc As IntPtr) As Integer
        Dim t As Integer = DosTime(harc)
        Return If(t = -1, &HFFFF, t And &HFFFF)
    End Function

    ''' <summary>&amp;H10 for a folder, &amp;H20 (archive) for a file, -1 with no entry.</summary>
    Public Shared Function GetAttribute(ByVal dll As String, ByVal harc As IntPtr) As Integer
        Dim entry As IEntry = Current(harc)
        If entry Is Nothing Then Return -1
        Return If(entry.IsDirectory, &H10, &H20)
    End Function

    ''' <summary>
    ''' Runs a command line of the templates in ArchiveHandler.vb and Cab.vb: extract all or the
    ''' named entries to a folder, add (create) or delete. 0 when done, else the DLL's error code.
    ''' </summary>
    Public Shared Function Command(ByVal dll As String, ByVal hwnd As IntPtr, ByVal line As String, ByVal buffer As IntPtr, ByVal size As Integer) As Integer
        If size > 0 Then Marshal.WriteByte(buffer, 0, 0)
        Try
            Dim switches As New List(Of String)
            Dim names As New List(Of String)
            For Each arg As String In Split(line)
                If arg.StartsWith("-") Then switches.Add(arg) Else names.Add(arg.Replace("\", "/"))
            Next
            ' 7-zip32 and UNLHA32 name the command first (a, x, d); the others give it as the first
            ' switch (-c, -a, -x).
            Dim verb As String
            If dll = "SevenZip" OrElse dll = "Unlha" Then
                verb = names(0)
                names.RemoveAt(0)
            Else
                verb = switches(0).Substring(1)
            End If
            Dim archive As String = names(0)
            names.RemoveAt(0)
            Select Case verb
                Case "x"
                    ' 7-zip32 takes the folder as -o<folder>, the others as the name after the archive.
                    Dim folder As String = If(dll = "SevenZip", switches.Find(Function(s) s.StartsWith("-o")).Substring(2).Replace("\", "/"), names(0))
                    If dll <> "SevenZip" Then names.RemoveAt(0)
                    Return Extract(dll, archive, folder, names)
                Case "a", "c"
                    Dim folder As String = names(0)
                    names.RemoveAt(0)
                    Return Add(dll, archive, folder, names, switches)
                Case "d"
                    If dll <> "SevenZip" OrElse Not Kind(archive).Equals(ArchiveType.Zip) Then Return ERROR_NOT_SUPPORT
                    Rewrite(archive, Sub(zip) Remove(zip, names, True), New WriterOptions(CompressionType.Deflate))
                    Return 0
            End Select
            Return ERROR_COMMAND_NAME
        Catch ex As Exception
            Return ERROR_CANNOT_WRITE
        End Try
    End Function
#End Region

#Region "Commands"
    ''' <summary>The arguments of a command line; a quoted part may hold spaces and sit inside an argument (-o"C:\x").</summary>
    Private Shared Function Split(ByVal line As String) As List(Of String)
        Dim args As New List(Of String)
        Dim arg As New StringBuilder
        Dim quoted As Boolean = False
        For Each ch As Char In line & " "
            If ch = """"c Then
                quoted = Not quoted
            ElseIf ch = " "c AndAlso Not quoted Then
                If arg.Length > 0 Then args.Add(arg.ToString())
                arg.Length = 0
            Else
                arg.Append(ch)
            End If
        Next
        Return args
    End Function

    Private Shared Function Extract(ByVal dll As String, ByVal archive As String, ByVal folder As String, ByVal names As List(Of String)) As Integer
        If Not Reads(dll, Kind(archive)) Then Return ERROR_NOT_ARC_FILE
        Directory.CreateDirectory(folder)
        For Each item As KeyValuePair(Of IEntry, Action(Of String)) In Read(archive)
            If names.Count = 0 OrElse names.Exists(Function(name) Matches(item.Key, name, True)) Then
                If item.Key.IsDirectory Then
                    Directory.CreateDirectory(Path.Combine(folder, Key(item.Key)))
                Else
                    item.Value.Invoke(folder)
                End If
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Adds the named files and folders (with all they hold) below folder: 7-zip32 to a ZIP that
    ''' it makes or changes (-tzip, -mx=level), tar32 to a new gzip (-z) or bzip2 (-B) tar.
    ''' </summary>
    Private Shared Function Add(ByVal dll As String, ByVal archive As String, ByVal folder As String, ByVal names As List(Of String), ByVal switches As List(Of String)) As Integer
        Dim files As New List(Of String)
        For Each name As String In names
            files.Add(name)
            If Directory.Exists(Path.Combine(folder, name)) Then
                For Each inner As String In Directory.GetFileSystemEntries(Path.Combine(folder, name), "*", SearchOption.AllDirectories)
                    files.Add(name & inner.Substring(Path.Combine(folder, name).Length).Replace("\", "/"))
                Next
            End If
        Next
        If dll = "Tar" Then
            Dim type As CompressionType = If(switches.Exists(Function(s) s.StartsWith("-B")), CompressionType.BZip2, CompressionType.GZip)
            Using stream As FileStream = File.Create(archive), writer As IWriter = WriterFactory.Open(stream, ArchiveType.Tar, New WriterOptions(type))
                For Each name As String In files
                    If Directory.Exists(Path.Combine(folder, name)) Then
                        writer.WriteDirectory(name, Directory.GetLastWriteTime(Path.Combine(folder, name)))
                    Else
                        writer.Write(name, New FileInfo(Path.Combine(folder, name)))
                    End If
                Next
            End Using
            Return 0
        End If
        ' SharpCompress writes neither 7z nor an encrypted ZIP (-p<password>).
        If dll <> "SevenZip" OrElse Not switches.Contains("-tzip") OrElse switches.Exists(Function(s) s.StartsWith("-p") AndAlso s.Length > 2) Then Return ERROR_NOT_SUPPORT
        Dim level As String = switches.Find(Function(s) s.StartsWith("-mx="))
        Dim options As New WriterOptions(CompressionType.Deflate, CInt(If(level, "-mx=5").Substring(4)))
        If options.CompressionLevel = 0 Then options.CompressionType = CompressionType.None
        Rewrite(archive, Sub(zip)
                             Remove(zip, files, False)
                             For Each name As String In files
                                 If Directory.Exists(Path.Combine(folder, name)) Then
                                     zip.AddDirectoryEntry(name & "/", Directory.GetLastWriteTime(Path.Combine(folder, name)))
                                 Else
                                     zip.AddEntry(name, New FileInfo(Path.Combine(folder, name)))
                                 End If
                             Next
                         End Sub, options)
        Return 0
    End Function

    Private Shared Sub Remove(ByVal zip As ZipArchive, ByVal names As List(Of String), ByVal inner As Boolean)
        For Each entry As ZipArchiveEntry In New List(Of ZipArchiveEntry)(zip.Entries)
            If names.Exists(Function(name) Matches(entry, name, inner)) Then zip.RemoveEntry(entry)
        Next
    End Sub

    ''' <summary>Changes the ZIP (a new one if there is none) and writes it anew in its place.</summary>
    Private Shared Sub Rewrite(ByVal archive As String, ByVal change As Action(Of ZipArchive), ByVal options As WriterOptions)
        Dim temp As String = archive & "." & Path.GetRandomFileName()
        Using zip As ZipArchive = If(File.Exists(archive), ZipArchive.Open(archive), ZipArchive.Create())
            change(zip)
            zip.SaveTo(temp, options)
        End Using
        File.Delete(archive)
        File.Move(temp, archive)
    End Sub
#End Region
End Class
