''' <summary>
''' A dialog that lets the user choose a sort key and direction for file items. The caller sets
''' SortType and SortReverse before showing it, and on Load, InitForm checks the matching radio
''' button and the reverse box. OK copies the controls back into the fields and returns
''' DialogResult.OK. Cancel returns DialogResult.Cancel and leaves the fields unchanged.
''' </summary>
Public Class frmSort
    Private _SortType As RecordsLib.FileItemsSortType
    Private _SortReverse As Boolean

#Region "プロパティ"
    Public Property SortType() As RecordsLib.FileItemsSortType
        Get
            Return _SortType
        End Get
        Set(ByVal value As RecordsLib.FileItemsSortType)
            _SortType = value
        End Set
    End Property
    Public Property SortReverse() As Boolean
        Get
            Return _SortReverse
        End Get
        Set(ByVal value As Boolean)
            _SortReverse = value
        End Set
    End Property

#End Region

    Private Sub frmSort_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.InitForm()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Each test runs in turn, so if several buttons were checked the last one in this order
        ' wins. If none is checked, _SortType keeps the value the caller set.
        If rdoFileName.Checked Then _SortType = RecordsLib.FileItemsSortType.FileName
        If rdoFileExtension.Checked Then _SortType = RecordsLib.FileItemsSortType.FileExtension
        If rdoLastWriteTime.Checked Then _SortType = RecordsLib.FileItemsSortType.LastWriteTime
        If rdoLength.Checked Then _SortType = RecordsLib.FileItemsSortType.Length
        If rdoAttribute.Checked Then _SortType = RecordsLib.FileItemsSortType.Attributes
        If rdoCreateTime.Checked Then _SortType = RecordsLib.FileItemsSortType.CreationTime
        _SortReverse = chkReverse.Checked
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub InitForm()
        ' InitForm reads the fields at Load, so SortType must be set before the dialog is shown. A
        ' value outside these six cases leaves every radio button in its designer state.
        Select Case _SortType
            Case RecordsLib.FileItemsSortType.FileName

                rdoFileName.Checked = True
            Case RecordsLib.FileItemsSortType.FileExtension

                rdoFileExtension.Checked = True
            Case RecordsLib.FileItemsSortType.CreationTime

                rdoCreateTime.Checked = True
            Case RecordsLib.FileItemsSortType.Length

                rdoLength.Checked = True
            Case RecordsLib.FileItemsSortType.Attributes

                rdoAttribute.Checked = True
            Case RecordsLib.FileItemsSortType.LastWriteTime

                rdoLastWriteTime.Checked = True
        End Select
        chkReverse.Checked = _SortReverse

    End Sub
End Class
