' Splits text into display lines, encodes and decodes tagged segments stored in a DataRow field,
' and expands formula definitions, all through shared module-level state. The line breaker
' (textStart, textGet and their wrappers) keeps one cursor per slot in gTextObj, wraps at a column
' width, keeps ASCII words whole and derives a hanging indent from list markers. The memo routines
' keep one cursor per slot in gMemoObj for reading or writing marked segments. The sFrm tokenizers
' feed termParse, which rewrites grid rows into formula strings using step definitions that
' genComputeTerm loads once from table stc06.
Option Compare Text

Imports Spire.XLS
Imports Newtonsoft.Json

''' <summary>
''' Every member is Shared, so all callers share the same slots. Two callers that use the same slot
''' index at the same time overwrite each other's cursor.
''' </summary>
Public Class comText

    ''' <summary>
    ''' Number of field rows that textItemStart allots in gTextItem; textItemSet keeps this as the
    ''' first bound when it grows the array.
    ''' </summary>
    Public Shared gTextCnt As Integer
    ''' <summary>
    ''' Largest line count stored so far for any field. textItemSet grows the second dimension of
    ''' gTextItem from this value.
    ''' </summary>
    Public Shared gTextMax As Integer

    Private Shared Property lStr4 As String

    ''' <summary>
    ''' Wrapping state for one slot; textStart creates it and textGet advances it.
    ''' </summary>
    Public Class textCls

        ''' <summary>
        ''' Source text after textStart has turned line-break marks and CR into LF.
        ''' </summary>
        Public orgtext As String
        Public orglen As Integer
        Public Topic As String = ""
        ''' <summary>
        ''' Maximum line width in columns. 0 turns wrapping off, and values above 1000 make textGet
        ''' emit a "#@" width header.
        ''' </summary>
        Public fmtLen As Integer = 0
        ''' <summary>
        ''' 0 means no hanging indent; any larger value turns on list-marker indent detection.
        ''' </summary>
        Public mode As Integer = 0
        ''' <summary>
        ''' Number of orgtext characters already consumed; the next line starts at character curPos
        ''' + 1.
        ''' </summary>
        Public curPos As Integer = 0
        ''' <summary>
        ''' Becomes -1 once the last character is consumed; textGet then returns 0.
        ''' </summary>
        Public endmk As Integer = 0
        ''' <summary>
        ''' The line produced by the latest textGet call.
        ''' </summary>
        Public curText As String = ""
        ''' <summary>
        ''' Cached line count; textGetTotLine counts again only while this is 0.
        ''' </summary>
        Public totLine As Integer = 0
        ''' <summary>
        ''' Prefix that textGet puts in front of the next line it produces.
        ''' </summary>
        Public ident As String = ""
        ''' <summary>
        ''' -1 when the next line starts a paragraph, so textGet scans it for a list marker.
        ''' </summary>
        Public firstLine As Integer = -1
    End Class

    ''' <summary>
    ''' Slots 0 to 3 exist at start; textStart and textGetLine grow the array for higher indexes.
    ''' </summary>
    Public Shared gTextObj(3) As textCls
    ''' <summary>
    ''' Indent detection looks at no more than this many leading characters of a line.
    ''' </summary>
    Public Shared gTextIdenMax As Integer = 5

    ''' <summary>
    ''' Indexed as (field, line), with lines numbered from 1. textItemStart replaces this starting
    ''' shape.
    ''' </summary>
    Public Shared gTextItem(20, 1) As String

    ''' <summary>
    ''' Must run before textItemSet. The ReDim has no Preserve, so earlier contents are dropped and
    ''' line columns 0 to 10 are allotted for lFldIdx values 0 to lCnt.
    ''' </summary>
    Public Shared Sub textItemStart(ByVal lCnt As Integer)
        gTextCnt = lCnt
        gTextMax = 0
        ReDim gTextItem(gTextCnt, 10)
    End Sub

    ''' <summary>
    ''' Wraps lText with slot 3 and stores each line in gTextItem(lFldIdx, 1..n). This resets slot 3
    ''' for any other user of it.
    ''' </summary>
    Public Shared Sub textItemSet(ByVal lFldIdx As Integer, ByVal lText As String, ByVal lFmtLen As Integer, ByVal lMode As Integer)
        textStart(3, lText, lFmtLen, lMode)
        With gTextObj(3)
            Do
                If textGet(3) <> 0 Then
                    .totLine += 1
                    If gTextMax < .totLine Then
                        gTextMax = .totLine
                        If gTextMax Mod 10 = 0 Then
                            ReDim Preserve gTextItem(gTextCnt, gTextMax + 10)
                        End If
                    End If
                    ' Column 0 stays unused. A field with fewer lines than gTextMax leaves its
                    ' later cells as Nothing.
                    gTextItem(lFldIdx, .totLine) = .curText
                End If
            Loop While .endmk = 0
        End With
    End Sub
    '-- 文字處理前先觸發資料
    Public Shared Sub textStart(ByVal lIdx As Integer, ByVal lOrgText As String, ByVal lFmtLen As Integer, ByVal lMode As Integer)
        ' ReDim Preserve to exactly lIdx keeps the slots already filled and adds the new ones.
        If lIdx >= gTextObj.Length Then
            ReDim Preserve gTextObj(lIdx)
        End If
        gTextObj(lIdx) = New textCls
        With gTextObj(lIdx)
            lOrgText = common.getReplace(lOrgText, common.sRtnMark, vbLf)
            lOrgText = common.getReplace(lOrgText, vbCr, vbLf)
            .orgtext = lOrgText
            .orglen = Len(lOrgText)
            .fmtLen = lFmtLen
            .mode = lMode
        End With
    End Sub

    ''' <summary>
    ''' Sets up the slot the same way textStart does, then returns the line count. textGetTotLine
    ''' rewinds the cursor, so a following textGet starts again at the first line.
    ''' </summary>
    Public Shared Function textGetLine(ByVal lIdx As Integer, ByVal lOrgText As String,
                ByVal lFmtLen As Integer, ByVal lMode As Integer) As Integer
        If lIdx >= gTextObj.Length Then
            ReDim Preserve gTextObj(lIdx)
        End If

        gTextObj(lIdx) = New textCls
        With gTextObj(lIdx)
            lOrgText = common.getReplace(lOrgText, common.sRtnMark, vbLf)
            lOrgText = common.getReplace(lOrgText, vbCr, vbLf)
            .orgtext = lOrgText
            .orglen = Len(lOrgText)
            .fmtLen = lFmtLen
            .mode = lMode
        End With
        Return textGetTotLine(lIdx)
    End Function
    ''' <summary>
    ''' Returns only the first wrapped line, in mode 0 so no indent is added. Returns "" when the
    ''' text is empty.
    ''' </summary>
    Public Shared Function textGetText(ByVal lidx As Integer, ByVal lOrgText As String,
                                       ByVal lFmtLen As Integer) As String
        textStart(lidx, lOrgText, lFmtLen, 0)
        ' textGet returns -1 or 0, and VB treats -1 as True here.
        If textGet(lidx) Then
            Return gTextObj(lidx).curText
        Else
            Return ""
        End If

    End Function
    '-- 取出單行資料
    Public Shared Function textGetLine(ByVal lIdx As Integer) As String
        Return gTextObj(lIdx).curText
    End Function

    ''' <summary>
    ''' Counts lines by running textGet to the end, then rewinds. The result is cached in totLine,
    ''' and empty text returns 0 without a scan.
    ''' </summary>
    Public Shared Function textGetTotLine(ByVal lIdx As Integer) As Integer
        With gTextObj(lIdx)
            If .totLine = 0 And .orglen > 0 Then
                Do
                    If textGet(lIdx) <> 0 Then
                        .totLine += 1
                    End If
                Loop While .endmk = 0
                ' Rewinds the cursor while keeping totLine. textGet marks the first line again
                ' because curPos is 0.
                .ident = ""
                .curPos = 0
                .firstLine = 0
                .endmk = 0
            End If
        End With
        Return gTextObj(lIdx).totLine
    End Function

    ''' <summary>
    ''' Produces the next line in curText and returns -1, or returns 0 and keeps endmk set once no
    ''' text is left. Each call does four things in order: it starts with the carried indent, scans
    ''' characters until an LF, the width limit or the end, works out the indent for later lines
    ''' when mode &gt; 0, then strips trailing LFs and adds the header when fmtLen &gt; 1000.
    ''' </summary>
    Public Shared Function textGet(ByVal lIdx As Integer) As Integer
        With gTextObj(lIdx)
            '-- mode=0    於資料無發現"并續符號"自動補空白
            '-- mode=1    於資料無發現"并續符號"自動補空白
            '-- mode=2    不自動補空白
            Dim lStr As String
            Dim lCnt As Integer
            Dim lLen As Integer
            Dim lLen2 As Integer
            Dim lIdenCnt As Integer
            Dim lIdenSum As Integer
            Dim lTmp As Integer
            Dim lBaseLen As Integer
            Dim lIdx2 As Integer
            Dim lStartPos As Integer

            ' Mode 0 clears the indent on every call, so its lines never get a hanging indent.
            If .mode = 0 Then
                .ident = ""
            End If
            ' The indent worked out by the previous call becomes the start of this line.
            .curText = .ident

            lTmp = 0
            ' lBaseLen is the width of the indent in columns. Each character whose Asc value is
            ' negative adds one extra column.
            lBaseLen = Len(.ident)
            '-- 考慮是否在ident有中文存在
            For lIdx2 = 1 To Len(.ident)
                If Asc(Mid(.ident, lIdx2, 1)) < 0 Then
                    lBaseLen += 1
                End If
            Next
            ' Keeps at least three columns for text. For example, fmtLen 20 with an indent of
            ' width 18 gives 21 >= 20, so the indent is dropped and the width count starts again
            ' at 0. When fmtLen is 0 this test always holds.
            If lBaseLen + 3 >= .fmtLen Then
                lBaseLen = 0
                .ident = ""

            End If
            ' Once set, the end state stays set; each later call returns 0 at once.
            If .endmk <> 0 OrElse (.curPos + 1 > .orglen) Then
                .endmk = -1
                Return 0
            End If
            '-- 用參數固定長度
            If .curPos = 0 Then
                .firstLine = -1
            End If

            ' Position where this line began. The word-break logic uses it to make sure each line
            ' moves the cursor forward.
            lStartPos = .curPos
            For lIdx2 = .curPos + 1 To .orglen
                '-- 如果早有catch vbLf
                If (lIdx2 < .orglen) AndAlso Mid(.orgtext, lIdx2, 1) = vbLf Then
                    .curPos = lIdx2
                    If .fmtLen < 1000 Then
                        lTmp = -1
                    End If
                    If lIdx2 >= .orglen Then
                        .endmk = -1
                    End If
                    Exit For
                End If
                ' The line is full when the width has reached fmtLen, or when one column is left
                ' and the next character needs two. With fmtLen 0 this never happens.
                If .fmtLen <> 0 And (lBaseLen >= .fmtLen OrElse (lBaseLen = .fmtLen - 1 AndAlso Asc(Mid(.orgtext, lIdx2, 1)) < 0)) Then
                    If .curPos = 0 Then
                        .firstLine = -1
                    End If
                    ' The character at lIdx2 is not consumed. It starts the next line unless the
                    ' word backtrack below moves curPos back.
                    .curPos = lIdx2 - 1
                    lStr = Mid(.orgtext, lIdx2, 1)
                    '-- 中文字段不截之
                    If lStr >= "a" AndAlso lStr <= "z" OrElse
                    lStr >= "A" AndAlso lStr <= "Z" OrElse
                    lStr >= "0" AndAlso lStr <= "9" Then
                        lStr = .curText
                        lCnt = Len(lStr)
                        ' Removes trailing letters and digits one at a time from a copy of the
                        ' line. lCnt holds the copy's length.
                        Do
                            Select Case Right(lStr, 1)
                                Case "a" To "z", "A" To "Z", "0" To "9"
                                    ' When the run goes back to within two characters of the
                                    ' line's start, the word cannot be moved, so the hard cut is
                                    ' kept.
                                    If lCnt <= 2 Then
                                        lStr = .curText
                                        .curPos = lIdx2 - 1
                                        Exit For
                                    End If
                                    lStr = Left(lStr, lCnt - 1)
                                    lCnt -= 1
                                Case Else
                                    Exit Do
                            End Select
                        Loop
                        ' The left side equals lStartPos plus the kept source characters minus
                        ' one, so the hard cut is kept when at most one character would remain.
                        ' Example with fmtLen 10 and "hello worldwide": the cut falls at "hello
                        ' worl", stripping leaves "hello " with lCnt 6, 11-10+6-2 = 5 > 0, so
                        ' curPos = 11-10+6-1 = 6.
                        If lIdx2 - Len(.curText) + lCnt - 2 <= lStartPos Then
                            Exit For
                        End If
                        ' The next line starts at the first character of the moved word, "w" in
                        ' the example above.
                        .curPos = lIdx2 - Len(.curText) + lCnt - 1
                        .curText = lStr
                        Exit For
                    End If
                    ' The next character is not part of a word, so the line ends at the cut.
                    If .curPos < .orglen Then
                        Exit For
                    End If
                    .curPos = lIdx2
                    .endmk = -1
                    Exit For
                End If
                ' Adds the width of the character: two columns when Asc is negative, otherwise
                ' one.
                If Asc(Mid(.orgtext, lIdx2, 1)) < 0 Then
                    lBaseLen += 1
                End If
                lBaseLen += 1
                If lIdx2 <= .orglen Then
                    .curText &= Mid(.orgtext, lIdx2, 1)
                End If
                ' The last character has been consumed, so endmk makes the next call return 0.
                If lIdx2 >= .orglen Then
                    .curPos = lIdx2
                    .endmk = -1
                    Exit For
                End If
            Next
            ' Indent detection runs only in modes above 0.
            If .mode > 0 Then
                ' After a hard LF break, the next line starts a new paragraph with no indent.
                If lTmp = -1 Then
                    .firstLine = -1
                    .ident = ""
                Else
                    ' Markers are looked for only on the first line of a paragraph, or on every
                    ' line when fmtLen > 1000. Wrapped lines after the first keep the indent found
                    ' here.
                    If .firstLine = -1 OrElse .fmtLen > 1000 Then
                        .ident = ""
                        .firstLine = 0
                        lLen = Len(.curText)
                        lCnt = 0
                        lTmp = 0
                        lIdenCnt = 1
                        ' Looks at no more than gTextIdenMax leading characters.
                        If lLen > gTextIdenMax Then
                            lLen = gTextIdenMax
                        End If
                        For lIdx2 = 1 To lLen
                            ' Width of the current character: 2 when Asc is zero or negative,
                            ' otherwise 1.
                            If Asc(Mid(.curText, lIdx2, 1)) <= 0 Then
                                lIdenCnt = 2
                            Else
                                lIdenCnt = 1
                            End If
                            ' lCnt records the last position that belongs to the marker, lTmp
                            ' counts separators, and lIdenSum adds up the marker's width in
                            ' columns. An indent is made only when both lCnt and lTmp are
                            ' positive.
                            Select Case Mid(.curText, lIdx2, 1)
                                Case "(", "[", "{"
                                    lCnt = lIdx2
                                    lIdenSum += lIdenCnt
                                ' Half-width closers, "." and "," end the scan by pushing lIdx2
                                ' past lLen, and they count as a separator.
                                Case ".", ",", ")", "]", "}"
                                    lCnt = lIdx2
                                    lIdx2 = lLen + 10
                                    lTmp += 1
                                    lIdenSum += lIdenCnt
                                ' A space counts as a separator, but the scan goes on.
                                Case "　", " "
                                    lTmp += 1
                                    lCnt = lIdx2
                                    lIdenSum += lIdenCnt
                                ' Opening brackets, digits and the listed numbering characters
                                ' belong to the marker but are not separators.
                                Case "﹝", "（", "〔", "｛", "︵",
                                     "0" To "9",
                                     "０" To "９",
                                     "一", "二", "三", "四", "五", "六", "七", "八", "九", "十",
                                     "壹", "貳", "參", "肆", "伍", "陸", "柒", "捌", "玖", "拾",
                                     "甲", "乙", "丙", "丁", "戊", "己", "庚", "辛", "壬", "癸",
                                     "子", "丑", "寅", "卯", "辰", "巳", "午", "未", "申", "酉", "戌", "亥"
                                    lCnt = lIdx2
                                    lIdenSum += lIdenCnt
                                ' Full-width closers and enumeration marks end the scan right away
                                ' and count as a separator.
                                Case "、", "‧", "）", "〕", "｝", "﹞"
                                    lTmp += 1
                                    lCnt = lIdx2
                                    lIdenSum += lIdenCnt
                                    Exit For
                                Case ")", "."
                                    lTmp += 1
                                    lCnt = lIdx2
                                    lIdenSum += lIdenCnt
                                    Exit For
                                ' Any other character ends the scan. If no separator has been seen
                                ' yet, no indent is made.
                                Case Else
                                    Exit For
                            End Select
                        Next
                        ' The indent matches the marker width: one full-width space per two
                        ' columns, plus a space for an odd column. "1. Item" gives width 2 and one
                        ' full-width space; "(1) x" gives width 3, so one full-width space and one
                        ' space.
                        If lCnt > 0 And lTmp > 0 Then
                            For lIdx2 = 1 To lIdenSum - 1 Step 2
                                .ident &= "　"
                            Next
                            If lIdenSum Mod 2 = 1 Then
                                .ident &= " "
                            End If
                        End If
                    End If
                End If
            End If

            If Len(.curText) > 0 Then
                ' Removes an LF kept from the last position of the text.
                Do While Right(.curText, 1) = vbLf
                    .curText = Mid(.curText, 1, Len(.curText) - 1)
                Loop
                If .fmtLen > 1000 Then
                    '-- format 大於 1000 則提供資料起始空白與總長度
                    lLen2 = 0
                    ' Counts the leading full-width spaces. If the whole line is full-width
                    ' spaces, the count equals its length.
                    For lIdx2 = 1 To Len(.curText)
                        If Mid(.curText, lIdx2, 1) <> "　" Then
                            lLen2 = lIdx2 - 1
                            Exit For
                        End If
                        lLen2 += 1
                    Next
                    ' Indent length minus the leading full-width spaces, never below 0.
                    lLen = Len(.ident) - lLen2
                    If lLen < 0 Then
                        lLen = 0
                    End If

                    ' Puts both counts as two digits before the trimmed text. For example, two
                    ' leading full-width spaces and an indent of length 3 give "#@0201" and then
                    ' the text.
                    .curText = "#@" & Format(lLen2, "00") & Format(lLen, "00") & Trim(.curText)
                    .ident = ""
                End If
            End If
            ' -1 tells the caller that curText holds a new line.
            Return -1
        End With
    End Function

    ''' <summary>
    ''' Hands out memo slot numbers in turn. Starting from gMemoIdx's default, calls return 6, 7,
    ''' ... 50 and then start again at 6.
    ''' </summary>
    Public Shared Function getMemoIdx() As Integer
        If gMemoIdx <= 0 OrElse gMemoIdx >= 50 Then
            gMemoIdx = 5
        End If
        gMemoIdx += 1
        Return gMemoIdx
    End Function

    ''' <summary>
    ''' Cursor and buffer for one memo slot, used for reading by memoStart and memoTextStart and for
    ''' writing by memoWriteStart.
    ''' </summary>
    Public Class memoCls
        Public orgText As String = ""
        ''' <summary>
        ''' While reading, the 1-based position of the next character to scan. While writing, it
        ''' grows by the length of each formatted segment.
        ''' </summary>
        Public curPos As Integer = 1
        ''' <summary>
        ''' Added to curPos when memoGetMark checks for the end.
        ''' </summary>
        Public totPos As Integer = 0
        ''' <summary>
        ''' Base that memoWrite adds to the segment length to decide on padding; memoWriteStart sets
        ''' it to 1.
        ''' </summary>
        Public baseLen As Integer
        ''' <summary>
        ''' End bound for reading: memoGetMark returns "END" once curPos + totPos reaches it.
        ''' </summary>
        Public totLen As Integer
        Public fldid As String
        Public dataRow As DataRow
        Public chicnt As Integer = 0
        ''' <summary>
        ''' Set to -1 when the text starts with "@" after any "#@" header.
        ''' </summary>
        Public chiMark As Integer
        ''' <summary>
        ''' Type code from comDB.getDataType. Codes 20 to 29 are kept in the field as UTF-16 bytes,
        ''' not as a string.
        ''' </summary>
        Public dataType As Integer = 0
    End Class

    Public Shared gMemoIdx As Integer
    ''' <summary>
    ''' Slots 0 to 50; getMemoIdx hands out numbers 6 to 50.
    ''' </summary>
    Public Shared gMemoObj(50) As memoCls

    ''' <summary>
    ''' Sets up a reader over a plain string instead of a DataRow field; lText itself is not
    ''' changed. totLen keeps the length from before null characters are removed, unless an "@"
    ''' prefix resets it.
    ''' </summary>
    Public Shared Sub memoTextStart(ByVal lIdx As Integer, ByRef lText As String)
        gMemoObj(lIdx) = New memoCls
        With gMemoObj(lIdx)
            .curPos = 1
            .totLen = Len(lText)
            .orgText = lText
            If InStr(.orgText, vbNullChar) > 0 Then
                .orgText = Replace(.orgText, vbNullChar, "")
            End If

            If Len(.orgText) > 0 Then
                ' A text that starts with "#@" has its first 11 characters skipped, so reading
                ' begins at character 12.
                If Mid(.orgText, 1, 2) = "#@" Then
                    .curPos = 12
                End If
                ' Skips the "@" prefix that memoWriteStart writes.
                If Mid(.orgText, .curPos, 1) = "@" Then
                    .curPos += 1
                    .chiMark = -1
                    .totLen = Len(.orgText)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sets up a reader over lDataRow(lFldid). A DBNull value leaves orgText empty and totLen 0, so
    ''' the first memoGetMark returns "END" because 1 + 0 &gt;= 0.
    ''' </summary>
    Public Shared Sub memoStart(ByVal lIdx As Integer, ByRef lDataRow As DataRow, ByVal lFldid As String)
        If lIdx > gMemoObj.Length Then
            ReDim Preserve gMemoObj(lIdx)
        End If
        gMemoObj(lIdx) = New memoCls
        With gMemoObj(lIdx)
            .dataRow = lDataRow
            .fldid = lFldid
            If IsDBNull(.dataRow(.fldid)) Then
                .totLen = 0
            Else
                ' Late-bound Length, which works for a string or a byte array value.
                .totLen = .dataRow(.fldid).length()

            End If
            .dataType = comDB.getDataType(lDataRow(lFldid).GetType)
            If Not IsDBNull(.dataRow(.fldid)) Then
                Select Case .dataType
                    Case 20 To 29
                        ' Values whose type code is 20 to 29 are byte arrays, decoded here as
                        ' UTF-16.
                        .orgText = System.Text.Encoding.Unicode.GetString(.dataRow(.fldid))
                    Case Else
                        .orgText = .dataRow(.fldid)
                End Select
            End If

            If InStr(.orgText, vbNullChar) > 0 Then
                .orgText = Replace(.orgText, vbNullChar, "")
            End If
            ' Two fixed character sequences are replaced before parsing starts.
            .orgText = .orgText.Replace("鯖(?)", "鯖(鰺)").Replace("臘(?)?", "臘(鱲)鰺")
            If Mid(.orgText, 1, 2) = "#@" Then
                .curPos = 12
            End If
            If Mid(.orgText, .curPos, 1) = "@" Then
                .curPos += 1
                .chiMark = -1
                .totLen = Len(.orgText)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns the next segment's mark in upper case and puts its data in lStr. A segment is one of
    ''' Chr(123) to Chr(126), a digit for the mark length, a digit for the number of length digits,
    ''' the mark, the data length, then the data. For "{12O03abc" the mark is "O", the length is
    ''' read from "03", and the data is "abc".
    ''' </summary>
    Public Shared Function memoGetMark(ByRef lIdx As Integer, ByRef lStr As String) As String
        On Error GoTo exitSub
        With gMemoObj(lIdx)
            Dim lCnt, lLen, lMarkLen, lIdenLen As Integer
            Dim lMark As String = ""
            Dim lStr2 As String
            lLen = Len(.orgText)
            ' Once the cursor reaches totLen, the buffer is cleared and "END" is returned.
            If .curPos + .totPos >= .totLen Then
                .orgText = ""
                Return "END"
            End If
            ' Moves forward to a marker character whose next character is not "0". The search
            ' stops when fewer than seven characters are left.
            Do
                If .curPos + 6 > lLen Then
                    Exit Do
                End If
                Select Case .orgText(.curPos - 1)
                    Case Chr(123), Chr(124), Chr(125), Chr(126)
                        If .orgText(.curPos) = "0"c Then
                            .curPos += 1
                        Else
                            Exit Do
                        End If
                    Case Else
                        .curPos += 1
                End Select
            Loop
            ' A header is parsed only when at least three characters follow the marker.
            If Len(.orgText) >= .curPos + 3 Then
                lMarkLen = Val(Mid(.orgText, .curPos + 1, 1)) '-- 判斷本機資料段落集的資料長度
                lIdenLen = Val(Mid(.orgText, .curPos + 2, 1)) '-- 存放資料内容有那些內縮的長度
                lStr2 = UCase(Mid(.orgText, .curPos + 3, lMarkLen)) '-- 取得段落ID
                lMark = lStr2
                lLen = Val(Mid(.orgText, .curPos + lMarkLen + 3, lIdenLen))
                lStr = RTrim(Mid(.orgText, .curPos + lMarkLen + lIdenLen + 3, lLen))
                ' When the data has LF but no CR, LF and common.sRtnMark both end up as
                ' common.sRtnMark.
                If InStr(lStr, vbLf) > 0 And InStr(lStr, vbCr) = 0 Then
                    lStr = Replace(lStr, common.sRtnMark, vbLf)
                    lStr = Replace(lStr, vbLf, common.sRtnMark)
                End If
                .chicnt += lCnt
                ' Moves to the character after the data. In the "{12O03abc" example this is
                ' 3+1+2+3 = 9 positions.
                .curPos += 3 + lMarkLen + lIdenLen + lLen + lCnt
            End If
            ' A mark of "END", or no parsed mark at all, ends the stream, so the next call returns
            ' "END".
            If lStr2 = "END" OrElse lStr2 = "" Then
                .orgText = ""
            End If
            Return lMark
        End With
' Any failing statement is skipped and execution goes on with the next one, so the result may be
' "" and the memo then ends.
exitSub:
        Resume Next
    End Function

    ''' <summary>
    ''' With lWriteMk 0, an empty value writes no segment.
    ''' </summary>
    Public Shared Sub memoWrite(ByVal lIdx As Integer, ByVal lMark As String, ByVal lStr As String)
        memoWrite(lIdx, lMark, lStr, 0)
    End Sub

    ''' <summary>
    ''' Adds one formatted segment to the write buffer. Calling it with an empty mark and an empty
    ''' value instead stores the whole buffer back into the DataRow field.
    ''' </summary>
    Public Shared Sub memoWrite(ByVal lIdx As Integer, ByVal lMark As String, ByVal lStr As String, ByVal lWriteMk As Integer)
        Dim lStr2 As String
        Dim lPos As Integer
        With gMemoObj(lIdx)
            ' Flush: the buffer goes back to the field, as UTF-16 bytes for type codes 20 to 29.
            If Len(lStr) = 0 And Len(lMark) = 0 Then
                Select Case .dataType
                    Case 20 To 29
                        .dataRow(.fldid) = System.Text.Encoding.Unicode.GetBytes(.orgText)
                    Case Else
                        .dataRow(.fldid) = .orgText
                End Select
                Return
            End If
            ' An empty value is skipped unless lWriteMk is not zero.
            If Len(lStr) = 0 And lWriteMk = 0 Then
                Exit Sub
            End If

            lStr2 = ""
            lPos = 0
            ' With a blank mark nothing is formatted, but the padding check below still runs and
            ' adds one space, because 0 + baseLen 1 is odd.
            If Len(Trim(lMark)) > 0 Then
                lStr2 = common.setStrFormat(lMark, lStr)
                lPos = Len(lStr2)
            End If

            .curPos += lPos
            .orgText &= lStr2
            ' Pads when the segment length plus baseLen is odd. With baseLen 1, an 8-character
            ' segment gives 9, so one space is added, while a 7-character segment gets none.
            ' curPos does not count the pad.
            If (Len(lStr2) + .baseLen) Mod 2 = 1 Then
                .orgText &= " "
            End If
        End With

    End Sub

    ''' <summary>
    ''' Must run before memoWrite on the same slot. It empties the field and starts the buffer with
    ''' the "@" prefix that the readers skip.
    ''' </summary>
    Public Shared Sub memoWriteStart(ByVal lIdx As Integer, ByRef lDataRow As DataRow, ByVal lFldid As String)
        ' Any step that fails is skipped, and the setup goes on.
        On Error Resume Next
        If lIdx > gMemoObj.Length Then
            ReDim Preserve gMemoObj(lIdx)
        End If
        gMemoObj(lIdx) = New memoCls
        With gMemoObj(lIdx)
            .dataRow = lDataRow
            .fldid = lFldid
            .curPos = 0
            .totPos = 0
            .orgText = ""
            .dataRow(.fldid) = ""
            .dataType = comDB.getDataType(lDataRow(lFldid).GetType)
            Select Case .dataType
                Case 20 To 29
                Case Else
                    .dataRow(.fldid) = ""
            End Select
            .baseLen = 1
            .orgText = "@"
        End With
    End Sub

    ''' <summary>
    ''' Number of stc06 rows loaded into sOper. 0 means genComputeTerm has not loaded them yet.
    ''' </summary>
    Public Shared sTermCount As Integer = 0

    ''' <summary>
    ''' One stc06 term definition. Steps 1..termCnt each hold an operator, a processing code, an
    ''' operand and a right mark. The arrays reach index 15, so no more than 15 steps fit.
    ''' </summary>
    Public Class TypeComputeTerm

        Public termNo As Integer
        Public termCnt As Integer
        Public showmk As Integer
        Public preOper(15) As String
        Public procMk(15) As Integer
        Public procOpor(15) As Integer
        Public rightMk(15) As String
    End Class

    ''' <summary>
    ''' Index 0 is an empty definition used when no term matches. Indexes 1..sTermCount follow
    ''' termno order.
    ''' </summary>
    Public Shared sOper() As TypeComputeTerm
    ''' <summary>
    ''' Highest tokenizer slot allotted so far. sFrmStr, sFrmPos, sFrmChi and sFrmLen are parallel
    ''' arrays, one entry per slot.
    ''' </summary>
    Public Shared sFrmMax As Integer = 0
    Public Shared sFrmStr() As String
    Public Shared sFrmPos() As Integer
    Public Shared sFrmChi() As Integer
    Public Shared sFrmLen() As Integer

    ''' <summary>
    ''' Reads a marked segment from tokenizer slot lIdx in the same layout as memoGetMark, using a
    ''' 0-based position. For "{12O03abc" at position 0 it returns "O", sets lStr to "abc" and moves
    ''' to 9, so the next call returns "END".
    ''' </summary>
    Public Shared Function getDeFormatField(ByVal lIdx As Integer, ByRef lStr As String) As String
        Dim lMark As String
        Dim lLen As Integer
        Dim lIdenLen As Integer
        Dim lCnt As Integer
        Dim lChiCnt As Integer

        ' Returns "END" when the position has reached the length or the string is empty.
        If sFrmLen(lIdx) <= (sFrmPos(lIdx) - sFrmChi(lIdx)) OrElse sFrmLen(lIdx) = 0 Then
            Return "END"
        End If
        ' Skips ahead to a marker character from Chr(123) to Chr(126) whose next character has a
        ' non-zero Val. A non-digit also gives Val 0, so it is skipped too.
        Do While sFrmPos(lIdx) + 6 <= Len(sFrmStr(lIdx))
            Select Case Mid(sFrmStr(lIdx), sFrmPos(lIdx) + 1, 1)
                Case Chr(123), Chr(124), Chr(125), Chr(126)
                    If Val(Mid(sFrmStr(lIdx), sFrmPos(lIdx) + 2, 1)) = 0 Then
                        sFrmPos(lIdx) += 1
                    Else
                        Exit Do
                    End If
                Case Else
                    sFrmPos(lIdx) += 1
            End Select
        Loop
        lLen = Val(Mid(sFrmStr(lIdx), sFrmPos(lIdx) + 2, 1)) '-- 判斷本機資料段落集的資料長度
        lIdenLen = Val(Mid(sFrmStr(lIdx), sFrmPos(lIdx) + 3, 1)) '-- 存放資料内容有那些內縮的長度
        lMark = Mid(sFrmStr(lIdx), sFrmPos(lIdx) + 4, Format(lLen, ""))
        lCnt = Val(Mid(sFrmStr(lIdx), sFrmPos(lIdx) + lLen + 4, Format(lIdenLen, "")))
        lStr = RTrim(Mid(sFrmStr(lIdx), sFrmPos(lIdx) + lLen + lIdenLen + 4, Format(lCnt, "")))
        If InStr(lStr, vbLf) > 0 And InStr(lStr, vbCr) = 0 Then
            lStr = Replace(lStr, common.sRtnMark, vbLf)
            lStr = Replace(lStr, vbLf, common.sRtnMark)
        End If
        sFrmChi(lIdx) += lChiCnt
        ' Leaves the position just before the character that follows the data.
        sFrmPos(lIdx) += 3 + lLen + lIdenLen + lCnt + lChiCnt
        Return lMark
    End Function

    Public Shared Function getRight(ByVal lText As String, ByVal lLen As Integer) As String
        Return Right(lText, lLen)
    End Function

    ''' <summary>
    ''' Loads a string into tokenizer slot lIdx and rewinds it to position 0. Later tokenizer calls
    ''' with the same lIdx read from it.
    ''' </summary>
    Public Shared Sub getTermStart(ByVal lIdx As Integer, ByVal lStr As String)
        ' Grows all four parallel arrays together to upper bound lIdx when the slot is new or none
        ' exist yet.
        If lIdx > sFrmMax OrElse sFrmMax = 0 Then
            sFrmMax = lIdx
            ReDim Preserve sFrmStr(lIdx)
            ReDim Preserve sFrmPos(lIdx)
            ReDim Preserve sFrmLen(lIdx)
            ReDim Preserve sFrmChi(lIdx)
        End If
        ' RTrim keeps trailing spaces out of the length, so the end test works on the last real
        ' character.
        sFrmStr(lIdx) = RTrim(lStr)
        sFrmPos(lIdx) = 0
        sFrmLen(lIdx) = Len(sFrmStr(lIdx))
        sFrmChi(lIdx) = 0
    End Sub

    ''' <summary>
    ''' Returns the next formula token. "S", "F", "P" or "N" come back with their number in lTerm.
    ''' "M" comes back with the term number in lTerm and the numeric operand in lVal. An operator
    ''' comes back as itself. Any error is reported through common.sysStdMsg and skipped.
    ''' </summary>
    Public Shared Function getTermFormula(ByVal lIdx As Integer, ByRef lTerm As Double, ByRef lVal As Double) As String
        On Error GoTo exitSub
        Dim lStr As String

        If sFrmLen(lIdx) <= sFrmPos(lIdx) OrElse sFrmLen(lIdx) = 0 Then
            Return "END"
        End If
        lTerm = 0
        lVal = 0

        Dim lModeTmp As Integer = 0
        Dim lMinusMk As Integer = 0
        Do While sFrmPos(lIdx) <= sFrmLen(lIdx)
            sFrmPos(lIdx) += 1
            lStr = UCase(Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1))
            Select Case lStr
                Case " "
                ' Reads the digits after the letter into lTerm and steps back onto the first
                ' non-digit.
                Case "M", "S", "F", "P", "N" '-- M0000
                    lTerm = 0
                    Do While sFrmPos(lIdx) <= sFrmLen(lIdx)
                        sFrmPos(lIdx) += 1
                        Select Case Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1)
                            Case "0" To "9"
                                lTerm = lTerm * 10 + Val(Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1))
                            Case Else
                                sFrmPos(lIdx) -= 1
                                Exit Do
                        End Select
                    Loop
                    ' After "M" the scan goes on so that the following "O" operand is read in the
                    ' same call. The other letters return at once.
                    Select Case lStr
                        Case "S", "F", "P", "N"
                            Exit Do
                    End Select
                ' Reads a signed number that may have a decimal point and commas. lModeTmp becomes
                ' a power of ten for each digit after the point.
                Case "O" '-- 找到數針
                    lVal = 0
                    lMinusMk = 0
                    lModeTmp = 0
                    Dim lCnt As Integer = 0
                    Do While sFrmPos(lIdx) <= sFrmLen(lIdx)
                        sFrmPos(lIdx) += 1
                        Select Case Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1)
                            Case "0" To "9"
                                lCnt = 1
                                lVal = lVal * 10 + Val(Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1))
                                If lModeTmp > 0 Then
                                    lModeTmp *= 10
                                End If
                            Case "-"
                                ' A "-" after digits, after a point or after a first minus ends
                                ' the number, and the scan steps back so that it is read as an
                                ' operator.
                                If lCnt > 0 OrElse lMinusMk = 1 OrElse lModeTmp = 1 Then
                                    If lMinusMk = 1 Then
                                        lVal *= -1
                                    End If
                                    sFrmPos(lIdx) -= 1
                                    Exit Do
                                Else
                                    lMinusMk = 1
                                End If
                            Case "."
                                lModeTmp = 1
                            ' Commas inside the number are ignored.
                            Case ","
                            Case Else
                                If lMinusMk > 0 Then
                                    lVal *= -1
                                End If
                                sFrmPos(lIdx) -= 1
                                Exit Do
                        End Select
                    Loop
                    lStr = "M"
                    If lModeTmp > 0 Then
                        ' Example "M12O-12.5": lTerm 12, the digits give 125, the sign makes it
                        ' -125, and lModeTmp 10 gives -12.5.
                        lVal = Int(lVal) / lModeTmp
                    End If
                    Exit Do
                ' An operator ends the token and is returned as lStr.
                Case "(", "+", "-", "*", "/", ",", ")", "\", "%", "!"
                    Exit Do
            End Select
        Loop
        Return lStr
exitSub:
        common.sysStdMsg("E000", Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' Tokenizer for termParse. It returns "", "F", "I", "C", "P", "N" or "END". The number goes in
    ''' lVal, the first operator before the token goes in lPreOper, closing parentheses after a
    ''' number go in lRightMk, and an "M" code goes in lTerm.
    ''' </summary>
    Public Shared Function getTermField(ByVal lIdx As Integer, ByRef lPreOper As String, ByRef lVal As Double,
                                        ByRef lRightMk As String, ByRef lMode As Integer,
                                        ByRef lTerm As Integer) As String
        Dim lStr As String
        Dim lVal2 As Double

        '-- 取得公式中的欄位,如果找到 (或), +, -, * , / , , , 右小括號 則回傳欄位
        '-- 找到 M999 表示 Term
        If sFrmLen(lIdx) <= sFrmPos(lIdx) OrElse sFrmLen(lIdx) = 0 Then
            Return "END"
        End If
        lStr = ""
        lPreOper = ""
        lVal = 0
        lRightMk = ""
        lTerm = 0
        Do While sFrmPos(lIdx) <= sFrmLen(lIdx)
            sFrmPos(lIdx) += 1
            Dim lDec As Integer
            Dim lMinusMk As Integer
            Select Case UCase(Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1))
                Case " "
                ' Reads a number literal with an optional decimal point, then collects any ")"
                ' after it. The function returns straight from this branch.
                Case "0" To "9"
                    lDec = 0
                    lVal2 = Val(Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1))
                    Do While sFrmPos(lIdx) <= sFrmLen(lIdx)
                        sFrmPos(lIdx) += 1
                        Select Case Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1)
                            Case "0" To "9"
                                lVal2 = lVal2 * 10 + Val(Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1))
                                If lDec > 0 Then
                                    lDec = lDec * 10
                                End If
                            Case "."
                                lDec = 1
                            Case Else
                                sFrmPos(lIdx) -= 1
                                ' Spaces are skipped and each ")" is added to lRightMk. The first
                                ' other character ends the loop and is stepped back onto, so the
                                ' next call reads it.
                                Do While sFrmPos(lIdx) <= sFrmLen(lIdx)
                                    sFrmPos(lIdx) += 1
                                    Select Case Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1)
                                        Case " "
                                        Case ")"
                                            lRightMk &= Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1)
                                        Case Else
                                            Exit Do
                                    End Select
                                Loop
                                If lDec > 0 Then
                                    ' lDec is a power of ten for each digit after the point: "2.5"
                                    ' gives 25 / 10.
                                    lVal = Int(lVal2) / lDec
                                Else
                                    lVal = lVal2
                                End If
                                sFrmPos(lIdx) -= 1
                                getTermField = lStr
                                Exit Function
                        End Select
                    Loop
                ' Reads the digits after "M" into lTerm, and scanning goes on.
                Case "M" '-- M0000
                    lVal2 = 0
                    Do While sFrmPos(lIdx) <= sFrmLen(lIdx)
                        sFrmPos(lIdx) += 1
                        Select Case Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1)
                            Case "0" To "9"
                                lVal2 = lVal2 * 10 + Val(Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1))
                            Case Else
                                sFrmPos(lIdx) -= 1
                                lTerm = lVal2
                                Exit Do
                        End Select
                    Loop
                ' Reads the digits after "P" or "N" into both lTerm and lVal and ends the token.
                ' The step-back at the end of the function restores the character that stopped the
                ' digits.
                Case "P", "N"
                    lVal2 = 0
                    lStr = UCase(Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1))
                    Do While sFrmPos(lIdx) <= sFrmLen(lIdx)
                        sFrmPos(lIdx) += 1
                        Select Case Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1)
                            Case "0" To "9"
                                lVal2 = lVal2 * 10 + Val(Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1))
                            Case Else
                                lTerm = lVal2
                                Exit Do
                        End Select
                    Loop
                    lVal = lVal2
                    Exit Do
                ' Reads a signed integer into lVal. A minus counts only right after "O"; any later
                ' minus ends the number.
                Case "O" '-- 找到數針
                    lVal2 = 0
                    lMinusMk = 0
                    lDec = sFrmPos(lIdx) + 1
                    Do While sFrmPos(lIdx) <= sFrmLen(lIdx)
                        sFrmPos(lIdx) += 1
                        Select Case Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1)
                            Case "0" To "9"
                                lVal2 = lVal2 * 10 + Val(Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1))
                            Case "-"
                                If lMinusMk = 0 And lDec = sFrmPos(lIdx) Then
                                    lVal2 *= -1
                                    lMinusMk = -1
                                Else
                                    lVal = If(lMinusMk = -1, -lVal2, lVal2)
                                    Exit Do
                                End If
                            Case Else
                                lVal = If(lMinusMk = -1, -lVal2, lVal2)
                                Exit Do
                        End Select
                    Loop
                ' "I", "C" and "S"/"F" each set lStr. A second such letter ends the token and is
                ' stepped back onto, so the next call starts with it.
                Case "I" '-- 取小數
                    If Len(Trim(lStr)) > 0 Then
                        Exit Do
                    End If
                    lStr = "I"
                Case "C" '-- 取MATH整數
                    If Len(Trim(lStr)) > 0 Then
                        Exit Do
                    End If
                    lStr = "C"
                Case "S", "F"
                    If Len(Trim(lStr)) > 0 Then
                        Exit Do
                    End If
                    lStr = "F"
                ' Keeps only the first operator. A second one ends the token and is read again by
                ' the next call.
                Case "(", "+", "-", "*", "/", ",", "\", "%", "!"
                    If Len(Trim(lPreOper)) > 0 Then
                        Exit Do
                    End If
                    lPreOper = Mid(sFrmStr(lIdx), sFrmPos(lIdx), 1)
            End Select
        Loop
        ' Steps back onto the character that ended the scan.
        sFrmPos(lIdx) -= 1
        Return lStr
    End Function


    '-- 轉換 Term , 主要考慮 自動補空白問題 , 例如 (出世日期 + 40D) 要轉成 (#@0409 + M040 + O 000D)
    Public Shared Function termParse(ByVal lIdx As Integer, ByVal lFldTerm As String, ByRef lOptTerm() As String, ByRef lTermCnt As Integer, ByRef lBasDate As String,
                                     ByVal lSouIdx As Integer, ByVal lSouIdx2 As Integer) As String
        ' The DataGridView is used only as a container of rows and cells, which
        ' comGrid.setGridDeFormat fills from lFldTerm.
        Dim lGrid As DataGridView = New DataGridView()

        With lGrid
            .AllowUserToAddRows = False
            comGrid.setGridDeFormat(99, lGrid, lFldTerm)
            ' Makes sure there is one row and lSouIdx2 columns. A blank formula cell in the first
            ' row defaults to "1".
            If .RowCount <= 0 Then
                .RowCount = 1
            End If
            If .ColumnCount < lSouIdx2 Then
                .ColumnCount = lSouIdx2
            End If
            If Len(Trim(.Rows(0).Cells(lSouIdx2 - 1).Value)) = 0 Then
                lGrid.Rows(0).Cells(lSouIdx2 - 1).Value = "1"
            End If
        End With
        lTermCnt = lGrid.RowCount
        Return termParse(lGrid, lOptTerm, lTermCnt, lBasDate, lSouIdx, lSouIdx2)
    End Function
    ''' <summary>
    ''' Turns each grid row into a formula string in lOptTerm, returns the last row's string, and
    ''' gathers the step tokens it used in lBasDate. Pass one tokenizes the formula cell, wraps it
    ''' in the steps of the row's stc06 term, and folds the step operands into embedded
    ''' M2O/M5O/M6O/M20 codes. Pass two moves each code token past the operators that follow it,
    ''' drops repeats and drops tokens with no operand after them. Example: row "S1" with one step
    ''' of code 2 and operand 3 ends as "(M2O3S1)".
    ''' </summary>
    Public Shared Function termParse(ByRef lGrid As DataGridView, ByRef lOptTerm() As String,
                                     ByVal lTermCnt As Integer, ByRef lBasDate As String, ByVal lSouIdx As Integer, ByVal lSouIdx2 As Integer) As String
        Dim lIdx, lIdx2, lCnt, lLen As Integer
        Dim lIdx3 As Integer
        Dim lIdx4 As Integer
        Dim lBoolMk As Integer
        Dim lStr, lStr2, lStr3, lStr4 As String
        Dim lVal As Integer
        Dim lVal2, lVal3 As Double
        Dim lTerm As Integer
        Dim lPreOper As String
        Dim lRightMk As String
        Dim lMode As Integer
        Dim lTermBasMk As Integer = 0
        lBasDate = ""
        Dim lTerm2 As String = ""
        Dim lTerm3 As String = ""
        Dim lTerm4() As String
        ' Both arrays get RowCount + 1 entries, indexed by row.
        lTermCnt = lGrid.RowCount
        ReDim lTerm4(lGrid.RowCount)
        ReDim lOptTerm(lGrid.RowCount)
        ' The term-number column defaults to the first column.
        If lSouIdx <= 0 Then
            lSouIdx = 1
        End If
        Dim lIdx5 As Integer = 0
        Dim lSeq As Integer
        For lIdx = 0 To lTermCnt - 1
            ' The first call loads every stc06 definition. An unknown or zero term number maps to
            ' the empty definition at index 0.
            lSeq = genComputeTerm(lGrid.Rows(lIdx5).Cells(lSouIdx - 1).Value)
            With sOper(lSeq)
                lStr = Trim(lGrid.Rows(lIdx5).Cells(lSouIdx2 - 1).Value)
                ' A blank formula cell stands for the row's own 1-based number, which is then
                ' tokenized as a field reference.
                If Len(lStr) = 0 Then
                    lStr = Format(lIdx5 + 1, "")
                End If
                ' A cell that starts with "@" is taken as a finished formula, and its steps are
                ' not applied.
                If Mid(lStr, 1, 1) = "@" Then
                    lTerm2 = Mid(lStr, 2)
                Else
                    ' Uses tokenizer slot 2, so any other use of slot 2 is replaced.
                    getTermStart(2, lStr)
                    Do
                        lStr3 = UCase(getTermField(2, lPreOper, lVal2, lRightMk, lMode, lTerm))
                        Select Case lStr3
                            Case "END"
                                Exit Do
                            ' A bare number and "S"/"F" numbers both become field references.
                            ' Example: "1+2" gives "S1+S2".
                            Case "S", "F", " ", ""
                                If (lVal2 > 0) Then
                                    lTerm4(lIdx5) &= Format(lPreOper, "") & "S" & Format(lVal2, "0") & Format(lRightMk, "")
                                Else
                                    lTerm4(lIdx5) &= Format(lPreOper, "") & Format(lRightMk, "")
                                End If
                            Case "I"
                                If (lVal2 > 0) And lVal2 <= lIdx5 Then
                                    lTerm4(lIdx5) &= Format(lPreOper, "") & "(" & lTerm4(lVal2 - 1) & ")M2O0" & Format(lRightMk, "")
                                End If
                            ' "C" writes its value after "M10O", as an integer when the value is
                            ' whole and otherwise with up to 11 decimals.
                            Case "C"
                                If lVal2 = Int(lVal2) Then
                                    lTerm4(lIdx5) &= Format(lPreOper, "") & "M10O" & Format(lVal2, "") & Format(lRightMk, "")
                                Else
                                    lTerm4(lIdx5) &= Format(lPreOper, "") & "M10O" & Format(lVal2, "0.###########") & Format(lRightMk, "") '-- 數學整數
                                End If
                            Case "P", "N"
                                lTerm4(lIdx5) &= Format(lPreOper, "") & lStr3 & Format(lVal2, "0") & Format(lRightMk, "")
                        End Select
                    Loop
                    lLen = Len(lTerm4(lIdx5))
                    lTerm2 = ""
                    ' Wraps the row expression once for each step of its term definition.
                    If .termCnt <> 0 Then
                        For lIdx2 = 1 To .termCnt
                            lVal = .procMk(lIdx2)
                            Select Case lVal
                                ' Code 0 adds only the step's operator and right mark.
                                Case 0 '-- +
                                    lTerm2 &= Format(.preOper(lIdx2), "") & Format(.rightMk(lIdx2), "")
                                    Continue For
                                ' Code 10 adds the step as a token of its own in place and does
                                ' not wrap the expression.
                                Case 10
                                    lTerm2 &= Format(.preOper(lIdx2), "") & "M" & Format(.procMk(lIdx2), "00") & "O" & Format(.procOpor(lIdx2), "0") & Format(.rightMk(lIdx2), "")
                                    Continue For
                            End Select
                            ' Code 4 sets lTermBasMk, which makes pass two add every emitted token
                            ' to lBasDate even when it is already there.
                            If .procMk(lIdx2) = 4 Then
                                lTermBasMk = -1
                            End If
                            ' The step token goes before the wrapped expression, and pass two
                            ' moves it to its operand.
                            lTerm2 &= "M" & Format(.procMk(lIdx2), "0") & "O" & Format(.procOpor(lIdx2), "0")

                            lStr = lTerm4(lIdx5)
                            Select Case lVal
                                ' For codes 2, 5, 6 and 20, each embedded M2O, M5O, M6O or M20
                                ' token in the row expression is rewritten with the step operand.
                                ' All other characters are copied unchanged.
                                Case 2, 5, 6, 20
                                    lStr = ""
                                    lLen = Len(lTerm4(lIdx5))
                                    For lIdx3 = 1 To lLen
                                        lStr2 = Mid(lTerm4(lIdx5) & "   ", lIdx3, 3)
                                        Select Case lStr2
                                            ' "M20" is followed by "O", so the index moves one
                                            ' place to read digits after the four-character token.
                                            Case "M2O", "M5O", "M6O", "M20"
                                                If Mid(lStr2, 3, 1) <> "O" Then
                                                    lStr2 = Mid(lTerm4(lIdx5), lIdx3, 3)
                                                    lIdx3 += 1
                                                Else
                                                    lStr2 = Mid(lTerm4(lIdx5), lIdx3, 3)
                                                End If
                                                lVal2 = 0
                                                lVal3 = 1
                                                lBoolMk = 0
                                                For lIdx4 = (lIdx3 + 3) To lLen
                                                    lStr3 = Mid(lTerm4(lIdx5), lIdx4, 1)
                                                    Select Case lStr3
                                                        Case "0" To "9"
                                                            lVal2 = lVal2 * 10 + Val(Mid(lTerm4(lIdx5), lIdx4, 1))
                                                        Case "-"
                                                            ' A minus counts only as the first character of the
                                                            ' value. Any other non-digit ends the value, and the
                                                            ' loop carries on from that character.
                                                            If lVal3 = 1 And lIdx4 = (lIdx3 + 3) Then
                                                                lVal3 = -1
                                                            Else
                                                                lIdx3 = lIdx4 - 1
                                                                lBoolMk = -1
                                                                Exit For
                                                            End If
                                                        Case Else
                                                            lIdx3 = lIdx4 - 1
                                                            lBoolMk = -1
                                                            Exit For
                                                    End Select
                                                Next
                                                If lBoolMk = 0 Then
                                                    lIdx3 = lLen
                                                End If
                                                lVal2 = lVal2 * lVal3
                                                ' How the old value v is combined with the step
                                                ' operand c depends on the step code.
                                                Select Case .procMk(lIdx2) ' 改為複查
                                                    Case 3
                                                    Case 4
                                                    ' Code 2 makes every token M2O: M2O gives v+c, M5O
                                                    ' and M6O give v*10+c, and M20 gives c plus or minus
                                                    ' 1000. Example: step operand 3 turns "M2O5" into
                                                    ' "M2O8".
                                                    Case 2
                                                        Select Case lStr2
                                                            Case "M2O"
                                                                lVal2 += .procOpor(lIdx2)
                                                                lStr &= lStr2 & Format(lVal2, "")
                                                            Case "M5O"
                                                                lVal2 = lVal2 * 10 + .procOpor(lIdx2)
                                                                lStr &= "M2O" & Format(lVal2, "")
                                                            Case "M6O"
                                                                lVal2 = lVal2 * 10 + .procOpor(lIdx2)
                                                                lStr &= "M2O" & Format(lVal2, "")
                                                            Case "M20"
                                                                If .procOpor(lIdx2) >= 0 Then
                                                                    lVal2 = .procOpor(lIdx2) + 1000
                                                                Else
                                                                    lVal2 = .procOpor(lIdx2) - 1000
                                                                End If
                                                                lStr &= "M2O" & Format(lVal2, "")
                                                        End Select
                                                    ' Code 5 adds c*10 to M2O values and c to M5O and
                                                    ' M6O values, and turns M20 into M5O with c plus or
                                                    ' minus 1000.
                                                    Case 5
                                                        Select Case lStr2
                                                            Case "M2O"
                                                                lVal2 += .procOpor(lIdx2) * 10
                                                                lStr &= lStr2 & Format(lVal2, "")
                                                            Case "M5O"
                                                                lVal2 += .procOpor(lIdx2)
                                                                lStr &= "M5O" & Format(lVal2, "")
                                                            Case "M6O"
                                                                lVal2 += .procOpor(lIdx2)
                                                                lStr &= "M6O" & Format(lVal2, "")
                                                            Case "M20"
                                                                If .procOpor(lIdx2) >= 0 Then
                                                                    lVal2 = .procOpor(lIdx2) + 1000
                                                                Else
                                                                    lVal2 = .procOpor(lIdx2) - 1000
                                                                End If
                                                                lStr &= "M5O" & Format(lVal2, "")
                                                        End Select
                                                    ' Same as code 5, except that M20 becomes M6O.
                                                    Case 6
                                                        Select Case lStr2
                                                            Case "M2O"
                                                                lVal2 += .procOpor(lIdx2) * 10
                                                                lStr &= lStr2 & Format(lVal2, "")
                                                            Case "M5O"
                                                                lVal2 += .procOpor(lIdx2)
                                                                lStr &= "M5O" & Format(lVal2, "")
                                                            Case "M6O"
                                                                lVal2 += .procOpor(lIdx2)
                                                                lStr &= "M6O" & Format(lVal2, "")
                                                            Case "M20"
                                                                If .procOpor(lIdx2) >= 0 Then
                                                                    lVal2 = .procOpor(lIdx2) + 1000
                                                                Else
                                                                    lVal2 = .procOpor(lIdx2) - 1000
                                                                End If
                                                                lStr &= "M6O" & Format(lVal2, "")
                                                        End Select
                                                    ' Code 20 keeps the token kind and sets the value to
                                                    ' (|v| + |c| + 1000) with the sign of v, or with the
                                                    ' sign of c when v is 0. Example: v -5 and c 3 give
                                                    ' -1008. M20 tokens keep their value.
                                                    Case 20
                                                        Select Case lStr2
                                                            Case "M2O", "M5O", "M6O"
                                                                lVal3 = 1
                                                                If lVal2 < 0 OrElse (lVal2 = 0 AndAlso .procOpor(lIdx2) < 0) Then
                                                                    lVal3 = -1
                                                                End If
                                                                lVal2 = (Math.Abs(lVal2) + Math.Abs(.procOpor(lIdx2)) + 1000) * lVal3
                                                        End Select
                                                        Select Case lStr2
                                                            Case "M2O"
                                                                lStr &= lStr2 & Format(lVal2, "")
                                                            Case "M5O"
                                                                lStr &= "M5O" & Format(lVal2, "")
                                                            Case "M6O"
                                                                lStr &= "M6O" & Format(lVal2, "")
                                                            Case "M20"
                                                                lStr &= "M20O" & Format(lVal2, "")
                                                        End Select
                                                End Select
                                            Case Else
                                                lStr &= Mid(lTerm4(lIdx5), lIdx3, 1)
                                        End Select
                                    Next
                            End Select
                            ' Each step ends with "M2O0", which pass two drops when nothing
                            ' follows it.
                            lTerm2 &= Format(.preOper(lIdx2), "") & "(" & lStr & ")" & Format(.rightMk(lIdx2), "") & "M2O0"
                        Next
                    End If
                End If
                ' A non-blank result from the steps or an "@" literal replaces the tokenized
                ' expression.
                If Len(Trim(lTerm2)) > 0 Then
                    lTerm4(lIdx5) = lTerm2
                End If
                lOptTerm(lIdx5) = lTerm4(lIdx5)
                lIdx5 += 1
            End With
        Next
        ' Pass two: normalizes the code tokens in each row.
        Dim lStr5 As String
        lCnt = lGrid.RowCount
        lStr4 = ""
        lBasDate = ""
        For lIdx = 0 To lCnt - 1
            lStr4 = lOptTerm(lIdx)
            lLen = Len(lStr4)
            lStr = ""
            lTerm3 = ""
            For lIdx2 = 1 To lLen
                If Mid(lStr4 & "   ", lIdx2, 1) = "M" Then
                    lStr2 = Mid(lStr4 & "   ", lIdx2, 3)
                    Select Case lStr2
                        ' M10 tokens are copied one character at a time, so they pass through
                        ' unchanged.
                        Case "M10"
                            lStr &= Mid(lStr4, lIdx2, 1)
                        ' Reads the code from the token, Val of "2O5" giving 2 or of "20O5" giving
                        ' 20, and then its signed value.
                        Case "M0O" To "M9O", "M20" To "M29", "M11"
                            lVal2 = 0
                            lVal3 = 1
                            lBoolMk = 0
                            ' Two-digit codes such as "M20O" take one more character before the
                            ' value.
                            If Mid(lStr4 & "   ", lIdx2 + 2, 1) <> "O" Then
                                lIdx2 += 1
                                lStr2 = Mid(lStr4 & "   ", lIdx2, 4)
                            Else
                                lStr2 = Mid(lStr4 & "   ", lIdx2 + 1, 3)
                            End If
                            For lIdx3 = lIdx2 + 3 To lLen
                                lStr3 = Mid(lStr4, lIdx3, 1)
                                Select Case lStr3
                                    Case "0" To "9"
                                        lVal2 = lVal2 * 10 + Val(Mid(lStr4, lIdx3, 1))
                                    Case "-"
                                        If lVal3 = 1 And lIdx3 = (lIdx2 + 3) Then
                                            lVal3 = -1
                                        Else
                                            lIdx2 = lIdx3 - 1
                                            lBoolMk = -1
                                            Exit For
                                        End If
                                    Case "O"
                                    Case Else
                                        lIdx2 = lIdx3 - 1
                                        lBoolMk = -1
                                        Exit For
                                End Select

                            Next
                            If lBoolMk = 0 Then
                                lIdx2 = lLen
                            End If
                            lBoolMk = 0
                            ' Looks past operators and spaces that follow the token. Each operator
                            ' is copied before the token. If the scan reaches another code token
                            ' or the end, the token is dropped.
                            For lIdx3 = lIdx2 + 1 To lLen
                                lStr3 = Mid(lStr4 & " ", lIdx3, 1)
                                Select Case lStr3
                                    Case "(", "+", "-", ")", "*", "/", "\", "%", "!"
                                        lStr &= Mid(lStr4, lIdx3, 1)
                                        lIdx2 = lIdx3 'return position
                                    Case "M"
                                        lStr5 = Mid(lStr4 & "  ", lIdx3, 3)
                                        Select Case lStr5
                                            Case "M0O" To "M9O", "M20" To "M29"
                                                Exit For
                                            Case "M11"
                                                Exit For
                                        End Select
                                    Case " "
                                    Case Else
                                        lBoolMk = -1
                                        Exit For
                                End Select
                            Next
                            ' The token is written right before its operand. Example: "M2O3(S1)"
                            ' becomes "(M2O3S1)".
                            If lBoolMk = -1 Then
                                lVal2 *= lVal3
                                lTerm2 = "M" & Format(Val(lStr2), "000") & "O" & Format(lVal2, common.SFrmt5)
                                ' A token equal to the one just written is left out, so
                                ' "M2O5S1+M2O5S2" becomes "M2O5S1+S2".
                                If lTerm2 <> lTerm3 Then
                                    lStr &= "M" & Format(Val(lStr2), "0") & "O" & Format(lVal2, "0")
                                    ' lBasDate collects each distinct token once in its
                                    ' fixed-width form, except code 10. With lTermBasMk set,
                                    ' repeats are added as well.
                                    If InStr(lBasDate, lTerm2) = 0 OrElse lTermBasMk = -1 Then
                                        If Val(lStr2) <> 10 Then
                                            lBasDate &= lTerm2
                                        End If

                                    End If
                                End If
                                lTerm3 = "M" & Format(Val(lStr2), "000") & "O" & Format(lVal2, common.SFrmt5)

                            End If
                        Case Else
                            lStr &= Mid(lStr4, lIdx2, 1)
                    End Select
                Else
                    lStr &= Mid(lStr4, lIdx2, 1)
                End If
            Next
            lOptTerm(lIdx) = lStr
        Next
        ' Returns the normalized string of the last row; all rows are in lOptTerm.
        Return lStr
    End Function
    ''' <summary>
    ''' Maps a term number to its index in sOper. 0 means blank, zero or unknown. On the first call,
    ''' or while the table has given no rows, it loads all of stc06 first.
    ''' </summary>
    Public Shared Function genComputeTerm(ByVal lTerm As String) As Integer
        Dim lCnt As Integer
        Dim lTerm2 As Integer
        Dim lTerm3 As Integer
        Dim lTerm4 As Integer
        Dim lStr As String
        Dim lMarkText As String
        Dim lSeq As Integer
        lTerm4 = Val(lTerm)
        ' Loads once. An empty table leaves sTermCount at 0, so the load runs again on the next
        ' call.
        If sTermCount = 0 Then
            lStr = "select * From stc06 order by termno"
            comDB.tableOpen(1, 15, lStr, "stc06")
            Dim dt As DataTable
            dt = comDB.tableGetSource(15)
            ReDim sOper(dt.Rows.Count + 1)

            sOper(0) = New TypeComputeTerm
            For Each row As DataRow In dt.Rows
                sTermCount += 1
                sOper(sTermCount) = New TypeComputeTerm

                With sOper(sTermCount)
                    .termNo = row("termno")
                    .showmk = row("showmk")
                    lTerm3 = 0
                    ' Reads termexpress through memo slot 2. An "O" segment starts a new step with
                    ' its operator, and the "P", "C" and "R" segments that follow fill that step's
                    ' code, operand and right mark.
                    memoStart(2, row, "termexpress")
                    Do
                        ' memoGetMark takes the slot index ByRef, so it is set to 2 again before
                        ' each call.
                        lTerm2 = 2
                        lStr = memoGetMark(lTerm2, lMarkText)
                        Select Case lStr
                            Case "END", ""
                                Exit Do
                            Case "O"
                                lTerm3 += 1
                                .preOper(lTerm3) = RTrim(lMarkText)
                            Case "P"
                                .procMk(lTerm3) = Val(lMarkText)
                            Case "C"
                                .procOpor(lTerm3) = Val(lMarkText)
                            Case "R"
                                .rightMk(lTerm3) = RTrim(lMarkText)

                        End Select
                    Loop
                    .termCnt = lTerm3
                End With
            Next
        End If
        ' A linear search over the loaded definitions; the first matching termNo wins.
        If lTerm4 = 0 Then
            lSeq = 0
        Else
            For lCnt = 1 To sTermCount
                If sOper(lCnt).termNo = lTerm4 Then
                    lSeq = lCnt
                    Return lSeq
                End If
            Next
            lSeq = 0
        End If
        Return lSeq
    End Function

    ''' <summary>
    ''' Rewrites field references in a formula: "S n" with n equal to lSeq becomes "F" plus lRel,
    ''' and other references are rewritten as "S n" in upper case. Example: "S1+s2" with lSeq 2 and
    ''' lRel 5 gives "S1+F5". An "S" with no digits reads as 0.
    ''' </summary>
    Public Shared Function termMap(ByVal lFldTerm As String, ByVal lSeq As Integer, ByVal lRel As Integer) As String
        Dim lIdx2, lIdx3, lLen As Integer
        Dim lStr As String = ""
        Dim lVal As Integer
        lLen = Len(lFldTerm)

        For lIdx2 = 1 To lLen
            Select Case Mid(lFldTerm, lIdx2, 1)
                Case "S", "s" '-- M0000
                    lVal = 0
                    ' Going one past the end lets Mid return "", so a number at the very end is
                    ' still closed and written.
                    For lIdx3 = lIdx2 + 1 To lLen + 1
                        Select Case Mid(lFldTerm, lIdx3, 1)
                            Case "0" To "9"
                                lVal = lVal * 10 + Val(Mid(lFldTerm, lIdx3, 1))
                            Case Else
                                If lVal = lSeq Then
                                    lStr &= "F" & Format(lRel, "0")
                                Else
                                    lStr = lStr & "S" & Format(lVal, "0")
                                End If
                                lIdx2 = lIdx3 - 1
                                Exit For
                        End Select
                    Next
                Case Else
                    lStr &= Mid(lFldTerm, lIdx2, 1)
            End Select
        Next
        Return lStr
    End Function
End Class
