' Stand-in for the Windows recycle bin behind My.Computer.FileSystem.DeleteFile/DeleteDirectory
' with RecycleOption.SendToRecycleBin, which Mono's Visual Basic runtime deletes for good. The
' Filer's My.Computer.FileSystem (002 My/MyComputer.vb) is this class: an item sent to the
' recycle bin moves to the user's freedesktop trash ($XDG_DATA_HOME/Trash, else
' ~/.local/share/Trash) as files/<name> with info/<name>.trashinfo, where the desktop's trash
' can restore it from.
Imports System.IO

Public Class RecycleBinFileSystem
    Public Sub DeleteFile(ByVal file As String, ByVal showUI As FileIO.UIOption, ByVal recycle As FileIO.RecycleOption)
        If recycle = FileIO.RecycleOption.SendToRecycleBin Then MoveToTrash(file, False) Else FileIO.FileSystem.DeleteFile(file, showUI, recycle)
    End Sub

    Public Sub DeleteDirectory(ByVal directory As String, ByVal showUI As FileIO.UIOption, ByVal recycle As FileIO.RecycleOption)
        If recycle = FileIO.RecycleOption.SendToRecycleBin Then MoveToTrash(directory, True) Else FileIO.FileSystem.DeleteDirectory(directory, showUI, recycle)
    End Sub

    Private Shared Sub MoveToTrash(ByVal item As String, ByVal isDirectory As Boolean)
        Dim full As String = Path.GetFullPath(item).TrimEnd("/"c)
        If isDirectory AndAlso Not IO.Directory.Exists(full) Then Throw New DirectoryNotFoundException(full)
        If Not isDirectory AndAlso Not IO.File.Exists(full) Then Throw New FileNotFoundException(full)

        Dim data As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
        If String.IsNullOrEmpty(data) Then data = Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".local/share")
        Dim files As String = Path.Combine(data, "Trash/files")
        Dim info As String = Path.Combine(data, "Trash/info")
        IO.Directory.CreateDirectory(files)
        IO.Directory.CreateDirectory(info)

        ' A name already in the trash gets a number: a.txt, a.2.txt, a.3.txt ...
        Dim name As String = Path.GetFileName(full)
        Dim n As Integer = 1
        Do While IO.File.Exists(Path.Combine(info, name & ".trashinfo")) OrElse _
                 IO.File.Exists(Path.Combine(files, name)) OrElse IO.Directory.Exists(Path.Combine(files, name))
            n += 1
            name = Path.GetFileNameWithoutExtension(full) & "." & n & Path.GetExtension(full)
        Loop

        Dim infoFile As String = Path.Combine(info, name & ".trashinfo")
        Dim escaped As String = String.Join("/", Array.ConvertAll(full.Split("/"c), AddressOf Uri.EscapeDataString))
        IO.File.WriteAllText(infoFile, "[Trash Info]" & vbLf & "Path=" & escaped & vbLf & _
                             "DeletionDate=" & Now.ToString("s") & vbLf)
        Try
            If isDirectory Then
                FileIO.FileSystem.MoveDirectory(full, Path.Combine(files, name))
            Else
                FileIO.FileSystem.MoveFile(full, Path.Combine(files, name))
            End If
        Catch
            IO.File.Delete(infoFile)
            Throw
        End Try
    End Sub
End Class
