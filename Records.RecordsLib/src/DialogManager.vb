' Queues forms so that several callers can ask for modal dialogs while one thread shows them one
' at a time, each owned by PluginApp.Form. AddShowDialog appends to Items and then blocks in
' WaitForClose, which polls CloseItems every 100 ms. ShowDialog takes the head of Items, shows it
' modally while holding _Lock, and only then moves it to CloseItems. A waiting caller therefore
' sees its form only after the dialog has closed.
Imports System.Windows.Forms

Public Class FormCollection
    Inherits System.Collections.Generic.List(Of Form)
End Class

Public Class DialogManager
    ''' <summary>
    ''' Held across the whole modal display in ShowDialog and across each CloseItems scan in
    ''' WaitForClose. Items uses its own lock on the list object.
    ''' </summary>
    Private _Lock As New Object
    Private _Items As FormCollection
    Private _CloseItems As FormCollection

    Public Property Items() As FormCollection
        Get
            Return _Items
        End Get
        Set(ByVal value As FormCollection)
            _Items = value
        End Set
    End Property

    Public Property CloseItems() As FormCollection
        Get
            Return _CloseItems
        End Get
        Set(ByVal value As FormCollection)
            _CloseItems = value
        End Set
    End Property

    '_Itemsが複数の場合、キューをもつ。
    Public Sub New()
        _Items = New FormCollection
        _CloseItems = New FormCollection
    End Sub

    Public Sub ShowDialog()
        If Me.Items.Count > 0 Then
            Dim form As Form
            SyncLock _Lock
                SyncLock _Items
                    ' Checked again inside the lock because another caller may have taken the last
                    ' queued form after the unlocked Count test.
                    If _Items.Count = 0 Then Return
                    form = _Items(0)
                    _Items.Remove(form)
                End SyncLock
                ' Blocks until the dialog closes while _Lock is held, so every WaitForClose poll
                ' stalls until then.
                form.ShowDialog(PluginApp.Form)
                _CloseItems.Add(form)
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' 一度に複数回ダイアログが呼ばれた時の処理
    ''' </summary>
    ''' <param name="form">Formのインスタンス</param>
    ''' <returns>DialogResult</returns>
    Public Function AddShowDialog(ByVal form As Form) As DialogResult
        SyncLock _Items
            _Items.Add(form)
        End SyncLock
        Return WaitForClose(form)
    End Function

    Public Function WaitForClose(ByVal form As Form) As DialogResult
        Dim fom2 As Form
        Do
            SyncLock _Lock
                'リストの全てに対してクローズにしておかないと
                'タイミング的にすれ違う可能性がある
                fom2 = Nothing
                For Each fom As Form In Me._CloseItems
                    ' Matches by reference, so two different Form instances with equal contents
                    ' are never confused.
                    If form Is fom Then
                        fom2 = fom
                        Exit For
                    End If
                Next
                If fom2 IsNot Nothing Then
                    _CloseItems.Remove(fom2)
                    Return fom2.DialogResult
                End If
            End SyncLock
            System.Threading.Thread.Sleep(100)
        Loop
    End Function
End Class
