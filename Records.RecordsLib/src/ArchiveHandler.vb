' Adapts four native archiver libraries to the CommonArchive contract through five subclasses, so
' that callers can compress, extract, list and edit archives without knowing which library does
' the work. Each subclass supplies a library file name, a list of compression switches with
' display labels, optional self-extracting and password switches, and command templates whose
' angle-bracket tokens such as <Archive>, <File> and <OutputPath> stand for values to be filled
' in. The protected Arch* overrides pass their arguments one to one to DllImport declarations. The
' find, name, size, date, time and attribute calls work on the handle the library gives out when
' an archive is opened, and ArchClose releases it. UnZip and SevenZip load the same 7-zip32.dll
' and differ in their -t archive type, their SFX switch and the archive type number their
' ArchCheckArchive accepts.
Imports System.Runtime.InteropServices
Imports System.Text

#Region "同梱機能だけど再配布物じゃないからもう使っていない"
' Lhaを制御するためのAPI Classを作る
' CommonArchive, UnLha, UnZip, UnRar
Public Class UnLha
    Inherits CommonArchive

    ''' <summary>
    ''' Returns the same file name as the ZIPNAME constant that the DllImport declarations below
    ''' load. If one is changed without the other, the name reported here no longer names the
    ''' library that is actually called.
    ''' </summary>
    Public Overrides ReadOnly Property DLLName() As String
        Get
            Return "UNLHA32.DLL"
        End Get
    End Property
    ''' <summary>
    ''' Builds a new collection on every read, so a caller can change the returned list without
    ''' affecting later reads. Each entry pairs a switch, padded with a space on both sides so it
    ''' can be placed between other tokens without running into them, with a label. The third
    ''' argument is empty in all four entries, and only the lh5 entry passes True.
    ''' </summary>
    Public Overrides ReadOnly Property GetTypes() As ConfigItemCollection
        Get
            Dim result As New ConfigItemCollection
            result.Add(" -jm0 ", "lzh0(無圧縮)", "", False)
            result.Add(" -jm2 ", "lh5", "", True)
            result.Add(" -jm3 ", "lh6", "", False)
            result.Add(" -jm4 ", "lh7", "", False)

            Return result

        End Get
    End Property

    ''' <summary>
    ''' Switch for a DOS self-extracting archive. Like the GetTypes switches, it carries a space on
    ''' each side.
    ''' </summary>
    Public Overrides ReadOnly Property OptionSFXForDos() As String
        Get
            Return " -jw0 "
        End Get
    End Property

    ''' <summary>
    ''' Of the five classes here, only UnLha returns text from both SFX properties. SevenZip returns
    ''' only the Windows one, and the rest return empty strings.
    ''' </summary>
    Public Overrides ReadOnly Property OptionSFXForWin() As String
        Get
            Return " -gw4 "
        End Get
    End Property

    ''' <summary>
    ''' False here goes with the empty CommandPasswordOption below and with the absence of a
    ''' &lt;Password&gt; token from every UnLha template.
    ''' </summary>
    Public Overrides ReadOnly Property SupportedPassword() As Boolean
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Create template. The tokens run in the order archive, then base path, then files, with
    ''' &lt;Option&gt; before the archive. No &lt;Password&gt; token appears.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandCompress() As String
        Get
            Return "a -d1 <Option> <Archive> <BasePath:s> <File>"
        End Get
    End Property
    ''' <summary>
    ''' Extracts every entry. The trailing * is a literal wildcard rather than a token, so no file
    ''' list is put into this command.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandExtract() As String
        Get
            Return "x -d1 <Archive> <OutputPath:s> *"
        End Get
    End Property
    ''' <summary>
    ''' The same x verb as CommandExtract, but limited to &lt;File&gt;, with n1 added to the -d1
    ''' switch group.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandGet() As String
        Get
            Return "x -d1n1 <Archive> <OutputPath:s> <File>"
        End Get
    End Property
    ''' <summary>
    ''' Adds to an existing archive. Unlike CommandCompress, it has no &lt;Option&gt; token, so no
    ''' compression method is put into this command.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandAdd() As String
        Get
            Return "a -d1n1 <Archive> <BasePath:s> <File>"
        End Get
    End Property
    ''' <summary>
    ''' Takes only the archive and the entry names, with no output or base path token, because this
    ''' command only removes entries.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandDelete() As String
        Get
            Return "d -d1n1 -jyd1 <Archive> <File>"
        End Get
    End Property

    ''' <summary>
    ''' Empty, matching SupportedPassword returning False.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandPasswordOption() As String
        Get
            Return ""
        End Get
    End Property

#Region "API Import"
    ' 以下DLLベースの定義
    Const ZIPNAME As String = "UNLHA32.DLL"
    ''' <summary>
    ''' Exported function names in UNLHA32.DLL. Each DllImport below selects its function through
    ''' EntryPoint with one of these, so the VB method name does not have to match the exported
    ''' name.
    ''' </summary>
    Const ENTRY_OPEN As String = "UnlhaOpenArchive"
    Const ENTRY_CLOSE As String = "UnlhaCloseArchive"
    Const ENTRY_FINDFIRST As String = "UnlhaFindFirst"
    Const ENTRY_FINDNEXT As String = "UnlhaFindNext"
    Const ENTRY_GETFILENAME As String = "UnlhaGetFileName"
    Const ENTRY_GETORIGINALSIZE As String = "UnlhaGetOriginalSize"
    Const ENTRY_GETDATE As String = "UnlhaGetDate"
    Const ENTRY_GETTIME As String = "UnlhaGetTime"
    Const ENTRY_GETWRITETIME As String = "UnlhaGetWriteTime"
    Const ENTRY_GETATTRIBUTE As String = "UnlhaGetAttribute"
    Const ENTRY_UNLHA As String = "Unlha"
    Const ENTRY_CHECKARCHIVE As String = "UnlhaCheckArchive"
    Const ENTRY_ISSFXFILE As String = "UnlhaIsSFXFile"

    ''' <summary>
    ''' CharSet.Ansi marshals szFilename as bytes in the system ANSI code page, so characters that
    ''' code page cannot represent do not reach the library intact. This applies to every string
    ''' parameter in this file.
    ''' </summary>
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_OPEN, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnlhaOpenArchive( _
        ByVal hwnd As IntPtr, _
        ByVal szFilename As String, _
        ByVal dwMode As Integer) As Integer
    End Function

    ''' <summary>
    ''' Releases the handle opened by UnlhaOpenArchive. The Integer status goes back to the caller
    ''' unchanged through ArchClose.
    ''' </summary>
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_CLOSE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnlhaCloseArchive( _
        ByVal hArc As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Starts an entry search over the open archive, matching names against wildcard.
    ''' invididualinfo is a raw pointer, so the memory it points at is allocated, sized and read by
    ''' whoever passes it, not by the marshaller.
    ''' </summary>
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_FINDFIRST, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnlhaFindFirst( _
        ByVal hArc As IntPtr, _
        ByVal wildcard As String, _
        ByVal invididualinfo As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Continues the search that UnlhaFindFirst began on the same handle, so it is meaningful only
    ''' after a FindFirst call on that handle.
    ''' </summary>
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_FINDNEXT, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnlhaFindNext( _
        ByVal hArc As IntPtr, _
        ByVal invididualinfo As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' The library writes the current entry's name into buffer. size must not exceed the
    ''' StringBuilder's Capacity, because the marshaller allocates only that much native memory for
    ''' the call.
    ''' </summary>
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETFILENAME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnlhaGetFileName( _
        ByVal hArc As IntPtr, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer
    End Function

    ''' <summary>
    ''' The size of the current entry comes back as a 32-bit Integer, so sizes above
    ''' Integer.MaxValue cannot be represented in this result.
    ''' </summary>
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETORIGINALSIZE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnlhaGetOriginalSize( _
        ByVal hArc As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' The date of the current entry comes back as a 16-bit value. It is passed on as is, and no
    ''' conversion happens anywhere in this class.
    ''' </summary>
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETDATE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnlhaGetDate( _
        ByVal hArc As IntPtr) As UShort
    End Function

    ''' <summary>
    ''' The time of the current entry, returned as a 16-bit value and, like the date, passed through
    ''' ArchGetTime without change.
    ''' </summary>
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETTIME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnlhaGetTime( _
        ByVal hArc As IntPtr) As UShort
    End Function
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETWRITETIME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnlhaGetWriteTime( _
        ByVal hArc As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Attribute bits of the current entry, handed back unchanged through ArchGetAttribute.
    ''' </summary>
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETATTRIBUTE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnlhaGetAttribute( _
        ByVal hArc As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Runs a whole command line built from one of the templates. Text the library reports is
    ''' written into buffer, whose Capacity must be at least size for the same marshalling reason as
    ''' UnlhaGetFileName.
    ''' </summary>
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_UNLHA, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function Unlha( _
        ByVal hWnd As IntPtr, _
        ByVal command As String, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer
    End Function

    ''' <summary>
    ''' Asks whether szFilename is an archive this library handles. ArchCheckArchive returns the
    ''' answer without reinterpreting it.
    ''' </summary>
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_CHECKARCHIVE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnlhaCheckArchive( _
        ByVal szFilename As String, _
        ByVal iMode As Integer) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_ISSFXFILE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnlhaIsSFXFile( _
        ByVal hArc As IntPtr) As Integer
    End Function
#End Region

#Region "APIメソッド実装"
    ''' <summary>
    ''' Every override in this region forwards its arguments unchanged to the matching import.
    ''' Return values and failure codes are therefore exactly those of UNLHA32.DLL, with no
    ''' exception thrown for a failing call.
    ''' </summary>
    Protected Overrides Function ArchOpen( _
        ByVal hwnd As IntPtr, _
        ByVal szFilename As String, _
        ByVal dwMode As Integer) As Integer

        Return UnlhaOpenArchive(hwnd, szFilename, dwMode)

    End Function

    ''' <summary>
    ''' The handle must come from ArchOpen on this same class, because a handle from another class's
    ''' library means nothing to UNLHA32.DLL.
    ''' </summary>
    Protected Overrides Function ArchClose( _
        ByVal hArc As IntPtr) As Integer

        Return UnlhaCloseArchive(hArc)

    End Function

    ''' <summary>
    ''' The first step of an enumeration. ArchFindNext is the only call that continues it.
    ''' </summary>
    Protected Overrides Function ArchFindFirst( _
        ByVal hArc As IntPtr, _
        ByVal wildcard As String, _
        ByVal invididualinfo As IntPtr) As Integer

        Return UnlhaFindFirst(hArc, wildcard, invididualinfo)

    End Function

    Protected Overrides Function ArchFindNext( _
        ByVal hArc As IntPtr, _
        ByVal invididualinfo As IntPtr) As Integer

        Return UnlhaFindNext(hArc, invididualinfo)

    End Function

    ''' <summary>
    ''' size is passed straight through, so the buffer-capacity rule on UnlhaGetFileName applies to
    ''' callers of this method.
    ''' </summary>
    Protected Overrides Function ArchGetFileName( _
        ByVal hArc As IntPtr, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer

        Return UnlhaGetFileName(hArc, buffer, size)

    End Function

    Protected Overrides Function ArchGetOriginalSize( _
        ByVal hArc As IntPtr) As Integer

        Return UnlhaGetOriginalSize(hArc)

    End Function

    Protected Overrides Function ArchGetDate( _
        ByVal hArc As IntPtr) As UShort

        Return UnlhaGetDate(hArc)

    End Function

    Protected Overrides Function ArchGetTime( _
        ByVal hArc As IntPtr) As UShort

        Return UnlhaGetTime(hArc)

    End Function

    Protected Overrides Function ArchGetAttribute( _
        ByVal hArc As IntPtr) As Integer

        Return UnlhaGetAttribute(hArc)

    End Function

    ''' <summary>
    ''' The single route by which any command text built from the templates above reaches the
    ''' library.
    ''' </summary>
    Protected Overrides Function ArchCommand( _
        ByVal hWnd As IntPtr, _
        ByVal command As String, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer

        Return Unlha(hWnd, command, buffer, size)

    End Function

    ''' <summary>
    ''' Returns the library's answer unchanged. The two 7-Zip classes below filter it by archive
    ''' type instead.
    ''' </summary>
    Protected Overrides Function ArchCheckArchive( _
        ByVal szFilename As String, _
        ByVal iMode As Integer) As Integer

        Return UnlhaCheckArchive(szFilename, iMode)

    End Function
#End Region


End Class
#End Region

Partial Public Class UnZip
    Inherits CommonArchive

    ''' <summary>
    ''' Names the same 7-zip32.dll that SevenZip loads. UnZip differs from SevenZip in its -tzip
    ''' templates, its empty SFX options and the archive type number ArchCheckArchive accepts.
    ''' </summary>
    Public Overrides ReadOnly Property DLLName() As String
        Get
            Return "7-zip32.dll"
        End Get
    End Property
    ''' <summary>
    ''' Six levels for the 7-Zip -mx switch, where 0 stores without compression and 9 is the
    ''' strongest level. Level 5 is the only entry passing True, and a new collection is built on
    ''' each read.
    ''' </summary>
    Public Overrides ReadOnly Property GetTypes() As ConfigItemCollection
        Get
            Dim result As New ConfigItemCollection
            result.Add(" -mx=0 ", "0(無圧縮)", "", False)
            result.Add(" -mx=1 ", "1", "", False)
            result.Add(" -mx=3 ", "3", "", False)
            result.Add(" -mx=5 ", "5", "", True)
            result.Add(" -mx=7 ", "7", "", False)
            result.Add(" -mx=9 ", "9", "", False)

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Both SFX properties are empty for this class, so no self-extracting switch is offered for
    ''' zip output.
    ''' </summary>
    Public Overrides ReadOnly Property OptionSFXForDos() As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property OptionSFXForWin() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' True, so CommandPasswordOption below builds a -p switch from Password instead of returning
    ''' an empty string.
    ''' </summary>
    Public Overrides ReadOnly Property SupportedPassword() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' -tzip fixes the output format to zip whatever extension &lt;Archive&gt; has.
    ''' &lt;Password&gt; comes before &lt;Option&gt; and the paths.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandCompress() As String
        Get
            Return "a -tzip <Password> <Option> <Archive> <BasePath:s> <File>"
        End Get
    End Property
    ''' <summary>
    ''' &lt;OutputPath&gt; is written directly after -o with no space, as the 7-Zip -o switch
    ''' requires. Unlike &lt;BasePath:s&gt;, it carries no :s suffix.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandExtract() As String
        Get
            Return "x <Archive> -o<OutputPath>"
        End Get
    End Property
    ''' <summary>
    ''' The same extraction restricted to &lt;File&gt;. -y answers yes to every prompt, such as
    ''' whether to overwrite an existing file.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandGet() As String
        Get
            Return "x -hide -y <Archive> -o<OutputPath> <File>"
        End Get
    End Property
    ''' <summary>
    ''' Keeps -tzip so that additions go into a zip archive. Neither &lt;Password&gt; nor
    ''' &lt;Option&gt; appears in this template.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandAdd() As String
        Get
            Return "a -tzip -hide -y <Archive> <BasePath:s> <File>"
        End Get
    End Property
    ''' <summary>
    ''' -y removes the confirmation prompt. Only the archive and the entries to delete are given.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandDelete() As String
        Get
            Return "d -y -hide <Archive> <File>"
        End Get
    End Property

    ''' <summary>
    ''' For a Password of ab"c the result is -p"ab""c": the inner quote is doubled, and the whole
    ''' value is wrapped in quotes. If Password is Nothing, the Replace call throws a
    ''' NullReferenceException.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandPasswordOption() As String
        Get
            ' The 7-Zip -p switch takes the password attached with no space. The value is
            ' wrapped in quotes, with embedded quotes doubled, so spaces in it stay within the
            ' one argument.
            Return "-p""" & Me.Password.Replace("""", """""") & """"
        End Get
    End Property

#Region "API Import"
    ' 以下DLLベースの定義
    Const ZIPNAME As String = "7-zip32.dll"
    ''' <summary>
    ''' The SevenZip-prefixed names that 7-zip32.dll exports. The SevenZip class further down
    ''' declares the same list for its own imports.
    ''' </summary>
    Const ENTRY_OPEN As String = "SevenZipOpenArchive"
    Const ENTRY_CLOSE As String = "SevenZipCloseArchive"
    Const ENTRY_FINDFIRST As String = "SevenZipFindFirst"
    Const ENTRY_FINDNEXT As String = "SevenZipFindNext"
    Const ENTRY_GETFILENAME As String = "SevenZipGetFileName"
    Const ENTRY_GETORIGINALSIZE As String = "SevenZipGetOriginalSize"
    Const ENTRY_GETDATE As String = "SevenZipGetDate"
    Const ENTRY_GETTIME As String = "SevenZipGetTime"
    Const ENTRY_GETWRITETIME As String = "SevenZipGetWriteTime"
    Const ENTRY_GETATTRIBUTE As String = "SevenZipGetAttribute"
    Const ENTRY_SEVENZIP As String = "SevenZip"
    Const ENTRY_CHECKARCHIVE As String = "SevenZipCheckArchive"
    Const ENTRY_GETARCHIVETYPE As String = "SevenZipGetArchiveType"

    ''' <summary>
    ''' Marshalled like every other import in this file: ANSI strings, an IntPtr handle on the later
    ''' calls, and an Integer result.
    ''' </summary>
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_OPEN, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipOpenArchive( _
        ByVal hwnd As IntPtr, _
        ByVal szFilename As String, _
        ByVal dwMode As Integer) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_CLOSE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipCloseArchive( _
        ByVal hArc As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_FINDFIRST, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipFindFirst( _
        ByVal hArc As IntPtr, _
        ByVal wildcard As String, _
        ByVal invididualinfo As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_FINDNEXT, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipFindNext( _
        ByVal hArc As IntPtr, _
        ByVal invididualinfo As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETFILENAME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipGetFileName( _
        ByVal hArc As IntPtr, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETORIGINALSIZE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipGetOriginalSize( _
        ByVal hArc As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETDATE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipGetDate( _
        ByVal hArc As IntPtr) As UShort
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETTIME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipGetTime( _
        ByVal hArc As IntPtr) As UShort
    End Function
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETWRITETIME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipGetWriteTime( _
        ByVal hArc As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETATTRIBUTE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipGetAttribute( _
        ByVal hArc As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Names the library as 7-zip32.DLL rather than through ZIPNAME. Windows matches DLL names
    ''' without regard to case, so this loads the same module as the imports above.
    ''' </summary>
    <DllImport("7-zip32.DLL", EntryPoint:=ENTRY_SEVENZIP, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZip( _
        ByVal hWnd As IntPtr, _
        ByVal command As String, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer
    End Function

    <DllImport("7-zip32.DLL", EntryPoint:=ENTRY_CHECKARCHIVE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipCheckArchive( _
        ByVal szFilename As String, _
        ByVal iMode As Integer) As Integer
    End Function

    ''' <summary>
    ''' Takes the file name rather than an open handle and returns a type number. ArchCheckArchive
    ''' below compares it with 1.
    ''' </summary>
    <DllImport("7-zip32.DLL", EntryPoint:=ENTRY_GETARCHIVETYPE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipGetArchiveType( _
        ByVal szFilename As String) As Integer
    End Function
#End Region

#Region "APIメソッド実装"
    ''' <summary>
    ''' Calls in this region are qualified with UnZip. so they name this class's Shared imports,
    ''' whose names are the same as those declared in SevenZip.
    ''' </summary>
    Protected Overrides Function ArchOpen( _
        ByVal hwnd As IntPtr, _
        ByVal szFilename As String, _
        ByVal dwMode As Integer) As Integer

        Return UnZip.SevenZipOpenArchive(hwnd, szFilename, dwMode)

    End Function

    Protected Overrides Function ArchClose( _
        ByVal hArc As IntPtr) As Integer

        Return UnZip.SevenZipCloseArchive(hArc)

    End Function

    Protected Overrides Function ArchFindFirst( _
        ByVal hArc As IntPtr, _
        ByVal wildcard As String, _
        ByVal invididualinfo As IntPtr) As Integer

        Return UnZip.SevenZipFindFirst(hArc, wildcard, invididualinfo)

    End Function

    Protected Overrides Function ArchFindNext( _
        ByVal hArc As IntPtr, _
        ByVal invididualinfo As IntPtr) As Integer

        Return UnZip.SevenZipFindNext(hArc, invididualinfo)

    End Function

    Protected Overrides Function ArchGetFileName( _
        ByVal hArc As IntPtr, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer

        Return UnZip.SevenZipGetFileName(hArc, buffer, size)

    End Function

    Protected Overrides Function ArchGetOriginalSize( _
        ByVal hArc As IntPtr) As Integer

        Return UnZip.SevenZipGetOriginalSize(hArc)

    End Function

    Protected Overrides Function ArchGetDate( _
        ByVal hArc As IntPtr) As UShort

        Return UnZip.SevenZipGetDate(hArc)

    End Function

    Protected Overrides Function ArchGetTime( _
        ByVal hArc As IntPtr) As UShort

        Return UnZip.SevenZipGetTime(hArc)

    End Function

    Protected Overrides Function ArchGetAttribute( _
        ByVal hArc As IntPtr) As Integer

        Return UnZip.SevenZipGetAttribute(hArc)

    End Function

    ''' <summary>
    ''' UnZip.SevenZip refers to the Shared import declared in this class, not to the SevenZip class
    ''' declared further down.
    ''' </summary>
    Protected Overrides Function ArchCommand( _
        ByVal hWnd As IntPtr, _
        ByVal command As String, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer

        'Note:7ZipではLzhに対する操作もここに含まれている
        Return UnZip.SevenZip(hWnd, command, buffer, size)

    End Function

    ''' <summary>
    ''' Returns 0 when the library's check fails. When the check passes, 1 comes back only if
    ''' SevenZipGetArchiveType reports 1. For any other type the If falls through to End Function,
    ''' and a VB function that assigns no result returns 0 for Integer. For example, a file the
    ''' check accepts but whose type comes back as 2 yields 0 here.
    ''' </summary>
    Protected Overrides Function ArchCheckArchive( _
        ByVal szFilename As String, _
        ByVal iMode As Integer) As Integer

        '7Zipは、非対応/LZH/ZIPをすべてサポートしている
        'ただし、これを使うのはZIPに対してのみとする
        If UnZip.SevenZipCheckArchive(szFilename, iMode) = 0 Then
            ' 非対応
            Return 0
        Else
            ' The archive is looked up by name a second time to get its type. The iMode given to
            ' the check is not passed to this call.
            If UnZip.SevenZipGetArchiveType(szFilename) = 1 Then
                Return 1
            End If
        End If

    End Function
#End Region

End Class

Partial Public Class SevenZip
    Inherits CommonArchive

    ''' <summary>
    ''' Shares 7-zip32.dll with UnZip. The two classes differ in -t7z versus -tzip, in the -sfx
    ''' option and in the type number ArchCheckArchive accepts.
    ''' </summary>
    Public Overrides ReadOnly Property DLLName() As String
        Get
            Return "7-zip32.dll"
        End Get
    End Property
    ''' <summary>
    ''' The same six -mx levels as UnZip, with 5 passing True. The list is rebuilt as a new
    ''' collection on every read.
    ''' </summary>
    Public Overrides ReadOnly Property GetTypes() As ConfigItemCollection
        Get
            Dim result As New ConfigItemCollection
            result.Add(" -mx=0 ", "0(無圧縮)", "", False)
            result.Add(" -mx=1 ", "1", "", False)
            result.Add(" -mx=3 ", "3", "", False)
            result.Add(" -mx=5 ", "5", "", True)
            result.Add(" -mx=7 ", "7", "", False)
            result.Add(" -mx=9 ", "9", "", False)

            Return result

        End Get
    End Property

    ''' <summary>
    ''' There is no DOS self-extracting variant here. Only the Windows property returns a switch.
    ''' </summary>
    Public Overrides ReadOnly Property OptionSFXForDos() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' -sfx asks 7-Zip to produce a self-extracting executable rather than a plain archive.
    ''' </summary>
    Public Overrides ReadOnly Property OptionSFXForWin() As String
        Get
            Return " -sfx "
        End Get
    End Property

    ''' <summary>
    ''' True, matching the &lt;Password&gt; token in CommandCompress.
    ''' </summary>
    Public Overrides ReadOnly Property SupportedPassword() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' -t7z fixes the output format to 7z whatever extension &lt;Archive&gt; has. The token order
    ''' matches UnZip's compress template.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandCompress() As String
        Get
            Return "a -t7z <Password> <Option> <Archive> <BasePath:s> <File>"
        End Get
    End Property
    ''' <summary>
    ''' The output directory is attached directly to -o, as in UnZip.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandExtract() As String
        Get
            Return "x <Archive> -o<OutputPath>"
        End Get
    End Property
    Protected Overrides ReadOnly Property CommandGet() As String
        Get
            Return "x -hide -y <Archive> -o<OutputPath> <File>"
        End Get
    End Property
    ''' <summary>
    ''' Adds with -t7z. As in UnZip, neither &lt;Password&gt; nor &lt;Option&gt; appears in this
    ''' template.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandAdd() As String
        Get
            Return "a -t7z -hide -y <Archive> <BasePath:s> <File>"
        End Get
    End Property
    ''' <summary>
    ''' Deletes the named entries without prompting, because of -y.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandDelete() As String
        Get
            Return "d -y -hide <Archive> <File>"
        End Get
    End Property

    ''' <summary>
    ''' Builds the switch the same way as UnZip, so a Password of a b becomes -p"a b" and stays one
    ''' argument.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandPasswordOption() As String
        Get
            ' The password is attached directly to -p with no space, wrapped in quotes.
            Return "-p""" & Me.Password.Replace("""", """""") & """"
        End Get
    End Property

#Region "API Import"
    ' 以下DLLベースの定義
    Const ZIPNAME As String = "7-zip32.dll"
    ''' <summary>
    ''' The same export names as in UnZip. Both classes bind to the same functions of the same
    ''' library.
    ''' </summary>
    Const ENTRY_OPEN As String = "SevenZipOpenArchive"
    Const ENTRY_CLOSE As String = "SevenZipCloseArchive"
    Const ENTRY_FINDFIRST As String = "SevenZipFindFirst"
    Const ENTRY_FINDNEXT As String = "SevenZipFindNext"
    Const ENTRY_GETFILENAME As String = "SevenZipGetFileName"
    Const ENTRY_GETORIGINALSIZE As String = "SevenZipGetOriginalSize"
    Const ENTRY_GETDATE As String = "SevenZipGetDate"
    Const ENTRY_GETTIME As String = "SevenZipGetTime"
    Const ENTRY_GETWRITETIME As String = "SevenZipGetWriteTime"
    Const ENTRY_GETATTRIBUTE As String = "SevenZipGetAttribute"
    Const ENTRY_SEVENZIP As String = "SevenZip"
    Const ENTRY_CHECKARCHIVE As String = "SevenZipCheckArchive"
    Const ENTRY_GETARCHIVETYPE As String = "SevenZipGetArchiveType"

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_OPEN, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipOpenArchive( _
        ByVal hwnd As IntPtr, _
        ByVal szFilename As String, _
        ByVal dwMode As Integer) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_CLOSE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipCloseArchive( _
        ByVal hArc As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_FINDFIRST, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipFindFirst( _
        ByVal hArc As IntPtr, _
        ByVal wildcard As String, _
        ByVal invididualinfo As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_FINDNEXT, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipFindNext( _
        ByVal hArc As IntPtr, _
        ByVal invididualinfo As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETFILENAME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipGetFileName( _
        ByVal hArc As IntPtr, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETORIGINALSIZE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipGetOriginalSize( _
        ByVal hArc As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETDATE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipGetDate( _
        ByVal hArc As IntPtr) As UShort
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETTIME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipGetTime( _
        ByVal hArc As IntPtr) As UShort
    End Function
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETWRITETIME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipGetWriteTime( _
        ByVal hArc As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETATTRIBUTE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipGetAttribute( _
        ByVal hArc As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Uses the 7-zip32.DLL spelling, which Windows resolves to the same module as ZIPNAME.
    ''' </summary>
    <DllImport("7-zip32.DLL", EntryPoint:=ENTRY_SEVENZIP, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZip( _
        ByVal hWnd As IntPtr, _
        ByVal command As String, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer
    End Function

    <DllImport("7-zip32.DLL", EntryPoint:=ENTRY_CHECKARCHIVE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipCheckArchive( _
        ByVal szFilename As String, _
        ByVal iMode As Integer) As Integer
    End Function

    ''' <summary>
    ''' Compared with 2 in ArchCheckArchive, where UnZip compares the same call's result with 1.
    ''' </summary>
    <DllImport("7-zip32.DLL", EntryPoint:=ENTRY_GETARCHIVETYPE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function SevenZipGetArchiveType( _
        ByVal szFilename As String) As Integer
    End Function
#End Region

#Region "APIメソッド実装"
    ''' <summary>
    ''' Each override in this region forwards to this class's own imports, so results and failure
    ''' codes are those of 7-zip32.dll unchanged.
    ''' </summary>
    Protected Overrides Function ArchOpen( _
        ByVal hwnd As IntPtr, _
        ByVal szFilename As String, _
        ByVal dwMode As Integer) As Integer

        Return SevenZipOpenArchive(hwnd, szFilename, dwMode)

    End Function

    Protected Overrides Function ArchClose( _
        ByVal hArc As IntPtr) As Integer

        Return SevenZipCloseArchive(hArc)

    End Function

    Protected Overrides Function ArchFindFirst( _
        ByVal hArc As IntPtr, _
        ByVal wildcard As String, _
        ByVal invididualinfo As IntPtr) As Integer

        Return SevenZipFindFirst(hArc, wildcard, invididualinfo)

    End Function

    Protected Overrides Function ArchFindNext( _
        ByVal hArc As IntPtr, _
        ByVal invididualinfo As IntPtr) As Integer

        Return SevenZipFindNext(hArc, invididualinfo)

    End Function

    Protected Overrides Function ArchGetFileName( _
        ByVal hArc As IntPtr, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer

        Return SevenZipGetFileName(hArc, buffer, size)

    End Function

    Protected Overrides Function ArchGetOriginalSize( _
        ByVal hArc As IntPtr) As Integer

        Return SevenZipGetOriginalSize(hArc)

    End Function

    Protected Overrides Function ArchGetDate( _
        ByVal hArc As IntPtr) As UShort

        Return SevenZipGetDate(hArc)

    End Function

    Protected Overrides Function ArchGetTime( _
        ByVal hArc As IntPtr) As UShort

        Return SevenZipGetTime(hArc)

    End Function

    Protected Overrides Function ArchGetAttribute( _
        ByVal hArc As IntPtr) As Integer

        Return SevenZipGetAttribute(hArc)

    End Function

    ''' <summary>
    ''' Every command line, whatever its verb, goes through this one entry point.
    ''' </summary>
    Protected Overrides Function ArchCommand( _
        ByVal hWnd As IntPtr, _
        ByVal command As String, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer

        'Note:7ZipではLzhに対する操作もここに含まれている
        Return SevenZip(hWnd, command, buffer, size)

    End Function

    ''' <summary>
    ''' The same shape as UnZip.ArchCheckArchive, but it accepts only type 2. A file whose type
    ''' comes back as 1 yields 0 here, because the function then ends without a Return and VB
    ''' supplies 0.
    ''' </summary>
    Protected Overrides Function ArchCheckArchive( _
        ByVal szFilename As String, _
        ByVal iMode As Integer) As Integer

        '7Zipは、非対応/LZH/ZIPをすべてサポートしている
        'ただし、これを使うのはZIPに対してのみとする
        If SevenZipCheckArchive(szFilename, iMode) = 0 Then
            ' 非対応
            Return 0
        Else
            If SevenZipGetArchiveType(szFilename) = 2 Then
                Return 1
            End If
        End If

    End Function
#End Region

End Class

''' <summary>
''' Wraps tar32.dll for creating and extracting archives compressed with gzip or bzip2. It has no
''' add, delete or password command.
''' </summary>
Public Class Tar
    Inherits CommonArchive

    Public Overrides ReadOnly Property DLLName() As String
        Get
            Return "tar32.dll"
        End Get
    End Property
    ''' <summary>
    ''' Eighteen entries: -z with gzip levels 1 to 9 and -B with bzip2 levels 1 to 9. gzip 6 is the
    ''' only entry passing True, and every entry names a compressor, so none leaves compression off.
    ''' </summary>
    Public Overrides ReadOnly Property GetTypes() As ConfigItemCollection
        Get
            Dim result As New ConfigItemCollection
            result.Add(" -z1 ", "gzip 1", "", False)
            result.Add(" -z2 ", "gzip 2", "", False)
            result.Add(" -z3 ", "gzip 3", "", False)
            result.Add(" -z4 ", "gzip 4", "", False)
            result.Add(" -z5 ", "gzip 5", "", False)
            result.Add(" -z6 ", "gzip 6", "", True)
            result.Add(" -z7 ", "gzip 7", "", False)
            result.Add(" -z8 ", "gzip 8", "", False)
            result.Add(" -z9 ", "gzip 9", "", False)
            result.Add(" -B1 ", "bzip2 1", "", False)
            result.Add(" -B2 ", "bzip2 2", "", False)
            result.Add(" -B3 ", "bzip2 3", "", False)
            result.Add(" -B4 ", "bzip2 4", "", False)
            result.Add(" -B5 ", "bzip2 5", "", False)
            result.Add(" -B6 ", "bzip2 6", "", False)
            result.Add(" -B7 ", "bzip2 7", "", False)
            result.Add(" -B8 ", "bzip2 8", "", False)
            result.Add(" -B9 ", "bzip2 9", "", False)

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Both SFX properties are empty for tar.
    ''' </summary>
    Public Overrides ReadOnly Property OptionSFXForDos() As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property OptionSFXForWin() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' False, matching the empty CommandPasswordOption and the absence of a &lt;Password&gt; token.
    ''' </summary>
    Public Overrides ReadOnly Property SupportedPassword() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' -c creates the archive. There is no separate format switch, so the &lt;Option&gt; slot is
    ''' the only compression setting in the command.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandCompress() As String
        Get
            Return "-c <Option> <Archive> <BasePath:s> <File>"
        End Get
    End Property
    ''' <summary>
    ''' -x extracts everything. The output directory is a separate :s token after the archive,
    ''' unlike the attached -o form used for 7-Zip.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandExtract() As String
        Get
            Return "-x <Archive> <OutputPath:s>"
        End Get
    End Property
    ''' <summary>
    ''' --display-dialog=0 is added only for single-file extraction, next to &lt;File&gt;.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandGet() As String
        Get
            Return "-x --display-dialog=0 <Archive> <OutputPath:s> <File>"
        End Get
    End Property
    ''' <summary>
    ''' Empty: there is no command text for adding to an existing tar archive.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandAdd() As String
        Get
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Empty: there is no delete command text for tar.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandDelete() As String
        Get
            Return ""
        End Get
    End Property

    Protected Overrides ReadOnly Property CommandPasswordOption() As String
        Get
            Return ""
        End Get
    End Property

#Region "API Import"
    ' 以下DLLベースの定義
    Const ZIPNAME As String = "tar32.dll"
    ''' <summary>
    ''' Exported names in tar32.dll, used through EntryPoint just as in the other classes.
    ''' </summary>
    Const ENTRY_OPEN As String = "TarOpenArchive"
    Const ENTRY_CLOSE As String = "TarCloseArchive"
    Const ENTRY_FINDFIRST As String = "TarFindFirst"
    Const ENTRY_FINDNEXT As String = "TarFindNext"
    Const ENTRY_GETFILENAME As String = "TarGetFileName"
    Const ENTRY_GETORIGINALSIZE As String = "TarGetOriginalSize"
    Const ENTRY_GETDATE As String = "TarGetDate"
    Const ENTRY_GETTIME As String = "TarGetTime"
    Const ENTRY_GETWRITETIME As String = "TarGetWriteTime"
    Const ENTRY_GETATTRIBUTE As String = "TarGetAttribute"
    Const ENTRY_TAR As String = "Tar"
    Const ENTRY_CHECKARCHIVE As String = "TarCheckArchive"

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_OPEN, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function TarOpenArchive( _
        ByVal hwnd As IntPtr, _
        ByVal szFilename As String, _
        ByVal dwMode As Integer) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_CLOSE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function TarCloseArchive( _
        ByVal hArc As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_FINDFIRST, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function TarFindFirst( _
        ByVal hArc As IntPtr, _
        ByVal wildcard As String, _
        ByVal invididualinfo As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_FINDNEXT, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function TarFindNext( _
        ByVal hArc As IntPtr, _
        ByVal invididualinfo As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETFILENAME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function TarGetFileName( _
        ByVal hArc As IntPtr, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETORIGINALSIZE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function TarGetOriginalSize( _
        ByVal hArc As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETDATE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function TarGetDate( _
        ByVal hArc As IntPtr) As UShort
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETTIME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function TarGetTime( _
        ByVal hArc As IntPtr) As UShort
    End Function
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETWRITETIME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function TarGetWriteTime( _
        ByVal hArc As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETATTRIBUTE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function TarGetAttribute( _
        ByVal hArc As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_TAR, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function Tar( _
        ByVal hWnd As IntPtr, _
        ByVal command As String, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer
    End Function

    ''' <summary>
    ''' Uses the tar32.DLL spelling, which Windows resolves to the same module as ZIPNAME.
    ''' </summary>
    <DllImport("tar32.DLL", EntryPoint:=ENTRY_CHECKARCHIVE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function TarCheckArchive( _
        ByVal szFilename As String, _
        ByVal iMode As Integer) As Integer
    End Function
#End Region

#Region "APIメソッド実装"
    ''' <summary>
    ''' The overrides here forward unchanged to tar32.dll, so return values are the library's own
    ''' codes.
    ''' </summary>
    Protected Overrides Function ArchOpen( _
        ByVal hwnd As IntPtr, _
        ByVal szFilename As String, _
        ByVal dwMode As Integer) As Integer

        Return TarOpenArchive(hwnd, szFilename, dwMode)

    End Function

    Protected Overrides Function ArchClose( _
        ByVal hArc As IntPtr) As Integer

        Return TarCloseArchive(hArc)

    End Function

    Protected Overrides Function ArchFindFirst( _
        ByVal hArc As IntPtr, _
        ByVal wildcard As String, _
        ByVal invididualinfo As IntPtr) As Integer

        Return TarFindFirst(hArc, wildcard, invididualinfo)

    End Function

    Protected Overrides Function ArchFindNext( _
        ByVal hArc As IntPtr, _
        ByVal invididualinfo As IntPtr) As Integer

        Return TarFindNext(hArc, invididualinfo)

    End Function

    Protected Overrides Function ArchGetFileName( _
        ByVal hArc As IntPtr, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer

        Return TarGetFileName(hArc, buffer, size)

    End Function

    Protected Overrides Function ArchGetOriginalSize( _
        ByVal hArc As IntPtr) As Integer

        Return TarGetOriginalSize(hArc)

    End Function

    Protected Overrides Function ArchGetDate( _
        ByVal hArc As IntPtr) As UShort

        Return TarGetDate(hArc)

    End Function

    Protected Overrides Function ArchGetTime( _
        ByVal hArc As IntPtr) As UShort

        Return TarGetTime(hArc)

    End Function

    Protected Overrides Function ArchGetAttribute( _
        ByVal hArc As IntPtr) As Integer

        Return TarGetAttribute(hArc)

    End Function

    Protected Overrides Function ArchCommand( _
        ByVal hWnd As IntPtr, _
        ByVal command As String, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer

        Return Tar(hWnd, command, buffer, size)

    End Function

    ''' <summary>
    ''' Unlike the two 7-Zip classes, no archive type filter is applied here. The library's result
    ''' is returned as is.
    ''' </summary>
    Protected Overrides Function ArchCheckArchive( _
        ByVal szFilename As String, _
        ByVal iMode As Integer) As Integer

        'Tarは、非対応/Gzip/Bzip2/Tarをすべてサポートしている
        Return TarCheckArchive(szFilename, iMode)

    End Function
#End Region

End Class


''' <summary>
''' Wraps unrar32.dll for reading and extracting only: the compress, add and delete templates are
''' empty, and GetTypes returns no entries.
''' </summary>
Public Class UnRar
    Inherits CommonArchive

    Public Overrides ReadOnly Property DLLName() As String
        Get
            Return "unrar32.dll"
        End Get
    End Property
    ''' <summary>
    ''' Returns an empty new collection rather than Nothing, so code that iterates it sees zero
    ''' items.
    ''' </summary>
    Public Overrides ReadOnly Property GetTypes() As ConfigItemCollection
        Get
            Dim result As New ConfigItemCollection
            'ユーザー操作により作成を行うためリストを持たない
            Return result
        End Get
    End Property

    Public Overrides ReadOnly Property OptionSFXForDos() As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property OptionSFXForWin() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' False, with an empty CommandPasswordOption to match.
    ''' </summary>
    Public Overrides ReadOnly Property SupportedPassword() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Empty compress template, consistent with the empty GetTypes list.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandCompress() As String
        Get
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' The same -x &lt;Archive&gt; &lt;OutputPath:s&gt; form as the tar template.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandExtract() As String
        Get
            Return "-x <Archive> <OutputPath:s>"
        End Get
    End Property
    ''' <summary>
    ''' -q and -o are added only for single-file extraction, next to &lt;File&gt;.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandGet() As String
        Get
            Return "-x -q -o <Archive> <OutputPath:s> <File>"
        End Get
    End Property
    Protected Overrides ReadOnly Property CommandAdd() As String
        Get
            Return ""
        End Get
    End Property
    Protected Overrides ReadOnly Property CommandDelete() As String
        Get
            Return ""
        End Get
    End Property

    Protected Overrides ReadOnly Property CommandPasswordOption() As String
        Get
            Return ""
        End Get
    End Property

#Region "API Import"
    ' 以下DLLベースの定義
    Const ZIPNAME As String = "unrar32.dll"
    ''' <summary>
    ''' Exported names in unrar32.dll, bound through EntryPoint like those of the other libraries.
    ''' </summary>
    Const ENTRY_OPEN As String = "UnrarOpenArchive"
    Const ENTRY_CLOSE As String = "UnrarCloseArchive"
    Const ENTRY_FINDFIRST As String = "UnrarFindFirst"
    Const ENTRY_FINDNEXT As String = "UnrarFindNext"
    Const ENTRY_GETFILENAME As String = "UnrarGetFileName"
    Const ENTRY_GETORIGINALSIZE As String = "UnrarGetOriginalSize"
    Const ENTRY_GETDATE As String = "UnrarGetDate"
    Const ENTRY_GETTIME As String = "UnrarGetTime"
    Const ENTRY_GETWRITETIME As String = "UnrarGetWriteTime"
    Const ENTRY_GETATTRIBUTE As String = "UnrarGetAttribute"
    Const ENTRY_UNRAR As String = "Unrar"
    Const ENTRY_CHECKARCHIVE As String = "UnrarCheckArchive"

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_OPEN, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnrarOpenArchive( _
        ByVal hwnd As IntPtr, _
        ByVal szFilename As String, _
        ByVal dwMode As Integer) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_CLOSE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnrarCloseArchive( _
        ByVal hArc As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_FINDFIRST, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnrarFindFirst( _
        ByVal hArc As IntPtr, _
        ByVal wildcard As String, _
        ByVal invididualinfo As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_FINDNEXT, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnrarFindNext( _
        ByVal hArc As IntPtr, _
        ByVal invididualinfo As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETFILENAME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnrarGetFileName( _
        ByVal hArc As IntPtr, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETORIGINALSIZE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnrarGetOriginalSize( _
        ByVal hArc As IntPtr) As Integer
    End Function
    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETWRITETIME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnrarGetWriteTime( _
        ByVal hArc As IntPtr) As Integer
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETDATE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnrarGetDate( _
        ByVal hArc As IntPtr) As UShort
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETTIME, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnrarGetTime( _
        ByVal hArc As IntPtr) As UShort
    End Function

    <DllImport(ZIPNAME, EntryPoint:=ENTRY_GETATTRIBUTE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnrarGetAttribute( _
        ByVal hArc As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Uses the unrar32.DLL spelling, which Windows resolves to the same module as ZIPNAME.
    ''' </summary>
    <DllImport("unrar32.DLL", EntryPoint:=ENTRY_UNRAR, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function Unrar( _
        ByVal hWnd As IntPtr, _
        ByVal command As String, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer
    End Function

    <DllImport("unrar32.DLL", EntryPoint:=ENTRY_CHECKARCHIVE, CharSet:=CharSet.Ansi)> _
    Private Shared Overloads Function UnrarCheckArchive( _
        ByVal szFilename As String, _
        ByVal iMode As Integer) As Integer
    End Function
#End Region

#Region "APIメソッド実装"
    ''' <summary>
    ''' The overrides in this region forward unchanged to unrar32.dll, so results and failure codes
    ''' are the library's own.
    ''' </summary>
    Protected Overrides Function ArchOpen( _
        ByVal hwnd As IntPtr, _
        ByVal szFilename As String, _
        ByVal dwMode As Integer) As Integer

        Return UnrarOpenArchive(hwnd, szFilename, dwMode)

    End Function

    Protected Overrides Function ArchClose( _
        ByVal hArc As IntPtr) As Integer

        Return UnrarCloseArchive(hArc)

    End Function

    Protected Overrides Function ArchFindFirst( _
        ByVal hArc As IntPtr, _
        ByVal wildcard As String, _
        ByVal invididualinfo As IntPtr) As Integer

        Return UnrarFindFirst(hArc, wildcard, invididualinfo)

    End Function

    Protected Overrides Function ArchFindNext( _
        ByVal hArc As IntPtr, _
        ByVal invididualinfo As IntPtr) As Integer

        Return UnrarFindNext(hArc, invididualinfo)

    End Function

    Protected Overrides Function ArchGetFileName( _
        ByVal hArc As IntPtr, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer

        Return UnrarGetFileName(hArc, buffer, size)

    End Function

    Protected Overrides Function ArchGetOriginalSize( _
        ByVal hArc As IntPtr) As Integer

        Return UnrarGetOriginalSize(hArc)

    End Function

    Protected Overrides Function ArchGetDate( _
        ByVal hArc As IntPtr) As UShort

        Return UnrarGetDate(hArc)

    End Function

    Protected Overrides Function ArchGetTime( _
        ByVal hArc As IntPtr) As UShort

        Return UnrarGetTime(hArc)

    End Function

    Protected Overrides Function ArchGetAttribute( _
        ByVal hArc As IntPtr) As Integer

        Return UnrarGetAttribute(hArc)

    End Function

    Protected Overrides Function ArchCommand( _
        ByVal hWnd As IntPtr, _
        ByVal command As String, _
        ByVal buffer As StringBuilder, _
        ByVal size As Integer) As Integer

        Return Unrar(hWnd, command, buffer, size)

    End Function

    ''' <summary>
    ''' Returns the library's answer unchanged, as Tar does, with no archive type check.
    ''' </summary>
    Protected Overrides Function ArchCheckArchive( _
        ByVal szFilename As String, _
        ByVal iMode As Integer) As Integer

        Return UnrarCheckArchive(szFilename, iMode)

    End Function
#End Region

End Class
