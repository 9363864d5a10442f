' Sets up the sd17000 form's options from command assignments and writes amount-mismatch rows into
' the gXlsVal spreadsheet buffer. sd17000_SetInitValue fills the header text boxes, then applies
' layered checkbox defaults and enabled or visible states, with later layers overriding earlier
' ones. sd17000_SetType turns the chosen checkbox into a processing type and sets gProcMode.
' During a check, sd1700_P415_ErrorReport sums sibling records in gComAmt under a parent code's
' range and writes a row through setXlsItem when the sum differs from the parent amount.
' sd1700_P301_PrintTitle emits the title row while gFldCnt is zero, and
' sd1700_P415_ErrorReportDetail lists the contributing children.
Partial Public Class sd17000
    Inherits garvavan.com.stdForm

    ''' <summary>
    ''' lType chooses the first stage only: 0 loads the header text fields, 1 runs the first pass of
    ''' checkbox parameters, and 10 adds nothing. The TRSOPT, 17RO, updv, TRSYEAR, unit-mode and
    ''' TRSADV rules below run for every lType, in that order, so the last matching rule decides a
    ''' control's state.
    ''' </summary>
    Sub sd17000_SetInitValue(ByVal lType As Integer)
        ' Each failing statement is skipped by Resume Next, so one bad assignment lookup does not
        ' stop the rest of the setup.
        On Error GoTo ErrorP
        Dim lTrsOpt As Integer

        ' AVGMK falls back to 1 only when it is unassigned or zero and the unit mode is 2; any
        ' other mode keeps 0.
        gAvgMark = common.getCmdAssignInt("AVGMK")
        If gAvgMark = 0 Then
            Select Case common.sUnitMode
                Case 2
                    gAvgMark = 1
            End Select
        End If

        ' gProcMarkMk becomes 1 whenever a MARKLIST is given, and the list is kept upper-cased.
        gProcMarkMk = 0
        gProcMarkList = UCase(common.getCmdAssign("MARKLIST"))
        If Len(gProcMarkList) > 0 Then
            gProcMarkMk = 1
        End If

        Call setMessage(0, "")
        Select Case lType
            Case 0
                ftype.Text = common.getCmdAssign("TYPE")
                fymf.Text = common.getCmdAssign("YMF")
                fymt.Text = common.getCmdAssign("YMT")
                ' An end month that is missing or zero copies the start month, so a YMF given
                ' alone yields a one-month range.
                If Val(fymf.Text) > 0 AndAlso Val(fymt.Text) = 0 Then
                    fymt.Text = fymf.Text
                End If
                fclsid.Text = comCode.getCodeName(0, 9, common.getCmdAssign("fclsid"))
                ffunid.Text = common.getCmdAssign("FUNIDF")
                ' The function-id text becomes "F - T" when both ends are given and shows a single
                ' end alone; for example, FUNIDF=A with FUNIDT=B gives "A - B", and FUNIDT=B alone
                ' gives "B".
                If Len(common.getCmdAssign("FUNIDT")) > 0 Then
                    If Len(ffunid.Text) > 0 Then
                        ffunid.Text += " - "
                    End If
                End If
                ffunid.Text += common.getCmdAssign("FUNIDT")

                ' The field-id text comes from FLDID, is replaced by FLDIDF when that is given,
                ' and gets FLDIDT appended; for example, FLDID=5 with FLDIDT=9 gives "5 - 9",
                ' FLDIDF=3 with FLDIDT=9 gives "3 - 9", and FLDIDT=9 alone gives "9".
                If Len(common.getCmdAssign("FLDID")) > 0 Then
                    ffldid.Text = common.getCmdAssign("FLDID")
                End If

                If Len(common.getCmdAssign("FLDIDF")) > 0 Then
                    ffldid.Text = common.getCmdAssign("FLDIDF")
                    If Len(common.getCmdAssign("FLDIDT")) > 0 Then
                        ffldid.Text += " - "
                    End If
                End If
                If Len(common.getCmdAssign("FLDIDT")) > 0 Then
                    ' The dash is added here only when FLDIDF is absent, because the FLDIDF branch
                    ' above has already appended one.
                    If Len(common.getCmdAssign("FLDIDF")) = 0 AndAlso Len(common.getCmdAssign("FLDID")) > 0 Then
                        ffldid.Text += " - "
                    End If
                    ffldid.Text += common.getCmdAssign("FLDIDT")
                End If


                ' With AUTOYM set, the current range bounds and a fldid filter built from the
                ' field-id text go to subCom.getYMRange, and the values of lY1 and lY2 after that
                ' call replace both month boxes.
                If common.getCmdAssignInt("AUTOYM") > 0 Then
                    Dim lY1, lY2 As Integer
                    Dim lSql1 As String
                    lY1 = CInt(common.getValue(fymf.Text))
                    lY2 = CInt(common.getValue(fymt.Text))
                    lSql1 = ""
                    lSql1 += comDB.getDefSqlParse(1, " and ", "fldid", ffldid.Text)

                    Call subCom.getYMRange("%transdate%", lSql1, common.getCmdAssignInt("AUTOYM"), lY1, lY2)
                    fymf.Text = Format(lY1, "")
                    fymt.Text = Format(lY2, "")
                End If

            Case 1
                ' This is the first of three parameter passes (modes 1, 2 and 3). Each checkbox is
                ' keyed by its assignment name, and the later passes run after the TRSOPT defaults
                ' and after the lock.
                Call sd1700_SetInitParm(1, "KEYIN", fKeyIn)
                Call sd1700_SetInitParm(1, "FDISK", fDisk)
                Call sd1700_SetInitParm(1, "FBASE", fBase)
                Call sd1700_SetInitParm(1, "FDISKCLS", fDiskClear)
                Call sd1700_SetInitParm2(1, "TRAN", fTrans)
                Call sd1700_SetInitParm(1, "FUPD", fUpdate)
                Call sd1700_SetInitParm(1, "UVLD", updValid)
                Call sd1700_SetInitParm(1, "YUPD", fYearUpdate)
                Call sd1700_SetInitParm(1, "ADVCHK", advChk)
                Call sd1700_SetInitParm2(1, "FADVCHK", FAdvChk)
                ' Year processing is hidden here; a TRSYEAR assignment further down can show it
                ' again.
                FYearProc.Enabled = False
                FYearProc.Visible = False


            Case 10

        End Select

        ' Only the last digit of TRSOPT counts, so 12 acts like 2. The two presets differ only in
        ' whether fUpdate starts checked.
        lTrsOpt = common.getCmdAssignInt("TRSOPT")
        Select Case lTrsOpt Mod 10
            Case 1
                fKeyIn.Checked = False
                fBase.Checked = True
                fDiskClear.Checked = False
                fTrans.Checked = True
                fUpdate.Checked = True
                advChk.Checked = True

            Case 2
                fKeyIn.Checked = False
                fBase.Checked = True
                fDiskClear.Checked = False
                fTrans.Checked = True
                fUpdate.Checked = False
                advChk.Checked = True

        End Select

        ' The second pass follows the TRSOPT presets, so assigned parameters can change those
        ' defaults. FPROCYEAR is applied only in this pass.
        Call sd1700_SetInitParm(2, "KEYIN", fKeyIn)
        Call sd1700_SetInitParm(2, "FDISK", fDisk)
        Call sd1700_SetInitParm(2, "FBASE", fBase)
        Call sd1700_SetInitParm(2, "FDISKCLS", fDiskClear)
        Call sd1700_SetInitParm2(2, "TRAN", fTrans)
        Call sd1700_SetInitParm(2, "FUPD", fUpdate)
        Call sd1700_SetInitParm(2, "YUPD", fYearUpdate)
        Call sd1700_SetInitParm(2, "ADVCHK", advChk)
        Call sd1700_SetInitParm2(2, "FADVCHK", FAdvChk)

        Call sd1700_SetInitParm2(2, "FPROCYEAR", FYearProc)

        ' A positive last digit locks nearly every option and leaves only the month range, fTrans
        ' and fChk editable. Because VB Mod keeps the sign, a negative TRSOPT such as -1 gives -1
        ' and locks nothing.
        Select Case lTrsOpt Mod 10
            Case Is > 0
                ftype.Enabled = False
                fclsid.Enabled = False
                ffunid.Enabled = False
                ffldid.Enabled = False
                fUpdate.Enabled = False
                updValid.Enabled = False
                fYearUpdate.Enabled = False
                FDetail.Enabled = False
                SkipYear.Enabled = False
                SkipPage.Enabled = False
                advChk.Enabled = False
                FMinMk.Enabled = False
                fKeyIn.Enabled = False
                fBase.Enabled = False
                fDisk.Enabled = False
                fDiskClear.Enabled = False
                fTransChk.Enabled = False
                FAdvChk.Enabled = False
                FYearProc.Enabled = False
                fymf.Enabled = True
                fymt.Enabled = True

                fTrans.Enabled = True
                fChk.Enabled = True
                FYearProc.Visible = False
                FYearProc.Enabled = False

                ' TRSOPT2=1 reopens the update and report options while keeping the source and
                ' check options locked.
                If common.getCmdAssignInt("TRSOPT2") = 1 Then
                    fUpdate.Enabled = True
                    fYearUpdate.Enabled = True
                    FDetail.Enabled = True
                    SkipYear.Enabled = True
                    SkipPage.Enabled = True
                    advChk.Enabled = True
                    FMinMk.Enabled = True
                End If

        End Select

        ' The third pass follows the lock, so an assigned parameter here applies on top of the
        ' enabled states just set.
        Call sd1700_SetInitParm(3, "KEYIN", fKeyIn)
        Call sd1700_SetInitParm(3, "FDISK", fDisk)
        Call sd1700_SetInitParm(3, "FBASE", fBase)
        Call sd1700_SetInitParm(3, "FDISKCLS", fDiskClear)
        Call sd1700_SetInitParm2(3, "TRAN", fTrans)
        Call sd1700_SetInitParm(3, "FUPD", fUpdate)
        Call sd1700_SetInitParm(3, "UVLD", updValid)
        Call sd1700_SetInitParm(3, "YUPD", fYearUpdate)
        Call sd1700_SetInitParm(3, "ADVCHK", advChk)
        Call sd1700_SetInitParm2(3, "FADVCHK", FAdvChk)

        ' With 17RO above 0, every option is disabled; above 1, Panel1 is also hidden. fTrans is
        ' forced on unless either advanced-check assignment is nonzero.
        If Val(common.getCmdAssign("17RO")) > 0 Then
            If Val(common.getCmdAssign("17RO")) > 1 Then
                Panel1.Visible = False
            End If
            If common.getCmdAssignInt("fadvchk") = 0 AndAlso common.getCmdAssignInt("ADVCHK") = 0 Then
                fTrans.Checked = True
            End If
            fKeyIn.Enabled = False
            fDisk.Enabled = False
            fBase.Enabled = False
            fDiskClear.Enabled = False
            fTrans.Enabled = False
            fUpdate.Enabled = False
            updValid.Enabled = False
            fYearUpdate.Enabled = False
            advChk.Enabled = False
            FAdvChk.Enabled = False
            fChk.Enabled = False    '檢查母檔
            fTransChk.Enabled = False   '檢查轉置檔
            FDetail.Enabled = False '顯示明細
            SkipYear.Enabled = False    '跳過第一年
            SkipPage.Enabled = False    '跳頁
            FMinMk.Enabled = False  '最小量
            advChk.Enabled = False
            FYearProc.Enabled = False
        End If

        ' This runs after the read-only block, so updv re-enables and checks updValid even when
        ' 17RO is set.
        If common.getCmdAssignInt("updv") > 0 Then
            updValid.Visible = True
            updValid.Enabled = True
            updValid.Checked = True
        End If

        ' TRSYEAR likewise runs after the earlier hiding, so it shows and enables year processing
        ' whatever the TRSOPT and 17RO rules did.
        If common.getCmdAssignInt("TRSYEAR") > 0 Then
            FYearProc.Enabled = True
            FYearProc.Visible = True
        End If


        ' In unit mode 9, the transfer-check and minimum options are hidden and disabled
        ' regardless of the earlier rules.
        Select Case common.sUnitMode
            Case 9
                fTransChk.Visible = False
                FMinMk.Visible = False
                fTransChk.Enabled = False
                FMinMk.Enabled = False
        End Select

        ' TRSADV=1 is the final rule: it leaves a transfer-only screen by checking fTrans and
        ' hiding and disabling all other options except fKeyIn, fBase and fTrans.
        Select Case common.getCmdAssignInt("TRSADV")
            Case 1
                fTrans.Checked = True
                fDisk.Enabled = False
                fDiskClear.Enabled = False
                fUpdate.Enabled = False
                fYearUpdate.Enabled = False
                updValid.Enabled = False
                fChk.Enabled = False    '檢查
                FDetail.Enabled = False
                SkipYear.Enabled = False
                SkipPage.Enabled = False
                FMinMk.Enabled = False  '最小量
                fTransChk.Enabled = False   '檢查轉置檔
                FAdvChk.Enabled = False
                FYearProc.Enabled = False
                advChk.Enabled = False

                fDisk.Visible = False
                fDiskClear.Visible = False
                fUpdate.Visible = False
                fYearUpdate.Visible = False
                updValid.Visible = False
                fChk.Visible = False
                FDetail.Visible = False
                SkipYear.Visible = False
                SkipPage.Visible = False
                FMinMk.Visible = False
                fTransChk.Visible = False
                FAdvChk.Visible = False
                FYearProc.Visible = False
                advChk.Visible = False

        End Select
        ' Exit Sub here keeps the normal path from falling into the error handler.
        Exit Sub
ErrorP:
        Resume Next
    End Sub

    ''' <summary>
    ''' The checkboxes are tested in priority order: fTrans gives 1 with mode 1; fChk or fTransChk
    ''' gives 2, with mode 1 only for fTransChk; FAdvChk gives 6 with mode 1; FYearProc gives 9.
    ''' With nothing checked, the result is 0, and for 9 or 0 gProcMode is left as it was.
    ''' </summary>
    Function sd17000_SetType() As Integer
        If fTrans.Checked = True Then
            sd17000_SetType = 1
            gProcMode = 1
        ElseIf fChk.Checked = True OrElse fTransChk.Checked = True Then
            sd17000_SetType = 2
            gProcMode = 0
            If fTransChk.Checked = True Then
                gProcMode = 1
            End If
        ElseIf FAdvChk.Checked = True Then
            sd17000_SetType = 6
            gProcMode = 1
        ElseIf FYearProc.Checked = True Then
            sd17000_SetType = 9
        End If
    End Function

    Sub reportData()
    End Sub

    ''' <summary>
    ''' The title row is written only while gFldCnt is 0, but gFldCnt grows on every call. Slots
    ''' 1–10 of gXlsVal are saved and restored, so the data row the caller is building survives the
    ''' title write.
    ''' </summary>
    Sub sd1700_P301_PrintTitle()
        On Error GoTo ErrorP

        If gFldCnt = 0 Then
            Dim lTmpXlsVal(10) As String
            Dim lI As Integer
            For lI = 1 To 10
                lTmpXlsVal(lI) = gXlsVal(lI)
            Next lI

            gXlsVal(1) = Format(gWFldid)
            gXlsVal(2) = gWFldNm
            gXlsVal(3) = gWCodeCNm(1)
            gXlsVal(4) = gWCodeCNm(2)
            gXlsVal(5) = gWCodeCNm(3)
            gXlsVal(6) = gWCodeCNm(4)
            gXlsVal(7) = gWCodeCNm(5)
            gXlsVal(8) = ""

            Dim lSql1 As String
            Dim lDs1 As DataTable
            Dim lDr1 As DataRow
            ' Column 8 lists every type-funid pair in std11 for this field, joined by "/", with
            ' the leading slash removed by Mid; for example, rows (1,20) and (2,31) give
            ' "1-20/2-31".
            lSql1 = "select type ,funid  from std11 " &
                    " where fldid=" & Format(gWFldid, "0")
            Call comDB.tableOpen(1, 67, lSql1, "std11")
            lDs1 = comDB.tableGetSource(67)
            lSql1 = ""
            For Each lDr1 In lDs1.Rows
                lSql1 += "/" & Trim(Format(lDr1.Item("type"), "") & "-" & Format(lDr1.Item("funid"), ""))
            Next
            gXlsVal(8) = Trim(Mid(lSql1 & " ", 2))
            Call setXlsItem()
            For lI = 1 To 10
                gXlsVal(lI) = lTmpXlsVal(lI)
            Next lI
        End If

        gFldCnt += 1
        Exit Sub
ErrorP:
        Call common.sysStdMsg("E000", "sd1700 p301_printtitle err::" + Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' lWi indexes the parent record in gComAmt, lOldAmt2 is its amount, and lYM labels the output
    ''' row. The error count is raised first and undone if no level shows a mismatch.
    ''' </summary>
    Sub sd1700_P415_ErrorReport(lOldAmt2 As Double, lNewAmt As Double, lWi As Integer, lYM As String)
        On Error GoTo ErrorP
        Dim lSumAmt2 As Double
        Dim lA, lB, lC, lI, lJ, lK, lX As Integer
        gProcErrCnt += 1

        ' The level to check starts at the one stored in code slot 6 of the parent record.
        lC = gComAmt(lWi).code(6)

Cont1:
        If gComAmt(lWi).code(7) = 1 Then
        End If

        lI = gComAmt(lWi).code(lC)

        ' lA stays -1 when the parent's code has no definition at this level, and then no siblings
        ' are summed.
        lA = -1
        For lJ = 1 To subCom.gCodeCnt(lC)
            If subCom.gCodeDef(lC, lJ).codeVal = lI Then
                lA = subCom.gCodeDef(lC, lJ).level
                Exit For
            End If
        Next
        If lA = -1 Then
        Else
            lSumAmt2 = 0
            ' A sibling is any other record that matches the parent on all five codes except level
            ' lC. Its amt1 is added when its lC code falls in the parent code's valFrom–valTo
            ' range; for example, with parent code 100 covering 101–199, a sibling coded 150
            ' counts and one coded 200 does not.
            For lB = 1 To gComCnt1
                If lWi = lB Then
                    Continue For
                End If
                lX = -1
                For lK = 1 To 5
                    If lK = lC Then
                        Continue For
                    End If
                    If gComAmt(lWi).code(lK) <> gComAmt(lB).code(lK) Then
                        lX = 0
                        Exit For
                    End If
                Next lK
                If lX = 0 Then
                    Continue For
                End If
                For lJ = 1 To subCom.gCodeCnt(lC)
                    If subCom.gCodeDef(lC, lJ).codeVal = lI Then
                        Select Case gComAmt(lB).code(lC)
                            Case subCom.gCodeDef(lC, lJ).valFrom _
                            To subCom.gCodeDef(lC, lJ).valTo
                                lSumAmt2 += gComAmt(lB).amt1
                        End Select
                    End If
                Next lJ
            Next lB
        End If
        ' A match within gMinValue2, or a zero sum, moves one level down, wrapping from 1 to 5,
        ' and retries until gLvl11 is reached without checking that level; for example, starting
        ' at 3 with gLvl11=1, levels 3 and 2 are checked.
        If Math.Abs(lSumAmt2 - lOldAmt2) < gMinValue2 OrElse lSumAmt2 = 0 Then
            '差額小數點五位內, 表 input 單位與 計算單位 不一致
            lC -= 1
            If lC < 1 Then
                lC = 5
            End If
            If lC <> gLvl11 Then
                GoTo Cont1
            End If
            gProcErrCnt -= 1
            Exit Sub
        Else
            '輸出

            gTotCnt += 1
            ' The title row, if still due, is written before this mismatch row.
            Call sd1700_P301_PrintTitle()
            gXlsVal(1) = lYM    '時間
            Call sd1700_P302_SetCodeNm(gComAmt(lWi).code(1),
                                       gComAmt(lWi).code(2),
                                       gComAmt(lWi).code(3),
                                       gComAmt(lWi).code(4),
                                       gComAmt(lWi).code(5),
                                       gXlsVal(3),
                                       gXlsVal(4),
                                       gXlsVal(5),
                                       gXlsVal(6),
                                       gXlsVal(7))
            gXlsVal(2) = Format(lOldAmt2)
            ' The difference is truncated to five decimals on scaled integers; for example, old
            ' 10.123456 and sum 10 give (1012345 - 1000000) / 100000 = 0.12345.
            gXlsVal(8) = "明細:" & Format(lSumAmt2, "#,##0.#####") &
                        " 差:" &
                        Format((Int(lOldAmt2 * 100000) - Int(lSumAmt2 * 100000)) / 100000, "#,##0.#####")
            Call setXlsItem()
            ' Columns 3 to 7 are cleared so each detail row shows only the child's code at the
            ' checked level, while the time in column 1 is kept.
            If FDetail.Checked = True Then
                For lK = 3 To 7
                    gXlsVal(lK) = ""
                Next lK
                Call sd1700_P415_ErrorReportDetail(lWi, lC, "")
            End If
        End If
        Exit Sub
ErrorP:
        Call common.sysStdMsg("E000", "sd1700 p415_errorReport err:" + Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' This recursive walk looks at the children of lWi at level lLvl11. A child with trsDt 0 while
    ''' gErrTrsMk is 0 is expanded into its own children, adding " / code" to lDepCode; any other
    ''' child is written as a row.
    ''' </summary>
    Sub sd1700_P415_ErrorReportDetail(lWi As Integer, lLvl11 As Integer, lDepCode As String)
        Dim lI, lA, lX, lOldCode, lNewCode As Integer
        For lI = 1 To gComCnt1
            If lWi = lI Then
                Continue For
            End If
            lX = -1
            For lA = 1 To 5
                If lA = lLvl11 Then
                    Continue For
                End If
                If gComAmt(lWi).code(lA) <> gComAmt(lI).code(lA) Then
                    lX = 0
                    Exit For
                End If
            Next lA
            If lX = 0 Then
                Continue For
            End If

            ' After recursion, lWi is the child, so the range comes from the definition of that
            ' child's own code.
            lOldCode = gComAmt(lWi).code(lLvl11)
            For lA = 1 To subCom.gCodeCnt(lLvl11)
                If subCom.gCodeDef(lLvl11, lA).codeVal = lOldCode Then
                    lNewCode = gComAmt(lI).code(lLvl11)
                    Select Case lNewCode
                        Case subCom.gCodeDef(lLvl11, lA).valFrom _
                        To subCom.gCodeDef(lLvl11, lA).valTo
                            If gComAmt(lI).trsDt = 0 And gErrTrsMk = 0 Then
                                Call sd1700_P415_ErrorReportDetail(lI, lLvl11, lDepCode & " / " & Format(lNewCode, ""))
                            Else
                                gXlsVal(lLvl11 + 2) = Format(lNewCode, "0") & "-" & subCom.getCodeIdName(gWCodeType(lLvl11), lNewCode)
                                Call sd1700_P301_PrintTitle()
                                If gFldCnt >= 1 Then
                                    gXlsVal(2) = Format(gComAmt(lI).amt1)
                                    If Len(lDepCode) = 0 Then
                                        gXlsVal(8) = ""
                                    Else
                                        ' Mid drops the leading " /" of the path, so " / 150 /
                                        ' 155" prints as "( 150 / 155 )".
                                        gXlsVal(8) = "(" & Mid(lDepCode, 3) & " )"
                                    End If
                                    Call setXlsItem()
                                End If
                            End If
                    End Select
                End If
            Next lA
        Next lI
    End Sub

    ''' <summary>
    ''' Copies code slots 1–7, lowCode slots 1–5 and the five scalar fields from lSou into lDest,
    ''' skipping any statement that fails.
    ''' </summary>
    Sub copyTypeCompute(lSou As TypeCompute, lDest As TypeCompute)
        On Error Resume Next
        Dim lI As Integer
        For lI = 1 To 7
            lDest.code(lI) = lSou.code(lI)
        Next lI
        For lI = 1 To 5
            lDest.lowCode(lI) = lSou.lowCode(lI)
        Next lI
        lDest.amt1 = lSou.amt1
        lDest.amt2 = lSou.amt2
        lDest.premk = lSou.premk
        lDest.premk2 = lSou.premk2
        lDest.trsDt = lSou.trsDt

        Exit Sub
        Call common.sysStdMsg("E000", "sd1700 copytypecompute err:" + Err.Description)
        Resume Next

    End Sub

    Sub sd1700_P410_Report(ByVal lType As Integer, ByVal lFile As String, ByVal lFldid As Integer, ByVal lYY As Integer, ByVal lMM As Integer, ByVal lDD As Integer)
    End Sub

    Sub sd1700_P410_Report2(ByVal LType3 As Integer, ByVal LFile As String, ByVal LType As Integer, ByVal LRptId As Integer, ByVal LOrgid As Integer, ByVal LFldSql As String)
        On Error GoTo ErrorP
        Exit Sub
ErrorP:
        Call common.sysStdMsg("E000", "sd1700 p410_report2 err:" + Err.Description)
        Resume Next
    End Sub
End Class
