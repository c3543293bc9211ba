' Stand-in for user32.dll, which this machine lacks: stubs/forward.c exports the entry points that
' APIWindow.vb declares and hands each call here. A popup menu is kept here as its list of items
' (MENUITEMINFO as APIWindowTypes.vb declares it) and is shown by TrackPopupMenu with Windows Forms.
Imports System.Runtime.InteropServices

Public NotInheritable Class User32
    ''' <summary>One menu item: its ID, its type (MFT) and its caption.</summary>
    Private Class Item
        Public ID As Integer
        Public Type As Integer
        Public Text As String
    End Class

    ''' <summary>
    ''' The shown menu. It takes every key while it is open, also the one that closes it, which
    ''' Windows Forms would otherwise hand on to the window's own keys.
    ''' </summary>
    Private Class Popup
        Inherits ContextMenu
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
            MyBase.ProcessCmdKey(msg, keyData)
            Return True
        End Function
    End Class

    Private Shared ReadOnly _Menus As New Dictionary(Of IntPtr, List(Of Item))
    Private Shared _Last As Integer

    ''' <summary>
    ''' There is no desktop window here; the null window stands for it, which the callers pass on
    ''' as the owner window of the archive DLLs and of ShellExecute.
    ''' </summary>
    Public Shared Function GetDesktopWindow() As IntPtr
        Return IntPtr.Zero
    End Function

    Public Shared Function CreatePopupMenu() As IntPtr
        _Last += 1
        _Menus(New IntPtr(_Last)) = New List(Of Item)
        Return New IntPtr(_Last)
    End Function

    Public Shared Function DestroyMenu(ByVal hMenu As IntPtr) As Integer
        Return If(_Menus.Remove(hMenu), 1, 0)
    End Function

    Public Shared Function GetMenuItemCount(ByVal hMenu As IntPtr) As Integer
        If Not _Menus.ContainsKey(hMenu) Then Return -1
        Return _Menus(hMenu).Count
    End Function

    ''' <summary>The offset of a MENUITEMINFO field in the structure the caller passed.</summary>
    Private Shared Function Field(ByVal name As String) As Integer
        Return Marshal.OffsetOf(GetType(MENUITEMINFO), name).ToInt32
    End Function

    ''' <summary>The item at a position, or with a command ID; Nothing if there is none.</summary>
    Private Shared Function Find(ByVal hMenu As IntPtr, ByVal item As Integer, ByVal byPosition As Boolean) As Item
        If Not _Menus.ContainsKey(hMenu) Then Return Nothing
        Dim items As List(Of Item) = _Menus(hMenu)
        If byPosition Then Return If(item >= 0 AndAlso item < items.Count, items(item), Nothing)
        Return items.Find(Function(i) i.ID = item)
    End Function

    ''' <summary>Inserts before the item at a position (or with an ID); past the end it appends.</summary>
    Public Shared Function InsertMenuItem(ByVal hMenu As IntPtr, ByVal uItem As Integer, ByVal fByPosition As Integer, ByVal lpmii As IntPtr) As Integer
        If Not _Menus.ContainsKey(hMenu) Then Return 0
        Dim items As List(Of Item) = _Menus(hMenu)
        Dim mii As MENUITEMINFO = CType(Marshal.PtrToStructure(lpmii, GetType(MENUITEMINFO)), MENUITEMINFO)
        Dim index As Integer = If(fByPosition <> 0, uItem, items.IndexOf(Find(hMenu, uItem, False)))
        If index < 0 OrElse index > items.Count Then index = items.Count
        items.Insert(index, New Item With {.ID = mii.wID, .Type = mii.fType, .Text = mii.dwTypeData})
        Return 1
    End Function

    ''' <summary>
    ''' Fills the fields that fMask asks for. The caption is copied into the caller's buffer of cch
    ''' characters; without a buffer only its length is given, as user32 does.
    ''' </summary>
    Public Shared Function GetMenuItemInfo(ByVal hMenu As IntPtr, ByVal uItem As Integer, ByVal fByPosition As Integer, ByVal lpmii As IntPtr) As Integer
        Dim it As Item = Find(hMenu, uItem, fByPosition <> 0)
        If it Is Nothing Then Return 0
        Dim mask As Integer = Marshal.ReadInt32(lpmii, Field("fMask"))
        If (mask And MIIM.ID) <> 0 Then Marshal.WriteInt32(lpmii, Field("wID"), it.ID)
        If (mask And MIIM.FTYPE) <> 0 Then Marshal.WriteInt32(lpmii, Field("fType"), it.Type)
        If (mask And MIIM.STRING) <> 0 Then
            Dim text As String = If(it.Text, "")
            Dim buffer As IntPtr = Marshal.ReadIntPtr(lpmii, Field("dwTypeData"))
            Dim cch As Integer = Marshal.ReadInt32(lpmii, Field("cch"))
            If buffer <> IntPtr.Zero AndAlso cch > 0 Then
                text = text.Substring(0, Math.Min(text.Length, cch - 1))
                Marshal.Copy((text & ChrW(0)).ToCharArray, 0, buffer, text.Length + 1)
            End If
            Marshal.WriteInt32(lpmii, Field("cch"), text.Length)
        End If
        Return 1
    End Function

    Public Shared Function RemoveMenu(ByVal hMenu As IntPtr, ByVal uPosition As Integer, ByVal uFlags As Integer) As Integer
        Dim it As Item = Find(hMenu, uPosition, (uFlags And MF.MF_BYPOSITION) <> 0)
        If it Is Nothing Then Return 0
        _Menus(hMenu).Remove(it)
        Return 1
    End Function

    ''' <summary>
    ''' Shows the menu at the screen point and waits until it closes. The chosen item's ID is the
    ''' result, 0 when the menu was dismissed, as with TPM_RETURNCMD, which every caller gives.
    ''' </summary>
    Public Shared Function TrackPopupMenu(ByVal hMenu As IntPtr, ByVal uFlags As Integer, ByVal x As Integer, ByVal y As Integer, ByVal hWnd As IntPtr) As Integer
        If Not _Menus.ContainsKey(hMenu) Then Return 0
        Dim id As Integer = 0
        ' The menu takes the keys while it is open: Windows Forms hands them to the context
        ' menu of the control that has the focus.
        Dim focus As Control = Control.FromHandle(hWnd).FindForm()
        Do While TypeOf focus Is ContainerControl AndAlso CType(focus, ContainerControl).ActiveControl IsNot Nothing
            focus = CType(focus, ContainerControl).ActiveControl
        Loop
        Dim saved As ContextMenu = focus.ContextMenu
        Using menu As New Popup
            For Each it As Item In _Menus(hMenu)
                Dim chosen As Integer = it.ID
                AddHandler menu.MenuItems.Add(If((it.Type And MFT.SEPARATOR) <> 0, "-", it.Text)).Click, Sub(sender As Object, e As EventArgs) id = chosen
            Next
            focus.ContextMenu = menu
            menu.Show(focus, focus.PointToClient(New Point(x, y)))
            focus.ContextMenu = saved
        End Using
        Return id
    End Function

    ''' <summary>Converts the POINT at lpPoint from the window's client coordinates to the screen's.</summary>
    Public Shared Function ClientToScreen(ByVal hWnd As IntPtr, ByVal lpPoint As IntPtr) As Integer
        Dim ctrl As Control = Control.FromHandle(hWnd)
        If ctrl Is Nothing Then Return 0
        Dim pt As Point = ctrl.PointToScreen(New Point(Marshal.ReadInt32(lpPoint, 0), Marshal.ReadInt32(lpPoint, 4)))
        Marshal.WriteInt32(lpPoint, 0, pt.X)
        Marshal.WriteInt32(lpPoint, 4, pt.Y)
        Return 1
    End Function
End Class
