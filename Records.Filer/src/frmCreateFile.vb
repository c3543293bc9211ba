''' <summary>
''' ファイルの新規作成. ファイル名と、起動フォルダの Template フォルダにあるテンプレートを選びます.
''' </summary>
Public Class frmCreateFile
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' frmCreateFile: The file's controls are built in code, and the constructor lays them out with
    ''' fixed pixel bounds, not through a designer.
    ''' </summary>
    Private lblFileName As New Label
    Private txtFileName As New TextBox
    Private lblTemplate As New Label
    Private cmbTemplate As New ComboBox
    Private WithEvents btnOK As New Button
    Private btnCancel As New Button

    ''' <summary>作成するファイル名</summary>
    Public ReadOnly Property FileName() As String
        Get
            Return txtFileName.Text
        End Get
    End Property

    ''' <summary>テンプレートのファイル名. なしの場合は ""</summary>
    Public ReadOnly Property Template() As String
        Get
            ' Index 0 is the "(なし)" entry that the constructor adds first. It and no selection
            ' (-1) both give an empty string. Any other index gives a bare file name with no
            ' Template folder path.
            If cmbTemplate.SelectedIndex <= 0 Then Return ""
            Return CStr(cmbTemplate.SelectedItem)
        End Get
    End Property

    Public Sub New()
        lblFileName.Text = "ファイル名"
        lblFileName.SetBounds(12, 15, 80, 12)
        txtFileName.SetBounds(98, 12, 220, 19)
        lblTemplate.Text = "テンプレート"
        lblTemplate.SetBounds(12, 42, 80, 12)
        cmbTemplate.DropDownStyle = ComboBoxStyle.DropDownList
        cmbTemplate.SetBounds(98, 39, 220, 20)
        btnOK.Text = "OK"
        btnOK.SetBounds(162, 72, 75, 23)
        btnCancel.Text = "キャンセル"
        ' Cancel closes the dialog through its own DialogResult. btnOK has none, so OK closes the
        ' form only when btnOK_Click assigns one.
        btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        btnCancel.SetBounds(243, 72, 75, 23)

        cmbTemplate.Items.Add("(なし)")
        Dim folder As String = System.IO.Path.Combine(Application.StartupPath, "Template")
        If System.IO.Directory.Exists(folder) Then
            ' GetFiles lists only the top level of Template, so files in subfolders are not
            ' offered.
            For Each f As String In System.IO.Directory.GetFiles(folder)
                cmbTemplate.Items.Add(System.IO.Path.GetFileName(f))
            Next
        End If
        ' Starting at index 0 makes Template return "" until the user picks a file.
        cmbTemplate.SelectedIndex = 0

        Me.Controls.AddRange(New Control() {lblFileName, txtFileName, lblTemplate, cmbTemplate, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.ClientSize = New System.Drawing.Size(330, 107)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ファイルの作成"
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' With an empty name, DialogResult stays unset and the dialog remains open.
        If txtFileName.Text = "" Then Return
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
