Namespace My
  ''' <summary>
  ''' ゴミ箱は Mono では完全に削除されるため、FileSystem は stubs のゴミ箱(RecycleBinFileSystem)です.
  ''' </summary>
  Partial Friend Class MyComputer
    Private _FileSystem As New Records.RecordsLib.RecycleBinFileSystem

    Public Shadows ReadOnly Property FileSystem() As Records.RecordsLib.RecycleBinFileSystem
      Get
        Return _FileSystem
      End Get
    End Property
  End Class
End Namespace
