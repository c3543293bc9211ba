' A base control for file viewers. It holds a FileItemCollection and a selected index, and it
' raises SelectedIndexChanged only when the index actually changes. It forwards its Close event as
' UnloadViewer. IsSupport is the overridable check of whether a viewer accepts a file, and the
' base accepts every name.
Imports Records.RecordsLib


Public Class ViewerBase

    Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event UnloadViewer(ByVal sender As Object, ByVal e As EventArgs)

    Private _Items As FileItemCollection
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Items() As FileItemCollection
        Get
            Return _Items
        End Get
    End Property

    Private _SelectedIndex As Integer
    <System.ComponentModel.Browsable(False)> _
    Public Property SelectedIndex() As Integer
        Get
            Return _SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            ' Assigning the current value again raises no event, so handlers run only on a real
            ' change.
            If Value <> _SelectedIndex Then
                _SelectedIndex = Value
                RaiseEvent SelectedIndexChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property


    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SelectedItem() As FileItem
        Get
            ' Before any selection the index is -1, and that value is passed straight to the
            ' collection's indexer.
            Return _Items(_SelectedIndex)
        End Get
    End Property


    Private _FilerScript As FilerScript
    <System.ComponentModel.Browsable(False)> _
    Public Property FilerScript() As FilerScript
        Get
            Return _FilerScript
        End Get
        Set(ByVal Value As FilerScript)
            _FilerScript = Value
        End Set
    End Property

    Private _Type As String
    <System.ComponentModel.Browsable(False)> _
    Public Property Type() As String
        Get
            Return _Type
        End Get
        Set(ByVal Value As String)
            _Type = Value
        End Set
    End Property

    Private _Line As Integer
    Public Property Line() As Integer
        Get
            Return _Line
        End Get
        Set(ByVal Value As Integer)
            _Line = Value
        End Set
    End Property


    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        _Items = New FileItemCollection
        ' -1 marks that no item is selected yet.
        _SelectedIndex = -1
    End Sub


    Private Sub ViewerBase_Close(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Close
        RaiseEvent UnloadViewer(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Derived viewers override this to accept or reject a file by name; the base returns True for
    ''' any name.
    ''' </summary>
    Public Overridable Function IsSupport(ByVal filename As String) As Boolean
        Return True
    End Function

End Class
