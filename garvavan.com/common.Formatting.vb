' Shared formatting helpers plus the program's start-up and shutdown routines. Option Compare Text
' makes plain string comparisons in this file case-insensitive. The date, time, trimmed and
' affixed helpers all feed the string overload of setFormat. That overload picks a strategy from
' the format's first character and passes numeric patterns to ProcessNumericFormat, which can call
' the Chinese numeral converter. sysInit must run first: it loads command-line switches into
' shared flags, opens the database, may show the login dialog and can start the stopProc or
' checkStartCer threads. Those threads end the program through sysPgmEnd, while sysPgmFail reports
' a failure and may exit the process.
Option Compare Text

Imports System.Net
Imports System.Threading
Imports System.Text.RegularExpressions

Partial Public Class common

    ''' <summary>
    ''' gLiveFile is deleted by sysPgmEnd; gFshLogText holds the start-time text that sysInit writes
    ''' and sysPgmEnd extends with the finish time.
    ''' </summary>
    Public Shared gLiveFile, gFshLogText As String
    Public Shared sReadOnlyMk As Integer
    Public Shared gInitMk As String
    Public Shared gPgmErr As Integer, sOrgCommand As String
    ''' <summary>
    ''' Set from the xmlmax switch in sysInit; defaults to 15 in most modes and is capped back to 15
    ''' at 30 or more.
    ''' </summary>
    Public Shared gXmlMaxSession As Integer
    Public Shared sIntFlag As String
    Public Shared sDoMark As Integer
    Public Shared sLostFocus As Integer
    Public Shared sGotacMode As Integer
    Public Shared sAutoProcMk As Integer
    Public Shared sClsNull As Integer
    Public Shared sGetUser As Integer
    Public Shared gSysSqlUpdMk As Integer

    Public Shared Function setDateTimeFormat(ByRef lStr As String, ByRef lTime As String) As String
        ' Both parts are needed: the date goes through setDateFormat and the time through
        ' setTimeFormat, joined by one space. A non-positive date yields "" even when a time is
        ' given.
        If getValue(lStr) > 0 Then setDateTimeFormat = setDateFormat(lStr) & " " & setTimeFormat(lTime) Else setDateTimeFormat = ""
    End Function

    Public Shared Function setDateFormat(ByRef lStr As String) As String
        ' The numeric pattern groups the digits from the right, so "1130215" gives "113/02/15".
        If getValue(lStr) > 0 Then setDateFormat = setFormat(lStr, "#00/00/00") Else setDateFormat = ""
    End Function

    Public Shared Function setDateFormatC(ByRef lStr As String) As String
        If getValue(lStr) > 0 Then setDateFormatC = setFormat(lStr, "#00年00月00日") Else setDateFormatC = ""
    End Function

    Public Shared Function setTimeFormat(ByRef lTime As String) As String
        Dim iTime As Integer
        iTime = getValue(lTime)
        ' The digit count selects the layout: 930 gives "09:30" and 143005 gives "14:30:05".
        ' Values from 2360 to 9999, and those above 999999, take the last branch.
        Select Case iTime
            Case Is <= 0 : setTimeFormat = ""
            Case 1 To 2359 : setTimeFormat = Format(iTime, "00:00")
            Case 10000 To 999999 : setTimeFormat = Format(iTime, "00:00:00")
            Case Else : setTimeFormat = Format(iTime, "00:00:00##")
        End Select
    End Function

    Public Shared Function setFormat(ByRef lStr As String, ByRef lPreMk As String, ByRef lPostMk As String, ByRef lFormat As String) As String
        Dim rStr As String

        rStr = setFormat(lStr, lFormat)
        ' Appends the suffix, then drops as many leading characters, keeping the width: "   123"
        ' with "%" becomes "  123%".
        If Len(lPostMk) > 0 Then rStr = Mid(rStr & lPostMk, Len(lPostMk) + 1)
        If Len(lPreMk) > 0 Then
            Dim tStr, tPre As String, beginPos As Integer
            tStr = LTrim(rStr) : tPre = lPreMk
            ' beginPos is the number of leading spaces left after making room for the prefix. With
            ' "  123%" and "$" it is 1, giving " $123%". When the prefix is longer than the
            ' padding, beginPos is 0 or less and the result grows.
            beginPos = Len(rStr) - Len(tStr) - Len(lPreMk)
            If beginPos > 0 Then rStr = Mid(rStr, 1, beginPos) Else rStr = ""
            rStr = rStr & tPre & tStr
        End If
        Return rStr
    End Function

    Public Shared Function setFormat(ByRef lStr As Integer, ByRef lFormat As String) As String
        setFormat = setFormat(Format(lStr), lFormat)
    End Function

    Public Shared Function setFormat(ByRef lStr As Double, ByRef lFormat As String) As String
        setFormat = setFormat(Format(lStr), lFormat)
    End Function

    Public Shared Function setFormat(ByRef lStr As Object, ByRef lFormat As String) As String
        setFormat = setFormat(Convert.ToString(lStr), lFormat)
    End Function

    Public Shared Function setFormatTrim(ByRef lStr As String, ByRef lFormat As String) As String
        setFormatTrim = Trim(setFormat(lStr, lFormat))
    End Function

    Public Shared Function setFormat(ByRef lStr As String, ByVal lFormat As String) As String
        ' lStr is ByRef, so a Nothing argument is turned into "" in the caller's variable too.
        If String.IsNullOrEmpty(lStr) Then lStr = ""
        If String.IsNullOrWhiteSpace(lFormat) Then Return lStr

        Try
            Dim forceTruncate = False

            ' A trailing "F" (either case) requests that overlong results be cut to the format
            ' width, keeping the rightmost characters.
            If lFormat.EndsWith("F", StringComparison.OrdinalIgnoreCase) Then
                lFormat = lFormat.Substring(0, lFormat.Length - 1)
                forceTruncate = True
            End If
            Dim formatLen As Integer = getFormatLen(lFormat)
            ' Formats with no measurable width, or wider than 254, return the input unchanged.
            If formatLen <= 0 OrElse formatLen > 254 Then Return lStr

            ' Handle position-aware fields
            If lFormat.Contains("&&") OrElse lFormat.Contains("@@") OrElse lFormat.Contains("<<") OrElse lFormat.Contains(">>") OrElse
                    lFormat.Contains("xx") OrElse lFormat.Contains("XX") Then

                Dim fieldRegex As New Regex("(&&|@@|>>|<<|xx|XX)")
                Dim fieldMatch As Match = fieldRegex.Match(lFormat)
                If fieldMatch.Success Then
                    Dim fieldPos As Integer = fieldMatch.Index
                    ' Only the first marker pair is the insertion point. It is removed, every
                    ' other marker character is stripped, and the value is inserted there:
                    ' "No.&&&&" gives "No." followed by lStr.
                    Return Regex.Replace(fieldRegex.Replace(lFormat, "", 1), "[@&><xX]", "").Insert(fieldPos, lStr)
                End If
            End If

            Dim formatChar As Char = lFormat(0)
            Dim formattedValue As String = ""

            Select Case formatChar
                ' Special formats that should not be modified
                Case " "c, "="c
                    Return lStr

                Case "#"c, "0"c, "$"c, "("c, "+"c, "-"c, ";"c, "s"c
                    formattedValue = ProcessNumericFormat(lStr, lFormat)

                Case "^"c ' Centre
                    ' Pads only on the left, by half the shortfall. Width 10 with "abc" gives 3
                    ' spaces and "   abc". It returns early, so no later length adjustment
                    ' applies.
                    Dim padding As Integer = (formatLen - lStr.Length) \ 2
                    Return If(padding > 0, New String(" "c, padding) & lStr, lStr)

                Case "@"c ' Left
                    ' Literal characters other than "@" become a suffix. Then the whole string is
                    ' right-aligned to the width, and a "@#" format also trims the result.
                    Dim pad = lFormat.Replace("@#", "@@").Replace("@", "")
                    formattedValue = (lStr & pad).PadLeft(formatLen)
                    Return If(lFormat.Contains("@#"), formattedValue.Trim(), formattedValue)

                Case Else
                    ' Any other leading character uses the VB Format of the numeric value of lStr.
                    formattedValue = Format(Val(lStr), lFormat)
            End Select

            ' Final length adjustment
            If formattedValue.Length < formatLen Then
                ' Results led by "0", "#" or "$" are right-aligned. Every other format is
                ' left-aligned with trailing spaces.
                formattedValue = If("0#$".Contains(CStr(formatChar)),
                                  formattedValue.PadLeft(formatLen),
                                  formattedValue.PadRight(formatLen))
            ElseIf formattedValue.Length > formatLen AndAlso forceTruncate Then
                ' Forced truncation keeps the tail: "12345" at width 3 becomes "345".
                formattedValue = formattedValue.Substring(formattedValue.Length - formatLen)
            End If

            Return formattedValue
        Catch
            ' Any exception during formatting yields the original text rather than an error.
            Return lStr
        End Try
    End Function

    Private Shared Function ProcessNumericFormat(lStr As String, lFormat As String) As String
        ' "#NC" plus one digit selects a Chinese numeral style; "#NC5" calls the converter with
        ' type 5.
        If lFormat.StartsWith("#NC", StringComparison.OrdinalIgnoreCase) Then
            Dim pos = CInt(Val(lFormat.Substring(3, 1)))
            Return getNumTransChi(pos, lStr)
        End If

        Dim fmt As String = lFormat.Replace("?", "").Replace("'", "|").Replace("&", "")
        Dim value As Decimal = getValue(lStr)

        ' 處理讀取值的辨識度
        If value <> 0 AndAlso value - Fix(value) <> 0 Then
            ' Fractional values are nudged by 1e-13 away from zero before rounding, so a value
            ' lying on a rounding midpoint is pushed outward.
            value += If(value > 0, 0.0000000000001D, -0.0000000000001D)
            ' When a negative value formats to zero, a literal "-" is prefixed to the pattern so
            ' the text still shows the sign.
            If value < 0 AndAlso Not fmt.StartsWith("-") AndAlso Val(Format(value, fmt)) = 0 Then
                fmt = "-" & fmt
            End If
        End If

        Dim formattedValue = Format(value, fmt)
        If lFormat.Contains("'") Then formattedValue = formattedValue.Replace("|", "'")
        Return formattedValue
    End Function

    Public Shared Function getPointLen(ByRef lFmt As String) As Integer
        Dim sLen As Integer, sTmp As String

        If String.IsNullOrEmpty(lFmt) Then Return 0
        If lFmt.IndexOf(".") >= 0 Then
            ' Counts characters between the first "." and any ";" section break:
            ' "#,##0.00;(#,##0.00)" gives 2. A format with no "." gives 0.
            sTmp = Mid(lFmt, InStr(lFmt, ".") + 1)
            If InStr(sTmp, ";") > 0 Then sTmp = Mid(sTmp, 1, InStr(sTmp, ";") - 1)
            sLen = Len(sTmp)
        Else
            sLen = 0
        End If
        getPointLen = sLen
    End Function

    Public Shared sCalled As Integer
    Public Shared sCurLvl As Integer
    Public Shared sLoginMark As Integer
    Public Shared gSysSqlMk As Integer
    Public Shared SQueryPlus As String
    ''' <summary>
    ''' spireVer picks which set of spreadsheet and PDF library files sysInit downloads.
    ''' </summary>
    Public Shared sIs32B As Boolean, spireVer As Integer
    Public Shared curForm As stdForm
    Public Shared firstForm As stdForm
    Public Shared downFileMark As Integer
    Public Shared glogMsg As String

    Public Shared Sub sysInit()
        Dim Rnd1 As Integer, Chk As Integer, I As Integer, SQ1 As String
        spireVer = 1

        SQ1 = SQueryPlus : SQueryPlus = SQueryPlus & SQueryMark
        ' From here on, a failing step is skipped and start-up continues with the next one.
        On Error Resume Next
        ' The first call resets the permission flags for the current program level and decodes the
        ' command. A nested call only raises sPgmLvl and sCurLvl.
        If sCalled = 0 Then
            sASTExe(sPgmLvl) = 0 : sASTIns(sPgmLvl) = 0 : sASTDsp(sPgmLvl) = 0
            sASTUpd(sPgmLvl) = 0 : sASTDel(sPgmLvl) = 0
            getDecodeCmd()
            If gAutoMark > 0 Then
                ' Sums the character codes of the host name and command into Rnd1 before Randomize
                ' is called.
                For I = 1 To Len(Dns.GetHostName() & sCommand)
                    Rnd1 = Rnd1 + Math.Abs(Asc(Mid(Dns.GetHostName() & sCommand, I, 1)))
                Next
                Randomize()
            End If
        Else
            sPgmLvl = sPgmLvl + 1
            sCurLvl = sCurLvl + 1
        End If
        ' Rights are checked before the user id falls back to the Windows account name.
        Call sysRightChk()
        If Len(sUserid) = 0 Then sUserid = Environment.UserName
        sLostFocus = 0
        comDB.DBshowMsg = 1
        sClsNull = -1
        comDB.dataBaseOpen(1)
        comDB.getServerDateTime()
        Call getComputerName()
        gInitMk = " " : sDoMark = 0
        sCommand = " " & getChangeCommand(sCommand)
        sOrgCommand = sCommand

        If Val(getCmdAssign("nsys")) > 0 Then sGetUser = -1
        ' The login dialog is skipped for the nsys switch, a UID switch, a user id starting with
        ' "$", or a current directory containing "\vbnet\". If the dialog closes with sLoginMark
        ' still 0, the program ends.
        If sGetUser <> -1 AndAlso Len(getCmdAssign("UID")) = 0 AndAlso Mid(sUserid, 1, 1) <> "$" AndAlso InStr(1, CurDir, "\vbnet\", CompareMethod.Text) = 0 Then
            sLoginMark = 0 : syslogin.userid.Text = sUserid
            syslogin.fpgmid.Text = gPgmId & " " & sCommand
            syslogin.ShowDialog() : If sLoginMark = 0 Then sysPgmEnd()
        End If
        If Not IsNothing(curForm) Then
            ' SMSG stops the form timer; otherwise the form takes focus and the timer runs. IDLE
            ' forces it on at 30000 ms.
            If getCmdAssignInt("SMSG") > 0 Then
                curForm.frmTimer.Enabled = False
            Else
                curForm.Focus()
                curForm.frmTimer.Enabled = True
            End If
            If getCmdAssignInt("IDLE") > 0 Then
                curForm.frmTimer.Enabled = True : curForm.frmTimer.Interval = 30000
            End If
        End If
        setCommInit()

        comDB.gCheckNet = getCmdAssignInt("NETCHK")

        gXmlMaxSession = getCmdAssignInt("xmlmax")
        gSysSqlMk = getCmdAssignInt("syssql")
        gSysSqlUpdMk = getCmdAssignInt("sysupd")
        Call setDefFont()
        If getCmdAssignInt("auto") > 0 Then sshowMsg = 1
        ' Default session limit is 15, except in gotac mode or unit mode 1.
        If gXmlMaxSession = 0 Then
            If sGotacMode = 0 Then
                Select Case sUnitMode
                    Case 1
                    Case Else : gXmlMaxSession = 15
                End Select
            End If
        End If
        ' The cap is not 29: xmlmax=40 becomes 15 while xmlmax=25 is kept.
        Select Case gXmlMaxSession : Case Is >= 30 : gXmlMaxSession = 15 : End Select
        If sGetUser <> -1 Then
            getUserName() : setLogin() : If Len(getCmdAssign("UNM")) > 0 Then sUserName = getCmdAssign("UNM")
        End If
        If Len(getCmdAssign("unt")) > 0 Then sUnit_id = getCmdAssign("unt")
        If Len(getCmdAssign("FSHFILE")) > 0 Then
            comIO.killFile(getCmdAssign("FSHFILE")) : gFshLogText = "啟動時間:" & Format(Now(), "")
        End If
        ' With a logseq switch the process log is marked with status 1, and a background stopProc
        ' thread is started as a time limit.
        If Val(getCmdAssign("logseq")) > 0 Then
            Call updateProclog(1, CLng(Val(getCmdAssign("logseq"))), "")
            Dim oThread As New Thread(AddressOf stopProc)
            With oThread
                .IsBackground = True : .Priority = ThreadPriority.Lowest : .Start()
            End With
        End If
        ' ROLY takes precedence; ONLY is read only when ROLY is absent or zero.
        sReadOnlyMk = Val(getCmdAssign("ROLY"))
        If sReadOnlyMk = 0 Then sReadOnlyMk = Val(getCmdAssign("ONLY"))
        Select Case spireVer
            Case 2
                downLoadFile("$Spire.License.dll")
                downLoadFile("$Spire.XLS.dll")

            Case Else
                downLoadFile("Spire.XLS.dll")
                ' downFileMark of 2 counts as success. If either the XLS or the PDF library fails,
                ' the full set of companion files is fetched.
                If downFileMark <> 2 Then Chk = 1
                If Chk = 0 Then
                    downLoadFile("Spire.Pdf.dll")
                    If downFileMark <> 2 Then Chk = 1
                End If
                If Chk > 0 Then
                    downLoadFile("Spire.Common.xml") : downLoadFile("Spire.License.xml")
                    downLoadFile("Spire.Pdf.xml") : downLoadFile("Spire.XLS.xml")
                    downLoadFile("license.elic.xml") : downLoadFile("Spire.License.dll")
                    downLoadFile("Spire.Common.dll") : downLoadFile("Spire.Pdf.dll")
                End If
        End Select
        comDB.DBshowMsg = 0
        If Len(getCmdAssign("acer")) > 0 Then
            Dim wrkFilename As String
            ' The work file is the executable's path with ".exe" replaced by "cer.wrk", stamped
            ' with the current time. checkStartCer compares it against its starting contents.
            wrkFilename = getReplace(System.AppDomain.CurrentDomain.BaseDirectory & System.AppDomain.CurrentDomain.FriendlyName, ".exe", "cer.wrk") '準備好檢查的檔(臨時建立的，無此檔馬上停止cer)
            comIO.writeFileText(1, wrkFilename, Format(Now, "MMddHHmmss"), 0)
        End If
        If Len(getCmdAssign("kcer")) > 0 Then
            Dim oThread As New Thread(AddressOf checkStartCer)
            With oThread
                .IsBackground = True : .Priority = ThreadPriority.Lowest : .Start()
            End With
        End If
        SQueryPlus = SQ1
        ' Named query switches are appended to the restored SQueryPlus. A positive ssp then
        ' replaces the whole string, and nsp is appended after it.
        If getCmdAssignInt(SQueryNm) > 0 Then SQueryPlus = SQueryPlus & " " & SQueryNm & "=" & getCmdAssign(SQueryNm)
        If getCmdAssignInt(SQueryNm & "1") > 0 Then SQueryPlus = SQueryPlus & " " & SQueryNm & "1=" & getCmdAssign(SQueryNm & "1")
        comDB.setSleep(getCmdAssignInt("sleep"))
        If getCmdAssignInt("ssp") > 0 Then SQueryPlus = " ssp=" & Format(getCmdAssignInt("ssp"), "")
        If getCmdAssignInt("nsp") > 0 Then SQueryPlus = SQueryPlus & " nsp=" & Format(getCmdAssignInt("nsp"), "")

        setTimeTick(0)
    End Sub

    Public Shared Sub checkStartCer()
        Dim wrkFilename As String, sFileName As String, Times, I, Chk As Integer
        ' The file's contents at start are the baseline; any later change ends the program.
        wrkFilename = getCmdAssign("kcer") : sFileName = comIO.readFileText(wrkFilename)
        Chk = Val(getCmdAssign("kday"))
        comDB.setSleep(120)
        Do While True
            If sFileName <> comIO.readFileText(wrkFilename) Then
                ' Before ending, waits up to six rounds of setSleep(10) while sAutoProcMk shows
                ' automatic processing in progress.
                Do While sAutoProcMk > 0 AndAlso Times < 6
                    Times = Times + 1 : comDB.setSleep(10)
                Loop
                sysPgmEnd() '關閉該CER
            End If
            I = Now.Hour
            ' At hour 0 the server time is refreshed. From 23:30 the program ends each day unless
            ' the kday switch is set.
            Select Case I
                Case 0 : comDB.getServerDateTime()
                Case 23 : If Now.Minute >= 30 AndAlso Chk = 0 Then sysPgmEnd() '每日結束curr前大清除
            End Select
            comDB.setSleep(30)
        Loop
    End Sub

    Public Shared Sub stopProc()
        Dim stopTime As Long
        ' stoptime is in hours, scaled by 3600 for setSleep: stoptime=3 gives 10800. Missing or
        ' non-positive values default to 2 hours, 7200.
        stopTime = Val(getCmdAssign("stoptime")) * 3600
        If stopTime <= 0 Then stopTime = 2 * 3600
        comDB.setSleep(stopTime)
        sysPgmEnd()
    End Sub

    ''' <summary>
    ''' Returns -1 for numeric text and 0 otherwise.
    ''' </summary>
    Public Shared Function getIsNumeric(ByRef lText As String) As Integer
        If String.IsNullOrEmpty(lText) Then Return 0

        Dim str As String = lText.Trim(), state As Integer = 0
        If str.Length = 0 Then Return 0
        If str.IndexOf("|"c) >= 0 Then Return 0
        ' These placeholder strings count as numeric.
        If str = "－" OrElse str = "--" OrElse str = "..." Then Return -1

        Dim hasDigit As Boolean = False, hasDot As Boolean = False, hasSign As Boolean = False

        For i As Integer = 0 To str.Length - 1
            Select Case str(i)
                Case "+"c, "-"c
                    ' A sign is accepted only at the start or right after an exponent marker.
                    ' "1e-3" passes, while "5-" and "1e5-" fail.
                    If i > 0 AndAlso state <> 1 Then Return 0 ' 符號只能出現在開頭或指數後
                    If hasSign Then Return 0 ' 不允許重複符號
                    hasSign = True
                Case "."c
                    If hasDot OrElse state > 0 Then Return 0 ' 小數點不能重複或在指數後
                    hasDot = True
                Case "0"c To "9"c
                    hasDigit = True
                    If state = 1 Then state = 2
                Case "E"c, "e"c
                    If state > 0 OrElse Not hasDigit Then Return 0 ' 已有指數或前面無數字
                    state = 1
                    hasSign = False ' 允許指數後出現符號
                    hasDot = False
                    hasDigit = False ' 指數後需重新要求數字出現
                ' Spaces are ignored anywhere, so "1 2" counts as numeric.
                Case " "c
                    Continue For
                Case Else
                    Return 0
            End Select
        Next

        ' A trailing exponent with no digits fails: "1e" returns 0.
        Return If(hasDigit, -1, 0)
    End Function

    Public Shared Function getNumToChi(ByRef lType As Integer, lNum As String) As String
        Dim I As Integer, Tmp As String, WkNo As String, mNum As Integer, mNum1 As Integer, mNum2 As String
        Dim A, B, ChrInt As Integer, LenNum As Integer

        ' Zero or non-numeric input yields two full-width spaces. Types 4, 7 and above leave WkNo
        ' empty.
        WkNo = "" : If Val(lNum) = 0 Then Return "　　"
        Select Case lType
            Case 0, 1, 2 : WkNo = "０一二三四五六七八九十"
            Case 3 : WkNo = "０１２３４５６７８９－"
            Case 5, 6 : WkNo = "零壹貳參肆伍陸柒捌玖拾"
        End Select

        Tmp = "" : A = lType : Select Case A
            Case 0 To 2, 5 To 6
                ChrInt = Val(lNum) : LenNum = Len(Format(ChrInt, ""))
                For I = 1 To LenNum
                    ' mNum is the current digit and mNum1 the next higher one. The unit for the
                    ' higher digit is prepended in this pass when that digit is nonzero.
                    mNum = ChrInt Mod 10 : mNum1 = Int((ChrInt Mod 100) / 10) : ChrInt = Int(ChrInt / 10)
                    B = lType : Select Case B
                        Case 0, 1, 5 To 6
                            If mNum <> 0 Then Tmp = Mid(WkNo, mNum + 1, 1) & Tmp
                            If ChrInt > 0 Then
                                If mNum1 = 0 Then
                                    ' A single zero marker stands for a run of zeros: type 1 with
                                    ' "205" gives 二百零五.
                                    If Len(Trim(Tmp)) > 0 AndAlso Mid(Tmp, 1, 1) <> "零" Then Tmp = "零" & Tmp
                                Else
                                    Select Case I
                                        Case 4 To 7 : If InStr(Tmp, "萬") = 0 Then Tmp = "萬" & Tmp
                                        Case 8 To 11 : If InStr(Tmp, "億") = 0 Then Tmp = "億" & Tmp
                                    End Select
                                    Select Case I Mod 4
                                        Case 1
                                            Tmp = Mid(WkNo, 11, 1) & Tmp : If LenNum = 2 AndAlso mNum1 = 1 Then I = I + 1
                                        Case 2 : Tmp = "百" & Tmp
                                        Case 3 : Tmp = "千" & Tmp
                                    End Select
                                End If
                            End If
                        Case 2
                            ' Type 2 maps each digit separately: "305" gives 三０五.
                            Tmp = Mid(WkNo, mNum + 1, 1) & Tmp
                    End Select
                Next
                If Len(Tmp) = 0 AndAlso ChrInt = 0 Then Tmp = Mid(WkNo, 1, 1)
            Case 3 : LenNum = Len(lNum)
                ' Type 3 maps each digit to its full-width form and "-" to "－"; any other
                ' character is dropped.
                For I = 1 To LenNum : mNum2 = Mid(lNum, I, 1)
                    If mNum2 >= "0" AndAlso mNum2 <= "9" Then
                        If sIs32B Then
                            Tmp = Tmp & Mid(WkNo, Val(Mid(lNum, I, 1)) + 1, 1)
                        Else
                            Tmp = Tmp & Mid(WkNo, Val(Mid(lNum, I, 1)) + 1, 1)
                        End If
                    Else
                        If mNum2 = "-" Then Tmp = Tmp & "－"
                    End If
                Next
        End Select
        Return Tmp
    End Function

    Public Shared Function getNumTransChi(ByRef lType As Integer, ByRef lNum As String) As String
        getNumTransChi = getNumToChi(lType, lNum)
    End Function

    Public Shared Function getNumTransChi(ByRef lType As Integer, ByRef lNum As Integer) As String
        ' Integer and Double overloads format with "0" first, so a Double is rounded to a whole
        ' number before conversion.
        getNumTransChi = getNumToChi(lType, Format(lNum, "0"))
    End Function

    Public Shared Function getNumTransChi(ByRef lType As Integer, ByRef lNum As Double) As String
        getNumTransChi = getNumToChi(lType, Format(lNum, "0"))
    End Function

    Public Shared Function getReverseString(ByRef lSou As String) As String
        Dim I As Integer, Tmp As String
        Tmp = "" : For I = Len(lSou) To 1 Step -1
            Tmp = Tmp & Mid(lSou, I, 1)
        Next
        getReverseString = Tmp
    End Function

#Region "程式執行完，正常結束及不正常結束的處理"
    Public Shared Sub sysPgmFail(ByVal lKind As Integer, ByVal lMsg As String)
        Dim I As Integer
        On Error Resume Next : setTimeTick(0)
        ' Nothing is reported when the file named by getQxeEncode's result has content.
        If comIO.getFileLen(getQxeEncode(2, "~|6665CE9S08hGrS8Z/WiAaUvUWNPy2jbwdsEansdezTxucMamEN3PpinU2Xq30nBvauAGN7rCywJ05195W897Dl6SGwAJg==")) > 0 Then Exit Sub
        If Len(lMsg) > 0 Then
            ' The report carries program id, user, host, MAC/IP, and the command and connection
            ' string passed through hideParm. It is logged, sent with comMail.SendLineMessage, and
            ' followed by itemProcCheck.
            lMsg = "PgmFail :" & gPgmId & ">" & sUserid & ":" & lMsg & ">" & Dns.GetHostName() & " : " & GetMacIp() & ":" & hideParm(sCommand & ":" & comDB.DBSet(1).connect) & ")"
            Call writeLog("sys:" & lMsg) : comMail.SendLineMessage("LINE_USER_ID_PLACEHOLDER", lMsg & "PgmFailA:" & Format(Now(), "HH")) : itemProcCheck(0)
        End If
        ' Kind 0 only reports. Any other kind writes a randomly named log, hides the first form
        ' and exits.
        If lKind = 0 Then Exit Sub
        comIO.writeFileText(getWorkPath() & getRandom(8) & ".log", lMsg)
        If Not IsNothing(firstForm) Then
            firstForm.TopMost = True : firstForm.Enabled = False
            firstForm.Visible = False : firstForm.ShowInTaskbar = False
        End If
        ' Before exit, runs sixty rounds of setSleep(30), calling itemProcCheck after each one.
        For I = 1 To 60 : comDB.setSleep(30) : itemProcCheck(0) : Next
        Environment.Exit(0)

    End Sub

    Public Shared Sub sysPgmEnd()
        Dim fileName1, procName
        On Error Resume Next
        sshowMsg = 2 : If Not IsNothing(firstForm) Then
            firstForm.Hide() : curForm.Hide()
            firstForm.ShowInTaskbar = False
        End If
        ' sIntFlag "Y" and SPgmEndMark 0 are set before any database work, as the existing note
        ' about the ini database requires.
        sIntFlag = "Y" : comDB.SPgmEndMark = 0 '避免java影響critical .ini dataBase
        If Len(gLiveFile) > 0 Then comIO.killFile(gLiveFile)
        ' Logout is skipped when login was bypassed (nsys) or gPgmErr is -1.
        If sGetUser <> -1 AndAlso gPgmErr <> -1 Then setLogout()
        comDB.executeSqlCommit()
        Select Case Now.Hour

            ' The longer 1800 timeout applies before 07:00 or from 22:00 on, for the temp-table
            ' cleanup that follows.
            Case Is < 7, Is >= 22 : comDB.DBTimeOut = 1800
            Case Else : comDB.DBTimeOut = 120
        End Select

        If Val(getCmdAssign("logseq")) > 0 Then
            Call updateProclog(5, CLng(Val(getCmdAssign("logseq"))), glogMsg)
        End If

        If Len(getCmdAssign("FSHFILE")) > 0 OrElse Len(getCmdAssign("LOGFIL")) > 0 Then
            fileName1 = getCmdAssign("FSHFILE")
            ' LOGFIL overrides FSHFILE as the target of the completion line.
            If Len(getCmdAssign("LOGFIL")) > 0 Then fileName1 = getCmdAssign("LOGFIL")
            comIO.writeFileText(fileName1, gFshLogText & " 完成時間:" & Format(Now(), "") & " 參數:" & hideParm(sCommand))
        End If
        ' Under Option Compare Text, any case of "xxx" at the start of sServerCer skips temp-table
        ' cleanup.
        Select Case Mid(sServerCer, 1, 3)
            Case "xxx"
            Case Else
                Call comDB.clearTempTable(1, comDB.gTmpPre)
                Call comDB.clearTempTable(1, comDB.gTmpPre2)
                Call comDB.clearTempTable(2, comDB.gTmpPre)
                Call comDB.clearTempTable(2, comDB.gTmpPre2)
                Call comDB.clearTempTableProc()
        End Select

        comDB.dataBaseClear()

        comDB.closeAllDataBase()

        If Len(gTmpFile) > 0 Then
            Dim I, nowDay
            ' Clears the work folders for today and the 14 previous day numbers, wrapping below 1
            ' by adding 31. On the 3rd this gives ~tmp03, 02, 01, then 31 down to 20.
            nowDay = Now.Day + 1
            If Len(Dir(gTmpFile & "*.xml")) > 0 Then Kill(gTmpFile & "*.xml")
            If Len(Dir(gTmpFile & "*.dat")) > 0 Then Kill(gTmpFile & "*.dat")
            If Len(Dir(gTmpFile & "*.tmp")) > 0 Then Kill(gTmpFile & "*.tmp")
            For I = 1 To 15
                Dim J As Integer = nowDay - I : If J <= 0 Then J = J + 31
                procName = getWorkPath() & "~tmp" & Format(J, "00")
                If Len(Dir(procName & "*.*")) > 0 Then Kill(procName & "*.*")
            Next
        End If
        ' processEnd runs last, after databases are closed and temp files removed.
        processEnd()

    End Sub
#End Region

End Class
