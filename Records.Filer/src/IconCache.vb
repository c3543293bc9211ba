' Keeps a bounded, most-recently-used list of cloned FileItem entries with their icons, keyed by
' FullName. Add stores or refreshes an entry, and SetIcon copies cached icons back into a fresh
' item whose LastWriteTime still matches. Both move a hit to the end of the list, so index 0 is
' the least recently touched entry and is the one evicted. A Max of 0 makes both methods do
' nothing.
Imports Records.RecordsLib

Public Class IconCache
    Public Sub New(ByVal max As Integer)
        _Max = max
    End Sub

    Private _Items As New FileItemCollection

    Private _Max As Integer
    Public Property Max() As Integer
        Get
            Return _Max
        End Get
        Set(ByVal Value As Integer)
            _Max = Value
        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _Items.Count
        End Get
    End Property

    ''' <summary>
    ''' Releases each cached entry before clearing, so the cache gives up its icon copies and does
    ''' not just drop references.
    ''' </summary>
    Public Sub Release()
        For i As Integer = 0 To _Items.Count - 1
            _Items(i).Release()
        Next
        _Items.Clear()
    End Sub

    Public Sub Add(ByVal item As FileItem)
        If _Max = 0 Then Exit Sub
        Dim index As Integer = FindItem(item.FullName)
        ' An existing entry only gains icons it lacks and keeps the ones it has, then moves to the
        ' end as most recent.
        If index >= 0 Then
            Dim i As FileItem = _Items(index)
            If i.SmallIcon Is Nothing = True And item.SmallIcon Is Nothing = False Then i.SmallIcon = item.SmallIcon.Clone
            If i.LargeIcon Is Nothing = True And item.LargeIcon Is Nothing = False Then i.LargeIcon = item.LargeIcon.Clone
            _Items.RemoveAt(index)
            _Items.Add(i)
        Else
            Dim i As FileItem = item.Clone
            If item.SmallIcon Is Nothing = False Then i.SmallIcon = item.SmallIcon.Clone
            If item.LargeIcon Is Nothing = False Then i.LargeIcon = item.LargeIcon.Clone
            _Items.Add(i)
            ' Trims one entry per add from the front; e.g. with Max 2 and entries A, B, adding C
            ' gives A, B, C and then A is released.
            If _Items.Count > _Max Then _Items(0).Release() : _Items.RemoveAt(0)
        End If
    End Sub

    Public Sub SetIcon(ByVal item As FileItem)
        If _Max = 0 Then Exit Sub
        Dim index As Integer = FindItem(item.FullName)
        If index >= 0 Then
            Dim i As FileItem = _Items(index)
            ' A changed LastWriteTime means the cached icons are stale, so the entry is released
            ' and removed instead of reused.
            If item.LastWriteTime = i.LastWriteTime Then
                If item.SmallIcon Is Nothing = True And i.SmallIcon Is Nothing = False Then item.SmallIcon = i.SmallIcon.Clone : item.OverlaySmall = False
                If item.LargeIcon Is Nothing = True And i.LargeIcon Is Nothing = False Then item.LargeIcon = i.LargeIcon.Clone : item.OverlayLarge = False
                Dim backitem As FileItem = _Items(index)
                _Items.RemoveAt(index)
                _Items.Add(backitem)
            Else
                i.Release()
                _Items.RemoveAt(index)
            End If
        End If
    End Sub

    Public Function FindItem(ByVal path As String) As Integer
        For i As Integer = _Items.Count - 1 To 0 Step -1
            If path = _Items(i).FullName Then
                Return i
            End If
        Next
        Return -1
    End Function
End Class
