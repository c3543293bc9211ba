''' <summary>
''' Exception types for plugin code. Every PluginBaseException records itself in
''' PluginApp.LastException from its constructor, even before it is thrown. PluginCancelException
''' carries an empty message, and PluginException pairs its message with a PluginMessageItem and an
''' optional Tag.
''' </summary>
Public Class PluginBaseException
    Inherits Exception
    Public Sub New(ByVal text As String)
        MyBase.New(text)
        PluginApp.LastException = Me

    End Sub
End Class
Public Class PluginCancelException
    Inherits PluginBaseException
    'キャンセルでプラグインが処理を中止した場合にスローします。
    'メッセージＢＯＸは表示されません、必要な場合自プラグインで表示する必要があります。

    Public Sub New()
        MyBase.New("")
    End Sub
End Class

Public Class PluginException
    Inherits PluginBaseException

    Private _MessageItem As PluginMessageItem
    Private _Tag As Object

    Public ReadOnly Property MessageItem() As PluginMessageItem
        Get
            Return _MessageItem
        End Get
    End Property

    Public Property Tag() As Object
        Get
            Return _Tag
        End Get
        Set(ByVal Value As Object)
            _Tag = Value
        End Set
    End Property

    Public Sub New(ByVal text As String, Optional ByVal tag As Object = Nothing)
        MyBase.New(text)

        ' The text-only form wraps the message in a new item whose other fields keep their
        ' defaults.
        _MessageItem = New PluginMessageItem
        _MessageItem.Text = text
        _Tag = tag
    End Sub

    ''' <summary>
    ''' The message text is taken from the given item, which is kept by reference.
    ''' </summary>
    Public Sub New(ByVal item As PluginMessageItem, Optional ByVal tag As Object = Nothing)
        MyBase.New(item.Text)

        _MessageItem = item
        _Tag = tag
    End Sub
End Class
