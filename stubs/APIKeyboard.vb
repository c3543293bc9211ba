' Stand-in for the Windows API module APIKeyboard (user32 GetAsyncKeyState): the modifier keys
' and mouse buttons that Windows Forms knows are down.
Public Class APIKeyboard
    ''' <summary>
    ''' Negative while the key is down, 0 otherwise. Only modifier keys and mouse buttons are known.
    ''' </summary>
    Public Shared Function GetAsyncKeyState(ByVal vKey As Keys) As Short
        Dim down As Boolean = False
        Select Case vKey
            Case Keys.ShiftKey, Keys.LShiftKey, Keys.RShiftKey, Keys.Shift
                down = (Control.ModifierKeys And Keys.Shift) <> 0
            Case Keys.ControlKey, Keys.LControlKey, Keys.RControlKey, Keys.Control
                down = (Control.ModifierKeys And Keys.Control) <> 0
            Case Keys.Menu, Keys.LMenu, Keys.RMenu, Keys.Alt
                down = (Control.ModifierKeys And Keys.Alt) <> 0
            Case Keys.LButton
                down = (Control.MouseButtons And MouseButtons.Left) <> 0
            Case Keys.RButton
                down = (Control.MouseButtons And MouseButtons.Right) <> 0
            Case Keys.MButton
                down = (Control.MouseButtons And MouseButtons.Middle) <> 0
        End Select
        If down Then Return Short.MinValue
        Return 0
    End Function
End Class
