' Sets up the current user's access settings for the running program and supplies small numeric
' and id helpers. getCheckAssrit reads the user's active std10 row and, for a few maintenance
' programs, checks the rights requested on the command line against entries stored under the
' user's start function in std01; if no entry matches, it logs, mails, reports and ends the
' program. It then fills shared restriction strings, audit settings and command substitutions from
' the row's memo fields. The other methods unpack and pack integer dates, encode and decode
' base-70 and base-36 text, and build report ids. Option Compare Text makes the Select Case and
' InStr string comparisons here ignore case.
Option Compare Text

Imports garvavan.com.common
Imports garvavan.com.comDB
Imports garvavan.com.comGrid
Imports garvavan.com.comMail
Imports garvavan.com.comText

Partial Public Class subCom

    ''' <summary>
    ''' Must run after sUserid, gPgmId and sCommand are set, because the shared strings it fills
    ''' (sClsAssStr, sWrkAssStr, audit arrays, sOrgCommand) depend on them.
    ''' </summary>
    Public Shared Sub getCheckAssrit()
        Dim sWorkFun As String
        Dim gOKok As Integer
        ' Any runtime error below is ignored and execution continues with the next statement, so a
        ' failed lookup or out-of-range index silently leaves values unset.
        On Error Resume Next
        Dim lAudCt As Integer
        Dim lAut As Integer
        Dim gMtn As Integer
        With sCommand
        End With
        ' Single quotes in the user id are doubled so the id stays one SQL string literal.
        Call tableOpen(1, 91, "select * From std10 where userid='" & Replace(sUserid, "'", "''") & "' and status=0 ", "std10")
        Dim DtTable As DataTable = tableGetSource(91)
        ' With no active (status=0) row for the user nothing is set, so the shared restriction
        ' strings keep whatever values they already had.
        If DtTable Is Nothing OrElse DtTable.Rows.Count = 0 Then Exit Sub
        Dim DtRow As DataRow = DtTable.Rows(0)
        ' lRamMk stays -1 within this method, so the split branch further down runs whenever
        ' gMaintain is nonzero.
        Dim lRamMk As Integer = -1

        '== 檢查越權動作 ==
        If getCmdAssignInt("upwd") > 0 AndAlso getCmdAssignInt("sys") = 0 AndAlso getCmdAssignInt("adv") = 0 AndAlso (LCase(gPgmId) = "sd8300m" OrElse LCase(gPgmId) = "sd8301m") Then
        Else
            ' The rights check is skipped for automatic runs, for machines whose IP list contains
            ' either special IP, and when the SQueryNm command option is set.
            If gAutoMark = 0 AndAlso InStr(sComputerIPS, gSpcIP1) = 0 AndAlso InStr(sComputerIPS, gSpcIP2) = 0 AndAlso getCmdAssignInt(SQueryNm) = 0 Then
                If snoLog = 0 Then
                    Select Case gPgmId
                        Case "sd8300m", "sd8301m", "sdsql", "sd8250m"
                            Dim sString As String = "select * From std01 where funid='" & Trim(CStr(DtRow("startfunid"))) & "' "
                            Dim gProgmid As New DataGridView
                            gMtn = getCmdAssignInt("sys")
                            Dim gAdvan As Integer = getCmdAssignInt("adv")
                            Dim gAut As Integer = getCmdAssignInt("mtn")
                            Dim gSqlYN As Integer = getCmdAssignInt("syssql")
                            Dim gSafeM As Integer = getCmdAssignInt("sysmark")
                            Dim gPwd As Integer = getCmdAssignInt("upwd")
                            ' gMtn becomes the highest of the sys, adv, mtn and sysmark levels
                            ' requested, e.g. sys=1 and adv=3 give 3.
                            If gMtn < gAdvan Then gMtn = gAdvan
                            If gMtn < gAut Then gMtn = gAut
                            If gMtn < gSafeM Then gMtn = gSafeM
                            gProgmid.ColumnCount = 20
                            ' Table slot 52 holds the std01 row for the user's start function; its
                            ' content memo lists the allowed entries as SSP grid lines.
                            If tableOpen(1, 52, "select * From std01 where funid='" & Replace(Trim(CStr(DtRow("startfunid"))), "'", "''") & "' ", "std0") <> 0 Then
                                Dim DtOrRow As DataRow = tableGetSource(52).Rows(0)
                                Call memoStart(2, DtOrRow, "content")
                                Do While True
                                    ' Every SSP section is appended into the grid; an END mark or
                                    ' an empty mark ends the scan.
                                    Select Case memoGetMark(2, sWorkFun)
                                        Case "SSP"
                                            Call setGridDeFormat(99, gProgmid, sWorkFun)
                                        Case "END", ""
                                            Exit Do
                                    End Select
                                Loop
                                ' An entry passes when its type cell is 80, its text contains the
                                ' program id, at least one stored level is at least gMtn, and its
                                ' upwd and syssql values equal the requested ones exactly; the
                                ' first passing entry stops the search.
                                For I = 0 To (gProgmid.RowCount - 1)
                                    With gProgmid.Rows(I)
                                        If Val(.Cells(0).Value) = 80 Then
                                            Dim sProgmid As String = Trim(CStr(.Cells(1).Value))
                                            If Len(sProgmid) > 0 AndAlso InStr(1, sProgmid, gPgmId) > 0 Then
                                                If Val(getCmdItem("sys", sProgmid)) >= gMtn OrElse Val(getCmdItem("adv", sProgmid)) >= gMtn OrElse Val(getCmdItem("mtn", sProgmid)) >= gMtn OrElse Val(getCmdItem("sysmark", sProgmid)) >= gMtn Then
                                                    If Val(getCmdItem("upwd", sProgmid)) = gPwd AndAlso gSqlYN = Val(getCmdItem("syssql", sProgmid)) Then
                                                        gOKok = 1
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End With
                                Next
                                ' No passing entry means the request exceeds the user's rights: it
                                ' is logged, mailed and shown, and the program is ended.
                                If gOKok = 0 Then
                                    Call writeLog(gPgmId & " 越權處理" & Trim(CStr(DtRow("startfunid"))) & " >" & hideParm(sCommand) & ":" & sComputerIP)
                                    Call insertMail(0, "security@mail.example", gPgmId & " 越權處理", Trim(CStr(DtRow("startfunid"))) & ":" & hideParm(sCommand), "")
                                    Call itemProcCheck(0)
                                    MsgBox(" 越權處理:" & Trim(CStr(DtRow("startfunid"))) & hideParm(sCommand))
                                    Call sysPgmEnd()
                                End If
                            End If
                    End Select
                End If
            End If
        End If
        ' Second pass over the user's content1 memo; each mark stores its text into a shared
        ' setting, and END or an empty mark stops the loop.
        Call memoStart(3, DtRow, "content1")
        Do While True
            Select Case memoGetMark(3, sWorkFun)
                Case "END", ""
                    Exit Do
                Case "SQL1"
                    sFunAssStr = sWorkFun
                Case "SQL2"
                    sRptAssStr = sWorkFun
                Case "CLSID"
                    sClsAssID = sWorkFun
                Case "CLSSQL"
                    sClsAssStr = sWorkFun
                    If Len(sClsAssStr) > 0 Then
                        ' Inserting 0 as the first list element, e.g. " (3,7)" becomes " (
                        ' 0,3,7)".
                        sClsAssStr = getReplace(sClsAssStr, " (", " ( 0,")
                    End If
                Case "WRKID"
                    sWrkAssID = sWorkFun
                Case "WRKSQL"
                    sOrgAssStr = sWorkFun
                    ' sOrgAssStr always keeps the raw text, but unit mode 5 leaves sWrkAssStr
                    ' untouched.
                    If sUnitMode = 5 Then Continue Do
                    sWrkAssStr = sWorkFun
                    Select Case sUnitMode
                        Case 12, 35, 36
                            If InStr(sWrkAssStr, "(") > 0 Then
                                sWrkAssStr = getReplace(sWrkAssStr, "(", "(0,")
                            End If
                    End Select
                Case "MTNC"
                    ' A negative MTNC value is stored as code 0 with marker 1; a value such as 4
                    ' sets both to 4.
                    sAudCode = Val(sWorkFun)
                    sAudCodeMk = Val(sWorkFun)
                    If sAudCode < 0 Then
                        sAudCode = 0
                        sAudCodeMk = 1
                    End If
                Case "PARMSSP"
                    Dim sParmAss(,) As String = setArrayDeFormat(99, sWorkFun)
                    lAudCt = 0
                    ' Each non-empty key in column 0 is replaced by column 1 in sCommand, then the
                    ' key with every % written as ## is replaced too, so both spellings of a key
                    ' are substituted.
                    For I = 0 To sParmAss.GetLength(0) - 1
                        Dim value1 As String = sParmAss(I, 0)
                        Dim value2 As String
                        If Len(value1) > 0 Then
                            lAudCt = lAudCt + 1
                            value2 = sParmAss(I, 1)
                            sCommand = getReplace(sCommand, value1, value2) '替換 1.取最低 ()
                            value1 = getReplace(value1, "%", "##")
                            sCommand = getReplace(sCommand, value1, value2) '替換 2.取高階
                        End If
                    Next
                Case "CHKSSP"
                    Dim gHtmlArray(,) As String = setArrayDeFormat(99, sWorkFun)
                    lAudCt = 0
                    ' Audit slots 0 to 10 are recreated empty; each row's column 0 is the slot
                    ' number, and a number outside 0 to 10 makes that row's assignments fail and
                    ' be skipped.
                    ReDim sAudSendSql(10), sAudChkSql(10), sAudSendDD(10), sAudChkDD(10)
                    For I = 0 To gHtmlArray.GetLength(0) - 1
                        lAut = Val(gHtmlArray(I, 0))
                        sAudSendDD(lAut) = Val(gHtmlArray(I, 1))  '寄送時間
                        sAudChkDD(lAut) = Val(gHtmlArray(I, 2))   '檢核時間
                        sAudSendSql(lAut) = Trim(gHtmlArray(I, 3))  '寄送SQL
                        sAudChkSql(lAut) = Trim(gHtmlArray(I, 4))  '檢核SQL
                    Next
                    ' Slot 0 is the default: an empty send condition falls back to the MTNC code,
                    ' and slots 1 to 10 take slot 0's days and already parsed SQL wherever their
                    ' own are zero or empty.
                    If Len(sAudSendSql(0)) = 0 Then sAudSendSql(0) = Format(sAudCode, "")
                    sAudSendSql(0) = getDefSqlParse(1, "And", "code5", sAudSendSql(0))
                    sAudChkSql(0) = getDefSqlParse(1, "And", "code5", sAudChkSql(0))
                    For I = 1 To 10
                        sAudSendSql(I) = getDefSqlParse(1, "And", "code5", sAudSendSql(I))
                        sAudChkSql(I) = getDefSqlParse(1, "And", "code5", sAudChkSql(I))
                        If sAudSendDD(I) = 0 Then sAudSendDD(I) = sAudSendDD(0)
                        If sAudChkDD(I) = 0 Then sAudChkDD(I) = sAudChkDD(0)
                        If Len(sAudSendSql(I)) = 0 Then sAudSendSql(I) = sAudSendSql(0)
                        If Len(sAudChkSql(I)) = 0 Then sAudChkSql(I) = sAudChkSql(0)
                    Next
            End Select
        Loop
        ' A RAM command option overrides gMaintain, and unit mode 2 forces it to 1; gMaintain 0
        ' removes both class and work restrictions.
        If Len(getCmdAssign("RAM")) > 0 Then gMaintain = Val(getCmdAssign("RAM"))
        If sUnitMode = 2 Then gMaintain = 1
        If gMaintain = 0 Then
            sClsAssStr = ""
            sWrkAssStr = ""
        ElseIf lRamMk <> 0 Then
            '== 拆解 分類 ==
            Dim gRamtxt(,) As String
            If Len(Trim(sClsAssStr)) = 0 Then
                ' Only when no CLSSQL text was given is the class list built from clstext: rows 3
                ' and 7 give sClsAssID "3" and " And clsid In ( 0, 3, 7) ".
                gRamtxt = setArrayDeFormat(99, Trim(CStr(DtRow("clstext"))))
                lAudCt = 0
                For I = 0 To gRamtxt.GetLength(0) - 1
                    If Val(gRamtxt(I, 0)) > 0 Then
                        If Len(sClsAssID) = 0 Then sClsAssID = Format(Val(gRamtxt(I, 0)), "0")
                        sClsAssStr = sClsAssStr & ", " & Format(Val(gRamtxt(I, 0)), "0")
                    End If
                Next
                If Len(Trim(sClsAssStr)) > 0 Then
                    sClsAssStr = " And clsid In ( 0," & Mid(sClsAssStr, 2) & ") "
                End If
            End If
            '== 拆解 作業 ==
            If Len(Trim(sWrkAssStr)) = 0 Then
                ' Same construction as the class list, using wrktext, WRKID and the wrkid column.
                gRamtxt = setArrayDeFormat(99, Trim(CStr(DtRow("wrktext"))))
                lAudCt = 0
                For I = 0 To gRamtxt.GetLength(0) - 1
                    If Val(gRamtxt(I, 0)) > 0 Then
                        If Len(sWrkAssID) = 0 Then sWrkAssID = Format(Val(gRamtxt(I, 0)), "0")
                        sWrkAssStr = sWrkAssStr & ", " & Format(Val(gRamtxt(I, 0)), "0")
                    End If
                Next
                If Len(Trim(sWrkAssStr)) > 0 Then
                    sWrkAssStr = " And wrkid In ( 0," & Mid(sWrkAssStr, 2) & ")  "
                End If
            End If
        End If
        ' A positive WRKKD option puts the raw wrktext text straight into the In list, replacing
        ' any list built above.
        If Val(getCmdAssign("WRKKD")) > 0 Then
            If Len(Trim(CStr(DtRow("wrktext")))) > 0 Then sWrkAssStr = " And wrkid In (" & Trim(CStr(DtRow("wrktext"))) & ") "
        End If
        ' A work restriction that does not mention wrkid is dropped.
        If Len(sWrkAssStr) > 0 AndAlso InStr(1, sWrkAssStr, "wrkid") = 0 Then sWrkAssStr = ""
        ' sOrgCommand keeps the command after the PARMSSP substitutions.
        sOrgCommand = sCommand
    End Sub
    ''' <summary>
    ''' Splits a packed date by size: up to 199 is a year only; 200 to 19999 is year and month, e.g.
    ''' 11305 gives 113 and 5; 20000 to 1999999 is year, month, day, e.g. 1130507 gives 113, 5, 7.
    ''' </summary>
    Public Shared Sub getDateDeFormat(ByVal lDate As Integer, ByRef lYY As Integer, ByRef lMM As Integer, ByRef lDD As Integer)
        Select Case lDate
            Case 0 To 199
                lYY = lDate * 1
                lMM = 0
                lDD = 0
            Case 200 To 19999
                lYY = Int(lDate / 100)
                lMM = lDate Mod 100
                lDD = 0
            Case 19999 To 1999999
                lYY = Int(lDate / 10000)
                lMM = Int(lDate / 100) Mod 100
                lDD = lDate Mod 100
            Case Else
                ' Larger values keep only their last seven digits, so 20240507 becomes 240507 and
                ' gives 24, 5, 7.
                lDate = lDate Mod 10000000
                lYY = Int(lDate / 10000)
                lMM = Int(lDate / 100) Mod 100
                lDD = lDate Mod 100
        End Select
    End Sub
    ''' <summary>
    ''' Decodes text written by getFormatFix; text starting with a digit is read as a plain number.
    ''' </summary>
    Public Shared Function getValueLen(ByVal lText As String) As Integer
        Dim I As Integer
        Dim J As Double
        If Mid(lText, 1, 1) <= "9" Then
            getValueLen = Val(lText)
        Else
            Dim lLen As Integer = Len(lText)
            ' The first character carries the sign: codes above "_" count from "_" and make the
            ' result negative, otherwise it counts from "A".
            If Asc(Mid(lText, 1, 1)) > Asc("_") Then
                J = Asc(Mid(lText, 1, 1)) - Asc("_")
            Else
                J = Asc(Mid(lText, 1, 1)) - Asc("A")
            End If
            For I = 2 To lLen
                ' Each further character is a base-70 digit offset from "0": "Z=^" gives 25, then
                ' 25*70+13=1763, then 1763*70+46=123456.
                J = J * 70 + Asc(Mid(lText, I)) - Asc("0")
            Next
            If Asc(Mid(lText, 1, 1)) > Asc("_") Then J = -J
            getValueLen = J
        End If
    End Function
    ''' <summary>
    ''' Reads text whose first character counts from "A" (or from "_" above it) and whose other
    ''' characters are base-36 digits 0-9 and A-Z; "B12" gives 1*36*36+1*36+2=1334, and no sign is
    ''' applied.
    ''' </summary>
    Public Shared Function getValueLen2(ByVal lText As String) As Integer
        Dim I As Integer
        Dim J As Double
        If Mid(lText, 1, 1) <= "9" Then
            getValueLen2 = Val(lText)
        Else
            Dim lLen As Integer = Len(lText)
            If Asc(Mid(lText, 1, 1)) > Asc("_") Then
                J = Asc(Mid(lText, 1, 1)) - Asc("_")
            Else
                J = Asc(Mid(lText, 1, 1)) - Asc("A")
            End If
            For I = 2 To lLen
                J = J * 36
                If Asc(Mid(lText, I)) < 58 Then
                    J = J + (Asc(Mid(lText, I)) - 48)
                Else
                    J = J + (Asc(Mid(lText, I)) - 55)
                End If
            Next
            getValueLen2 = J
        End If
    End Function
    ''' <summary>
    ''' Formats a number with lFormat, and when the result is longer than the format's first section
    ''' it writes the number instead as that many base-70 characters that getValueLen can decode.
    ''' </summary>
    Public Shared Function getFormatFix(ByVal lText As Integer, ByVal lFormat As String) As String
        Dim I, lLen As Integer
        Dim lChk As Integer
        lChk = InStr(lFormat, ";")
        If lChk = 0 Then
            lLen = Len(lFormat)
        Else
            lLen = lChk - 1
        End If
        Dim sText As String = Format(lText, lFormat)
        Dim J As Double
        Dim sign As Integer
        ' Example: 123456 with "000" gives six characters, more than 3, so the digits 25, 13 and
        ' 46 are written as "I=^" and the first is shifted to "Z", giving "Z=^"; digits above the
        ' width are dropped.
        If Len(sText) > lLen Then
            J = lText
            If J < 0 Then
                sign = -1
                J = Math.Abs(J)
            End If
            sText = ""
            For I = 1 To lLen
                sText = Chr((J Mod 70 + 48)) & sText
                J = Int(J / 70)
            Next
            ' The first character is shifted by 47 for negative values and by 17 for positive
            ' ones, which is how getValueLen tells the sign.
            If sign Then
                sText = Chr(Asc(Mid(sText, 1, 1)) + 47) & Mid(sText, 2)
            Else
                sText = Chr(Asc(Mid(sText, 1, 1)) + 17) & Mid(sText, 2)
            End If
        End If
        Return sText
    End Function
    ''' <summary>
    ''' Builds a report id from a template; an empty template falls back to the three-argument
    ''' overload.
    ''' </summary>
    Public Shared Function getRptid(ByVal lType As Integer, ByVal lFunid As Long, ByVal lFunName As String, ByVal lFmt As String, ByVal lPage As Integer) As String
        If Len(Trim(lFmt)) = 0 Then
            getRptid = getRptid(lType, lFunid, lPage)
        Else
            Dim sReturn As String = lFmt
            Dim sTyp2 As String
            Select Case lType
                Case 0 To 9 '數字
                    sTyp2 = Format(lType, "0")
                Case 10 To 35 '大寫英文
                    sTyp2 = Chr(lType + 55)
                Case 36 To 51
                    ' Types 36 to 51 become the integer part of type/26 plus a letter, e.g. 40
                    ' gives "1O"; 10 to 35 give "A" to "Z".
                    sTyp2 = Format(Int(lType / 26), "0") & Chr(lType Mod 26 + 65)
                Case Else
                    sTyp2 = Format(lType, "0")
            End Select
            ' % is turned into ## before the function name is inserted, so a % inside the name is
            ' kept.
            sReturn = getReplace(sReturn, "%", "##") '預防 Funname
            sReturn = getReplace(sReturn, "#typ1#", Format(lType, ""))
            sReturn = getReplace(sReturn, "#typ2#", sTyp2) '字母
            sReturn = getReplace(sReturn, "#rptid#", Format(lFunid, "")) '功能
            sReturn = getReplace(sReturn, "#nm#", Trim(lFunName)) '功能
            sReturn = getReplace(sReturn, "#org#", Trim(sUserOrg)) '機關名稱
            Dim sYM As String = ""
            ' #ym# becomes "gHtmlYMF-gHtmlYM" when a different start month is set, otherwise just
            ' gHtmlYM.
            If gHtmlYMF > 0 AndAlso gHtmlYMF <> gHtmlYM Then sYM = setFormat(gHtmlYMF, "0000") & "-"
            sYM = sYM & setFormat(gHtmlYM, "0000")
            sReturn = getReplace(sReturn, "#ym#", sYM) '年月
            sReturn = getReplace(sReturn, "#rnd#", getRandom(10)) '隨機
            getRptid = sReturn
        End If
    End Function
    ''' <summary>
    ''' A preset gDefRptId is returned unchanged; otherwise the id is built from the type letter,
    ''' function number, page and the HDATE option, and lowercased.
    ''' </summary>
    Public Shared Function getRptid(ByVal lType As Integer, ByVal lFunid As Long, ByVal lPage As Integer) As String
        If Len(gDefRptId) > 0 Then
            getRptid = gDefRptId
        Else
            Dim lRetn As String
            Select Case lType
                Case 0 To 9
                    lRetn = Format(lType, "0")
                Case 10 To 35
                    lRetn = Chr(lType + 55)
                Case 36 To 51
                    lRetn = Format(Int(lType / 26), "0") & Chr(lType Mod 26 + 65)
                Case Else
                    lRetn = Format(lType, "0")
            End Select
            ' HDATE 0: type prefix, three-digit function number and page id; unit modes 7, 10 and
            ' 11 add the page id only for pages above 0, e.g. type 12, function 5, page 0 gives
            ' "c005".
            Dim lVal As Double = Val(getCmdItem("HDATE", sCommand2))
            If lVal = 0 Then
                lRetn = lRetn & Format(lFunid, "000")
                Select Case sUnitMode
                    Case 7, 10, 11
                        If lPage > 0 Then lRetn = lRetn & getPageId(lPage)
                    Case Else
                        lRetn = lRetn & getPageId(lPage)
                End Select
            Else
                ' HDATE 100 to 110 drops the type prefix; HDATE 10 to 19 gives "<last
                ' digit>_<org>_<ym>_<function>", omitting the digit part when the last digit is 0,
                ' e.g. HDATE 13 and function 42 give "3_<org>_<ym>_42".
                If lVal >= 100 AndAlso lVal <= 110 Then
                    lRetn = Format(lFunid, "000")
                    If lPage > 0 Then lRetn = lRetn & getPageId(lPage)
                ElseIf lVal >= 10 AndAlso lVal <= 19 Then
                    If Val(getCmdItem("HDATE", sCommand2)) Mod 10 = 0 Then
                        lRetn = ""
                    Else
                        lRetn = setFormat(CDbl(getCmdItem("HDATE", sCommand2)) Mod 10, "0") & "_"
                    End If
                    '== 單位代碼
                    If Len(sUserOrg) > 0 Then
                        lRetn = lRetn & sUserOrg & "_"
                    End If
                    If gHtmlYMF > 0 AndAlso gHtmlYMF <> gHtmlYM Then lRetn = lRetn & setFormat(gHtmlYMF, "0000") & "-"
                    lRetn = lRetn & setFormat(gHtmlYM, "0000") & "_" & Format(lFunid, "")
                Else
                    ' Other HDATE values add "_" and gHtmlYM when its month part is nonzero.
                    lRetn = lRetn & Format(lFunid, "000")
                    If lPage > 0 Then lRetn = lRetn & getPageId(lPage)
                    If gHtmlYM Mod 100 > 0 Then lRetn = lRetn & "_" & Format(gHtmlYM, "")
                End If
            End If
            ' Output device 2 gets a random suffix in brackets, so repeated ids differ.
            If sysPrint.comCurDevice = 2 Then lRetn = lRetn & "(" & getRandom(2) & ")"
            Return LCase(lRetn)
        End If
    End Function
    Public Shared Function getDateCompress() As Integer
        Return getDateCompress(0)
    End Function
    ''' <summary>
    ''' Packs the current date as (year mod dateCompMk)*10000+month*100+day in the layout
    ''' getDateDeFormat reads; lPlus is added to this packed number, not as calendar days.
    ''' </summary>
    Public Shared Function getDateCompress(ByVal lPlus As Integer) As Integer
        Return CInt((sDateYY Mod dateCompMk) * 10000.0 + sDateMM * 100 + sDateDD + lPlus)
    End Function
End Class
