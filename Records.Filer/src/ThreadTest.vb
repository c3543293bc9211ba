' A FilerThread that labels itself and prints the current timestamp to Log every 100 ms until
' aborted, then returns Abort.
Imports System.Threading

Public Class ThreadTest
    Inherits FilerThread

    Public Sub New(ByVal filer As Filer)
        MyBase.New(filer)
    End Sub

    Protected Overrides Function Main() As FilerThreadReturns
        Text = "テスト"
        Try
            While True
                Log.Print(Format(Now, "yyyy/MM/dd HH:mm:ss"))
                Sleep(100)
            End While
        Catch ex As ThreadAbortException
            Return FilerThreadReturns.Abort
        End Try
    End Function
End Class
