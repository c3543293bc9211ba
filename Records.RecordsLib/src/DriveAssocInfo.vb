' Holds a drive together with large and small bitmaps taken from the system shell icon library,
' picked by drive type when the item-based constructor runs. The icons are extracted once and kept
' as bitmaps, so the native icon handles can be released right away.
Imports System.Drawing

''' <summary>ドライブアイコンはHDD, FD, CD-ROMのものに限られ、ローディングも遅い。
''' ドライブは、長時間再接続されることがないので、関連するアイコンを初回のみ取得し記憶しておく。</summary>
Public Class DriveAssocInfo

#Region "Members"
    Private _DriveItem As DriveItem
    Private _LargeIcon As Bitmap
    Private _SmallIcon As Bitmap
#End Region

#Region "Properties"
    Public Property DriveItem() As DriveItem
        Get
            Return _DriveItem
        End Get
        Set(ByVal Value As DriveItem)
            _DriveItem = Value
        End Set
    End Property

    Public Property LargeIcon() As Bitmap
        Get
            Return _LargeIcon
        End Get
        Set(ByVal Value As Bitmap)
            _LargeIcon = Value
        End Set
    End Property

    Public Property SmallIcon() As Bitmap
        Get
            Return _SmallIcon
        End Get
        Set(ByVal Value As Bitmap)
            _SmallIcon = Value
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        _DriveItem = Nothing
        _LargeIcon = Nothing
        _SmallIcon = Nothing
    End Sub

    Public Sub New(ByVal item As DriveItem)
        Me.New()
        ' Icon index into shell32.dll chosen by drive type; unknown types fall back to the
        ' fixed-drive index, and removable drives A and B get an index of their own.
        Dim index As Integer = 0
        Dim libname As String = "%SystemRoot%\System32\shell32.dll"

        'アイコン読み込み
        Select Case item.DriveItemType
            Case DriveItemType.Fixed '固定
                index = 8
            Case DriveItemType.Removable '外付け (Drive A:, B: の場合フロッピー)
                If item.Letter = "A" Or item.Letter = "B" Then
                    index = 6
                Else
                    index = 7
                End If
            Case DriveItemType.Network 'ネットワーク
                index = 9
            Case DriveItemType.CDRom 'CD-ROM
                index = 11
            Case Else
                index = 8
        End Select

        Dim iconl(0), icons(0) As IntPtr
        Dim r As UInteger

        iconl(0) = IntPtr.Zero
        icons(0) = IntPtr.Zero
        ' Requests one icon at index in both sizes; the result counts the icons extracted, and
        ' zero leaves both bitmaps Nothing.
        r = APIGraphic.ExtractIconEx(libname, index, iconl, icons, 1)
        If CULng(r) > 0 Then
            If iconl(0) <> IntPtr.Zero Then
                ' ToBitmap makes an independent copy, so the handle can be destroyed at once; an
                ' Icon made by FromHandle does not own its handle, so DestroyIcon is what frees
                ' it.
                _LargeIcon = Icon.FromHandle(iconl(0)).ToBitmap()
                APIGraphic.DestroyIcon(iconl(0))
            End If

            If (icons(0) <> IntPtr.Zero) Then
                _SmallIcon = Icon.FromHandle(icons(0)).ToBitmap()
                APIGraphic.DestroyIcon(icons(0))
            End If
        End If
    End Sub
#End Region

End Class
