''' <summary>
''' RecordsLib 内で使う共通関数. PluginApp.Utils の同名の関数を呼びます.
''' </summary>
Friend Module Common
    ''' <summary>
    ''' Both helpers pass the path unchanged to PluginApp.Utils, so empty or null input behaves as
    ''' it does there.
    ''' </summary>
    Public Function AddSep(ByVal path As String) As String
        Return PluginApp.Utils.AddSep(path)
    End Function

    Public Function ChompSep(ByVal path As String) As String
        Return PluginApp.Utils.ChompSep(path)
    End Function
End Module
