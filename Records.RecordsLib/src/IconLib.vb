' Produces Bitmaps from Windows icons, either by index from an icon resource file through
' ExtractIconEx or for any path through SHGetFileInfo. Both GetIcon overloads run under one shared
' lock, so icon extraction is serialized across threads. Each native icon handle is copied into a
' managed Bitmap and then released with DestroyIcon. When extraction fails the result is Nothing.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging

Public Class IconLib
    Public Shared IconLoad As Integer = 0
    ''' <summary>
    ''' Both GetIcon overloads lock on this object, so only one thread extracts an icon at a time.
    ''' </summary>
    Private Shared _Lock As New Object

    ''' <summary>フォルダーのアイコンを取得する</summary>
    ''' <param name="large">大きいアイコンを取得する場合true</param>
    Public Shared Function GetFolderIcon(Optional ByVal large As Boolean = False) As System.Drawing.Bitmap
        Return GetIcon("%SystemRoot%\System32\shell32.dll", 3, large)
    End Function

    ''' <summary>デフォルトのアイコンを取得する</summary>
    ''' <param name="large">大きいアイコンを取得する場合true</param>
    Public Shared Function GetDefaultIcon(Optional ByVal large As Boolean = False) As System.Drawing.Bitmap
        Return GetIcon("%SystemRoot%\System32\shell32.dll", 0, large)
    End Function

    ''' <summary>
    ''' DLLからアイコンを取得する
    ''' </summary>
    Public Shared Function GetIcon(ByVal path As String, ByVal index As Integer, Optional ByVal large As Boolean = False) As System.Drawing.Bitmap
        SyncLock _Lock
            Dim bmp As System.Drawing.Bitmap = Nothing
            ' One-element arrays, because ExtractIconEx is asked for a single icon and fills one
            ' large and one small handle.
            Dim iconL(0) As IntPtr
            iconL(0) = IntPtr.Zero
            Dim iconS(0) As IntPtr
            iconS(0) = IntPtr.Zero
            Dim ret As System.UInt32 = APIGraphic.ExtractIconEx(path,
                                                     index,
                                                     iconL,
                                                     iconS,
                                                     1)
            ' ret is the number of icons extracted; zero skips all work and returns Nothing.
            If ret > 0 Then
                If large = False Then
                    ''小さいアイコンを取得
                    If Not iconS(0) = CType(0, System.IntPtr) Then
                        ' ToBitmap copies the pixels, so the native handle can be destroyed right
                        ' afterwards.
                        Dim ico As System.Drawing.Icon = System.Drawing.Icon.FromHandle(iconS(0))
                        bmp = ico.ToBitmap
                        APIGraphic.DestroyIcon(ico.Handle)
                        ico.Dispose()
                    End If

                    ' The unwanted size is destroyed as well, so neither extracted handle is left
                    ' behind.
                    If Not iconL(0) = CType(0, System.IntPtr) Then
                        APIGraphic.DestroyIcon(iconL(0))
                    End If
                Else
                    ''大きいアイコンを取得
                    If Not iconL(0) = CType(0, System.IntPtr) Then
                        Dim ico As System.Drawing.Icon = System.Drawing.Icon.FromHandle(iconL(0))
                        bmp = ico.ToBitmap
                        APIGraphic.DestroyIcon(ico.Handle)
                        ico.Dispose()
                    End If

                    If Not iconS(0) = CType(0, System.IntPtr) Then
                        APIGraphic.DestroyIcon(iconS(0))
                    End If
                End If
            End If
            Return bmp
        End SyncLock
    End Function

    Public Shared Function GetIcon(ByVal path As String, Optional ByVal large As Boolean = False) As System.Drawing.Bitmap
        SyncLock _Lock
            ' SHGetFileInfo fills shfi with the icon handle; a zero return means failure and
            ' leaves bmp Nothing.
            Dim shfi As SHFILEINFO = New SHFILEINFO()
            Dim shfResult As IntPtr

            Dim bmp As System.Drawing.Bitmap = Nothing
            If Not large Then
                ' The small and large branches differ only in the size flag passed to
                ' SHGetFileInfo.
                Dim flgs As SHGFI = SHGFI.SHGFI_ICON Or SHGFI.SHGFI_SMALLICON Or SHGFI.SHGFI_SHELLICONSIZE
                shfResult = APISH.SHGetFileInfo(path,
                                 0,
                                 shfi,
                                 Marshal.SizeOf(shfi),
                                 flgs)

                If Not shfResult = IntPtr.Zero Then
                    ' The handle comes from shfi.hIcon and is destroyed once the Bitmap copy
                    ' exists.
                    Dim ico As System.Drawing.Icon = System.Drawing.Icon.FromHandle(shfi.hIcon)
                    bmp = ico.ToBitmap
                    APIGraphic.DestroyIcon(ico.Handle)
                End If
            Else
                Dim flgs As SHGFI = SHGFI.SHGFI_ICON Or SHGFI.SHGFI_LARGEICON Or SHGFI.SHGFI_SHELLICONSIZE
                shfResult = APISH.SHGetFileInfo(path,
                                0,
                                shfi,
                                Marshal.SizeOf(shfi),
                                flgs)

                If Not shfResult = IntPtr.Zero Then
                    ' Same steps as the small-icon branch, with the large size flag.
                    Dim ico As System.Drawing.Icon = System.Drawing.Icon.FromHandle(shfi.hIcon)
                    bmp = ico.ToBitmap
                    APIGraphic.DestroyIcon(shfi.hIcon)
                End If
            End If
            Return bmp
        End SyncLock
    End Function


End Class
