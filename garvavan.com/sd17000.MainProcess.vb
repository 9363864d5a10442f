' Runs a batch that checks statistics data and optionally moves it between tables for a period
' range taken from the form. sd1700_P100_Proc validates the range and resets counters through
' sd1700_P200_ClsVar, which also opens the Excel check report when not in transfer mode. It then
' splits the range into per-year segments. For each segment, sd1700_P200_SetSqlItem builds the
' shared filters gYmStr, gRptSql and gTmpSql, and sd1700_P200_Proc uses them to load field/period
' keys into gFldList. The keys are then processed through sd1700_P110_Proc, optionally copied with
' sd1700_P300_Proc, cleaned up with sd1700_P500_Delete and committed. A positive gRunMark makes
' the segment loop stop at its next check.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Imports Spire.Pdf
Imports Spire.Pdf.Widget
Imports Spire.Pdf.Graphics
Imports Spire.Pdf.Tables
Partial Public Class sd17000
    Inherits garvavan.com.stdForm

    Public Sub sd1700_P100_Proc()
        ' ErrorProc only does Resume Next, so a runtime error anywhere here skips the failing
        ' statement and the run carries on.
        On Error GoTo ErrorProc
        Dim iIdx As Integer
        Dim iYearF As Integer
        Dim iYearT As Integer
        Dim iType As Integer
        Dim iYearMk As Integer = 0
        Dim iYMF As Integer = 0
        Dim iYmList(,) As Integer
        Dim iYmCnt As Integer
        Dim iYear As Integer
        Dim iYMT As Integer
        Dim iMj As String
        Dim iMj3 As String
        Dim iWj As String
        Dim iWj3 As String
        Dim iSttT As Long = Now.Ticks

        ' gRunMark is cleared here and tested between steps. A positive value makes the loop
        ' re-enable cmdExe and return early.
        gRunMark = 0
        iYMF = common.getValue(fymf.Text)
        iYMT = common.getValue(fymt.Text)
        ' An empty end period means a single period, for example 11203 to 11203.
        If iYMT = 0 Then
            iYMT = iYMF
        End If
        If iYMT = 0 Then
            setMessage(5, "請輸入統計期範圍!")
            Return
        End If
        ' checkOpenYm returning True stops the run without any message from this method.
        If subCom.checkOpenYm(iYMF, iYMT) Then
            Return
        End If
        ' Rejects a start period before gFunIdDateF. When a date limit is active (gChkDateLmt>0
        ' and gChkDateTerm=0), it also rejects a start at or before gFunIdDateF2. The start field
        ' is corrected and the user has to run again.
        If iYMF < subCom.gFunIdDateF OrElse (subCom.gChkDateLmt > 0 AndAlso subCom.gChkDateTerm = 0 AndAlso iYMF <= subCom.gFunIdDateF2) Then
            If subCom.gChkDateLmt = 0 OrElse subCom.gChkDateTerm > 0 Then
                iYMF = subCom.gFunIdDateF
                setMessage(5, "不可處理 " & VB.Format(subCom.gFunIdDateF, "#00/00") & " 以前之統計資料! ")
            Else
                setMessage(5, "不可處理 " & VB.Format(subCom.gFunIdDateF, "#00/00") & " (含)以前之統計資料! ")
                iYMF = subCom.gFunIdDateF + 1
            End If
            ' Rolls month 13 into the next year. For example, gFunIdDateF 11212 plus 1 gives
            ' 11213, which becomes 11213+101-13 = 11301.
            If iYMF Mod 100 = 13 Then
                iYMF = iYMF + 101 - 13
            End If
            fymf.Text = iYMF
            Return
        End If
        sd1700_Main()
        sd1700_P200_ClsVar()
        ' gPrtMark is 1 only when sd1700_P200_ClsVar opened the report, so device 9 cancels only
        ' non-transfer runs.
        If gPrtMark = 1 Then
            If gPrt.curDevice = 9 Then
                setMessage(5, "報表輸出取消!")
                Return
            End If
        End If
        setMessage(8, "轉檔處理中, 請稍候")
        cmdExe.Enabled = False
        iType = sd17000_SetType()
        If fUpdate.Checked = True Then
            gFUpdate = True
        Else
            gFUpdate = False
        End If
        common.gFldBasePlus = 0
        If fTrans.Checked OrElse fTransChk.Checked OrElse fDiskClear.Checked Then
            common.writeScreenLog(Me)
        End If
        ' One segment is used when SkipYear is checked or both ends fall in the same year.
        ' Otherwise there is one row per year; for example, 11105 to 11303 gives (11105,11112),
        ' (11200,11212), (11300,11303). When both months are 0 (11100 to 11300), iYearMk is 1 and
        ' the rows are (11100,11100), (11200,11200), (11300,11300).
        If SkipYear.Checked OrElse Int(iYMF / 100) >= Int(iYMT / 100) Then
            iYmCnt = 1
            ReDim iYmList(iYmCnt, 2)
            iYmList(1, 1) = iYMF
            iYmList(1, 2) = iYMT
        Else
            If iYMF Mod 100 = 0 AndAlso iYMT Mod 100 = 0 Then iYearMk = 1
            iYmCnt = Int(iYMT / 100) - Int(iYMF / 100) + 1
            ReDim iYmList(iYmCnt, 2)
            iYmList(1, 1) = iYMF
            iYmList(1, 2) = Int(iYMF / 100) * 100
            If iYearMk = 0 Then iYmList(1, 2) += 12
            iYmList(iYmCnt, 1) = Int(iYMT / 100) * 100
            iYmList(iYmCnt, 2) = iYMT
            iYearF = Int(iYMF / 100)
            iYearT = Int(iYMT / 100)
            For iYear = iYearF + 1 To iYearT - 1
                iYmList(iYear - iYearF + 1, 1) = iYear * 100
                iYmList(iYear - iYearF + 1, 2) = iYear * 100
                If iYearMk = 0 Then iYmList(iYear - iYearF + 1, 2) += 12
            Next iYear
        End If
        gProcErrCnt = 0
        ' Progress runs from 5 to 95, with each segment getting 90/iYmCnt; three segments get 30
        ' each.
        gProcPlus = 90 / iYmCnt
        gProcBase = 5
        setMessage(8, "轉檔處理中, 請稍候 !")
        For iIdx = 1 To iYmCnt
            setProgress(gProcBase)
            If gRunMark > 0 Then
                cmdExe.Enabled = True
                Return
            End If
            ' Rebuilds gYmStr, gRptSql and gTmpSql for this segment's range before any list is
            ' loaded.
            sd1700_P200_SetSqlItem(VB.Format(iType, ""), iYmList(iIdx, 1), iYmList(iIdx, 2))
            ' Key-in source rows come from stl01 unless fBase selects the gM02 table instead.
            If fKeyIn.Checked AndAlso Not fBase.Checked Then
                sd1700_P200_Proc(1, "stl01", gRptSql & gTrsDtSql)
                sd1700_P110_Proc(iType, subCom.gM02)
            End If
            If gRunMark > 0 Then
                cmdExe.Enabled = True
                Return
            End If
            If fBase.Checked Then
                sd1700_P200_Proc(1, subCom.gM02, gRptSql & gTrsDtSql)
                sd1700_P110_Proc(iType, subCom.gM02)
            End If
            If gRunMark > 0 Then
                cmdExe.Enabled = True
                Return
            End If
            ' With an R02 command assignment, the main tables become R02/R03 and the old main
            ' tables act as work tables. The original four names are saved so every exit after
            ' this point can restore them.
            If Len(common.getCmdAssign("R02")) > 0 Then
                iMj = subCom.gM02
                iMj3 = subCom.gM03
                iWj = subCom.gW02
                iWj3 = subCom.gW03
                subCom.gM02 = common.getCmdAssign("R02")
                subCom.gW02 = iMj
                subCom.gM03 = common.getCmdAssign("R03")
                subCom.gW03 = iMj3
            End If
            ' Disk mode loads keys from the work table gW02 with the gTmpSql filter, which
            ' excludes the std11 condition.
            If fDisk.Checked OrElse fDiskClear.Checked Then
                sd1700_P200_Proc(1, subCom.gW02, gTmpSql & gTrsDtSql)
                If gRunMark > 0 Then
                    If Len(common.getCmdAssign("R02")) > 0 Then
                        subCom.gM02 = iMj
                        subCom.gM03 = iMj3
                        subCom.gW02 = iWj
                        subCom.gW03 = iWj3
                    End If
                    cmdExe.Enabled = True
                    Return
                End If
                sd1700_P110_Proc(iType, subCom.gW02)
                If FYearProc.Checked Then
                    sd1700_P110_Proc(iType, subCom.gW02)
                Else
                    ' In transfer mode, sd1700_P300_Proc copies gW02 into gM02 only when the two
                    ' names differ. gDiskClear chooses whether the work table is processed before
                    ' the copy (1) or the main table after it (0).
                    If fTrans.Checked Then
                        If gDiskClear = 1 Then sd1700_P110_Proc(iType, subCom.gW02)
                        If subCom.gM02 <> subCom.gW02 Then sd1700_P300_Proc(subCom.gW02, subCom.gM02)
                        If gDiskClear = 0 Then sd1700_P110_Proc(iType, subCom.gM02)
                    Else
                        sd1700_P110_Proc(iType, subCom.gW02)
                        If fTransChk.Checked Then
                            If subCom.gM02 <> subCom.gW02 Then sd1700_P300_Proc(subCom.gW02, subCom.gM02)
                        End If
                    End If
                End If
                ' The second list comes from gW03 and is copied to gM03. Note that the copy is
                ' guarded by comparing gM02 with gW02, not the 03 pair.
                sd1700_P200_Proc(1, subCom.gW03, gTmpSql & gTrsDtSql)
                If fTrans.Checked Then
                    If subCom.gM02 <> subCom.gW02 Then sd1700_P300_Proc(subCom.gW03, subCom.gM03)
                Else
                    If fTransChk.Checked Then
                        If subCom.gM02 <> subCom.gW02 Then sd1700_P300_Proc(subCom.gW03, subCom.gM03)
                    End If
                End If
            End If
            If gRunMark > 0 Then
                If Len(common.getCmdAssign("R02")) > 0 Then
                    subCom.gM02 = iMj
                    subCom.gM03 = iMj3
                    subCom.gW02 = iWj
                    subCom.gW03 = iWj3
                End If
                cmdExe.Enabled = True
                Return
            End If
            ' Marks 90% of this segment's share before sd1700_P500_Delete runs.
            setProgress(gProcBase + gProcPlus * 0.9)
            sd1700_P500_Delete()
            If Len(common.getCmdAssign("R02")) > 0 Then
                subCom.gM02 = iMj
                subCom.gM03 = iMj3
                subCom.gW02 = iWj
                subCom.gW03 = iWj3
            End If
            ' Committing per segment keeps finished years stored even if a later segment is
            ' aborted through gRunMark.
            comDB.executeSqlCommit()
            gProcBase += gProcPlus
        Next iIdx
        sd1700_P110_ProcFinish()
        ' The log line records the filters used, the insert/update/delete counters, and the
        ' elapsed seconds as the tick difference divided by comDB.tickBase.
        If fTrans.Checked OrElse fTransChk.Checked Then
            Dim iXMsg As String
            iXMsg = "17轉檔 統計期" & fymf.Text & fymt.Text
            If Val(ftype.Text) > 0 Then iXMsg &= " 刊物" & ftype.Text
            If Val(fclsid.Text) > 0 Then iXMsg &= " 業務別" & fclsid.Text
            If Val(ffunid.Text) > 0 Then iXMsg &= " 功能" & ffunid.Text
            If Val(ffldid.Text) > 0 Then iXMsg &= " 統計項" & ffldid.Text
            If updValid.Checked = True Then iXMsg &= " 更新效期 "
            If fUpdate.Checked = True Then iXMsg &= " 強制累計 "
            If fYearUpdate.Checked = True Then iXMsg &= " 強制年累計 "
            If FYearProc.Checked = True Then iXMsg &= " 處理年累計 "
            common.writeLog(iXMsg & " 寫檔次數 " & VB.Format(gInsCnt, "#") & "." & VB.Format(gFldCnt, "#") & " " & VB.Format(gDelCnt, "#") & " (" & VB.Format((Now.Ticks - iSttT) / comDB.tickBase, "#,##0.0") & " 秒)")
        End If
        ' Shrinks the shared arrays back to small sizes once all segments are done.
        ReDim gChkAtr(5, 5)
        ReDim gSouAtr(5, 5)
        ReDim subCom.gCodeDef(5, 1)
        If common.sshowMsg = 0 Then
            showInit1()
            Me.Show()
        End If
        If gAutoMark = 0 Then
            Dim iMsg As String
            iMsg = " (" & VB.Format(Now, "HH:mm:ss") & ")"
            ' gProc accumulates the row counts loaded by every sd1700_P200_Proc call, so zero
            ' means no data fell inside the range.
            If gProc > 0 Then
                If fTrans.Checked OrElse FYearProc.Checked Then
                    setMessage(3, "轉檔處理完成" & iMsg)
                Else
                    If gProcErrCnt = 0 AndAlso (fChk.Checked OrElse FAdvChk.Checked) Then
                        setMessage(5, gFunId & " 統計項檢核處理沒有錯誤 !" & iMsg)
                    Else
                        If gProcErrCnt > 0 Then
                            setMessage(5, "檢核處理完成 (檢核有錯誤， 請查詢檢核報表檔)" & iMsg)
                        Else
                            setMessage(3, "檢核處理完成" & iMsg)
                        End If
                    End If
                End If
            Else
                setMessage(5, "資料不在範圍內訊息")
            End If
        End If
        cmdExe.Enabled = True
        comDB.executeSqlCommit()
        ' A check-and-transfer run started from another form hides this one and shows the caller
        ' again.
        If fTransChk.Checked Then
            If gRunFormMk > 0 Then
                Me.Hide()
                If common.sshowMsg = 0 Then gRunForm.Show()
            End If
        End If
        Exit Sub
ErrorProc:
        Resume Next
    End Sub
    ''' <summary>
    ''' Delegates each list pass to sd1700_P400_Proc using the type and table name it was given.
    ''' </summary>
    Public Sub sd1700_P110_Proc(ByVal lType As Integer, ByVal lFile As String)
        sd1700_P400_Proc(lType, lFile)
    End Sub
    ''' <summary>
    ''' Builds the status text only from counters above zero, so a run with no changes leaves
    ''' procMsg blank. It then calls setDoevent.
    ''' </summary>
    Public Sub sd17000_setProcMsg()
        Dim iMsg As String
        iMsg = ""
        If gInsCnt > 0 Then
            iMsg = iMsg & " 新增" & Format(gInsCnt, "#,##0")
        End If
        If gFldCnt > 0 Then
            iMsg = iMsg & " 更新" & Format(gFldCnt, "#,##0")
        End If
        If gDelCnt > 0 Then
            iMsg = iMsg & " 刪除" & Format(gDelCnt, "#,##0")
        End If
        If gProcErrCnt > 0 Then
            iMsg = iMsg & " 錯誤" & Format(gProcErrCnt, "#,##0")
        End If
        procMsg.Text = VB.Trim(iMsg)
        setDoevent()
    End Sub
    ''' <summary>
    ''' Resets the counters and SQL fragments that every segment accumulates into. When not
    ''' transferring, it also creates a new print object and an Excel check report.
    ''' </summary>
    Public Sub sd1700_P200_ClsVar()
        gPointLen = 0
        gWFldid = 0
        gTotCnt = 0
        gProc = 0
        gStr = ""
        common.sIntFlag = ""
        gInsCnt = 0
        gFldCnt = 0
        gDelCnt = 0
        gProcErrCnt = 0
        gLstValCnt = 0
        gChkSspCnt = 0
        gFldListCnt = 0
        gProcPrtStartMk = 0
        gTrsDtSql = ""
        gPrtMark = 0
        sd17000_setProcMsg()
        ' In transfer mode no report is created and gPrtMark stays 0.
        If fTrans.Checked Then Exit Sub
        Dim iData As String
        ' gProcPrtStartMk was zeroed above, so this block runs on every call that reaches it.
        If gProcPrtStartMk = 0 Then
            iData = common.getWorkPath() & "sd17000_" & Format(common.sDate, "0000000") & Format(Now, "HHmmss")
            gPrt = New sysPrint
            gXls = New comExcel
            gXlsPast = New System.Text.StringBuilder
            comExcel.xlsSpireMk = 2
            comExcel.defXlsVer = 2
            gPrtExcel = "sd1700_" & Format(common.sDate, "") & Format(Now, "HHmmss")
            gXlsOutFile = common.getWorkPath() & gPrtExcel
            gXls.read(17, "", gPrtExcel, gXlsOutFile)
            gXls.open(3, gPrtExcel, gXlsOutFile)
            gRptSheet = gXls.getSheetName("")
            ' Column headings go on row 3 of columns 1 to 8. Data rows start at row 4, and
            ' gXlsRow, gCurRow and gOrgXlsRow all begin there.
            gXls.setMerge(1, gRptSheet, 3, 6, 1, 1, 1)
            gXls.setCell(1, gRptSheet, 1, 1, "日期:" & Format(common.sDate, "000/00/00"), "", "", 9, 1, 0, 0, 0)
            gXls.setCell(1, gRptSheet, 3, 1, "統計資料檢核報表", "", "", 14, 1, 0, 0, 0)
            gXls.setColumnWidth(1, gRptSheet, 1, 10)
            gXls.setCell(1, gRptSheet, 1, 3, "統計期/項目", "", "", 9, 1, 0, 0, 0)
            gXls.setColumnWidth(1, gRptSheet, 2, 15)
            gXls.setCell(1, gRptSheet, 2, 3, "項目名稱/統計值", "", "", 9, 1, 0, 0, 0)
            gXls.setColumnWidth(1, gRptSheet, 3, 8)
            gXls.setCell(1, gRptSheet, 3, 3, "分類1", "", "", 9, 1, 0, 0, 0)
            gXls.setColumnWidth(1, gRptSheet, 4, 8)
            gXls.setCell(1, gRptSheet, 4, 3, "分類2", "", "", 9, 1, 0, 0, 0)
            gXls.setColumnWidth(1, gRptSheet, 5, 7)
            gXls.setCell(1, gRptSheet, 5, 3, "分類3", "", "", 9, 1, 0, 0, 0)
            gXls.setColumnWidth(1, gRptSheet, 6, 7)
            gXls.setCell(1, gRptSheet, 6, 3, "分類4", "", "", 9, 1, 0, 0, 0)
            gXls.setColumnWidth(1, gRptSheet, 7, 7)
            gXls.setCell(1, gRptSheet, 7, 3, "分類5", "", "", 9, 1, 0, 0, 0)
            gXls.setColumnWidth(1, gRptSheet, 8, 18)
            gXls.setCell(1, gRptSheet, 8, 3, "維護程式", "", "", 9, 1, 0, 0, 0)
            gXlsCol = 1
            gXlsRow = 4
            gCurRow = gXlsRow
            gOrgXlsRow = gXlsRow
        End If
        gProcPrtStartMk = 1
        gPrtMark = 1
    End Sub
    ''' <summary>
    ''' Builds a grouped query of fldid/yy/mm/dd with the highest month from lFile, then loads the
    ''' rows into gFldList in fldid, yy, mm, dd order. Kind 1 prefixes the segment filter gYmStr;
    ''' any other kind uses lSql alone and sets gProcMode to 1.
    ''' </summary>
    Public Sub sd1700_P200_Proc(ByVal lType As Integer, ByVal lFile As String, ByVal lSql As String)
        Dim iData As String
        Dim iChkSql As String
        Dim lIYMT As Integer
        Dim iTable As DataTable
        Dim iRow As DataRow
        Dim iYM As Integer
        On Error GoTo ErrorSql
        ' Defaults gRunForm to this form so progress messages always have a target, then shows
        ' them on both forms.
        If gRunForm Is Nothing Then gRunForm = Me
        If Not IsNothing(gRunForm) Then
            gRunForm.setMessage(2, gFunId & "資料檢核/轉檔之統計項分析中")
        End If
        setMessage(2, gFunId & "資料檢核/轉檔之統計項分析中")
        comDB.executeSqlCommit(1)
        iData = "select fldid,yy,mm,dd,max(mm) maxmm "
        iData = iData & " from " & lFile & " m  with (nolock) where "
        Select Case lType
            Case 1
                iData = iData & gYmStr & lSql
            Case Else
                gProcMode = 1
                iData = iData & lSql
        End Select
        iChkSql = lSql
        If lFile = "stl01" Then
            ' For stl01, a positive sAudCode adds an OR group on code5f with gCodeAValue(1);
            ' otherwise, only a positive gCodeAValue(1) filter is added.
            If subCom.sAudCode > 0 Then
                iData = iData & " And (code5f=" & Format(subCom.sAudCode, "0")
                iData = iData & comDB.getDefSqlParse(1, "Or", "code5f", subCom.gCodeAValue(1)) & ") "
            ElseIf subCom.gCodeAValue(1) > 0 Then
                iData = iData & comDB.getDefSqlParse(1, " And  ", "code5f", subCom.gCodeAValue(1))
            End If
            iChkSql = iData
        End If
        ' A nonzero TRSYM keeps only later periods during transfers. For example, TRSYM 11206 adds
        ' yy>112 or (yy=112 and mm>6).
        If (fTrans.Checked OrElse fTransChk.Checked) AndAlso common.getCmdAssignInt("TRSYM") Then
            lIYMT = common.getCmdAssignInt("TRSYM")
            iData = iData & " And (m.yy>" & Format(Int(lIYMT / 100), "") & " Or (m.yy=" & Format(Int(lIYMT / 100), "")
            iData = iData & " And m.mm>" & Format(lIYMT Mod 100, "") & ")) "
        End If
        ' For kind 5 on stm02 or the work table, rows with num 0 and blank premk/postmk are left
        ' out.
        If lType = 5 Then
            If lFile = "stm02" OrElse lFile = subCom.gW02 Then
                iData = iData & " And (m.num<>0 Or m.premk>' ' or m.postmk>' ') "
                iChkSql = iData
            End If
        End If
        iData = iData & subCom.gCodeAFldSql
        iChkSql = iChkSql & subCom.gCodeAFldSql
        iData = iData & " group by fldid,yy,mm,dd  "
        '年度轉檔
        iYM = gTrsYMT
        If iYM = 0 Then iYM = common.getInt(fymt.Text)
        ' AndAlso binds tighter than OrElse here. The test is therefore (month 12 and after
        ' TRSYM), or MTYY set, or MTYY2 set.
        If iYM Mod 100 = 12 AndAlso iYM > common.getCmdAssignInt("TRSYM") OrElse common.getCmdAssignInt("MTYY") > 0 OrElse common.getCmdAssignInt("MTYY2") > 0 Then
            ' MTYY2 moves the period to month 0, so 11212 becomes 11200.
            If common.getCmdAssignInt("MTYY2") > 0 Then
                iYM = Int(iYM / 100) * 100
            End If
            ' The union adds one row per stc07 field in the 200000000–299999999 range at period
            ' iYM, with dd and maxmm 0. Those fields get a list entry even when they have no data
            ' rows. Format(11212/100,"0") gives 112 and the month gives 12.
            iData = "select fldid,yy,mm,dd,max(maxmm) maxmm from (" & iData
            iData = iData & " union select fldid,"
            iData = iData & Format(iYM / 100, "0") & "," & Format(iYM Mod 100, "0") & ",0,0 maxmm from stc07 m with(nolock) where fldid between 200000000 and 299999999 "
            If Len(ffldid.Text) > 2 Then
                iData = iData & comDB.getDefSqlParse(1, " and ", "fldid", ffldid.Text)
            End If
            If Len(gTrsFldid) > 2 Then
                iData = iData & comDB.getDefSqlParse(1, " and ", "fldid", gTrsFldid)
            End If
            If Len(gTmpSql) > 0 Then iData = iData & gTmpSql
            '申報逐月轉的時候要加上合併月的處理，合併月獨立進入...
            If Len(lSql) = 0 AndAlso Len(gTmpSql) = 0 AndAlso common.getInt(fymf.Text) = common.getInt(fymt.Text) Then
                iData = "select fldid,yy,mm,dd,max(mm) maxmm from ("
                iData = iData & "select fldid,"
                iData = iData & Format(iYM / 100, "0") & " yy ,"
                iData = iData & Format(iYM Mod 100, "0") & " mm ,0 dd,0 maxmm from stc07 m  with(nolock) "
                iData = iData & " where fldid between 200000000 and 299999999 "
            End If
            iData = iData & " ) a group by fldid,yy,mm,dd  "
        End If

        iData = iData & " order by fldid,yy,mm,dd"
        ' Year processing rewrites the select so every row reports month 12 and duplicates
        ' collapse.
        If FYearProc.Checked Then
            iData = common.getReplace(iData, "select fldid,yy,mm,dd", "select distinct fldid,yy,12 mm,dd")
        End If
        If Not IsNothing(gRunForm) Then
            gRunForm.setMessage(2, gFunId & "設定年度產生設定 !")
        End If
        setMessage(2, gFunId & "設定年度產生設定 !")
        gFldListCnt = 0
        If comDB.tableOpen(1, 16, iData, lFile) Then
            iTable = comDB.tableGetSource(16)
            gFldListCnt = 0
            ' The list is 1-based, with one spare slot beyond the row count.
            ReDim gFldList(iTable.Rows.Count + 1)
            gProc += iTable.Rows.Count
            For Each iRow In iTable.Rows
                gFldListCnt += 1
                gFldList(gFldListCnt) = New typeFldList
                With gFldList(gFldListCnt)
                    .fldid = iRow("fldid")
                    .yy = iRow("yy")
                    .mm = iRow("mm")
                    .dd = iRow("dd")
                    .maxmm = iRow("maxmm")
                    .mark = 0
                    ' Marks the previous entry 9 when fldid changes and 1 when only the year
                    ' changes. For example, keys (A,112), (A,113), (B,112) end up marked 1, 9, 9.
                    If gFldListCnt > 1 Then
                        If .fldid <> gFldList(gFldListCnt - 1).fldid Then
                            gFldList(gFldListCnt - 1).mark = 9
                        ElseIf .yy <> gFldList(gFldListCnt - 1).yy Then
                            gFldList(gFldListCnt - 1).mark = 1
                        End If
                        ' Within one fldid, a dd of 0 following a positive dd inherits that
                        ' earlier dd.
                        If .fldid = gFldList(gFldListCnt - 1).fldid AndAlso .dd = 0 AndAlso gFldList(gFldListCnt - 1).dd > 0 Then
                            .dd = gFldList(gFldListCnt - 1).dd
                        End If
                    End If
                End With
            Next
            ' The last entry always closes its group with 9; with no rows, the mark lands on slot
            ' 0.
            gFldList(gFldListCnt).mark = 9
        End If
        setMessage(2, gFunId & "處理統計項及統計期清單讀取完成")
        Exit Sub
ErrorSql:
        ' Failures mail the query text with the error description and then resume with the next
        ' statement.
        comMail.insertMail(0, common.sSmtpMail, common.sSmtpName, "stat-support@mail.example", "", "sd1700t 轉檔 p200Err", iData & ":     " & Err.Description, "")
        Resume Next
    End Sub
    ''' <summary>
    ''' Uses the period fields on the form as the range.
    ''' </summary>
    Public Sub sd1700_P200_SetSql(ByVal lType As Integer)
        sd1700_P200_SetSqlItem(lType, common.getValue(fymf.Text), common.getValue(fymt.Text))
    End Sub
    ''' <summary>
    ''' Writes the type and function ids into the form fields first, because the filter builder
    ''' reads ftype and ffunid from there.
    ''' </summary>
    Public Sub sd1700_P200_SetSqlItem(ByVal lKind As Integer, ByVal lType As String, ByVal lFunid As String, ByVal lYMF As Integer, ByVal lYMT As Integer)
        ftype.Text = lType
        ffunid.Text = lFunid
        sd1700_P200_SetSqlItem(lKind, lYMF, lYMT)
    End Sub
    ''' <summary>
    ''' Turns a period range into gYMF/gYMT and gYmStr, then builds gRptSql for the main source and
    ''' gTmpSql for work tables. sd1700_P200_Proc appends these fragments to its WHERE clause.
    ''' </summary>
    Public Sub sd1700_P200_SetSqlItem(ByVal lKind As Integer, ByVal lYMF As Integer, ByVal lYMT As Integer)
        Dim iYF As Integer
        Dim iYT As Integer
        Dim iMF As Integer
        Dim iMT As Integer
        Dim iTable As DataTable
        Dim iRow As DataRow
        Dim iData As String
        Dim iExistSql As String
        iYF = CInt(lYMF / 100)
        iMF = lYMF Mod 100
        iYT = CInt(lYMT / 100)
        iMT = lYMT Mod 100
        ' A zero end period falls back to the start period.
        If iYT = 0 AndAlso iMT = 0 Then
            iYT = iYF
            iMT = iMF
        End If
        gYMF = iYF * 100 + iMF
        gYMT = iYT * 100 + iMT
        Select Case lKind
            '單月轉檔條件，所以當月清空，再重新 '比照年度申報逐月轉
            Case 7
                gYmStr = " yy between " & Format(iYF, "0") & " and " & Format(iYT, "0") & " and mm=0 and dd=0 "
            Case Else
                If iYF = 0 Then
                    gYmStr = " yy=" & Format(iYT, "0") & " and mm =" & Format(iMT, "0")
                ElseIf iYT = 0 Then
                    gYmStr = " yy=" & Format(iYF, "0") & " and mm =" & Format(iMF, "0")
                ElseIf iYF = iYT Then
                    gYmStr = " yy=" & Format(iYF, "0") & " and mm between " & Format(iMF, "0") & " and " & Format(iMT, "0")
                Else
                    gYmStr = " ((yy=" & Format(iYF, "0") & " and mm >= " & Format(iMF, "0") & ")  "
                    gYmStr &= " or (yy>" & Format(iYF, "0") & " and yy< " & Format(iYT, "0") & ") "
                    gYmStr &= " or (yy=" & Format(iYT, "0") & " and mm<= " & Format(iMT, "0") & ")) "
                End If
        End Select
        gYmStr2 = gYmStr
        ' Within a single year, a start month of 12 widens gYmStr2 to mm in (0,12).
        If iYF = iYT And iMF = 12 Then
            gYmStr2 = " yy=" & Format(iYF, "0") & " and mm in (0," & Format(iMF, "0") & " ) "
        End If
        gRptSql = comDB.getDefSqlParse(1, " and ", "fldid", ffldid.Text)
        ' A class id, or a class assignment string with no function id, restricts fldid to
        ' matching stc07 fields. The list is seeded with 0, so no matches yields in (0...).
        If Val(fclsid.Text) > 0 OrElse (Len(subCom.sClsAssStr) > 0 AndAlso Len(VB.Trim(ffunid.Text)) = 0) Then
            iData = "select fldid from stc07 with(nolock) where fldid between 200000000 and 299999999 "
            Dim xAData As System.Text.StringBuilder
            xAData = New System.Text.StringBuilder
            iData = iData & comDB.getDefSqlParse(1, " and ", "stc07.clsid", fclsid.Text)
            iData = iData & common.getReplace(subCom.sClsAssStr, "clsid", "stc07.clsid")
            xAData.Append("0")
            If comDB.tableOpen(1, 30, iData, "stc07") Then
                iTable = comDB.tableGetSource(30)
                For Each iRow In iTable.Rows
                    xAData.Append(",").Append(iRow(0))
                Next
            End If
            If xAData.Length > 0 Then
                gRptSql &= " and fldid in (" & xAData.ToString & ") "
            Else
                gRptSql &= " and fldid in (0) "
            End If
        End If
        ' The sql17 command assignment adds a free-form condition to both filters.
        If Len(common.getCmdAssign("sql17")) > 0 Then
            gRptSql &= " and ( " & common.getCmdAssign("sql17") & " ) "
        End If
        ' gTmpSql is captured before the std11 condition, so work-table reads skip it unless that
        ' condition is added below.
        gTmpSql = gRptSql
        ' Without a type or a function id, the std11 exists test is not needed and both filters
        ' stay equal.
        If Val(ftype.Text) = 0 AndAlso Len(ffunid.Text) = 0 Then Exit Sub
        ' Keeps rows whose fldid is registered in std11 for the chosen function, field and type
        ' range. The result is copied into gTmpSql as well.
        iExistSql = " and exists ( select std11.fldid from std11 with(nolock) where std11.fldid=m.fldid "
        iExistSql = iExistSql & comDB.getDefSqlParse(1, " and ", "std11.funid", ffunid.Text)
        iExistSql = iExistSql & comDB.getDefSqlParse(1, " and ", "std11.fldid", ffldid.Text)
        gRptSql = gRptSql & iExistSql
        gRptSql = gRptSql & comDB.getSqlRange(0, " and std11.type ", VB.Trim(ftype.Text), VB.Trim(ftype.Text), "") & " ) "
        gTmpSql = gRptSql
    End Sub
End Class
