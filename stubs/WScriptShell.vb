' Stand-ins for the COM servers WScript.Shell (Windows Script Host) and Scripting.FileSystemObject,
' which this machine lacks. CreateObject makes them through their ProgIds. A shortcut is not a
' shell link here but a small text file with the target and working folder, which
' CreateShortcut reads back when the file exists.
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("WScript.Shell")> _
Public Class WshShell
    Public Function CreateShortcut(ByVal pathLink As String) As WshShortcut
        Dim link As New WshShortcut
        link.FullName = pathLink
        If File.Exists(pathLink) Then
            For Each line As String In File.ReadAllLines(pathLink)
                If line.StartsWith("TargetPath=") Then link.TargetPath = line.Substring(11)
                If line.StartsWith("WorkingDirectory=") Then link.WorkingDirectory = line.Substring(17)
            Next
        End If
        Return link
    End Function
End Class

Public Class WshShortcut
    Public Property FullName As String
    Public Property TargetPath As String = ""
    Public Property WorkingDirectory As String = ""

    Public Sub Save()
        File.WriteAllText(FullName, "[Shortcut]" & vbLf & "TargetPath=" & TargetPath & vbLf & _
                          "WorkingDirectory=" & WorkingDirectory & vbLf)
    End Sub
End Class

<ProgId("Scripting.FileSystemObject")> _
Public Class FileSystemObject
End Class
