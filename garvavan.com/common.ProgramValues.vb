' Shared helpers of class common for a client program. encodeInit fills the gDBMapFrom/gDBMapTo
' word-to-token table. decodeStream turns Base64 payloads back into bytes and checks their
' verification number with getCerVal and checkCerVal. getPgmValue and setPgmValue share the
' sPgmValueMark and sPgmData slot arrays: a read loads a slot through getPgmValueStart when its
' mark is 0, and a write updates the slot and the backing store (table stl25 or a .wrk file). The
' rest expands placeholder tokens in commands and classifies, measures or parses text for fonts,
' widths and Chinese numerals. With Option Compare Text, string comparisons with = and Select Case
' ignore case.
Option Compare Text

Imports System.Text

Partial Public Class common

    ''' <summary>
    ''' getPageId reads this: modes 10 and 16 make page 0 return an empty id.
    ''' </summary>
    Public Shared sUnitMode As Integer         '   程式單位
    ''' <summary>
    ''' Fallback fonts for setFontNamePlus, used for Chinese, English and numeric text in that
    ''' order, when the caller's list leaves a position empty.
    ''' </summary>
    Public Shared sDefFontName, sDefEngFont, sDefNumFont As String
    ' Slots 0 to 10 (getPgmValue and setPgmValue use 1 to 7).
    Public Shared sPgmValueMark(10) As Integer
    ''' <summary>
    ''' Cached text per slot; getPgmValueStart stores the loaded content with a leading space, while
    ''' setPgmValue stores the caller's text as given.
    ''' </summary>
    Public Shared sPgmData(10) As String
    ''' <summary>
    ''' When 0, slots 1 to 5 are kept in table stl25; otherwise, and for any slot above 5, they go
    ''' to .wrk files.
    ''' </summary>
    Public Shared sPgmMark As Integer
    ''' <summary>
    ''' When 0, getCerVal uses the fixed minute value 99 and does not query the server clock.
    ''' </summary>
    Public Shared sServerDate As Integer

    Public Shared Sub encodeInit()
        ' Returns once the table has any entry, so repeat calls do not append the pairs a second
        ' time.
        If gDBMapCnt > 0 Then Return
        gDBMapFrom(gDBMapCnt) = "select" : gDBMapTo(gDBMapCnt) = "#s$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "insert" : gDBMapTo(gDBMapCnt) = "#i$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "update" : gDBMapTo(gDBMapCnt) = "#u$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "delete" : gDBMapTo(gDBMapCnt) = "#d$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "userid" : gDBMapTo(gDBMapCnt) = "#id$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "value" : gDBMapTo(gDBMapCnt) = "#v$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "where" : gDBMapTo(gDBMapCnt) = "#w$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "order" : gDBMapTo(gDBMapCnt) = "#o$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "into" : gDBMapTo(gDBMapCnt) = "#t$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "from" : gDBMapTo(gDBMapCnt) = "#f$" : gDBMapCnt = gDBMapCnt + 1
        ' "And " and "Or " keep their trailing space, so only those words followed by a space
        ' match these entries.
        gDBMapFrom(gDBMapCnt) = "And " : gDBMapTo(gDBMapCnt) = "#n$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "exe" : gDBMapTo(gDBMapCnt) = "#x$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "msi" : gDBMapTo(gDBMapCnt) = "#m$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "Or " : gDBMapTo(gDBMapCnt) = "#r$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "lg" : gDBMapTo(gDBMapCnt) = "#qy$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "=" : gDBMapTo(gDBMapCnt) = "#e$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "&" : gDBMapTo(gDBMapCnt) = "#a$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = "'" : gDBMapTo(gDBMapCnt) = "#q$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = vbCr : gDBMapTo(gDBMapCnt) = "#13$" : gDBMapCnt = gDBMapCnt + 1
        gDBMapFrom(gDBMapCnt) = vbLf : gDBMapTo(gDBMapCnt) = "#10$" : gDBMapCnt = gDBMapCnt + 1
    End Sub

    Public Shared Function decodeStream(lKind As Integer, ByRef lSou As String, ByRef lCerVal As Integer) As Byte()
        Dim vCerVal As Integer
        Dim vEncoding As New System.Text.UnicodeEncoding     '   使用的 ENCODE 格式

        ' Any runtime error jumps to L0, which resumes at the statement after the one that failed,
        ' so decoding errors do not reach the caller.
        On Error GoTo L0
        lCerVal = 0
        Dim vByteX() As Byte
        ' Kind 0 is a plain Base64 body with no verification prefix, and lCerVal stays 0.
        If lKind = 0 Then
            vByteX = System.Convert.FromBase64String(lSou)
            Return vByteX
        End If
        ' Layout for other kinds: character 1 is a mode flag, characters 2 to 25 are Base64 of a
        ' UTF-16 verification number, character 26 is skipped and the payload starts at character
        ' 27.
        Dim vCerBuf() As Byte = Convert.FromBase64String(Mid(lSou, 2, 24))

        Select Case Mid(lSou, 1, 1)
            Case "1"
                vByteX = System.Convert.FromBase64String(Mid(lSou, 27))
            Case Else
                Dim vSB As New StringBuilder
                Dim i As Integer
                ' Mode other than "1": each two-digit pair is a character code less 30, so "35"
                ' becomes Chr(65), "A", and the rebuilt text is then decoded as Base64.
                For i = 27 To Len(lSou) Step 2
                    vSB.Append(Chr(Val(Mid(lSou, i, 2)) + 30))
                Next
                vByteX = System.Convert.FromBase64String(vSB.ToString)
        End Select
        vCerVal = Val(vEncoding.GetString(vCerBuf))
        If Not checkCerVal(lCerVal, vCerVal) Then
            ' On a failed check, the log line carries the first 200 characters of the payload read
            ' as UTF-16, and lCerVal becomes -1 for the caller.
            Call writeLog("認證檢核錯誤 (" & Format(lCerVal) & ":" & Format(Val(vEncoding.GetString(vCerBuf))) & ">>" & Mid(vEncoding.GetString(vByteX), 1, 200))
            lCerVal = -1
        End If
        Return vByteX
L0:
        Resume Next
    End Function

    ''' <summary>
    ''' Builds a nine-digit number: the first digit is (sHMSCounter Mod 5) + 1, the next four are
    ''' the minute value and the last four are a checksum of the bytes.
    ''' </summary>
    Public Shared Function getCerVal(ByRef lByte() As Byte) As Integer
        Dim i As Integer
        Dim vIdx As Integer = lByte.Length - 1
        Dim vIdx2 As Integer
        Dim vTmp As Integer

        ' The base depends only on the length: a 10-byte array gives 9 + 9 + 168 = 186.
        vTmp = vIdx + vIdx + 168
        If vIdx < 0 Then vIdx = 0
        vIdx2 = vIdx

        ' Only arrays of 32 or more bytes are sampled: bytes 0 to 15 pair with their mirrors from
        ' the end, each adding byte Mod 68 + mirror Mod 67 + i Mod 13.
        If vIdx > 30 Then
            vIdx = 15
            For i = 0 To vIdx
                vTmp = vTmp + (Math.Abs(lByte(i)) Mod 68 + Math.Abs(lByte(vIdx2 - i)) Mod 67 + i Mod 13)
            Next i
        End If
        If vTmp <= 0 Then vTmp = vIdx
        Dim vMinute As Integer
        If sServerDate = 0 Then
            vMinute = 99
        Else
            vMinute = comDB.getServerDateTime
            vMinute = vMinute Mod 10000
            If vMinute = 0 Then vMinute = 99
        End If
        ' Worked case: sHMSCounter 7, minute 99 and checksum 186 give 3 * 100000000 + 990000 + 186
        ' = 300990186, below the Integer limit even at the maximum of 599999999.
        vTmp = ((sHMSCounter Mod 5) + 1) * 100000000 + vMinute * 10000 + vTmp Mod 10000
        Return vTmp
    End Function


    Public Shared Function getCerVal(ByRef lSou As String) As Integer
        Dim vTmp() As Byte

        ' UnicodeEncoding gives two bytes per character, so the sampled checksum in the byte
        ' overload starts at 16 characters.
        vTmp = (New System.Text.UnicodeEncoding).GetBytes(lSou)
        Return getCerVal(vTmp)
    End Function

    ''' <summary>
    ''' Returns -1 as True and 0 as False. A source of 0 or less passes with no comparison, and
    ''' otherwise only the last four digits must agree: 300990186 and 200120186 both end in 0186 and
    ''' pass.
    ''' </summary>
    Public Shared Function checkCerVal(lSou As Integer, lDest As Integer) As Integer
        Dim vSMin, vDMin As Integer

        If lSou <= 0 Then   '   不需要比較！
            Return -1
        End If
        If lSou Mod 10000 <> lDest Mod 10000 Then
            If lSou > 0 Then Call writeLog("認證錯誤: " & Format(lSou) & " > " & Format(lDest))
            Return 0
        End If

        vSMin = Math.Truncate(lSou / 10000) Mod 10000
        vDMin = Math.Truncate(lDest / 10000) Mod 10000
        vSMin = vSMin Mod 10000
        vDMin = vDMin Mod 10000
        Return -1
    End Function

    Public Function convertText(lKind As Integer, lSou As String) As String
        Return ""
    End Function

    '   程式結束處理
    Public Shared Sub processEnd()
        ' Ends the process at once with exit code 0; code after a call never runs.
        Environment.Exit(0)
    End Sub

    Public Shared Sub getPgmValueStart(lIdx As Integer, lFile As String)
        Dim vCmd As String

        On Error Resume Next
        ' The mark is set before loading, so getPgmValue does not load this slot again even when
        ' the load fails and the slot keeps " ".
        sPgmValueMark(lIdx) = -1
        sPgmData(lIdx) = " "
        If sPgmMark = 0 AndAlso lIdx <= 5 Then
            ' The newest stl25 row for this user and key wins; single quotes are doubled so the
            ' values stay inside the SQL literals.
            vCmd = "select top (1) * from stl25 where userid='" & Replace(sUserid, "'", "''") & "' and funid='" & Replace(lFile, "'", "''") & "' order by trsdate desc,trstime desc"
            If comDB.tableOpenNoErr(1, 51, vCmd, "stl25") Then
                sPgmData(lIdx) = " " & comDB.tableGetSource(51).Rows(0)("content1")
            End If
        Else
            Dim vPath As String
            vPath = lFile
            ' A bare name gets the work path in front, and ".wrk" is appended unless it already
            ' appears anywhere in the path; setPgmValue builds the same path, so reads and writes
            ' reach one file.
            If InStr(vPath, "\") = 0 AndAlso InStr(vPath, "/") = 0 Then
                vPath = getWorkPath() & vPath
            End If
            If InStr(1, vPath, ".wrk") = 0 Then
                vPath = vPath & ".wrk"
            End If
            sPgmData(lIdx) = " " & comIO.readFileText(vPath)
        End If
    End Sub

    '    取得記錄在記憶體的變數
    Public Shared Function getPgmValue(lCode As String) As String
        ' Slot 1 keyed by the current program id gPgmId.
        Return getPgmValue(1, gPgmId, lCode)
    End Function


    Public Shared Function getPgmValue(lIdx As Integer, lFile As String, lSub As String, lCode As String) As String
        ' The sub key is joined with an underscore, so file "abc" and sub "grid" use the key
        ' "abc_grid".
        Return getPgmValue(lIdx, lFile & "_" & lSub, lCode)
    End Function

    Public Shared Function getPgmValue(lIdx As Integer, lFile As String, lCode As String) As String
        ' Lazy load: a slot is read from its store only while its mark is still 0.
        If sPgmValueMark(lIdx) = 0 Then
            getPgmValueStart(lIdx, lFile)
        End If
        If Len(sPgmData(lIdx)) = 0 Then
            Return ""
        End If
        ' The item is looked up by getCmdItem in the cached slot text.
        Return getCmdItem(lCode, sPgmData(lIdx))
    End Function

    '    記錄在記憶體的變數
    Public Shared Sub setPgmValue(lData As String)
        Call setPgmValue(1, gPgmId, lData)
    End Sub

    Public Shared Sub setPgmValue(lIdx As Integer, lFile As String, lSub As String, lData As String)
        Call setPgmValue(lIdx, lFile & "_" & lSub, lData)
    End Sub

    Public Shared Sub setPgmValue(lIdx As Integer, lFile As String, lData As String)
        Dim vCmd As String
        Dim vRet As Integer = 0
        Dim vTmp As DataRow
        Dim vWhere As String = ""
        Dim vMinute As Integer = comDB.getServerDateTime
        On Error Resume Next
        ' Empty or all-blank data is ignored, leaving both cache and store as they were.
        If Len(Trim(lData)) = 0 Then Return
        sPgmValueMark(lIdx) = -1
        sPgmData(lIdx) = lData

        If sPgmMark = 0 AndAlso lIdx <= 5 Then
            vCmd = "select top(1) * from stl25 where userid='" & Replace(sUserid, "'", "''") & "' and funid='" & Replace(lFile, "'", "''") & "' order by trsdate desc,trstime desc"
            ' If a row exists it is updated in place, with a where clause built from that row by
            ' getKeyWhere; otherwise a new row is filled and inserted, so each user and key keeps
            ' one current record.
            If comDB.tableOpen(1, 51, vCmd, "stl25") Then
                vRet = 1
                vTmp = comDB.tableGetSource(51).Rows(0)
                vWhere = comDB.getKeyWhere(0, "stl25", vTmp)
            Else
                vTmp = comDB.tableGetSource(51).NewRow
            End If
            vTmp("userid") = sUserid
            vTmp("funid") = lFile
            vTmp("trsdate") = sDate
            ' vMinute is read from the server before On Error Resume Next takes effect.
            vTmp("trstime") = vMinute
            vTmp("content1") = lData
            If vRet = 0 Then
                comDB.tableInsert(51, vTmp)
            Else
                comDB.tableUpdate(51, vTmp, vWhere)
            End If
        Else
            Dim vPath As String
            vPath = lFile
            If InStr(vPath, "\") = 0 AndAlso InStr(vPath, "/") = 0 Then
                vPath = getWorkPath() & vPath
            End If
            If InStr(1, vPath, ".wrk") = 0 Then
                vPath = vPath & ".wrk"
            End If
            comIO.writeFileTextUTF(vPath, lData)
        End If
    End Sub


    '   隱藏 duid / dpwd
    Public Shared Function setHideUserid(lCommand As String) As String
        ' Removes each " key=value" pair, using the value getCmdItem reads for that key, plus the
        ' literal " clp=1"; a pair with no space before it is left in place.
        Dim vResult, vWork As String

        vResult = lCommand
        vWork = " duid=" & getCmdItem("duid", lCommand)
        vResult = getReplace(vResult, vWork, "")
        vWork = " dpwd=" & getCmdItem("dpwd", lCommand)
        vResult = getReplace(vResult, vWork, "")
        vWork = " pwd=" & getCmdItem("pwd", lCommand)
        vResult = getReplace(vResult, vWork, "")
        vWork = " clp=1"
        vResult = getReplace(vResult, vWork, "")
        Return vResult
    End Function

    '   置換命令
    Public Shared Function getChangeCommand(lCmd As String) As String
        Dim i, vYear, vMonth, vDay, vAllMonth, vAllDay, vWork, vWork2, vWork3 As Integer
        Dim vDate As Integer

        lCmd = getHtmlText(lCmd)
        lCmd = getReplace(lCmd, "sys2=", "sys=")
        ' "$" becomes "%" first, so tokens written as $DATE$ are expanded like %DATE%; "%25%",
        ' "%91%" and "%93%" then become "%", "[" and "]".
        lCmd = getReplace(lCmd, "$", "%")
        lCmd = getReplace(lCmd, "%25%", "%")
        lCmd = getReplace(lCmd, "%91%", "[")
        lCmd = getReplace(lCmd, "%93%", "]")
        lCmd = getReplace(lCmd, "%WPH%", getWorkPath())
        lCmd = getReplace(lCmd, "%EPH%", sExePath)
        lCmd = getReplace(lCmd, "%PH%", CurDir() & "\")
        lCmd = getReplace(lCmd, "%TIME%", Format(Now(), "HHmmss"))
        lCmd = getReplace(lCmd, "%DATE%", Format(sDate))

        vDate = getNowDate()
        ' CInt rounds, but with month and day at most 1231 the quotient rounds down to the year;
        ' likewise mm.dd with a day fraction of at most .31 rounds to the month.
        vYear = CInt(vDate / 10000)
        vMonth = CInt(vDate / 100 - vYear * 100)
        vDay = vDate Mod 100
        vAllMonth = vYear * 12 + vMonth
        ' Day count on a calendar where every month has 31 days, so stepping back from day 1 gives
        ' day 31 of the month before.
        vAllDay = (vYear * 12 + vMonth) * 31 + vDay

        ' Format(0, "#") yields an empty string, so pass 0 handles %yy%, %mm%, %y%, %ym%, %dt% and
        ' %trsdt%, and passes 1 to 30 handle %yy1% and so on.
        For i = 0 To 30
            lCmd = getReplace(lCmd, "%yy" & Format(i, "#") & "%", Format(vYear - i))
            vWork = vAllMonth - i
            vWork2 = vWork \ 12
            vWork = vWork Mod 12
            ' Wrap to December: in month 1 of year Y with i = 1, vAllMonth - 1 = 12Y gives
            ' remainder 0, so %mm1% becomes 12 and %y1% becomes Y-1; with i = 2 the result is
            ' month 11 of Y-1.
            If vWork <= 0 Then
                vWork2 = vWork2 - 1 : vWork = 12 - vWork
            End If
            lCmd = getReplace(lCmd, "%mm" & Format(i, "#") & "%", Format(vWork))
            lCmd = getReplace(lCmd, "%y" & Format(i, "#") & "%", Format(vWork2))
            lCmd = getReplace(lCmd, "%ym" & Format(i, "#") & "%", Format(vWork2 * 100 + vWork))

            vWork = vAllDay - i
            vWork2 = vWork \ 372
            vWork3 = vWork Mod 31                   '   日
            vWork = vWork \ 31 Mod 12               '   月
            ' Day 1 of month 1 with i = 1: remainder 0 makes the day 31, the month drops to 0 and
            ' then wraps to 12 of the year before, so %dt1% is (Y-1)*10000 + 1231.
            If vWork3 = 0 Then vWork3 = 31 : vWork = vWork - 1
            If vWork <= 0 Then vWork2 = vWork2 - 1 : vWork = 12 + vWork
            lCmd = getReplace(lCmd, "%dt" & Format(i, "#") & "%", Format(vWork2 * 10000 + vWork * 100 + vWork3))
            ' Same date as %dt%, but with only the year Mod 4 kept in the top digit.
            lCmd = getReplace(lCmd, "%trsdt" & Format(i, "#") & "%", Format((vWork2 Mod 4) * 10000 + vWork * 100 + vWork3))
        Next i
        Return lCmd
    End Function

    Public Shared Function setFontNamePlus(lText As String, lFontName As String, ByRef lIsNumeric As Integer) As String
        Dim vTemp() As String
        Dim vFontName, vFontEName, vFontNName As String

        ' A single font name with no ";" is returned unchanged, and only the numeric flag is
        ' computed.
        If Len(Trim(lFontName)) > 0 AndAlso InStr(lFontName, ";") = 0 Then
            lIsNumeric = getIsNumeric(lText)
            Return lFontName
        End If
        lIsNumeric = 0
        vFontName = sDefFontName
        vFontEName = sDefEngFont
        vFontNName = sDefNumFont
        If InStr(lFontName, ";") > 0 Then
            ' The list is "Chinese;English;numeric", padded with ";;" so three fields always
            ' exist; ";Arial" keeps the default Chinese and numeric fonts and uses Arial for
            ' English.
            vTemp = (lFontName & ";;").Split(";")       '   漢字 / 英文 / 數字 / 符號
            If vTemp(0).Length > 0 Then vFontName = Trim(vTemp(0))
            If vTemp(1).Length > 0 Then vFontEName = Trim(vTemp(1))
            If vTemp(2).Length > 0 Then vFontNName = Trim(vTemp(2))
        End If
        Select Case isChinese(lText)
            Case 1  '   漢字
                Return vFontName
            Case 2  '   英文
                Return vFontEName
        End Select
        ' Reached when isChinese returns 3 (empty, digits only or a dash placeholder), so the
        ' numeric font is used and lIsNumeric becomes -1.
        lIsNumeric = -1
        Return vFontNName
    End Function


    '    取得文字串的長度 ( 英文 1 / 中文 2 )
    Public Shared Function getTextLen(lSou As String) As Integer
        getTextLen = 0
        For Each vByte As Char In lSou
            ' Characters above code 255 count two columns: "ab中" measures 4.
            If AscW(vByte) > 255 OrElse AscW(vByte) < 0 Then getTextLen = getTextLen + 2 : Continue For
            getTextLen = getTextLen + 1
        Next
    End Function

    '    取得固定長度之空白串
    Public Shared Function getTextString(lLen As Integer, lMark As String) As String
        ' Repeats lMark lLen times, so (3, "ab") gives "ababab".
        If lLen <= 0 OrElse String.IsNullOrEmpty(lMark) Then Return ""
        Dim sb As New System.Text.StringBuilder(lLen * lMark.Length)
        For i = 1 To lLen
            sb.Append(lMark)
        Next i
        Return sb.ToString()
    End Function

    '    取得數值窗寬
    Public Shared Function getFormatLen(lFormat As String) As Integer
        Dim vTemp() As String, i As Integer, vStr As String
        If String.IsNullOrEmpty(lFormat) Then Return 0
        vStr = ""
        ' Semicolons inside quoted literals become spaces so they do not split sections, and the
        ' quote marks themselves are dropped from the count.
        If lFormat.Contains("""") Then
            Dim sb As New System.Text.StringBuilder
            Dim formatArr() As String = lFormat.Split(""""c)
            For i = 0 To formatArr.Length - 1
                If i Mod 2 = 1 Then
                    sb.Append(formatArr(i).Replace(";"c, " "c))
                Else
                    sb.Append(formatArr(i))
                End If
            Next i
            vStr = sb.ToString()
        Else
            vStr = lFormat
        End If
        ' The widest section is the result: "#,##0;(#,##0)" gives max(5, 7) = 7.
        vTemp = vStr.Split(";")
        Dim maxLen As Integer = 0
        For Each s As String In vTemp
            If s.Length > maxLen Then maxLen = s.Length
        Next s
        Return maxLen
    End Function

    ''' <summary>
    ''' Returns 1 if any CJK ideograph occurs, else 2 if any letter, listed symbol or other
    ''' character occurs, else 3; digits alone count for nothing, so "12" gives 3, "A12" gives 2 and
    ''' "第1" gives 1.
    ''' </summary>
    Public Shared Function isChinese(lText As String) As Integer
        If String.IsNullOrEmpty(lText) Then Return 3 ' null
        Dim strTemp As String = lText.Trim
        If strTemp = "" Then Return 3 'null
        If strTemp = "－" OrElse strTemp = "--" OrElse strTemp = "..." Then Return 3 'null

        Dim hasChinese As Boolean = False
        Dim hasEnglish As Boolean = False
        Dim vHigh As Char = Nothing

        For Each c As Char In strTemp
            Select Case c
                Case "0"c To "9"c, ChrW(65296) To ChrW(65305) ' 數字
                    Continue For

                Case "A"c To "Z"c, "a"c To "z"c,
                     ChrW(65313) To ChrW(65338), ' 大寫字母
                     ChrW(65345) To ChrW(65370) ' 小寫字母
                    hasEnglish = True

                Case "#"c, "("c, ")"c, "*"c, "+"c, ","c, "-"c, "."c, "/"c, ":"c, ";"c, "="c,
                     ChrW(177), ChrW(65283), ChrW(65286), ChrW(65288), ChrW(65289), ChrW(65290), ChrW(65291), ChrW(65292), ChrW(65293), ChrW(65294), ChrW(65295),
                     ChrW(65306), ChrW(65307), ChrW(65309), ChrW(65374)
                    hasEnglish = True

                Case Else
                    Dim vCode As Integer = AscW(c)
                    ' A high surrogate is held until the next character, so a valid pair is joined
                    ' into one code point and ideographs in Extensions B to E are found.
                    If Char.IsHighSurrogate(c) Then vHigh = c : Continue For
                    If Char.IsLowSurrogate(c) AndAlso Char.IsHighSurrogate(vHigh) Then vCode = Char.ConvertToUtf32(vHigh, c)
                    vHigh = Nothing
                    If (vCode >= &H4E00 AndAlso vCode <= &H9FFF) OrElse ' CJK Unified Ideographs
                       (vCode >= &H3400 AndAlso vCode <= &H4DBF) OrElse ' CJK Unified Ideographs Extension A
                       (vCode >= &H20000 AndAlso vCode <= &H2A6DF) OrElse ' CJK Unified Ideographs Extension B
                       (vCode >= &H2A700 AndAlso vCode <= &H2B73F) OrElse ' CJK Unified Ideographs Extension C
                       (vCode >= &H2B740 AndAlso vCode <= &H2B81F) OrElse ' CJK Unified Ideographs Extension D
                       (vCode >= &H2B820 AndAlso vCode <= &H2CEAF) OrElse ' CJK Unified Ideographs Extension E
                       (vCode >= &HF900 AndAlso vCode <= &HFAFF) Then ' CJK Compatibility Ideographs
                        hasChinese = True
                    Else
                        hasEnglish = True
                    End If
            End Select
        Next c

        If hasChinese Then Return 1 '中文
        If hasEnglish Then Return 2 ' 英文/符號
        Return 3 ' null
    End Function

    Public Shared Function getlen(lText As String) As Integer
        Dim i As Integer

        If String.IsNullOrEmpty(lText) Then Return 0
        i = 0
        For Each c As Char In lText
            ' Only codes 0 to 127 count as one column, so unlike getTextLen, "é" measures 2 here.
            If AscW(c) >= 0 AndAlso AscW(c) <= 127 Then
                i = i + 1
            Else
                i = i + 2
            End If
        Next
        Return i
    End Function

    Public Shared Function sysCheckButton() As Integer
        On Error Resume Next

        Return -1
    End Function

    ''' <summary>
    ''' vData holds the pending digit, vTemp the group below 萬 and vEndVal the totals closed by 萬 or
    ''' 億; "三千零五" gives 3000 + 0 + 5 = 3005.
    ''' </summary>
    Public Shared Function getChiToNum(lType As Integer, lText As String) As Long
        Dim vEndVal As Long

        If String.IsNullOrEmpty(lText) Then Return 0
        vEndVal = 0

        Dim vTemp As Long = 0
        Dim vData As Long = 0
        For Each c As Char In lText
            Select Case AscW(c)
                Case AscW("一"), AscW("壹"), AscW("１")    '   1
                    vData = 1
                Case AscW("二"), AscW("貳"), AscW("２")    '   2
                    vData = 2
                Case AscW("三"), AscW("參"), AscW("３")    '   3
                    vData = 3
                Case AscW("四"), AscW("肆"), AscW("４")    '   4
                    vData = 4
                Case AscW("五"), AscW("伍"), AscW("５")    '   5
                    vData = 5
                Case AscW("六"), AscW("陸"), AscW("６")    '   6
                    vData = 6
                Case AscW("七"), AscW("柒"), AscW("７")    '   7
                    vData = 7
                Case AscW("八"), AscW("捌"), AscW("８")    '   8
                    vData = 8
                Case AscW("九"), AscW("玖"), AscW("９")   '   9
                    vData = 9
                Case AscW("零"), AscW("〇"), AscW("０")
                    vData = 0
                Case AscW("十"), AscW("拾")    '   10
                    ' A unit with no digit before it counts as one of that unit, so "十二" gives 10
                    ' + 2 = 12.
                    If vData = 0 Then vData = 1
                    vTemp = vTemp + vData * 10
                    vData = 0
                Case AscW("百"), AscW("佰")    '   100
                    If vData = 0 Then vData = 1
                    vTemp = vTemp + vData * 100
                    vData = 0
                Case AscW("千"), AscW("仟")    '   1000
                    If vData = 0 Then vData = 1
                    vTemp = vTemp + vData * 1000
                    vData = 0
                Case AscW("萬")   '   10000
                    ' 萬 and 億 close the current group and scale it: "二萬三" gives 20000 + 3 = 20003.
                    vTemp = vTemp + vData
                    vEndVal = vEndVal + vTemp * 10000
                    vTemp = 0
                    vData = 0
                Case AscW("億")
                    vTemp = vTemp + vData
                    vEndVal = vEndVal + vTemp * 100000000
                    vTemp = 0
                    vData = 0
                Case AscW("0") To AscW("9")
                    vData = AscW(c) - 48
            End Select
        Next
        Return vEndVal + vTemp + vData
    End Function

    Public Shared Function getPageId(lPage As Integer) As String
        If lPage = 0 Then
            Select Case sUnitMode
                Case 10, 16
                    Return ""
            End Select
        End If
        ' Pages 0 to 9 are a single digit, and any other value gets a "p" prefix: 12 gives "p12"
        ' and -1 gives "p-1".
        Select Case lPage
            Case 0 To 9
                Return Format(lPage, "0")
            Case Else
                Return "p" & Format(lPage, "0")
        End Select
    End Function
End Class
