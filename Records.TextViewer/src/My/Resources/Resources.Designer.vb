Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  TextViewer.Designer.vb のツールバー画像 (Resources.resx の空白の代替画像).
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private ReadOnly resourceMan As New Global.System.Resources.ResourceManager("Records.TextViewer.Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property Copy() As System.Drawing.Bitmap
            Get
                Return CType(resourceMan.GetObject("Copy"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Search() As System.Drawing.Bitmap
            Get
                Return CType(resourceMan.GetObject("Search"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
