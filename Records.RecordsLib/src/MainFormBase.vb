''' <summary>
''' メインウィンドウの基本クラス. 表示状態のプロパティはメインウィンドウが実装します.
''' </summary>
Public Class MainFormBase
    Inherits Form

    ''' <summary>
    ''' These auto-implemented properties only store a value unless a derived form overrides them.
    ''' </summary>
    Public Overridable Property MenuVisible() As Boolean
    Public Overridable Property ToolBarVisible() As Boolean
    Public Overridable Property StatusBarVisible() As Boolean
    Public Overridable Property FullScreen() As Boolean

    ''' <summary>
    ''' シェルのアイコンを取得します. 他のスレッドから呼ばれた場合はこのフォームのスレッドで取得します.
    ''' </summary>
    Public Function GetIcon(ByVal path As String, ByVal large As Boolean) As Bitmap
        ' Invoke reruns GetIcon on the form's thread and blocks until it returns. There
        ' InvokeRequired is False, so IconLib.GetIcon runs on the UI thread.
        If Me.InvokeRequired Then
            Return CType(Me.Invoke(New Func(Of String, Boolean, Bitmap)(AddressOf GetIcon), path, large), Bitmap)
        End If
        Return IconLib.GetIcon(path, large)
    End Function
End Class
