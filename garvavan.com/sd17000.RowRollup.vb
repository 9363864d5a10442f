' Rolls the values of one field id and one date up through a hierarchy of five code dimensions,
' and rebuilds month totals from daily rows. sd1700_P410_Proc loads the date's rows into the
' shared gComAmt array and sets gComCnt1. sd1700_P413_Compute builds rolled-up rows for every
' defined code range, level by level. sd1700_P415_Write compares each row's stored value (amt2)
' with its computed value (amt1), then updates, bulk inserts, marks or reports the difference, and
' copies related-field data in gM03. P413 and P415 read gComAmt and gComCnt1 as P410 leaves them,
' so P410 runs first for the same field and date, while sd1700_P420_ProcMonth works on the table
' alone.
Option Compare Text

Partial Public Class sd17000
    Inherits stdForm

    '統計第二階段-維度計算
    Public Sub sd1700_P410_Proc(lType As Integer, lFile As String,
                                lYY As String, lMM As String, lDD As String)
        Dim lRs As DataRow
        Dim lcnt As Integer
        Dim lsql As String
        Dim lwCode As Boolean
        Dim lccnt As Integer
        Dim lyy2 As Integer
        Dim lmm2 As Integer
        Dim lAlign As Integer
        Dim ldd2 As Integer
        Dim li As Integer
        Dim lnoCnt As Integer
        Dim ltrueCnt As Integer
        Dim lrs2 As DataTable
        Dim lwhere() As String
        Dim lfor As Integer
        Dim i1 As Integer
        ' Loads the date's rows into gComAmt, one TypeCompute per row indexed from 1, with
        ' gComCnt1 as the row count; the later steps read only this array.
        gComCnt1 = 0
        gComCnt2 = 0
        ' gMinusMk is -1 only when FMinMk is checked together with fChk or fTransChk, otherwise 0.
        If FMinMk.Checked = True AndAlso (fChk.Checked = True OrElse fTransChk.Checked = True) Then
            gMinusMk = -1
        Else
            gMinusMk = 0
        End If
        ' With no code definitions in any of the five dimensions there is nothing to roll up;
        ' gComCnt1 stays 0, which makes P413 and P415 return at once.
        If gCodeCnt(1) = 0 AndAlso gCodeCnt(2) = 0 AndAlso gCodeCnt(3) = 0 AndAlso gCodeCnt(4) = 0 AndAlso gCodeCnt(5) = 0 Then
            Exit Sub
        End If
        ltrueCnt = 0
        lnoCnt = 0
        gComCnt1 = 0
        li = 1
        lAlign = 0
        lcnt = gWFldid
        lyy2 = Val(lYY)
        lmm2 = Val(lMM)
        ldd2 = Val(lDD)
        lYY = setFormat(lYY, "0")
        lMM = setFormat(lMM, "0")
        lDD = setFormat(lDD, "0")
        ' lwhere(1) stays unset, so in the usual case the loop below runs once with no extra
        ' filter.
        ReDim lwhere(1)
        ' Both arrays are rebuilt here and grown with ReDim Preserve per chunk; slot 0 is never
        ' filled because lAlign starts at 1.
        ReDim gComAmt(10)
        ReDim gComIdx1(10)
        ' The count uses the same filters as the row query below: num nonzero or transdate set,
        ' plus gCodeAFldSql.
        lsql = "select count(*) from " & lFile & gM02With & " where fldid=" & Format(gWFldid, "0") & " and yy=" & lYY & " and mm=" & lMM & " and dd=" & lDD
        lsql = lsql & " and (num<>0 or transdate>0)  " & gCodeAFldSql
        tableOpen(1, 58, lsql, lFile)
        lRs = tableGetSource(58).Rows(0)
        ' Above 10000 matching rows the load is split into one query per distinct (code1, code2,
        ' code3) group and li becomes the group count; e.g. 3 groups give lwhere(1..3) and three
        ' passes of the loop.
        If lRs(0) > 10000 Then
            lsql = "select code1, code2,code3, count(*) from " & lFile & gM02With & " where fldid=" & Format(gWFldid, "0") & " and yy=" & lYY & " and mm=" & lMM & " and dd=" & lDD
            lsql = lsql & " and (num<>0 or transdate>0)  " & gCodeAFldSql
            lsql = lsql & " group by code1,code2,code3 order by code1,code2,code3 "
            tableOpen(1, 58, lsql, gM02)
            lrs2 = tableGetSource(58)
            ReDim lwhere(lrs2.Rows.Count + 1)
            li = 0
            For Each lRs In lrs2.Rows
                li = li + 1
                lwhere(li) = " and code1=" & Format(lRs(0), "0") & " and  code2=" & Format(lRs(1), "0") & " and  code3=" & Format(lRs(2), "0")
            Next
        End If
        ' Each pass appends its rows after those of earlier passes; lAlign keeps counting across
        ' passes, so indexes stay unique and contiguous.
        For lfor = 1 To li
            lsql = "select num,code1,code2,code3,code4,code5,transdate as trsdt1,premk,postmk from " & lFile & gM02With & " where fldid=" & Format(gWFldid, "0") & " and yy=" & lYY & " and mm=" & lMM & " and dd=" & lDD
            lsql = lsql & " and (num<>0 or transdate>0)  " & gCodeAFldSql & lwhere(lfor)
            lsql = lsql & " order by code1,code2,code3,code4,code5"
            tableOpen(1, 58, lsql, gM02)
            lrs2 = tableGetSource(58)
            gComCnt1 = gComCnt1 + lrs2.Rows.Count
            ' Ten spare slots are kept beyond the running count.
            ReDim Preserve gComAmt(gComCnt1 + 10)
            ReDim Preserve gComIdx1(gComCnt1 + 10)
            ' The progress text shows the field id, year/month, rows loaded so far and the chunk
            ' number, plus the write counters once any exist.
            errMsg.Text = "複分類資料累計中 (" & Format(gWFldid, "0") & " - " & lYY & "/" &
                        lMM & " 筆數:" & Format(gComCnt1, "") & " /" & Format(lfor, "")

            If gInsCnt > 0 OrElse gFldCnt > 0 Then errMsg.Text = errMsg.Text & "  寫檔次數: " & Format(gInsCnt, "#") & "." &
                        Format(gFldCnt, "#") & "." & Format(gDelCnt, "#")
            errMsg.Text = errMsg.Text & " )"
            If Not IsNothing(gRunForm) Then gRunForm.setMessage(2, errMsg.Text)
            setMessage(2, errMsg.Text)
            For Each lRs In lrs2.Rows
                lAlign = lAlign + 1
                gComIdx1(lAlign) = lAlign
                gComAmt(lAlign) = New TypeCompute
                With gComAmt(lAlign)
                    .trsDt = lRs(6)
                    ' For lType 2 with gTrsCheckMk set, a row with transdate 0 takes sDate, so
                    ' below it counts as dated and its amt1 starts equal to its stored value.
                    If lType = 2 AndAlso gTrsCheckMk > 0 AndAlso .trsDt = 0 Then .trsDt = sDate
                    .amt2 = lRs(0)
                    .premk = sd17000_P420_GetMark(lRs("premk"), lRs("postmk"), .trsDt)
                    ' premk2 keeps the mark as first computed; P415 rewrites premk only when the
                    ' two differ.
                    .premk2 = .premk
                    ' Tracks the widest fraction in gFldPosLen. For example, 3.125 leaves 0.125,
                    ' which formats as "0.125": its length of 5 minus 2 gives 3 digits. Int
                    ' floors, so -3.125 leaves 0.875. The format keeps at most six decimals.
                    If Int(.amt2) <> .amt2 Then
                        lccnt = Len(Format(.amt2 - Int(.amt2), "0.######")) - 2
                        If gFldPosLen < lccnt Then gFldPosLen = lccnt
                    End If
                    ' amt2 holds the stored value and amt1 the value to be written. Only dated
                    ' rows start with amt1 equal to amt2.
                    If .trsDt <> 0 Then .amt1 = .amt2
                    If .trsDt = 0 Then
                        lnoCnt = lnoCnt + 1
                    Else
                        ltrueCnt = ltrueCnt + 1
                    End If
                    For i1 = 1 To 5
                        .code(i1) = lRs(i1)
                    Next i1
                End With
                ' A user break leaves the sub at once, skipping the commit below.
                If stdForm.getBreak Then Exit Sub
            Next lRs
        Next lfor
        ' When rows exist but none has a transdate, gComCnt1 is zeroed so the later steps do
        ' nothing. For lType 1 with a nonzero month, the date's transdate=0 rows also get the
        ' getDelM02Val update. A date with no rows at all keeps gComCnt1 at 0 anyway.
        If lnoCnt > 0 And ltrueCnt = 0 Then
            Select Case lType
                Case 1
                    gComCnt1 = 0
                    If lmm2 > 0 Then
                        lsql = "update " & lFile & getDelM02Val("") & " where fldid=" & Format(gWFldid, "0") & " and yy=" & lYY & " and mm=" & lMM & " and dd=" & lDD
                        lsql = lsql & " and transdate=0 " & gCodeAFldSql
                        executeSqlBatch(lsql)
                    End If
                Case 2
                    gComCnt1 = 0
            End Select
        End If
        executeSqlCommit(1)
        Exit Sub
errExit1:
        sysStdMsg("E000", "sd1700 p410_proc err::" & Err.Description)
        Resume Next
    End Sub
    Public Sub sd1700_P413_Compute(lType As Integer, lFile As String,
                                     lYY As String, lMM As String, lDD As String)
        Dim i, i1, i2, lcnt1, lcnt2 As Integer
        Dim v1, v2 As Integer
        Dim lb As Integer
        Dim ld As Double
        Dim ldd1 As Double
        Dim lAmt As TypeCompute
        On Error GoTo errExit1
        ' For every level from gMaxLvl down to 0 and every dimension from 5 to 1, each loaded row
        ' whose code in that dimension falls in a definition's valFrom..valTo range yields a copy
        ' carrying the definition's codeVal; the copy goes through gComNew to
        ' sd1700_P410_InsertData.
        If gComCnt1 = 0 Then Exit Sub
        For lb = gMaxLvl To 0 Step -1
            For lcnt1 = 5 To 1 Step -1
                If gCodeCnt(lcnt1) > 0 Then
                    ' lcnt2 first counts this level's definitions plus one to size the buffers:
                    ' 2000 rows and 3 definitions give 2000 * 4 = 8000 slots, capped at 1048576.
                    lcnt2 = 0
                    gComCnt2 = 0
                    gComCur = 1
                    gComPos = 1
                    lcnt2 = 1
                    For i1 = gCodeCnt(lcnt1) To 1 Step -1
                        If gCodeDef(lcnt1, i1).level = lb Then
                            lcnt2 = lcnt2 + 1
                        End If
                    Next i1
                    ldd1 = gComCnt1 * lcnt2
                    If ldd1 > 1048576 Then ldd1 = 1048576
                    ReDim gComAdd(ldd1)
                    ReDim gComIdx2(ldd1)
                    ' code(6) and code(7) carry the dimension and the level plus one (level 0
                    ' gives 1); P415 copies code(6) into gLvl11.
                    gComNew.code(6) = lcnt1
                    gComNew.code(7) = lb + 1
                    ' Built rows start with amt2 = 0, transdate 0 and empty marks; only amt1, the
                    ' marks and the codes come from the source row.
                    gComNew.amt2 = 0
                    gComNew.trsDt = 0
                    gComNew.premk = ""
                    gComNew.premk2 = ""
                    For i1 = gCodeCnt(lcnt1) To 1 Step -1
                        If gCodeDef(lcnt1, i1).level = lb Then
                            v1 = gCodeDef(lcnt1, i1).valFrom
                            v2 = gCodeDef(lcnt1, i1).valTo
                            For i = 1 To gComCnt1
                                With gComAmt(i)
                                    Select Case .code(lcnt1)
                                        ' The range includes both ends: a definition of 100 to 199
                                        ' takes codes 100 and 199 but not 200.
                                        Case v1 To v2
                                            ' lcnt2 is reused as a flag: -1 means at least one row
                                            ' matched, so the buffered rows are merged after all
                                            ' of this level's definitions.
                                            lcnt2 = -1
                                            For i2 = 1 To 5
                                                gComNew.code(i2) = .code(i2)
                                                ' lowCode keeps the source row's codes from before
                                                ' the replacement on the next line; P415's
                                                ' related-field step compares code with lowCode to
                                                ' find the source row.
                                                gComNew.lowCode(i2) = .code(i2)
                                            Next i2
                                            gComNew.code(lcnt1) = gCodeDef(lcnt1, i1).codeVal
                                            gComNew.amt1 = .amt1
                                            gComNew.premk = .premk
                                            gComNew.premk2 = .premk2
                                            sd1700_P410_InsertData()
                                    End Select
                                End With
                            Next i
                        End If
                    Next i1
                    If lcnt2 = -1 Then
                        i1 = sd1700_P410_MerageData()
                    End If
                End If
            Next lcnt1
            ' A user break is checked once per level, after all five dimensions.
            If stdForm.getBreak Then Exit Sub
        Next lb
        Exit Sub
errExit1:
        sysStdMsg("E000", "sd1700 p413_comptue err::" & Err.Description)
        ' The handler logs the error and resumes at the statement after the failing one, so the
        ' pass continues.
        Resume Next
    End Sub

    Public Function sd1700_P415_Write(lType As Integer, lFile As String,
                                   lYY As String, lMM As String,
                                   lDD As String) As Integer
        Dim i, i1, i2 As Integer
        Dim lRet As Integer
        Dim lcnt As Integer
        Dim lsql, lwhere, lnowhere As String
        Dim lm, ld, ly As Integer
        Dim ldelCnt, ldel As Integer
        Dim lerrMsg As String
        Dim lerrCnt As Integer
        Dim lset, lyy1, ldd2 As String
        Dim lEqMk As Integer
        Dim lrs As DataTable
        Dim lAmt As TypeCompute
        Dim rr() As Boolean
        Dim lr As Integer
        Dim lwCnt As Integer

        ' Returns the number of rows reported as mismatched for lType 2; other types, early exits
        ' and the error path return 0.
        lerrCnt = 0
        On Error GoTo errExit1
        If gCodeCnt(1) = 0 AndAlso gCodeCnt(2) = 0 AndAlso gCodeCnt(3) = 0 AndAlso gCodeCnt(4) = 0 AndAlso gCodeCnt(5) = 0 Then
            sd1700_P415_Write = 0
            Exit Function
        End If
        sd1700_P415_Write = 0

        If gComCnt1 <= 0 Then Exit Function
        ldelCnt = 0
        lcnt = gWFldid
        ly = Val(lYY)
        lm = Val(lMM)
        ld = Val(lDD)
        lYY = setFormat(lYY, "0")
        lMM = setFormat(lMM, "00")
        lDD = setFormat(lDD, "00")
        lerrMsg = gFunId & "複分類資料累計中(" & Format(gWFldid, "0") & "-" &
                      lYY & "/" & lMM & " 筆數:" & Format(gComCnt1, "")

        ' Inserted rows go through bcpGenFile, bcpWriteRow and, after the loop, bcpShell, while
        ' updates go through executeSqlBatch.
        Call bcpGenFile(92, lFile, "", "")
        For i = 1 To gComCnt1
            With gComAmt(i)
                gLvl11 = .code(6)
                ' Values closer than gMinValue2 count as unchanged: if gMinValue2 were 0.0001,
                ' then 12.00004 against 12 writes nothing except a changed mark.
                If System.Math.Abs(.amt2 - .amt1) < gMinValue2 Then
                    ' Under Option Compare Text this comparison ignores letter case, so a mark
                    ' that changed only in case is not rewritten.
                    If gProcMarkMk > 0 AndAlso .premk <> .premk2 Then
                        gFldCnt = gFldCnt + 1
                        lsql = "update " & lFile & " set premk='" & Replace(.premk, "'", "''") & "' "
                        lsql = lsql & " where fldid=" & Format(gWFldid, "0") & " and yy=" & lYY & " and mm=" & lMM & " and dd=" & lDD
                        For i1 = 1 To 5
                            lsql = lsql & " and code" & Format(i1, "") & "=" &
                                           Format(.code(i1), "0")
                        Next i1
                        executeSqlBatch(lsql)
                    End If
                    GoTo lblx1
                Else
                    ' For a stored value of 0, which every row built in P413 starts with, lType 1
                    ' bulk inserts the row with num = amt1 and transdate 0; every other type skips
                    ' it.
                    If .amt2 = 0 Then
                        Select Case lType
                            Case 2
                                GoTo lblx1
                            Case 1
                                If Len(.premk) = 0 Then .premk = " "
                                gInsCnt = gInsCnt + 1
                                gBcpRow = gBcpDs.NewRow()
                                gBcpRow("fldid") = gWFldid
                                gBcpRow("yy") = ly
                                gBcpRow("mm") = lm
                                gBcpRow("dd") = ld
                                gBcpRow("code1") = .code(1)
                                gBcpRow("code2") = .code(2)
                                gBcpRow("code3") = .code(3)
                                gBcpRow("code4") = .code(4)
                                gBcpRow("code5") = .code(5)
                                gBcpRow("num") = .amt1
                                gBcpRow("premk") = ""
                                gBcpRow("postmk") = ""
                                gBcpRow("transdate") = 0
                                Call bcpWriteRow(gBcpRow)
                                ' gBcpDs is cleared after every 300th inserted row, e.g. at
                                ' gInsCnt 300, 600 and 900.
                                If gInsCnt Mod 300 = 0 Then
                                    gBcpDs.Clear()
                                End If
                                GoTo lblx1
                            Case Else
                                GoTo lblx1
                        End Select
                    End If
                    ' A changed value is written only for lType 1 and reported only for lType 2;
                    ' types 3, 4 and 5 skip it.
                    Select Case lType
                        Case 3
                            GoTo lblx1
                        Case 4
                            GoTo lblx1
                        Case 5
                            GoTo lblx1
                        Case 1
                            If Len(.premk) = 0 Then .premk = " "
                            ' A changed nonzero value is updated in place when gFUpdate is set,
                            ' the row has no transdate, or gWAutoForec is nonzero. num is
                            ' formatted with one to eight decimals, e.g. 12.5 stays 12.5 and 3
                            ' becomes 3.0.
                            If gFUpdate = True OrElse .trsDt = 0 OrElse gWAutoForec <> 0 Then
                                If .amt1 <> 0 Then
                                    gFldCnt = gFldCnt + 1
                                    lsql = "update " & lFile & " set num=" & Format(.amt1, "0.0#######")
                                    If Len(.premk) > 0 Then
                                        lsql = lsql & ",premk='" & Replace(.premk, "'", "''") & "' "
                                    End If
                                    lsql = lsql & " where fldid=" & Format(gWFldid, "0") & " and yy=" & lYY & " and mm=" & lMM & " and dd=" & lDD
                                    For i1 = 1 To 5
                                        lsql = lsql & " and code" & Format(i1, "") & "=" &
                                                   Format(.code(i1), "0")
                                    Next i1
                                    executeSqlBatch(lsql)
                                    GoTo lblx1
                                End If
                            End If
                            ' A computed value of 0 gets the getDelM02Val update whatever the
                            ' flags. A nonzero value on a dated row with none of the flags set is
                            ' left as stored.
                            If .amt1 = 0 Then
                                ldelCnt = ldelCnt + 1
                                gDelCnt = gDelCnt + 1
                                lsql = "update " & lFile & getDelM02Val("") & " where fldid=" & Format(gWFldid, "0")
                                lsql = lsql & " and yy=" & lYY & " and mm=" & lMM & " and dd=" & lDD
                                For i1 = 1 To 5
                                    lsql = lsql & " and code" & Format(i1, "") & "=" &
                                                   Format(.code(i1), "0")
                                Next i1
                                executeSqlBatch(lsql)
                            End If
                        Case 2
                            ' A dated row whose computed value is nonzero and differs from the
                            ' stored one goes to sd1700_P415_ErrorReport with its index and
                            ' year/month, and is counted in the return value.
                            If .trsDt > 0 AndAlso .amt1 <> 0 Then
                                lerrCnt = lerrCnt + 1
                                sd1700_P415_ErrorReport(.amt2, .amt1, Format(i, ""), lYY & "/" & lMM)
                            End If
                    End Select
                End If
lblx1:
            End With
            If stdForm.getBreak Then
                Exit Function
            End If
            Select Case lType
                Case 1
                    ' Every 500 rows lType 1 shows progress and commits the batch, so a long run
                    ' commits in steps.
                    If (i Mod 500 = 0 AndAlso lType = 1) Then
                        If Not IsNothing(gRunForm) Then gRunForm.setMessage(2, lerrMsg & " IO次數:" & Format(gInsCnt, "#") & "." &
                                                                    Format(gFldCnt, "#") & "." & Format(gDelCnt, "#") & ")")
                        executeSqlCommit()
                    End If
            End Select
        Next i
        executeSqlCommit()
        bcpShell()
        sd17000_setProcMsg()
        '處理關連欄位
        If gWRelCnt > 0 AndAlso (gComCnt1 > 1) AndAlso (lType = 1) Then
            For lwCnt = 1 To gWRelCnt
                ' rr(i) marks rows already copied or not eligible, so later passes skip them.
                ReDim rr(gComCnt1)
                lset = Format(gWRelFld(lwCnt, 0), "0")
                ' There are up to three passes. A row whose source row in gM03 is missing may find
                ' it in a later pass, because an insert in an earlier pass can create it. A pass
                ' that handles no row ends the loop.
                For lr = 1 To 3
                    ldel = 0
                    For i = 1 To gComCnt1
                        lAmt = gComAmt(i)
                        lEqMk = 0
                        For i1 = 1 To 5
                            ' A row is eligible only when all five gWCodeType entries equal the
                            ' related field's, and it counts as rolled up when some code differs
                            ' from a positive lowCode.
                            If gWCodeType(i1) <> gWRelFld(lwCnt, i1) Then
                                lEqMk = False
                                Exit For
                            End If
                            If lAmt.code(i1) <> lAmt.lowCode(i1) AndAlso lAmt.lowCode(i1) > 0 Then
                                lEqMk = -1
                            End If
                        Next
                        ' lEqMk is an Integer, so False stores 0, which the check below treats as
                        ' skip.
                        If lEqMk <> 0 Then
                            If rr(i) = True Then
                                lEqMk = False
                            End If
                        Else
                            rr(i) = True
                        End If
                        If lEqMk = 0 Then GoTo lblx21
                        ' Counts the related field's gM03 rows at the source codes; without one
                        ' there is nothing to copy yet.
                        lsql = "select count(*) from " & gM03 & " where fldid=" & lset & " and yy=" & lYY & " and mm=" & lMM & " and dd=" & lDD
                        For i1 = 1 To 5
                            lsql = lsql & " and code" & Format(i1, "") & "=" & Format(lAmt.lowCode(i1), "0")
                        Next i1
                        tableOpen(1, 55, lsql, gM03)
                        If tableGetSource(55).Rows(0)(0) > 0 Then
                            rr(i) = True
                            ldel = ldel + 1
                            gInsCnt = gInsCnt + 1
                            ' The delete removes data at the rolled-up codes only where it differs
                            ' from the source row's data (the exists clause), and only rows with
                            ' transdate 0 unless fUpdate is checked.
                            lsql = "delete from " & gM03
                            lwhere = " where fldid=" & lset & " and yy=" & lYY & " and mm=" & lMM & " and dd=" & lDD
                            lnowhere = " and exists (select fldid from " & gM03 & " b where fldid=" & lset & " and yy=" & lYY & " and mm=" & lMM & " and dd=" & lDD
                            For i1 = 1 To 5
                                lwhere = lwhere & " and code" & Format(i1, "") & "=" & Format(lAmt.code(i1), "0")
                                lnowhere = lnowhere & " and code" & Format(i1, "") & "=" & Format(lAmt.lowCode(i1), "0")
                            Next i1
                            If Not fUpdate.Checked Then
                                lwhere = lwhere & " and transdate=0 "
                            End If
                            lsql = lsql & lwhere & lnowhere & " and stm03.data<>b.data ) "
                            executeSqlBatch(lsql)
                            ' The insert copies the source row's data to the rolled-up codes with
                            ' transdate 0, only when no row exists there; a matching row kept by
                            ' the delete stays as it is.
                            lsql = "insert into " & gM03 & " (fldid,code1,code2,code3,code4,code5,yy,mm,dd,data,transdate ) select fldid"
                            lwhere = " where fldid=" & lset & " and yy=" & lYY & " and mm=" & lMM & " and dd=" & lDD
                            lnowhere = " and not exists (select fldid from " & gM03 & "  where fldid=" & lset & " and yy=" & lYY & " and mm=" & lMM & " and dd=" & lDD
                            For i1 = 1 To 5
                                lsql = lsql & "," & Format(lAmt.code(i1), "0")
                                lwhere = lwhere & " and code" & Format(i1, "") & "=" & Format(lAmt.lowCode(i1), "0")
                                lnowhere = lnowhere & " and code" & Format(i1, "") & "=" & Format(lAmt.code(i1), "0")
                            Next i1
                            lsql = lsql & ",yy,mm,dd,data,0 from " & gM03
                            lsql = lsql & lwhere & lnowhere & " )"
                            executeSqlBatch(lsql)
                        End If
lblx21:
                    Next i
                    ' Each pass is committed before the next one counts gM03 again.
                    executeSqlCommit()
                    If ldel = 0 Then
                        Exit For
                    End If
                Next lr
                executeSqlCommit()
                setMessage(2, lerrMsg & Format(gInsCnt, "#") & "." &
                               Format(gFldCnt, "#") & ")." & Format(gDelCnt, "#") & ")")
            Next lwCnt
        End If

        sd17000_setProcMsg()
        If Not IsNothing(gRunForm) Then gRunForm.setMessage(2, "資料庫複分類資料累加處理完成 (" & Format(gWFldid, "0") & " - " & lYY & "/" &
                                                    lMM & " ) !")
        setMessage(2, "資料庫複分類資料累加處理完成 (" & Format(gWFldid, "0") & " - " & lYY & "/" &
                       lMM & " ) !")
        executeSqlCommit()
        sd1700_P415_Write = lerrCnt
        Exit Function
errExit1:
        ' On error the message goes to setMessage level 9; a dialog follows when sshowMsg is 0,
        ' otherwise sysPgmEnd runs.
        setMessage(9, "sd1700p415wrtie" & Err.Description)
        If sshowMsg = 0 Then
            MsgBox(Err.Description)
        Else
            sysPgmEnd()
        End If
        Exit Function
    End Function

    Public Sub sd1700_P416_PrintTail()
        gPrt.setBotLine(3)
    End Sub


    '計算月累計資料
    Public Sub sd1700_P420_ProcMonth(lType As Integer, lFile As String,
                                 lYY As String, lMM As String, lDD As String)
        Dim lrs As DataTable
        Dim lrow As DataRow
        Dim lsql As String
        Dim lField As String
        Dim lWhere As String
        Dim lMonth As String
        Dim lcount As Integer
        Dim lfile1, lfile2 As String
        Dim i As Integer
        On Error GoTo errExit1

        ' Pending batched statements are committed before the month rows are rebuilt.
        executeSqlCommit()

        ' lMM only guards entry; the months rebuilt are all months of year lYY found in the table.
        If Val(lMM) = 0 OrElse Val(lYY) <= 0 Then
            Exit Sub
        End If
        If Not IsNothing(gRunForm) Then gRunForm.setMessage(1, "統計項月資料累加處理中(" & Format(gWFldid, "0") & " - " & lYY & " ) !")
        setMessage(1, "統計項月資料累加處理中(" & Format(gWFldid, "0") & " - " & lYY & " ) !")

        lfile1 = "insert Into " & lFile & " ( fldid, code1, code2, code3, code4, code5, yy, mm, dd, num, premk, postmk,transdate )  "
        ' Lists each month of the year that has daily rows (mm>0 and dd>0).
        lsql = "select mm from " & lFile & " where fldid=" & Format(gWFldid, "0") & " and yy = " & Format(Val(lYY), "0") & " and mm>0 and dd>0 "
        lsql = lsql & " group by mm"
        tableOpen(1, 55, lsql, lFile)
        lrs = tableGetSource(55)
        i = 1
        For Each lrow In lrs.Rows
            lMonth = Format(lrow("mm"), "0")
            ' Unless fYearUpdate is checked, a month whose dd=0 rows include one with a transdate
            ' is left alone; with fYearUpdate checked, i stays 1 and every month is rebuilt.
            If fYearUpdate.Checked = False Then
                i = 1
                lsql = "select count(*) from " & lFile & gM02With & " where fldid=" & Format(gWFldid, "0") & " and yy = " & Format(Val(lYY), "0") _
                        & " and mm=" & lMonth & " and dd=0 and transdate>0 "
                If tableOpen(1, 56, lsql, lFile) Then
                    If tableGetSource(56).Rows(0)(0) > 0 Then
                        i = 0
                    End If
                End If
            End If
            If i = 1 Then
                lfile2 = " from  " & lFile & gM02WithL & " where fldid=" & Format(gWFldid, "0") &
                        "  and yy=" & Format(Val(lYY), "0") &
                        " and mm=" & lMonth & gCodeAFldSql
                ' The month's existing dd=0 rows get the getDelM02Val update before the new ones
                ' are inserted.
                lsql = "update " & lFile & getDelM02Val("") & " where fldid=" & Format(gWFldid, "0") &
                                                "  and yy=" & Format(Val(lYY), "0") &
                                                " and mm=" & lMonth & gCodeAFldSql &
                                                " and dd=0 "
                executeSqlBatch(lsql)
                ' New rows get dd=0, blank premk and postmk, and transdate 0, one per code
                ' combination.
                lsql = lfile1 & " select fldid,code1,code2,code3,code4,code5," & Format(Val(lYY), "0") & "," & lMonth & ",0,"
                ' gWAttr picks the aggregate of each combination's daily nums. For daily values 2,
                ' 4 and 9, attr 3 gives 5, attr 5 gives 2, attr 6 gives 9, and any other value
                ' gives 15. Average and sum are rounded to 8 decimals.
                Select Case gWAttr
                    Case 3
                        lsql = lsql & "round(sum(num)/count(*),8),' ',' ',0"
                    Case 5
                        lsql = lsql & "min(num),' ',' ',0"
                    Case 6
                        lsql = lsql & "max(num),' ',' ',0"
                    Case Else
                        lsql = lsql & "round(sum(num),8),' ',' ',0"
                End Select
                lsql = lsql & lfile2 & " and dd>0 "
                lsql = lsql & " group by fldid, code1,code2,code3,code4,code5"
                ' The insert runs through executeSql rather than the batch used for the update
                ' above.
                executeSql(lsql)
            End If
        Next
        If Not IsNothing(gRunForm) Then gRunForm.setMessage(1, "統計項月資料累加處理完成 (" & Format(gWFldid, "0") & " - " & lYY & " ) !")
        setMessage(1, "統計項月資料累加處理完成 (" & Format(gWFldid, "0") & " - " & lYY & " ) !")
        Exit Sub
errExit1:
        ' The handler logs the error and resumes at the next statement, so the remaining months
        ' are still processed.
        sysStdMsg("E000", "sd1700 p420_procmonth err::" & Err.Description)
        Resume Next
    End Sub
End Class
