' Defines the base class each plugin assembly derives from, and keeps that assembly's settings,
' message texts and control types. LoadAssembly must run first: it stores the assembly that
' CreateControl and FindControl read, and it collects the PluginInfo entries. InitializePlugin
' then builds the config from CreateConfig, keeps an untouched clone as the template, applies any
' saved .config file and loads the optional .message XML. ExitPlugin raises Unload and writes the
' config back only when it is marked modified. The Raise methods let the owning list fire the
' lifecycle events in its own order.
Imports System.Xml
Imports System.Reflection
Imports System.Collections.Generic

Public MustInherit Class Plugin

    ''' <summary>
    ''' Set by LoadAssembly; CreateControl and FindControl dereference it, so calling them before
    ''' LoadAssembly throws.
    ''' </summary>
    Dim _Asm As Assembly

    Public Event Load()
    Public Event Unload()

    Public Event LoadConfig()
    Public Event Loaded()

    Public Property FileName As String
    Public ReadOnly Property StartupPath As String
        Get
            Return PluginApp.VFS.GetDirectoryName(FileName)
        End Get
    End Property

    ''' <summary>
    ''' Built from PluginApp.DataPath plus the extensionless plugin file name from PluginApp.VFS,
    ''' with ".config" appended; both InitializePlugin and ExitPlugin use this same path.
    ''' </summary>
    Public ReadOnly Property ConfigFileName As String
        Get
            Dim fn As String = PluginApp.DataPath + "\" + PluginApp.VFS.GetFileNameWithoutExtension(FileName) + ".config"
            Return fn
        End Get
    End Property
    ''' <summary>
    ''' Unlike the config file, the message file is looked up next to the executable, not under
    ''' DataPath.
    ''' </summary>
    Public ReadOnly Property MessageFileName As String
        Get
            Dim fn As String = Application.StartupPath + "\" + PluginApp.VFS.GetFileNameWithoutExtension(FileName) + ".message"
            Return fn
        End Get
    End Property

    Dim _PluginInfos As List(Of PluginInfo)
    Public ReadOnly Property PluginInfos As List(Of PluginInfo)
        Get
            Return _PluginInfos
        End Get
    End Property

    Dim _Config As Config
    Public ReadOnly Property Config As Config
        Get
            Return _Config
        End Get
    End Property
    Dim _Template As Config
    Public ReadOnly Property Template() As Config
        Get
            Return _Template
        End Get
    End Property

    ''' <summary>
    ''' Read from the FileDescription of the file's version resource on every call;
    ''' Plugins.FindPlugin compares against this value.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return FileVersionInfo.GetVersionInfo(FileName).FileDescription
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return FileVersionInfo.GetVersionInfo(FileName).Comments
        End Get
    End Property

    ''' <summary>
    ''' Replaces any earlier list; when GetPluginInfo returns Nothing the list stays empty rather
    ''' than Nothing.
    ''' </summary>
    Public Sub LoadAssembly(ByVal asm As Assembly)
        _Asm = asm
        _PluginInfos = New List(Of PluginInfo)
        Dim pis() As PluginInfo = GetPluginInfo()
        If pis IsNot Nothing Then
            For i As Integer = 0 To pis.Length - 1
                _PluginInfos.Add(pis(i))
            Next
        End If
    End Sub

    Public Sub InitializePlugin()
        _Config = CreateConfig()
        If _Config IsNot Nothing Then
            ' The clone is taken before the saved file is loaded, so the template keeps
            ' CreateConfig's defaults and is passed to Load alongside the file.
            _Template = CType(_Config.Clone, Config)
            If System.IO.File.Exists(ConfigFileName) Then
                _Config.Load(ConfigFileName, _Template, True)
            End If
            ' Cleared after loading so that reading the saved file alone does not cause ExitPlugin
            ' to write it back.
            _Config.Modified = False
        Else
            _Template = Nothing
        End If
        ' Without a message file, _Message is Nothing and GetMessage returns only empty items.
        If System.IO.File.Exists(MessageFileName) Then
            _Message = New XmlDocument
            _Message.Load(MessageFileName)
        Else
            _Message = Nothing
        End If
    End Sub

    Public Sub RaiseLoad()
        RaiseEvent Load()
    End Sub
    Public Sub RaiseLoadConfig()
        RaiseEvent LoadConfig()
    End Sub
    Public Sub RaiseLoaded()
        RaiseEvent Loaded()
    End Sub

    Public Sub ExitPlugin()
        ' Unload handlers run before the save check, so config changes they make are written if
        ' they leave Modified set.
        RaiseEvent Unload()
        If _Config IsNot Nothing Then
            If _Config.Modified Then
                _Config.Save(ConfigFileName)
            End If
        End If
    End Sub

    Public Function CreateControl( _
      ByVal name As String) As PluginControl
        ' Expects a full type name; CreateInstance returns Nothing when no such type exists, and
        ' the cast throws if the object is not a PluginControl.
        Return CType(_Asm.CreateInstance(name), PluginControl)
    End Function

    Public Function FindControl( _
      ByVal name As String _
    ) As Type
        ' Walks each exported type's base chain and accepts it when some ancestor's simple name is
        ' "PluginControl"; the first type whose simple or full name equals the argument is
        ' returned.
        For Each t As Type In _Asm.GetExportedTypes
            Dim ty As Type = t.BaseType
            While ty IsNot Nothing
                If ty.Name = "PluginControl" Then
                    If name = t.Name = True Or name = t.FullName = True Then
                        Return t
                    End If
                End If
                ty = ty.BaseType
            End While
        Next
        Return Nothing
    End Function

    Dim _Message As XmlDocument
    Public Function GetMessage(ByVal messageid As String, ByVal ParamArray params() As Object) As PluginMessageItem
        If _Message IsNot Nothing Then
            ' Finds the Item element whose id attribute equals messageid; placeholders in its text
            ' are filled from params.
            Dim m As Xml.XmlNode = _Message.SelectSingleNode(String.Format("/Message/Item[@id='{0}']", messageid))
            If m IsNot Nothing Then
                Dim mi As New PluginMessageItem
                mi.ID = messageid
                ' Example: text "\n  Saved {0} files\n" with params 3 becomes "Saved 3 files" once
                ' tabs, CR, LF and spaces are trimmed from both ends.
                mi.Text = String.Format(m.InnerText, params).Trim(ChrW(&H9), ChrW(&HD), ChrW(&HA), " "c)
                Return mi
            End If
        End If
        Return New PluginMessageItem
    End Function

    Public Overridable Function GetPluginInfo() As PluginInfo()
        Return Nothing
    End Function

    ''' <summary>
    ''' Any dialog result other than OK is reported as Cancel.
    ''' </summary>
    Public Overridable Function ShowConfig() As DialogResult
        Using cf As New ConfigForm
            cf.LoadConfig(_Config, _Template)
            If cf.ShowDialog() = DialogResult.OK Then
                Return System.Windows.Forms.DialogResult.OK
            Else
                Return System.Windows.Forms.DialogResult.Cancel
            End If
        End Using
    End Function

    ''' <summary>
    ''' True only when CreateConfig returned a config during InitializePlugin.
    ''' </summary>
    Public Overridable Function HasConfig() As Boolean
        If _Config Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Default of Nothing means the plugin has no config, no template and no config file activity.
    ''' </summary>
    Public Overridable Function CreateConfig() As Config
        Return Nothing
    End Function

    Public Overridable Function AskExitApplication() As Boolean
        Return True
    End Function

    Public Overridable Function GetScriptInfo() As PluginScriptInfo()
        Return Nothing
    End Function

End Class
