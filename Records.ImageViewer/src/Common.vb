' Holds shared state for the image viewer: the plugin instance, its configuration, a search word
' and four tables of configuration items. Each Initialize routine builds one or more tables by
' calling ConfigItemCollection.Add with a key, a Japanese label or description, and False. The
' table fields stay Nothing until their Initialize routine runs, so that routine must run before
' the table is read. Running it again replaces the table with a new collection rather than adding
' to the old one.
Imports Records.RecordsLib

Module Common
    ''' <summary>
    ''' MyPlugin, MyConfig and MySearchWord are never assigned in this module, so they start as
    ''' Nothing.
    ''' </summary>
    Public MyPlugin As ImageViewerPlugin
    Public MyConfig As Config
    Public MyCommandList As ConfigItemCollection
    Public MyViewModeList As ConfigItemCollection
    Public MyExifPosition As ConfigItemCollection
    Public MyViewAlgorith As ConfigItemCollection

    Public MySearchWord As String

    ''' <summary>
    ''' Command entries leave the second argument empty and put their Japanese description third.
    ''' The view-mode and other tables do the reverse, with the label second and the third argument
    ''' empty.
    ''' </summary>
    Public Sub InitializeCommandList()
        MyCommandList = New ConfigItemCollection()
        With MyCommandList
            .Add("ExitViewer", "", "ビュアを終了する", False)

            .Add("ImageUp", "", "イメージを上にスクロールする", False)
            .Add("ImageDown", "", "イメージを下にスクロールする", False)
            .Add("ImageRight", "", "イメージを右にスクロールする", False)
            .Add("ImageLeft", "", "イメージを左にスクロールする", False)

            .Add("ImageZoomIn", "", "イメージを拡大する", False)
            .Add("ImageZoomOut", "", "イメージを縮小する", False)

            .Add("ImageUpOrPrevious", "", "前のイメージを見る、スクロールバーがあるときは上にスクロールする", False)
            .Add("ImageDownOrNext", "", "次のイメージを見る、スクロールバーがあるときは下にスクロールする", False)
            .Add("ImageLeftOrPrevious", "", "前のイメージを見る、スクロールバーがあるときは左にスクロールする", False)
            .Add("ImageRightOrNext", "", "次のイメージを見る、スクロールバーがあるときは右にスクロールする", False)
            .Add("ImageNext", "", "次のイメージを見る", False)
            .Add("ImagePrevious", "", "前のイメージを見る", False)

            .Add("NonStretch", "", "等倍表示する", False)
            .Add("Stretch", "", "大きなイメージを画面に合わせて縮小する", False)
            .Add("StretchWidth", "", "大きなイメージを画面の横幅に合わせる", False)
            .Add("StretchHeight", "", "大きなイメージを画面の縦幅に合わせる", False)
            .Add("StretchLookLarge", "", "大きなイメージをなるべく大きく表示する", False)
            .Add("StretchFull", "", "大きなイメージは画面に合わせて縮小する、小さなイメージは拡大表示する", False)

            .Add("ImageLeftFlip", "", "イメージを左回転する", False)
            .Add("ImageRightFlip", "", "イメージを右回転する", False)
            .Add("ImageVerticalFlip", "", "イメージを左右反転する", False)
            .Add("ImageHorizonFlip", "", "イメージを上下反転する", False)
            .Add("ImageCopy", "", "イメージをクリップボードにコピーする", False)
            .Add("ImageLight", "", "輝度を上げる", False)
            .Add("ImageDark", "", "輝度を下げる", False)
            .Add("IEMask", "", "IE風のマスクをかける", False)
            .Add("IEMask2", "", "透かしを表示する", False)
            .Add("IEMask3", "", "透かしを削除する", False)

            .Add("Reload", "", "イメージをリロードする", False)
            .Add("ViewExif", "", "Exif情報を表示する", False)

            .Add("FullScreen", "", "フルスクリーンにする", False)

            .Add("Edit", "", "エディタを起動する", False)
            .Add("ConfigDialog", "", "設定画面を起動する", False)

            ' Only the command table is sorted, and only after every entry has been added. The
            ' view-mode, Exif-position and algorithm tables are not sorted here.
            .Sort()
        End With
    End Sub

    ''' <summary>
    ''' These keys repeat the stretch command keys, except the first, which is Normal rather than
    ''' NonStretch.
    ''' </summary>
    Public Sub InitializeViewModeList()
        MyViewModeList = New ConfigItemCollection()
        With MyViewModeList
            .Add("Normal", "等倍表示", "", False)
            .Add("Stretch", "全体表示", "", False)
            .Add("StretchWidth", "横幅が収まるように表示", "", False)
            .Add("StretchHeight", "高さが収まるように表示", "", False)
            .Add("StretchLookLarge", "なるべく大きく表示", "", False)
            .Add("StretchFull", "引き伸ばして表示", "", False)
        End With
    End Sub

    ''' <summary>
    ''' Fills two small choice tables: four corner positions for the Exif display, and three quality
    ''' levels (none, low, high).
    ''' </summary>
    Public Sub InitializeOther()
        MyExifPosition = New ConfigItemCollection()
        With MyExifPosition
            .Add("LeftTop", "左上", "", False)
            .Add("RightTop", "右上", "", False)
            .Add("LeftBottom", "左下", "", False)
            .Add("RightBottom", "右下", "", False)
        End With

        MyViewAlgorith = New ConfigItemCollection()
        With MyViewAlgorith
            .Add("None", "なし", "", False)
            .Add("Low", "低品質", "", False)
            .Add("High", "高品質", "", False)
        End With
    End Sub
End Module
