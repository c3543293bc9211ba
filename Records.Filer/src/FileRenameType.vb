''' <summary>
''' 複数の項目の名前の変換. frmRename.Rename の値です.
''' </summary>
Public Enum FileRenameType
    None = 0
    UpperCase = 1
    LowerCase = 2
    UpperCaseExtension = 3
    LowerCaseExtension = 4
End Enum
