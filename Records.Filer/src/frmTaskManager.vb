' Shows the tasks held in Common.MyThreads in a list view and lets the user stop, suspend or
' resume the selected one. Each row keeps its FilerThread in Tag. Each action button reads the
' first selected row's Tag, calls the action, then rebuilds the whole list through RefreshTask and
' returns focus to the list. Loading the form, the refresh button and F5 also rebuild the list.
Option Strict On


Public Class frmTaskManager


    Private Sub frmThread_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '初期化
        Call InitForm()
    End Sub

    Private Sub frmTaskManager_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F5 reuses the refresh button handler, passing an empty EventArgs.
        If e.KeyCode = Keys.F5 Then
            btnRefresh_Click(sender, New System.EventArgs())
        End If
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        If lsvThread.SelectedItems.Count > 0 Then

            ' Only the first selected row is acted on, and its Tag holds the FilerThread set in
            ' RefreshTask.
            Dim t As FilerThread = CType(lsvThread.SelectedItems(0).Tag, FilerThread)
            t.Stop()

            ' The list is rebuilt so the new state shows, and the rebuild moves the selection back
            ' to row 0.
            RefreshTask()
            lsvThread.Focus()

        End If
    End Sub

    Private Sub btnSuspend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSuspend.Click
        If lsvThread.SelectedItems.Count > 0 Then

            Dim t As FilerThread = CType(lsvThread.SelectedItems(0).Tag, FilerThread)
            t.Suspend()

            RefreshTask()
            lsvThread.Focus()
        End If
    End Sub

    Private Sub btnResume_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResume.Click
        If lsvThread.SelectedItems.Count > 0 Then

            Dim t As FilerThread = CType(lsvThread.SelectedItems(0).Tag, FilerThread)
            t.Resume()

            RefreshTask()
            lsvThread.Focus()

        End If
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        RefreshTask()
        lsvThread.Focus()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    '実行中のタスクの一覧を追加する
    Private Sub InitForm()
        'リフレッシュでメニューを更新する
        Call RefreshTask()
    End Sub

    '実行中のタスクの一覧を再取得する
    Private Sub RefreshTask()
        Dim lvi As System.Windows.Forms.ListViewItem
        Dim tmp As String
        Dim t As FilerThread
        Dim ts As TimeSpan

        ' Rows are rebuilt from scratch each time, so the previous selection is lost.
        lsvThread.Items.Clear()

        For Each t In Common.MyThreads

            lvi = lsvThread.Items.Add(t.Text)

            '経過時間
            ts = Now.Subtract(t.StartTime)

            '状態作成
            tmp = ""
            ' Abort and Stop show the same text, and a state not listed here leaves the status
            ' column empty.
            Select Case t.State
                Case FilerThreadState.Abort, FilerThreadState.Stop
                    tmp = "中止"
                Case FilerThreadState.Suspend
                    tmp = "中断"
                Case FilerThreadState.Resume
                    tmp = "再開"
                Case FilerThreadState.UnRunnning
                    tmp = "終了"
                Case FilerThreadState.Runnning
                    tmp = "実行中"
            End Select

            lvi.Tag = t
            lvi.SubItems.Add(t.Description)
            lvi.SubItems.Add(tmp)
            ' Only hours, minutes and seconds are shown, so whole days drop out: a task running 1
            ' day 2 hours shows 02:00:00.
            lvi.SubItems.Add(String.Format("{0:00}:{1:00}:{2:00}", ts.Hours, ts.Minutes, ts.Seconds))

        Next

        ' With no tasks nothing is selected, and the action buttons then do nothing.
        If lsvThread.Items.Count > 0 Then
            lsvThread.SelectedIndices.Add(0)
        End If

    End Sub
End Class
