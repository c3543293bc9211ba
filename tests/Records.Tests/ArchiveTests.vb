Imports System.Windows.Forms
Imports Records.RecordsLib
Imports SharpCompress.Archives.Zip
Imports SharpCompress.Common
Imports SharpCompress.Writers

''' <summary>
''' Archives through PluginApp.VFS and the Filer's commands, as the Filer uses them: the archive
''' DLLs are the stand-in of stubs/ (forward.c and ArchiveDLL.vb).
''' </summary>
Public Class ArchiveTests
    Private Shared ReadOnly Time As New Date(2021, 3, 4, 5, 6, 8)

    ''' <summary>a.txt ("hello") and sub/in/b.txt ("world"): sub and sub/in have no entry of their own.</summary>
    Private Shared Function MakeZip(ByVal folder As String) As String
        App.Start()
        Dim zip As String = Path.Combine(folder, "t.zip")
        Using arc As ZipArchive = ZipArchive.Create(), stream As FileStream = IO.File.Create(zip)
            arc.AddEntry("a.txt", New MemoryStream(Text.Encoding.ASCII.GetBytes("hello")), True, 5, Time)
            arc.AddEntry("sub/in/b.txt", New MemoryStream(Text.Encoding.ASCII.GetBytes("world")), True, 5, Time)
            arc.SaveTo(stream, New WriterOptions(CompressionType.Deflate))
        End Using
        Return zip
    End Function

    Private Shared Function Names(ByVal files As FileItemCollection) As String()
        Return files.ConvertAll(Function(f) f.FileName).ToArray()
    End Function

    <Fact>
    Public Sub EnterListsAZipAsAFolderAndBackspaceLeavesIt()
        Dim folder As String = App.MakeFolder()
        Dim zip As String = MakeZip(folder)
        App.Command("ChangeDirectory(""" & zip & """)")
        Dim items As FileItemCollection = App.Script.Current.Items
        Assert.Equal(New String() {"..", "sub", "a.txt"}, Names(items))
        Assert.True(items(1).IsDirectory)
        Assert.Equal(5, items(2).Length)
        Assert.Equal(Time, items(2).LastWriteTime)

        App.Command("ChangeDirectory(""" & zip & "/sub"")")
        Assert.Equal(New String() {"..", "in"}, Names(App.Script.Current.Items))
        App.Command("ChangeDirectoryToParent")
        App.Command("ChangeDirectoryToParent")
        Assert.Equal(folder, App.Script.Current.Path)
    End Sub

    <Fact>
    Public Sub ViewExtractsAnEntryToTheTempCache()
        Dim zip As String = MakeZip(App.MakeFolder())
        Dim file As String = PluginApp.VFS.Get(zip & "/sub/in/b.txt")
        Assert.StartsWith(PluginApp.VFS.TempPath, file)
        Assert.Equal("world", IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub TarGzAnd7zAreListedAsFolders()
        App.Start()
        Dim folder As String = App.MakeFolder()
        Dim tgz As String = Path.Combine(folder, "t.tar.gz")
        Using stream As FileStream = IO.File.Create(tgz), writer As IWriter = WriterFactory.Open(stream, ArchiveType.Tar, New WriterOptions(CompressionType.GZip))
            writer.Write("sub/b.txt", New MemoryStream(Text.Encoding.ASCII.GetBytes("world")), Time)
        End Using
        ' a.txt ("hello") and sub/b.txt ("world") of 2021-03-04 05:06:08, made by 7-Zip.
        Dim sevenzip As String = Path.Combine(folder, "t.7z")
        IO.File.WriteAllBytes(sevenzip, Convert.FromBase64String(
            "N3q8ryccAARfizbTbwAAAAAAAAAgAAAAAAAAAM3YJUgBAAloZWxsb3dvcmxkAAAAgTMHrg/Ox1yBCSqu06qFJigV5+7h5KJ205XIjDVNyp+8+J2AUJJVeRNGu06P4rnasjMf7Yk2EkHN2Ex9i7Tg8bODt3LNzqMbMKJQHylfKNYDAijxy1t0ZTBJA5IAAAAXBg4BCWEABwsBAAEjAwEBBV0AEAAADHYKAREGc1MAAA=="))

        Assert.Equal(New String() {"..", "sub"}, Names(PluginApp.VFS.GetFiles(tgz, "*", True)))
        Assert.Equal(New String() {"b.txt"}, Names(PluginApp.VFS.GetFiles(tgz & "/sub")))
        Assert.Equal(New String() {"a.txt", "sub"}, Names(PluginApp.VFS.GetFiles(sevenzip)))
        Assert.Equal("world", IO.File.ReadAllText(PluginApp.VFS.Get(sevenzip & "/sub/b.txt")))
    End Sub
End Class
