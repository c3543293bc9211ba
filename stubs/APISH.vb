' Stand-in for the Windows API module APISH (shell32 SHGetFileInfo). The Windows shell is not on
' this machine: every path gets the generic icon of APIGraphic, and the system image list is
' one of two handles that APIGraphic.ImageList_GetIcon knows.
Imports System.Runtime.InteropServices

<Flags()> _
Public Enum SHGFI As UInteger
    SHGFI_LARGEICON = &H0
    SHGFI_SMALLICON = &H1
    SHGFI_SHELLICONSIZE = &H4
    SHGFI_ICON = &H100
    SHGFI_SYSICONINDEX = &H4000
    LARGEICON = SHGFI_LARGEICON
    SMALLICON = SHGFI_SMALLICON
    SHELLICONSIZE = SHGFI_SHELLICONSIZE
    ICON = SHGFI_ICON
    SYSICONINDEX = SHGFI_SYSICONINDEX
End Enum

<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
Public Structure SHFILEINFO
    Public hIcon As IntPtr
    Public iIcon As Integer
    Public dwAttributes As UInteger
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public szDisplayName As String
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Public szTypeName As String
End Structure

Public Class APISH
    Private Const E_NOTIMPL As Integer = &H80004001

    ''' <summary>
    ''' There is no Explorer shell here, so no desktop folder is handed out.
    ''' </summary>
    Public Shared Function SHGetDesktopFolder(ByRef ppshf As IShellFolder) As Integer
        ppshf = Nothing
        Return E_NOTIMPL
    End Function

    Public Shared Function SHGetFileInfo(ByVal pszPath As String, ByVal dwFileAttributes As UInteger, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As SHGFI) As IntPtr
        Dim large As Boolean = (uFlags And SHGFI.SHGFI_SMALLICON) = 0
        If (uFlags And SHGFI.SHGFI_SYSICONINDEX) <> 0 Then
            psfi.iIcon = 0
            Return New IntPtr(If(large, 2, 1))
        End If
        If (uFlags And SHGFI.SHGFI_ICON) <> 0 Then
            psfi.hIcon = APIGraphic.GenericIcon(large)
        End If
        Return New IntPtr(1)
    End Function
End Class
