' Holds the loaded plugins in the order their DLLs were read and drives their startup. LoadPlugins
' scans a folder for DLLs and creates one instance from each assembly that exports a type derived
' from a class named Plugin. InitializePlugins then sets up every plugin before raising Load and
' LoadConfig, and Loaded is raised by a separate call. Controls are created by asking each plugin
' in list order for a matching type, and the Load and Unload events let the host attach or detach
' them.
Imports System.Collections.Generic

Public Class Plugins
    Inherits List(Of Plugin)

    ''' <summary>
    ''' The sender is the control; Load passes Nothing as EventArgs while Unload passes a new
    ''' instance.
    ''' </summary>
    Public Event Load(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Unload(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' The first plugin in list order that exports a matching type wins, and the new control's
    ''' Plugin is set to that owner; Nothing if no plugin matches.
    ''' </summary>
    Public Function CreateControl(ByVal typename As String) As PluginControl
        For i As Integer = 0 To Count - 1
            Dim kernel As Plugin = Item(i)
            Dim type1 As Type = kernel.FindControl(typename)
            If type1 IsNot Nothing Then
                Dim plugincontrol As PluginControl = kernel.CreateControl(type1.FullName)
                plugincontrol.Plugin = kernel
                Return plugincontrol
            End If
        Next
        Return Nothing
    End Function

    Public Function LoadControl(ByVal typename As String) As PluginControl
        Dim ctrl As PluginControl = CreateControl(typename)
        ' Load is raised even when no type matched and ctrl is Nothing.
        LoadControl(ctrl)
        Return ctrl
    End Function

    Public Function LoadControl(ByVal ctrl As PluginControl) As PluginControl
        RaiseEvent Load(ctrl, Nothing)
        Return ctrl
    End Function

    Public Sub RemoveControl(ByVal plugincontrol As PluginControl)
        RaiseEvent Unload(plugincontrol, New EventArgs)
    End Sub

    Public Sub LoadPlugins(ByVal path As String)
        ' Files come sorted by name, so list order, and thus which plugin wins a control name
        ' clash, follows the DLL file names.
        Dim reader As New DirectoryReader(path, "*.dll", FileItemsSortType.FileName, False)
        Do
            Dim fsitem As FileItem = reader.Read
            If fsitem Is Nothing Then
                Exit Do
            End If
            If fsitem.IsDirectory Then
                Continue Do
            End If
            ' These base names are skipped before any load attempt; ToUpper makes the check
            ' case-insensitive.
            Select Case fsitem.FileBaseName.ToUpper
                Case "UNLHA32" : Continue Do
                Case "7-ZIP32" : Continue Do
                Case "CAB32" : Continue Do
                Case "TAR32" : Continue Do
                Case "UNRAR32" : Continue Do
                Case "UNRAR" : Continue Do
                Case Else
            End Select
            Dim asm As System.Reflection.Assembly = Nothing
            ' Any exception while loading, inspecting or instantiating a file ends its handling
            ' and moves to the next file.
            Try
                asm = System.Reflection.Assembly.LoadFile(fsitem.FullName)
                If asm IsNot Nothing Then
                    Dim type As Type
                    type = FindPluginAssembly(asm)
                    ' An assembly named PluginControl is skipped even though FindPluginAssembly
                    ' has already run on it.
                    If asm.GetName.Name = "PluginControl" Then Continue Do
                    If type IsNot Nothing Then
                        Dim pi As Plugin = CType(asm.CreateInstance(type.FullName), Plugin)
                        pi.FileName = fsitem.FullName
                        If pi IsNot Nothing Then
                            ' Added before LoadAssembly, so a plugin stays in the list even if
                            ' GetPluginInfo throws.
                            Add(pi)
                            pi.LoadAssembly(asm)
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Two passes: every plugin's config and messages are ready before any Load or LoadConfig
    ''' handler runs, so handlers can read other plugins' Config.
    ''' </summary>
    Public Sub InitializePlugins()
        Dim kernel As Plugin
        For i As Integer = 0 To Count - 1
            kernel = Item(i)
            kernel.InitializePlugin()
        Next
        For i As Integer = 0 To Count - 1
            kernel = Item(i)
            kernel.RaiseLoad()
            kernel.RaiseLoadConfig()
        Next
    End Sub

    Public Sub Loaded()
        For i As Integer = 0 To Count - 1
            Dim kernel As Plugin = Item(i)
            kernel.RaiseLoaded()
        Next
    End Sub

    Public Function FindPlugin(ByVal name As String) As Plugin
        For i As Integer = 0 To Count - 1
            Dim kernel As Plugin = Item(i)
            ' Compares with Name, the file description; the first match in list order is returned.
            If kernel.Name = name Then
                Return kernel
            End If
        Next
        Return Nothing
    End Function

    Private Function FindPluginAssembly(ByVal asm As System.Reflection.Assembly) As Type
        ' Returns the first exported type with an ancestor whose simple name is "Plugin"; the
        ' check is by name, not by type identity.
        For Each t As Type In asm.GetExportedTypes
            Dim ty As Type = t.BaseType
            While ty IsNot Nothing
                If ty.Name = "Plugin" Then
                    Return t
                End If
                ty = ty.BaseType
            End While
        Next
        Return Nothing
    End Function

End Class
