' Stand-in for user32.dll, which this machine lacks: stubs/forward.c exports the entry points that
' APIWindow.vb declares and hands each call here.
Public NotInheritable Class User32
    ''' <summary>
    ''' There is no desktop window here; the null window stands for it, which the callers pass on
    ''' as the owner window of the archive DLLs and of ShellExecute.
    ''' </summary>
    Public Shared Function GetDesktopWindow() As IntPtr
        Return IntPtr.Zero
    End Function
End Class
