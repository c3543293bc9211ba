''' <summary>
''' Holds one decoded Exif tag: its number, field type and name, the display values, and for
''' rational types the raw numerator and denominator.
''' </summary>
Public Class ExifItem
    Public Property TagName As String
    Public Property TagNo As Integer
    Public Property Type As Short
    Public Property Value As Object()
    Public Property Numerator As Object()
    Public Property Denominator As Object()

    ''' <summary>
    ''' TIFF/Exif のフィールド型の番号.
    ''' </summary>
    Public Enum ExifType As Short
        ETString = 2
    End Enum
End Class
