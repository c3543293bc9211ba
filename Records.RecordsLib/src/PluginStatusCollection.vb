' Provides a typed list of status strip items and a designer collection editor for it. The
' editor's add button offers four types: status label, progress bar, drop-down button and split
' button.
Option Explicit On
Option Strict On

Imports System.ComponentModel.Design
Imports System.CodeDom


''' <summary>プラグインステータスコレクションエディタ</summary>
Public Class PluginStatusCollectionEditor
    Inherits CollectionEditor

    Sub New(ByVal newType As System.Type)
        MyBase.New(newType)
    End Sub

    ''' <summary>
    ''' These are only the choices the editor offers; the list itself accepts any ToolStripItem.
    ''' </summary>
    Protected Overrides Function CreateNewItemTypes() As System.Type()
        Return New Type() {GetType(System.Windows.Forms.ToolStripStatusLabel), GetType(System.Windows.Forms.ToolStripProgressBar), _
               GetType(System.Windows.Forms.ToolStripDropDownButton), GetType(System.Windows.Forms.ToolStripSplitButton)}
    End Function

End Class

''' <summary>プラグインステータスコレクション</summary>
Public Class PluginStatusCollection
    Inherits List(Of System.Windows.Forms.ToolStripItem)

End Class
