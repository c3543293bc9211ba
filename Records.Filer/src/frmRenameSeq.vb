' Collects the settings for a sequential rename: a name pattern, case options for the base name
' and the extension, a start number and an increment. On load, InitForm restores the last-used
' values from the Filer session when dialog saving is enabled, and a FileName the caller set
' beforehand then replaces the restored pattern. The OK handler validates the inputs, copies them
' into the public properties, persists them through SaveForm and closes with OK. Cancel closes
' without touching the properties or the session, so callers should read the properties only after
' an OK result.
Imports Records.RecordsLib
Public Class frmRenameSeq

#Region " プロパティ "
    ''' <summary>
    ''' Set before showing the dialog to prefill the pattern box. After OK it holds the pattern that
    ''' was entered.
    ''' </summary>
    Property FileName() As String = ""
    ''' <summary>
    ''' Holds 0 to 3 for the buttons None, Upper, Lower and Cap, in that order. The session stores
    ''' the same choice one higher, 1 to 4.
    ''' </summary>
    Property BaseOption() As Integer
    Property ExtOption() As Integer
    ''' <summary>
    ''' After OK this is the start number, which is 0 or more.
    ''' </summary>
    Property NoOption() As Integer
    ''' <summary>
    ''' After OK this is the increment, which is 1 or more.
    ''' </summary>
    Property AddOption() As Integer
#End Region
#Region " フォームロード "
    Private Sub frmRenameSeq_Load( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Load
        InitForm()
    End Sub
#End Region
#Region " OKボタンクリック "
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' An empty pattern is rejected before any other control is read.
        If cboFileName.Text.Length = 0 Then
            PluginMessage.Show(GetMessage("RuleNotInput").Text, MessageStyle.ErrorStyle, "", Nothing)
            Exit Sub
        End If
        _FileName = cboFileName.Text
        If rdoBaseNone.Checked Then _BaseOption = 0
        If rdoBaseUpper.Checked Then _BaseOption = 1
        If rdoBaseLower.Checked Then _BaseOption = 2
        If rdoBaseCap.Checked Then _BaseOption = 3
        If rdoExtNone.Checked Then _ExtOption = 0
        If rdoExtUpper.Checked Then _ExtOption = 1
        If rdoExtLower.Checked Then _ExtOption = 2
        If rdoExtCap.Checked Then _ExtOption = 3
        ' TryParse writes the parsed number straight into the property's backing field.
        If Not Integer.TryParse(txtStartNum.Text, _NoOption) Then
            PluginMessage.Show( _
                GetMessage("NotNumericError", "開始番号").Text, MessageStyle.ErrorStyle, "", Nothing)
            Exit Sub
        End If
        If _NoOption < 0 Then
            PluginMessage.Show( _
                GetMessage("InvalidValue", "開始番号", "0以上の値を入力して下さい。").Text, _
                MessageStyle.ErrorStyle, "", Nothing)
            Exit Sub
        End If
        If Not Integer.TryParse(txtAddNum.Text, _AddOption) Then
            PluginMessage.Show( _
                GetMessage("NotNumericError", "増分").Text, MessageStyle.ErrorStyle, "", Nothing)
            Exit Sub
        End If
        ' Unlike the start number, the increment may not be 0.
        If _AddOption <= 0 Then
            PluginMessage.Show( _
                GetMessage("InvalidValue", "増分", "1以上の値を入力して下さい。").Text, _
                MessageStyle.ErrorStyle, "", Nothing)
            Exit Sub
        End If
        ' Saving happens only after every check has passed, so rejected input never reaches the
        ' session.
        SaveForm()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
#End Region
#Region " キャンセルボタンクリック "
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
#End Region
#Region " ダイアログ初期化 "
    Private Sub InitForm()
        ' When SaveDialogs is off, the controls keep their designer values and only the caller's
        ' FileName can change them.
        If CBool(MyConfig("Session/SaveDialogs").Value) Then
            cboFileName.Text = _
                PluginApp.Session.GetString( _
                "Filer", "RenameSequenceDialog.FileName", "File<No:0000>.ext")
            Dim BaseOption As String
            ' The stored value is 1-based. For example, a stored 2 checks Upper, and OK then turns
            ' that into BaseOption 1. A value outside 1 to 4 checks no button here.
            BaseOption = PluginApp.Session.GetInteger("Filer", "RenameSequenceDialog.Base", 1)
            Select Case BaseOption
                Case 1
                    rdoBaseNone.Checked = True
                Case 2
                    rdoBaseUpper.Checked = True
                Case 3
                    rdoBaseLower.Checked = True
                Case 4
                    rdoBaseCap.Checked = True
            End Select
            Dim ExtOption As String
            ExtOption = PluginApp.Session.GetInteger("Filer", "RenameSequenceDialog.Ext", 1)
            Select Case ExtOption
                Case 1
                    rdoExtNone.Checked = True
                Case 2
                    rdoExtUpper.Checked = True
                Case 3
                    rdoExtLower.Checked = True
                Case 4
                    rdoExtCap.Checked = True
            End Select
            ' The numbers are restored as raw text, so they are validated only when OK is pressed.
            txtStartNum.Text = _
                PluginApp.Session.GetString( _
                "Filer", "RenameSequenceDialog.StartNum", "1")
            txtAddNum.Text = _
                PluginApp.Session.GetString( _
                "Filer", "RenameSequenceDialog.AddNum", "1")
        End If
        ' This runs whatever the session setting is, so a non-empty FileName from the caller wins
        ' over the restored pattern.
        If _FileName.Length > 0 Then cboFileName.Text = _FileName
    End Sub
#End Region
#Region " ダイアログ保存 "
    Private Sub SaveForm()
        If CBool(MyConfig("Session/SaveDialogs").Value) Then
            ' The options are written in the same 1-to-4 coding that InitForm reads back.
            PluginApp.Session("Filer", "RenameSequenceDialog.FileName") = cboFileName.Text
            If rdoBaseNone.Checked Then _
                PluginApp.Session("Filer", "RenameSequenceDialog.Base") = "1"
            If rdoBaseUpper.Checked Then _
                PluginApp.Session("Filer", "RenameSequenceDialog.Base") = "2"
            If rdoBaseLower.Checked Then _
                PluginApp.Session("Filer", "RenameSequenceDialog.Base") = "3"
            If rdoBaseCap.Checked Then _
                PluginApp.Session("Filer", "RenameSequenceDialog.Base") = "4"
            If rdoExtNone.Checked Then _
                PluginApp.Session("Filer", "RenameSequenceDialog.Ext") = "1"
            If rdoExtUpper.Checked Then _
                PluginApp.Session("Filer", "RenameSequenceDialog.Ext") = "2"
            If rdoExtLower.Checked Then _
                PluginApp.Session("Filer", "RenameSequenceDialog.Ext") = "3"
            If rdoExtCap.Checked Then _
                PluginApp.Session("Filer", "RenameSequenceDialog.Ext") = "4"
            ' The numbers are stored as the text that has just passed validation.
            PluginApp.Session("Filer", "RenameSequenceDialog.StartNum") = txtStartNum.Text
            PluginApp.Session("Filer", "RenameSequenceDialog.AddNum") = txtAddNum.Text
        End If
    End Sub
#End Region

End Class
