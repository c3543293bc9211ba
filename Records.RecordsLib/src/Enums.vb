''' <summary>
''' 設定項目の種類. 別名は同じ値を持ちます.
''' </summary>
Public Enum ConfigTypes
    ''' <summary>
    ''' Each alias shares its base member's number, for example CheckBox = Boolean = 4. A Select
    ''' Case cannot tell an alias from its base, and ToString may return either name.
    ''' </summary>
    None = 0
    Category
    [String]
    [Integer]
    [Boolean]
    Color
    Font
    Folder
    Save
    Open
    DropDown
    DropDownList
    DropDownCmd
    DropDownRef
    CheckBox = [Boolean]
    Number = [Integer]
    CollectionSelect = DropDownList
    List = DropDownList
    MultiText = DropDownCmd
    IconFile = DropDownRef
    Filename = Open
    DirectoryName = Folder
End Enum

''' <summary>
''' メッセージダイアログの種類. MessageForm は値の一致で判定します.
''' </summary>
Public Enum MessageStyle
    ''' <summary>
    ''' Values run from 0 without gaps, so ProcessStop is 16. The aliases reuse earlier values, such
    ''' as Critical = Error = 3.
    ''' </summary>
    OKOnly = 0
    OKCancel
    Warning
    [Error]
    YesNo
    YesNoCancel
    YesNoAll
    YesNoCancelAll
    AbortRetryIgnore
    RetryCancel
    InputBox
    InputBoxWithFileReference
    Search
    IncrementalSearch
    Selector
    InputSelector
    ProcessStop
    OK = OKOnly
    Information = OKOnly
    Exclamation = Warning
    Question = YesNo
    ErrorStyle = [Error]
    Critical = [Error]
    YesNoAllNone = YesNoCancelAll
End Enum

''' <summary>
''' メッセージダイアログの結果. Up/Down は MessageForm の Next/Previous です.
''' </summary>
Public Enum MessageResult
    ''' <summary>
    ''' Up and Down are only aliases: Up is Next (10) and Down is Previous (11).
    ''' </summary>
    None = 0
    OK
    Cancel
    Yes
    No
    YesAll
    NoAll
    Abort
    Retry
    Ignore
    [Next]
    Previous
    Up = [Next]
    Down = Previous
End Enum

''' <summary>
''' 並び順. FileNameAndDirectory はフォルダとファイルを名前だけで並べます.
''' </summary>
Public Enum FileItemsSortType
    None = 0
    FileName
    FileExtension
    Length
    CreateTime
    LastWriteTime
    Attribute
    FileNameAndDirectory
    ''' <summary>
    ''' Type equals None, so both mean 0.
    ''' </summary>
    Type = None
    Extension = FileExtension
    CreationTime = CreateTime
    Attributes = Attribute
    FileNameSort = FileNameAndDirectory
    NameExt = FileNameAndDirectory
End Enum

''' <summary>
''' 文字コード. ShiftJIS から UTF8 までは連続した値です.
''' </summary>
Public Enum CodePageValue
    ''' <summary>
    ''' Binary is -1, outside the consecutive range from ShiftJIS (0) to UTF8 (4).
    ''' </summary>
    Binary = -1
    ShiftJIS = 0
    EUC
    UNICODE
    UNICODEBE
    UTF8
    EucJp = EUC
    UNICODE_LITTLEENDIAN = UNICODE
    UNICODE_BIGENDIAN = UNICODEBE
End Enum

''' <summary>
''' ReadOnly, Hidden, System and Archive use the same bit values as System.IO.FileAttributes. None
''' and Normal are both 0.
''' </summary>
<Flags()> _
Public Enum FileItemAttribute
    None = 0
    Normal = 0
    [ReadOnly] = 1
    Hidden = 2
    System = 4
    Archive = 32
    Archieve = Archive
End Enum

Public Enum DriveItemType
    Unknown = 0
    Removable
    Fixed
    Network
    CDRom
    Ram
    ''' <summary>
    ''' Local is Fixed (2) and Floppy is Removable (1).
    ''' </summary>
    Local = Fixed
    Floppy = Removable
End Enum

Public Enum VirtualDirectoryResult
    Success = 0
    Failure
    DirectoryNotFound
End Enum
