''' <summary>
''' Modal dialog that turns the user's radio button choice and checkbox into a CopyOption and a
''' NonDelete flag. The caller can preset both properties, shows the form, and reads them back after
''' an OK result. Pressing OK writes the chosen values into the backing fields, while Cancel closes
''' the form without changing them.
''' </summary>
Public Class frmMirror

    Private _CopyOption As CopyOption
    Private _NonDelete As Boolean

    Public Property CopyOption() As CopyOption
        Get
            CopyOption = _CopyOption
        End Get
        Set(ByVal Value As CopyOption)
            _CopyOption = Value
        End Set
    End Property

    Public Property NonDelete() As Boolean
        Get
            NonDelete = _NonDelete
        End Get
        Set(ByVal Value As Boolean)
            _NonDelete = Value
        End Set
    End Property

    Private Sub frmMirror_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call InitForm()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' If no radio button is checked, _CopyOption keeps its previous value; the checks are
        ' independent, so a later checked button overrides an earlier one.
        If rdoNewest.Checked = True Then
            _CopyOption = CopyOption.Newest
        End If
        If rdoOverWrite.Checked = True Then
            _CopyOption = CopyOption.OverWirte
        End If
        If rdoOverWrite2.Checked = True Then
            _CopyOption = CopyOption.OverWrite2
        End If
        If rdoSkip.Checked = True Then
            _CopyOption = CopyOption.Skip
        End If
        _NonDelete = chkNonDelete.Checked
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub InitForm()

    End Sub

End Class
