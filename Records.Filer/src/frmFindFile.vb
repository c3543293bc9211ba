' A modal search dialog collects file-search conditions: file name patterns, a date range, a size
' range, keywords and match options. btnSearch_Click validates and normalizes them, then exposes
' them through read-only properties for the caller to read once DialogResult is OK. On load,
' InitForm restores the previous entries from the session store when Session/SaveDialogs is on and
' adds the PathMasks formats to the file-name list. SaveForm writes the entries back only after a
' successful search. Until btnSearch_Click succeeds, Files and Keywords are Nothing and the other
' values hold defaults.
Imports Records.RecordsLib

Public Class frmFindFile

    ''' <summary>
    ''' These three dates are set only in InitForm, to build the label text; btnSearch_Click takes
    ''' its own offsets from Now at click time.
    ''' </summary>
    Private _Date1Day As Date
    Private _Date1Week As Date
    Private _Date1Month As Date

    Private _Files As List(Of String)
    Private _Keywords As List(Of String)
    Private _FindMethod As Integer
    Private _NotIgnore As Boolean
    Private _ExtractCondition As Integer
    ''' <summary>
    ''' Date.MinValue and Date.MaxValue act as "no bound" markers, and the empty-condition check
    ''' compares against them.
    ''' </summary>
    Private _FromDate As Date
    Private _ToDate As Date
    ''' <summary>
    ''' Sizes are in bytes; Long.MinValue and Long.MaxValue mean "no bound".
    ''' </summary>
    Private _FromSize As Long
    Private _ToSize As Long
    Private _IsNarrow As Boolean
    ''' <summary>
    ''' Holds one "label:value" line per entered condition, each ending in CRLF, built from the raw
    ''' text the user typed.
    ''' </summary>
    Private _LogMesesage As String

    ''' <summary>ファイル名リスト</summary>
    Public ReadOnly Property Files() As List(Of String)
        Get
            Return _Files
        End Get
    End Property
    ''' <summary>開始日付</summary>
    Public ReadOnly Property FromDate() As Date
        Get
            Return _FromDate
        End Get
    End Property
    ''' <summary>終了日付</summary>
    Public ReadOnly Property ToDate() As Date
        Get
            Return _ToDate
        End Get
    End Property
    ''' <summary>開始サイズ</summary>
    Public ReadOnly Property FromSize() As Long
        Get
            Return _FromSize
        End Get
    End Property
    ''' <summary>終了サイズ</summary>
    Public ReadOnly Property ToSize() As Long
        Get
            Return _ToSize
        End Get
    End Property
    ''' <summary>キーワードリスト</summary>
    Public ReadOnly Property Keywords() As List(Of String)
        Get
            ' Keywords are upper-cased, hiragana is turned to katakana and the text is narrowed,
            ' unless NotIgnore was checked or find method index 2 was chosen.
            Return _Keywords
        End Get
    End Property
    ''' <summary>検索方法</summary>
    Public ReadOnly Property FindMethod() As Integer
        Get
            Return _FindMethod
        End Get
    End Property
    ''' <summary>完全一致となる場合はTrue</summary>
    Public Property NotIgnore() As Boolean
        Get
            Return _NotIgnore
        End Get
        Set(ByVal value As Boolean)
            ' btnSearch_Click overwrites this with the checkbox state, so a value set beforehand
            ' does not survive a successful search.
            _NotIgnore = value
        End Set
    End Property
    ''' <summary>ファイル名で絞り込む場合はTrue</summary>
    Public ReadOnly Property IsNarrow() As Boolean
        Get
            Return _IsNarrow
        End Get
    End Property
    ''' <summary>抽出条件 0:OR 1:AND</summary>
    Public ReadOnly Property ExtractCondition() As Integer
        Get
            Return _ExtractCondition
        End Get
    End Property
    ''' <summary>ログ用文字列</summary>
    Public ReadOnly Property LogMessage() As String
        Get
            Return _LogMesesage
        End Get
    End Property

    Private Sub frmFindFile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitForm()
    End Sub

    ''' <summary>
    ''' The steps run in order: reset, file names, dates, sizes, keywords, empty check, options,
    ''' save, close. Any validation failure shows a message and returns, so the dialog stays open
    ''' and nothing is saved. _Files and the log have already been reset by then.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click

        ' フィールド初期化
        _Files = New List(Of String)
        _LogMesesage = ""

        ' ファイル名リスト
        Dim Files As String() = Me.cboFileName.Text.Split(New Char() {","c, " "c})
        For Each File As String In Files
            If File.Trim.Length > 0 Then
                _Files.Add(File.Trim.ToUpper)
            End If
        Next
        If Me.cboFileName.Text.Length > 0 Then
            _LogMesesage &= "ファイル名:" & Me.cboFileName.Text & vbCrLf
        End If

        ' 日付
        _FromDate = Date.MinValue
        _ToDate = Date.MaxValue
        Dim fromString As String
        Dim toStr As String
        ' In explicit mode the slashes are stripped only to test for emptiness, while TryParse
        ' gets the original text. An entry of just "/" therefore counts as blank and leaves that
        ' bound open.
        If Me.rdoDateValue.Checked Then
            fromString = Me.txtFromDate.Text.Replace("/", "").Trim
            toStr = Me.txtToDate.Text.Replace("/", "").Trim
            If fromString.Length > 0 Then
                If Date.TryParse(Me.txtFromDate.Text, _FromDate) = False Then
                    PluginMessage.Show(MyPlugin.GetMessage("DateError"), MessageStyle.Error, "", Nothing)
                    Return
                End If
            End If
            If toStr.Length > 0 Then
                If Date.TryParse(Me.txtToDate.Text, _ToDate) = False Then
                    PluginMessage.Show(MyPlugin.GetMessage("DateError"), MessageStyle.Error, "", Nothing)
                    Return
                End If
            End If
            ' If only the end date is set, the log gets " ～ date" with nothing before the tilde.
            Dim DateLogString As String = ""
            If _FromDate <> Date.MinValue Then
                DateLogString &= String.Format("{0:yyyy/MM/dd}", _FromDate)
            End If
            If _ToDate <> Date.MaxValue Then
                DateLogString &= String.Format(" ～ {0:yyyy/MM/dd}", _ToDate)
            End If
            If DateLogString.Length > 0 Then
                _LogMesesage &= "日付:" & DateLogString & vbCrLf
            End If
        ElseIf Me.rdoDate1Day.Checked Then
            _FromDate = Now.AddDays(-1)
            _LogMesesage &= "日付:１日前" & vbCrLf
        ElseIf Me.rdoDate1Week.Checked Then
            _FromDate = Now.AddDays(-7)
            _LogMesesage &= "日付:１週間前" & vbCrLf
        ElseIf Me.rdoDate1Month.Checked Then
            _FromDate = Now.AddMonths(-1)
            _LogMesesage &= "日付:１ヶ月前" & vbCrLf
        End If

        ' サイズ
        _FromSize = Long.MinValue
        _ToSize = Long.MaxValue
        Dim SizeLogString As String = ""
        ' The emptiness test uses the raw text, so a value made only of spaces is passed to
        ' GetSize.
        If Me.txtFromSize.Text.Length > 0 Then
            _FromSize = Me.GetSize(Me.txtFromSize.Text)
            SizeLogString &= Me.txtFromSize.Text
        End If
        If Me.txtToSize.Text.Length > 0 Then
            _ToSize = Me.GetSize(Me.txtToSize.Text)
            SizeLogString &= " ～ " & Me.txtToSize.Text
        End If
        If SizeLogString.Length > 0 Then
            _LogMesesage &= "サイズ:" & SizeLogString & vbCrLf
        End If
        ' GetSize uses -1 to signal a parse failure. The check comes after the log lines are
        ' added, but the method returns before they are used.
        If _FromSize = -1 Or _ToSize = -1 Then
            PluginMessage.Show(MyPlugin.GetMessage("SizeError"), MessageStyle.Error, "", Nothing)
            Return
        End If

        ' キーワードリスト
        _Keywords = New List(Of String)
        Dim key As String
        ' Keywords are split on spaces only, unlike file names, so commas stay part of a keyword.
        For Each Keyword As String In Me.txtKeyword.Text.Split(New Char() {" "c})
            key = Keyword
            If key.Trim.Length > 0 Then
                ' The normalization lets matches ignore case, kana type and character width. For
                ' example, "ｆｉｌｅ" becomes "FILE", and "あ" becomes "ア" and then the half-width "ｱ".
                If Me.chkNotIgnore.Checked = False AndAlso Me.cboFindMethod.SelectedIndex <> 2 Then
                    key = key.ToUpper
                    key = StrConv(key, VbStrConv.Katakana)
                    key = StrConv(key, VbStrConv.Narrow)
                End If
                _Keywords.Add(key)
            End If
        Next
        If Me.txtKeyword.Text.Length > 0 Then
            _LogMesesage &= "キーワード:" & Me.txtKeyword.Text & vbCrLf
        End If

        ' 未入力
        If _Files.Count = 0 And _
                _Keywords.Count = 0 And _
                _FromDate = Date.MinValue And _
                _ToDate = Date.MaxValue And _
                _FromSize = Long.MinValue And _
                _ToSize = Long.MaxValue Then
            PluginMessage.Show(MyPlugin.GetMessage("NoFindCondition"), MessageStyle.Error, "", Nothing)
            Return
        End If

        ' パラメータ設定
        _NotIgnore = Me.chkNotIgnore.Checked
        _ExtractCondition = Me.cboExtractCondition.SelectedIndex
        _FindMethod = Me.cboFindMethod.SelectedIndex

        ' フォームデータ保存
        SaveForm()

        ' OK
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' Setting DialogResult to OK before closing tells the caller that the properties hold a
        ' validated search.
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The date text boxes are enabled only for the explicit-range option, and the relative options
    ''' disable them.
    ''' </summary>
    Private Sub rdoDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoDate1Day.Click, rdoDate1Month.Click, rdoDate1Week.Click, rdoDateValue.Click
        If sender Is Me.rdoDateValue Then
            Me.txtFromDate.Enabled = True
            Me.txtToDate.Enabled = True
        Else
            Me.txtFromDate.Enabled = False
            Me.txtToDate.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Defaults are set first, so a session without saved values still leaves both combos on index
    ''' 0.
    ''' </summary>
    Private Sub InitForm()
        ' 設定
        Me.cboFindMethod.SelectedIndex = 0
        Me.cboExtractCondition.SelectedIndex = 0

        ' ダイアログインデックス復元
        If MyConfig("Session/SaveDialogs").Value Then
            Me.cboFileName.Text = PluginApp.Session.GetString("Filer", "FindFileDialog.FileName", "")
            Me.txtKeyword.Text = PluginApp.Session.GetString("Filer", "FindFileDialog.Keyword", "")
            Me.cboFindMethod.SelectedIndex = PluginApp.Session.GetInteger("Filer", "FindFileDialog.FindMethod", 0)
            ' The integer is stored into a String and matched against the numeric cases. The
            ' default 1 selects explicit range, and any value outside 1 to 4 leaves the radio
            ' buttons as they were.
            Dim DateType As String = PluginApp.Session.GetInteger("Filer", "FindFileDialog.DateType", 1)
            Select Case DateType
                Case 1
                    Me.rdoDateValue.Checked = True
                Case 2
                    Me.rdoDate1Day.Checked = True
                Case 3
                    Me.rdoDate1Week.Checked = True
                Case 4
                    Me.rdoDate1Month.Checked = True
            End Select
            Me.txtFromDate.Text = PluginApp.Session.GetString("Filer", "FindFileDialog.FromDate", "")
            Me.txtToDate.Text = PluginApp.Session.GetString("Filer", "FindFileDialog.ToDate", "")
            Me.txtFromSize.Text = PluginApp.Session.GetString("Filer", "FindFileDialog.FromSize", "")
            Me.txtToSize.Text = PluginApp.Session.GetString("Filer", "FindFileDialog.ToSize", "")
            Me.chkNotIgnore.Checked = PluginApp.Session.GetBool("Filer", "FindFileDialog.NotIgnore", False)
            Me.cboExtractCondition.SelectedIndex = PluginApp.Session.GetInteger("Filer", "FindFileDialog.ExtractCondition", 0)
        End If

        ' フォルダ名リストボックスを初期化
        For Each c As Config In MyConfig("PathMasks").Items
            Me.cboFileName.Items.Add(c("Format").Value)
        Next

        ' 初期値セット
        _Date1Day = Now.AddDays(-1)
        _Date1Week = Now.AddDays(-7)
        _Date1Month = Now.AddMonths(-1)
        Me.lblDate1Day.Text = String.Format("{0:yyyy/MM/dd} ～", _Date1Day)
        Me.lblDate1Week.Text = String.Format("{0:yyyy/MM/dd} ～", _Date1Week)
        Me.lblDate1Month.Text = String.Format("{0:yyyy/MM/dd} ～", _Date1Month)
    End Sub

    ''' <summary>
    ''' The keys mirror InitForm, and DateType uses the same codes 1 to 4. Raw text is stored rather
    ''' than parsed values, so invalid text is never saved: this runs only after validation passes.
    ''' </summary>
    Private Sub SaveForm()
        If MyConfig("Session/SaveDialogs").Value Then
            PluginApp.Session("Filer", "FindFileDialog.FileName") = Me.cboFileName.Text
            PluginApp.Session("Filer", "FindFileDialog.Keyword") = Me.txtKeyword.Text
            PluginApp.Session("Filer", "FindFileDialog.FindMethod") = Me.cboFindMethod.SelectedIndex
            If Me.rdoDateValue.Checked Then PluginApp.Session("Filer", "FindFileDialog.DateType") = 1
            If Me.rdoDate1Day.Checked Then PluginApp.Session("Filer", "FindFileDialog.DateType") = 2
            If Me.rdoDate1Week.Checked Then PluginApp.Session("Filer", "FindFileDialog.DateType") = 3
            If Me.rdoDate1Month.Checked Then PluginApp.Session("Filer", "FindFileDialog.DateType") = 4
            PluginApp.Session("Filer", "FindFileDialog.FromDate") = Me.txtFromDate.Text
            PluginApp.Session("Filer", "FindFileDialog.ToDate") = Me.txtToDate.Text
            PluginApp.Session("Filer", "FindFileDialog.FromSize") = Me.txtFromSize.Text
            PluginApp.Session("Filer", "FindFileDialog.ToSize") = Me.txtToSize.Text
            PluginApp.Session("Filer", "FindFileDialog.NotIgnore") = Me.chkNotIgnore.Checked
            PluginApp.Session("Filer", "FindFileDialog.ExtractCondition") = Me.cboExtractCondition.SelectedIndex
        End If
    End Sub

    ''' <summary>
    ''' A "MB" or "GB" suffix scales by 1024² or 1024³, and a number with no suffix is read as
    ''' kilobytes. So "10MB" gives 10485760 and "500" gives 512000. The suffix test is
    ''' case-sensitive, so "10mb" fails to parse and returns -1, as any unparsable text does. An
    ''' empty string returns 0.
    ''' </summary>
    Private Function GetSize(ByVal value As String) As Long
        Dim buf As Long = -1
        If value.EndsWith("MB") Then
            If Long.TryParse(value.Substring(0, value.Length - 2), buf) Then
                buf = buf * 1024 * 1024
            Else
                buf = -1
            End If
        ElseIf value.EndsWith("GB") Then
            If Long.TryParse(value.Substring(0, value.Length - 2), buf) Then
                buf = buf * 1024 * 1024 * 1024
            Else
                buf = -1
            End If
        ElseIf value.Length > 0 Then
            If Long.TryParse(value, buf) Then
                buf = buf * 1024
            Else
                buf = -1
            End If
        Else
            buf = 0
        End If
        Return buf
    End Function

End Class
