''' <summary>
''' Modal dialog for naming a shortcut to a path. The caller sets ShortCutKey, ShortCutName and Path
''' before showing it, Load copies them into the text boxes and the path label, and OK copies the
''' trimmed key and name back. Path is only displayed and is never updated from the form.
''' </summary>
Public Class frmPathRegister

    Private _ShortCutKey As String = ""
    Private _ShortCutName As String = ""
    Private _Path As String = ""

    Public Property ShortCutKey() As String
        Get
            ShortCutKey = _ShortCutKey
        End Get
        Set(ByVal Value As String)
            _ShortCutKey = Value
        End Set
    End Property

    Public Property ShortCutName() As String
        Get
            ShortCutName = _ShortCutName
        End Get
        Set(ByVal Value As String)
            _ShortCutName = Value
        End Set
    End Property

    Public Property Path() As String
        Get
            Path = _Path
        End Get
        Set(ByVal Value As String)
            _Path = Value
        End Set
    End Property

    Private Sub frmSort_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call InitForm()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' A name that is empty or only whitespace shows a warning and keeps the dialog open with
        ' no DialogResult set, so the stored values stay unchanged.
        If txtShortcutName.Text.Trim.Length = 0 Then
            RecordsLib.PluginMessage.Show(GetMessage("EmptyRegisterName"), RecordsLib.MessageStyle.Warning, "", Nothing)
            Exit Sub
        End If
        ' The key may be empty; only the name is required.
        _ShortCutKey = txtShortcutKey.Text.Trim
        _ShortCutName = txtShortcutName.Text.Trim
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub InitForm()
        txtShortcutKey.Text = _ShortCutKey
        txtShortcutName.Text = _ShortCutName
        lblPath.Text = _Path
    End Sub

End Class
