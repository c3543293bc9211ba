''' <summary>
''' Holds a path and file name pair as one history entry; both values are stored as given and can be
''' changed afterwards.
''' </summary>
Public Class LocalHistoryItem
    Public Sub New(ByVal path As String, ByVal filename As String)
        _Path = path
        _FileName = filename
    End Sub

    Private _Path As String
    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal Value As String)
            _Path = Value
        End Set
    End Property

    Private _FileName As String
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal Value As String)
            _FileName = Value
        End Set
    End Property
End Class
