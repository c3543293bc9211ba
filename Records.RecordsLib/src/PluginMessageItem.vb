' Pairs a message identifier with its display text. PluginMessage overloads that take an item show
' only its Text, and both fields start as "unknown" until they are assigned.
Imports System.Xml.Serialization

''' <summary>
''' プラグインメッセージアイテムクラス
''' </summary>
Public Class PluginMessageItem

    Public Sub New()

        _ID = "unknown"
        _Text = "unknown"

    End Sub

    Private _ID As String
    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(ByVal Value As String)
            _ID = Value
        End Set
    End Property

    Private _Text As String
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal Value As String)
            _Text = Value
        End Set
    End Property

End Class
