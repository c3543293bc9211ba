' Builds and handles a settings dialog with three concerns: a custom data folder stored in the
' session, editing a clone of the app config, and per-plugin settings. InitForm fills the controls
' from PluginApp. The OK button commits the data path and any edited config. A data-path change
' can copy files and restart the app. _UpdateConfig records whether anything was applied, so even
' Cancel returns OK to the caller after a plugin's own settings dialog was accepted.
Imports Records.RecordsLib

Public Class frmConfig

	Private Sub frmConfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		Call InitForm()
	End Sub

	Private Sub lstPlugins_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPlugins.SelectedIndexChanged
		If lstPlugins.SelectedIndex >= 0 Then
			' The list leaves the Filer out, so its index counts only the other plugins.
			If PluginApp.Plugins.FindAll(Function(ap) ap.Name <> "Filer")(lstPlugins.SelectedIndex).HasConfig Then
				btnPluginConfig.Enabled = True
			Else
				btnPluginConfig.Enabled = False
			End If
		End If
	End Sub

	Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
		Help.ShowHelp(New Windows.Forms.Control, Application.StartupPath & "\Records.chm")
	End Sub

	Private Sub btnPluginConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPluginConfig.Click
		' Counts only non-Filer plugins, so iCnt lines up with the list box index.
		Dim iCnt As Integer = 0
		For Each ap As Plugin In PluginApp.Plugins
			If ap.Name <> "Filer" Then
				If lstPlugins.SelectedIndex = iCnt Then
					If ap.ShowConfig() = Windows.Forms.DialogResult.OK Then
						_UpdateConfig = True
					End If
				End If
				iCnt += 1
			End If
		Next
	End Sub

	Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
		' Read before overwriting so a real change can be detected.
		Dim sOldPath As String = PluginApp.Session("Records", "DataPath")
		Dim sTmp As String = ""
		If chkSavePath.Checked Then
			PluginApp.Session("Records", "DataPath") = txtSavePath.Text
		Else
			PluginApp.Session("Records", "DataPath") = ""
		End If
		sTmp = PluginApp.Session("Records", "DataPath")

		' Everything below runs only when the stored path actually changed.
		If sOldPath <> sTmp Then
			Call Common.ExitApplication()
			If sTmp <> "" Then
				Dim fcOldItems As FileItemCollection = New FileItemCollection(sTmp, "*", False)
				Dim fcNewItems As FileItemCollection = New FileItemCollection(Application.UserAppDataPath, "*", False)
				' Offers to copy only when the user app-data folder holds more than one item and
				' the chosen folder is empty.
				If fcNewItems.Count > 1 And fcOldItems.Count = 0 Then
					If PluginMessage.Show("現在の設定を新しいパスに出力しますか？", MessageStyle.YesNo, "", Nothing) = MessageResult.Yes Then
						For Each fiItem As FileItem In fcNewItems
							' The session file is skipped; only the other files are copied to the
							' new folder.
							If fiItem.FileName <> "Records.session" Then
								PluginApp.VFS.Copy(fiItem.FullName, PluginApp.VFS.Combine(sTmp, fiItem.FileName))

							End If
						Next
					End If
				End If
			End If
			' If the user declines the restart, execution falls through and still saves any edited
			' config.
			If PluginMessage.Show("設定が変更されました。再起動しますか？", MessageStyle.YesNo, "", Nothing) = MessageResult.Yes Then
				Application.Restart()
				End
			End If
		End If

		If cfgEdit.Config.Modified Then
			' cfgEdit works on a clone, so the live config changes only here.
			PluginApp.Config.Load(cfgEdit.Config)
			_UpdateConfig = True
		End If

		DialogResult = Windows.Forms.DialogResult.OK
		Me.Close()
	End Sub

	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		' Returns OK if a plugin's settings were accepted earlier, even though the dialog was
		' cancelled.
		If _UpdateConfig Then
			DialogResult = Windows.Forms.DialogResult.OK
			Me.Close()
		Else
			DialogResult = Windows.Forms.DialogResult.Cancel
			Me.Close()
		End If
	End Sub


	Private Sub chkSavePath_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSavePath.CheckedChanged
		If chkSavePath.Checked Then
			txtSavePath.Enabled = True
			btnSavePath.Enabled = True
		Else
			txtSavePath.Enabled = False
			btnSavePath.Enabled = False
		End If
	End Sub

	Private Sub btnSavePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSavePath.Click
		dlgSavePath.SelectedPath = txtSavePath.Text
		If dlgSavePath.ShowDialog() = Windows.Forms.DialogResult.OK Then
			txtSavePath.Text = dlgSavePath.SelectedPath
		End If
	End Sub

	Private Sub InitForm()
		Dim iCnt As Integer = 0
		Dim sInitSession As String = System.IO.Path.Combine(Application.StartupPath, "Records.session")
		If PluginApp.Session("Records", "DataPath") <> "" Then
			chkSavePath.Checked = True
			txtSavePath.Text = PluginApp.Session("Records", "DataPath")
		Else
			chkSavePath.Checked = False
			txtSavePath.Text = ""
		End If
		tabConfig.SelectedIndex = 1
		' When the session file is the default one beside the executable, the data-path option is
		' locked and the first tab is removed.
		If sInitSession = PluginApp.SessionFile Then
			chkSavePath.Enabled = False
			tabConfig.TabPages.RemoveAt(0)
		End If
		' Called directly because setting Checked to its current value raises no event, so the
		' enabled states might not otherwise sync.
		Call chkSavePath_CheckedChanged(Nothing, Nothing)

		Me.cfgEdit.LoadConfig(CType(PluginApp.Config.Clone, Config), Common.TemplateConfig)

		For Each ap As Plugin In PluginApp.Plugins
			If ap.Name <> "Filer" Then
				' iCnt counts every plugin, including Filer, so it indexes PluginApp.Plugins
				' directly.
				lstPlugins.Items.Add(ap.Name & "(" & PluginApp.Plugins.Item(iCnt).Description & ")")
			End If
			iCnt += 1
		Next

		_UpdateConfig = False
	End Sub

	''' <summary>
	''' Set by accepted plugin or config edits, and reset at the end of InitForm.
	''' </summary>
	Private _UpdateConfig As Boolean
End Class
