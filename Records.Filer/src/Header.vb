' Declares the enums the filer shares for list columns, comparisons, copy conflict handling, and
' worker thread states and results, plus a strongly typed resource module. The module creates one
' ResourceManager, on first use, over the resources embedded in its own assembly. Each image is
' exposed by name through a property that looks it up with the chosen culture and casts the
' result.
Imports Records.RecordsLib
Imports System.Runtime.InteropServices
''' <summary>
''' Values come in bands of ten: 1–3 for parts of the file name, 11–12 for length, 21–25 for times,
''' 31 attribute, 41 icon and 51 information. Because the numbers are explicit, reordering members
''' does not change them.
''' </summary>
Public Enum FileListColumnStyle
    None = 0
    FileName = 1
    FileBaseName = 2
    FileExtension = 3

    Length = 11
    LengthL = 12

    CreateTime = 21
    LastWriteTime = 22
    CreateTimeS = 24
    LastWriteTimeS = 25

    Attribute = 31

    Icon = 41
    Information = 51
End Enum

''' <summary>
''' No explicit values, so members are numbered 0 to 4 in declaration order, and inserting a member
''' shifts every value after it.
''' </summary>
Public Enum CompareOption
    None
    NotEquals
    Equals
    Less
    Greater
End Enum

''' <summary>
''' Implicit values 0 through 5: None 0, Newest 1, OverWirte 2, OverWrite2 3, Rename 4, Skip 5.
''' </summary>
Public Enum CopyOption
    None
    Newest
    OverWirte
    OverWrite2
    Rename
    Skip
End Enum


''' <summary>
''' Running and the control requests take 0 to 3. The two negative values mark a thread that is not
''' running or that was aborted.
''' </summary>
Public Enum FilerThreadState

    Runnning = 0
    [Stop] = 1
    Suspend = 2
    [Resume] = 3
    UnRunnning = -1
    Abort = -2
End Enum

''' <summary>
''' 0 is success, Cancel and Warning are positive, and Error and Abort are negative, so a sign test
''' separates the two failures from the rest.
''' </summary>
Public Enum FilerThreadReturns
    Success = 0
    Cancel = 1
    Warning = 2
    [Error] = -1
    Abort = -2
End Enum

Namespace My.Resources
    ''' <summary>
    ''' HideModuleName lets callers write My.Resources.Copy without naming the module.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
        Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
        Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
        Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        ''' <summary>
        ''' Created on the first read of ResourceManager and reused on every later call.
        ''' </summary>
        Private resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>
        ''' Nothing until Culture is set, in which case lookups use the current thread's
        ''' CurrentUICulture.
        ''' </summary>
        Private resourceCulture As Global.System.Globalization.CultureInfo

        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    ' Reads the resources embedded in this module's assembly under the base name
                    ' Records.Filer.Resources.
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Records.Filer.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '<summary>
        '  Overrides the current thread's CurrentUICulture property for all
        '  resource lookups using this strongly typed resource class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property ChDirToParent() As System.Drawing.Bitmap
            Get
                ' GetObject returns Nothing for a missing name, and CType passes Nothing through.
                ' A resource stored as another type throws InvalidCastException.
                Dim obj As Object = ResourceManager.GetObject("ChDirToParent", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Copy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Copy", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cut() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cut", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Delete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Delete", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Drag() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Drag", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Filer() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Filer", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FilerIcon() As System.Drawing.Icon
            Get
                ' Stored as an Icon, so it is cast to Icon rather than Bitmap.
                Dim obj As Object = ResourceManager.GetObject("FilerIcon", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property GoNext() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GoNext", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GoPrevious() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GoPrevious", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Paste() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Paste", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Picture() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Picture", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Save", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Search() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Search", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Shortcuts() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Shortcuts", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Task() As System.Drawing.Bitmap
            Get
                ' Like every image property here, each call goes through the cached manager with
                ' resourceCulture and returns whatever object the manager yields.
                Dim obj As Object = ResourceManager.GetObject("Task", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
