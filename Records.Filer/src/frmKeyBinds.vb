' Dialog for reviewing, importing and exporting key bindings against a working copy instead of the
' live settings. On load the "KeyBinds" group of MyConfig is cloned into _KeyConfig and listed.
' Import reloads that copy from a file, redraws the list and enables Apply, while export saves the
' copy as it stands. Only Apply, after a Yes confirmation, writes the copy back into MyConfig and
' rebuilds the key table; Cancel leaves MyConfig untouched.
Imports Records.RecordsLib

Public Class frmKeyBinds
    ''' <summary>
    ''' Working copy the dialog edits; MyConfig changes only when Apply copies it back.
    ''' </summary>
    Private _KeyConfig As Config

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        If PluginMessage.Show("キーバインドを反映してよろしいですか？", MessageStyle.YesNo, "", Nothing) = MessageResult.Yes Then
            ' The live group is emptied and refilled with clones, so later edits to _KeyConfig do
            ' not reach MyConfig.
            MyConfig("KeyBinds").Clear()
            For Each CurrentGroup As Config In _KeyConfig.Items
                MyConfig("KeyBinds").Add(CType(CurrentGroup.Clone(), Config))
            Next
            ' Runs after the live config is refilled, so the rebuilt table is built from the
            ' applied bindings.
            CreateKeybindTable()

            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        If dlgOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Try
                Dim tmpConfig As Config = MyPlugin.CreateConfig()
                ' On any exception the message below is shown, and Apply and the list are left as
                ' they were before this import.
                _KeyConfig.Load(dlgOpen.FileName, tmpConfig("KeyBinds"), True)

                Call ViewKeyBinds()
                btnApply.Enabled = True
            Catch ex As Exception
                PluginMessage.Show("キーバインドファイルのインポートに失敗しました。", MessageStyle.Error, "", Nothing)
            End Try
        End If
    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        If dlgSave.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Try
                _KeyConfig.Save(dlgSave.FileName)
            Catch ex As Exception
                PluginMessage.Show("キーバインドファイルのエクスポートに失敗しました。", MessageStyle.Error, "", Nothing)
            End Try
        End If
    End Sub

    Private Sub frmKeyBinds_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call InitForm()
    End Sub

    Private Sub InitForm()
        _KeyConfig = CType(MyConfig("KeyBinds").Clone(), Config)
        ' Apply starts disabled and is enabled only by a successful import.
        btnApply.Enabled = False
        Call ViewKeyBinds()
    End Sub

    Private Sub ViewKeyBinds()
        lsvKeyBinds.Items.Clear()

        Dim CommandItem As ConfigItem
        Dim ListText As String
        With _KeyConfig
            ' One row is added per bound modifier slot; a key with every slot empty adds no row.
            For Each KeyBind As Config In .Items
                CommandItem = CType(CObj(PluginApp.KeyList).Item(KeyBind("Key").Value), ConfigItem)
                ' Only the first row for a key shows its text. For example, Normal and Control
                ' both bound give the rows (key text, "") and ("", "Control").
                ListText = CommandItem.Text

                If KeyBind("Normal").Value <> "" Then
                    Call CreateKeyBindItem(ListText, "", CType(KeyBind("Normal").Value, String))
                    ListText = ""
                End If
                If KeyBind("Shift").Value <> "" Then
                    Call CreateKeyBindItem(ListText, "Shift", CType(KeyBind("Shift").Value, String))
                    ListText = ""
                End If
                If KeyBind("Control").Value <> "" Then
                    Call CreateKeyBindItem(ListText, "Control", CType(KeyBind("Control").Value, String))
                    ListText = ""
                End If
                If KeyBind("ShiftControl").Value <> "" Then
                    Call CreateKeyBindItem(ListText, "Shift+Ctrl", CType(KeyBind("ShiftControl").Value, String))
                    ListText = ""
                End If
                If KeyBind("Alt").Value <> "" Then
                    Call CreateKeyBindItem(ListText, "Alt", CType(KeyBind("Alt").Value, String))
                    ListText = ""
                End If
            Next
        End With
    End Sub

    Private Function CreateKeyBindItem(ByVal key As String, ByVal ctrlcode As String, ByVal command As String) As ListViewItem
        Dim tmpCommand As String = ""
        Dim tmpDescription As String = ""
        ' Arguments after the first "(" are dropped for the fallback lookup, so "Cmd(1)" gives
        ' "Cmd".
        Dim tmpFirst As Integer = command.IndexOf("(")
        If tmpFirst >= 0 Then
            tmpCommand = command.Substring(0, tmpFirst)
        Else
            tmpCommand = command
        End If

        ' The full string is tried first; the base name is used if it is not found or has an empty
        ' description.
        Dim Cmd As ConfigItem = MyCommandList.Find(command)
        If Cmd Is Nothing OrElse Cmd.Description.Length = 0 Then
            Cmd = MyCommandList.Find(tmpCommand)
        End If
        If Not Cmd Is Nothing Then
            tmpDescription = Cmd.Description
        Else
            ' Shown when neither lookup finds a command.
            tmpDescription = "-VBScript-"
        End If

        Dim NewItem As ListViewItem = lsvKeyBinds.Items.Add(key)
        NewItem.SubItems.Add(ctrlcode)
        NewItem.SubItems.Add(command)
        NewItem.SubItems.Add(tmpDescription)
        ' The callers in ViewKeyBinds ignore the returned item.
        Return NewItem
    End Function
End Class
