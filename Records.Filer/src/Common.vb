' Lists a directory's files on a worker thread and signals completion through an event; it also
' defines the columns of a file list. Start stops any running listing, then launches a worker that
' fills Items and raises CompleateRead. FileListColumns tracks whether an icon column was added.
Imports System.IO
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Class BackgroundDirectoryReader
  Event CompleateRead()
  Dim _Th As System.Threading.Thread = Nothing
  Dim _Path As String
  Dim _Mask As String
  Dim _Busy As Boolean

  Dim _Items As RecordsLib.FileItemCollection = Nothing

#Region "´ð¥Îª«ªp"
  Public Property Path() As String
    Get
      Return _Path
    End Get
    Set(ByVal Value As String)
      _Path = Value
    End Set
  End Property

  Public Property Mask() As String
    Get
      Return _Mask
    End Get
    Set(ByVal Value As String)
      _Mask = Value
    End Set
  End Property

  Public Property Busy() As Boolean
    Get
      Return _Busy
    End Get
    Set(ByVal Value As Boolean)
      _Busy = Value
    End Set
  End Property

  Public Property Items() As RecordsLib.FileItemCollection
    Get
      Return _Items
    End Get
    Set(ByVal Value As RecordsLib.FileItemCollection)
      _Items = Value
    End Set
  End Property
#End Region

#Region "¥ð¥Î¹Ï¼Æ"
  Public Sub Start(ByVal path As String, Optional ByVal mask As String = "*")
    ' Stopping the earlier worker first keeps two listings from writing Items at once.
    Abort()
    _Path = path
    _Mask = mask
    _Busy = True
    _Items = Nothing
    _Th = New Thread(AddressOf Main)
    _Th.Start()
  End Sub

  Public Sub Abort()
    If _Th IsNot Nothing AndAlso _Th.IsAlive Then
      ' Join waits for the aborted worker's Finally block to run before these fields are reset.
      _Th.Abort()
      _Th.Join()
    End If
    _Busy = False
    _Items = Nothing
    _Th = Nothing
  End Sub

  Private Sub Main()
    Try
      _Items = Common.MyVFS.GetFiles(Path, Mask, True)
      ' Handlers run on this worker thread and must read Items before returning, because the
      ' Finally block then clears it; forms need to marshal to their UI thread.
      RaiseEvent CompleateRead()
    Finally
      _Items = Nothing
      _Busy = False
    End Try
  End Sub
#End Region

#Region "«Øºc¤¸"
  Public Sub New()
    _Th = Nothing
    _Items = Nothing
  End Sub
#End Region
End Class

Public Class FileListColumns
  Inherits List(Of FileListColumn)

  Dim _HasIcon As Boolean = False

#Region "´ð¥Îª«ªp"
  Public Property HasIcon() As Boolean
    Get
      Return _HasIcon
    End Get
    Set(ByVal Value As Boolean)
      _HasIcon = Value
    End Set
  End Property
#End Region

#Region "´ð¥Î¹Ï¼Æ"
  ''' <summary>
  ''' HasIcon changes only here and in Clear, so adding through a List(Of FileListColumn) reference
  ''' leaves it unchanged.
  ''' </summary>
  Public Overloads Sub Add(ByVal item As FileListColumn)
    If item.Style = FileListColumnStyle.Icon Then
      _HasIcon = True
    End If
    MyBase.Add(item)
  End Sub

  Public Overloads Sub Clear()
    MyBase.Clear()
    _HasIcon = False
  End Sub
#End Region
End Class

Public Class FileListColumn
  Implements ICloneable

#Region "¥i¨£©Ê¶°¦ì"
  Public Property Align As HorizontalAlignment = HorizontalAlignment.Left
  Public Property Style As FileListColumnStyle = FileListColumnStyle.FileName
  Public Property Left As Integer = 0
  Public Property Width As Integer = 64
  Public Property Text As String = ""
  Public Property Index As Integer = 0
#End Region

#Region "´ð¥Î¹Ï¼Æ"
  ''' <summary>
  ''' The copy is shallow, but every property is a value type or an immutable String, so nothing
  ''' mutable is shared.
  ''' </summary>
  Public Function Clone() As Object Implements System.ICloneable.Clone
    Return Me.MemberwiseClone
  End Function
#End Region
End Class
