' Holds the description of one plugin entry: a type name, display text, an optional shortcut key
' combination and an optional image. All four are set together in the constructor and exposed as
' plain read/write properties with no checks.
Imports System.Xml.Serialization



''' <summary>
''' プラグイン情報クラス
''' </summary>
Public Class PluginInfo
    ''' <summary>
    ''' Shortcut keys default to Keys.None and the image to Nothing, so callers may pass only the
    ''' type name and text.
    ''' </summary>
    Public Sub New(ByVal typename As String, ByVal text As String, Optional ByVal shortcutkeys As Keys = Keys.None, Optional ByVal image As Image = Nothing)
        _TypeName = typename
        _Text = text
        _ShortcutKeys = shortcutkeys
        _Image = image

    End Sub

    Private _TypeName As String
    ''' <summary>
    ''' タイプ名
    ''' </summary>
    Public Property TypeName() As String
        Get
            Return _TypeName
        End Get
        Set(ByVal Value As String)
            _TypeName = Value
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

    Private _Image As Image
    Public Property Image() As Image
        Get
            Return _Image
        End Get
        Set(ByVal Value As Image)
            _Image = Value
        End Set
    End Property

    Private _ShortcutKeys As Keys
    Public Property ShortcutKeys() As Keys
        Get
            Return _ShortcutKeys
        End Get
        Set(ByVal value As Keys)
            _ShortcutKeys = value
        End Set
    End Property

End Class
