' Runs a modal dialog that collects an archive file name, format, option type, self-extracting
' choice, password and "compress for current" flag, which the caller reads through the public
' properties once DialogResult is OK. Each format change rebuilds the CommonArchive from MyVFS,
' refills the option combo and resets the self-extracting choice, and SetExtension keeps the
' extension label in step. InitForm applies the configured defaults and then any values saved in
' the session. SaveForm writes them back when the user confirms.
Imports Records.RecordsLib

Public Class frmCompress
  Private _Archive As CommonArchive

  ''' <summary>
  ''' The caller sets this before the dialog loads, because InitForm copies it into the text box.
  ''' After OK it holds the typed name plus the extension label, e.g. "backup" and ".zip" give
  ''' "backup.zip".
  ''' </summary>
  Property FileName() As String
  ''' <summary>
  ''' Nothing whenever no checked format is supported by MyVFS.
  ''' </summary>
  ReadOnly Property Archive() As CommonArchive
	  Get
		  Archive = _Archive
	  End Get
  End Property
  ''' <summary>
  ''' The selected combo value with the archive's SFX switch appended, built only in btnOK_Click.
  ''' </summary>
  Property [Option]() As String
	ReadOnly Property Password() As String
	  Get
		  Password = txtOptionPassword.Text
	  End Get
  End Property
  ReadOnly Property CreateForCurrent() As Boolean
	  Get
		  CreateForCurrent = chkCompressForCurrent.Checked
	  End Get
  End Property

  Private Sub frmCompress_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
   Handles MyBase.Load
    InitForm()
  End Sub

  Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
    _FileName = txtFileName.Text & lblExtension.Text

    '必要な情報が揃っているか、チェックする
    If txtFileName.Text.Length = 0 Then
      PluginMessage.Show(GetMessage("NoInputFileNameError"), MessageStyle.Error, "", Nothing)
      Exit Sub
    End If

    ' The combo is bound to a DataTable whose ValueMember is "Value", so SelectedValue is that
    ' column's entry.
    _Option = CStr(cboOptionTypes.SelectedValue)
    If rdoOptionSFXForDos.Checked Then _Option &= _Archive.OptionSFXForDos
    If rdoOptionSFXForWin.Checked Then _Option &= _Archive.OptionSFXForWin

    SaveForm()
    DialogResult = Windows.Forms.DialogResult.OK
    Close()
  End Sub

  Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    DialogResult = Windows.Forms.DialogResult.Cancel
    Close()
  End Sub

  Private Sub rdoFormat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
   Handles rdoFormatLHA.CheckedChanged, rdoFormatZIP.CheckedChanged, rdoFormat7Zip.CheckedChanged, rdoFormatCAB.CheckedChanged, rdoFormatTar.CheckedChanged
    SetVirtualDirectory()
    SetExtension()
  End Sub

  Private Sub rdoOption_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
   Handles rdoOptionSFXForWin.CheckedChanged, rdoOptionSFXForDos.CheckedChanged, rdoOptionSFXNone.CheckedChanged
    SetExtension()
  End Sub

  ''' <summary>
  ''' Checking a format radio below raises rdoFormat_CheckedChanged, which is what builds _Archive
  ''' and fills the combo for that format.
  ''' </summary>
  Private Sub InitForm()
    txtFileName.Text = FileName
	SetVirtualDirectory()
	SetExtension()

	Select Case MyConfig("Archive/DefaultArchive").Value()
	Case "LHA"
	  rdoFormatLHA.Checked = True
	Case "ZIP"
	  rdoFormatZIP.Checked = True
	Case "7-Zip"
	  rdoFormat7Zip.Checked = True
	Case "CAB"
	  rdoFormatCAB.Checked = True
	Case "TAR"
	  rdoFormatTar.Checked = True
	End Select

	If MyConfig("Archive/CompressForCurrent").Value() = True Then chkCompressForCurrent.Checked = True

	' Session values are applied after the configured defaults, so they take precedence. The
	' format must be set before the option index and SFX choice, because every format change
	' resets both in SetVirtualDirectory.
	If CBool(MyConfig("Session/SaveDialogs").Value) Then
	  Const _Plugin As String = "Filer"
	  Const _Dialog As String = "CompressDialog"
	  Dim _str As String
	  _str = PluginApp.Session.GetString(_Plugin, _Dialog & ".DefaultArchive", CStr(MyConfig("Archive/DefaultArchive").Value))
	  Select Case _str
	  Case "LHA"
		rdoFormatLHA.Checked = True
	  Case "ZIP"
		rdoFormatZIP.Checked = True
	  Case "7-Zip"
		rdoFormat7Zip.Checked = True
	  Case "CAB"
		rdoFormatCAB.Checked = True
	  Case "TAR"
		rdoFormatTar.Checked = True
	  End Select
	  ' Falls back to the index the format change just selected when nothing is saved.
	  cboOptionTypes.SelectedIndex = CInt(PluginApp.Session.GetInteger(_Plugin, _Dialog & ".Option", cboOptionTypes.SelectedIndex))
	  _str = PluginApp.Session.GetString(_Plugin, _Dialog & ".SFX", "")
	  Select Case _str
	  Case "None"
		rdoOptionSFXNone.Checked = True
	  Case "DOS"
		rdoOptionSFXForDos.Checked = True
	  Case "Windows"
		rdoOptionSFXForWin.Checked = True
	  End Select
	  chkCompressForCurrent.Checked = PluginApp.Session.GetBool(_Plugin, _Dialog & ".CompressForCurrent", chkCompressForCurrent.Checked)
	End If
  End Sub

  ''' <summary>
  ''' Every value is stored as a string. The option is stored as the combo index, which InitForm
  ''' reads back with GetInteger, and the checkbox is stored as "True" or "False".
  ''' </summary>
  Private Sub SaveForm()
	If CBool(MyConfig("Session/SaveDialogs").Value) Then
	  Const _Plugin As String = "Filer"
	  Const _Dialog As String = "CompressDialog"
	  If rdoFormatLHA.Checked Then
		PluginApp.Session(_Plugin, _Dialog & ".DefaultArchive") = "LHA"
	  End If
	  If rdoFormatZIP.Checked Then
		PluginApp.Session(_Plugin, _Dialog & ".DefaultArchive") = "ZIP"
	  End If
	  If rdoFormat7Zip.Checked Then
		PluginApp.Session(_Plugin, _Dialog & ".DefaultArchive") = "7-Zip"
	  End If
	  If rdoFormatCAB.Checked Then
		PluginApp.Session(_Plugin, _Dialog & ".DefaultArchive") = "CAB"
	  End If
	  If rdoFormatTar.Checked Then
		PluginApp.Session(_Plugin, _Dialog & ".DefaultArchive") = "TAR"
	  End If
	  PluginApp.Session(_Plugin, _Dialog & ".Option") = CStr(cboOptionTypes.SelectedIndex)
	  If rdoOptionSFXNone.Checked Then
		PluginApp.Session(_Plugin, _Dialog & ".SFX") = "None"
	  End If
	  If rdoOptionSFXForDos.Checked Then
		PluginApp.Session(_Plugin, _Dialog & ".SFX") = "DOS"
	  End If
	  If rdoOptionSFXForWin.Checked Then
		PluginApp.Session(_Plugin, _Dialog & ".SFX") = "Windows"
	  End If
	  PluginApp.Session(_Plugin, _Dialog & ".CompressForCurrent") = CStr(chkCompressForCurrent.Checked)
	End If
  End Sub

  ''' <summary>
  ''' Format radios are only ever enabled here, never disabled, and only when MyVFS reports support
  ''' for them. The ElseIf chain takes the first checked radio whose format is supported.
  ''' </summary>
  Private Sub SetVirtualDirectory()
	If MyVFS.SupportedUNLHA Then rdoFormatLHA.Enabled = True
	If MyVFS.SupportedUNZIP Then rdoFormatZIP.Enabled = True
	If MyVFS.SupportedSEVENZIP Then rdoFormat7Zip.Enabled = True
	If MyVFS.SupportedCAB Then rdoFormatCAB.Enabled = True
	If MyVFS.SupportedTAR Then rdoFormatTar.Enabled = True

	If rdoFormatLHA.Checked And MyVFS.SupportedUNLHA Then
	  _Archive = MyVFS.CreateVirtualDirectory("LHA")
	ElseIf rdoFormatZIP.Checked And MyVFS.SupportedUNZIP Then
	  _Archive = MyVFS.CreateVirtualDirectory("ZIP")
	ElseIf rdoFormat7Zip.Checked And MyVFS.SupportedSEVENZIP Then
	  ' The 7-Zip radio maps to the key "7Z", not to the label text "7-Zip" used in the config and
	  ' session.
	  _Archive = MyVFS.CreateVirtualDirectory("7Z")
	ElseIf rdoFormatCAB.Checked And MyVFS.SupportedCAB Then
	  _Archive = MyVFS.CreateVirtualDirectory("CAB")
	ElseIf rdoFormatTar.Checked And MyVFS.SupportedTAR Then
	  _Archive = MyVFS.CreateVirtualDirectory("TAR")
	Else
	  _Archive = Nothing
	  grpFormat.Enabled = False
	  grpOption.Enabled = False
	  txtFileName.Enabled = False
	  btnOK.Enabled = False
	  Exit Sub
	End If

    grpFormat.Enabled = True
    grpOption.Enabled = True
    txtFileName.Enabled = True
    btnOK.Enabled = True

    cboOptionTypes.ValueMember = "Value"
    cboOptionTypes.DisplayMember = "Text"
    cboOptionTypes.DataSource = _Archive.GetTypes().CreateDataTable()
    cboOptionTypes.SelectedValue = _Archive.GetTypes().GetDefaultItem().Value
    ' Resetting to None raises rdoOption_CheckedChanged, which recomputes the extension for the
    ' new format.
    rdoOptionSFXNone.Checked = True
    ' An empty switch string means the archive cannot produce that kind of self-extractor, so its
    ' radio button is disabled.
    If _Archive.OptionSFXForDos.Length > 0 Then
      rdoOptionSFXForDos.Enabled = True
    Else
      rdoOptionSFXForDos.Enabled = False
    End If
    If _Archive.OptionSFXForWin.Length > 0 Then
      rdoOptionSFXForWin.Enabled = True
    Else
      rdoOptionSFXForWin.Enabled = False
    End If
    txtOptionPassword.Enabled = _Archive.SupportedPassword
  End Sub

  Private Sub SetExtension()
    Dim _extension As String = ""

    ' A self-extracting archive always gets ".exe", whatever the format. With no format checked,
    ' the label becomes empty.
    If rdoOptionSFXForDos.Checked Or rdoOptionSFXForWin.Checked Then
      _extension = ".exe"
    Else
      If rdoFormatLHA.Checked Then _extension = ".lzh"
      If rdoFormatZIP.Checked Then _extension = ".zip"
      If rdoFormat7Zip.Checked Then _extension = ".7z"
      If rdoFormatCAB.Checked Then _extension = ".cab"
      If rdoFormatTar.Checked Then _extension = ".tar"
    End If

    lblExtension.Text = _extension
  End Sub

End Class
