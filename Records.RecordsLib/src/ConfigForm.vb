''' <summary>
''' プラグインの設定画面. 設定の複製を ConfigEditor2 で編集し、OK で元の設定に書き戻します.
''' </summary>
Public Class ConfigForm
    Inherits Form

    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button
    Private cfgEdit As New ConfigEditor2
    Private _Config As Config

    Public Sub New()
        Me.Text = "設定"
        Me.ClientSize = New Size(780, 480)
        Me.StartPosition = FormStartPosition.CenterParent
        btnOK.Text = "OK"
        btnCancel.Text = "キャンセル"
        btnOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnOK.SetBounds(600, 448, 80, 24)
        btnCancel.SetBounds(690, 448, 80, 24)
        cfgEdit.SetBounds(0, 0, 780, 440)
        cfgEdit.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.Controls.AddRange(New Control() {cfgEdit, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    ''' <summary>
    ''' The editor works on a clone, so edits dropped by Cancel never reach the caller's config. The
    ''' original is kept so that OK can write back into it.
    ''' </summary>
    Public Sub LoadConfig(ByVal config As Config, ByVal template As Config)
        _Config = config
        cfgEdit.LoadConfig(CType(config.Clone, Config), template)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Load copies the edited clone into the original only when Modified is set, so OK with no
        ' edits leaves the original untouched.
        If cfgEdit.Config.Modified Then
            _Config.Load(cfgEdit.Config)
        End If
        ' Setting DialogResult is what closes the modal form, because btnOK has no DialogResult of
        ' its own.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub
End Class
