' Mirrors each selected item into the opposite pane's folder, so that the destination ends up
' matching the source. Main builds a destination path for each item and passes it to MirroringSub.
' MirroringSub copies a file, or hands a directory to DirectoryMirror, which walks both sides and
' calls back into MirroringSub for each child, recursing through the tree. The four counters are
' shared across the whole run and are logged as one result line at the end. Me.Sleep(0) is called
' after each item so that the inherited suspend and stop controls can take effect mid-job.
Imports System.IO
Imports Records.RecordsLib

Public Class FilerScriptMirroring
    Inherits FilerThread

    ''' <summary>
    ''' Run totals for the result line. _copyct counts copied files and created directories, _skipct
    ''' counts skipped files and already existing directories, _delct counts destination entries
    ''' removed, and _errct counts failed copies.
    ''' </summary>
    Private _copyct As Integer = 0
    Private _skipct As Integer = 0
    Private _delct As Integer = 0
    Private _errct As Integer = 0

    ''' <summary>
    ''' Decides what MirroringSub does when the destination file already exists. The constructors
    ''' set it to None, which skips such files.
    ''' </summary>
    Private _CopyOption As CopyOption
    Public Property CopyOption() As CopyOption
        Get
            Return _CopyOption
        End Get
        Set(ByVal Value As CopyOption)
            _CopyOption = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, destination entries with no counterpart in the source are left in place instead
    ''' of being deleted.
    ''' </summary>
    Private _NonDelete As Boolean
    Public Property NonDelete() As Boolean
        Get
            Return _NonDelete
        End Get
        Set(ByVal Value As Boolean)
            _NonDelete = Value
        End Set
    End Property

    ''' <summary>
    ''' Pane-driven constructor. It refuses to start with an empty selection, or when the opposite
    ''' pane holds a find result rather than a real folder, by throwing PluginException before any
    ''' work is done.
    ''' </summary>
    Public Sub New(ByVal filer As Filer)
        MyBase.New(filer)
        Text = "ミラーリング"
        If filer.Current.SelectedItems.Count = 0 Then Throw New PluginException(MyBase.GetMessage("NotSelectedError"))
        If Opposite.IsFindResult = True Then Throw New PluginException(MyBase.GetMessage("OppositeIsFindResult"))
        _copyct = 0
        _skipct = 0
        _errct = 0
        _CopyOption = Records.Filer.CopyOption.None
        _NonDelete = False
    End Sub

    ''' <summary>
    ''' Command-mode constructor, which mirrors one explicit source path into dstpath. It skips the
    ''' selection and find-result checks, because the base constructor builds Items from srcpath.
    ''' </summary>
    Public Sub New(ByVal filer As Filer, ByVal srcpath As String, ByVal dstpath As String)
        MyBase.New(filer, srcpath, dstpath)
        Text = "ミラーリング"
        _copyct = 0
        _skipct = 0
        _errct = 0
        _CopyOption = Records.Filer.CopyOption.None
        _NonDelete = False
    End Sub

    Protected Overrides Function Main() As FilerThreadReturns
        Dim rtn As FilerThreadReturns
        Dim m_desc As String = ""
        rtn = FilerThreadReturns.Success

        ' The description shows the first item's short path, plus a "他" suffix when more items
        ' follow, for example "C:\a他 -> D:\b".
        m_desc = Common.GetShortPath(Items.Item(0).FullName)
        If Items.Count > 1 Then m_desc = m_desc + "他"
        Description = String.Format("{0} -> {1}", m_desc, OppositePath)

        For Each item As FileItem In Items
            Dim srcpath As String = item.FullName
            ' Each top-level item lands directly under the opposite folder with the same name.
            Dim dstpath As String = Common.AddSep(OppositePath) + item.FileName
            MirroringSub(srcpath, dstpath)
            Me.Sleep(0)
        Next
        ' The same result line is logged as Info when every copy succeeded and as Error when any
        ' copy failed.
        If _errct = 0 Then
            Log.Info(GetMessage("MirrorResult", _copyct, _skipct, _delct, _errct).Text)
        Else
            Log.Error(GetMessage("MirrorResult", _copyct, _skipct, _delct, _errct).Text)
        End If
        Reload()
        ' rtn is never changed, so Main reports Success even when _errct is nonzero; failures show
        ' only in the logged counts.
        Return rtn
    End Function

    ''' <summary>
    ''' Makes dstpath match srcpath one level deep, then recurses into matching subdirectories
    ''' through MirroringSub.
    ''' </summary>
    Private Sub DirectoryMirror(ByVal srcpath As String, ByVal dstpath As String)
        Dim dstitems As FileItemCollection
        Dim srcitems As FileItemCollection
        ' A created directory counts as a copy, and an existing one counts as a skip.
        If MyVFS.ExistsDirectory(dstpath) = False Then
            If LogSuccess = True Then Log.Print(GetMessage("CreateDirectory", Path.GetFileName(srcpath)).Text)
            _copyct += 1
            MyVFS.CreateDirectory(dstpath)
        Else
            If LogSuccess = True Then Log.Print(GetMessage("AllReadyExists", Path.GetFileName(srcpath)).Text)
            _skipct += 1
        End If
        srcitems = MyVFS.GetFiles(srcpath, "*", False)
        dstitems = MyVFS.GetFiles(dstpath, "*", False)

        Dim srcitem As FileItem = Nothing
        Dim dstitem As FileItem = Nothing

        Dim srcidx As Integer = 0
        Dim dstidx As Integer = 0

        ' Both lists are sorted by name so the loop below can merge them in a single pass. The
        ' merge only works if this order agrees with the case-insensitive String.Compare used
        ' there.
        If srcitems.Count > 0 Then
            srcitems.Sort(FileItemsSortType.FileNameSort)
            srcitem = srcitems.Item(srcidx)
        End If
        If dstitems.Count > 0 Then
            dstitems.Sort(FileItemsSortType.FileNameSort)
            dstitem = dstitems.Item(dstidx)
        End If

        Dim next_src As Boolean
        Dim next_dst As Boolean
        ' Sorted merge. For example, with src [a, c] and dst [b, c]: a<b copies a; then c>b
        ' deletes b; then c=c mirrors c; then both sides are exhausted and the loop exits.
        Do
            next_src = False
            next_dst = False
            ' The destination list is exhausted, so every remaining source entry is new.
            If srcitem IsNot Nothing And dstitem Is Nothing Then
                MirroringSub(srcitem.FullName, Common.AddSep(dstpath) + srcitem.FileName)
                next_src = True
            ElseIf srcitem IsNot Nothing And dstitem IsNot Nothing Then
                ' Names are compared ignoring case, so "File.txt" and "file.TXT" pair up as the
                ' same entry.
                If String.Compare(srcitem.FileName, dstitem.FileName, True) < 0 Then
                    MirroringSub(srcitem.FullName, Common.AddSep(dstpath) + srcitem.FileName)
                    next_src = True
                ElseIf String.Compare(srcitem.FileName, dstitem.FileName, True) = 0 Then
                    ' A file facing a directory of the same name is logged and not copied. Both
                    ' sides advance, and _errct is not incremented.
                    If srcitem.IsDirectory = dstitem.IsDirectory Then
                        MirroringSub(srcitem.FullName, Common.AddSep(dstpath) + srcitem.FileName)
                    Else
                        If LogError = True Then Log.Error(GetMessage("UnMatchAttributeError", "コピー", srcitem.FileName).Text)
                    End If
                    next_src = True
                    next_dst = True
                Else
                    ' The destination name sorts before the current source name, so it has no
                    ' source counterpart. Files are deleted singly, and directories are deleted
                    ' with their contents.
                    If NonDelete = False Then
                        If dstitem.IsDirectory = False Then
                            If LogSuccess = True Then Log.Print(GetMessage("Delete", dstitem.FileName).Text)
                            MyVFS.Delete(dstitem.FullName)
                        Else
                            If LogSuccess = True Then Log.Print(GetMessage("DeleteDirectory", dstitem.FileName).Text)
                            MyVFS.DeleteAll(dstitem.FullName)
                        End If
                        _delct += 1
                    End If
                    next_dst = True
                End If
            ElseIf srcitem Is Nothing And dstitem IsNot Nothing Then
                If NonDelete = False Then
                    If dstitem.IsDirectory = False Then
                        If LogSuccess = True Then Log.Print(GetMessage("Delete", dstitem.FileName).Text)
                        MyVFS.Delete(dstitem.FullName)
                    Else
                        If LogSuccess = True Then Log.Print(GetMessage("DeleteDirectory", dstitem.FileName).Text)
                        MyVFS.DeleteAll(dstitem.FullName)
                    End If
                    _delct += 1
                End If
                next_dst = True
            Else
                Exit Do
            End If
            ' Each side advances only when its current entry was consumed; running past the end
            ' sets the entry to Nothing, which drives the branch choice above.
            If next_src = True Then
                srcidx += 1
                If srcidx < srcitems.Count Then
                    srcitem = srcitems.Item(srcidx)
                Else
                    srcitem = Nothing
                End If
            End If
            If next_dst = True Then
                dstidx += 1
                If dstidx < dstitems.Count Then
                    dstitem = dstitems.Item(dstidx)
                Else
                    dstitem = Nothing
                End If
            End If
            Me.Sleep(0)
        Loop
    End Sub

    ''' <summary>
    ''' Mirrors one entry. A directory recurses through DirectoryMirror, and a file is copied or
    ''' skipped according to CopyOption and whether the destination exists.
    ''' </summary>
    Private Sub MirroringSub(ByVal srcpath As String, ByVal dstpath As String)
        Dim copyflg As Boolean = False
        Dim dstitem As FileItem
        Dim srcitem As FileItem = MyVFS.GetFile(srcpath)
        dstitem = MyVFS.GetFile(dstpath)
        If srcitem.IsDirectory = True Then
            DirectoryMirror(srcitem.FullName, dstpath)
            ' Attributes and dates are applied after the recursion, once the directory's contents
            ' are in place, and only when the matching config switches are on.
            If MyConfig("FileOperation/CopyAttribute").Value = True Then
                MyVFS.SetAttribute(dstpath, srcitem.Attribute)
            End If
            If MyConfig("FileOperation/CopyDate").Value = True Then
                MyVFS.SetLastWriteTime(dstpath, srcitem.LastWriteTime)
                MyVFS.SetCreateTime(dstpath, srcitem.CreateTime)
            End If
        Else
            If dstitem IsNot Nothing Then
                ' Newest copies only when the source is later. OverWirte always copies. OverWrite2
                ' always copies after clearing protective attributes. Any other option, including
                ' None, skips.
                Select Case CopyOption
                    Case Records.Filer.CopyOption.Newest
                        ' For example, a source written at 10:05 over a destination from 10:00
                        ' compares greater than zero and is copied; equal times are skipped.
                        If MyVFS.CompareFileTime(srcitem.LastWriteTime, dstitem.LastWriteTime) > 0 Then
                            copyflg = True
                        End If
                    Case Records.Filer.CopyOption.OverWirte
                        copyflg = True
                    Case Records.Filer.CopyOption.OverWrite2
                        copyflg = True
                        ' Any of ReadOnly, System or Hidden on the destination resets its
                        ' attributes to Normal before the overwrite.
                        If dstitem.IsReadonly = True Or dstitem.IsSystem = True Or dstitem.IsHidden = True Then
                            MyVFS.SetAttribute(dstitem.FullName, FileItemAttribute.Normal)
                        End If
                    Case Else
                        'nop
                End Select
            Else
                ' A missing destination is always copied, whatever CopyOption is.
                copyflg = True
            End If

            ' Only the copy itself is guarded. A failure is logged with the exception message and
            ' counted in _errct, and the loop continues with the next entry.
            Try
                If copyflg = True Then
                    If LogSuccess = True Then Log.Print(GetMessage("Copy", srcitem.FileName).Text)
                    MyVFS.Copy(srcpath, dstpath)
                    _copyct += 1
                Else
                    If LogSkip = True Then Log.Warning(GetMessage("Skip", srcitem.FileName).Text)
                    _skipct += 1
                End If
            Catch ex As Exception
                If LogError = True Then Log.Error(GetMessage("CopyFailure", srcitem.FileName, ex.Message).Text)
                _errct += 1
            End Try
        End If
    End Sub
End Class
