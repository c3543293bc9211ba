Imports System.Runtime.InteropServices
Imports System.Threading
Imports Records.RecordsLib
Imports Records.Filer

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts Records once for the test run the way its Sub Main does, on a thread of its own that
''' runs the main window's message loop, and runs test code on that thread. A test calls Start
''' before it touches PluginApp, whose first user becomes the program's thread.
''' </summary>
Public NotInheritable Class App
    ''' <summary>
    ''' The test host is the process here; the program reads its folder from argv[0].
    ''' </summary>
    <DllImport("__Internal")>
    Private Shared Function mono_runtime_set_main_args(ByVal argc As Integer, ByVal argv As String()) As Integer
    End Function

    Private Shared _Started As Boolean
    Private Shared _Lock As New Object

    Public Shared ReadOnly Property BinPath As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
        End Get
    End Property

    Public Shared Sub Start()
        SyncLock _Lock
            If _Started Then Return
            _Started = True
            mono_runtime_set_main_args(1, New String() {Path.Combine(BinPath, "Records.exe")})
            Dim ui As New Thread(AddressOf Records.Common.Main)
            ui.SetApartmentState(ApartmentState.STA)
            ui.IsBackground = True
            ui.Start()
            For i As Integer = 0 To 600
                If System.Windows.Forms.Application.OpenForms.Count > 0 AndAlso PluginApp.Controls.Count > 0 Then Exit For
                Thread.Sleep(100)
            Next
            Run(Sub() System.Windows.Forms.Application.DoEvents())
        End SyncLock
    End Sub

    ''' <summary>Runs action on the program's thread and waits for it.</summary>
    Public Shared Sub Run(ByVal action As Action)
        PluginApp.Form.Invoke(action)
    End Sub

    Public Shared Function Run(Of T)(ByVal func As Func(Of T)) As T
        Return CType(PluginApp.Form.Invoke(func), T)
    End Function

    ''' <summary>The Filer's script object, as the program hands it to scripts.</summary>
    Public Shared ReadOnly Property Script As FilerScript
        Get
            Start()
            Return CType(PluginApp.Plugins.FindPlugin("Filer").GetScriptInfo()(0).ScriptObject, FilerScript)
        End Get
    End Property

    ''' <summary>Runs a command as a key binding or menu item does.</summary>
    Public Shared Sub Command(ByVal text As String)
        Dim s As FilerScript = Script
        Run(Sub() s.ExecuteCommand(New ScriptInvoker(text)))
    End Sub

    ''' <summary>
    ''' Runs a command as Command does. Each modal window it opens is handed to answer on the
    ''' program's thread, and answer must close it.
    ''' </summary>
    Public Shared Sub Command(ByVal text As String, ByVal answer As Action(Of System.Windows.Forms.Form))
        Dim done As Boolean = False
        Dim seen As New List(Of System.Windows.Forms.Form)
        Dim watcher As New Thread(
            Sub()
                While Not done
                    Try
                        For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                            If f IsNot PluginApp.Form AndAlso f.Visible AndAlso f.Modal AndAlso Not seen.Contains(f) Then
                                seen.Add(f)
                                PluginApp.Form.BeginInvoke(answer, f)
                            End If
                        Next
                    Catch ex As InvalidOperationException
                    End Try
                    Thread.Sleep(100)
                End While
            End Sub)
        watcher.Start()
        Try
            Command(text)
        Finally
            done = True
            watcher.Join()
        End Try
    End Sub

    ''' <summary>A new folder under the temporary folder.</summary>
    Public Shared Function MakeFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "RecordsTest" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function
End Class
