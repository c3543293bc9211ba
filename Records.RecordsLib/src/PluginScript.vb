''' <summary>スクリプト情報</summary>
Public Class PluginScriptInfo

    Public Sub New(ByVal name As String, ByVal scriptobject As Object)

        _Name = name
        _ScriptObject = scriptobject

    End Sub

    Private _Name As String
    ''' <summary>オブジェクト名</summary>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Private _ScriptObject As Object
    ''' <summary>スクリプトオブジェクト</summary>
    Public Property ScriptObject() As Object
        Get
            Return _ScriptObject
        End Get
        Set(ByVal Value As Object)
            _ScriptObject = Value
        End Set
    End Property

End Class

''' <summary>スクリプト処理クラス</summary>
Public Class PluginScript

    ''' <summary>スクリプトコントロールオブジェクト</summary>
    Private _SC As Object

    ''' <summary>
    ''' _SC stays Nothing until InitScript runs, so AddObject, LoadScript and Run work only after
    ''' InitScript has been called.
    ''' </summary>
    Public Sub New()
        _SC = Nothing
    End Sub

    ''' <summary>スクリプトの初期化</summary>
    Public Sub InitScript()

        'スクリプトコントロール初期化
        _SC = CreateObject("MSScriptControl.ScriptControl")

        ' The language comes from the Script/ScriptType setting. Run later branches on the same
        ' setting, so a language that Run does not match executes nothing.
        _SC.Language = PluginApp.Config("Script/ScriptType").Value
        ' A timeout of -1 lets scripts run without a time limit.
        _SC.Timeout = -1

        'プラグイン機能のオブジェクト追加
        Dim scripts() As PluginScriptInfo
        ' Every plugin's script objects are registered before any code is loaded, so script source
        ' can refer to them by name. A plugin returning Nothing contributes none.
        For Each plugin As Plugin In PluginApp.Plugins
            scripts = plugin.GetScriptInfo()
            If Not scripts Is Nothing Then
                For Each script As PluginScriptInfo In scripts
                    AddObject(script.Name, script.ScriptObject)
                Next
            End If
        Next

        'スクリプト読み込み

        Dim filename As String

        filename = CStr(PluginApp.Config("Script/Path").Value)

        ' The script file is looked for first under the data path and then under the application
        ' startup folder.
        filename = PluginApp.VFS.Combine(PluginApp.DataPath, CStr(PluginApp.Config("Script/Path").Value))
        If Not IO.File.Exists(filename) Then filename = PluginApp.VFS.Combine(Application.StartupPath, CStr(PluginApp.Config("Script/Path").Value))

        Try
            ' The file is read as Shift_JIS. If it exists in neither place, no script is loaded
            ' and nothing is reported.
            If IO.File.Exists(filename) Then LoadScript(IO.File.ReadAllText(filename, System.Text.Encoding.GetEncoding("Shift_jis")))
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>オブジェクト追加</summary>
    Public Sub AddObject(ByVal name As String, ByVal [object] As Object)

        ' Passing False means scripts reach the object's members only through the given name.
        _SC.AddObject(name, [object], False)

    End Sub

    ''' <summary>スクリプトのロード</summary>
    Public Sub LoadScript(ByVal source As String)

        Try
            _SC.AddCode(source)
        Catch ex As Exception
            ' A compile error is shown with the script control's error line and description and is
            ' not rethrown.
            PluginMessage.Show(String.Format("エラーが発生しました。(Line:{0}){1}", _SC.Error.Line, _SC.Error.Description), MessageStyle.Error)
            Exit Sub
        End Try

    End Sub

    ''' <summary>関数の実行</summary>
    Public Sub Run(ByVal functionname As String)

        Try

            ' Cleared first so the catch below sees only an exception recorded during this run.
            PluginApp.LastException = Nothing

            Select Case PluginApp.Config("Script/ScriptType").Value

                Case "VBScript"
                    ' For VBScript the name runs as a Call statement. For JavaScript or JScript,
                    ' parentheses are added when missing and then a semicolon: "Foo" becomes
                    ' "Foo();", while "Bar(1)" becomes "Bar(1);".
                    _SC.ExecuteStatement("Call " & functionname)

                Case "JavaScript", "JScript"
                    If Not functionname.EndsWith(")") Then functionname &= "()"
                    functionname &= ";"
                    _SC.ExecuteStatement(functionname)

            End Select

        Catch ex1 As PluginCancelException
            'スクリプトをキャンセルする場合の例外
            'スクリプトから例外を投げ、プラグインがキャッチしてPluginCancelExceptionを投げると
            'さらに例外が降ってくる

        Catch ex2 As Exception

            ' When the script error was caused by a plugin cancel or plugin error recorded in
            ' LastException, that original exception is rethrown unchanged.
            If TypeOf PluginApp.LastException Is PluginCancelException Or TypeOf PluginApp.LastException Is PluginException Then
                'スクリプトをキャンセル
                Throw PluginApp.LastException
            End If

            ' Any other script failure is wrapped in a PluginException carrying the script
            ' control's error line and description.
            Throw New PluginException(String.Format("エラーが発生しました。" & vbCrLf & "(Line:{0}){1}", _SC.Error.Line, _SC.Error.Description))

        End Try

    End Sub


End Class
