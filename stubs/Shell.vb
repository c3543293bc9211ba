' Stand-in declarations for the Explorer shell's COM interfaces (IShellFolder, IContextMenu,
' IContextMenu2, IExtractIcon, IShellIconOverlay) with the members that the Filer calls. The
' Explorer shell is not on this machine; APISH.SHGetDesktopFolder hands out no shell folder.
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Declares the shell types as plain interfaces without ComImport or Guid, so no COM object casts
''' to them; IContextMenu is empty here, unlike Windows, whose IContextMenu itself declares
''' QueryContextMenu and InvokeCommand.
''' </summary>
Public Enum CMF As UInteger
    CMF_EXPLORE = &H4
End Enum

<Flags()> _
Public Enum GIL As UInteger
    IN_FORSHELL = &H2
End Enum

<StructLayout(LayoutKind.Sequential)> _
Public Structure CMINVOKECOMMANDINFO
    Public cbSize As Integer
    Public fMask As Integer
    Public hwnd As IntPtr
    Public lpVerb As IntPtr
    Public lpParameters As IntPtr
    Public lpDirectory As IntPtr
    Public nShow As Integer
    Public dwHotKey As Integer
    Public hIcon As IntPtr
End Structure

Public Interface IShellFolder
    Function ParseDisplayName(ByVal hwnd As IntPtr, ByVal pbc As IntPtr, ByVal pszDisplayName As String, ByRef pchEaten As Integer, ByRef ppidl As IntPtr, ByRef pdwAttributes As Integer) As Integer
    Function BindToObject(ByVal pidl As IntPtr, ByVal pbc As IntPtr, ByRef riid As Guid, ByRef ppv As IShellFolder) As Integer
    Function GetUIObjectOf(ByVal hwndOwner As IntPtr, ByVal cidl As Integer, ByRef apidl As IntPtr, ByRef riid As Guid, ByRef rgfReserved As Integer, ByRef ppv As IntPtr) As Integer
End Interface

Public Interface IContextMenu
End Interface

Public Interface IContextMenu2
    Inherits IContextMenu
    Function QueryContextMenu(ByVal hmenu As IntPtr, ByVal iMenu As UInteger, ByVal idCmdFirst As UInteger, ByVal idCmdLast As UInteger, ByVal uFlags As UInteger) As Integer
    Function InvokeCommand(ByRef pici As CMINVOKECOMMANDINFO) As Integer
    Function HandleMenuMsg(ByVal uMsg As UInteger, ByVal wParam As UInteger, ByVal lParam As UInteger) As Integer
End Interface

Public Interface IExtractIcon
    Function GetIconLocation(ByVal uFlags As GIL, ByVal szIconFile As StringBuilder, ByVal cchMax As Integer, ByRef piIndex As Integer, ByRef pwFlags As GIL) As Integer
    Function Extract(ByVal pszFile As String, ByVal nIconIndex As Integer, ByRef phiconLarge As IntPtr, ByRef phiconSmall As IntPtr, ByVal nIconSize As Integer) As Integer
End Interface

Public Interface IShellIconOverlay
    Function GetOverlayIconIndex(ByVal pidl As IntPtr, ByRef pIndex As Integer) As Integer
End Interface
