' Stand-in for the Windows API module APIGraphic (shell32 ExtractIconEx, comctl32 ImageList_GetIcon,
' user32 DestroyIcon). The Windows shell's icons are not on this machine: every icon asked for is
' one generic blank placeholder of the asked size.
Public Class APIGraphic
    Private Shared _Small As New Bitmap(16, 16)
    Private Shared _Large As New Bitmap(32, 32)
    Private Shared _SmallIcon As IntPtr = _Small.GetHicon()
    Private Shared _LargeIcon As IntPtr = _Large.GetHicon()

    ''' <summary>
    ''' The handle of the generic icon. It belongs to this stand-in, so DestroyIcon keeps it.
    ''' </summary>
    Friend Shared Function GenericIcon(ByVal large As Boolean) As IntPtr
        If large Then Return _LargeIcon
        Return _SmallIcon
    End Function

    Public Shared Function ExtractIconEx(ByVal lpszFile As String, ByVal nIconIndex As Integer, ByVal phiconLarge() As IntPtr, ByVal phiconSmall() As IntPtr, ByVal nIcons As UInteger) As UInteger
        For i As Integer = 0 To CInt(nIcons) - 1
            If phiconLarge IsNot Nothing AndAlso i < phiconLarge.Length Then phiconLarge(i) = _LargeIcon
            If phiconSmall IsNot Nothing AndAlso i < phiconSmall.Length Then phiconSmall(i) = _SmallIcon
        Next
        Return nIcons
    End Function

    ''' <summary>
    ''' himl is a list handle from APISH.SHGetFileInfo with SYSICONINDEX: 1 small, 2 large.
    ''' </summary>
    Public Shared Function ImageList_GetIcon(ByVal himl As IntPtr, ByVal i As Integer, ByVal flags As Integer) As IntPtr
        If himl = IntPtr.Zero Then Return IntPtr.Zero
        Return GenericIcon(himl.ToInt64 = 2)
    End Function

    Public Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
        Return hIcon = _SmallIcon Or hIcon = _LargeIcon
    End Function
End Class
