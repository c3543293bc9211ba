' Provides a typed list of menu items and a designer collection editor for that list. The editor's
' add button creates only ToolStripMenuItem instances.
Option Explicit On
Option Strict On

Imports System.ComponentModel.Design
Imports System.CodeDom


''' <summary>プラグインメニューコレクションエディタ</summary>
Public Class PluginMenuCollectionEditor
    Inherits CollectionEditor

    Sub New(ByVal newType As System.Type)
        MyBase.New(newType)
    End Sub

    ''' <summary>
    ''' Returning a single type means the editor offers no choice of item type when adding.
    ''' </summary>
    Protected Overrides Function CreateNewItemTypes() As System.Type()
        Return New Type() {GetType(System.Windows.Forms.ToolStripMenuItem)}
    End Function

End Class

''' <summary>プラグインメニューコレクション</summary>
Public Class PluginMenuCollection
    Inherits List(Of System.Windows.Forms.ToolStripMenuItem)

End Class
