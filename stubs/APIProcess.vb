' Stand-in for the Windows API module APIProcess (shell32 ShellExecute). A file is handed to
' System.Diagnostics.Process.Start with the shell, which opens it with this desktop's program for
' it. Windows' other verbs (edit, properties, ...) have no handler here and answer as the shell
' does for a verb that has no association.
Imports System.Runtime.InteropServices

Public Class APIProcess
    Private Const SE_ERR_FNF As Integer = 2
    Private Const SE_ERR_NOASSOC As Integer = 31
    Private Const SE_OK As Integer = 42

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure SHELLEXECUTEINFO
        Public cbSize As Integer
        Public fMask As Integer
        Public hWnd As IntPtr
        Public lpVerb As String
        Public lpFile As String
        Public lpParameters As String
        Public lpDirectory As String
        Public nShow As Integer
        Public hInstApp As IntPtr
        Public lpIDList As IntPtr
        Public lpClass As String
        Public hkeyClass As IntPtr
        Public dwHotKey As Integer
        Public hIcon As IntPtr
        Public hProcess As IntPtr
    End Structure

    ''' <summary>
    ''' Returns a value above 32 when the file was started, else an error code below 32.
    ''' </summary>
    Public Shared Function ShellExecute(ByVal hwnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
        If lpOperation IsNot Nothing AndAlso lpOperation <> "" AndAlso String.Compare(lpOperation, "open", True) <> 0 Then
            Return SE_ERR_NOASSOC
        End If
        If Not IO.File.Exists(lpFile) AndAlso Not IO.Directory.Exists(lpFile) Then Return SE_ERR_FNF
        Try
            Dim info As New System.Diagnostics.ProcessStartInfo(lpFile, If(lpParameters, ""))
            info.UseShellExecute = True
            If lpDirectory IsNot Nothing AndAlso IO.Directory.Exists(lpDirectory) Then info.WorkingDirectory = lpDirectory
            System.Diagnostics.Process.Start(info)
            Return SE_OK
        Catch ex As Exception
            Return SE_ERR_NOASSOC
        End Try
    End Function

    ''' <summary>
    ''' Runs the verb as ShellExecute does and tells whether it was started.
    ''' </summary>
    Public Shared Function ShellExecuteEx(ByRef lpExecInfo As SHELLEXECUTEINFO) As Boolean
        With lpExecInfo
            .hInstApp = New IntPtr(ShellExecute(.hWnd, .lpVerb, .lpFile, .lpParameters, .lpDirectory, .nShow))
            Return .hInstApp.ToInt64 > 32
        End With
    End Function
End Class
