Imports System.Runtime.InteropServices

''' <summary>
''' APIWindow のメニュー関数が使う構造体と定数.
''' </summary>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
Public Structure MENUITEMINFO
    ''' <summary>
    ''' Win32 menu functions read cbSize as the structure's marshalled size, so it has to be set
    ''' before the structure is passed.
    ''' </summary>
    Public cbSize As Integer
    Public fMask As Integer
    Public fType As Integer
    Public fState As Integer
    Public wID As Integer
    Public hSubMenu As IntPtr
    Public hbmpChecked As IntPtr
    Public hbmpUnchecked As IntPtr
    Public dwItemData As IntPtr
    ''' <summary>
    ''' With CharSet.Unicode this string marshals as UTF-16, and cch counts characters, not bytes.
    ''' </summary>
    Public dwTypeData As String
    Public cch As Integer
    Public hbmpItem As IntPtr
End Structure

Public Enum MF As UInteger
    MF_BYCOMMAND = &H0
    MF_BYPOSITION = &H400
End Enum

<Flags()> _
Public Enum MIIM As Integer
    ID = &H2
    FTYPE = &H100
    [STRING] = &H40
End Enum

<Flags()> _
Public Enum MFT As Integer
    [STRING] = &H0
    SEPARATOR = &H800
    ''' <summary>
    ''' This alias has the same value as SEPARATOR, &amp;H800.
    ''' </summary>
    MFT_SEPARATOR = SEPARATOR
End Enum

Public Enum MFS As Integer
    UNCHECKED = &H0
    [DEFAULT] = &H1000
End Enum

<Flags()> _
Public Enum TPM As UInteger
    TPM_LEFTALIGN = &H0
    TPM_RIGHTBUTTON = &H2
    TPM_RETURNCMD = &H100
End Enum
