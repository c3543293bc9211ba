' Runs three background file operations on the filer's items: changing attributes and timestamps,
' copying or moving into the opposite pane, and deleting. Each class derives from FilerThread. Its
' constructor rejects an unusable selection or target by throwing PluginException, or stops on a
' declined confirmation with PluginCancelException, before any work starts. Main then does the
' work and returns Success, Warning, Error or Cancel. Failures on single items are caught, logged
' and counted so the run continues, and a summary is logged at the end: as Info when nothing
' failed and as Error otherwise.
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.IO
Imports Records.RecordsLib

''' <summary>
''' Applies Attribute, CreateTime and LastWriteTime to each item read from Items. SubAttribute and
''' SubTime choose which of the two changes is made; with both off, items are only counted as
''' successes.
''' </summary>
Public Class FilerScriptAttribute
    Inherits FilerThread

    ''' <summary>
    ''' Count of items that went through without an exception; it feeds the summary message together
    ''' with _errct.
    ''' </summary>
    Dim _succt As Integer = 0
    Dim _errct As Integer = 0
    Dim _Attribute As FileItemAttribute
    Dim _CreateTime As Date
    Dim _LastWriteTime As Date
    Dim _SubAttribute As Boolean
    Dim _SubTime As Boolean

    Property Attribute() As FileItemAttribute
        Get
            Return _Attribute
        End Get
        Set(ByVal value As FileItemAttribute)
            _Attribute = value
        End Set
    End Property

    Property CreateTime() As Date
        Get
            Return _CreateTime
        End Get
        Set(ByVal value As Date)
            _CreateTime = value
        End Set
    End Property

    Property LastWriteTime() As Date
        Get
            Return _LastWriteTime
        End Get
        Set(ByVal value As Date)
            _LastWriteTime = value
        End Set
    End Property

    Property SubAttribute() As Boolean
        Get
            Return _SubAttribute
        End Get
        Set(ByVal value As Boolean)
            _SubAttribute = value
        End Set
    End Property

    Property SubTime() As Boolean
        Get
            Return _SubTime
        End Get
        Set(ByVal value As Boolean)
            _SubTime = value
        End Set
    End Property

    ''' <summary>
    ''' Throws before the thread runs when nothing is selected; unlike copy and delete, the
    ''' confirmation question is asked at the start of Main.
    ''' </summary>
    Sub New(ByVal filer As Filer)
        MyBase.New(filer)
        Text = "属性変更"

        If filer.Current.SelectedItems.Count = 0 Then Throw New PluginException(GetMessage("NotSelectedError"))
    End Sub

    Protected Overrides Function Main() As FilerThreadReturns
        Dim msg As String = ""
        Dim r As FilerThreadReturns = FilerThreadReturns.Success

        ' The description names only the first item's short path, with 他 appended when more than
        ' one item is selected.
        msg = GetShortPath(Items(0).FullName)
        If Items.Count > 1 Then msg = msg & "他"
        Description = String.Format("{0}", msg)

        ' Answering No returns Cancel before any item is touched.
        If PluginMessage.Show(GetMessage("ChangeAttributeQuestion", msg), MessageStyle.YesNo) = MessageResult.No Then
            Return FilerThreadReturns.Cancel
        End If

        Dim r2 As New RecordsLib.DirectoryReader(Items, RecordsLib.FileItemsSortType.None, False)

        Do While True
            Dim item As FileItem = r2.Read
            If item Is Nothing Then Exit Do

            Try
                If LogSuccess Then Log.Print("Attribute " & item.FileName)

                ' The attribute is set to Normal first so that timestamps can also be written on
                ' read-only items. The saved attribute is restored afterward unless SubAttribute
                ' is about to overwrite it anyway.
                If _SubTime Then
                    Dim bak As FileItemAttribute = item.Attribute
                    MyVFS.SetAttribute(item.FullName, FileItemAttribute.Normal)
                    MyVFS.SetLastWriteTime(item.FullName, _LastWriteTime)
                    MyVFS.SetCreateTime(item.FullName, _CreateTime)
                    If _SubAttribute = False Then MyVFS.SetAttribute(item.FullName, bak)
                End If

                If _SubAttribute Then MyVFS.SetAttribute(item.FullName, _Attribute)

                _succt = _succt + 1
            Catch ex As Exception
                ' A failure only downgrades the result to Warning, and the loop moves on to the
                ' next item.
                r = FilerThreadReturns.Warning
                If LogError Then Log.Error(GetMessage("AttributeFailure", item.FileName, ex.Message).Text)
                _errct = _errct + 1
            End Try

            Sleep(0)
        Loop

        If _errct = 0 Then
            Log.Info(GetMessage("AttributeResult", _succt, _errct).Text)
        Else
            Log.Error(GetMessage("AttributeResult", _succt, _errct).Text)
        End If

        Return r
    End Function

End Class

''' <summary>
''' Copies or moves items into the opposite pane's path, asking through frmCopyOption how to resolve
''' each clash with an existing destination file.
''' </summary>
Public Class FilerScriptCopy
    Inherits FilerThread

    Dim _copyct As Integer = 0
    Dim _skipct As Integer = 0
    Dim _errct As Integer = 0
    ''' <summary>
    ''' Run result shared by Main and Main2; Main2 sets Cancel when the conflict dialog is
    ''' cancelled, and Main checks it to stop both loops.
    ''' </summary>
    Dim _ret As FilerThreadReturns
    ''' <summary>
    ''' Conflict choice confirmed with All; while it is None, the next conflict opens the dialog
    ''' again.
    ''' </summary>
    Dim _co As CopyOption = CopyOption.None
    Dim _Move As Boolean
    Dim _DropFileNameEdit As Boolean

    Public Property Move() As Boolean
        Get
            Return _Move
        End Get
        Set(ByVal value As Boolean)
            _Move = value
        End Set
    End Property

    Public Property DropFileNameEdit() As Boolean
        Get
            Return _DropFileNameEdit
        End Get
        Set(ByVal value As Boolean)
            _DropFileNameEdit = value
        End Set
    End Property

    ''' <summary>
    ''' Works on the filer's current selection and opposite pane. When AskBeforeCopy or
    ''' AskBeforeMove is enabled and the user answers No, it throws PluginCancelException.
    ''' </summary>
    Sub New(ByVal filer As Filer, Optional ByVal move As Boolean = False)
        MyBase.New(filer)
        Me._Move = move
        Text = IIf(Me._Move, "移動", "コピー")

        If filer.Current.SelectedItems.Count = 0 Then Throw New PluginException(GetMessage("NotSelectedError"))
        ' A find-result list is refused as a destination.
        If Opposite.IsFindResult Then Throw New PluginException(GetMessage("OppositeIsFindResult"))

        If move = False Then
            If MyConfig("FileOperation/AskBeforeCopy").Value = True Then
                Dim msg = ""

                msg = GetShortPath(Items(0).FullName)
                If Items.Count > 1 Then msg = msg & "他"
                If PluginMessage.Show(GetMessage("CopyQuestion", msg), MessageStyle.YesNo, "コピー") = MessageResult.No Then
                    Throw New PluginCancelException()
                End If
            End If
        Else
            If MyConfig("FileOperation/AskBeforeMove").Value = True Then
                Dim msg = ""

                msg = GetShortPath(Items(0).FullName)
                If Items.Count > 1 Then msg = msg & "他"
                If PluginMessage.Show(GetMessage("MoveQuestion", msg), MessageStyle.YesNo, "移動") = MessageResult.No Then
                    Throw New PluginCancelException()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes an explicit destination list and item set instead of the selection. Opposite and
    ''' OppositePath are overwritten so that Main targets dst. The parameter items shadows the Items
    ''' property, so Me.Items is cleared and refilled one item at a time.
    ''' </summary>
    Sub New(ByVal filer As Filer, ByVal dst As FileListBox, ByVal items As FileItemCollection, Optional ByVal move As Boolean = False)
        MyBase.New(filer)
        Me.Move = move
        Text = IIf(Me._Move, "移動", "コピー")
        Me.Items.Clear()
        For Each i In items
            Me.Items.Add(i)
        Next
        Me.Opposite = dst
        Me.OppositePath = dst.Path
        If dst.IsFindResult Then Throw New PluginException(GetMessage("OppositeIsFindResult"))

        If move = False Then
            If MyConfig("FileOperation/AskBeforeCopy").Value = True Then
                Dim msg = ""

                msg = GetShortPath(items(0).FullName)
                If items.Count > 1 Then msg = msg & "他"
                If PluginMessage.Show(GetMessage("CopyQuestion", msg), MessageStyle.YesNo, "コピー") = MessageResult.No Then
                    Throw New PluginCancelException()
                End If
            End If
        Else
            If MyConfig("FileOperation/AskBeforeMove").Value = True Then
                Dim msg = ""

                msg = GetShortPath(items(0).FullName)
                If items.Count > 1 Then msg = msg & "他"
                If PluginMessage.Show(GetMessage("MoveQuestion", msg), MessageStyle.YesNo, "移動") = MessageResult.No Then
                    Throw New PluginCancelException()
                End If
            End If
        End If
    End Sub

    Protected Overrides Function Main() As FilerThreadReturns
        _ret = FilerThreadReturns.Success

        Dim msg = ""
        msg = GetShortPath(Items(0).FullName)
        If Items.Count > 1 Then msg = msg & "他"
        ' Description shows the first source, with 他 when there are more, followed by the
        ' destination path.
        Description = String.Format("{0} -> {1}", msg, OppositePath)

        For Each item In Items
            Dim srcval As New PathValidator(item.FullName)
            Dim dstval As New PathValidator(OppositePath)
            Dim dstitem As String = AddSep(OppositePath) & item.FileName

            ' A same-drive move whose target name is free is done below as a single rename. Any
            ' copy, cross-drive move or move onto an existing name goes item by item through Main2
            ' instead. In that path a move means moving each file and then deleting the emptied
            ' source directories.
            If _Move = False Or srcval.Drive <> dstval.Drive Or MyVFS.Exists(dstitem) Then
                Main2(item.DirectoryName, item)
                If item.IsDirectory Then
                    ' Main2 receives item.DirectoryName, the parent of the top item, so
                    ' destination paths keep the top directory's own name.
                    Dim r2 As New RecordsLib.DirectoryReader(item.FullName, "*", SortType, SortReverse)
                    If r2 IsNot Nothing Then
                        Do While True
                            Dim i2 As FileItem = r2.Read

                            If i2 Is Nothing Then Exit Do

                            Try
                                ' Entries flagged IsParent are not passed to Main2. For a copy,
                                ' the destination directory gets the source attribute and dates
                                ' when CopyAttribute or CopyDate is set. For a move, the source
                                ' directory is deleted.
                                If i2.IsParent = False Then
                                    Main2(item.DirectoryName, i2)
                                    ' Stops the walk when the conflict dialog was cancelled; the
                                    ' outer loop then stops on the same flag.
                                    If _ret = FilerThreadReturns.Cancel Then Exit Do
                                Else
                                    If _Move = False Then
                                        ' The relative part starts just after the top item's
                                        ' parent path. With parent C:\a and entry C:\a\b\c, the +1
                                        ' skips the separator, leaving b\c, which is appended to
                                        ' the opposite path.
                                        Dim dstsub As String = AddSep(OppositePath) & i2.FullName.Substring(ChompSep(item.DirectoryName).Length + 1)
                                        If MyConfig("FileOperation/CopyAttribute").Value = True Then MyVFS.SetAttribute(dstsub, i2.Attribute)
                                        If MyConfig("FileOperation/CopyDate").Value = True Then
                                            MyVFS.SetLastWriteTime(dstsub, i2.LastWriteTime)
                                            MyVFS.SetCreateTime(dstsub, i2.CreateTime)
                                        End If
                                    Else
                                        If LogSuccess Then Log.Print(GetMessage("DeleteDirectory", i2.FileName).Text)
                                        MyVFS.Delete(i2.FullName)
                                    End If
                                End If
                            Catch ex As Exception
                                If _Move = False Then
                                    If LogError Then Log.Error(GetMessage("CopyFailure", i2.FileName, ex.Message).Text)
                                Else
                                    If LogError Then Log.Error(GetMessage("MoveFailure", i2.FileName, ex.Message).Text)
                                End If

                                ' Failures inside the walk are logged and counted but leave _ret
                                ' as it was.
                                _errct = _errct + 1
                            End Try
                        Loop
                    End If
                End If
            Else
                Try
                    ' Checked again through System.IO before the rename. An existing name is
                    ' logged as SameMovePathError, and the item is skipped with a Warning.
                    If IO.File.Exists(dstitem) Or IO.Directory.Exists(dstitem) Then
                        If LogError Then Log.Error(GetMessage("SameMovePathError", item.FileName).Text)
                        _errct = _errct + 1
                        _ret = FilerThreadReturns.Warning
                        Continue For
                    Else
                        If LogSuccess Then Log.Print(GetMessage("Move", item.FileName).Text)
                        If Not item.IsDirectory Then
                            ' A whole directory moves in one call and counts as a single item in
                            ' _copyct.
                            IO.File.Move(item.FullName, dstitem)
                        Else
                            IO.Directory.Move(item.FullName, dstitem)
                        End If
                        _copyct = _copyct + 1
                    End If
                Catch ex As Exception
                    If LogError Then Log.Error(GetMessage("MoveFailure", item.FileName, ex.Message).Text)
                    _ret = FilerThreadReturns.Warning
                    _errct = _errct + 1
                End Try
            End If

            If _ret = FilerThreadReturns.Cancel Then Exit For
        Next

        ' A move changes paths shown in a find result, so that list is reloaded.
        If Move AndAlso Current.IsFindResult Then Current.FindResultReload()

        If _errct = 0 Then
            Log.Info(GetMessage("CopyResult", _copyct, _skipct, _errct).Text)
        Else
            Log.[Error](GetMessage("CopyResult", _copyct, _skipct, _errct).Text)
        End If

        Reload()
        Return _ret
    End Function

    ''' <summary>
    ''' Copies or moves one file, or creates one directory. The target is OppositePath plus
    ''' srcitem's path relative to parentpath, and clashes with an existing destination file are
    ''' resolved through the copy options. For parentpath D:\src and srcitem D:\src\docs\a.txt, val
    ''' is docs\a.txt.
    ''' </summary>
    Private Sub Main2(ByVal parentpath As String, ByVal srcitem As FileItem)
        Dim val = srcitem.FullName.Substring(ChompSep(parentpath).Length + 1)
        Try
            Dim dstitem As String = AddSep(Me.OppositePath) & val
            Dim dstfi As FileItem

            If _DropFileNameEdit Then
                Dim tmpFN As String = MyVFS.GetFileNameWithoutExtension(dstitem)
                Dim tmpEX As String = MyVFS.GetExtension(dstitem)

                ' Only a '[' after the first character that comes before the first ']' triggers
                ' the trim, which drops everything from '[' onward in the base name. So report[2]
                ' becomes report with its extension kept, while [2]report or a name with no ']' is
                ' left unchanged.
                Dim idx1 As Integer = tmpFN.IndexOf("[")
                Dim idx2 As Integer = tmpFN.IndexOf("]")
                If idx1 >= 1 And idx1 < idx2 Then tmpFN = tmpFN.Substring(0, idx1)

                dstitem = MyVFS.Combine(MyVFS.GetDirectoryName(dstitem), tmpFN & tmpEX)
            End If

            dstfi = MyVFS.GetFile(dstitem)
            ' A file meeting a directory of the same name, or the reverse, is logged and left
            ' alone. This sets Warning without adding to any tally.
            If dstfi IsNot Nothing AndAlso srcitem.IsDirectory <> dstfi.IsDirectory Then
                If LogError Then Log.Error(GetMessage("UnMatchAttributeError", [Text], srcitem.FileName).Text)
                _ret = FilerThreadReturns.Warning
                Exit Try
            End If
            If Not srcitem.IsDirectory Then
                Dim cpok = False
                Dim newName As String = ""
                If dstfi IsNot Nothing Then
                    Dim tmpco As CopyOption = CopyOption.None
                    ' Once the dialog is confirmed with All, its choice (other than Rename,
                    ' which needs a name per file) is kept in _co and used for every later
                    ' conflict in this run without asking again.
                    If Me._co = CopyOption.None Then
                        Dim form As New frmCopyOption
                        form.Item = DirectCast(srcitem.Clone(), FileItem)
                        ' Cancelling skips this item and, through _ret, ends the whole run.
                        If PluginApp.DialogManager.AddShowDialog(form) = DialogResult.Cancel Then
                            _ret = FilerThreadReturns.Cancel
                            form.Dispose()
                            Exit Sub
                        End If
                        tmpco = form.CopyOption
                        newName = form.Item.FileName
                        If form.All = True AndAlso tmpco <> CopyOption.Rename Then Me._co = tmpco
                        form.Dispose()
                    Else
                        tmpco = Me._co
                    End If
                    Select Case tmpco
                        Case CopyOption.Newest
                            ' Newest copies only when CompareFileTime returns a positive value,
                            ' meaning the source was written later than the destination.
                            cpok = IIf(MyVFS.CompareFileTime(srcitem.LastWriteTime, dstfi.LastWriteTime) > 0, True, False)

                        Case CopyOption.OverWirte
                            cpok = True

                        Case CopyOption.OverWrite2
                            cpok = True
                            ' OverWrite2 also resets a read-only, system or hidden destination to
                            ' Normal first, so the overwrite is not refused.
                            If dstfi.IsReadonly Or dstfi.IsSystem Or dstfi.IsHidden Then MyVFS.SetAttribute(dstfi.FullName, FileItemAttribute.Normal)

                        Case CopyOption.Rename
                            ' The new name is compared case-insensitively with the source name. An
                            ' unchanged name would hit the same conflict, so it is logged and then
                            ' counted as a skip below.
                            If srcitem.FileName.ToUpper <> newName.ToUpper Then
                                dstitem = AddSep(dstfi.DirectoryName) & newName
                                cpok = True
                            Else
                                cpok = False
                                If LogSkip Then Log.Warning(GetMessage("SameFileName", newName).Text)
                            End If
                        Case CopyOption.Skip
                            cpok = False
                    End Select
                Else
                    cpok = True
                End If

                If cpok Then
                    ' Exact, case-sensitive path equality catches copying or moving a file onto
                    ' itself, for example when both panes show the same directory.
                    If srcitem.FullName = dstitem Then
                        If LogError Then Log.Error(GetMessage(IIf(Me._Move, "SameMovePathError", "SameCopyPathError"), srcitem.FileName).Text)
                        _ret = FilerThreadReturns.Warning
                        _errct = _errct + 1
                    Else
                        If LogSuccess Then Log.Print(GetMessage(IIf(Me._Move, "Move", "Copy"), srcitem.FileName).Text)
                        If Me._Move = False Then
                            MyVFS.Copy(srcitem.FullName, dstitem)
                        Else
                            MyVFS.Move(srcitem.FullName, dstitem)
                        End If
                        _copyct = _copyct + 1
                    End If
                Else
                    If LogSkip Then Log.Warning(GetMessage("Skip", srcitem.FileName).Text)
                    _skipct = _skipct + 1
                End If
            Else
                ' An existing directory is reused and counted as skipped, so copying into an
                ' existing tree goes on with its contents.
                If MyVFS.ExistsDirectory(dstitem) = False Then
                    If LogSuccess Then Log.Print(GetMessage("CreateDirectory", srcitem.FileName).Text)
                    MyVFS.CreateDirectory(dstitem)
                    _copyct = _copyct + 1
                Else
                    If LogSkip Then Log.Warning(GetMessage("AllReadyExists", srcitem.FileName).Text)
                    _skipct = _skipct + 1
                End If
            End If
        Catch ex As Exception
            ' The exception is logged as a copy or move failure depending on the mode, and counted
            ' in _errct without changing _ret.
            If Me._Move = False Then
                If LogError Then Log.Error(GetMessage("CopyFailure", srcitem.FileName, ex.Message).Text)
            Else
                If LogError Then Log.Error(GetMessage("MoveFailure", srcitem.FileName, ex.Message).Text)
            End If
            _errct = _errct + 1
        End Try

        Sleep(0)
    End Sub

End Class

''' <summary>
''' Deletes items read from Items, including directory trees, and asks before deleting read-only,
''' hidden or system entries.
''' </summary>
Public Class FilerScriptDelete
    Inherits FilerThread

    ''' <summary>
    ''' Description is set only when the AskBeforeDelete confirmation is enabled.
    ''' </summary>
    Sub New(ByVal filer As Filer)
        MyBase.New(filer)
        Text = "削除"

        If filer.Current.SelectedItems.Count = 0 Then Throw New PluginException(GetMessage("NotSelectedError"))

        If MyConfig("FileOperation/AskBeforeDelete").Value = True Then
            Dim msg As String = GetShortPath(Items(0).FullName)

            If Items.Count > 1 Then msg = msg & "他"
            Description = msg
            If PluginMessage.Show(GetMessage("DeleteQuestion", msg), MessageStyle.YesNo, "削除") = MessageResult.No Then
                Throw New PluginCancelException()
            End If
        End If
    End Sub

    Protected Overrides Function Main() As FilerThreadReturns
        Dim result As FilerThreadReturns = FilerThreadReturns.Success
        Dim succt = 0
        Dim errct = 0
        Dim r As New DirectoryReader(Items, FileItemsSortType.None, False)
        ' Remembers a YesAll or NoAll answer; 0 means the next protected item is asked about
        ' again.
        Dim ret As MessageResult = 0
        Do While True
            Dim item As FileItem = r.Read
            If item Is Nothing Then Exit Do
            ' Directory entries without IsParent are skipped; a directory is deleted only through
            ' its IsParent entry, in the branch below.
            If item.IsDirectory = True And Not item.IsParent Then Continue Do

            Dim ok As Boolean = True
            If item.IsSystem Or item.IsHidden Or item.IsReadonly Then
                Dim msg As String = ""
                ' Later checks overwrite msg, so the label shows the first match in the order
                ' system, hidden, read-only. A hidden read-only file, for example, is reported as
                ' hidden.
                If item.IsReadonly Then msg = "読み込み専用"
                If item.IsHidden Then msg = "隠し"
                If item.IsSystem Then msg = "システム"

                Dim ret2 As MessageResult
                If ret = 0 Then
                    ret2 = PluginMessage.Show(GetMessage("DeleteWarningQuestion", item.FileName, msg).Text, MessageStyle.YesNoAllNone, "削除")
                    If ret2 = MessageResult.YesAll Or ret2 = MessageResult.NoAll Then ret = ret2
                Else
                    ret2 = ret
                End If
                Select Case ret2
                    Case MessageResult.Yes, MessageResult.YesAll
                        ' Clearing the attributes lets MyVFS.Delete remove the protected item.
                        MyVFS.SetAttribute(item.FullName, FileItemAttribute.Normal)
                    Case MessageResult.No, MessageResult.NoAll
                        ok = False
                    ' Cancel ends the loop at once; items already deleted stay deleted, and the
                    ' summary still runs.
                    Case MessageResult.Cancel
                        result = FilerThreadReturns.Cancel
                        Exit Do
                End Select

            End If

            Try
                If ok = True Then
                    ' Items that no longer exist are passed over silently and are not counted.
                    If MyVFS.Exists(item.FullName) Then
                        If Not item.IsDirectory Then
                            If LogSuccess Then Log.Print(GetMessage("Delete", item.FileName).Text)
                            MyVFS.Delete(item.FullName)
                        Else
                            If item.IsParent Then
                                If LogSuccess Then Log.Print(GetMessage("DeleteDirectory", item.FileName).Text)
                                MyVFS.Delete(item.FullName)
                            End If
                        End If
                        succt = succt + 1
                    End If
                End If
            Catch ex As Exception
                ' Unlike the other operations here, a failed deletion marks the whole result as
                ' Error.
                result = FilerThreadReturns.Error
                If LogError Then Log.Error(GetMessage("DeleteFailure", item.FileName, ex.Message).Text)
                errct = errct + 1
            End Try

            Sleep(0)
        Loop

        ' A find-result list still shows deleted paths, so it is reloaded before the panes are
        ' refreshed.
        If Current.IsFindResult Then Current.FindResultReload()
        If errct = 0 Then
            Log.Info(GetMessage("DeleteResult", succt, errct).Text)
        Else
            Log.Error(GetMessage("DeleteResult", succt, errct).Text)
        End If

        Reload()
        Return result
    End Function

End Class
