Imports System.Windows.Forms
Imports System.Linq
Imports Records.RecordsLib
Imports SharpCompress.Archives.Zip
Imports SharpCompress.Common
Imports SharpCompress.Writers

''' <summary>
''' Archives through PluginApp.VFS and the Filer's commands, as the Filer uses them: the archive
''' DLLs are the stand-in of stubs/ (forward.c and ArchiveDLL.vb).
''' </summary>
Public Class ArchiveTests
    ''' <summary>
    ''' The seconds are even because a zip entry's DOS time keeps only two-second steps, so this
    ''' value comes back unchanged and the exact comparison below can hold.
    ''' </summary>
    Private Shared ReadOnly Time As New Date(2021, 3, 4, 5, 6, 8)

    ''' <summary>a.txt ("hello") and sub/in/b.txt ("world"): sub and sub/in have no entry of their own.</summary>
    Private Shared Function MakeZip(ByVal folder As String) As String
        ' Started here so that tests that only build a zip and then call PluginApp.VFS have the
        ' program running first.
        App.Start()
        Dim zip As String = Path.Combine(folder, "t.zip")
        Using arc As ZipArchive = ZipArchive.Create(), stream As FileStream = IO.File.Create(zip)
            ' The 5 is the byte length of "hello"; True lets the archive close the memory stream.
            arc.AddEntry("a.txt", New MemoryStream(Text.Encoding.ASCII.GetBytes("hello")), True, 5, Time)
            arc.AddEntry("sub/in/b.txt", New MemoryStream(Text.Encoding.ASCII.GetBytes("world")), True, 5, Time)
            arc.SaveTo(stream, New WriterOptions(CompressionType.Deflate))
        End Using
        Return zip
    End Function

    Private Shared Function Names(ByVal files As FileItemCollection) As String()
        ' Keeps the collection's order, so each Assert.Equal below also checks the order of the
        ' listing.
        Return files.ConvertAll(Function(f) f.FileName).ToArray()
    End Function

    <Fact>
    Public Sub EnterListsAZipAsAFolderAndBackspaceLeavesIt()
        Dim folder As String = App.MakeFolder()
        Dim zip As String = MakeZip(folder)
        App.Command("ChangeDirectory(""" & zip & """)")
        Dim items As FileItemCollection = App.Script.Current.Items
        ' Only "sub" shows at the top: the folder comes from the entry path sub/in/b.txt, and the
        ' pane lists the folder ahead of the file, so items(1) is sub and items(2) is a.txt.
        Assert.Equal(New String() {"..", "sub", "a.txt"}, Names(items))
        Assert.True(items(1).IsDirectory)
        Assert.Equal(5, items(2).Length)
        Assert.Equal(Time, items(2).LastWriteTime)

        ' A path inside the archive is the zip's path followed by "/" and the entry folders; below
        ' sub only "in" is derived.
        App.Command("ChangeDirectory(""" & zip & "/sub"")")
        Assert.Equal(New String() {"..", "in"}, Names(App.Script.Current.Items))
        ' The first step goes from t.zip/sub up to t.zip, the second leaves the archive for the
        ' folder it lies in.
        App.Command("ChangeDirectoryToParent")
        App.Command("ChangeDirectoryToParent")
        Assert.Equal(folder, App.Script.Current.Path)
    End Sub

    <Fact>
    Public Sub ViewExtractsAnEntryToTheTempCache()
        Dim zip As String = MakeZip(App.MakeFolder())
        ' Get extracts the entry to a file under VFS.TempPath and returns that file's path, not
        ' the path inside the zip.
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

        ' The expected lists show ".." only where the third argument is True.
        Assert.Equal(New String() {"..", "sub"}, Names(PluginApp.VFS.GetFiles(tgz, "*", True)))
        Assert.Equal(New String() {"b.txt"}, Names(PluginApp.VFS.GetFiles(tgz & "/sub")))
        ' Here the file comes before the folder, unlike the pane's listing in the first test.
        Assert.Equal(New String() {"a.txt", "sub"}, Names(PluginApp.VFS.GetFiles(sevenzip)))
        Assert.Equal("world", IO.File.ReadAllText(PluginApp.VFS.Get(sevenzip & "/sub/b.txt")))
    End Sub

    <Fact>
    Public Sub UnPackExtractsTheMarkedArchiveIntoAFolderInTheOppositePane()
        Dim folder As String = App.MakeFolder()
        MakeZip(folder)
        Dim target As String = App.MakeFolder()
        ' With "Allway" UnPack extracts into a new folder named after the archive (t); the Finally
        ' puts "None" back because every test shares the one running program.
        Dim setting As Config = PluginApp.Plugins.FindPlugin("Filer").Config.Item("Archive/ExtractWithCreateDirectory")
        setting.Value = "Allway"
        Try
            ' The opposite pane is the extraction target, so it is set before the current folder.
            App.Command("ChangeOppositeDirectory(""" & target & """)")
            App.Command("ChangeDirectory(""" & folder & """)")
            ' The cursor item is the archive that UnPack works on.
            App.Command("SetCursorPosition(""t.zip"")")
            App.Command("UnPack")
        Finally
            setting.Value = "None"
        End Try
        Assert.Equal("hello", IO.File.ReadAllText(Path.Combine(target, "t", "a.txt")))
        ' The folders sub and in exist only through the entry path, yet extraction creates both.
        Assert.Equal("world", IO.File.ReadAllText(Path.Combine(target, "t", "sub", "in", "b.txt")))
    End Sub

    <Fact>
    Public Sub PackDialogMakesAZipOfTheMarkedFilesInTheOppositePane()
        Dim folder As String = App.MakeFolder()
        IO.File.WriteAllText(Path.Combine(folder, "a.txt"), "hello")
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        IO.File.WriteAllText(Path.Combine(folder, "sub", "b.txt"), "world")
        Dim target As String = App.MakeFolder()
        App.Command("ChangeOppositeDirectory(""" & target & """)")
        App.Command("ChangeDirectory(""" & folder & """)")
        App.Command("SelectAll")
        ' Runs on the program's thread for the modal pack dialog; pressing OK is what closes it,
        ' which Command requires, and the name "packed" comes out as packed.zip.
        App.Command("PackDialog", Sub(form)
                                      form.Controls.Find("txtFileName", True)(0).Text = "packed"
                                      CType(form.Controls.Find("rdoFormatZIP", True)(0), RadioButton).Checked = True
                                      CType(form.Controls.Find("btnOK", True)(0), Button).PerformClick()
                                  End Sub)
        Dim zip As String = Path.Combine(target, "packed.zip")
        Assert.Equal("world", IO.File.ReadAllText(PluginApp.VFS.Get(zip & "/sub/b.txt")))
        Assert.Equal(New String() {"sub", "a.txt"}, Names(PluginApp.VFS.GetFiles(zip)))
    End Sub

    <Fact>
    Public Sub PackMakesATarBz2AndTheFormatsSharpCompressCannotWriteFail()
        Dim folder As String = App.MakeFolder()
        IO.File.WriteAllText(Path.Combine(folder, "a.txt"), "hello")
        App.Command("ChangeDirectory(""" & folder & """)")
        ' Pack makes a plain tar; Compress with " -B9 " makes b.tar bzip2-compressed despite its
        ' name, which the first three bytes, the bzip2 signature, show.
        App.Script.Pack("TAR", Path.Combine(folder, "t.tar"), "a.txt")
        App.Script.Compress("TAR", Path.Combine(folder, "b.tar"), "a.txt", " -B9 ")
        Assert.Equal("hello", IO.File.ReadAllText(PluginApp.VFS.Get(Path.Combine(folder, "t.tar", "a.txt"))))
        Assert.Equal(New Byte() {&H42, &H5A, &H68}, IO.File.ReadAllBytes(Path.Combine(folder, "b.tar")).Take(3).ToArray())
        ' The listing works from the content, not from the .tar name.
        Assert.Equal(New String() {"a.txt"}, Names(PluginApp.VFS.GetFiles(Path.Combine(folder, "b.tar"))))

        App.Script.Pack("ZIP", Path.Combine(folder, "t.zip"), "a.txt")
        Assert.Equal(New String() {"a.txt"}, Names(PluginApp.VFS.GetFiles(Path.Combine(folder, "t.zip"))))
        ' Writing 7Z or LHA is expected to raise PluginException.
        Assert.Throws(Of PluginException)(Sub() App.Script.Pack("7Z", Path.Combine(folder, "t.7z"), "a.txt"))
        Assert.Throws(Of PluginException)(Sub() App.Script.Pack("LHA", Path.Combine(folder, "t.lzh"), "a.txt"))
        Dim arc As CommonArchive = PluginApp.VFS.CreateVirtualDirectory("ZIP")
        arc.Path = Path.Combine(folder, "p.zip")
        arc.Password = "secret"
        ' A password on a ZIP is expected to fail, and no partial p.zip may be left behind.
        Assert.Throws(Of PluginException)(Sub() arc.Compress(folder, New List(Of String) From {"a.txt"}))
        Assert.False(IO.File.Exists(Path.Combine(folder, "p.zip")))
    End Sub

    <Fact>
    Public Sub CopyMakeDirectoryRenameAndDeleteChangeAZip()
        Dim folder As String = App.MakeFolder()
        Dim zip As String = MakeZip(folder)
        IO.File.WriteAllText(Path.Combine(folder, "c.txt"), "copied")
        ' The target folder sub has no entry of its own, only the entry path of b.txt.
        PluginApp.VFS.Copy(Path.Combine(folder, "c.txt"), zip & "/sub/c.txt")
        PluginApp.VFS.CreateDirectory(zip & "/new")
        PluginApp.VFS.Rename(zip & "/a.txt", "z.txt")
        ' This removes the only entry under sub/in, so "in" disappears and sub lists just c.txt.
        PluginApp.VFS.Delete(zip & "/sub/in/b.txt")

        ' Sorted, since only the set of names is checked after the changes; the empty folder "new"
        ' made by CreateDirectory stays listed.
        Assert.Equal(New String() {"new", "sub", "z.txt"}, Names(PluginApp.VFS.GetFiles(zip)).OrderBy(Function(n) n).ToArray())
        Assert.Equal(New String() {"c.txt"}, Names(PluginApp.VFS.GetFiles(zip & "/sub")))
        Assert.Equal("copied", IO.File.ReadAllText(PluginApp.VFS.Get(zip & "/sub/c.txt")))
        ' The renamed entry still holds a.txt's content.
        Assert.Equal("hello", IO.File.ReadAllText(PluginApp.VFS.Get(zip & "/z.txt")))
    End Sub
End Class
