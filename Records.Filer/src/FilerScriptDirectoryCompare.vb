''' <summary>
''' Compares the current panel's directory with the opposite panel's directory and fills the current
''' panel with the differences as a find result. Main resets the four counters, adds a parent entry,
''' then hands both paths to DirectoryCompare. DirectoryCompare merge-walks the two name-sorted
''' listings and recurses into subdirectories when Dir is set. Every reported entry goes through
''' AddItem, which builds its information text relative to CurrentPath and pushes it to the panel at
''' once. The options decide only which entries are shown, while the counters tally every entry
''' seen, including ones that are not shown.
''' </summary>
Public Class FilerScriptDirectoryCompare
    Inherits FilerThread

    ''' <summary>
    ''' Counters shared by every level of the recursive walk and reset at the start of Main. They
    ''' count same-name files equal in both date and size, other same-name pairs, source-only
    ''' entries and destination-only entries.
    ''' </summary>
    Private _Equals As Integer
    Private _NotEquals As Integer
    Private _Adds As Integer
    Private _Deletes As Integer
    ''' <summary>
    ''' Filters applied to same-name file pairs; with both at None, every such pair is listed.
    ''' </summary>
    Private _DateOption As CompareOption
    Private _SizeOption As CompareOption
    ''' <summary>
    ''' When set, directories are walked recursively, including directories present on only one
    ''' side.
    ''' </summary>
    Private _Dir As Boolean
    ''' <summary>
    ''' _Exist lists source-only entries and _NotExist lists destination-only ones; both kinds are
    ''' counted either way.
    ''' </summary>
    Private _Exist As Boolean
    Private _NotExist As Boolean


    Public Property DateOption() As CompareOption
        Get
            Return _DateOption
        End Get
        Set(ByVal Value As CompareOption)
            _DateOption = Value
        End Set
    End Property

    Public Property SizeOption() As CompareOption
        Get
            Return _SizeOption
        End Get
        Set(ByVal Value As CompareOption)
            _SizeOption = Value
        End Set
    End Property

    Public Property Dir() As Boolean
        Get
            Return _Dir
        End Get
        Set(ByVal Value As Boolean)
            _Dir = Value
        End Set
    End Property

    Public Property [Exist]() As Boolean
        Get
            Return _Exist
        End Get
        Set(ByVal Value As Boolean)
            _Exist = Value
        End Set
    End Property

    Public Property NotExist() As Boolean
        Get
            Return _NotExist
        End Get
        Set(ByVal Value As Boolean)
            _NotExist = Value
        End Set
    End Property


    Public Sub New(ByVal filer As Filer)
        MyBase.New(filer)
        Me.Text = "ディレクトリ比較"
    End Sub


    Protected Overrides Function Main() As FilerThreadReturns
        Dim res As FilerThreadReturns = FilerThreadReturns.Success
        Dim item As RecordsLib.FileItem
        Me.Description = String.Format("ディレクトリ比較:{0}", Current.Path)
        Me._Equals = 0
        Me._NotEquals = 0
        Me._Adds = 0
        Me._Deletes = 0
        item = New RecordsLib.FileItem()
        ' The parent entry goes in first, so the result list starts with an entry pointing back to
        ' CurrentPath.
        item.IsParent = True
        item.IsDirectory = True
        item.Length = -1
        item.FullName = Me.CurrentPath
        item.FileName = ".."
        Me.Current.AddCustomItem(item)
        Me.Current.FindReusltUpdate()
        ' The whole walk runs here on this thread. The summary below is skipped when the walk
        ' ended because the panel stopped being a find result.
        Me.DirectoryCompare(Me.CurrentPath, Me.OppositePath)
        If (Me.Current.IsFindResult) Then
            Me.Log.Info(Me.GetMessage("CompareResult", Me._Equals, Me._NotEquals, Me._Adds, Me._Deletes).Text)
        End If
        Me.Reload()
        Return res
    End Function

    ''' <summary>
    ''' Merge-walks the entries of srcpath and dstpath in one pass, advancing srci, dsti or both
    ''' each round, so each entry is visited once. An empty path yields an empty list, and that is
    ''' how a directory present on only one side is walked: all its entries fall into the
    ''' source-only or destination-only branch. Example: with source A, C and destination B, C, A is
    ''' an add (A sorts before B), B is a delete (C sorts after B), then C and C are compared.
    ''' </summary>
    Private Sub DirectoryCompare(ByVal srcpath As String, ByVal dstpath As String)
        Dim src As New RecordsLib.FileItemCollection
        Dim dst As New RecordsLib.FileItemCollection
        Dim srci As Integer
        Dim dsti As Integer
        Dim srcd As RecordsLib.FileItem = Nothing
        Dim dstd As RecordsLib.FileItem = Nothing
        Dim srcn As String
        Dim dstn As String

        srci = 0
        dsti = 0
        If srcpath.Length > 0 Then
            src = Common.MyVFS.GetFiles(srcpath, "*", False)
        End If
        If dstpath.Length > 0 Then
            dst = Common.MyVFS.GetFiles(dstpath, "*", False)
        End If
        ' The merge relies on both lists being in the order String.Compare gives for the
        ' upper-cased names. Names are matched upper-cased, so a difference in case alone still
        ' pairs two entries.
        src.Sort(RecordsLib.FileItemsSortType.NameExt, False)
        dst.Sort(RecordsLib.FileItemsSortType.NameExt, False)
        While True
            srcn = ""
            dstn = ""
            ' Checked each round, so the walk and every recursive level stop once the panel is no
            ' longer a find result.
            If Not Me.Current.IsFindResult Then
                Exit While
            End If
            If srci < src.Count Then
                srcd = src.Item(srci)
                srcn = srcd.FileName.ToUpper
            Else
                srcd = Nothing
            End If
            If dsti < dst.Count Then
                dstd = dst.Item(dsti)
                dstn = dstd.FileName.ToUpper
            Else
                dstd = Nothing
            End If
            ' Both lists exhausted ends this level.
            If srcd Is Nothing And dstd Is Nothing Then
                Exit While
            End If
            If Not srcd Is Nothing And Not dstd Is Nothing Then
                ' Same name and same kind: directories recurse, and files are compared by date and
                ' size.
                If srcn = dstn And srcd.IsDirectory = dstd.IsDirectory Then
                    If srcd.IsDirectory Then
                        If _Dir Then
                            DirectoryCompare(srcd.FullName, dstd.FullName)
                        End If
                    Else
                        Dim diffaf As Boolean = False
                        Dim datestr As String = ""
                        Dim sizestr As String = ""
                        ' With no filter, every same-name file is listed. Otherwise a file is
                        ' listed when either filter's condition holds, and each filter that holds
                        ' adds its own label.
                        If _DateOption = CompareOption.None And _SizeOption = CompareOption.None Then
                            diffaf = True
                        End If
                        Select Case _DateOption
                            Case CompareOption.Equals
                                If srcd.LastWriteTime = dstd.LastWriteTime Then
                                    diffaf = True
                                    datestr = "日付一致"
                                End If
                            Case CompareOption.NotEquals
                                If Not srcd.LastWriteTime = dstd.LastWriteTime Then
                                    diffaf = True
                                    If srcd.LastWriteTime > dstd.LastWriteTime Then
                                        datestr = "新しい"
                                    Else
                                        datestr = "古い"
                                    End If
                                End If
                            ' Less selects files whose source is newer and Greater those whose
                            ' source is older, giving them the same labels NotEquals gives.
                            Case CompareOption.Less
                                If srcd.LastWriteTime > dstd.LastWriteTime Then
                                    diffaf = True
                                    datestr = "新しい"
                                End If
                            Case CompareOption.Greater
                                If srcd.LastWriteTime < dstd.LastWriteTime Then
                                    diffaf = True
                                    datestr = "古い"
                                End If
                        End Select
                        Select Case _SizeOption
                            Case CompareOption.Equals
                                If srcd.Length = dstd.Length Then
                                    diffaf = True
                                    sizestr = "サイズ一致"
                                End If
                            Case CompareOption.NotEquals
                                If srcd.Length <> dstd.Length Then
                                    diffaf = True
                                    If srcd.Length < dstd.Length Then
                                        sizestr = "小さい"
                                    Else
                                        sizestr = "大きい"
                                    End If
                                End If
                            ' As with dates, Less and Greater test for a smaller or larger source
                            ' and reuse the NotEquals labels.
                            Case CompareOption.Less
                                If srcd.Length < dstd.Length Then
                                    diffaf = True
                                    sizestr = "小さい"
                                End If
                            Case CompareOption.Greater
                                If srcd.Length > dstd.Length Then
                                    diffaf = True
                                    sizestr = "大きい"
                                End If
                        End Select
                        ' The tally ignores the options: a pair counts as equal only when both
                        ' date and size match, so a pair listed by the date filter can still count
                        ' as not equal.
                        If srcd.LastWriteTime = dstd.LastWriteTime And srcd.Length = dstd.Length Then
                            _Equals += 1
                        Else
                            _NotEquals += 1
                        End If
                        If diffaf Then
                            ' Two labels are joined with a comma into one text, to which AddItem
                            ' then adds the directory part.
                            If datestr.Length > 0 And sizestr.Length > 0 Then
                                datestr &= ","
                            End If
                            AddItem(srcd, datestr & sizestr)
                        End If
                    End If
                    srci += 1
                    dsti += 1
                Else
                    ' Same name, but one side is a file and the other a directory. The pair is
                    ' listed and counted as not equal, and each directory side is walked alone, so
                    ' its contents count as adds or deletes.
                    If srcn = dstn Then
                        srci += 1
                        dsti += 1
                        AddItem(srcd, "ディレクトリ属性不一致")
                        _NotEquals += 1
                        If _Dir And srcd.IsDirectory Then
                            DirectoryCompare(srcd.FullName, "")
                        End If
                        If _Dir And dstd.IsDirectory Then
                            DirectoryCompare("", dstd.FullName)
                        End If
                    ElseIf String.Compare(srcn, dstn) < 0 Then
                        If _Exist Then
                            AddItem(srcd, "追加")
                        End If
                        srci += 1
                        _Adds += 1
                        If _Dir And srcd.IsDirectory Then
                            DirectoryCompare(srcd.FullName, "")
                        End If
                    Else
                        If _NotExist Then
                            ' Destination-only entries are shown with their full directory, since
                            ' they do not lie under CurrentPath.
                            AddItem(dstd, "削除", True)
                        End If
                        dsti += 1
                        _Deletes += 1
                        If _Dir And dstd.IsDirectory Then
                            DirectoryCompare("", dstd.FullName)
                        End If
                    End If
                End If
            ElseIf Not srcd Is Nothing Then
                If _Exist Then
                    AddItem(srcd, "追加")
                End If
                srci += 1
                _Adds += 1
                If _Dir And srcd.IsDirectory Then
                    DirectoryCompare(srcd.FullName, "")
                End If
            ElseIf Not dstd Is Nothing Then
                If _NotExist Then
                    AddItem(dstd, "削除", True)
                End If
                dsti += 1
                _Deletes += 1
                If _Dir And dstd.IsDirectory Then
                    DirectoryCompare("", dstd.FullName)
                End If
            End If
            Sleep(0)
        End While
    End Sub

    ''' <summary>
    ''' Sets the item's information text and appends the item to the current panel's results at
    ''' once, so entries appear as the walk finds them. With fullpath false, an item directly in
    ''' CurrentPath gets only the description, and a deeper one gets the description, a colon and
    ''' the relative directory. With fullpath true, the whole directory name follows instead.
    ''' Example: description x with CurrentPath C:\a and directory C:\a\b gives x:b.
    ''' </summary>
    Private Sub AddItem(ByVal item As RecordsLib.FileItem, Optional ByVal description As String = "", Optional ByVal fullpath As Boolean = False)
        Dim lastpos As Integer

        ' lastpos skips the separator after CurrentPath. Example: "C:\a" gives 5, so
        ' "C:\a\b\c" becomes "b\c". "C:\" gives 3 and "/" gives 1 because they already end
        ' in a separator.
        lastpos = Me.CurrentPath.Length
        If Not Me.CurrentPath.EndsWith("\") AndAlso Not Me.CurrentPath.EndsWith("/") Then
            lastpos += 1
        End If
        If Not fullpath Then
            If Not item.DirectoryName = Me.CurrentPath Then
                If description.Length > 0 Then
                    description &= ":"
                End If
                item.Infomation = description & item.DirectoryName.Substring(lastpos)
            Else
                item.Infomation = description
            End If
        Else
            If description.Length > 0 Then
                description &= ":"
            End If
            item.Infomation = description & item.DirectoryName
        End If
        Me.Current.AddCustomItem(item)
        Me.Current.FindReusltUpdate()
    End Sub
End Class
