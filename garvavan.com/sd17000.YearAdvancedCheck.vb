' Runs three data checks for the sd17000 form, driven by its global settings and checkboxes.
' sd1700_P420_YearReport recomputes each code combination's figure (sum, average or latest value)
' from the month rows of a year window. For every combination whose stored year row (mm=0, dd=0)
' differs by more than gMinValue2, it fills the gXlsVal output fields. sd1700_P500_Delete deletes
' stl01 rows matching the form's field, type and function filters and, when disk clearing is
' requested, updates matching rows of the gW02 table. sd1700_P600_AdvCheck reads the rows selected
' by each configured check's source definition and hands each row to sd1700_P610_CheckFormula or
' sd1700_P620_CheckStdVar. All three build SQL by string concatenation and run it through COMDB,
' whose numbered slots (52, 55, 59, 69) hold result tables between tableOpen and tableGetSource.
Option Compare Text
Imports System.Text
Partial Public Class sd17000
    Inherits garvavan.com.stdForm

    '****************************************************************
    '* Name：p420_yearreport.vb
    '*
    '* Function：項目段碼年度資料檢核處理
    '*
    '* Usage:   sd1700_P420_YearReport(lType as integer, lFile as String, lYY, lMM, lDD as string)
    '*
    '* Modify Date：2008/02/23
    '* 
    '****************************************************************

    Public Sub sd1700_P420_YearReport(ByVal lType As Integer, ByVal lFile As String, ByVal lYY As String, ByVal lMM As String, ByVal lDD As String)
        Dim lSqlstr As String = ""
        Dim lSqlWhere As String = ""
        Dim lSqlWhere2 As String = ""
        Dim tmpSql As String = ""
        Dim i As Integer
        Dim c As Integer
        Dim Tmp_Y As Integer
        Dim tmpVal As Double
        Dim isNull As Integer
        Dim tmpSqlStart As String

        Dim tWhere As New System.Text.StringBuilder()
        Dim groupBy As Integer
        Dim tmpDataTable As DataTable
        Dim tmpDataTable2 As DataTable
        Dim sourceRow As DataRow
        Dim sourceRow2 As DataRow
        Dim detailRow As DataRow

        ' Only entries 1 to 5 are used; sd1700_P302_SetCodeNm fills them with the names of the
        ' five codes.
        Dim lCodeStr() As String = New String(6) {}

        ' Until On Error Resume Next below, any error jumps to ErrCtl, which logs it and resumes
        ' at the statement after the failing one, so the method keeps running.
        On Error GoTo ErrCtl

        COMDB.executesqlcommit()
        ' Only a zero month runs the check (a non-numeric month also counts, since Val gives 0);
        ' positive months return straight after the commit.
        If Val(lMM) > 0 Then Exit Sub ' 此時為年度資料寫入,覆蓋第一個月資料
        tmpSql = "select * from  " + lFile

        If Not IsNothing(gRunForm) Then
            gRunForm.setMessage(1, gFunId & "資料庫年資料檢核處理中(" + Format(gWFldid, "0") + " - " + lYY + " ) !")
        Else
            setMessage(1, gFunId & "資料庫年資料檢核處理中(" + Format(gWFldid, "0") + " - " + lYY + " ) !")
        End If
        groupBy = gWAutoYear

        groupBy = gWAutoYear

        ' With gWAutoYear set but gWAutoYear2 zero, years after 89 fall back to the calendar-year
        ' window (groupBy 0).
        If groupBy > 0 AndAlso gWAutoYear2 = 0 AndAlso CDbl(lYY) > 89 Then groupBy = 0
        Select Case groupBy
            Case Is > 0
                ' A July-to-June window is built. For lYY "95" and month 0, both branches select
                ' yy=94 months 7–12 plus yy=95 months 1–6. With gWAutoYear2 set, lYY is moved back
                ' a year inside this Select and moved forward again after it, so it leaves with
                ' its input value.
                Select Case Val(lMM)
                    Case 0, 1 To 6
                        If gWAutoYear2 > 0 Then
                            lYY = Format(Val(lYY) - 1, "")

                            lSqlWhere2 = " where fldid=" + Format(gWFldid, "0") + " and dd=0  and ((yy=" + Format(Val(lYY), "0") + " and mm between 7 and 12 ) or (yy=" + Format(Val(lYY) + 1, "0") + " and mm between 1 and 6 ))" + gCodeAFldSql
                        Else
                            lSqlWhere2 = " where fldid=" + Format(gWFldid, "0") + " and dd=0  and ((yy=" + Format(Val(lYY) - 1, "0") + " and mm between 7 and 12 ) or (yy=" + lYY + " and mm between 1 and 6 ))" + gCodeAFldSql

                        End If
                        Tmp_Y = Val(lYY)


                    Case Else
                        lSqlWhere2 = " where fldid=" + Format(gWFldid, "0") + " and dd=0  and ((yy=" + lYY + " and mm between 7 and 12 ) or (yy=" + Format(Val(lYY) + 1, "0") + " and mm between 1 and 6 ))" + gCodeAFldSql

                        If gWAutoYear2 > 0 Then
                            lYY = Format(Val(lYY) - 1, "")
                        End If
                        Tmp_Y = Val(lYY) + 1
                End Select
                If gWAutoYear2 > 0 Then
                    lYY = Format(Val(lYY) + 1, "")
                End If
            Case Else
                ' Calendar-year window: every month row (mm>0) of lYY, without the year row itself
                ' (mm=0).
                lSqlWhere2 = " where fldid=" + Format(gWFldid, "0") + " and yy = " + lYY + " and mm > 0 and dd=0 " + gCodeAFldSql
                Tmp_Y = Val(lYY)

        End Select
        ' For year 89 under the July-to-June scheme without gWAutoYear2, the window spans 18
        ' months: all of 89 plus months 7–12 of 88.
        If groupBy > 0 AndAlso gWAutoYear2 = 0 Then
            If CDbl(lYY) = 89 OrElse (CDbl(lYY) = 88 AndAlso CDbl(lMM) > 6) Then
                tmpSqlStart = " and dd=0 "
                lSqlWhere2 = " where fldid=" + Format(gWFldid, "0") + tmpSqlStart + " and ((yy=89 and mm>0 ) or (yy=88 and mm>=7)) " + gCodeAFldSql
                Tmp_Y = Val(lYY)
            End If
        End If

        '98/8/18 增加小計比對：可比對各項目段碼之筆數金額：
        Select Case gWAttr
            ' gWAttr 2 compares against the latest month rather than a total. Slot 55 returns the
            ' window's rows newest first, and the first row's mm and dd choose which month of year
            ' lYY is read. With no rows, all months of lYY are read. In every branch, column 6
            ' holds the value compared below.
            Case 2
                tmpSql = "select yy,mm,dd from " & lFile + gM02WithL & " "
                tmpSql = tmpSql + lSqlWhere2 & " order by yy desc,mm desc,dd desc "
                lSqlstr = " select fldid,code1,code2,code3,code4,code5,num from " & lFile + gM02WithL & " "
                lSqlstr = lSqlstr & " where fldid=" + Format(gWFldid, "0") & " and yy = " + Format(Val(lYY), "0") + gCodeAFldSql
                If COMDB.tableOpen(1, 55, tmpSql, lFile) <> 0 Then
                    sourceRow = COMDB.tableGetSource(55).Rows(0)
                    lSqlstr = lSqlstr & " and mm =" & Format(sourceRow("mm"), "0") & " and dd= " + Format(sourceRow("dd"), "0") + gCodeAFldSql
                Else
                    lSqlstr = lSqlstr & " and mm >0" & gCodeAFldSql
                End If
            ' gWAttr 3 averages num over the window per code combination; any other value sums it.
            ' Both round to 8 places.
            Case 3
                lSqlstr = "select fldid,code1,code2,code3,code4,code5,round(sum(num)/count(*),8) from " & lFile + gM02WithL & " "
                lSqlstr = lSqlstr + lSqlWhere2 & " group by fldid, code1,code2,code3,code4,code5"
            Case Else
                lSqlstr = " select fldid,code1,code2,code3,code4,code5, round(sum(num),8) from " & lFile + gM02WithL & " "
                lSqlstr = lSqlstr + lSqlWhere2 & " group by fldid, code1,code2,code3,code4,code5"
        End Select

        ' From here on, errors no longer reach ErrCtl: a failing statement is skipped, and the Err
        ' test inside the loop ends the scan.
        On Error Resume Next
        COMDB.tableOpen(1, 52, lSqlstr, lFile)
        tmpDataTable = COMDB.tableGetSource(52)
        For Each sourceRow In tmpDataTable.Rows

            ' Each group row is matched with the stored year row of the same five codes: yy=lYY,
            ' mm=0, dd=0.
            lSqlstr = "select num,mm from " & lFile + gM02WithL & " where fldid=" + Format(gWFldid, "0") & " and yy=" + Format(Val(lYY), "0") & " and mm=0 and dd=0 " + gCodeAFldSql
            tWhere.Clear()
            lSqlWhere = ""
            ' Columns 1–5 of sourceRow are code1–code5, so the filter reads like " and code1=3 and
            ' code2=0 ...".
            For c = 1 To 5
                Call tWhere.Append(" and code").Append(Format(c, "0")).Append("=").Append(Format(sourceRow(c), "0"))
            Next c
            ' Err is not cleared inside the loop, so any error raised since On Error Resume Next,
            ' such as a code value that cannot be formatted, stops the whole scan.
            If Err.Number > 0 Then Exit For
            lSqlWhere = tWhere.ToString()
            lSqlstr = lSqlstr + lSqlWhere
            ' A nonzero return from tableOpen is taken as a found year row and marked by isNull
            ' -1. Otherwise isNull is 0 and the year value counts as 0.
            If COMDB.tableOpen(1, 59, lSqlstr, lFile) <> 0 Then
                sourceRow2 = COMDB.tableGetSource(59).Rows(0)
                tmpVal = sourceRow2(0)
                isNull = -1
            Else
                tmpVal = 0
                isNull = 0
            End If
            ' Differences up to gMinValue2 are tolerated; a larger one fills the output fields for
            ' this combination.
            If Math.Abs(sourceRow(6) - tmpVal) > gMinValue2 Then
                sd1700_P301_PrintTitle()
                gXlsVal(1) = lYY & "/00"
                ' The code names come back through lCodeStr(1..5) and go into columns 3–7.
                sd1700_P302_SetCodeNm(Format(sourceRow(1), ""), Format(sourceRow(2), ""), Format(sourceRow(3), ""), Format(sourceRow(4), ""), Format(sourceRow(5), ""), lCodeStr(1), lCodeStr(2), lCodeStr(3), lCodeStr(4), lCodeStr(5))
                For i = 3 To 7
                    gXlsVal(i) = lCodeStr(i - 2)
                Next i
                gXlsVal(2) = Format(tmpVal, "")
                If isNull = -1 Then ' 年資料有資料
                    ' The difference is the year value minus the monthly figure, each truncated by
                    ' Int to 5 decimals first. A year value of 10.123456 and a monthly figure of
                    ' 10.1 give (1012345 − 1010000)/100000 = 0.02345.
                    gXlsVal(8) = "月累計:" & Format(sourceRow(6), "#,###.#####") & " 差:" & Format((Int((sourceRow2(0) * 100000)) - Int((sourceRow(6) * 100000))) / 100000, "#,###.#####")
                Else
                    gXlsVal(8) = "月累計:" & Format(sourceRow(6), "#,###.#####") & " (無年資料)"
                End If
                ' With FDetail checked and a year row present, columns 3–8 are cleared. setXlsItem
                ' is then called once per month row, carrying only the period (yy/mm) and that
                ' row's value.
                If isNull = -1 AndAlso FDetail.Checked Then
                    For c = 3 To 8
                        gXlsVal(c) = ""
                    Next c
                    ' Reuses the window and the code filter, so it lists the rows behind the group
                    ' value. Slot 59 is reopened only after sourceRow2 has been read.
                    COMDB.tableOpen(1, 59, "select num,yy,mm from " & lFile & lSqlWhere2 & lSqlWhere & " order by yy,mm", lFile)
                    tmpDataTable2 = COMDB.tableGetSource(59)
                    For Each detailRow In tmpDataTable2.Rows
                        gXlsVal(1) = Format(detailRow("yy"), "00") & "/" & Format(detailRow("mm"), "00")
                        gXlsVal(2) = Format(detailRow(0), "")
                        setXlsItem()
                        If stdForm.getBreak() Then Exit For
                    Next detailRow
                End If
            End If
            ' stdForm.getBreak ends both the detail loop and the scan.
            If stdForm.getBreak() Then Exit For
        Next sourceRow

        If Not IsNothing(gRunForm) Then
            gRunForm.setMessage(2, gFunId & "資料庫年度資料檢核處理完成 (" & Format(gWFldid, "0") & " - " + lYY + " ) !")
        Else
            setMessage(2, gFunId & "資料庫年度資料檢核處理完成 (" & Format(gWFldid, "0") & " - " + lYY + " ) !")
        End If
        Exit Sub
ErrCtl:
        ' Logs the error and continues with the next statement, so one failed step does not end
        ' the method.
        Call sysStdMsg("E000", "sd1700 p420_yearreport err::" + Err.Description)
        Resume Next
    End Sub

    '****************************************************************
    '* Name：p500_delete.vb
    '*
    '* Function：由項目列印使用者指定檔案匯出檔
    '*
    '* Usage:   sd1700_P500_Delete()
    '*
    '* Modify Date：2008/02/23
    '* 
    '****************************************************************

    Public Sub sd1700_P500_Delete()
        Dim lSqlstr As String
        Dim lStr As String

        ' Runs only when one of the transfer boxes is checked and no processing errors were
        ' counted.
        If Not (fTrans.Checked OrElse fTransChk.Checked) Then Exit Sub

        If gProcErrCnt > 0 Then Exit Sub

        If Not IsNothing(gRunForm) Then
            gRunForm.setMessage(2, "鍵檔紀錄檔資料刪除中 !", gProcBase + gProcPlus - 2)
        Else
            setMessage(2, "鍵檔紀錄檔資料刪除中 !", gProcBase + gProcPlus - 2)
        End If
        ' The fldid condition comes from the ffldid text box, built with an " and " connector and
        ' appended after gYmStr.
        gRptSql = COMDB.getDefSqlParse(1, " and ", "fldid", ffldid.Text)

        ' With a type or function id given, only stl01 rows whose fldid appears in std11 with that
        ' type and function are removed. Their code5f must also equal sAudCode or match
        ' gCodeAValue(1).
        If Val(ftype.Text) > 0 OrElse Len(ffunid.Text) > 0 Then        ' 開帳     
            lStr = " and exists ( select std11.fldid from std11 where std11.fldid=stl01.fldid "
            lStr = lStr & COMDB.getSqlRange(0, " and std11.type ", Format(Val(ftype.Text), "0"), Format(Val(ftype.Text), "0"), "")

            lStr = lStr & " and (stl01.code5f=" & Format(sAudCode, "0")
            lStr = lStr & COMDB.getDefSqlParse(1, "or", "stl01.code5f", gCodeAValue(1)) & ") "
            lStr = lStr & COMDB.getDefSqlParse(1, " and ", "std11.funid", ffunid.Text)
            lStr = lStr & " ) "

            gRptSql = gRptSql + lStr
        End If
        ' gTrsDtSql is appended last, so it narrows the delete further.
        lSqlstr = "delete from stl01  where " + gYmStr + gRptSql + gTrsDtSql
        COMDB.executeSql(lSqlstr)

        If Not IsNothing(gRunForm) Then
            gRunForm.setMessage(2, "建檔紀錄檔資料刪除完成 !")
        Else
            setMessage(2, "建檔紀錄檔資料刪除完成 !")
        End If

        ' 以下磁碟暫存檔
        If fDiskClear.Checked AndAlso gM02 <> gW02 AndAlso Len(getCmdAssign("R02")) = 0 AndAlso Len(getCmdAssign("dw02")) > 0 Then
            If Not IsNothing(gRunForm) Then
                gRunForm.setMessage(2, "媒體暫存檔資料刪除中 !")
            End If
            gTmpSql = COMDB.getDefSqlParse(1, " and ", "fldid", ffldid.Text)
            ' Uses the same fldid and function filters as for stl01, without the type and code5f
            ' conditions.
            If Val(ftype.Text) > 0 OrElse Len(ffunid.Text) > 0 Then        ' 開帳     
                lStr = " and exists ( select std11.fldid from std11 where std11.fldid=" & gW02 & ".fldid "
                lStr = lStr & COMDB.getDefSqlParse(1, " and ", "std11.funid", ffunid.Text)
                lStr = lStr & " ) "

                gTmpSql = gTmpSql + lStr
            End If
            ' With neither an fldid nor a function filter, gTmpSql is empty and the update is
            ' skipped.
            If Len(gTmpSql) > 0 Then
                ' Matching rows are updated with the clause from getDelM02Val, not deleted, and
                ' only rows with fldid below 1000000000 are touched.
                lSqlstr = "update " & gW02 + COMDB.getDelM02Val("") + " where " + gYmStr + gTmpSql + "  and fldid<1000000000"
                COMDB.executeSql(lSqlstr)
            End If
            If Not IsNothing(gRunForm) Then
                gRunForm.setMessage(2, "暫存檔資料刪除完成 !")
            Else
                setMessage(2, "暫存檔資料刪除完成 !")
            End If
        End If
    End Sub

    '****************************************************************
    '* Name：p600_advCheck.vb
    '*
    '* Function：項目資料 建檔 進階稽核處理：
    '*
    '*           本程式于 v5.8.1 修改(佐證資料於更新前於暫存檔出現)
    '*
    '* Usage:   sd1700_P600_AdvCheck(lType as integer ,lFile as String ,lYY, lMM, lDD As String)
    '*
    '* Modify Date：2008/8/5
    '* ->99/03/02 改為項目別先行
    '****************************************************************

    Public Sub sd1700_P600_AdvCheck(ByVal lType As Integer, ByVal lFile As String, ByVal lYY As String, ByVal lMM As String, ByVal lDD As String)

        Dim j As Integer
        Dim K As Integer
        Dim i As Integer
        Dim ps1 As Integer
        Dim p1 As Integer

        Dim lSqlStr As String
        Dim lSqlWhere As String
        Dim lSqlGroup As String

        Dim tmpDataTable As DataTable
        Dim sourceRow As DataRow
        Dim lCodeStr() As String = New String(6) {}
        Dim tmpNumber As Integer
        Dim tmpFldId As Integer
        Dim tmpFldAtr As FldType

        ' Nothing happens unless gWChkFld is set and lType is 2 (data modification) or 6 (year
        ' update).
        If gWChkFld = 0 Then Exit Sub

        Select Case lType
            Case 2 ' 資料修改時
            Case 6  ' 年度資料更新時
            Case Else
                Exit Sub
        End Select

        On Error GoTo ErrCtl

        ' Date key passed to the check routines: yy 95, mm 3, dd 0 give 950300.
        tmpNumber = Val(lYY) * 10000 + Val(lMM) * 100 + Val(lDD)
        For j = 1 To 5
            For i = 1 To gChkCnt(j)
                ' A check's source index is resolved once and stored back in gChkAtr. It is the
                ' number after the first "S" in the formula (e.g. "S3+S4" gives 3, since Val stops
                ' at "+"), or the check's own index i when the formula has no "S".
                If gChkAtr(j, i).mainSou = 0 Then
                    ps1 = 0
                    ps1 = InStr(1, gChkAtr(j, i).formula, "S")
                    If ps1 > 0 Then
                        gChkAtr(j, i).mainSou = Val(Mid(gChkAtr(j, i).formula, ps1 + 1))
                    Else
                        gChkAtr(j, i).mainSou = i
                    End If
                End If
                Dim tmpCodeNo(5) As Integer

                lSqlStr = "select num"
                lSqlGroup = ""
                lSqlWhere = ""

                ' Columns c1–c5 map the source's code positions. mapIdx 1–5 takes that code column
                ' and 0 inserts the fixed codeVal. The result then holds num at 0, c1–c5 at 1–5
                ' and m1–m5 at 6–10; m1–m5 are the row's own codes, read below as sourceRow(p1 +
                ' 5).
                For p1 = 1 To 5
                    Select Case gSouAtr(j, gChkAtr(j, i).mainSou).mapIdx(p1)
                        Case 1 To 5
                            lSqlStr = lSqlStr & ",code" & Format(gSouAtr(j, gChkAtr(j, i).mainSou).mapIdx(p1), "")
                            lSqlGroup = lSqlGroup & ",code" & Format(gSouAtr(j, gChkAtr(j, i).mainSou).mapIdx(p1), "")
                        Case 0
                            lSqlStr = lSqlStr & "," & Format(gSouAtr(j, gChkAtr(j, i).mainSou).codeVal(p1), "0")
                    End Select
                    lSqlStr = lSqlStr & " as c" & Format(p1, "")
                Next p1

                For p1 = 1 To 5
                    tmpCodeNo(p1) = 0
                    lSqlStr = lSqlStr & ",code" & Format(p1, "") & " as m" & Format(p1, "")
                Next p1
                tmpFldId = gSouAtr(j, gChkAtr(j, i).mainSou).fldId
                ' Rows come from the single day lYY/lMM/lDD of the source's fldId and must also
                ' meet the source's own SQL condition; lSqlWhere stays empty.
                lSqlStr = lSqlStr & " from " & lFile + gM02WithL & " where yy=" & lYY & " and mm=" & lMM & " and dd=" & lDD
                lSqlStr = lSqlStr & " and fldid=" & Format(tmpFldId, "0") & lSqlWhere

                lSqlStr = lSqlStr + " and (" + gSouAtr(j, gChkAtr(j, i).mainSou).sql + ") "

                ' For each code position with a code type, the first gCodeAType entry of that type
                ' adds its gCodeAValue filter on that code column.
                If gCodeAMax > 0 Then
                    tmpFldAtr = getFldAttr(tmpFldId)

                    For p1 = 1 To 5
                        If tmpFldAtr.codeType(p1) Then
                            For K = 1 To gCodeAMax
                                If gCodeAType(K) = tmpFldAtr.codeType(p1) Then
                                    lSqlStr = lSqlStr & COMDB.getDefSqlParse(1, " and ", "code" & Format(p1, ""), gCodeAValue(K))
                                    Exit For
                                End If
                            Next K
                        End If
                    Next p1
                End If
                ' Rows are ordered by the mapped code columns; Mid drops the leading comma.
                If Len(lSqlGroup) > 0 Then
                    lSqlStr = lSqlStr & " order by " & Mid(lSqlGroup, 2)
                End If
                COMDB.tableOpen(1, 69, lSqlStr, lFile)
                tmpDataTable = COMDB.tableGetSource(69)
                For Each sourceRow In tmpDataTable.Rows
                    For p1 = 1 To 5
                        tmpCodeNo(p1) = sourceRow(p1 + 5)
                    Next p1
                    Call sd1700_P302_SetCodeNm(tmpCodeNo(1), tmpCodeNo(2), tmpCodeNo(3), tmpCodeNo(4), tmpCodeNo(5), lCodeStr(1), lCodeStr(2), lCodeStr(3), lCodeStr(4), lCodeStr(5))


                    For p1 = 3 To 7
                        gXlsVal(p1) = lCodeStr(p1 - 2)
                    Next p1

                    ' chkMode 0, 1 and 10–20 go to sd1700_P610_CheckFormula, and 2 and 3 go to
                    ' sd1700_P620_CheckStdVar. Each receives the date key, both indexes and the
                    ' row. For other modes only the code-name columns are set.
                    Select Case gChkAtr(j, i).chkMode ' 0/1 == c10 , >10 若 =10 / 1000 時

                        Case 0, 1, 10 To 20
                            sd1700_P610_CheckFormula(lFile, tmpNumber, i, j, sourceRow)
                        Case 2, 3
                            sd1700_P620_CheckStdVar(lFile, tmpNumber, i, j, sourceRow)
                    End Select
                Next sourceRow
                ' The break flag is tested after each check and ends the whole method.
                If stdForm.getBreak() Then Exit Sub
            Next i
        Next j

        Exit Sub
ErrCtl:
        ' Logs the error and resumes after the failing statement, so the remaining checks still
        ' run.
        Call sysStdMsg("E000", "sd1700 p600_advCheck err::" + Err.Description)
        Resume Next
    End Sub
End Class
