' Turns a command string such as Name(arg, arg) into a reflected call on MyScript. The constructor
' finds a public method of that name on MyScript's type and converts the argument text to its
' parameter types once, so Invoke only replays the stored call. When no method is found the
' command stays as text and IsScript reports true.
Imports System.Reflection
Imports Records.RecordsLib

Public Class ScriptInvoker
    Implements ICloneable

    Public Sub New(ByVal command As String)
        Me.Command = command
        'メソッドを取得
        MethodName = ""
        Method = Nothing
        Params = Nothing
        ' An empty command leaves Method Nothing, so it also counts as a script.
        If command.Length > 0 Then
            MethodName = GetMethodName(command).Trim
            Method = MyScript.GetType.GetMethod(MethodName)
            If Method Is Nothing = False Then
                '引数を取得
                Params = GetParams(command, Method.GetParameters)
            End If
        End If
    End Sub

    Public Command As String
    Public MethodName As String
    Public Method As MethodInfo
    Public Params As Object()

    Public ReadOnly Property IsScript As Boolean
        Get
            If Method Is Nothing = False Then Return False Else Return True
        End Get
    End Property

    ''' <summary>
    ''' Requires Method to be set, which IsScript reports as False.
    ''' </summary>
    Public Sub Invoke()
        Method.Invoke(MyScript, Params)
    End Sub

    ''' <summary>
    ''' Shallow copy: the clone shares Method and the same Params array.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return MyBase.MemberwiseClone
    End Function

    ''' <summary>
    ''' Returns the text before the first "(", or the whole command when there is none; the caller
    ''' trims it.
    ''' </summary>
    Private Function GetMethodName(ByVal method As String) As String
        Dim StartP As Integer = method.IndexOf("(")
        Dim EndP As Integer = method.LastIndexOf(")")
        If StartP >= 0 Then
            Dim t As String = method.Substring(0, StartP)
            Return t
        Else
            Return method
        End If
    End Function

    ''' <summary>
    ''' Takes the text between the first "(" and the last ")", splits it with SplitParam and fills
    ''' one value per method parameter: given pieces are unquoted and converted by parameter type
    ''' name, missing ones take their optional default, otherwise a PluginException is thrown. E.g.
    ''' if Foo(s As String, n As Integer, Optional b As Boolean = True) gets the pieces "x" in
    ''' quotes and 5, the result is {x, 5, True}.
    ''' </summary>
    Private Function GetParams(ByVal method As String, ByVal methodparams As ParameterInfo()) As Object()
        Dim returns() As Object = Nothing
        Dim params() As String = Nothing
        Dim StartP As Integer = method.IndexOf("(")
        Dim EndP As Integer = method.LastIndexOf(")")
        If StartP >= 0 Then
            '引数を取得する
            params = SplitParam(method.Substring(StartP + 1, EndP - StartP - 1), ",")
        End If

        If params IsNot Nothing Then
            If params.Length > methodparams.Length Then
                Throw New PluginException(MyPlugin.GetMessage("LotOfParams"), Nothing)
            End If
        End If

        ' A parameterless method yields Nothing, which Invoke passes as an empty argument list.
        If methodparams.Length = 0 Then Return Nothing
        ReDim returns(methodparams.Length - 1)
        For i As Integer = 0 To methodparams.Length - 1
            If params IsNot Nothing AndAlso i < params.Length Then
                '指定された引数を変換する
                If params(i).ToString.StartsWith("""") Then
                    params(i) = params(i).Substring(1, params(i).Length - 2)
                End If
                Select Case methodparams(i).ParameterType.Name
                    Case "String"
                        returns(i) = params(i)
                    Case "Int32"
                        returns(i) = CInt(params(i))
                    Case "Int64"
                        returns(i) = CLng(params(i))
                    Case "Boolean"
                        returns(i) = CBool(params(i))
                    Case "Double"
                        returns(i) = CDbl(params(i))
                    Case "Single"
                        returns(i) = CSng(params(i))
                    Case "Decimal"
                        returns(i) = CDec(params(i))
                    ' Other parameter types get an Integer for numeric text and the raw string
                    ' otherwise.
                    Case Else
                        If IsNumeric(params(i)) Then
                            returns(i) = CInt(params(i))
                        Else
                            returns(i) = params(i)
                        End If
                End Select
            Else
                If methodparams(i).IsOptional Then
                    'デフォルト値を使う
                    returns(i) = methodparams(i).DefaultValue
                    Continue For
                End If
                Throw New PluginException(MyPlugin.GetMessage("FewParams"), Nothing)
            End If
        Next
        Return returns
    End Function
End Class
