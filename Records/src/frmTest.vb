' Test form where the button checks a file name against a "*.txt" pattern with Like, and TabPage1
' paints itself solid black.
Imports Records.RecordsLib

Public Class frmTest

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim s As String
        s = "file.txt"
        If s Like "*.txt" Then

        End If
    End Sub

    Private Sub TabPage1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TabPage1.Paint
        e.Graphics.Clear(Color.Black)
    End Sub
End Class
