' Keeps a size-limited, thread-safe list of log lines for display. Add splits multi-line text into
' one item per line, and it can drop an earlier line with the same text. The oldest lines are
' trimmed past Max, and AddedLog is raised once per change.
Imports System.Drawing
Imports Records.RecordsLib

Public Class HistoryItemCollection
    Inherits Generic.List(Of HistoryItem)

    Public Event AddedLog()

    ''' <summary>
    ''' Checked after each line is added, so Count never stays above Max; with Max 1000 and 1000
    ''' lines, each new line removes the oldest.
    ''' </summary>
    Private _Max As Integer = 1000
    ''' <summary>
    ''' ログ行の最大行数
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Max() As Integer
        Get
            Return _Max
        End Get
        Set(ByVal Value As Integer)
            _Max = Value
        End Set
    End Property

    Private _Duplicate As Boolean = True
    ''' <summary>
    ''' ログ行の重複を行う
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Duplicate() As Boolean
        Get
            Return _Duplicate
        End Get
        Set(ByVal Value As Boolean)
            _Duplicate = Value
        End Set
    End Property

    ''' <summary>
    ''' All changes go through this lock. AddedLog is raised while it is still held.
    ''' </summary>
    Private _lock As New Object

    Public Overloads Sub Clear()
        SyncLock _lock
            MyBase.Clear()
            RaiseEvent AddedLog()
        End SyncLock
    End Sub

    Public Overloads Sub Add(ByVal item As HistoryItem)
        SyncLock _lock
            'ログ行の重複を行わない場合、重複項目の前項目を削除
            If _Duplicate = False Then
                Dim index As Integer = IndexOf(item)
                If index >= 0 Then RemoveAt(index)
            End If
            'ログに改行がある場合、複数行に分ける
            Dim tmp() As String = item.Value.Split(ControlChars.Cr)
            For i As Integer = 0 To tmp.Length - 1
                tmp(i) = tmp(i).Trim(ControlChars.Tab, ControlChars.Cr, ControlChars.Lf, " "c)
                Dim item2 As HistoryItem
                ' The first line reuses the caller's item object. Later lines become new items
                ' with the same color and bold.
                If i = 0 Then
                    item.Value = tmp(i)
                    item2 = item
                Else
                    item2 = New HistoryItem(tmp(i), item.Color, item.Bold)
                End If
                MyBase.Add(item2)
                If Count > _Max Then RemoveAt(0)
            Next
            RaiseEvent AddedLog()
        End SyncLock
    End Sub

    Public Overloads Sub Add(ByVal value As String)
        Add(New HistoryItem(value))
    End Sub

    Public Overloads Sub Add(ByVal value As String, ByVal color As Color, ByVal bold As Boolean)
        Add(New HistoryItem(value, color, bold))
    End Sub

End Class

Public Class HistoryItem
    Implements IEquatable(Of HistoryItem)

    Private _Color As Color
    Public Property Color() As Color
        Get
            Return _Color
        End Get
        Set(ByVal Value As Color)
            _Color = Value
        End Set
    End Property

    Private _Bold As Boolean
    Public Property Bold() As Boolean
        Get
            Return _Bold
        End Get
        Set(ByVal Value As Boolean)
            _Bold = Value
        End Set
    End Property

    Private _Value As String
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal Value As String)
            _Value = Value
        End Set
    End Property

    Private _HyperLink As String
    Public Property HyperLink() As String
        Get
            Return _HyperLink
        End Get
        Set(ByVal value As String)
            _HyperLink = value
        End Set
    End Property

    Private _Line As Integer
    Public Property Line() As Integer
        Get
            Return _Line
        End Get
        Set(ByVal Value As Integer)
            _Line = Value
        End Set
    End Property

    Public Sub New(ByVal value As String)
        _Value = value
        _Color = Records.RecordsLib.PluginApp.Colors.WindowText
        _Bold = False
        _HyperLink = ""
        _Line = 0
    End Sub

    Public Sub New(ByVal item As HistoryItem)
        _Value = item.Value
        _Color = item.Color
        _Bold = item.Bold
        _HyperLink = ""
        _Line = 0
    End Sub

    Public Sub New(ByVal value As String, ByVal color As Color, Optional ByVal bold As Boolean = False)
        _Value = value
        _Color = color
        _Bold = bold
        _HyperLink = ""
        _Line = 0
    End Sub

    ''' <summary>
    ''' Two items are equal when their Value strings match; Color, Bold, HyperLink and Line are
    ''' ignored.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As HistoryItem) As Boolean Implements IEquatable(Of HistoryItem).Equals
        Dim obj As HistoryItem = other
        If obj.Value = _Value Then Return True
        Return False
    End Function

End Class
