' Provides a typed list of toolbar items and a designer collection editor for it. The editor's add
' button offers five types: button, combo box, drop-down button, text box and separator.
Option Explicit On
Option Strict On

Imports System.ComponentModel.Design
Imports System.CodeDom


''' <summary>プラグインツールアイテムコレクションエディタ</summary>
Public Class PluginToolItemCollectionEditor
    Inherits CollectionEditor

    Sub New(ByVal newType As System.Type)
        MyBase.New(newType)
    End Sub

    ''' <summary>
    ''' These limit only what the editor can create; the list itself accepts any ToolStripItem.
    ''' </summary>
    Protected Overrides Function CreateNewItemTypes() As System.Type()
        Return New Type() {GetType(System.Windows.Forms.ToolStripButton), GetType(System.Windows.Forms.ToolStripComboBox), _
                            GetType(System.Windows.Forms.ToolStripDropDownButton), GetType(System.Windows.Forms.ToolStripTextBox), GetType(System.Windows.Forms.ToolStripSeparator)}
    End Function

End Class

''' <summary>プラグインツールアイテムコレクション</summary>
Public Class PluginToolItemCollection
    Inherits List(Of System.Windows.Forms.ToolStripItem)

End Class
