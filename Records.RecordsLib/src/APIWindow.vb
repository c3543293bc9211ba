' Declares Win32 user32 entry points and constants so managed code can work with native popup
' menus and window coordinates. The P/Invoke functions are Shared, so callers use them without an
' instance. The enums give message and device-notification codes, and POINT is passed by reference
' to ClientToScreen. A menu handle from CreatePopupMenu is a native resource and must be released
' with DestroyMenu.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Public Class APIWindow
    Enum WM As Integer
        WM_DEVICECHANGE = &H219
        WM_MEASUREITEM = &H2C
        WM_DRAWITEM = &H2B
        WM_INITMENUPOPUP = &H117
    End Enum

    Enum DBT As Integer
        DBT_DEVICEARRIVAL = &H8000
        DBT_DEVICEREMOVECOMPLETE = &H8004
        DBT_DEVNODES_CHANGED = &H7
    End Enum

    ''' <summary>
    ''' Two Int32 fields in declaration order match the Win32 POINT layout, which ClientToScreen
    ''' rewrites in place through ByRef.
    ''' </summary>
    Structure POINT
        Dim X As Integer
        Dim Y As Integer
    End Structure

    <DllImport("user32.dll", EntryPoint:="GetDesktopWindow")> Public Shared Function GetDesktopWindow() As IntPtr
    End Function
    <DllImport("user32.dll", EntryPoint:="CreatePopupMenu", CharSet:=CharSet.Auto)> Public Shared Function CreatePopupMenu() As IntPtr
    End Function
    <DllImport("user32.dll", EntryPoint:="DestroyMenu")> Public Shared Function DestroyMenu(ByVal hMenu As IntPtr) As Boolean
    End Function
    <DllImport("user32.dll", EntryPoint:="GetMenuItemCount")> Public Shared Function GetMenuItemCount(ByVal hMenu As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' SetLastError lets a False result be explained afterwards through Marshal.GetLastWin32Error.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="InsertMenuItem", CharSet:=CharSet.Unicode, SetLastError:=True)> Public Shared Function InsertMenuItem(ByVal hMenu As IntPtr, ByVal uItem As Integer, ByVal fByPosition As Boolean, ByRef lpmii As MENUITEMINFO) As Boolean
    End Function
    <DllImport("user32.dll", EntryPoint:="RemoveMenu", CharSet:=CharSet.Unicode, SetLastError:=True)> Public Shared Function RemoveMenu(ByVal hMenu As IntPtr, ByVal uPosition As UInt32, ByVal uFlags As MF) As Boolean
    End Function
    ''' <summary>
    ''' The Integer result is nonzero on success, or the chosen command id when wFlags asks for it
    ''' to be returned.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="TrackPopupMenu", CharSet:=CharSet.Auto)> Public Shared Function TrackPopupMenu(ByVal hMenu As IntPtr, ByVal wFlags As UInteger, ByVal x As Integer, ByVal y As Integer, ByVal nReserved As Integer, ByVal hWnd As IntPtr, ByVal lprc As IntPtr) As Integer
    End Function
    <DllImport("user32.dll", EntryPoint:="GetMenuItemInfo", CharSet:=CharSet.Unicode)> Public Shared Function GetMenuItemInfo(ByVal hMenu As IntPtr, ByVal uItem As UInteger, ByVal fByPosition As Boolean, ByRef lpmii As MENUITEMINFO) As Boolean
    End Function
    <DllImport("user32.dll", EntryPoint:="ClientToScreen")> Public Shared Function ClientToScreen(ByVal hWnd As IntPtr, ByRef lpPoint As POINT) As Boolean
    End Function
End Class
