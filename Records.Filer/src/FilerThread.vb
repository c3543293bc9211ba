' Base for background file jobs and the list that tracks them. A subclass supplies Main, and Start
' runs CallMain either on a new thread or inline. The control methods (Stop, Suspend, Resume) only
' change _State; the job honors them when Main calls Sleep, whose loop reacts to the state.
' CallMain logs start and outcome, resets _State and raises ExitThread, which
' FilerThreadCollection uses to drop finished jobs. Panes are reloaded afterwards only if they
' still show the paths captured when the job was built.
Imports System.IO
Imports Records.RecordsLib

''' <summary>
''' Holds running jobs. Each job removes itself when it raises ExitThread.
''' </summary>
Public Class FilerThreadCollection
    Inherits System.Collections.Generic.List(Of FilerThread)

    ''' <summary>
    ''' Unhooks the handler before removing, so the collection keeps no subscription to a finished
    ''' job.
    ''' </summary>
    Private Sub ExitThread(ByVal sender As FilerThread)
        RemoveHandler sender.ExitThread, AddressOf ExitThread
        Me.Remove(sender)
    End Sub

    ''' <summary>
    ''' Only jobs added through this overload get the auto-removal hook.
    ''' </summary>
    Public Overloads Sub Add(ByVal thread As FilerThread)
        AddHandler thread.ExitThread, AddressOf ExitThread
        MyBase.Add(thread)
    End Sub

End Class

Public MustInherit Class FilerThread

    Private _Th As System.Threading.Thread = Nothing
    Public Event ExitThread(ByVal sender As FilerThread)

    Private _Text As String = ""
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal Value As String)
            _Text = Value
        End Set
    End Property

    Private _Description As String = ""
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Private _StartTime As Date = Now
    Public Property StartTime() As Date
        Get
            Return _StartTime
        End Get
        Set(ByVal Value As Date)
            _StartTime = Value
        End Set
    End Property

    Private _Filer As Filer
    Public Property Filer() As Filer
        Get
            Return _Filer
        End Get
        Set(ByVal value As Filer)
            _Filer = value
        End Set
    End Property

    Public ReadOnly Property Log() As Log
        Get
            Return _Filer.Log
        End Get
    End Property

    Private _State As FilerThreadState
    Public ReadOnly Property State() As FilerThreadState
        Get
            ' A job that never got its own thread reports UnRunnning here, whatever _State holds;
            ' this includes jobs run inline through Start(False).
            If _Th Is Nothing Then Return FilerThreadState.UnRunnning
            Return _State
        End Get
    End Property

    Private _Items As FileItemCollection
    Public Property Items() As FileItemCollection
        Get
            Return _Items
        End Get
        Set(ByVal Value As FileItemCollection)
            _Items = Value
        End Set
    End Property

    Private _CurrentPath As String
    Public Property CurrentPath() As String
        Get
            Return _CurrentPath
        End Get
        Set(ByVal Value As String)
            _CurrentPath = Value
        End Set
    End Property
    Private _OppositePath As String
    Public Property OppositePath() As String
        Get
            Return _OppositePath
        End Get
        Set(ByVal Value As String)
            _OppositePath = Value
        End Set
    End Property
    Private _Current As FileListBox
    Public Property Current() As FileListBox
        Get
            Return _Current
        End Get
        Set(ByVal Value As FileListBox)
            _Current = Value
        End Set
    End Property
    Private _Opposite As FileListBox
    Public Property Opposite() As FileListBox
        Get
            Return _Opposite
        End Get
        Set(ByVal Value As FileListBox)
            _Opposite = Value
        End Set
    End Property

    Private _SortType As FileItemsSortType
    Public Property SortType() As FileItemsSortType
        Get
            Return _SortType
        End Get
        Set(ByVal Value As FileItemsSortType)
            _SortType = Value
        End Set
    End Property

    Private _SortReverse As Boolean
    Public Property SortReverse() As Boolean
        Get
            Return _SortReverse
        End Get
        Set(ByVal Value As Boolean)
            _SortReverse = Value
        End Set
    End Property

    Private _LogSuccess As Boolean
    Public Property LogSuccess() As Boolean
        Get
            Return _LogSuccess
        End Get
        Set(ByVal Value As Boolean)
            _LogSuccess = Value
        End Set
    End Property

    Private _LogSkip As Boolean
    Public Property LogSkip() As Boolean
        Get
            Return _LogSkip
        End Get
        Set(ByVal Value As Boolean)
            _LogSkip = Value
        End Set
    End Property

    Private _LogError As Boolean
    Public Property LogError() As Boolean
        Get
            Return _LogError
        End Get
        Set(ByVal Value As Boolean)
            _LogError = Value
        End Set
    End Property

    Private _LogEnd As Boolean
    Public Property LogEnd() As Boolean
        Get
            Return _LogEnd
        End Get
        Set(ByVal Value As Boolean)
            _LogEnd = Value
        End Set
    End Property

    Private _CommandMode As Boolean


    Public Property CommandMode() As Boolean
        Get
            Return _CommandMode
        End Get
        Set(ByVal Value As Boolean)
            _CommandMode = Value
        End Set
    End Property

    Public Sub New()
        ' Logging switches are read from config once, at construction, so a running job ignores
        ' later changes.
        _LogSuccess = CBool(Common.MyConfig("FileOperation/PutLogSuccess").Value)
        _LogSkip = CBool(Common.MyConfig("FileOperation/PutLogSkip").Value)
        _LogError = CBool(Common.MyConfig("FileOperation/PutLogError").Value)
        _LogEnd = CBool(Common.MyConfig("FileOperation/PutLogEnd").Value)
        _Filer = Nothing
        _Current = Nothing
        _Opposite = Nothing
        _CommandMode = False
    End Sub

    Public Sub New(ByVal filer As Filer)
        Me.New()
        ' The job works on the clone of the selection, not the pane's live collection, and records
        ' both pane paths for Reload.
        _Items = CType(filer.Current.SelectedItems.Clone, FileItemCollection)
        _Filer = filer
        _Current = filer.Current
        _Opposite = filer.Opposite
        _CurrentPath = filer.Current.Path
        _OppositePath = filer.Opposite.Path
        _SortType = filer.Current.SortType
    End Sub

    ''' <summary>
    ''' Command-mode constructor. With no panes attached, Reload does nothing, and CommandMode
    ''' suppresses the ExitThread event.
    ''' </summary>
    Public Sub New(ByVal filer As Filer, ByVal srcpath As String, ByVal dstpath As String)
        Me.New()
        _Filer = filer
        _Items = New FileItemCollection
        _Items.Add(MyVFS.GetFile(srcpath))
        _CurrentPath = MyVFS.GetDirectoryName(srcpath)
        _OppositePath = dstpath
        _CommandMode = True
    End Sub

    ''' <summary>
    ''' With thread False, Main runs on the caller's thread and Start returns only when the job has
    ''' finished.
    ''' </summary>
    Public Sub Start(Optional ByVal thread As Boolean = True)
        If thread = True Then
            _Th = New System.Threading.Thread(AddressOf CallMain)
            _StartTime = Now
            _State = FilerThreadState.Runnning
            _Th.Start()
        Else
            _StartTime = Now
            _State = FilerThreadState.Runnning
            CallMain()
        End If
    End Sub

    ''' <summary>
    ''' Stop, Suspend and Resume only set the flag. Nothing happens until the job next calls Sleep.
    ''' </summary>
    Public Sub [Stop]()
        _State = FilerThreadState.Stop
    End Sub

    Public Sub Suspend()
        If _State = FilerThreadState.Runnning Then
            _State = FilerThreadState.Suspend
        End If
    End Sub

    Public Sub [Resume]()
        If _State = FilerThreadState.Suspend Then
            _State = FilerThreadState.Resume
        End If
    End Sub

    Public Sub Abort()
        _State = FilerThreadState.Abort
        ' This reads State rather than _State, so Thread.Abort is called only when a thread was
        ' created by Start.
        If State <> FilerThreadState.UnRunnning Then
            _Th.Abort()
        End If
    End Sub

    ''' <summary>
    ''' Cooperative checkpoint. Suspend logs once, then polls every 10 ms. Resume logs and
    ''' returns to Running. Stop aborts the thread running the job, which CallMain catches.
    ''' </summary>
    Public Sub Sleep(ByVal milliseconds As Integer)
        If milliseconds > 0 Then System.Threading.Thread.Sleep(milliseconds)
        ' The pause message is logged once here, before the loop starts polling.
        Select Case _State
            Case FilerThreadState.Suspend
                Log.Info("{0}中断", _Text)
        End Select
        Do
            Select Case _State
                Case FilerThreadState.Runnning
                    Exit Do
                Case FilerThreadState.Stop
                    ' The resulting ThreadAbortException unwinds Main and is caught in CallMain.
                    System.Threading.Thread.CurrentThread.Abort()
                Case FilerThreadState.Suspend
                    System.Threading.Thread.Sleep(10)
                Case FilerThreadState.Resume
                    Log.Print("{0}再開", _Text)
                    _State = FilerThreadState.Runnning
            End Select
        Loop
    End Sub

    Public Function GetMessage(ByVal messageid As String, ByVal ParamArray params() As Object) As PluginMessageItem
        Return MyPlugin.GetMessage(messageid, params)
    End Function

    ''' <summary>
    ''' Entry point for both threaded and inline runs, which wraps Main with logging and cleanup.
    ''' </summary>
    Private Sub CallMain()
        Dim m_desc As String = ""
        Dim rtn As FilerThreadReturns
        Dim e_s As String = ""
        rtn = FilerThreadReturns.Success
        Log.Info("{0}開始", _Text)
        Try
            rtn = Main()
        Catch ex As Threading.ThreadAbortException
            System.Threading.Thread.ResetAbort()
        Catch ex As Exception
            Log.Error(GetMessage("UnknownError", ex.Message).Text)
            rtn = FilerThreadReturns.Error
        End Try
        ' The outcome is logged from the state. A normal run reports by return code; a Stop or
        ' Abort logs "中止" whatever Main returned.
        Select Case _State
            Case FilerThreadState.Runnning
                Select Case rtn
                    Case FilerThreadReturns.Success
                        If _LogEnd = True Then
                            Log.Info("{0}終了", _Text)
                        End If
                    Case FilerThreadReturns.Cancel
                        Log.Warning("{0}取り消し", _Text)
                    Case FilerThreadReturns.Warning
                        Log.Error("{0}警告終了", _Text)
                    Case FilerThreadReturns.Error
                        Log.Error("{0}異常終了", _Text)
                End Select
            Case FilerThreadState.Abort, FilerThreadState.Stop
                Log.Error("{0}中止", _Text)
        End Select
        ' The state is reset before ExitThread fires, so handlers see the job as finished.
        _State = FilerThreadState.UnRunnning
        If _CommandMode = False Then
            RaiseEvent ExitThread(Me)
        End If
    End Sub

    ''' <summary>
    ''' Returns the drive entry for a local path, or Nothing for non-local paths and unknown drives.
    ''' </summary>
    Public Function CurrentDriveItem(ByVal path As String) As DriveItem
        Dim p As New PathValidator(path)
        If p.IsLocal = True Then
            Dim drive As DriveItem = MyVFS.DriveItems.Find(p.Drive)
            If Not drive Is Nothing Then Return drive
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' A pane is refreshed only if it still shows the folder it showed when the job was built, so
    ''' panes the user has since navigated are left alone.
    ''' </summary>
    Public Sub Reload()
        If _Current IsNot Nothing AndAlso _Current.Path = _CurrentPath Then
            _Current.Reload(True)
        End If
        If _Opposite IsNot Nothing AndAlso _Opposite.Path = _OppositePath Then
            _Opposite.Reload(True)
        End If

    End Sub

    Protected MustOverride Function Main() As FilerThreadReturns
End Class
