Imports System.Runtime.InteropServices

''' <summary>
''' APIWindow のメニュー関数が使う構造体と定数.
''' </summary>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
Public Structure MENUITEMINFO
    Public cbSize As Integer
    Public fMask As Integer
    Public fType As Integer
    Public fState As Integer
    Public wID As Integer
    Public hSubMenu As IntPtr
    Public hbmpChecked As IntPtr
    Public hbmpUnchecked As IntPtr
    Public dwItemData As IntPtr
    Public dwTypeData As String
    Public cch As Integer
    Public hbmpItem As IntPtr
End Structure

Public Enum MF As UInteger
    MF_BYCOMMAND = &H0
    MF_BYPOSITION = &H400
End Enum
