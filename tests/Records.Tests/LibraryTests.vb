Imports Records.RecordsLib

Public Class LibraryTests
    ''' <summary>
    ''' Each call makes a new folder under the system temp path, named with a fresh GUID, so tests
    ''' never share files.
    ''' </summary>
    Private Shared Function MakeFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "RecordsTest" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub GetFilesListsAFolderSortedByNameAndBySize()
        App.Start()
        Dim folder As String = MakeFolder()
        File.WriteAllText(Path.Combine(folder, "b.txt"), "12345")
        File.WriteAllText(Path.Combine(folder, "A.txt"), "1234567890")
        File.WriteAllText(Path.Combine(folder, "c.txt"), "1")
        Directory.CreateDirectory(Path.Combine(folder, "sub"))

        Dim files As FileItemCollection = PluginApp.VFS.GetFiles(folder)
        Assert.NotNull(files)
        ' By name the folder "sub" comes first and files ignore case, so "A.txt" sorts ahead of
        ' "b.txt".
        files.Sort(FileItemsSortType.FileName)
        Assert.Equal(New String() {"sub", "A.txt", "b.txt", "c.txt"}, files.ConvertAll(Function(f) f.FileName).ToArray())
        Assert.Equal(Path.Combine(folder, "b.txt"), files(2).FullName)
        Assert.Equal(5, files(2).Length)
        Assert.True(files(0).IsDirectory)

        ' By length the folder still leads, then c.txt (1 byte), b.txt (5) and A.txt (10).
        files.Sort(FileItemsSortType.Length)
        Assert.Equal(New String() {"sub", "c.txt", "b.txt", "A.txt"}, files.ConvertAll(Function(f) f.FileName).ToArray())
    End Sub
End Class
