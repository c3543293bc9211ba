' Groups shared Guid fields for Windows shell COM interfaces and class identifiers by their use:
' shell folders, context menus, the New menu, drag and drop, and icons.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging

Public Class IID
    'シェルインターフェース
    Public Shared IID_IShellFolder As Guid
    Public Shared IID_IShellDetails As Guid

    'コンテキストメニュー
    Public Shared IID_IContextMenu As Guid
    Public Shared IID_IContextMenu2 As Guid
    Public Shared IID_IContextMenu3 As Guid

    '新規作成
    Public Shared CLSID_NewMenu As Guid

    'ドラッグ＆ドロップインターフェース
    Public Shared IID_IShellExtInit As Guid
    Public Shared IID_IDropTarget As Guid

    'アイコンインターフェース
    Public Shared IID_IShellIconOverlay As Guid
    Public Shared IID_IShellIconOverlayIdentifier As Guid
    Public Shared IID_IExtractIcon As Guid
End Class

''' <summary>
''' Provides the IShellFolder identifier as a shared value set from a fixed GUID string when the
''' class initializes.
''' </summary>
Public Class Guid_IShellFolder
    Public Shared IID_IShellFolder As Guid = New Guid("{000214E6-0000-0000-C000-000000000046}")
End Class
