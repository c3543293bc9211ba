' Searches the entries that a directory reader lists under the current panel's path and adds each
' match to the panel as a find result. Main filters each entry by name patterns, then by optional
' date and size bounds, and only then, when keywords are set, opens the file through FindKeyword.
' FindKeyword reads the file line by line in an encoding picked by a code-page helper and applies
' the chosen match method and extract condition. In the line-listing modes, it prints matching
' lines to the log after CleanText strips characters outside a fixed set of codes. One counter,
' _Count, ends up holding either matched files or printed lines, depending on the mode.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Records.RecordsLib

''' <summary>
''' Settings are assigned through the properties before the thread runs. The constructor sets the
''' date and size bounds to the extremes of their types, which Main treats as no bound.
''' </summary>
Public Class FilerScriptFindFile
    Inherits FilerThread

    Private _Count As Integer
    ''' <summary>
    ''' Name patterns, where a leading exclamation mark makes a pattern an exclude; Main strips that
    ''' mark from this same list.
    ''' </summary>
    Private _Files As List(Of String)
    Private _Keywords As List(Of String)
    ''' <summary>
    ''' 0 is a plain substring, 1 a Like pattern and 2 a regular expression; any other value matches
    ''' nothing.
    ''' </summary>
    Private _FindMethod As Integer
    ''' <summary>
    ''' When false, FindKeyword upper-cases each line and converts it to katakana and narrow width
    ''' before matching; the keywords are used as stored.
    ''' </summary>
    Private _NotIgnore As Boolean
    ''' <summary>
    ''' 0 passes a file with any keyword, 1 a file holding every keyword somewhere, 2 prints each
    ''' line with a keyword, and 3 prints each line holding every keyword.
    ''' </summary>
    Private _ExtractCondition As Integer
    Private _FromDate As Date
    Private _ToDate As Date
    Private _FromSize As Long
    Private _ToSize As Long
    Private _LogMesesage As String

    Public Property Files() As List(Of String)
        Get
            Return _Files
        End Get
        Set(ByVal Value As List(Of String))
            _Files = Value
        End Set
    End Property

    Public Property FromDate() As Date
        Get
            Return _FromDate
        End Get
        Set(ByVal Value As Date)
            _FromDate = Value
        End Set
    End Property

    Public Property ToDate() As Date
        Get
            Return _ToDate
        End Get
        Set(ByVal Value As Date)
            _ToDate = Value
        End Set
    End Property

    Public Property FromSize() As Long
        Get
            Return _FromSize
        End Get
        Set(ByVal Value As Long)
            _FromSize = Value
        End Set
    End Property

    Public Property ToSize() As Long
        Get
            Return _ToSize
        End Get
        Set(ByVal Value As Long)
            _ToSize = Value
        End Set
    End Property

    Public Property Keywords() As List(Of String)
        Get
            Return _Keywords
        End Get
        Set(ByVal Value As List(Of String))
            _Keywords = Value
        End Set
    End Property

    Public Property FindMethod() As Integer
        Get
            Return _FindMethod
        End Get
        Set(ByVal Value As Integer)
            _FindMethod = Value
        End Set
    End Property

    Public Property NotIgnore() As Boolean
        Get
            Return _NotIgnore
        End Get
        Set(ByVal Value As Boolean)
            _NotIgnore = Value
        End Set
    End Property

    Public Property ExtractCondition() As Integer
        Get
            Return _ExtractCondition
        End Get
        Set(ByVal Value As Integer)
            _ExtractCondition = Value
        End Set
    End Property

    Public Property LogMesesage() As String
        Get
            Return _LogMesesage
        End Get
        Set(ByVal Value As String)
            ' Carriage-return and line-feed characters are trimmed from both ends, so a trailing
            ' newline does not reach the log.
            _LogMesesage = Value.Trim(ChrW(Keys.Enter) & ChrW(Keys.LineFeed))
        End Set
    End Property


    Public Sub New(ByVal filer As Filer)
        MyBase.New(filer)
        Me.Text = "ファイル検索"
        Me._FromDate = Date.MinValue
        Me._ToDate = Date.MaxValue
        Me._FromSize = Long.MinValue
        Me._ToSize = Long.MaxValue
        Me._LogMesesage = ""
    End Sub


    Protected Overrides Function Main() As FilerThreadReturns
        Dim reader As RecordsLib.DirectoryReader
        Dim i As Integer
        Dim item As RecordsLib.FileItem
        Dim res As FilerThreadReturns
        Dim lastpos As Integer
        Dim filesi() As Boolean
        Dim filesif As Boolean
        Dim patherror As String = ""

        res = FilerThreadReturns.Success
        reader = New RecordsLib.DirectoryReader(Me.Current.Path, "*", Me.Current.SortType, Me.Current.SortReverse)
        ' Offset of the relative directory after CurrentPath, worked out as in the directory
        ' compare; for example, /data gives 6.
        lastpos = Me.CurrentPath.Length
        If Not Me.CurrentPath.EndsWith("\") AndAlso Not Me.CurrentPath.EndsWith("/") Then
            lastpos += 1
        End If
        ' filesi runs alongside _Files and flags each exclude pattern. It keeps one element even
        ' when there are no patterns.
        ReDim filesi(0)
        If Me._Files.Count > 0 Then
            ReDim filesi(Me._Files.Count - 1)
            For i = 0 To Me._Files.Count - 1
                filesi(i) = False
                If Me._Files(i).StartsWith("!") Then
                    ' The mark is removed in the shared list, so from here on only filesi tells
                    ' excludes from includes.
                    Me._Files(i) = Me._Files(i).Substring(1)
                    filesi(i) = True
                End If
            Next
        End If
        ' The parent entry is added before any result, giving the list a way back to CurrentPath.
        item = New RecordsLib.FileItem
        item.IsParent = True
        item.IsDirectory = True
        item.Length = -1
        item.FullName = Me.CurrentPath
        item.FileName = ".."
        Me.Current.AddCustomItem(item)
        Me.Current.FindReusltUpdate()
        Me._Count = 0
        If Me._LogMesesage.Length > 0 Then
            Me.Log.Info(Me._LogMesesage)
        End If
        While True
            item = reader.Read()
            If item Is Nothing Then
                Exit While
            End If
            ' Parent entries from the reader are skipped, since one was added above.
            If item.IsParent Then
                Continue While
            End If
            ' Stops the search once the panel is no longer a find result; the summary below is
            ' then skipped as well.
            If Not Me.Current.IsFindResult Then
                Exit While
            End If
            ' Patterns are tried in order, and the first one that decides ends the loop. A
            ' matching include passes the file and a matching exclude rejects it. An exclude
            ' that does not match passes the file unless a later pattern decides otherwise.
            ' Example: with "!*.TMP" then "*.TXT", A.LOG passes because the first pattern does
            ' not match it. With no patterns at all, every name passes, so that a search by
            ' date, size or keyword alone finds files.
            filesif = (Me._Files.Count = 0)
            If Me._Files.Count > 0 Then
                For i = 0 To Me._Files.Count - 1
                    If Not filesi(i) Then
                        If item.FileName.ToUpper Like Me._Files(i) Then
                            filesif = True
                            Exit For
                        End If
                    Else
                        filesif = True
                        If item.FileName.ToUpper Like Me._Files(i) Then
                            filesif = False
                            Exit For
                        End If
                    End If
                Next
            End If
            ' Date bounds apply only when one of them was moved from its default, and both ends
            ' are inclusive. Example: FromDate set with ToDate left at MaxValue rejects only files
            ' written before FromDate.
            If Not (Me._FromDate = Date.MinValue) Or Not (Me._ToDate = Date.MaxValue) Then
                If item.LastWriteTime < Me._FromDate Or item.LastWriteTime > Me._ToDate Then
                    filesif = False
                End If
            End If
            ' Size works the same way. For instance, FromSize 100 with ToSize untouched drops a
            ' 50-byte file and keeps one of exactly 100 bytes.
            If Not (Me._FromSize = Long.MinValue) Or Not (Me._ToSize = Long.MaxValue) Then
                If item.Length < Me._FromSize Or item.Length > Me._ToSize Then
                    filesif = False
                End If
            End If
            If filesif Then
                ' With keywords set, directories never pass and a file is counted inside
                ' FindKeyword; without keywords, the file is counted here.
                If Me._Keywords.Count > 0 Then
                    Try
                        If item.IsDirectory Then
                            filesif = False
                        Else
                            filesif = Me.FindKeyword(item.FullName)
                        End If
                    Catch ae As ArgumentException
                        Me.Log.Error(Me.GetMessage("FindError", item.FullName, ae.Message).Text)
                        Return FilerThreadReturns.Error
                    Catch ex As Exception
                        Me.Log.Error(Me.GetMessage("FindError", item.FullName, ex.Message).Text)
                        filesif = False
                    End Try
                Else
                    Me._Count += 1
                End If
                If filesif Then
                    ' Entries below CurrentPath get their relative directory as the information
                    ' text, and entries directly in it get an empty one.
                    If Not item.DirectoryName = Me.CurrentPath Then
                        item.Infomation = item.DirectoryName.Substring(lastpos)
                    Else
                        item.Infomation = ""
                    End If
                    Me.Current.AddCustomItem(item)
                    Me.Current.FindReusltUpdate()
                End If
            End If
            Sleep(0)
        End While
        If Me.Current.IsFindResult Then
            Me.Log.Info(Me.GetMessage("FindFileResult", Me._Count).Text)
        End If
        Me.Reload()
        Return res
    End Function

    ''' <summary>
    ''' Returns whether the file passes under the current extract condition, reading line by line
    ''' until the answer is known. Conditions 0 and 1 return True as soon as they are met, after
    ''' adding one to _Count. Conditions 2 and 3 read the whole file and print each qualifying line
    ''' as a log entry linked to the file and line. They add one to _Count per printed line and
    ''' return whether any line was printed.
    ''' </summary>
    Private Function FindKeyword(ByVal path As String) As Boolean
        Dim reader As StreamReader
        Dim line As String
        Dim textline As String
        Dim findex As Integer
        Dim match As Match
        Dim re As Regex
        Dim arraycopy() As String
        Dim i As Integer
        Dim findedline As Boolean
        Dim filename As String
        Dim linenum As Integer

        findedline = False
        ' The encoding is chosen from the file and the CodePage/CodePageSize setting. Failures
        ' here or while opening the reader come before the Try below and go to Main's handlers.
        Dim cp As New RecordsLib.CodePageUtils(path, CInt(Common.MyConfig("CodePage/CodePageSize").Value))
        ReDim arraycopy(Me._Keywords.Count - 1)
        filename = IO.Path.GetFileName(path)
        linenum = 0
        ' The working copy is filled once here. Conditions 0 and 1 keep it for the whole file, so
        ' a keyword blanked under condition 1 stays found across lines.
        Me._Keywords.CopyTo(arraycopy)
        reader = New StreamReader(path, cp.GetEncoding())
        Try
            While Not reader.EndOfStream
                line = reader.ReadLine()
                linenum += 1
                Select Case Me._ExtractCondition
                    ' Conditions 2 and 3 refill the copy for each line, so every keyword is looked
                    ' for again on every line.
                    Case 2, 3
                        Me._Keywords.CopyTo(arraycopy)
                End Select
                If Me.NotIgnore Then
                    textline = line
                Else
                    ' Example: a line abc becomes ABC before matching, so under methods 0 and 1 a
                    ' lower-case keyword cannot match unless NotIgnore is set.
                    textline = line.ToUpper()
                    textline = StrConv(textline, VbStrConv.Katakana)
                    textline = StrConv(textline, VbStrConv.Narrow)
                End If
                For i = 0 To arraycopy.Length - 1
                    Dim keyword1 As String
                    Dim findkeywordandif As Boolean

                    keyword1 = arraycopy(i)
                    findkeywordandif = False
                    ' Empty entries, including keywords already blanked as found, are skipped.
                    If arraycopy(i).Length > 0 Then
                        Select Case Me._FindMethod
                            Case 0
                                '文字列検索
                                If textline.IndexOf(keyword1) < 0 Then
                                    Continue For
                                End If
                                findkeywordandif = True
                            Case 1
                                ' The keyword is wrapped in asterisks so the Like pattern can
                                ' match anywhere in the line.
                                If Not textline Like ("*" & keyword1 & "*") Then
                                    Continue For
                                End If
                                findkeywordandif = True
                            Case 2
                                '正規表現検索
                                re = New Regex(keyword1, RegexOptions.IgnoreCase)
                                match = re.Match(textline)
                                ' A failed Match has Length 0, so the length check rejects it. A
                                ' first match of zero length is rejected as well, even if longer
                                ' text matches further along.
                                If match Is Nothing Then
                                    Continue For
                                End If
                                If match.Length <= 0 Then
                                    Continue For
                                End If
                                findkeywordandif = True
                            Case Else
                                Continue For
                        End Select
                    End If
                    If findkeywordandif Then
                        Select Case Me._ExtractCondition
                            ' Condition 0: the first hit on any line decides the file.
                            Case 0
                                Me._Count += 1
                                Return True
                            Case 1
                                arraycopy(i) = ""
                                For findex = 0 To arraycopy.Length - 1
                                    If arraycopy(findex).Length > 0 Then
                                        Exit For
                                    End If
                                Next
                                If Not findex = arraycopy.Length Then
                                    Continue For
                                End If
                                Me._Count += 1
                                Return True
                            Case 2
                                Dim helem As HistoryItem
                                ' Condition 2 prints the line once for each keyword it matches, so
                                ' a line with two keywords is printed and counted twice, and the
                                ' search goes on.
                                line = Me.CleanText(line)
                                helem = Me.Log.Print("{0}({1}) - {2}", filename, linenum, line)
                                helem.HyperLink = path
                                helem.Line = linenum
                                findedline = True
                                Me._Count += 1
                            Case 3
                                ' Condition 3 prints the line only after every keyword has been
                                ' blanked on it. The later keywords are then empty, so the line is
                                ' printed once.
                                arraycopy(i) = ""
                                For findex = 0 To arraycopy.Length - 1
                                    If arraycopy(findex).Length > 0 Then
                                        Exit For
                                    End If
                                Next
                                If findex = arraycopy.Length Then
                                    Dim helem As HistoryItem
                                    line = Me.CleanText(line)
                                    helem = Me.Log.Print("{0}({1}) - {2}", filename, linenum, line)
                                    helem.HyperLink = path
                                    helem.Line = linenum
                                    Me._Count += 1
                                    findedline = True
                                End If
                        End Select
                    End If
                Next
                Me.Sleep(0)
            End While
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ae As ArgumentException
            Throw
        Catch ex As Exception
            ' Any other read error is logged, and the lines found so far decide the result.
            Me.Log.Error(Me.GetMessage("FindError", path, ex.Message).Text)
        Finally
            If Not reader Is Nothing Then
                reader.Close()
            End If
        End Try
        Return findedline
    End Function

    'ｿﾌﾄのデフォルトの挿入記号ï᠎のコード16進数EF BF BE e1 a0 8e と全角スペースは正規表現にマッチするので選択されてしまう。
    Private Function CleanText(ByVal text As String) As String
        ' Keeps codes 9, 10 and 13, the range 32 to 127, four single codes and the listed higher
        ' ranges, and drops every other character, so the printed log line holds only those.
        ' Example: code 65 falls in 32 To 127 and is appended, while code 8 matches no case and is
        ' skipped by Continue For.
        Dim sb As New StringBuilder
        Dim c As Char
        Dim i As Integer
        Dim code As Integer

        For i = 0 To text.Length - 1
            c = text.Chars(i)
            code = AscW(c)
            Select Case code
                Case 9, 10, 13
                Case 32 To 127
                Case 165 'ﾔﾝ
                Case 177 '±
                Case 215 '×
                Case 247 '÷
                Case Else
                    ' Codes outside the first set go through a second Select; only the listed
                    ' ranges reach the Append, and everything else moves on to the next character.
                    Select Case code
                        Case 880 To 1279
                        Case 8192 To 8959
                        Case 9312 To 9471
                        Case 9472 To 9983
                        Case 12288 To 12543
                        Case 12800 To 13311
                        Case 19968 To 40959
                        Case 57344 To 59647
                        Case 63744 To 64255
                        Case 65280 To 65519
                        Case Else
                            Continue For
                    End Select
            End Select
            sb.Append(c)
        Next
        Return sb.ToString()
    End Function
End Class
