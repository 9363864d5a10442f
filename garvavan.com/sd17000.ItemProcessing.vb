' Text comparison mode makes every string test in this class case-insensitive, including the
' table-name check in sd1700_P300_Proc, the memo marks such as "END" and the leading " and" strip
' in source lines.
Option Compare Text

Imports System.IO.Compression
Imports System.Text
Imports Newtonsoft.Json

Partial Public Class sd17000
    Inherits stdForm

    ''' <summary>
    ''' Sheet name that sd1700_P110_ProcFinish passes to gXls.pastData when it flushes the report
    ''' buffer.
    ''' </summary>
    Dim gRptSheet As String

    ''' <summary>
    ''' Holds bit 16 of the item's autoCompyy mask (0 or 16); when nonzero, sd1700_P400_Proc runs
    ''' the monthly step for entries marked 1 or 9.
    ''' </summary>
    Dim gWAutoCompMM As Integer

    ''' <summary>
    ''' Sum of bits 4 and 8 of autoCompyy, so 0, 4, 8 or 12; any nonzero value turns on the yearly
    ''' step, which then also runs for month 6.
    ''' </summary>
    Dim gWAutoYear As Integer

    ''' <summary>
    ''' Bit 32 of autoCompyy, so 0 or 32.
    ''' </summary>
    Dim gWAutoForec As Integer

    ''' <summary>
    ''' Current item id; sd1700_P301_SetItem sets it to 0 when the item cannot be loaded, and
    ''' sd1700_P400_Proc reads it back to decide whether to process the entry.
    ''' </summary>
    Dim gWFldid As Integer

    ''' <summary>
    ''' Lower year of the item's valid range, copied from the item attributes on each
    ''' sd1700_P301_SetItem call.
    ''' </summary>
    Dim gWValidYYF As Integer

    ''' <summary>
    ''' Reset to 0 at the start of every sd1700_P301_SetItem call.
    ''' </summary>
    Public gMulti As Integer

    ''' <summary>
    ''' Source definitions indexed by block (1 to 5, from the SO suffix) and by a 1-based entry
    ''' number; the second bound grows with ReDim Preserve as entries are parsed.
    ''' </summary>
    Dim gSouAtr(,) As typeSouType

    ''' <summary>
    ''' Set to -1 by sd1700_P400_Proc when any entry in gFldList has a day value above 0, otherwise
    ''' 0.
    ''' </summary>
    Public gDayMark As Integer

    ''' <summary>
    ''' Starting progress value; sd1700_P400_Proc spreads the remaining range up to 90 evenly over
    ''' the listed items.
    ''' </summary>
    Dim gProcBase As Single

    ''' <summary>
    ''' First removes rows from lTo whose key would collide with incoming data, then inserts rows
    ''' from lFrom for the gYmStr2 period, where the key is fldid, yy, mm, dd and code1 to code5.
    ''' </summary>
    Sub sd1700_P300_Proc(lFrom As String, lTo As String)
        Dim i As Integer, xSql As String

        ' Identical names mean copying a table onto itself; under Option Compare Text the names
        ' are compared case-insensitively.
        If lFrom = lTo Then
            Exit Sub
        End If

        If Not IsNothing(gRunForm) Then
            gRunForm.setMessage(2, "媒體資料轉檔中 !")
        End If
        setMessage(2, "媒體資料轉檔中 !")

        ' Without the clear option, one set-based update touches only lTo rows whose full key also
        ' exists in lFrom; with it, every row of each listed item in the period is updated,
        ' whether or not the source holds it.
        If fDiskClear.Checked = False AndAlso gDiskClear = 0 Then
            If Not IsNothing(gRunForm) Then
                gRunForm.setMessage(2, "刪除資料庫重複之資料中 !")
            End If

            ' getDelM02Val supplies the SET part of the update, and fldid<1000000000 keeps higher
            ' ids out of the update.
            xSql = "update " & lTo & getDelM02Val("") & "  where " & gYmStr2 & " and fldid<1000000000 "
            xSql += getDefSqlParse(1, " and ", "fldid", ffldid.Text)

            ' The std11 join is added only when a type or function filter is given; the type is
            ' passed as both range ends, so it matches one exact value.
            If Val(ftype.Text) > 0 OrElse Len(Trim(ffunid.Text)) > 0 Then
                xSql &= " and exists ( select std11.fldid from std11 where std11.fldid=" & lTo & ".fldid "
                xSql += getSqlRange(0, " and std11.type ", Format(Val(ftype.Text), "0"), Format(Val(ftype.Text), "0"), "")
                xSql += getDefSqlParse(1, " and ", "std11.funid", ffunid.Text)
                xSql += getDefSqlParse(1, " and ", "std11.fldid", ffldid.Text)
                xSql &= " ) "
            End If

            ' Restricting to keys present in lFrom leaves lTo rows that the source does not carry
            ' untouched.
            xSql &= " and exists ( select fldid from " & lFrom & " f "
            xSql &= " where " & lTo & ".fldid=f.fldid and " & lTo & ".yy=f.yy and " & lTo & ".mm=f.mm and " & lTo & ".dd=f.dd"
            xSql &= " and " & lTo & ".code1=f.code1 and " & lTo & ".code2=f.code2 and " & lTo & ".code3=f.code3 and " & lTo & ".code4=f.code4 and " & lTo & ".code5=f.code5 ) "
            executeSqlBatch(xSql)
        Else
            ' Builds a comma list of the listed fldids for the insert; for ids 101 and 205 it
            ' becomes ",101,205" and then " and fldid in (101,205 ) ".
            gTmpSql = ""
            For i = 1 To gFldListCnt
                If Not IsNothing(gRunForm) Then
                    gRunForm.setMessage(2, "清除資料庫重複之資料中 !  (" & Format(gFldList(i).fldid, "") & ")")
                End If
                xSql = " where fldid=" & Format(gFldList(i).fldid, "0")
                xSql &= " and " & gYmStr2
                gTmpSql &= "," & Format(gFldList(i).fldid, "0")
                executeSqlBatch("update  " & lTo & getDelM02Val("") & xSql & " and fldid<1000000000")
            Next

            ' In the set-based branch gTmpSql is not rebuilt here, so the insert below uses
            ' whatever value it already holds.
            If Len(gTmpSql) > 0 Then
                gTmpSql = " and fldid in (" & Mid(gTmpSql, 2) & " ) "
            Else
                ' An empty item list limits the insert to fldid 1.
                gTmpSql = " and fldid=1 "
            End If
        End If

        If Not IsNothing(gRunForm) Then
            gRunForm.setMessage(2, "媒體資料轉入資料庫中, 請稍候 !", 5)
        End If
        setMessage(2, "媒體資料轉入資料庫中, 請稍候 !", 5)
        ' select * needs lFrom and lTo to have the same column order; the not exists guard skips
        ' any key already present, so a key never gets a second row from this insert.
        xSql = "insert into " & lTo & " select * from " & lFrom & " m "
        xSql &= " where " & gYmStr2 & gTmpSql

        xSql &= " and not exists (select * from  " & lTo & " a where a.fldid=m.fldid And a.yy=m.yy And a.mm=m.mm And  a.dd=m.dd  "
        xSql &= " and  a.code1=m.code1 And a.code2=m.code2 And a.code3=m.code3 And a.code4=m.code4 And a.code5=m.code5 ) "
        Call executeSql(xSql)

        If Not IsNothing(gRunForm) Then
            gRunForm.setMessage(3, "媒體資料轉資料庫完成 !", 5)
        End If
        setMessage(3, "媒體資料轉資料庫完成 !", 5)

    End Sub

    ''' <summary>
    ''' Loads the attributes of item lFldid into the shared gW* fields and, for advanced checks,
    ''' parses the item's reltext memo into gChkAtr and gSouAtr; later steps such as
    ''' sd1700_P302_SetCodeNm depend on this state.
    ''' </summary>
    Sub sd1700_P301_SetItem(lType As Integer, lFldid As Integer)
        Dim i, j, x1(), x2 As Integer, xSql As String
        Dim ftype As FldType
        Dim xTb As DataTable, xRow As DataRow
        Dim cName, xSouSql As String
        Dim xIdx As Integer

        ' Any runtime error shows a message and resumes at the next statement, so a bad memo line
        ' can leave partly filled check or source data instead of stopping the run.
        On Error GoTo L2

        ' Per-item state is cleared first so values from the previous item cannot carry over when
        ' this one fails to load.
        gMulti = 0
        gWChkFld = Nothing
        gWFldid = Nothing
        gWRelOrgFld = ""
        gWRelCnt = 0
        gMinValue2 = gMinValue
        ReDim gCodeItemCnt(5)

        ' lFldid is passed by value, so callers see the failure only through gWFldid being 0.
        If Not setFldItem(lFldid) Then
            gWFldid = 0
            lFldid = 0
            Return
        End If

        ' With the CHKV option, a positive gPointLen is used as the minimum value directly and a
        ' negative one as a power of ten, e.g. -2 gives 0.01; zero keeps gMinValue.
        If getCmdAssignInt("CHKV") > 0 Then
            If gPointLen > 0 Then
                gMinValue2 = gPointLen
            ElseIf gPointLen < 0 Then
                gMinValue2 = 10 ^ gPointLen
            End If
        End If

        gErrTrsMk = getCmdAssignInt("ETRS")

        ftype = getFldAttr(lFldid)
        If ftype.exist = 0 Then
            gWFldid = 0
            lFldid = 0
            Exit Sub
        End If

        gWAutoSqlMk = 0
        gDayMark2 = 0

        gWFldid = lFldid
        gWChkFld = ftype.chkFld
        gWAttr = ftype.attr
        ' autoCompyy is a bit mask and each flag keeps its bit's weight; for 21 (1+4+16) this
        ' gives gWAutoCompYY 1, gWAutoCompMM 16, gWAutoYear 4, gWAutoYear2 0 and gWAutoCode 0.
        gWAutoCompYY = ftype.autoCompyy And 1
        gWAutoCompMM = ftype.autoCompyy And 16
        gWAutoYear = (ftype.autoCompyy And 4) + (ftype.autoCompyy And 8)
        gWAutoYear2 = ftype.autoCompyy And 8


        gWAutoCode = ftype.autoCompyy And 2
        gWAutoForec = ftype.autoCompyy And 32
        gWAutoSqlMk = ftype.autoCompyy And 64
        gWAutoSqlMk = 1
        gWValidYYF = 0
        gWValidMMF = 0
        gWValidYYT = 999
        gWValidMMT = 99
        gWValidYYF = ftype.validYYf
        gWValidMMF = ftype.validMMf
        gWValidYYT = ftype.validYYt
        gWValidMMT = ftype.validMMt

        gWFldNm = ftype.chiName

        For i = 1 To 5
            gWCodeType(i) = ftype.codeType(i)
            gWCodeCNm(i) = ftype.codeNm(i)
            gWCodeID(i) = 0
            gWCodeNm(i) = ""
        Next

        gWRelCnt = 0
        ' For attributes 5 and 6 the space-separated related-item list becomes a SQL IN list ("101
        ' 205" gives "101,205"); only related items with attr 4 are loaded, each row filling
        ' gWRelFld(n, 0 to 5) with fldid and five code types.
        If gWAttr = 5 OrElse gWAttr = 6 Then
            gWRelOrgFld = ftype.relFldid
            If Len(gWRelOrgFld) > 3 Then
                xSql = "select fldid,codetype1, codetype2, codetype3,codetype4, codetype5 from stc07 " &
                             " where   fldid in (" & Replace(gWRelOrgFld, " ", ",") & ") and attr = 4 "
                xTb = tableOpenDup(0, 1, xSql, "stc07")
                If xTb.Rows.Count > 0 Then
                    For Each xRow In xTb.Rows
                        gWRelCnt += 1
                        For j = 0 To 5
                            gWRelFld(gWRelCnt, j) = xRow(j)
                        Next
                    Next
                End If
            End If
        End If

        ' Index 0 of gSouCnt and gChkCnt serves as a size mark used when growing the arrays;
        ' indexes 1 to 5 count entries per block.
        ReDim gSouCnt(5), gChkCnt(5)

        ' The memo is parsed for lType 6, or for lType 2 with advanced check on and gWChkFld Mod
        ' 100 above 0; otherwise the method stops here.
        If gWChkFld Mod 100 <= 0 OrElse lType <> 2 OrElse advChk.Checked = False Then
            If lType <> 6 Then
                Exit Sub
            End If
        End If

        ' xSql first holds this query, then after memoStart is reused to receive the text of each
        ' marked block.
        xSql = "select reltext from stc07 where fldid=" & Format(lFldid, "")

        chkSsp.AllowUserToAddRows = False

        ReDim gSouAtr(5, 5)
        ReDim gChkAtr(5, 5)


        ' The schk option is a digit mask, units digit for block 1 up to the ten-thousands digit
        ' for block 5; 0 enables all five, and 101 enables blocks 1 and 3 only.
        ReDim x1(10)
        x1(0) = getCmdAssignInt("schk")
        If x1(0) = 0 Then
            For i = 1 To 5
                x1(i) = 1
            Next
        Else
            If x1(0) Mod 10 > 0 Then x1(1) = 1
            If Int((x1(0) Mod 100) / 10) > 0 Then x1(2) = 1
            If Int((x1(0) Mod 1000) / 100) > 0 Then x1(3) = 1
            If Int((x1(0) Mod 10000) / 1000) > 0 Then x1(4) = 1
            If Int((x1(0) Mod 100000) / 10000) > 0 Then x1(5) = 1
        End If
        xTb = tableOpenDup(0, 1, xSql, "stc07")
        If xTb.Rows.Count > 0 Then
            xRow = xTb.Rows(0)
            memoStart(2, xRow, "reltext")

            ' Reads marked blocks in order until an END mark or an empty mark ends the method.
            Do While True
                xIdx = 2
                cName = memoGetMark(xIdx, xSql)
                Select Case cName
                    Case "END", ""
                        Exit Sub

                    Case "CT", "CT2", "CT3", "CT4", "CT5"
                        ' The digit after the two-letter mark selects the block; a bare "CT"
                        ' yields Val("") = 0, which becomes block 1.
                        xIdx = Val(Mid(cName, 3))
                        If xIdx <= 1 Then xIdx = 1
                        If x1(xIdx) > 0 Then
                            setGridDeFormat(99, chkSsp, xSql)

                            If chkSsp.ColumnCount > 1 Then
                                gChkCnt(xIdx) = chkSsp.RowCount
                                ' The array grows only when a block exceeds the mark by more than
                                ' 5, adding 10 spare slots; from (5,5), a 7-row block sets the
                                ' mark to 7 and resizes to (5,17). ReDim Preserve can only change
                                ' the last dimension.
                                If gChkCnt(xIdx) > gChkCnt(0) + 5 Then
                                    gChkCnt(0) = gChkCnt(xIdx)
                                    ReDim Preserve gChkAtr(5, gChkCnt(0) + 10)
                                End If


                                ' Grid columns map as 0 check mode, 1 term mode, 3 main source
                                ' (falling back to column 2, then 1), 4 and 5 a range evaluated by
                                ' getRateVal, 6 description; a zero upper bound makes the range
                                ' the single value chkfrom.
                                For i = 0 To gChkCnt(xIdx) - 1
                                    With chkSsp.Rows(i)
                                        gChkAtr(xIdx, i + 1) = New typeChkType
                                        gChkAtr(xIdx, i + 1).chkMode = Val(.Cells(0).Value)
                                        gChkAtr(xIdx, i + 1).termMode = Val(.Cells(1).Value)
                                        gChkAtr(xIdx, i + 1).mainSou = Val(.Cells(3).Value)
                                        gChkAtr(xIdx, i + 1).chkfrom = getRateVal(.Cells(4).Value)
                                        gChkAtr(xIdx, i + 1).chkto = getRateVal(.Cells(5).Value)
                                        gChkAtr(xIdx, i + 1).descs = Trim(.Cells(6).Value)
                                        If gChkAtr(xIdx, i + 1).mainSou = 0 Then
                                            gChkAtr(xIdx, i + 1).mainSou = Val(.Cells(2).Value)
                                        End If
                                        If gChkAtr(xIdx, i + 1).mainSou = 0 Then
                                            gChkAtr(xIdx, i + 1).mainSou = 1
                                        End If
                                        If gChkAtr(xIdx, i + 1).chkto = 0 Then
                                            gChkAtr(xIdx, i + 1).chkto = gChkAtr(xIdx, i + 1).chkfrom
                                        End If
                                    End With
                                Next
                            End If
                        End If

                    ' Each O line sets the formula of the next check row in order, so a CT block
                    ' must come before its CO block; O lines beyond the row count are ignored.
                    Case "CO", "CO2", "CO3", "CO4", "CO5"
                        xIdx = Val(Mid(cName, 3))
                        If xIdx <= 1 Then xIdx = 1
                        If x1(xIdx) > 0 Then
                            x2 = 0
                            memoTextStart(3, xSql)
                            Do While True
                                Select Case memoGetMark(3, xSouSql)
                                    Case "O"
                                        x2 += 1
                                        If gChkCnt(xIdx) >= x2 Then
                                            gChkAtr(xIdx, x2).formula = xSouSql
                                        End If
                                    Case "END", ""
                                        Exit Do
                                End Select
                            Loop
                        End If

                    ' The count is reset even for disabled blocks; an S line starts a new source
                    ' and a following V line fills code values of that latest source.
                    Case "SO", "SO2", "SO3", "SO4", "SO5"
                        xIdx = Val(Mid(cName, 3))
                        If xIdx <= 1 Then xIdx = 1
                        gSouCnt(xIdx) = 0

                        If x1(xIdx) > 0 Then
                            memoTextStart(3, xSql)
                            Do While True
                                Select Case memoGetMark(3, xSouSql)
                                    Case "S"
                                        gSouCnt(xIdx) += 1

                                        ' Same growth rule as the check rows: resize once the
                                        ' count passes the mark plus 5.
                                        If gSouCnt(xIdx) > gSouCnt(0) + 5 Then
                                            gSouCnt(0) = gSouCnt(xIdx)
                                            ReDim Preserve gSouAtr(5, gSouCnt(0) + 10)
                                        End If

                                        gSouAtr(xIdx, gSouCnt(xIdx)) = New typeSouType
                                        With gSouAtr(xIdx, gSouCnt(xIdx))
                                            ' Fixed-width layout: characters 1 to 10 hold the
                                            ' fldId, five 5-character fields from position 11 hold
                                            ' map indexes, and the rest from 36 is a SQL condition
                                            ' whose leading " and" is stripped.
                                            .fldId = Val(Mid(xSouSql, 1, 10))
                                            For x2 = 1 To 5
                                                .mapIdx(x2) = Val(Mid(xSouSql, x2 * 5 + 6, 5))
                                                ' codeIdx is indexed by the mapped value itself, so
                                                ' mapIdx(2) = 3 sets codeIdx(3) = 3.
                                                .codeIdx(.mapIdx(x2)) = .mapIdx(x2)
                                            Next
                                            .sql = Mid(xSouSql, 36)
                                            If Mid(.sql, 1, 4) = " and" Then
                                                .sql = Mid(.sql, 5)
                                            End If
                                        End With

                                    Case "V"
                                        For x2 = 1 To 5
                                            ' Five 5-character fields starting at positions 1, 6,
                                            ' 11, 16 and 21.
                                            gSouAtr(xIdx, gSouCnt(xIdx)).codeVal(x2) = Val(Mid(xSouSql, x2 * 5 - 4, 5))
                                        Next

                                    Case "END", ""
                                        Exit Do

                                End Select
                            Loop
                        End If

                End Select
            Loop

        End If

        Exit Sub

' Reports the error and continues at the statement after the failing one.
L2:
        sysStdMsg("E000", "sd1700 p301 err:" & Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Replaces the %crt%, %crt2% and %crt3% placeholders with the crt, crt2 and crt3 options
    ''' (defaults 1, 2, 3) before passing the text to getValue; "%crt2%*10" with crt2 unset becomes
    ''' "2*10".
    ''' </summary>
    Function getRateVal(lSou As String) As Double
        Dim xStr, xSou As String
        xStr = getCmdAssign("crt")
        If Len(xStr) = 0 Then xStr = 1
        xSou = "%crt%"
        lSou = getReplace(lSou, xSou, xStr)

        xStr = getCmdAssign("crt2")
        If Len(xStr) = 0 Then xStr = 2
        xSou = "%crt2%"
        lSou = getReplace(lSou, xSou, xStr)


        xStr = getCmdAssign("crt3")
        If Len(xStr) = 0 Then xStr = 3
        xSou = "%crt3%"
        lSou = getReplace(lSou, xSou, xStr)


        getRateVal = getValue(lSou)


    End Function


    ''' <summary>
    ''' Looks up names for five code ids using the code types of the item last loaded by
    ''' sd1700_P301_SetItem, so it must run after that call.
    ''' </summary>
    Sub sd1700_P302_SetCodeNm(lId1 As Integer, lId2 As Integer, lId3 As Integer,
                                 lId4 As Integer, lId5 As Integer,
                                 ByRef lNm1 As String, ByRef lNm2 As String, ByRef lNm3 As String,
                                 ByRef lNm4 As String, ByRef lNm5 As String)

        lNm1 = getCodeIdName(gWCodeType(1), lId1)
        lNm2 = getCodeIdName(gWCodeType(2), lId2)
        lNm3 = getCodeIdName(gWCodeType(3), lId3)
        lNm4 = getCodeIdName(gWCodeType(4), lId4)
        lNm5 = getCodeIdName(gWCodeType(5), lId5)

    End Sub


    ''' <summary>
    ''' Walks gFldList in order, loads each item with sd1700_P301_SetItem, tracks its period range,
    ''' runs the processing steps chosen by lType, the entry mark and the form options, and commits
    ''' once at the end.
    ''' </summary>
    Sub sd1700_P400_Proc(lType As Integer, lFile As String)
        Dim i As Integer, xStr As String
        Dim fldidold, yyS, yyE As Integer
        Dim yy, mm, dd As String
        Dim yymm11, yymm22, xYm As Integer
        Dim xMark, xCnt As Integer
        Dim xNoCheckDupMk As Integer
        Dim xERR5 As Integer

        xCnt = 0
        ' Restored only on normal completion; the getBreak exits return before the restore.
        xNoCheckDupMk = gNoCheckDupMk

        On Error GoTo L3

        If gFldListCnt = 0 Then Exit Sub

        If Not IsNothing(gRunForm) Then
            gRunForm.setMessage(8, gFunId & "統計項及複分類資料檢核中 ! ")
        End If
        setMessage(8, gFunId & "統計項及複分類資料檢核中 ! ")

        dataBaseClear(0)
        gFldBasePlus = 0
        gFUpdate = fUpdate.Checked

        ' Progress step is (90 - gProcBase) / (count + 1); with gProcBase 10 and 7 items each
        ' entry advances it by 10.
        gWCurVal = gProcBase
        gWCurTag = (90 - gWCurVal) / (gFldListCnt + 1)
        If gWCurTag <= 1 Then gWCurVal = 1
        setProgress(gWCurVal)

        gTrsCheckMk = Val(getCmdAssign("trschk"))

        fldidold = 0
        yymm11 = 0 : yymm22 = 0

        gFldPosLen = 0
        yyS = 0 : yyE = 0
        gDayMark = 0
        gDayMark2 = 0
        For i = 1 To gFldListCnt
            If gFldList(i).dd > 0 Then
                gDayMark = -1
            End If
        Next
        For i = 1 To gFldListCnt
            gWCurVal += gWCurTag
            With gFldList(i)
                gFldPosLen = 0
                xMark = .mark
                xCnt = 0
                yy = setFormat(.yy, "0")
                mm = setFormat(.mm, "0")
                dd = setFormat(.dd, "0")

                ' Range tracking restarts whenever fldid changes, so yyS and yyE span consecutive
                ' entries of one item; years 2023 with maxmm 12 and 2024 with maxmm 6 give 202312
                ' to 202406.
                If fldidold <> .fldid Then
                    yyS = 0 : yyE = 0
                End If

                gFldCnt = 0

                fldidold = .fldid
                If stdForm.getBreak Then
                    Exit Sub
                End If
                gWFldid = fldidold
                ' Year and month packed as yyyymm, e.g. 2024 and 3 give 202403.
                gCodeYM = .yy * 100 + .mm

                Call sd1700_P301_SetItem(lType, fldidold)
                ' Taking gWFldid back means an item that failed to load has fldidold 0 and skips
                ' all processing below.
                fldidold = gWFldid

                yymm11 = 0 : yymm22 = 0
                gFldPosLen = 0
                xYm = .yy * 100 + .maxmm
                If xYm < yyS OrElse yyS = 0 Then
                    yyS = xYm
                End If

                If xYm > yyE OrElse yyE = 0 Then
                    yyE = xYm
                End If

                xYm = .yy * 100 + .mm
                If xYm < yymm11 OrElse yymm11 = 0 Then
                    yymm11 = xYm
                End If

                If xYm > yymm22 OrElse yymm22 = 0 Then
                    yymm22 = xYm
                End If

                If fldidold > 0 Then
                    ' Items without auto code are always processed; auto-code items only when a
                    ' yearly flag is set.
                    If gWAutoCode = 0 OrElse gWAutoCompYY <> 0 OrElse gWAutoYear <> 0 Then
                        fldidold = .fldid

                        If Val(dd) > 0 Then
                            gDayMark2 = -1
                        End If
                        setProgress(gWCurVal)
                        If Not IsNothing(gRunForm) Then
                            gRunForm.setMessage(2, gFunId & "統計項- " & Format(fldidold, "") & " (" & yy & "/" & mm & ") 處理中 !")
                        End If
                        setMessage(2, gFunId & "統計項- " & Format(fldidold, "") & " (" & yy & "/" & mm & ") 處理中 !")

                        xStr += Format(fldidold, "") & " (" & yy & "/" & mm & ") " & Format(Now, "HH:mm:ss")

                        If gWAutoCode = 0 Then
                            If lType < 5 Then
                                If lType = 1 Then
                                    Call sd1700_SpecSqlProc(1, lFile, yy, mm, dd)
                                End If

                                ' AndAlso binds tighter than OrElse, so the last three tests form
                                ' one group; the row-by-row path runs for related items, for a
                                ' zero SQL mark, or for lType above 1 with both transfer options
                                ' off, else the SQL path runs.
                                If gWRelCnt > 0 OrElse gWAutoSqlMk = 0 OrElse lType > 1 AndAlso Not fTransChk.Checked AndAlso Not fTrans.Checked Then
                                    Call sd1700_P410_Proc(lType, lFile, yy, mm, dd)
                                    Call sd1700_P413_Compute(lType, lFile, yy, mm, dd)
                                    xCnt = sd1700_P415_Write(lType, lFile, yy, mm, dd)

                                Else
                                    Call SD1700_P410_ProcSql(lType, lFile, yy, mm, dd)
                                End If

                                ' On the SQL path xCnt stays 0 from the start of the iteration, so
                                ' with a transfer option checked this rerun always follows it.
                                If xCnt = 0 Then
                                    If fTrans.Checked OrElse fTransChk.Checked Then
                                        Call sd1700_SpecSqlProc(1, lFile, yy, mm, dd)
                                        Call sd1700_P415_Write(1, lFile, yy, mm, dd)
                                    End If
                                End If

                                ' Related items with more than one combination get a second pass
                                ' whose written count is added to xCnt.
                                If gWRelCnt > 0 AndAlso gComCnt1 > 1 Then
                                    Call sd1700_P410_Proc(lType, lFile, yy, mm, dd)
                                    Call sd1700_P413_Compute(lType, lFile, yy, mm, dd)
                                    xCnt += sd1700_P415_Write(lType, lFile, yy, mm, dd)

                                    If xCnt = 0 Then
                                        If fTrans.Checked OrElse fTransChk.Checked Then
                                            Call sd1700_P415_Write(1, lFile, yy, mm, dd)
                                        End If
                                    End If
                                End If

                                If lType = 1 OrElse (xCnt = 0 AndAlso (fTrans.Checked OrElse fTransChk.Checked)) Then
                                    Call sd1700_SpecSqlProc(2, lFile, yy, mm, dd)
                                End If

                            End If
                        End If

                        ' Monthly and yearly rollups run only for lType 9 on mark-9 entries, for
                        ' lType 1, or when a transfer option is on and nothing was written.
                        If (lType = 9 AndAlso xMark = 9) OrElse lType = 1 OrElse ((fTrans.Checked OrElse fTransChk.Checked) AndAlso xCnt = 0) Then
                            If gWAutoCompMM <> 0 Then
                                If xMark = 1 OrElse xMark = 9 Then
                                    Call sd1700_P420_ProcMonth(lType, lFile, yy, mm, dd)
                                End If
                            End If

                            If gWAutoCompYY <> 0 OrElse gWAutoYear <> 0 Then
                                If xMark = 1 OrElse xMark = 9 OrElse (gWAutoYear > 0 AndAlso Val(mm) = 6) Then
                                    ' Yearly processing is wrapped by special SQL stages 3 before
                                    ' and 4 after.
                                    Call sd1700_SpecSqlProc(3, lFile, yy, mm, dd)
                                    Call sd1700_P420_ProcYear(lType, xMark, lFile, yy, mm, dd)
                                    Call sd1700_SpecSqlProc(4, lFile, yy, mm, dd)
                                End If
                            End If

                        End If

                        xStr += " ~" & Format(Now, "HH:mm:ss") & sRtnMark

                        '--- genYyValue 
                        If lType = 7 Then
                            If gWAutoCompYY <> 0 OrElse gWAutoYear <> 0 Then
                                If xMark = 1 OrElse xMark = 9 OrElse (gWAutoYear > 0 AndAlso Val(mm) = 6) Then
                                    Call sd1700_P420_YearReport(lType, lFile, yy, mm, dd)
                                End If
                            End If
                        End If

                        ' Matches the parsing condition in sd1700_P301_SetItem, which fills the
                        ' check and source tables used here.
                        If (lType = 2 AndAlso advChk.Checked = True) OrElse lType = 6 Then
                            Call sd1700_P600_AdvCheck(lType, lFile, yy, mm, dd)

                        End If


                    End If
                End If

                If fldidold > 0 Then
                    ' Auto-code items skip the stage 1 and 2 calls above, so for lType 1 they run
                    ' here instead.
                    If lType = 1 AndAlso gWAutoCode > 0 Then
                        Call sd1700_SpecSqlProc(1, lFile, yy, mm, dd)
                        Call sd1700_SpecSqlProc(2, lFile, yy, mm, dd)
                    End If

                    ' Only lType 1 and 5, and lType 2 with the transfer check on, reach the
                    ' multi-period step; the rest jump to the break check.
                    Select Case lType
                        Case 1, 5
                        Case 2
                            If fTransChk.Checked = False Then
                                GoTo L2
                            End If
                        Case Else
                            GoTo L2
                    End Select


                    ' A mark of 9 passes the accumulated yyS to yyE range of the current item to
                    ' sd1700_P401_Proc.
                    If xMark = 9 Then
                        Call sd1700_P401_Proc(lType, lFile, yyS, yyE)
                    End If
                End If
L2:
                If stdForm.getBreak Then
                    Exit Sub
                End If
            End With
        Next

        If comDB.DBSet(1).mode > 1 Then
            setSleep(0.1)
        End If


        ' Batched statements from all items are committed together here.
        executeSqlCommit()

        gNoCheckDupMk = xNoCheckDupMk
        setProgress(gProcBase + gProcPlus)

        If Not IsNothing(gRunForm) Then
            gRunForm.setMessage(2, gFunId & "複分類及年度資料檢核完成")
        End If
        setMessage(2, gFunId & "複分類及年度資料檢核完成")
        Exit Sub

L3:

        ' xERR5 is local, so each call shows at most the first error message while every error
        ' still resumes at the next statement.
        xERR5 += 1
        If xERR5 <= 1 Then
            sysStdMsg("E000", "sd1700 p400_proc err::" & Err.Description)
        End If
        Resume Next
    End Sub


    ''' <summary>
    ''' When printing is on and the buffer holds data, appends a total-count line (12345 shows as
    ''' "12,345"), pastes the buffer at gXlsCol and gXlsRow, clears it so it is not pasted again,
    ''' then prints on device 1 or shows and saves to gXlsOutFile.
    ''' </summary>
    Sub sd1700_P110_ProcFinish()

        If gPrtMark = 1 AndAlso gXlsPast.Length > 0 Then
            gXlsPast.Append(vbCrLf).Append("總筆數:").Append(vbTab).Append(Format(gProcErrCnt, "##,##0")).Append(vbCr)
            gXls.pastData(2, gRptSheet, Format(gXlsCol, ""), Format(gXlsRow, ""), gXlsPast.ToString)
            gXlsPast.Clear()
            gXls.xlsShow(0)
            Select Case gPrt.curDevice
                Case 1
                    gXls.print(1)
                Case Else
                    gXls.xlsShow(1, gXlsOutFile, "")
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Creates a fresh form instance and runs the instance overload over the period from two months
    ''' before sDateYM up to sDateYM.
    ''' </summary>
    Shared Sub sd1700_updateValid()
        Dim xsd17000 As New sd17000
        Dim xYm2 As Integer
        xYm2 = sDateYM - 2
        ' Months 1 and 2 wrap into the prior year: 202401 gives (2024 - 1) * 100 + 11 = 202311,
        ' 202402 gives 202312, while 202405 simply gives 202403.
        If sDateYM Mod 100 < 3 Then
            xYm2 = (sDateYM \ 100 - 1) * 100 + (sDateYM Mod 100 + 10)
        End If

        xsd17000.sd1700_updateValid(5, xYm2, sDateYM)

    End Sub

End Class
