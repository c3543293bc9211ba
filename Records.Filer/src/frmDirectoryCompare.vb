' A modal dialog for choosing how two directories are compared. It lets the user pick a date rule
' and a size rule, each as a CompareOption, and turn three flags on or off. On load, InitForm
' applies defaults and then, when the Session/SaveDialogs setting is on, restores the last choices
' from the plugin session. OK copies the controls into the public properties, saves them through
' SaveForm, and closes with DialogResult.OK. Cancel closes without writing the fields, so callers
' should read the properties only after an OK result.
Imports Records.RecordsLib

Public Class frmDirectoryCompare

    ' 日付オプションプロパティ
    Private _DateOption As CompareOption
    ''' <summary>
    ''' Written only by btnOK_Click from the checked date radio button. On Cancel it keeps its
    ''' earlier value.
    ''' </summary>
    Public Property DateOption() As CompareOption
        Get
            Return _DateOption
        End Get
        Set(ByVal Value As CompareOption)
            _DateOption = Value
        End Set
    End Property

    ' ファイルサイズオプションプロパティ
    Private _SizeOption As CompareOption
    ''' <summary>
    ''' Filled the same way as DateOption, and the five size radio buttons use the same numbering as
    ''' the date ones.
    ''' </summary>
    Public Property SizeOption() As CompareOption
        Get
            Return _SizeOption
        End Get
        Set(ByVal Value As CompareOption)
            _SizeOption = Value
        End Set
    End Property

    ' ディレクトリオプションプロパティ
    Private _Dir As Boolean
    ''' <summary>
    ''' Dir, Exist and NotExist are plain copies of the three check boxes, taken when OK is clicked.
    ''' </summary>
    Public Property Dir() As Boolean
        Get
            Return _Dir
        End Get
        Set(ByVal Value As Boolean)
            _Dir = Value
        End Set
    End Property

    ' 追加ファイルの抽出
    Private _Exist As Boolean
    Public Property Exist() As Boolean
        Get
            Return _Exist
        End Get
        Set(ByVal Value As Boolean)
            _Exist = Value
        End Set
    End Property

    ' 削除ファイルの抽出
    Private _NotExist As Boolean
    Public Property NotExist() As Boolean
        Get
            Return _NotExist
        End Get
        Set(ByVal Value As Boolean)
            _NotExist = Value
        End Set
    End Property

    Private Sub frmMirror_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs before the form is first shown, so the restored settings are visible as soon as it
        ' opens.
        InitForm()
    End Sub

    ' [OK]ボタンクリック
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Radio index maps to an option: 1 None, 2 NotEquals, 3 Equals, 4 Less, 5 Greater. For
        ' example, if rdoDate4 is checked, DateOption becomes Less and SaveForm stores 4.
        If rdoDate1.Checked Then
            _DateOption = CompareOption.None
        End If
        If rdoDate2.Checked Then
            _DateOption = CompareOption.NotEquals
        End If
        If rdoDate3.Checked Then
            _DateOption = CompareOption.Equals
        End If
        If rdoDate4.Checked Then
            _DateOption = CompareOption.Less
        End If
        If rdoDate5.Checked Then
            _DateOption = CompareOption.Greater
        End If
        If rdoSize1.Checked Then
            _SizeOption = CompareOption.None
        End If
        If rdoSize2.Checked Then
            _SizeOption = CompareOption.NotEquals
        End If
        If rdoSize3.Checked Then
            _SizeOption = CompareOption.Equals
        End If
        If rdoSize4.Checked Then
            _SizeOption = CompareOption.Less
        End If
        If rdoSize5.Checked Then
            _SizeOption = CompareOption.Greater
        End If
        _Dir = chkDir.Checked
        _Exist = chkExist.Checked
        _NotExist = chkNotExist.Checked
        ' Settings are saved only on this path, so a cancelled dialog leaves the stored choices as
        ' they were.
        SaveForm()
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    ' [キャンセル]ボタンクリック
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' No field is assigned here, so every property still holds its value from before the
        ' dialog opened.
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    ' フォームの状態を構成情報から初期設定
    Private Sub InitForm()
        ' These defaults are set first. They remain when saving dialogs is turned off or when a
        ' stored number matches no case below.
        rdoDate2.Checked = True
        rdoSize1.Checked = True
        chkDir.Checked = True
        chkExist.Checked = True
        chkNotExist.Checked = True
        If Common.MyConfig("Session/SaveDialogs").Value Then
            Dim t As String

            ' The stored integer passes through the String t and is compared with the case values
            ' 1 to 5. Any other number checks no button, so the default set above stays. The
            ' fallback of 2 matches that default.
            t = PluginApp.Session.GetInteger("Filer", "DirectoryCompareDialog.Date", 2)
            Select Case t
                Case 1
                    rdoDate1.Checked = True
                Case 2
                    rdoDate2.Checked = True
                Case 3
                    rdoDate3.Checked = True
                Case 4
                    rdoDate4.Checked = True
                Case 5
                    rdoDate5.Checked = True
            End Select

            ' The fallback of 1 matches the rdoSize1 default set above.
            t = PluginApp.Session.GetInteger("Filer", "DirectoryCompareDialog.Size", 1)
            Select Case t
                Case 1
                    rdoSize1.Checked = True
                Case 2
                    rdoSize2.Checked = True
                Case 3
                    rdoSize3.Checked = True
                Case 4
                    rdoSize4.Checked = True
                Case 5
                    rdoSize5.Checked = True
            End Select

            ' Each fallback of True matches the check box default set above.
            chkDir.Checked = PluginApp.Session.GetBool("Filer", "DirectoryCompareDialog.Dir", True)
            chkExist.Checked = PluginApp.Session.GetBool("Filer", "DirectoryCompareDialog.Exist", True)
            chkNotExist.Checked = PluginApp.Session.GetBool("Filer", "DirectoryCompareDialog.NotExist", True)
        End If
    End Sub

    ' フォームの状態を構成情報に記録
    Private Sub SaveForm()
        ' The same setting gates loading in InitForm. When it is off, nothing is stored and every
        ' opening starts from the defaults.
        If Common.MyConfig("Session/SaveDialogs").Value Then
            If rdoDate1.Checked Then
                ' These numbers must stay in step with the Select Case values in InitForm, or
                ' restored choices will land on the wrong button.
                PluginApp.Session("Filer", "DirectoryCompareDialog.Date") = 1
            End If
            If rdoDate2.Checked Then
                PluginApp.Session("Filer", "DirectoryCompareDialog.Date") = 2
            End If
            If rdoDate3.Checked Then
                PluginApp.Session("Filer", "DirectoryCompareDialog.Date") = 3
            End If
            If rdoDate4.Checked Then
                PluginApp.Session("Filer", "DirectoryCompareDialog.Date") = 4
            End If
            If rdoDate5.Checked Then
                PluginApp.Session("Filer", "DirectoryCompareDialog.Date") = 5
            End If
            If rdoSize1.Checked Then
                PluginApp.Session("Filer", "DirectoryCompareDialog.Size") = 1
            End If
            If rdoSize2.Checked Then
                PluginApp.Session("Filer", "DirectoryCompareDialog.Size") = 2
            End If
            If rdoSize3.Checked Then
                PluginApp.Session("Filer", "DirectoryCompareDialog.Size") = 3
            End If
            If rdoSize4.Checked Then
                PluginApp.Session("Filer", "DirectoryCompareDialog.Size") = 4
            End If
            If rdoSize5.Checked Then
                PluginApp.Session("Filer", "DirectoryCompareDialog.Size") = 5
            End If
            PluginApp.Session("Filer", "DirectoryCompareDialog.Dir") = chkDir.Checked
            PluginApp.Session("Filer", "DirectoryCompareDialog.Exist") = chkExist.Checked
            PluginApp.Session("Filer", "DirectoryCompareDialog.NotExist") = chkNotExist.Checked
        End If
    End Sub

End Class
