''' <summary>
''' 仮想ディレクトリの基本クラス。
''' </summary>
Public MustInherit Class VirtualDirectory
    ''' <summary>
    ''' Written only by the Path setter, which also derives _TempPath from it.
    ''' </summary>
    Private _Path As String
    Private _TempPath As String

#Region "Overrides"
    ''' <summary>区切り記号</summary>
    Protected Overridable ReadOnly Property Separator() As Char
        Get
            Return System.IO.Path.DirectorySeparatorChar '\
        End Get
    End Property
#End Region

#Region "MustOverrides"
    ''' <summary>
    ''' 仮想ディレクトリ内のファイル一覧を取得します。
    ''' </summary>
    ''' <param name="path">取得する仮想ディレクトリパス</param>
    ''' <returns>FileItemCollection</returns>
    Public MustOverride Function GetFiles(ByVal path As String) As FileItemCollection

#Region "Extensions"
    ''' <summary>
    ''' すべてのファイルを解凍します。
    ''' </summary>
    ''' <param name="path">解凍するディレクトリパス</param>
    ''' <returns>VirtualDirectoryResult</returns>
    Public MustOverride Function Extract(ByVal path As String) As VirtualDirectoryResult
#End Region

#Region "ReadOnly"
    ''' <summary>
    ''' 単一ファイルを解凍し、そのパスを返します。
    ''' </summary>
    ''' <param name="path">解凍するファイルパス</param>
    ''' <returns></returns>
    Public MustOverride Function [Get](ByVal path As String) As String
#End Region

#Region "ReadWrite"
    ''' <summary>
    ''' ファイルを追加します。
    ''' </summary>
    ''' <param name="srcpath">追加元ファイルパス</param>
    ''' <param name="dstpath">追加先ファイルパス</param>
    ''' <returns>VirtualDirectoryResult</returns>
    Public MustOverride Function Add(ByVal srcpath As String, ByVal dstpath As String) As VirtualDirectoryResult

    ''' <summary>
    ''' ファイルを削除します。
    ''' </summary>
    ''' <param name="path">削除するファイルパス</param>
    ''' <returns>VirtualDirectoryResult</returns>
    Public MustOverride Function Delete(ByVal path As String) As VirtualDirectoryResult

    ''' <summary>
    ''' ファイル名を変更します。
    ''' </summary>
    ''' <param name="path">リネームするファイルパス</param>
    ''' <param name="newname">新しい名前</param>
    ''' <returns>VirtualDirectoryResult</returns>
    Public MustOverride Function Rename(ByVal path As String, ByVal newname As String) As VirtualDirectoryResult

    ''' <summary>
    ''' ディレクトリを作成します。
    ''' </summary>
    ''' <param name="path">作成するディレクトリ</param>
    ''' <returns>VirtualDirectoryResult</returns>
    Public MustOverride Function CreateDirectory(ByVal path As String) As VirtualDirectoryResult
#End Region
#End Region

#Region "UsePathValidator"
    ''' <summary>
    ''' PathValidator.Separatorを含まない仮想ディレクトリパス(".lzh")。
    ''' </summary>
    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal value As String)
            ' Setting Path also recomputes TempPath, so Path must be assigned before TempPath is
            ' read; until then TempPath is Nothing.
            _Path = value
            'PathValidator.Separatorをなしに変換してフルパス化
            Dim tempName As String = _Path
            tempName = tempName.Replace(":", "@")
            tempName = tempName.Replace(PathValidator.Separator, "@")
            _TempPath = Common.AddSep(PluginApp.VFS.TempPath) + tempName
        End Set
    End Property

    ''' <summary>
    ''' コピーした一時ファイルのフルパス(.lzh)。
    ''' </summary>
    Public ReadOnly Property TempPath() As String
        Get
            Return _TempPath
        End Get
    End Property
#End Region

    Public Sub New()
        '抽象クラス(MustInherit)では、インスタンス化出来ない
    End Sub

    ''' <summary>
    ''' フルパス(.lzh\FOLDERNAME\FILENAME.TXT)から、相対パス(FOLDERNAME\FILENAME.TXT)を返します。
    ''' </summary>
    ''' <param name="path">フルパス</param>
    ''' <returns>FileItemCollection</returns>
    Public Function GetVirtualFiles(ByVal path As String, Optional ByVal mask As String = "*", Optional ByVal parent As Boolean = False) As FileItemCollection
        ' Delegates the listing to the subclass; when it returns Nothing, this method also returns
        ' Nothing without masking.
        Dim fic As FileItemCollection = GetFiles(path)
        ' The mask and each file name (below) are both upper-cased, so the Like match ignores
        ' case: mask "*.txt" becomes "*.TXT" and keeps "readme.txt".
        mask = mask.ToUpper
        If fic IsNot Nothing Then
            ' Stamps the listing with this archive's Path, the Virtual flag and TempPath, so
            ' entries can be told apart from real disk listings.
            fic.DirectoryName = Me.Path
            fic.Virtual = True
            fic.TempPath = TempPath

            '上へはいつでも追加する
            If parent Then
                Dim fi As FileItem = Nothing
                fi = New FileItem
                fi.IsDirectory = True
                fi.IsParent = True
                fi.Length = -1
                fi.VirtualPath = path
                fi.FileName = ".."
                ' The archive path, separator and inner path are joined, then passed through
                ' Common.ChompSep.
                fi.FullName = Common.ChompSep(Me.Path + PathValidator.Separator + path)
                fic.Insert(0, fi)
            End If

            '取り出したリストをマスクしてくれる
            Dim i As Integer
            ' Walks from the end so that RemoveAt never shifts an item that is still to be
            ' visited.
            For i = fic.Count - 1 To 0 Step -1
                Dim fio As FileItem = fic.Item(i)

                'マスクに一致しないアイテムは削除する
                If fio.IsDirectory = False And _
                Not fio.FileName.ToUpper Like mask Then
                    fic.RemoveAt(i)
                End If
            Next

            Return fic
        End If
        Return Nothing
    End Function
End Class
