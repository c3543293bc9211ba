' Shows a dialog that asks how to copy a file when the target already exists. The choices are
' newest, overwrite, the second overwrite mode, rename or skip, and the choice can be applied to
' all files. The caller sets Item before showing the dialog, and Load fills the file name fields
' from it. On OK the choice goes into CopyOption and All, and for a single rename the new name is
' written into Item.FileName. A width is read from session settings when the dialog is built and
' written when OK closes it.
Option Explicit On
Imports Records.RecordsLib

Public Class frmCopyOption

#Region " 定数宣言 "

#End Region

#Region " 変数宣言 "

    ''' <summary>
    ''' Set when Shift is pressed, so that KeyUp knows it has to reset chkAll.
    ''' </summary>
    Private _Shift As Boolean
    Private _Item As FileItem
#End Region

#Region " プロパティ"
    Public Property Item() As FileItem
        Get
            Return _Item
        End Get
        Set(ByVal Value As FileItem)
            _Item = Value
        End Set
    End Property

    Private _CopyOption As CopyOption
    Public Property CopyOption() As CopyOption
        Get
            Return _CopyOption
        End Get
        Set(ByVal Value As CopyOption)
            _CopyOption = Value
        End Set
    End Property

    Private _All As Boolean
    Public Property All() As Boolean
        Get
            Return _All
        End Get
        Set(ByVal Value As Boolean)
            _All = Value
        End Set
    End Property

    Private _Virtual As Boolean
    Public Property [Virtual]() As Boolean
        Get
            Return _Virtual
        End Get
        Set(ByVal Value As Boolean)
            _Virtual = Value
        End Set
    End Property

#End Region

#Region " コンストラクタ "
    Public Sub New()
        Call Me.InitializeComponent()
        Dim w As Integer
        ' A missing setting gives 0, which keeps the width set in the designer.
        w = CInt(PluginApp.Session.GetInteger("Filer", "CopyOptionDialog.Width", 0))
        If w > 0 Then Me.Width = w
    End Sub
#End Region

#Region " イベント "

    Private Sub frmCopyOption_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Holding Shift ticks the "all" box for as long as the key stays down.
        If (e.Shift = True) AndAlso (Me.txtNewFileName.Focus = False) Then
            Me.chkAll.Checked = True
            _Shift = True
            e.Handled = True
        End If
    End Sub

    Private Sub frmCopyOption_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If (_Shift) AndAlso (Me.txtNewFileName.Focus = False) Then
            ' When the Shift key itself is released, e.Shift is False, so chkAll ends up unchecked
            ' even if it was ticked before Shift was pressed.
            Me.chkAll.Checked = e.Shift
            _Shift = False
            e.Handled = True
        End If
    End Sub

    Private Sub frmCopyOption_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call InitForm()
    End Sub

    Private Sub chkAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAll.CheckedChanged
        ' A new name fits only one file, so renaming is turned off while "all" is ticked.
        If Me.chkAll.Checked Then
            Me.rdoRename.Enabled = False
        Else
            Me.rdoRename.Enabled = True
        End If
    End Sub

    Private Sub rdoRename_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoRename.CheckedChanged
        If rdoRename.Checked Then
            txtNewFileName.Enabled = True
        Else
            txtNewFileName.Enabled = False
        End If
    End Sub

    Private Sub txtNewFileName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNewFileName.KeyDown
        ' Up and Down move focus to the options above and below the text box, so the arrow keys
        ' can still move through the option list.
        Select Case e.KeyCode
            Case Keys.Up
                Me.rdoOverWrite2.Focus()
                e.Handled = True
            Case Keys.Down
                Me.rdoSkip.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        _All = Me.chkAll.Checked
        If rdoNewest.Checked Then Me._CopyOption = Records.Filer.CopyOption.Newest
        If rdoOverWrite.Checked Then Me._CopyOption = Records.Filer.CopyOption.OverWirte
        If rdoOverWrite2.Checked Then Me._CopyOption = Records.Filer.CopyOption.OverWrite2
        If rdoRename.Checked Then
            Me._CopyOption = Records.Filer.CopyOption.Rename
            If _All Then Exit Sub
            Try
                ' An unchanged name is rejected, and the dialog stays open so the user can edit
                ' it.
                If (txtNewFileName.Text = _Item.FileName) Then
                    PluginMessage.Show(MyPlugin.GetMessage("SameFileName", _Item.FileName), MessageStyle.Error, "", Nothing)
                    Exit Sub
                End If
                ' Any exception from this assignment is shown as an invalid-name message, and the
                ' dialog stays open.
                _Item.FileName = Me.txtNewFileName.Text
            Catch ex As Exception
                PluginMessage.Show(MyPlugin.GetMessage("InvalidFileName"), MessageStyle.Error, "", Nothing)
                Exit Sub
            End Try
        End If
        If rdoSkip.Checked Then Me._CopyOption = Records.Filer.CopyOption.Skip
        Call SaveForm()
        ' The caller reads CopyOption, All and Item only after ShowDialog returns OK.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
#End Region

#Region " メソッド "

    Private Sub InitForm()
        lblFileName.Text = _Item.FileName
        txtNewFileName.Text = _Item.FileName
        ' If FileBaseName is "report", BeforeExtension puts the caret at 6, and the selection
        ' style selects characters 0 to 5. Any other style keeps the TextBox default.
        Select Case MyConfig("FileOperation/RenameStyle").Value
            Case "BeforeExtension"
                txtNewFileName.SelectionStart = Item.FileBaseName.Length
            Case "BeforeExtensionAndSelection"
                txtNewFileName.SelectionStart = 0
                txtNewFileName.SelectionLength = Item.FileBaseName.Length
            Case Else
        End Select

    End Sub
    Private Sub SaveForm()
        ' The width is stored as text in the session.
        PluginApp.Session("Filer.CopyOptionDialog.Width") = CStr(Me.Width)
    End Sub
#End Region

End Class
