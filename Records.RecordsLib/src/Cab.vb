''' <summary>
''' Binds the archive operations to cab32.dll. ANSI marshaling means names must be representable in
''' the system code page.
''' </summary>
Public Class Cab
    Inherits CommonArchive

    <Runtime.InteropServices.DllImport("cab32.dll", CharSet:=Runtime.InteropServices.CharSet.Ansi)> _
    Private Shared Function CabOpenArchive(ByVal hwnd As IntPtr, ByVal szFilename As String, ByVal dwMode As Integer) As Integer
    End Function

    <Runtime.InteropServices.DllImport("cab32.dll", CharSet:=Runtime.InteropServices.CharSet.Ansi)> _
    Private Shared Function CabCloseArchive(ByVal hArc As IntPtr) As Integer
    End Function

    <Runtime.InteropServices.DllImport("cab32.dll", CharSet:=Runtime.InteropServices.CharSet.Ansi)> _
    Private Shared Function CabFindFirst(ByVal hArc As IntPtr, ByVal wildcard As String, _
                                ByVal invididualinfo As IntPtr) As Integer
    End Function

    <Runtime.InteropServices.DllImport("cab32.dll", CharSet:=Runtime.InteropServices.CharSet.Ansi)> _
    Private Shared Function CabFindNext(ByVal hArc As IntPtr, ByVal invididualinfo As IntPtr) As Integer
    End Function

    <Runtime.InteropServices.DllImport("cab32.dll", CharSet:=Runtime.InteropServices.CharSet.Ansi)> _
    Private Shared Function CabGetFileName(ByVal hArc As IntPtr, ByVal buffer As System.Text.StringBuilder, ByVal size As Integer) As Integer
    End Function

    <Runtime.InteropServices.DllImport("cab32.dll", CharSet:=Runtime.InteropServices.CharSet.Ansi)> _
    Private Shared Function CabGetOriginalSize(ByVal hArc As IntPtr) As Integer
    End Function

    <Runtime.InteropServices.DllImport("cab32.dll", CharSet:=Runtime.InteropServices.CharSet.Ansi)> _
    Private Shared Function CabGetWriteTime(ByVal hArc As IntPtr) As Integer
    End Function

    <Runtime.InteropServices.DllImport("cab32.dll", CharSet:=Runtime.InteropServices.CharSet.Ansi)> _
    Private Shared Function CabGetDate(ByVal hArc As IntPtr) As UInt16
    End Function

    <Runtime.InteropServices.DllImport("cab32.dll", CharSet:=Runtime.InteropServices.CharSet.Ansi)> _
    Private Shared Function CabGetTime(ByVal hArc As IntPtr) As UInt16
    End Function

    <Runtime.InteropServices.DllImport("cab32.dll", CharSet:=Runtime.InteropServices.CharSet.Ansi)> _
    Private Shared Function CabGetAttribute(ByVal hArc As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' The command entry point is the export named Cab, not CabCommand.
    ''' </summary>
    <Runtime.InteropServices.DllImport("cab32.DLL", EntryPoint:="Cab", CharSet:=Runtime.InteropServices.CharSet.Ansi)> _
    Private Shared Function CabCommand(ByVal hWnd As IntPtr, ByVal command As String, ByVal buffer As System.Text.StringBuilder, ByVal size As Integer) As Integer
    End Function

    <Runtime.InteropServices.DllImport("cab32.DLL", CharSet:=Runtime.InteropServices.CharSet.Ansi)> _
    Private Shared Function CabCheckArchive(ByVal szFilename As String, ByVal iMode As Integer) As Integer
    End Function

#Region "Properties"
    ''' <summary>
    ''' FindDLL looks this name up with SearchPath, so it should name the same library that the
    ''' DllImport declarations load.
    ''' </summary>
    Public Overrides ReadOnly Property DLLName() As String
        Get
            Return "cab32.dll"
        End Get
    End Property

    ''' <summary>
    ''' Each value is spliced into commands through &lt;Option&gt;. The surrounding spaces keep it
    ''' apart from neighbouring arguments. Only the MSZIP entry passes True.
    ''' </summary>
    Public Overrides ReadOnly Property GetTypes() As ConfigItemCollection
        Get
            Dim gt As New ConfigItemCollection

            ' The labels count LZX 1 to 7, while the numbers passed to -ml run from 15 to 21, so a
            ' label is not the value sent.
            gt.Add(" -ms ", "無圧縮", "", False)
            gt.Add(" -mz ", "MSZIP形式", "", True)
            gt.Add(" -ml:15 ", "LZX 1", "", False)
            gt.Add(" -ml:16 ", "LZX 2", "", False)
            gt.Add(" -ml:17 ", "LZX 3", "", False)
            gt.Add(" -ml:18 ", "LZX 4", "", False)
            gt.Add(" -ml:19 ", "LZX 5", "", False)
            gt.Add(" -ml:20 ", "LZX 6", "", False)
            gt.Add(" -ml:21 ", "LZX 7", "", False)

            Return gt
        End Get
    End Property

    ''' <summary>
    ''' Empty, so no self-extracting variant is offered for cabinets.
    ''' </summary>
    Public Overrides ReadOnly Property OptionSFXForDos() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Empty, like the DOS variant above.
    ''' </summary>
    Public Overrides ReadOnly Property OptionSFXForWin() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' False, in line with the empty CommandPasswordOption below.
    ''' </summary>
    Public Overrides ReadOnly Property SupportedPassword() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' With option " -mz ", archive C:\a.cab, base path C:\src and files a.txt and b.txt, Macro
    ''' expands this to -a  -mz  "C:\a.cab" "C:\src\" "a.txt" "b.txt". The option keeps its own
    ''' spaces, and every other value is quoted.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandCompress() As String
        Get
            ' :s adds a trailing "\" to the base folder. Each file goes in quoted and relative to
            ' it.
            Return "-a <Option> <Archive> <BasePath:s> <File>"
        End Get
    End Property

    Protected Overrides ReadOnly Property CommandExtract() As String
        Get
            ' Extract passes its path argument as the output path, so the whole cabinet is
            ' unpacked beneath that folder.
            Return "-x <Archive> <OutputPath:s>"
        End Get
    End Property

    ''' <summary>
    ''' Get passes the entry path as File and TempPath as OutputPath. It then reports TempPath plus
    ''' the entry path as the result, so the entry has to land at that relative location.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandGet() As String
        Get
            ' Only the entries named by <File> are extracted into <OutputPath>.
            Return "-x -i -o <Archive> <OutputPath:s> <File>"
        End Get
    End Property

    ''' <summary>
    ''' Empty, so Add and CreateDirectory throw for cabinets. Rename reaches Delete, and Delete
    ''' throws as well.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandAdd() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Delete checks this first and throws when it is empty.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandDelete() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' No template in this class contains &lt;Password&gt;, so this value is never spliced into a
    ''' command.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandPasswordOption() As String
        Get
            Return ""
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Each override forwards its arguments unchanged to the matching cab32.dll export.
    ''' </summary>
    Protected Overrides Function ArchOpen(ByVal hwnd As System.IntPtr, ByVal szFilename As String, ByVal dwMode As Integer) As Integer
        ' The result becomes _Handle, and Open throws when it is zero.
        Return CabOpenArchive(hwnd, szFilename, dwMode)
    End Function

    Protected Overrides Function ArchClose(ByVal hArc As System.IntPtr) As Integer
        ' Close throws on any non-zero result and leaves _Handle unchanged.
        Return CabCloseArchive(hArc)
    End Function

    Protected Overrides Function ArchFindFirst(ByVal hArc As System.IntPtr, ByVal wildcard As String, ByVal invididualinfo As System.IntPtr) As Integer
        ' FindFirst always passes "*" and a zero pointer. A result of 0 reads the entry, -1 ends
        ' the listing, and any other value throws.
        Return CabFindFirst(hArc, wildcard, invididualinfo)
    End Function

    Protected Overrides Function ArchFindNext(ByVal hArc As System.IntPtr, ByVal invididualinfo As System.IntPtr) As Integer
        ' This uses the same codes as the first call. GetFiles calls it repeatedly until it
        ' returns -1.
        Return CabFindNext(hArc, invididualinfo)
    End Function

    Protected Overrides Function ArchGetFileName(ByVal hArc As System.IntPtr, ByVal buffer As System.Text.StringBuilder, ByVal size As Integer) As Integer
        ' GetFileItem supplies a 10000-character buffer, and any non-zero result throws.
        Return CabGetFileName(hArc, buffer, size)
    End Function

    Protected Overrides Function ArchGetOriginalSize(ByVal hArc As System.IntPtr) As Integer
        ' A result of -1 is treated as failure. Directory entries have their length forced to -1
        ' afterwards anyway.
        Return CabGetOriginalSize(hArc)
    End Function

    Protected Overrides Function ArchGetDate(ByVal hArc As System.IntPtr) As UInt16
        ' The value is an MS-DOS packed date. 0xFFFF is treated as failure before any decoding
        ' takes place.
        Return CabGetDate(hArc)
    End Function

    Protected Overrides Function ArchGetTime(ByVal hArc As System.IntPtr) As UInt16
        ' The value is the packed time, which stores seconds halved, so odd seconds cannot be
        ' represented.
        Return CabGetTime(hArc)
    End Function

    Protected Overrides Function ArchGetAttribute(ByVal hArc As System.IntPtr) As Integer
        ' A result of -1 throws. Any other value is read as the bit flags of ArchAttribute.
        Return CabGetAttribute(hArc)
    End Function

    Protected Overrides Function ArchCommand(ByVal hWnd As System.IntPtr, ByVal command As String, ByVal buffer As System.Text.StringBuilder, ByVal size As Integer) As Integer
        ' ExecuteCommand supplies a 30000-character buffer and treats only zero as success. Any
        ' other code raises a PluginException.
        Return CabCommand(hWnd, command, buffer, size)
    End Function

    Protected Overrides Function ArchCheckArchive(ByVal szFilename As String, ByVal iMode As Integer) As Integer
        ' CheckArchive always passes mode 0 and treats any non-zero result as a recognised
        ' archive.
        Return CabCheckArchive(szFilename, iMode)
    End Function
#End Region
End Class
