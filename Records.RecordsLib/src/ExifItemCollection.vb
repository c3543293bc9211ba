' Turns GDI+ PropertyItem records into a list of named ExifItem entries whose values are ready for
' display. The constructor first looks for an Orientation or ResolutionUnit short to decide the
' byte order. Then, for each item, it reverses multi-byte fields when needed and decodes the bytes
' by field type into boxed numbers or one string. It maps known tag numbers to a name and, for
' some tags, to formatted text or a Japanese label. Some tags rewrite items already in the list,
' found through the name indexer, so their result depends on those items arriving earlier in the
' input.
Imports System.Drawing.Imaging

''' <summary>
''' Inheriting List lets callers enumerate the decoded items, and the string indexer below adds
''' lookup by TagName.
''' </summary>
Public Class ExifItemCollection
    Inherits List(Of ExifItem)

    ''' <summary>
    ''' Builds the list in input order in a single pass. A tag that updates another item (resolution
    ''' units, subsecond times) only finds that item if it came earlier in items.
    ''' </summary>
    Public Sub New(ByVal items() As PropertyItem)
        Dim i As Integer = 0
        Dim newItem As ExifItem
        ' Windows GDI+ hands the values low byte first, Mono's System.Drawing in the file's own
        ' byte order. Orientation and ResolutionUnit are below 256, so a first byte of 0 in the
        ' first of them marks a big-endian ("MM") block, whose fields are turned around below.
        Dim bigEndian As Boolean = False
        ' Only the first Orientation or ResolutionUnit short decides the order; when neither
        ' exists, every field is read as little-endian.
        For Each p As PropertyItem In items
            If (p.Id = 274 Or p.Id = 296) And p.Type = 3 Then
                ' Example: Orientation 1 stored big-endian arrives as bytes 00 01, so bigEndian
                ' becomes True; stored little-endian it arrives as 01 00 and stays False.
                bigEndian = p.Value(0) = 0 And p.Value(1) <> 0
                Exit For
            End If
        Next
        For Each p As PropertyItem In items
            newItem = New ExifItem
            newItem.TagNo = p.Id
            newItem.Type = p.Type
            i = 0
            ' Shorts are two bytes, longs and each half of a rational four.
            Dim size As Integer = If(p.Type = 3 Or p.Type = 8, 2, If(p.Type = 4 Or p.Type = 5 Or p.Type = 9 Or p.Type = 10, 4, 0))
            ' Reversing each element in place puts the bytes low first, the order every decoder
            ' below reads. Rationals are reversed per 4-byte half, so the numerator and
            ' denominator keep their positions. Example: a long 00 00 01 2C becomes 2C 01 00 00,
            ' read as 300. Byte and ASCII fields have size 0 and are left alone.
            If bigEndian And size > 0 Then
                ' The upper bound p.Len - size keeps the step inside the buffer when the last
                ' element ends exactly at p.Len.
                For j As Integer = 0 To p.Len - size Step size
                    Array.Reverse(p.Value, j, size)
                Next
            End If
            Select Case p.Type
            ' Type 1 (unsigned bytes): each byte is copied as its own value.
            Case 1
                ReDim newItem.Value(p.Len - 1)
                Do While i < newItem.Value.Length
                    newItem.Value(i) = p.Value(i)
                    i += 1
                Loop
            ' Type 2 (ASCII): the whole buffer becomes one string, and Trim strips the terminating
            ' null and any null padding at either end.
            Case 2
                ReDim newItem.Value(0)
                Dim data As String = System.Text.Encoding.ASCII.GetString(p.Value)
                data = data.Trim(vbNullChar)
                newItem.Value(0) = data
            Case 3
                ' Values are read low byte first. Example: bytes 0x34 0x12 give 0x1234.
                ReDim newItem.Value(p.Len / 2 - 1)
                Do While i < newItem.Value.Length
                    Dim ushortvalue As UInt16 = CType(CType(p.Value(i * 2 + 1), UInt16) << 8 Or p.Value(i * 2), UInt16)
                    newItem.Value(i) = ushortvalue
                    i += 1
                Loop
            Case 4
                ' Type 4: four bytes, low first, form an unsigned 32-bit value; example 2C 01 00
                ' 00 gives 300.
                ReDim newItem.Value(p.Len / 4 - 1)
                Do While i < newItem.Value.Length
                    Dim uintValue As UInt32 = CType(CType(p.Value(i * 4 + 3), UInt32) << 24 Or CType(p.Value(i * 4 + 2), UInt32) << 16 Or CType(p.Value(i * 4 + 1), UInt32) << 8 Or p.Value(i * 4), UInt32)
                    newItem.Value(i) = uintValue
                    i += 1
                Loop
            Case 5
                ' Type 5 (unsigned rational): each 8-byte entry is a numerator followed by a
                ' denominator. Value gets their quotient as a Double, while Numerator and
                ' Denominator keep the raw parts. Example: 1 and 250 give 0.004.
                ReDim newItem.Value(p.Len / 8 - 1)
                ReDim newItem.Numerator(p.Len / 8 - 1)
                ReDim newItem.Denominator(p.Len / 8 - 1)
                Do While i < newItem.Value.Length
                    Dim uintN As UInt32 = CType(CType(p.Value(i * 8 + 3), UInt32) << 24 Or CType(p.Value(i * 8 + 2), UInt32) << 16 Or CType(p.Value(i * 8 + 1), UInt32) << 8 Or p.Value(i * 8), UInt32)
                    Dim uintD As UInt32 = CType(CType(p.Value(i * 8 + 7), UInt32) << 24 Or CType(p.Value(i * 8 + 6), UInt32) << 16 Or CType(p.Value(i * 8 + 5), UInt32) << 8 Or p.Value(i * 8 + 4), UInt32)
                    ' The / operator yields a Double, so a zero denominator produces infinity or
                    ' NaN rather than an exception.
                    newItem.Value(i) = uintN / uintD
                    newItem.Numerator(i) = uintN
                    newItem.Denominator(i) = uintD
                    i += 1
                Loop
            Case 6
                ReDim newItem.Value(p.Len - 1)
                Do While i < newItem.Value.Length
                    ' Type 6 (signed byte): bytes above 127 are lowered by 256; example 200 gives
                    ' -56.
                    Dim sbyteValue As SByte = CType(CInt(p.Value(i)) - If(p.Value(i) > 127, 256, 0), SByte)
                    newItem.Value(i) = sbyteValue
                    i += 1
                Loop
            Case 8
                ReDim newItem.Value(p.Len / 2 - 1)
                Do While i < newItem.Value.Length
                    ' Type 8: a high byte above 127 marks a negative number; example FE FF gives
                    ' 65534 - 65536 = -2.
                    Dim shortValue As Int16 = CType((CType(p.Value(i * 2 + 1), Int32) << 8 Or p.Value(i * 2)) - If(p.Value(i * 2 + 1) > 127, 65536, 0), Int16)
                    newItem.Value(i) = shortValue
                    i += 1
                Loop
            Case 9
                ReDim newItem.Value(p.Len / 4 - 1)
                Do While i < newItem.Value.Length
                    ' Type 9: shifting the top byte as Int32 carries its high bit into the sign,
                    ' so FE FF FF FF reads as -2.
                    Dim intValue As Int32 = CType(CType(p.Value(i * 4 + 3), Int32) << 24 Or CType(p.Value(i * 4 + 2), UInt32) << 16 Or CType(p.Value(i * 4 + 1), UInt32) << 8 Or p.Value(i * 4), Int32)
                    newItem.Value(i) = intValue
                    i += 1
                Loop
            Case 10
                ' Type 10 (signed rational): same layout as type 5 with both halves signed;
                ' example -1 and 3 give a Value of about -0.333.
                ReDim newItem.Value(p.Len / 8 - 1)
                ReDim newItem.Numerator(p.Len / 8 - 1)
                ReDim newItem.Denominator(p.Len / 8 - 1)
                Do While i < newItem.Value.Length
                    Dim intN As Int32 = CType(CType(p.Value(i * 8 + 3), Int32) << 24 Or CType(p.Value(i * 8 + 2), UInt32) << 16 Or CType(p.Value(i * 8 + 1), UInt32) << 8 Or p.Value(i * 8), Int32)
                    Dim intD As Int32 = CType(CType(p.Value(i * 8 + 7), Int32) << 24 Or CType(p.Value(i * 8 + 6), UInt32) << 16 Or CType(p.Value(i * 8 + 5), UInt32) << 8 Or p.Value(i * 8 + 4), Int32)
                    newItem.Value(i) = intN / intD
                    newItem.Numerator(i) = intN
                    newItem.Denominator(i) = intD
                    i += 1
                Loop
            Case Else
                ' Clearing p.Value makes the Add check at the end of the loop skip this item.
                p.Value = Nothing
        End Select
        ' datac carries the label text or unit suffix chosen by the tag cases below.
        Dim datac As String = ""
        Select Case p.Id
            Case 270
                newItem.TagName = "ImageDescription"
            Case 271
                newItem.TagName = "Make"
            Case 272
                newItem.TagName = "Model"
            Case 274
                newItem.TagName = "Orientation"
            Case 282
                newItem.TagName = "XResolution"
            Case 283
                newItem.TagName = "YResolution"
            Case 296 '"ResolutionUnit")
                datac = ""
                newItem.TagName = "ResolutionUnit"
                ' Unit 2 gives the double-prime inch mark and unit 3 gives cm; unit 1 and any
                ' other code append nothing.
                Select Case newItem.Value(0)
                    Case 1
                        datac = ""
                    Case 2
                        datac = "″"
                    Case 3
                        datac = "cm"
                End Select
                ' Rewrites the already added resolution values as text. Example: XResolution 72
                ' with unit 2 becomes "72.0″". It only acts when XResolution and YResolution came
                ' before this tag.
                If Not Me.Item("XResolution") Is Nothing Then
                    For i = 0 To Me.Item("XResolution").Value.Length - 1
                        Me.Item("XResolution").Value(i) = String.Format("{0:0.0##}", Me.Item("XResolution").Value(i)) & datac
                    Next
                End If
                If Not Me.Item("YResolution") Is Nothing Then
                    For i = 0 To Me.Item("YResolution").Value.Length - 1
                        Me.Item("YResolution").Value(i) = String.Format("{0:0.0##}", Me.Item("YResolution").Value(i)) & datac
                    Next
                End If
                ' Continue For skips the Add, so ResolutionUnit never becomes an item of its own;
                ' it survives only as the suffix on the resolution texts.
                Continue For
            Case 305
                newItem.TagName = "Software"
            Case 306
                newItem.TagName = "DateTime"
            Case 318
                newItem.TagName = "WhitePoint"
            Case 319
                newItem.TagName = "PrimaryChromaticities"
            Case 529
                newItem.TagName = "YCbCrCoefficients"
            Case 531
                newItem.TagName = "YCbCrPositioning"
                ' The numeric code is replaced by a Japanese label; any code other than 1 or 2
                ' gets the "不明" label.
                Select Case newItem.Value(0)
                    Case 1
                        datac = "中央"
                    Case 2
                        datac = "原点"
                    Case Else
                        datac = "不明"
                End Select
                newItem.Value(0) = datac
            Case 532
                newItem.TagName = "ReferenceBlackWhite"
            Case 33432
                newItem.TagName = "Copyright"
            Case 34665
                newItem.TagName = "ExifIFDPointer"
            Case 33434
                newItem.TagName = "ExposureTime"
                ' Example: 0.004 formats as 0.004秒; the pattern keeps up to six decimals.
                newItem.Value(0) = String.Format("{0:0.0#####}秒", newItem.Value(0))
            Case 33437
                newItem.TagName = "FNumber"
                ' Example: a quotient of 2.8 becomes F2.8.
                newItem.Value(0) = String.Format("F{0:0.0##}", newItem.Value(0))
            Case 34850
                newItem.TagName = "ExposureProgram"
                ' Codes 1 to 8 map to program labels, and any other code gets "不明".
                Select Case newItem.Value(0)
                    Case 1
                        datac = "マニュアル"
                    Case 2
                        datac = "ノーマル"
                    Case 3
                        datac = "絞り優先"
                    Case 4
                        datac = "シャッター速度優先"
                    Case 5
                        datac = "低速プログラム"
                    Case 6
                        datac = "高速プログラム"
                    Case 7
                        datac = "ポートレートモード"
                    Case 8
                        datac = "風景モード"
                    Case Else
                        datac = "不明"
                End Select
                newItem.Value(0) = datac
            Case 34855
                newItem.TagName = "ISOSpeedRatings"
            Case 36864
                newItem.TagName = "ExifVersion"
            Case 36867
                newItem.TagName = "DateTimeOriginal"
            Case 36868
                newItem.TagName = "DateTimeDigitized"
            Case 37121
                newItem.TagName = "ComponentsConfiguration"
            Case 37122
                newItem.TagName = "CompressedBitsPerPixel"
            Case 37377
                newItem.TagName = "ShutterSpeedValue"
                ' The APEX shutter value gives an exposure of 1/2^value seconds. Example: 7.97
                ' gives 2^7.97 ≈ 250.7, which the format rounds to 251, shown as 1/251.
                Dim doubledenominator As Double = Math.Pow(2, newItem.Value(0))
                ' At or below 1, the exposure is one second or longer and is shown as plain
                ' seconds. Example: a value of -1 gives 2^-1 = 0.5, displayed as 2.0.
                If doubledenominator > 1 Then
                    newItem.Value(0) = String.Format("1/{0:0}", doubledenominator)
                Else
                    newItem.Value(0) = String.Format("{0:0.0}", 1 / doubledenominator)
                End If
            Case 37378
                newItem.TagName = "ApertureValue"
                ' The f-number is sqrt(2^value). Example: a value of 3 gives sqrt(8) ≈ 2.828,
                ' shown as F2.828.
                newItem.Value(0) = String.Format("F{0:0.0##}", Math.Sqrt(Math.Pow(2, newItem.Value(0))))
            Case 37379
                newItem.TagName = "BrightnessValue"
                newItem.Value(0) = String.Format("{0:0.0##}", CDbl(newItem.Value(0)))
            Case 37380
                newItem.TagName = "ExposureBiasValue"
                newItem.Value(0) = String.Format("{0:0.0##}", CDbl(newItem.Value(0)))
            Case 37381
                newItem.TagName = "MaxApertureValue"
                ' Same conversion as ApertureValue but without the F prefix; example 2 gives 2.0.
                newItem.Value(0) = String.Format("{0:0.0##}", Math.Sqrt(Math.Pow(2, CDbl(newItem.Value(0)))))
            Case 37382
                newItem.TagName = "SubjectDistance"
                ' The rational quotient is turned to text with a metre suffix; example 3.5 gives
                ' 3.5m.
                newItem.Value(0) = CStr(newItem.Value(0)) & "m"
            Case 37383
                newItem.TagName = "MeteringMode"
                ' Codes 1 to 6 and 255 get labels; anything else, including 0, gets "不明".
                Select Case newItem.Value(0)
                    Case 1
                        datac = "平均測光"
                    Case 2
                        datac = "中央重点"
                    Case 3
                        datac = "スポット"
                    Case 4
                        datac = "多点スポット"
                    Case 5
                        datac = "マルチセグメント"
                    Case 6
                        datac = "部分測光"
                    Case 255
                        datac = "その他"
                    Case Else
                        datac = "不明"
                End Select
                newItem.Value(0) = datac
            Case 37384
                newItem.TagName = "LightSource"
                ' Only the listed light source codes get labels; every other code gets "不明".
                Select Case newItem.Value(0)
                    Case 1
                        datac = "昼光"
                    Case 2
                        datac = "蛍光燈"
                    Case 3
                        datac = "白熱電球"
                    Case 10
                        datac = "フラッシュ"
                    Case 17
                        datac = "標準ライトA"
                    Case 18
                        datac = "標準ライトB"
                    Case 19
                        datac = "標準ライトC"
                    Case 20
                        datac = "D55"
                    Case 21
                        datac = "D65"
                    Case 22
                        datac = "D75"
                    Case 255
                        datac = "その他"
                    Case Else
                        datac = "不明"
                End Select
                newItem.Value(0) = datac
            Case 37385
                newItem.TagName = "Flash"
                datac = ""
                ' Only bit 0 is tested. Example: 25 (binary 11001) has bit 0 set and shows あり.
                Select Case newItem.Value(0) And 1
                    Case 0
                        datac = "なし"
                    Case 1
                        datac = "あり"
                End Select
                newItem.Value(0) = datac
            Case 37386
                newItem.TagName = "FocalLength"
                ' Example: a quotient of 50 becomes 50mm.
                newItem.Value(0) = CStr(newItem.Value(0)) & "mm"
            Case 37500
                newItem.TagName = "MakerNote"
            Case 37510
                newItem.TagName = "UserComment"
            Case 37520
                newItem.TagName = "SubsecTime"
                ' Only acts when a DateTime item was added earlier in the loop; the subsecond text
                ' is joined after a dot.
                If Not Me.Item("DateTime") Is Nothing Then
                    Me.Item("DateTime").Value(i) += "." + newItem.Value(0)
                End If
            Case 37521
                newItem.TagName = "SubsecTimeOriginal"
                If Not Me.Item("DateTimeOriginal") Is Nothing Then
                    Me.Item("DateTimeOriginal").Value(i) += "." + newItem.Value(0)
                End If
            Case 37522
                newItem.TagName = "SubsecTimeDigitized"
                If Not Me.Item("DateTimeDigitized") Is Nothing Then
                    Me.Item("DateTimeDigitized").Value(i) += "." + newItem.Value(0)
                End If
            Case 40960
                newItem.TagName = "FlashPixVersion"
            Case 40961
                newItem.TagName = "ColorSpace"
                ' Only code 1 is named sRGB; every other code is shown as Uncalibrated.
                Select Case newItem.Value(0)
                    Case 1
                        datac = "sRGB"
                    Case Else
                        datac = "Uncalibrated"
                End Select
                newItem.Value(0) = datac
            Case 40962
                newItem.TagName = "ExifImageWidth"
            Case 40963
                newItem.TagName = "ExifImageHeight"
            Case 40964
                newItem.TagName = "RelatedSoundFile"
            Case 40965
                newItem.TagName = "InteroperabilityIFDPointer"
            Case 41486
                newItem.TagName = "FocalPlaneXResolution"
            Case 41487
                newItem.TagName = "FocalPlaneYResolution"
            Case 41488
                newItem.TagName = "FocalPlaneResolutionUnit"
            Case 41493
                newItem.TagName = "ExposureIndex"
            Case 41495
                newItem.TagName = "SensingMethod"
                ' Code 1 and any unlisted code both get the "未定義" label.
                Select Case newItem.Value(0)
                    Case 1
                        datac = "未定義"
                    Case 2
                        datac = "1チップカラーエリアセンサー"
                    Case 3
                        datac = "2チップカラーエリアセンサー"
                    Case 4
                        datac = "3チップカラーエリアセンサー"
                    Case 5
                        datac = "カラーシークェンシャルエリアセンサー"
                    Case 7
                        datac = "トリリニアセンサー"
                    Case 8
                        datac = "カラーシクェンシャルリニアセンサー"
                    Case Else
                        datac = "未定義"
                End Select
                newItem.Value(0) = datac
            Case 41728
                newItem.TagName = "FileSource"
            Case 41729
                newItem.TagName = "SceneType"
            Case 41730
                newItem.TagName = "CFAPattern"
        End Select
        ' Keeps the item only when decoding left p.Value set and a name was assigned. An unknown
        ' tag number leaves TagName Nothing, which VB string comparison treats as equal to "", so
        ' such tags are dropped.
        If Not p.Value Is Nothing And Not newItem.TagName = "" Then Me.Add(newItem)
    Next
End Sub

    ''' <param name="name">TagName</param>
    Default Public Overloads ReadOnly Property Item(ByVal name As String) As ExifItem
    Get
        ' Linear scan in list order: the first item whose TagName matches exactly is returned.
        ' Nothing is returned when none matches, and the constructor relies on that to detect a
        ' missing item.
        For i As Integer = 0 To Me.Count - 1
            Dim pitem As ExifItem = MyBase.Item(i)
            If pitem.TagName = name Then
                Return pitem
            End If
        Next
        Return Nothing
    End Get
End Property

End Class
