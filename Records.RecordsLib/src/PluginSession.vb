''' <summary>セッション情報</summary>
Public Class PluginSession
    Inherits Collections.Generic.Dictionary(Of String, String)

    ''' <summary>変更がされたらTrue</summary>
    Private _Modify As Boolean = False

    ''' <summary>指定プラグインのユニークなキーを取得または設定</summary>
    Default Public Overloads Property Item(ByVal pluginname As String, ByVal key As String) As String
        Get
            ' Entries are stored flat as pluginname.key, so plugin "Foo" with key "Size" uses
            ' "Foo.Size". A missing entry reads as an empty string instead of throwing.
            If Me.ContainsKey(pluginname & "." & key) Then
                Return MyBase.Item(pluginname & "." & key)
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            ' The modified flag is raised only when a key is added or a value actually changes, so
            ' assignments that repeat the current value don't force a Save to write.
            If Me.ContainsKey(pluginname & "." & key) Then
                If MyBase.Item(pluginname & "." & key) <> Value Then
                    MyBase.Item(pluginname & "." & key) = Value
                    _Modify = True
                End If
            Else
                MyBase.Item(pluginname & "." & key) = Value
                _Modify = True
            End If
        End Set
    End Property

    ''' <summary>セッション情報を読み込む</summary>
    ''' <param name="filename">ファイルパス</param>
    Public Sub Load(ByVal filename As String)

        ' Opens the file, creating it when absent, and decodes it as Shift_JIS.
        Dim fs As New IO.FileStream(filename, IO.FileMode.OpenOrCreate, IO.FileAccess.Read)
        Dim sr As New IO.StreamReader(fs, System.Text.Encoding.GetEncoding("Shift_jis"))

        Dim s As String
        Dim p As Integer

        While sr.EndOfStream = False
            s = sr.ReadLine
            ' Each line is split at its first "=", so "Foo.Size=a=b" stores "a=b" under
            ' "Foo.Size". Lines with no "=" or an empty key are skipped, and later duplicates
            ' overwrite earlier ones.
            p = s.IndexOf("=")
            If p >= 1 Then
                Me.Item(s.Substring(0, p)) = s.Substring(p + 1)
            End If
        End While
        sr.Close()
        ' Loaded content counts as unmodified, so a Save right after Load writes nothing.
        _Modify = False

    End Sub

    ''' <summary>セッション情報を保存</summary>
    ''' <param name="filename">ファイルパス</param>
    Public Sub Save(ByVal filename As String)

        ' Writes only when a change went through the two-part indexer; changes made through the
        ' single-key dictionary indexer don't set the flag. The file is then rewritten in full as
        ' key=value lines.
        If _Modify Then
            Dim fs As New IO.FileStream(filename, IO.FileMode.Create, IO.FileAccess.Write)
            Dim sw As New IO.StreamWriter(fs, System.Text.Encoding.GetEncoding("Shift_jis"))

            Dim s As String

            For Each s In Me.Keys
                sw.WriteLine("{0}={1}", s, Me.Item(s))
            Next


            sw.Close()
            _Modify = False
        End If

    End Sub

    ''' <summary>指定プラグインの文字列型の値を取得</summary>
    ''' <param name="pluginname">プラグイン名</param>
    ''' <param name="key">キー</param>
    ''' <param name="default">ない場合の初期値</param>
    Public Function GetString(ByVal pluginname As String, ByVal key As String, Optional ByVal [default] As String = "") As String

        ' A value stored as an empty string is treated like a missing one and yields the default.
        If Me.Item(pluginname, key) <> "" Then
            Return Me.Item(pluginname, key)
        Else
            Return [default]
        End If

    End Function

    ''' <summary>指定プラグインの真偽値を取得</summary>
    ''' <param name="pluginname">プラグイン名</param>
    ''' <param name="key">キー</param>
    ''' <param name="default">ない場合の初期値</param>
    Public Function GetBool(ByVal pluginname As String, ByVal key As String, Optional ByVal [default] As Boolean = False) As Boolean

        ' Unlike GetString, an existing empty or non-boolean value goes to CBool, which throws on
        ' text it cannot convert.
        If Me.ContainsKey(pluginname & "." & key) Then
            Return CBool(Me.Item(pluginname & "." & key))
        Else
            Return [default]
        End If

    End Function

    ''' <summary>指定プラグインの整数を取得</summary>
    ''' <param name="pluginname">プラグイン名</param>
    ''' <param name="key">キー</param>
    ''' <param name="default">ない場合の初期値</param>
    Public Function GetInteger(ByVal pluginname As String, ByVal key As String, Optional ByVal [default] As Integer = 0) As String

        If Me.ContainsKey(pluginname & "." & key) Then
            ' The value is converted to Integer and back, so stored "007" returns "7". Text that
            ' is not numeric throws.
            Return CStr(CInt(Me.Item(pluginname & "." & key)))
        Else
            Return CStr([default])
        End If

    End Function

End Class
