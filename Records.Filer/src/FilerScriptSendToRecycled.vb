' Sends each selected file or folder to the recycle bin. The constructor may ask for confirmation
' first, and Main logs each item as it goes.
Imports Records.RecordsLib

Public Class FilerScriptSendToRecycled

    Inherits FilerThread

    Public Sub New(ByVal filer As Filer)
        MyBase.New(filer)
        Text = "削除"
        If filer.Current.SelectedItems.Count = 0 Then Throw New PluginException(MyBase.GetMessage("NotSelectedError"))
        ' A No answer throws PluginCancelException from the constructor, so the job is never
        ' created.
        If MyConfig("FileOperation/AskBeforeDelete").Value = True Then
            Dim m_desc As String = Common.GetShortPath(Items.Item(0).FullName)
            If Items.Count > 1 Then m_desc = m_desc + "他"
            Description = m_desc
            If PluginMessage.Show(GetMessage("DeleteQuestion", m_desc), MessageStyle.YesNo, "ゴミ箱") = MessageResult.No Then
                Throw New PluginCancelException
            End If
        End If
    End Sub

    Protected Overrides Function Main() As FilerThreadReturns
        Dim rtn As FilerThreadReturns = FilerThreadReturns.Success

        For Each item As FileItem In Items
            Log.Print(GetMessage("SendToRecycled", item.FileName).Text)
            ' A failure on one item is logged and downgrades the result to Warning, but the
            ' remaining items are still processed.
            Try
                If item.IsDirectory = False Then
                    ' OnlyErrorDialogs means the platform shows a dialog only when something goes
                    ' wrong.
                    My.Computer.FileSystem.DeleteFile(item.FullName, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Else
                    My.Computer.FileSystem.DeleteDirectory(item.FullName, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                End If
            Catch ex As Exception
                Log.Error(ex.Message)
                rtn = FilerThreadReturns.Warning
            End Try
            Me.Sleep(0)
        Next
        Reload()
        Return rtn
    End Function

End Class
