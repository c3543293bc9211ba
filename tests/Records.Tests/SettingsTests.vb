Imports System.Linq
Imports System.Threading
Imports System.Windows.Forms
Imports Records.RecordsLib
Imports Records.Filer

''' <summary>
''' Opens two Filer tabs from the first Home menu item. It closes them with two different menu
''' commands, then checks that loading a control name no plugin exports leaves the tab count as it
''' was.
''' </summary>
Public Class TabsTests
    <Fact>
    Public Sub RecordsMenuOpensFilerTabsAndClosingOneShowsTheNext()
        App.Start()
        Dim main As frmMain = CType(PluginApp.Form, frmMain)
        App.Run(Sub()
                    ' The tab count is read before any click, so each assertion below is relative
                    ' and holds however many tabs earlier tests left open.
                    Dim count As Integer = main.tabMain.TabCount
                    Dim item As ToolStripMenuItem = CType(main.mnuHome.DropDownItems(0), ToolStripMenuItem)
                    ' The item is checked to be the Ctrl+N entry before it is clicked, so a
                    ' reordered Home menu fails here instead of clicking something else.
                    Assert.Equal(Keys.Control Or Keys.N, item.ShortcutKeys)
                    item.PerformClick()
                    item.PerformClick()
                    ' Each click must add exactly one tab, and the two new tabs sit at indexes
                    ' count and count + 1.
                    Assert.Equal(count + 2, main.tabMain.TabCount)
                    ' The first new tab is neither the last nor anyone's parent: closing it (Ctrl+F4)
                    ' must still leave a tab on show.
                    main.tabMain.SelectedIndex = count
                    ' mnuHome_ClosePlugin acts on the selected tab, so selecting index count first
                    ' makes it close the first new tab.
                    main.mnuHome_ClosePlugin.PerformClick()
                    Assert.Equal(count + 1, main.tabMain.TabCount)
                    Assert.True(main.tabMain.SelectedTab.Visible)
                    ' After the close, the tab left on show must hold the control PluginApp
                    ' reports as active, so the active control follows the tab that is shown.
                    Assert.Same(main.tabMain.SelectedTab.Controls(0), PluginApp.ActiveControl)
                    main.tabMain.SelectedIndex = count
                    ' The second new tab has moved down to index count, so mnuClose closes it and
                    ' the count returns to its starting value.
                    main.mnuClose.PerformClick()
                    Assert.Equal(count, main.tabMain.TabCount)
                    ' A type no plugin exports opens no tab.
                    PluginApp.Plugins.LoadControl("NoSuchControl")
                    Assert.Equal(count, main.tabMain.TabCount)
                    ' Index 0 is selected again so the window is not left on a tab this test
                    ' chose.
                    main.tabMain.SelectedIndex = 0
                End Sub)
    End Sub
End Class

''' <summary>
''' Changes go through the dialog's OK, as a user's would. Each test that changes shared settings
''' puts them back in a Finally through the same path, so later tests see the starting values.
''' </summary>
Public Class SettingsTests
    ''' <summary>Opens the settings as Shift+F1 does, edits the copy in the dialog and presses OK.</summary>
    Private Shared Sub Configure(ByVal edit As Action(Of Config))
        ' Any window other than frmConfig is closed so the command can return, and its title is
        ' kept so that Assert.Empty names the unexpected window in its failure.
        Dim others As New List(Of String)
        App.Command("ConfigDialog", Sub(form)
                                        If TypeOf form Is frmConfig Then
                                            ' Only the edited copy changes here; the tests then
                                            ' check that pressing OK carried it into
                                            ' PluginApp.Config and into the running Filer.
                                            edit(CType(form, frmConfig).cfgEdit.Config)
                                            CType(form, frmConfig).btnOK.PerformClick()
                                        Else
                                            others.Add(form.Text)
                                            form.Close()
                                        End If
                                    End Sub)
        Assert.Empty(others)
    End Sub

    <Fact>
    Public Sub OkAppliesToTheFilerAndTheSavedFileLoadsBackAgainstTheTemplate()
        App.Start()
        Dim filer As Plugin = PluginApp.Plugins.FindPlugin("Filer")
        Dim main As frmMain = CType(PluginApp.Form, frmMain)
        ' The starting column count lets the assertions stay relative, and it tells the cleanup
        ' that the added column sits at index count.
        Dim count As Integer = PluginApp.Config("View/Columns").Items.Count
        Configure(Sub(cfg)
                      ' The new column is a clone of the first one, so it has every field the
                      ' template expects. Add puts it at the end, which is index count.
                      cfg("View/Columns").Add(CType(cfg("View/Columns").Items(0).Clone, Config))
                      cfg("Visible/Statusbar").Value = False
                  End Sub)
        Try
            ' The Filer's own column list must grow too, not only the Config, which shows that OK
            ' applied the setting to the running pane.
            Assert.Equal(count + 1, App.Run(Function() App.Script.Current.Columns.Count))
            Assert.False(App.Run(Function() main.stsMain.Visible))
            Dim file As String = Path.Combine(App.MakeFolder(), "RecordsFiler.config")
            PluginApp.Config.Save(file)
            ' The saved file is loaded into a clone of filer.Template. The clone receives the
            ' loaded values, and filer.Template itself is passed only as the template argument.
            Dim loaded As Config = CType(filer.Template.Clone, Config)
            loaded.Load(file, filer.Template, True)
            ' Both the extra list row and the turned-off flag must survive the round trip through
            ' the file.
            Assert.Equal(count + 1, loaded("View/Columns").Items.Count)
            Assert.False(CBool(loaded("Visible/Statusbar").Value))
        Finally
            ' RemoveAt(count) drops exactly the column added above, and going through the dialog
            ' brings the Filer and the status bar back the same way they were changed.
            Configure(Sub(cfg)
                          cfg("View/Columns").RemoveAt(count)
                          cfg("Visible/Statusbar").Value = True
                      End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub AnExportedCategoryImportsBackWithItsListRows()
        App.Start()
        ' The category is taken from a clone of the whole Config, so the export works without
        ' touching the live RegisteredPaths list.
        Dim paths As Config = CType(PluginApp.Config.Clone, Config)("RegisteredPaths")
        ' The new row is a clone of the first row, so it keeps every field; only Name is changed,
        ' so the row can be told apart after import.
        Dim row As Config = paths.Add(CType(paths.Items(0).Clone, Config))
        row("Name").Value = "テスト"
        Dim file As String = Path.Combine(App.MakeFolder(), "登録ディレクトリ.export")
        paths.Save(file)
        Dim imported As Config = CType(PluginApp.Config.Clone, Config)("RegisteredPaths")
        ' imported is emptied first, so its row count after Load comes from the file alone.
        ' TemplateConfig(paths.Path) gives Load the shape of the category's rows.
        imported.Clear()
        imported.Load(file, Records.Common.TemplateConfig(paths.Path), False)
        Assert.Equal(paths.Items.Count, imported.Items.Count)
        ' The added row was last when exported and must still be last, with its non-ASCII name
        ' unchanged.
        Assert.Equal("テスト", imported.Items(paths.Items.Count - 1)("Name").Value)

        ' Imported from the category menu, the rebuilt tree keeps a node selected for the panel
        ' and the menu.
        Dim editor As ConfigEditor2 = Nothing
        ' editor and selected are set inside the callback and read only after App.Command has
        ' returned.
        Dim selected As TreeNode = Nothing
        ' The one callback answers every window the command opens. frmConfig starts the import, a
        ' MessageForm is closed, and any other window is driven as the open file dialog.
        App.Command("ConfigDialog", Sub(form)
                                        If TypeOf form Is frmConfig Then
                                            editor = CType(form, frmConfig).cfgEdit
                                            ' The RegisteredPaths node is looked up by the Name of
                                            ' the Config in its Tag, among the children of the
                                            ' first root node, so that the import targets that
                                            ' category.
                                            editor.trvCategory.SelectedNode = editor.trvCategory.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) CType(n.Tag, Config).Name = "RegisteredPaths")
                                            editor.mnuCategory_Import.PerformClick()
                                            ' selected is read after the import has rebuilt the
                                            ' tree. The final Assert.Same fails if it is Nothing
                                            ' or if it belongs to some other TreeView.
                                            selected = editor.trvCategory.SelectedNode
                                            ' Cancel closes the dialog without applying anything
                                            ' the import changed.
                                            CType(form, frmConfig).btnCancel.PerformClick()
                                        ElseIf TypeOf form Is MessageForm Then
                                            form.Close()
                                        Else
                                            ' Mono's open file dialog
                                            Dim field As Func(Of String, Object) = Function(name) GetType(FileDialog).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(editor.dlgOpen)
                                            CType(field("fileNameComboBox"), ComboBox).Text = file
                                            CType(field("openSaveButton"), Button).PerformClick()
                                        End If
                                    End Sub)
        Assert.Same(editor.trvCategory, selected.TreeView)
    End Sub

    ''' <summary>
    ''' This plugin does not override CreateConfig, so the test expects the plugin-settings button
    ''' to be disabled for it.
    ''' </summary>
    Private Class PluginWithoutSettings
        Inherits Plugin
    End Class

    ''' <summary>
    ''' This plugin has one category with one value, Size, starting at 10; the test sets it to 42
    ''' through the plugin's own settings window.
    ''' </summary>
    Private Class PluginWithSettings
        Inherits Plugin
        Public Overrides Function CreateConfig() As Config
            Dim cfg As New Config
            cfg.AddCategory("General", "全般").Add("Size", "大きさ", 10)
            Return cfg
        End Function
    End Class

    <Fact>
    Public Sub PluginTabOpensTheOwnSettingsOfThePluginChosen()
        App.Start()
        Dim bare As New PluginWithoutSettings, own As New PluginWithSettings
        For Each p As Plugin In New Plugin() {bare, own}
            ' Both plugins get the test assembly as FileName before InitializePlugin, and then
            ' they are added to the plugin list the dialog shows.
            p.FileName = GetType(SettingsTests).Assembly.Location
            p.InitializePlugin()
            PluginApp.Plugins.Add(p)
        Next
        Dim enabled As New List(Of Boolean)
        Try
            App.Command("ConfigDialog", Sub(form)
                                            If TypeOf form Is frmConfig Then
                                                Dim frm As frmConfig = CType(form, frmConfig)
                                                frm.tabConfig.SelectedTab = CType(frm.lstPlugins.Parent, TabPage)
                                                ' The last two list rows are read as bare and then
                                                ' own, in the order they were added. The expected
                                                ' {False, True} means the settings button is enabled
                                                ' only for the plugin with settings.
                                                For i As Integer = frm.lstPlugins.Items.Count - 2 To frm.lstPlugins.Items.Count - 1
                                                    frm.lstPlugins.SelectedIndex = i
                                                    enabled.Add(frm.btnPluginConfig.Enabled)
                                                Next
                                                ' The loop ends with own selected, so this click
                                                ' opens own's settings window, which the Else branch
                                                ' answers.
                                                frm.btnPluginConfig.PerformClick()
                                                frm.btnCancel.PerformClick()
                                            Else
                                                ' The plugin's settings window is found by its
                                                ' contents: its single ConfigEditor2 is edited, and
                                                ' the button whose text is OK is clicked.
                                                form.Controls.OfType(Of ConfigEditor2)().Single().Config("General/Size").Value = 42
                                                form.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                                            End If
                                        End Sub)
        Finally
            ' Both plugins are removed even if the dialog fails, so later tests see the original
            ' plugin list.
            PluginApp.Plugins.Remove(bare)
            PluginApp.Plugins.Remove(own)
        End Try
        Assert.Equal(New Boolean() {False, True}, enabled)
        ' 42 must have reached own.Config, which shows that OK in the plugin window wrote through
        ' while the main dialog was cancelled.
        Assert.Equal(42, CInt(own.Config("General/Size").Value))
    End Sub

    <Fact>
    Public Sub ThemeBarsTabsAndFullScreenFollowTheSettings()
        App.Start()
        Dim main As frmMain = CType(PluginApp.Form, frmMain)
        Dim names As String() = {"View/Theme", "Visible/Toolbar", "Tab/MultiLine"}
        ' before lines up index by index with names, so the Finally puts back exactly these three
        ' values.
        Dim before As Object() = Array.ConvertAll(names, Function(n) PluginApp.Config(n).Value)
        Configure(Sub(cfg)
                      cfg("View/Theme").Value = "XP"
                      cfg("Visible/Toolbar").Value = False
                      cfg("Tab/MultiLine").Value = True
                  End Sub)
        Try
            App.Run(Sub()
                        Assert.Equal(PluginApp.VisualStyles.XPStyle, PluginApp.VisualStyle)
                        ' The XP theme shows up twice: as PluginApp.VisualStyle and as the main
                        ' menu's System render mode.
                        Assert.Equal(ToolStripRenderMode.System, main.mnuMain.RenderMode)
                        Assert.False(main.tlsMain.Visible)
                        Assert.True(main.tabMain.Multiline)
                        ' The active control is captured before full screen so its parent can be
                        ' followed through both changes.
                        Dim filer As PluginControl = PluginApp.ActiveControl
                        main.FullScreen = True
                        ' Full screen moves the control from its tab onto the form itself, removes
                        ' the border and hides tabMain.
                        Assert.Same(main, filer.Parent)
                        Assert.Equal(FormBorderStyle.None, main.FormBorderStyle)
                        Assert.False(main.tabMain.Visible)
                        main.FullScreen = False
                        ' Leaving full screen puts the control back into a TabPage and restores
                        ' the Sizable border.
                        Assert.IsType(Of TabPage)(filer.Parent)
                        Assert.Equal(FormBorderStyle.Sizable, main.FormBorderStyle)
                    End Sub)
        Finally
            Configure(Sub(cfg)
                          For i As Integer = 0 To names.Length - 1
                              cfg(names(i)).Value = before(i)
                          Next
                      End Sub)
        End Try
    End Sub
End Class

Public Class MessageTests
    <Fact>
    Public Sub EachStyleTheCallersUseShowsItsButtonsAndAnswers()
        App.Start()
        ' Each case gives a style, the texts of its visible buttons from left to right joined by
        ' "|", and the Result expected when btn1 is clicked.
        Dim cases As (Style As MessageStyle, Buttons As String, Result As MessageResult)() = {
            (MessageStyle.OK Or MessageStyle.Error, "OK", MessageResult.OK),
            (MessageStyle.Exclamation, "OK", MessageResult.OK),
            (MessageStyle.OKCancel, "OK|キャンセル", MessageResult.OK),
            (MessageStyle.YesNo Or MessageStyle.Question, "はい(&Y)|いいえ(&N)", MessageResult.Yes),
            (MessageStyle.YesNoAllNone, "はい(&Y)|いいえ(&N)|キャンセル", MessageResult.YesAll),
            (MessageStyle.InputBoxWithFileReference, "OK|キャンセル", MessageResult.OK)}
        App.Run(Sub()
                    For Each c In cases
                        ' A fresh MessageForm is shown for each case, so no state from one style
                        ' carries into the next.
                        Dim frm As New MessageForm
                        frm.Style = c.Style
                        frm.Message = "?"
                        frm.Show()
                        ' Only visible buttons are taken, in btn1, btn2, btn3 order, so the joined
                        ' text shows both which buttons appear and their order.
                        Dim shown = {frm.btn1, frm.btn2, frm.btn3}.Where(Function(b) b.Visible).Select(Function(b) b.Text)
                        Assert.Equal(c.Buttons, String.Join("|", shown))
                        Assert.Equal(c.Style = MessageStyle.InputBoxWithFileReference, frm.btnReference.Visible)
                        ' Shift ticks "すべてに適用" in the styles that have it.
                        frm.chk1.Checked = frm.chk1.Visible
                        frm.btn1.PerformClick()
                        ' chk1 is ticked only where it is shown, which is how the YesNoAllNone
                        ' case gets YesAll from the same btn1 that gives Yes in the YesNo case.
                        Assert.Equal(c.Result, frm.Result)
                    Next
                End Sub)
    End Sub

    <Fact>
    Public Sub AWorkerThreadsSearchIsShownByTheMainWindowAndItsArrowSearchesOn()
        App.Start()
        Dim asked As New List(Of MessageResult)
        Dim typed As String = Nothing
        Dim worker As New Thread(Sub()
                                     ' IncrementalSearch is called off the program's thread; the
                                     ' form it shows must still be found on the program's thread
                                     ' through Application.OpenForms.
                                     typed = PluginMessage.IncrementalSearch("ファイル名",
                                         Sub(value As String, top As Boolean)
                                         End Sub,
                                         Sub(value As String, top As Boolean, result As MessageResult) asked.Add(result))
                                 End Sub)
        worker.Start()
        Dim frm As MessageForm = Nothing
        ' The loop polls up to 101 times, 100 ms apart, which gives the worker about ten seconds
        ' to put its form on screen.
        For i As Integer = 0 To 100
            frm = App.Run(Function() Application.OpenForms.OfType(Of MessageForm)().FirstOrDefault(Function(f) f.Visible))
            If frm IsNot Nothing Then Exit For
            Thread.Sleep(100)
        Next
        Assert.NotNull(frm)
        App.Run(Sub()
                    frm.txtInput.Text = "b"
                    ' btn2 is the arrow: it must report MessageResult.Next to the second callback
                    ' and leave the form open, which the next assertion checks.
                    frm.btn2.PerformClick()
                End Sub)
        Assert.True(App.Run(Function() frm.Visible))
        ' btn1 ends the search, and the worker receives the typed text.
        App.Run(Sub() frm.btn1.PerformClick())
        ' The ten-second Join makes a search that never ends fail the test instead of hanging it.
        Assert.True(worker.Join(10000))
        Assert.Contains(MessageResult.Next, asked)
        Assert.Equal("b", typed)
    End Sub
End Class

Public Class KeyBindsDialogTests
    <Fact>
    Public Sub FileRegisterDialogBindsEnterForTheFileTypeInTheKeyTable()
        App.Start()
        Dim folder As String = App.MakeFolder()
        Dim file As String = Path.Combine(folder, "note.i7md")
        IO.File.WriteAllText(file, "x")
        App.Command("ChangeDirectory(""" & folder & """)")
        ' CursorDown moves the cursor onto the new file, and the register dialog then offers that
        ' file's mask.
        App.Command("CursorDown")
        ' The row count lets the Finally remove exactly the row that OK added.
        Dim count As Integer = PluginApp.Config("RegisteredFiles").Items.Count
        Dim mask As String = Nothing
        App.Command("FileRegisterDialog", Sub(form)
                                              Dim fr As frmFileRegister = CType(form, frmFileRegister)
                                              mask = fr.txtFileName.Text
                                              fr.txtType.Text = "テスト"
                                              fr.cboCommand.Text = "ReverseAll"
                                              fr.btnOK.PerformClick()
                                          End Sub)
        Try
            Assert.Equal("*.i7md", mask)
            ' The Enter binding is taken as found with all three flags False. Its Find(file) must
            ' resolve to the ReverseAll command just registered for files of this type.
            Dim enter As KeyBind = Records.Filer.Common.MyKeyBinds.Find(Keys.Enter, False, False, False)
            Assert.Equal("ReverseAll", enter.Find(file).Invoker.Command)
        Finally
            PluginApp.Config("RegisteredFiles").RemoveAt(count)
            ' The key table is rebuilt after the row is removed, so later tests no longer get the
            ' test binding.
            App.Run(Function() Records.Filer.Common.CreateKeybindTable())
        End Try
    End Sub
End Class

Public Class HelpTableTests
    <Fact>
    Public Sub CreateHelpDialogPutsTheChosenKeyTableOnTheClipboard()
        App.Start()
        App.Command("CreateHelpDialog", Sub(form)
                                            Dim m As MessageForm = CType(form, MessageForm)
                                            ' The first key table in the dialog's list is chosen
                                            ' and confirmed; the HTML for that table is expected
                                            ' on the clipboard.
                                            m.lsv1.Items(0).Selected = True
                                            m.btn1.PerformClick()
                                        End Sub)
        Dim html As String = App.Run(Function() Clipboard.GetText())
        Assert.StartsWith("    <h2>キーバインド一覧</h2>", html)
        Assert.Contains("ReverseFile", html)
    End Sub
End Class
