''' <summary>
''' Walks a folder tree depth first and returns one item per Read call. It keeps a stack of
''' ReaderInfo levels: the deepest level is read until it runs out and is then popped, and each
''' subfolder returned pushes a new level, so a folder's contents come right after it and before its
''' later siblings. Each level built from a path ends with the folder's own item marked IsParent,
''' which follows that folder's contents.
''' </summary>
Public Class DirectoryReader

#Region "Members"
    Private _Level As Integer
    Private _ReaderInfos As List(Of ReaderInfo)
    Private _Path As String
    Private _Mask As String
    Private _SortType As FileItemsSortType
    Private _SortReverse As Boolean
#End Region

#Region "Properties"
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
            ' Stored uppercased because Read uppercases file names before the Like test, so
            ' matching ignores case.
            _Mask = Value.ToUpper
        End Set
    End Property

    Public Property SortType() As FileItemsSortType
        Get
            Return _SortType
        End Get
        Set(ByVal Value As FileItemsSortType)
            _SortType = Value
        End Set
    End Property
#End Region

#Region "Classes"

    Public Class ReaderInfo
        Private _Index As Integer
        Private _FileItems As FileItemCollection

        Public Property Index() As Integer
            Get
                Return _Index
            End Get
            Set(ByVal Value As Integer)
                _Index = Value
            End Set
        End Property
        Public Property FileItems() As FileItemCollection
            Get
                Return _FileItems
            End Get
            Set(ByVal Value As FileItemCollection)
                _FileItems = Value
            End Set
        End Property

        ''' <summary>
        ''' Loads one folder's listing through the VFS, sorts it, then appends the folder's own item
        ''' marked IsParent so that it comes after the sorted contents. When GetFiles returns
        ''' Nothing the level stays empty, and its Read returns Nothing at once.
        ''' </summary>
        Public Sub New(ByVal path As String, _
                       Optional ByVal mask As String = "*", _
                       Optional ByVal sort As FileItemsSortType = FileItemsSortType.None, _
                       Optional ByVal reverse As Boolean = False _
                       )
            Dim p As New PathValidator(path)
            Dim f As FileItem

            _Index = 0
            _FileItems = PluginApp.VFS.GetFiles(path, mask, False)

            If _FileItems Is Nothing Then Exit Sub
            If sort <> FileItemsSortType.None Then _FileItems.Sort(sort, reverse)

            f = PluginApp.VFS.GetFile(path)
            f.IsParent = True
            _FileItems.Add(f)
        End Sub

        ''' <summary>
        ''' Copies the given items in order; this level gets no sorting and no parent marker.
        ''' </summary>
        Public Sub New(ByVal items As FileItemCollection)
            Dim f As FileItem

            _Index = 0
            _FileItems = New FileItemCollection

            For Each f In items
                _FileItems.Add(f)
            Next
        End Sub

        ''' <summary>
        ''' Returns items in stored order, advancing _Index, and Nothing once past the end.
        ''' </summary>
        Public Function Read() As FileItem
            If (_FileItems IsNot Nothing) AndAlso (_Index < _FileItems.Count) Then
                Dim r As Integer = _Index
                _Index += 1
                Return _FileItems.Item(r)
            Else
                Return Nothing
            End If
        End Function
    End Class

#End Region

#Region "Constructors"
    Public Sub New(ByVal path As String, _
                   Optional ByVal mask As String = "*", _
                   Optional ByVal sorttype As FileItemsSortType = FileItemsSortType.None, _
                   Optional ByVal sortreverse As Boolean = False
                   )
        _Path = path
        _Mask = mask.ToUpper
        _SortType = sorttype
        _SortReverse = sortreverse
        _ReaderInfos = New List(Of ReaderInfo)
        ' The top level gets the sort type and the reverse flag, as subfolders do.
        _ReaderInfos.Add(New ReaderInfo(path, mask, _SortType, _SortReverse))
    End Sub

    Public Sub New(ByVal items As FileItemCollection, _
                   Optional ByVal sorttype As FileItemsSortType = FileItemsSortType.None, _
                   Optional ByVal sortreverse As Boolean = False _
                  )
        _Path = ""
        _Mask = "*"
        _SortType = sorttype
        _SortReverse = sortreverse
        _ReaderInfos = New List(Of ReaderInfo)
        ' The given items form the root level, so the sort settings affect only the subfolders
        ' opened from them.
        _ReaderInfos.Add(New ReaderInfo(items))
    End Sub
#End Region

    Public Function Read() As FileItem
        Dim index As Integer
        Dim i As ReaderInfo
        Dim f As FileItem

        Do
            ' Reads from the deepest open level, the last one in the list.
            index = _ReaderInfos.Count - 1
            i = _ReaderInfos.Item(index)
            f = i.Read()

            If f Is Nothing Then
                ' The root level is never removed, so once it is exhausted every later Read also
                ' returns Nothing.
                If index = 0 Then
                    Return Nothing
                Else
                    _ReaderInfos.RemoveAt(index)
                End If
            Else
                ' A subfolder pushes a new level before it is returned, so the next Read lists its
                ' contents; a parent marker is not pushed again.
                If f.IsDirectory And Not f.IsParent Then
                    Dim r As New ReaderInfo(f.FullName, _Mask, _SortType, _SortReverse)
                    _ReaderInfos.Add(r)
                End If

                If Not f.IsDirectory Then
                    ' The mask filters only files, and folders, parent markers included, are
                    ' returned whatever their name. A file that fails the mask is skipped and the
                    ' loop moves on.
                    If f.FileName.ToUpper Like _Mask Then Return f
                Else
                    Return f
                End If
            End If
        Loop
    End Function

End Class
