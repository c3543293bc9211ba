''' <summary>
''' プラグインメッセージ
''' </summary>
Public Class PluginMessage

    ''' <summary>
    ''' メッセージ表示(アイテム)
    ''' </summary>
    ''' <param name="item">メッセージIDのアイテム</param>
    ''' <param name="style">ボタンスタイル</param>
    ''' <param name="title">タイトル</param>
    ''' <param name="form">表示元のフォーム</param>
    ''' <returns>結果</returns>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function Show(ByVal item As PluginMessageItem, Optional ByVal style As MessageStyle = MessageStyle.OKOnly, Optional ByVal title As String = "", Optional ByVal form As Form = Nothing) As MessageResult

        ' The item overloads only forward item.Text, so a null item throws NullReferenceException
        ' before any form is created.
        Return Show(item.Text, style, title, form)

    End Function

    ''' <summary>
    ''' メッセージ表示
    ''' </summary>
    ''' <param name="message">メッセージ</param>
    ''' <param name="style">ボタンスタイル</param>
    ''' <param name="title">タイトル</param>
    ''' <param name="form">表示元のフォーム</param>
    ''' <returns>結果</returns>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function Show(ByVal message As String, Optional ByVal style As MessageStyle = MessageStyle.OKOnly, Optional ByVal title As String = "", Optional ByVal form As Form = Nothing) As MessageResult

        ' Each call builds a fresh MessageForm and reads Result only after FormShowDialog returns,
        ' so no state is shared between calls.
        Using frm As New MessageForm
        frm.Style = style
        frm.Message = message
        frm.Title = title

        FormShowDialog(frm, form)

        Return frm.Result
        End Using

    End Function

    ''' <summary>入力表示(アイテム)</summary>
    ''' <param name="item">メッセージIDのアイテム</param>
    ''' <param name="value">初期値</param>
    ''' <param name="title">タイトル</param>
    ''' <returns>入力値</returns>
    ''' <param name="form">表示元のフォーム</param>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function Input(ByVal item As PluginMessageItem, Optional ByVal value As String = "", Optional ByVal title As String = "", Optional ByVal inputindex As Integer = -1, Optional ByVal form As Form = Nothing) As String

        Return Input(item.Text, value, title, inputindex, form)

    End Function

    ''' <summary>入力表示</summary>
    ''' <param name="message">メッセージ</param>
    ''' <param name="value">初期値</param>
    ''' <param name="title">タイトル</param>
    ''' <returns>入力値</returns>
    ''' <param name="form">表示元のフォーム</param>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function Input(ByVal message As String, Optional ByVal value As String = "", Optional ByVal title As String = "", Optional ByVal inputindex As Integer = -1, Optional ByVal form As Form = Nothing) As String

        Using frm As New MessageForm
        frm.Style = MessageStyle.InputBox
        frm.Message = message
        frm.Value = value
        frm.Title = title
        ' The index is passed through unchanged, and -1 is the default when the caller gives none.
        frm.InputIndex = inputindex

        FormShowDialog(frm, form)

        ' Any result other than OK yields an empty string, so the caller cannot tell a cancelled
        ' input from an empty entry.
        If frm.Result = MessageResult.OK Then Return frm.Value Else Return ""
        End Using

    End Function

    ''' <summary>ファイル参照入力表示(アイテム)</summary>
    ''' <param name="item">メッセージIDのアイテム</param>
    ''' <param name="value">初期値</param>
    ''' <param name="title">タイトル</param>
    ''' <returns>入力値</returns>
    ''' <param name="form">表示元のフォーム</param>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function InputWithFileReference(ByVal item As PluginMessageItem, Optional ByVal value As String = "", Optional ByVal title As String = "", Optional ByVal form As Form = Nothing) As String

        Return InputWithFileReference(item.Text, value, title, form)

    End Function

    ''' <summary>ファイル参照入力表示</summary>
    ''' <param name="text">メッセージ</param>
    ''' <param name="value">初期値</param>
    ''' <param name="title">タイトル</param>
    ''' <returns>入力値</returns>
    ''' <param name="form">表示元のフォーム</param>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function InputWithFileReference(ByVal text As String, Optional ByVal value As String = "", Optional ByVal title As String = "", Optional ByVal form As Form = Nothing) As String

        Using frm As New MessageForm
        frm.Style = MessageStyle.InputBoxWithFileReference
        frm.Message = text
        frm.Value = value
        frm.Title = title

        FormShowDialog(frm, form)

        ' As with Input, a cancel and an empty path both come back as an empty string.
        If frm.Result = MessageResult.OK Then Return frm.Value Else Return ""
        End Using

    End Function

    ''' <summary>
    ''' 検索表示(アイテム)
    ''' </summary>
    ''' <param name="item">メッセージIDのアイテム</param>
    ''' <param name="click">Acceptボタンクリック時のイベント</param>
    ''' <param name="value">初期値</param>
    ''' <param name="title">タイトル</param>
    ''' <returns>入力値</returns>
    ''' <param name="form">表示元のフォーム</param>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function Search(ByVal item As PluginMessageItem, ByVal click As MessageForm.AcceptButtonClick, Optional ByVal value As String = "", Optional ByVal title As String = "", Optional ByVal form As Form = Nothing) As String

        Return Search(item.Text, click, value, title, form)

    End Function

    ''' <summary>
    ''' 検索表示
    ''' </summary>
    ''' <param name="text">メッセージ</param>
    ''' <param name="click">Acceptボタンクリック時のイベント</param>
    ''' <param name="value">初期値</param>
    ''' <param name="title">タイトル</param>
    ''' <returns>入力値</returns>
    ''' <param name="form">表示元のフォーム</param>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function Search(ByVal text As String, ByVal click As MessageForm.AcceptButtonClick, Optional ByVal value As String = "", Optional ByVal title As String = "", Optional ByVal form As Form = Nothing) As String

        Using frm As New MessageForm
        frm.Style = MessageStyle.Search
        frm.Message = text
        frm.Value = value
        frm.Title = title
        ' The delegate is split into its target object and MethodInfo. A Shared method has no
        ' target, so MethodInstance becomes Nothing.
        frm.MethodInstance = click.Target
        frm.AcceptButtonClickMethod = click.Method

        FormShowDialog(frm, form)

        If frm.Result = MessageResult.OK Then Return frm.Value Else Return ""
        End Using

    End Function

    ''' <summary>
    ''' インクリメンタル検索表示(アイテム)
    ''' </summary>
    ''' <param name="item">メッセージIDのアイテム</param>
    ''' <param name="selectitem">項目選択時のイベント</param>
    ''' <param name="textchange">テキストが変更されたイベント</param>
    ''' <param name="title">タイトル</param>
    ''' <returns>入力値</returns>
    ''' <param name="left">表示位置(座標指定時)</param>
    ''' <param name="searchfromtop">先頭から検索</param>
    ''' <param name="form">表示元のフォーム</param>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function IncrementalSearch(ByVal item As PluginMessageItem, ByVal selectitem As MessageForm.SelectItem, ByVal textchange As MessageForm.TextChange, Optional ByVal title As String = "", Optional ByVal left As Integer = Integer.MinValue, Optional ByVal searchfromtop As Boolean = False, Optional ByVal form As Form = Nothing) As String

        Return IncrementalSearch(item.Text, selectitem, textchange, title, left, searchfromtop, form)

    End Function

    ''' <summary>
    ''' インクリメンタル検索表示
    ''' </summary>
    ''' <param name="text">メッセージ</param>
    ''' <param name="selectitem">項目選択時のイベント</param>
    ''' <param name="textchange">テキストが変更されたイベント</param>
    ''' <param name="title">タイトル</param>
    ''' <returns>入力値</returns>
    ''' <param name="left">表示位置(座標指定時)</param>
    ''' <param name="searchfromtop">先頭から検索</param>
    ''' <param name="form">表示元のフォーム</param>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function IncrementalSearch(ByVal text As String, ByVal selectitem As MessageForm.SelectItem, ByVal textchange As MessageForm.TextChange, Optional ByVal title As String = "", Optional ByVal left As Integer = Integer.MinValue, Optional ByVal searchfromtop As Boolean = False, Optional ByVal form As Form = Nothing) As String

        Using frm As New MessageForm
        frm.Style = MessageStyle.IncrementalSearch
        frm.Message = text
        frm.Title = title
        ' Checked carries the search-from-top flag, and it is False unless the caller asks for it.
        frm.Checked = searchfromtop
        ' Only textchange.Target becomes the instance. The Target of selectitem is dropped and
        ' only its MethodInfo reaches the form.
        frm.MethodInstance = textchange.Target
        frm.TextChangeMethod = textchange.Method
        frm.SelectItemMethod = selectitem.Method

        ' Integer.MinValue means no position was given, so the form is centred on screen.
        ' Otherwise top is 64 px above the main form's vertical middle, e.g. Bottom 800 and Height
        ' 600 give 800 - 300 - 64 = 436.
        If left <> Integer.MinValue Then
            frm.StartPosition = FormStartPosition.Manual
            frm.Left = left
            ' Height / 2 is a Double division, and CInt rounds the result to the nearest integer.
            frm.Top = CInt(PluginApp.Form.Bottom - PluginApp.Form.Height / 2 - 64)
        Else
            frm.StartPosition = FormStartPosition.CenterScreen
        End If

        FormShowDialog(frm, form)

        If frm.Result = MessageResult.OK Then Return frm.Value Else Return ""
        End Using

    End Function


    ''' <summary>
    ''' アイテムの選択表示(アイテム)
    ''' </summary>
    ''' <param name="item">メッセージIDのアイテム</param>
    ''' <param name="header">リストのヘッダー</param>
    ''' <param name="items">アイテムリスト</param>
    ''' <param name="title">タイトル</param>
    ''' <returns>選択されたリストビューのアイテム</returns>
    ''' <param name="form">表示元のフォーム</param>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function Selector(ByVal item As PluginMessageItem, ByVal header As String, ByVal items As List(Of ListViewItem), Optional ByVal title As String = "", Optional ByVal form As Form = Nothing) As ListViewItem

        Return Selector(item.Text, header, items, title, form)

    End Function

    ''' <summary>
    ''' アイテムの選択表示
    ''' </summary>
    ''' <param name="text">メッセージ</param>
    ''' <param name="header">リストのヘッダー</param>
    ''' <param name="items">アイテムリスト</param>
    ''' <param name="title">タイトル</param>
    ''' <returns>選択されたリストビューのアイテム</returns>
    ''' <param name="form">表示元のフォーム</param>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function Selector(ByVal text As String, ByVal header As String, ByVal items As List(Of ListViewItem), Optional ByVal title As String = "", Optional ByVal form As Form = Nothing) As ListViewItem

        Using frm As New MessageForm
        frm.Style = MessageStyle.Selector
        frm.Message = text
        frm.Title = title
        frm.Header = header
        frm.Items = items

        FormShowDialog(frm, form)

        ' Unlike the input dialogs, a non-OK result returns Nothing here, so callers must check
        ' for Nothing rather than an empty string.
        If frm.Result = MessageResult.OK Then Return frm.SelectedItem Else Return Nothing
        End Using

    End Function

    ''' <summary>
    ''' 入力付きのアイテム選択(アイテム)
    ''' </summary>
    ''' <param name="item">メッセージIDのアイテム</param>
    ''' <param name="header">リストのヘッダー</param>
    ''' <param name="items">アイテムリスト</param>
    ''' <param name="value">入力の初期値</param>
    ''' <param name="title">タイトル</param>
    ''' <returns>入力値</returns>
    ''' <param name="form">表示元のフォーム</param>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function InputSelector(ByVal item As PluginMessageItem, ByVal header As String, ByVal items As List(Of ListViewItem), Optional ByVal value As String = "", Optional ByVal title As String = "", Optional ByVal form As Form = Nothing) As String

        Return InputSelector(item.Text, header, items, value, title, form)

    End Function

    ''' <summary>
    ''' 入力付きのアイテム選択
    ''' </summary>
    ''' <param name="text">メッセージ</param>
    ''' <param name="header">リストのヘッダー</param>
    ''' <param name="items">アイテムリスト</param>
    ''' <param name="value">入力の初期値</param>
    ''' <param name="title">タイトル</param>
    ''' <returns>入力値</returns>
    ''' <param name="form">表示元のフォーム</param>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function InputSelector(ByVal text As String, ByVal header As String, ByVal items As List(Of ListViewItem), Optional ByVal value As String = "", Optional ByVal title As String = "", Optional ByVal form As Form = Nothing) As String

        Using frm As New MessageForm
        frm.Style = MessageStyle.InputSelector
        frm.Message = text
        frm.Title = title
        frm.Header = header
        frm.Items = items
        frm.Value = value

        FormShowDialog(frm, form)

        ' The returned value is the text in the input box, not the selected ListViewItem, and it
        ' is empty when the dialog is not confirmed.
        If frm.Result = MessageResult.OK Then Return frm.Value Else Return ""
        End Using

    End Function

    ''' <summary>
    ''' 処理中表示(アイテム)
    ''' </summary>
    ''' <param name="item">メッセージIDのアイテム</param>
    ''' <param name="title">タイトル</param>
    ''' <returns>結果</returns>
    ''' <param name="form">表示元のフォーム</param>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function ProcessStop(ByVal item As PluginMessageItem, Optional ByVal title As String = "", Optional ByVal form As Form = Nothing) As MessageForm

        Return ProcessStop(item.Text, title, form)

    End Function

    ''' <summary>
    ''' 処理中表示
    ''' </summary>
    ''' <param name="text">メッセージ</param>
    ''' <param name="title">タイトル</param>
    ''' <returns>結果</returns>
    ''' <param name="form">表示元のフォーム</param>
    ''' <exception cref="PluginCancelException">キャンセル</exception>
    Public Shared Function ProcessStop(ByVal text As String, Optional ByVal title As String = "", Optional ByVal form As Form = Nothing) As MessageForm

        ' The form is shown modeless and returned at once, so the caller can keep working and
        ' close it when the processing ends.
        Dim frm As New MessageForm
        frm.Style = MessageStyle.ProcessStop
        frm.Message = text
        frm.Title = title

        FormShow(frm)

        Return frm

    End Function

    ''' <summary>
    ''' メッセージフォームを表示
    ''' </summary>
    ''' <param name="frm">MessageForm</param>
    Private Shared Sub FormShow(ByVal frm As MessageForm)

        ' On the application's UI thread the main form becomes the owner. On any other thread no
        ' owner is set, because the main form belongs to the UI thread.
        If Threading.Thread.CurrentThread Is PluginApp.Thread Then
            frm.Show(PluginApp.Form)
        Else
            '別スレッドの場合
            frm.Show()
        End If

    End Sub

    ''' <summary>
    ''' メッセージフォームを表示(ShowDialog版)
    ''' </summary>
    ''' <param name="frm">MessageForm</param>
    ''' <param name="owner">表示元のフォーム(Nothingならメインフォーム)</param>
    Private Shared Function FormShowDialog(ByVal frm As MessageForm, ByVal owner As Form) As DialogResult

        ' Modal dialogs requested from another thread are passed to PluginApp.DialogManager, and
        ' its result is returned unchanged.
        If Threading.Thread.CurrentThread Is PluginApp.Thread Then
            Return frm.ShowDialog(If(owner, PluginApp.Form))
        Else
            '別スレッドの場合
            Return PluginApp.DialogManager.AddShowDialog(frm)
        End If

    End Function


End Class
