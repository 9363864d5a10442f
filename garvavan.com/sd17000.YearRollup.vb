' Builds one table's yearly rows (mm=0, dd=0) for the field gWFldid from its monthly rows, or from
' its daily rows when gDayMark2 is set. The yearly values are first staged in a temporary table
' from getM02TmpFile and then merged into lFile. A calendar year is used, or, when gWAutoYear is
' on, a July-to-June year. The guards, period filters, aggregation and merge all run in order
' inside sd1700_P420_ProcYear and share the form's global flags and the comDB connection.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Management
Imports Newtonsoft.Json
Partial Public Class sd17000
    Inherits stdForm

#Region "year proc"
    Public Sub sd1700_P420_ProcYear(ByVal lType As Integer, ByVal lUpdate As Integer, ByVal lFile As String, ByVal lYY As String, ByVal lMM As String, ByVal lDD As String)
        Dim lWhere2 As Integer
        Dim lWhere As String
        Dim lCode As String
        On Error GoTo L1
        ' Val of an empty or non-numeric month or year is 0, so such calls return before any
        ' database work.
        If Val(lMM) = 0 OrElse Val(lYY) <= 0 Then Exit Sub
        If gDayMark = 0 Then
            If Val(getCmdAssign("NTYY")) > 0 Then
                ' With NTYY set, the rollup runs only for December, and not for the current period
                ' when fymf equals fymt, nor for December of the year before when sDateYY/sDateMM
                ' is January.
                If CDbl(lMM) < 12 OrElse (getInt(fymf.Text) = getInt(fymt.Text) AndAlso sDateYM = CDbl(lYY) * 100 + CDbl(lMM)) OrElse (sDateYY = CDbl(lYY) + 1 AndAlso sDateMM = 1) Then Exit Sub
            End If
            If Val(getCmdAssign("NPYY")) > 0 Then Exit Sub
        End If
        ' Any pending work on comDB is committed before the counts and inserts below start.
        comDB.executeSqlCommit()
        Dim sql As String
        Dim lWhere5 As String
        Dim lWhere6 As Integer
        Dim lWWhere As String
        Dim tAutoYear2 As Integer
        Dim tyy2 As Integer
        Dim df As String
        tAutoYear2 = gWAutoYear
        ' The July-to-June year is switched off for years above 89 unless gWAutoYear2 is set.
        If tAutoYear2 > 0 AndAlso gWAutoYear2 = 0 AndAlso CDbl(lYY) > 89 Then tAutoYear2 = 0
        Dim dr As DataRow
        lCode = getM02Change(gCodeAFldSql, "a")
        Select Case tAutoYear2
            Case Is > 0
                ' tyy2 is the year whose existing yearly row is checked below; for example, month
                ' 9 of year 105 gives 106 under the July-to-June year.
                If gWAutoYear2 > 0 OrElse CDbl(lYY) < 89 Then
                    Select Case Val(lMM)
                        Case 1 To 6
                            tyy2 = Val(lYY)
                        Case Else
                            tyy2 = Val(lYY) + 1
                    End Select
                Else
                    tyy2 = Val(lYY)
                End If
            Case Else
                tyy2 = Val(lYY)
        End Select
        If gDayMark = 0 Then
            If fYearUpdate.Checked = False Then
                ' Unless fYearUpdate is checked, the rollup stops when a yearly row with
                ' transdate>0 already exists for tyy2.
                sql = "select count(*) cnt1 from " & lFile & gM02With & " where fldid=" & Format(gWFldid, "0") & " and yy=" & Format(tyy2, "0") & " and mm=0 and dd=0 and transdate>0 " & gCodeAFldSql
                Call comDB.tableOpen(1, 55, sql, lFile)
                dr = comDB.tableGetSource(55).Rows(0)
                If dr(0) > 0 Then Exit Sub
            End If
            Select Case sUnitMode
                Case 12, 22
                Case Else
                    ' Outside unit modes 12 and 22, attribute-2 fields are rolled up only at
                    ' December unless YSTC is set.
                    If lMM <> 12 AndAlso gWAttr = 2 AndAlso Val(getCmdAssign("YSTC")) = 0 Then Exit Sub
            End Select
            ' For months 1 to 11, with no type or update of 9 and no YTYY, the yearly row is
            ' rebuilt only when December of tyy2 is already present.
            If lType = 9 OrElse lUpdate = 9 OrElse lMM < 1 OrElse lMM >= 12 OrElse Val(getCmdAssign("YTYY")) <> 0 Then
            Else
                sql = "select count(*) cnt2 from " & lFile & gM02With & " where fldid=" & Format(gWFldid, "0") & " and yy=" & Format(tyy2, "0") & " and mm=12  " & gCodeAFldSql
                Call comDB.tableOpen(1, 55, sql, lFile)
                dr = comDB.tableGetSource(55).Rows(0)
                If dr(0) = 0 Then Exit Sub
            End If
        End If
        ' df chooses the source rows: daily rows (dd>0) when gDayMark2 is set, otherwise monthly
        ' rows (dd=0).
        If gDayMark2 <> 0 Then
            df = " and dd>0"
        Else
            df = " and dd=0"
        End If

        If IsNothing(gRunForm) = False Then gRunForm.setMessage(2, "資料庫年資料累加處理中(" & Format(gWFldid, "0") & " - " & lYY & " ) !")
        setMessage(2, "資料庫年資料累加處理中(" & Format(gWFldid, "0") & " - " & lYY & " ) !")
        gInsCnt += 10
        Select Case tAutoYear2
            Case Is > 0
                Select Case Val(lMM)
                    Case 1 To 6
                        If gWAutoYear2 > 0 Then
                            lYY = Format(Val(lYY) - 1, "")
                            lWhere5 = " where fldid=" & Format(gWFldid, "0") & df & " and ((yy=" & Format((Val(lYY)), "0") & " and mm between 7 and 12 ) or (yy=" & Format(Val(lYY) + 1, "0") & " and mm between 1 and 6 )) " & gCodeAFldSql
                        Else
                            ' Without gWAutoYear2 the label is the ending year: month 3 of 105
                            ' reads 104/7-12 plus 105/1-6 and writes year 105.
                            lWhere5 = " where fldid=" & Format(gWFldid, "0") & df & " and ((yy=" & Format((Val(lYY) - 1), "0") & " and mm between 7 and 12 ) or (yy=" & lYY & " and mm between 1 and 6 )) " & gCodeAFldSql
                        End If
                        lWWhere = " where a.fldid=" & Format(gWFldid, "0") & "  and a.yy=" & Format(Val(lYY), "0") & " and a.mm=0 and a.dd=0 " & lCode
                        lWhere6 = Val(lYY)
                    Case Else
                        ' For months 7 to 12 the source runs forward, so month 9 of 105 reads
                        ' 105/7-12 plus 106/1-6 and writes 106, or 105 under gWAutoYear2.
                        lWhere5 = " where fldid=" & Format(gWFldid, "0") & df & " and ((yy=" & lYY & " and mm between 7 and 12 ) or (yy=" & Format(Val(lYY) + 1, "0") & " and mm between 1 and 6 )) " & gCodeAFldSql
                        If gWAutoYear2 > 0 Then lYY = Format(Val(lYY) - 1, "")
                        lWWhere = " where a.fldid=" & Format(gWFldid, "0") & "  and a.yy=" & Format(Val(lYY) + 1, "0") & " and a.mm=0 and a.dd=0 " & lCode
                        lWhere6 = Val(lYY) + 1
                End Select
                If gWAutoYear2 > 0 Then lYY = Format(Val(lYY) + 1, "")
            Case Else
                ' In a calendar year, every month of lYY is summed into the row yy=lYY.
                lWhere5 = " where fldid=" & Format(gWFldid, "0") & " and yy = " & lYY & " and mm > 0 " & df & gCodeAFldSql
                lWWhere = " where a.fldid=" & Format(gWFldid, "0") & " and a.yy=" & lYY & " and a.mm=0 and a.dd=0 " & lCode
                lWhere6 = Val(lYY)
        End Select
        If tAutoYear2 > 0 AndAlso gWAutoYear2 = 0 Then
            ' Year 89 is a special case: its yearly row takes yy=89 months plus 88/7-12, i.e.
            ' eighteen months. This holds when the call is for 89 or for 88 after June.
            If lYY = 89 OrElse (lYY = 88 AndAlso CDbl(lMM) > 6) Then
                lWhere5 = " where fldid=" & Format(gWFldid, "0") & df & " and ((yy=89 and mm>0 ) or (yy=88 and mm>=7)) " & gCodeAFldSql
                lWWhere = " where a.fldid=" & Format(gWFldid, "0") & " and a.yy=89 and a.mm=0 and a.dd=0 "
                lWhere6 = 89
            End If
        End If
        Dim lFile2 As String
        lFile2 = getM02TmpFile()
        Dim num As Integer
        Dim pWhere As String
        Dim dn As DataRow
        Dim mf As Integer
        Select Case gWAttr
            Case 2
                ' For attribute 2 the yearly value is not aggregated but copied from the latest
                ' period, max(yy) with the larger of lMM and max(mm).
                sql = "select max(yy) yy ,max(mm) mm from " & lFile & " a " & lWhere5
                num = comDB.tableOpen(1, 55, sql, lFile)
                If num <> 0 Then
                    dn = comDB.tableGetSource(55).Rows(0)
                    If IsDBNull(dn("yy")) = False Then
                        lWhere2 = lMM
                        If dn("mm") >= lMM Then lWhere2 = dn("mm")
                        sql = "Insert Into " & lFile2 & " ( fldid, code1, code2, code3, code4, code5, yy, mm, dd, num, premk, postmk,transdate)  "
                        sql &= " Select fldid,code1,code2,code3,code4,code5," & Format(lWhere6, "0") & ",0,0,num ,premk,' ',0  from " & lFile & gM02With & " "
                        sql &= " where fldid=" & Format(gWFldid, "0") & " and yy = " & Format(dn("yy"), "0") & " and mm=" & Format(lWhere2, "0") & " and dd=0 "
                        sql &= gCodeAFldSql
                        mf = comDB.executeSql(sql)
                        ' An empty copy still sets mf to 1 so that the rewrite branch below clears
                        ' the old yearly rows.
                        If mf = 0 Then mf = 1
                    End If
                End If
                ' Both branches set tAutoYear2 to 1, so the merge block below runs whenever the
                ' attribute-2 source is not empty.
                tAutoYear2 = 1
            Case Else
                sql = "insert into " & lFile2 & " (fldid, code1, code2, code3, code4, code5, yy, mm, dd, num, premk, postmk,transdate)  "
                ' premk and postmk take the maximum over each code group.
                pWhere = ",max(premk),max(postmk)"
                Select Case gWAttr
                    Case 3
                        ' Attribute 3 averages the values; with gAvgMark=0 the divisor is the
                        ' number of rows found.
                        If gAvgMark = 0 Then
                            sql &= " select fldid,code1,code2,code3,code4,code5," & Format(lWhere6, "0") & ",0,0,round(sum(num)/count(*),8) " & pWhere & ",0  from " & lFile & gM02With & " "
                        Else
                            num = 0
                            lWhere = "select min(mm) mmf, max(mm) mmt from " & lFile & gM02WithL & " " & lWhere5
                            If comDB.tableOpen(1, 55, lWhere, lFile) <> 0 Then
                                dn = comDB.tableGetSource(55).Rows(0)
                                If IsDBNull(dn("mmt")) = False Then
                                    ' Otherwise the divisor is the span of months present, so rows
                                    ' for months 3 through 8 divide the sum by 6 even if some
                                    ' months are missing.
                                    num = dn("mmt") - dn("mmf") + 1
                                    If num > 0 Then
                                        sql &= " select fldid,code1,code2,code3,code4,code5," & Format(lWhere6, "0") & ",0,0," _
                                            & "  round( sum(num)/" & Format(num, "0") & ",8) " & pWhere & ",0  from " & lFile & gM02With & " "
                                    End If
                                End If
                            End If
                        End If
                    Case 5
                        ' Attribute 5 keeps the minimum, attribute 6 the maximum, and any other
                        ' attribute the sum rounded to 8 decimals.
                        sql &= " select fldid,code1,code2,code3,code4,code5," & Format(lWhere6, "0") & ",0,0,min(num)" & pWhere & ",0  from " & lFile & gM02With & " "
                    Case 6
                        sql &= " select fldid,code1,code2,code3,code4,code5," & Format(lWhere6, "0") & ",0,0,max(num)" & pWhere & ",0  from " & lFile & gM02With & " "
                    Case Else
                        sql &= " select fldid,code1,code2,code3,code4,code5," & Format(lWhere6, "0") & ",0,0,round(sum(num),8)" & pWhere & ",0  from " & lFile & gM02With & " "
                End Select
                sql &= lWhere5 & " group by fldid, code1,code2,code3,code4,code5"
                mf = comDB.executeSql(sql)
                tAutoYear2 = 1
        End Select
        If tAutoYear2 > 0 Then
            Dim Delcnt(6) As Integer
            Dim maxCnt As Integer
            maxCnt = 1000000
            ' Comparison counts are gathered only for large results (over 1000 staged rows);
            ' smaller ones go straight to the full rewrite.
            If mf > 1000 Then
                If comDB.tableOpen(1, 61, "select count(*) from " & lFile2 & " where transdate=0 and  fldid<1000000000", "") <> 0 Then Delcnt(6) = comDB.tableGetSource(61).Rows(0).Item(0)
                ' cnt1 counts existing yearly rows, cnt2 the ones equal to staging, cnt3 those
                ' with no staged match and cnt4 those whose value differs; Delcnt(6) is the staged
                ' row count.
                sql = "select count(*) cnt1, sum(case when a.num=b.num then 1 else 0 end) cnt2, " _
                    & " sum(case when b.num is null  then 1 else 0 end) cnt3 ," _
                    & " sum(case when a.num<>b.num and b.num is not null  then 1 else 0 end) cnt4 " _
                    & " From " & lFile & " a with(nolock) left Join " & lFile2 & " b "
                sql &= " on a.fldid=b.fldid And a.code1=b.code1 And a.code2=b.code2 And a.code3=b.code3 And a.code4=b.code4 And a.code5=b.code5 And a.yy=b.yy And a.mm=b.mm And a.dd=b.dd "
                sql &= lWWhere & lCode & " and a.transdate=0 and a.fldid<1000000000"
                If comDB.tableOpen(1, 61, sql, "") <> 0 Then
                    dr = comDB.tableGetSource(61).Rows(0)
                    If IsDBNull(dr("cnt1")) = False Then Delcnt(1) = dr("cnt1")
                    If IsDBNull(dr("cnt2")) = False Then Delcnt(2) = dr("cnt2")
                    If IsDBNull(dr("cnt3")) = False Then Delcnt(3) = dr("cnt3")
                    If IsDBNull(dr("cnt4")) = False Then Delcnt(4) = dr("cnt4")
                End If
            End If
            ' When every existing row matches a staged row with the same value and the counts
            ' agree, nothing is written.
            If mf > 1000 AndAlso Delcnt(1) = Delcnt(6) AndAlso Delcnt(1) = Delcnt(2) AndAlso Delcnt(3) = 0 AndAlso Delcnt(4) = 0 Then
                GoTo L0
            ElseIf mf > 1000 AndAlso (Delcnt(3) + Delcnt(4)) / (Delcnt(2) + 1) < 0.6 Then
                If Delcnt(3) > 0 Then
                    ' Rows with no staged match get the clause from getDelM02Val in batches of
                    ' maxCnt, repeating until a batch touches fewer rows.
                    Do
                        sql = "update top (" & Format(maxCnt, "0") & ") a " & comDB.getDelM02Val("a") & " From " & lFile & " a left Join " & lFile2 & " b "
                        sql &= " on a.fldid=b.fldid And a.code1=b.code1 And a.code2=b.code2 And a.code3=b.code3 And a.code4=b.code4 And a.code5=b.code5 And a.yy=b.yy And a.mm=b.mm And a.dd=b.dd "
                        sql &= lWWhere & lCode & "  and (b.num is null ) and a.fldid<1000000000 "
                        ' Unless fYearUpdate is checked, only rows with transdate=0 are touched,
                        ' so rows carrying a transdate keep their values.
                        If Me.fYearUpdate.Checked = False Then sql &= " and a.transdate=0 "
                        If comDB.executeSql(1, sql) < maxCnt Then Exit Do
                    Loop
                End If
                If Delcnt(4) > 0 Then
                    Do
                        sql = "update  top (" & Format(maxCnt, "0") & ") a set a.num=b.num From " & lFile & " a left Join " & lFile2 & " b "
                        sql &= " on a.fldid=b.fldid And a.code1=b.code1 And a.code2=b.code2 And a.code3=b.code3 And a.code4=b.code4 And a.code5=b.code5 And a.yy=b.yy And a.mm=b.mm And a.dd=b.dd "
                        sql &= lWWhere & lCode & "  and (a.num<>b.num and b.num is not null ) and a.fldid<1000000000 "
                        If Me.fYearUpdate.Checked = False Then sql &= " and a.transdate=0 "
                        If comDB.executeSql(1, sql) < maxCnt Then Exit Do
                    Loop
                End If
                ' Staged rows that have no matching key in lFile are then appended.
                sql = "insert into " & lFile & " select a.* from " & lFile2 & " a left join " & lFile & " b " & gM02WithL
                sql &= " on a.fldid=b.fldid And a.code1=b.code1 And a.code2=b.code2 And a.code3=b.code3 And a.code4=b.code4 And a.code5=b.code5 And a.yy=b.yy And a.mm=b.mm And a.dd=b.dd "
                sql &= " where (b.num is null ) " & lCode & " and a.fldid<1000000000 "
                If Me.fYearUpdate.Checked = False Then sql &= " and a.transdate=0 "
                Call comDB.executeSql(1, sql)
            ElseIf mf > 0 OrElse Delcnt(1) > 0 OrElse Delcnt(2) > 0 OrElse Delcnt(3) > 0 OrElse Delcnt(4) > 0 OrElse Delcnt(6) > 0 Then
                '重算寫入
                Do
                    ' The full rewrite applies the getDelM02Val clause to all of this year's rows
                    ' in batches, then inserts every staged row whose key is not already in lFile.
                    sql = "update top (" & Format(maxCnt, "0") & ") a " & comDB.getDelM02Val("a") & " From " & lFile & " a " & lWWhere & lCode & " and a.fldid<1000000000  "
                    If Me.fYearUpdate.Checked = False Then sql &= " and a.transdate=0 "
                    If comDB.executeSql(1, sql) < maxCnt Then Exit Do
                Loop
                sql = "insert into " & lFile & " select  * from " & lFile2 & " a  where fldid<1000000000"
                sql &= " and not exists(select * from " & lFile & "  b where b.fldid=a.fldid and b.yy=a.yy and b.mm=a.mm and b.dd=a.dd "
                sql &= " and b.code1=a.code1 and b.code2=a.code2 and b.code3=a.code3 and b.code4=a.code4 and b.code5=a.code5)"
                Call comDB.executeSql(1, sql)
            End If
            ' After a large result the routine sleeps before returning, with an extra 0.2 when
            ' gAutoTrsMk is set and over 100000 rows were staged.
            If mf > 1000 Then
                Call comDB.setSleep(0.1)
                If gAutoTrsMk > 0 AndAlso mf > 100000 Then Call comDB.setSleep(0.2)
            End If
        End If
' Both the normal path and the no-change jump end here with the completion message.
L0:
        If IsNothing(gRunForm) = False Then
            gRunForm.setMessage(2, "資料庫年度資料累加處理完成 (" & Format(gWFldid, "0") & " - " & lYY & " ) !")
        Else
            setMessage(1, "資料庫年度資料累加處理完成 (" & Format(gWFldid, "0") & " - " & lYY & " ) !")
        End If
        Exit Sub
' The error is logged with the comDB version, and Resume Next continues at the statement after the
' one that failed.
L1:
        Call sysStdMsg("E000", "sd1700 p420_procyear err::" & Err.Description & comDB.getVer())
        Resume Next
    End Sub
#End Region

End Class
