' Loads file icons and image thumbnails on a background thread, so items can be listed before
' their icons exist. Callers queue FileItems with AddItem and a type (0 small icon, 1 large
' thumbnail), then call Start once. Main polls every 10 ms, takes the whole queue under
' MyIconLoaderLock, fills in missing bitmaps, pushes each item into MyIconCache and raises
' LoadIcon after each batch. Stop and Restart only toggle a flag the loop checks, while Abort ends
' the thread. Reads and writes of queued FileItems' icons go through the same shared lock that
' Clear, InItem and AddItem use.
Imports System.Threading
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Records.RecordsLib
Imports Records.RecordsLib.PluginApp

Public Class IconLoader
    ''' <summary>
    ''' Raised on the loader thread, not the caller's, after a batch ends without a stop request, so
    ''' handlers run on that thread.
    ''' </summary>
    Public Event LoadIcon()
    Dim _Thread As Thread
    Private _Items As New IconLoaderCollection
    Dim _Stop As Boolean
    Public Property ThumbnailMode As Boolean = False
    Public Property ThumbnailSize As Integer
    ''' <summary>
    ''' Set true while a batch is processed and false once it ends, including when Stop cuts it
    ''' short.
    ''' </summary>
    Public Property Busy As Boolean = False

    Public ReadOnly Property ItemCount As Integer
        Get
            Return _Items.Count
        End Get
    End Property

    Public Sub New()
        _Stop = False
        _Thread = Nothing
    End Sub

    Public Sub Clear()
        SyncLock MyIconLoaderLock
            _Items.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Linear search by FullName over items still waiting; items already taken into a running batch
    ''' are no longer found. Returning inside SyncLock still releases the lock.
    ''' </summary>
    Public Function InItem(ByVal item As FileItem) As Boolean
        SyncLock MyIconLoaderLock
            For Each i As IconLoaderItem In _Items
                If item.FullName = i.FileItem.FullName Then
                    Return True
                End If
            Next
        End SyncLock
        Return False
    End Function

    Public Sub AddItem(ByVal item As FileItem, ByVal type As Integer)
        SyncLock MyIconLoaderLock
            _Items.Add(New IconLoaderItem(item, type))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Creates at most one thread per instance; a second call shows a message box and leaves the
    ''' running thread alone.
    ''' </summary>
    Public Sub Start()
        If _Thread Is Nothing Then
            _Thread = New Thread(AddressOf Main)
            _Thread.Start()
        Else
            MsgBox("すでにアイコンローダーは起動しています。")
        End If
    End Sub

    ''' <summary>
    ''' The abort raises ThreadAbortException in Main, which resets it so the thread ends quietly;
    ''' Start must have run first, since _Thread is Nothing until then.
    ''' </summary>
    Public Sub Abort()
        _Thread.Abort()
    End Sub

    ''' <summary>
    ''' Only sets a flag: the loop keeps polling but does no work, and a running batch stops at its
    ''' next item.
    ''' </summary>
    Public Sub [Stop]()
        _Stop = True
    End Sub

    Public Sub Restart()
        _Stop = False
    End Sub

    Public Sub Main()
        Try
            Do

                System.Threading.Thread.Sleep(10)
                ' While stopped the queue is left intact, so items added now wait until Restart.
                If _Stop Then Continue Do

                If _Items.Count > 0 Then
                    'リストのバックアップを作成
                    Dim backup As New IconLoaderCollection
                    SyncLock MyIconLoaderLock
                        For Each i As IconLoaderItem In _Items
                            backup.Add(i)
                        Next
                        ' Clearing under the lock hands the whole queue to this batch, so AddItem
                        ' can keep queueing while the slow loading below runs outside the lock.
                        _Items.Clear()
                    End SyncLock
                    _Busy = True
                    For Each i As IconLoaderItem In backup
                        ' Items not yet reached when Stop is requested are dropped with the backup
                        ' and are not put back in the queue.
                        If _Stop Then Exit For
                        If i.FileItem.Break Then Continue For

                        Dim full_name As String
                        Dim fileex As String
                        Dim small As Bitmap
                        Dim large As Bitmap
                        ' Fields are read under the lock because other threads may change the same
                        ' FileItem; the loading itself then runs without holding it.
                        SyncLock MyIconLoaderLock
                            full_name = i.FileItem.FullName
                            fileex = i.FileItem.FileExtension
                            small = i.FileItem.SmallIcon
                            large = i.FileItem.LargeIcon
                        End SyncLock

                        ' Only missing bitmaps are loaded; a type other than 0 or 1 loads nothing
                        ' but still writes back and caches the item.
                        Select Case i.Type
                            Case 0
                                'アイコン
                                If small Is Nothing Then
                                    small = Utils.GetIcon(full_name)
                                End If
                            Case 1
                                'サムネイル
                                If large Is Nothing Then
                                    ' Non-image extensions get a large icon from
                                    ' PluginApp.Form.GetIcon instead of a thumbnail; images that
                                    ' fail to load fall back to it as well.
                                    If CheckFileType(fileex) = False Then
                                        large = PluginApp.Form.GetIcon(full_name, True)
                                    Else
                                        Try
                                            large = LoadThumbnail(full_name, ThumbnailSize)
                                        Catch ex As Exception
                                            large = PluginApp.Form.GetIcon(full_name, True)
                                        End Try
                                    End If
                                End If
                        End Select

                        'アイテムに追加
                        SyncLock MyIconLoaderLock
                            ' Writing back and caching happen in one locked step, so the cache
                            ' clones the icons just stored.
                            i.FileItem.SmallIcon = small
                            i.FileItem.LargeIcon = large
                            'キャッシュに追加
                            MyIconCache.Add(i.FileItem)
                        End SyncLock
                    Next
                    _Busy = False
                    backup.Clear()

                    ' A stop during the batch suppresses the redraw notification.
                    If _Stop Then Continue Do

                    'Viewに描画通知
                    RaiseEvent LoadIcon()
                End If

            Loop

        Catch ex As ThreadAbortException
            'スレッド強制終了
            System.Threading.Thread.ResetAbort()
        Catch ex As Exception
            ' Any other exception ends Main for good; because _Thread stays set, Start will not
            ' create a new thread afterwards.
            MsgBox("遅延アイコンローダーがアボートしました。:" & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Draws the image into a transparent square of thumbnailsize pixels, scaled to fit with its
    ''' aspect ratio kept and centred on the short side. Load failures propagate to the caller, who
    ''' owns the returned bitmap; the source image and canvas are disposed in Finally.
    ''' </summary>
    Public Overloads Function LoadThumbnail(ByVal path As String, Optional ByVal thumbnailsize As Integer = Nothing) As Bitmap
        Dim thumbnail_image As Bitmap = Nothing

        Dim original_image As Bitmap = Nothing
        Dim canvas As Graphics = Nothing
        Try
            original_image = New Bitmap(path)
            '縦横比を計算
            Dim height As Integer
            Dim width As Integer
            Dim _top As Integer
            Dim _left As Integer

            Dim orientation As ExifItemCollection = Nothing
            Try
                If original_image.PropertyItems IsNot Nothing Then
                    orientation = New ExifItemCollection(original_image.PropertyItems)
                    If orientation("Orientation") IsNot Nothing Then
                        ' The EXIF orientation is applied first, so the upright image's size
                        ' decides the layout below; unreadable EXIF data is ignored and the image
                        ' is used as loaded.
                        Select Case CInt(CType(orientation("Orientation").Value, Object())(0))
                            Case 1
                                'オリジナル
                            Case 2
                                '左右反転
                                original_image.RotateFlip(RotateFlipType.RotateNoneFlipX)
                            Case 3
                                '180度回転
                                original_image.RotateFlip(RotateFlipType.Rotate180FlipNone)
                            Case 4
                                '上下反転
                                original_image.RotateFlip(RotateFlipType.RotateNoneFlipY)
                            Case 5
                                '左に90度回転後左右反転
                                original_image.RotateFlip(RotateFlipType.Rotate90FlipX)
                            Case 6
                                '右に90度回転
                                original_image.RotateFlip(RotateFlipType.Rotate90FlipNone)
                            Case 7
                                '右に90度回転後左右反転
                                original_image.RotateFlip(RotateFlipType.Rotate270FlipX)
                            Case 8
                                '左に90度回転
                                original_image.RotateFlip(RotateFlipType.Rotate270FlipNone)
                        End Select
                    End If
                End If
            Catch ex As Exception
                'HACK:Exifデータが異常？
            End Try

            If original_image.Width > original_image.Height Then
                width = thumbnailsize
                ' E.g. 800x600 at size 100: width 100, height 600/(800/100)=75, top (100-75)\2=12,
                ' so the image sits 12 pixels down.
                height = original_image.Height / (original_image.Width / thumbnailsize)
                _top = (thumbnailsize - height) \ 2
                _left = 0
            Else
                ' Square images land here too; e.g. 600x800 at size 100 gives width 75, height 100
                ' and left 12.
                width = original_image.Width / (original_image.Height / thumbnailsize)
                height = thumbnailsize
                _top = 0
                _left = (thumbnailsize - width) \ 2
            End If

            '空のビットマップを作成
            thumbnail_image = New Bitmap(thumbnailsize, thumbnailsize, Imaging.PixelFormat.Format32bppArgb)
            'ビットマップをキャンバスに変換
            canvas = Graphics.FromImage(thumbnail_image)
            '補完方法として高品質補間を指定する
            canvas.InterpolationMode = InterpolationMode.High
            'キャンバスに描画する
            canvas.DrawImage(original_image, _left, _top, width, height)
            'キャンバスを破棄する
            canvas.Dispose()
        Finally
            If canvas Is Nothing = False Then canvas.Dispose()
            If original_image Is Nothing = False Then original_image.Dispose()
        End Try
        Return thumbnail_image
    End Function

    Shared Function GetOverlayIcon(ByVal strFiles As String, Optional ByVal large As Boolean = False) As Bitmap
        ' Delegates to ContextMenuModule, passing IntPtr.Zero as the first argument.
        Return ContextMenuModule.GetOverlayIcon(IntPtr.Zero, strFiles, large)
    End Function

    ''' <summary>
    ''' Case-insensitive match of the extension against the image formats that thumbnails are
    ''' attempted for.
    ''' </summary>
    Private Shared Function CheckFileType(ByVal ext As String)
        Select Case ext.ToUpper
            Case ".BMP", ".GIF", ".PNG", ".JPG", ".JPEG", ".TIFF"
                Return True
            Case Else
                Return False
        End Select
    End Function

End Class
