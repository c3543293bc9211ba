''' <summary>
''' Pairs a FileItem with the kind of image IconLoader should load for it: Type 0 fills SmallIcon
''' with an icon, Type 1 fills LargeIcon with a thumbnail.
''' </summary>
Public Class IconLoaderItem
    Public Sub New(ByVal item As RecordsLib.FileItem, ByVal type As Integer)
        _FileItem = item
        _Type = type
    End Sub
    Private _FileItem As RecordsLib.FileItem
    Public Property FileItem As RecordsLib.FileItem
        Get
            Return _FileItem
        End Get
        Set(ByVal value As RecordsLib.FileItem)
            _FileItem = value
        End Set
    End Property

    Private _Type As Integer
    Public Property Type As Integer
        Get
            Return _Type
        End Get
        Set(ByVal value As Integer)
            _Type = value
        End Set
    End Property
End Class
