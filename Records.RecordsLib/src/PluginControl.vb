' A panel that is plugged into a larger application: it holds a title, links to a Plugin and an
' optional parent control, and three item collections (tool strip, menu and status) that the
' Windows Forms designer can edit. Outside code drives its lifecycle by calling the public Raise
' methods, which fire the matching events so that handlers attached to this control run. Setting
' Title fires TitleChange by itself. The collections are created once in the constructor and only
' exposed read-only. Remove hands the control to PluginApp.Plugins so it can be taken out of the
' shared registry.
Partial Public Class PluginControl
    Inherits System.Windows.Forms.UserControl

    Public Event LoadConfig(ByVal sender As Object, ByVal e As EventArgs)
    Public Event TitleChange(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Activate(ByVal sender As Object, ByVal e As EventArgs)
    Public Event DeActivate(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Close(ByVal sender As Object, ByVal e As EventArgs)


    Public Sub New()
        MyBase.New()

        ' コンポーネントを初期化する。
        '
        InitializeComponent()

        ' The collections are built here and never reassigned, so callers and designer code must
        ' add to these same instances.
        _ToolStripItems = New PluginToolItemCollection()
        _MenuItems = New PluginMenuCollection()
        _StatusItems = New PluginStatusCollection()
        _ParentPlugin = Nothing
    End Sub


    Private _Title As String
    Private _ToolStripItems As PluginToolItemCollection
    Private _MenuItems As PluginMenuCollection
    Private _StatusItems As PluginStatusCollection
    Private _Plugin As Plugin
    Private _ParentPlugin As PluginControl

    <System.ComponentModel.Browsable(False)> _
    Public Property Plugin() As Plugin
        Get
            Return _Plugin
        End Get
        Set(ByVal Value As Plugin)
            _Plugin = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    <System.ComponentModel.Category("表示")> _
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal Value As String)
            ' TitleChange fires on every assignment, even when the same text is assigned again.
            _Title = Value
            RaiseEvent TitleChange(Me, New EventArgs)
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    <System.ComponentModel.Editor(GetType(PluginToolItemCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <System.ComponentModel.Category("動作")> _
    Public ReadOnly Property ToolStripItems() As PluginToolItemCollection
        Get
            Return _ToolStripItems
        End Get
    End Property

    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    <System.ComponentModel.Editor(GetType(PluginMenuCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <System.ComponentModel.Category("動作")> _
    Public ReadOnly Property MenuItems() As PluginMenuCollection
        Get
            Return _MenuItems
        End Get
    End Property

    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    <System.ComponentModel.Editor(GetType(PluginStatusCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <System.ComponentModel.Category("動作")> _
    Public ReadOnly Property StatusItems() As PluginStatusCollection
        Get
            Return _StatusItems
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property ParentPlugin() As PluginControl
        Get
            Return _ParentPlugin
        End Get
        Set(ByVal Value As PluginControl)
            _ParentPlugin = Value
        End Set
    End Property

    ''' <summary>
    ''' A Visual Basic event can only be raised from its own class, so these methods let outside
    ''' code trigger the lifecycle events.
    ''' </summary>
    Public Sub RaiseActivate()
        RaiseEvent Activate(Me, New EventArgs)
    End Sub

    Public Sub RaiseDeActivate()
        RaiseEvent DeActivate(Me, New EventArgs)
    End Sub

    Public Sub RaiseLoadConfig()
        RaiseEvent LoadConfig(Me, New EventArgs)
    End Sub

    Public Sub RaiseClose()
        RaiseEvent Close(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' The base version does nothing. The message is passed ByRef so an override can change it.
    ''' </summary>
    Public Overridable Sub ParentWndProc(ByRef m As System.Windows.Forms.Message)
    End Sub

    Public Sub Remove()
        PluginApp.Plugins.RemoveControl(Me)
    End Sub

End Class
