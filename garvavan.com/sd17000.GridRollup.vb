' Rolls up source amounts over a five-dimensional grid of code values and writes the derived cells
' back to the same table. Two smaller helpers buffer report rows for a sheet and prepare a
' temporary work table. SD1700_P410_ProcSql3 reads the source rows (transdate>0) for one field and
' date. It maps each code1 to code5 value to its position in the per-dimension lists kept in
' codeDefType, and stores amounts in m02dataType blocks indexed by the first three positions. It
' then walks the range definitions in gCodeDef from the deepest level up, sums each target cell's
' range into nAmt, and merges that into amt. Last, it bulk-writes every non-source cell with a
' nonzero amount as a transdate=0 row.
Option Compare Text
Imports System.Text
Imports Spire.Xls
Imports Newtonsoft.Json.Linq
Partial Public Class sd17000
    Inherits stdForm
    ' sd17000_condDefine
    Public Class typeFldList
        Public fldid As Integer
        Public yy As Integer
        Public mm As Integer
        Public dd As Integer
        Public maxmm As Integer
        Public mark As Integer
    End Class
    Public Class TypeCompute
        ''' <summary>
        ''' code has indexes 0 to 7 and lowCode 0 to 5, since a VB array declaration gives the upper
        ''' bound, not the count.
        ''' </summary>
        Public code(7) As Integer
        Public lowCode(5) As Integer
        Public amt1 As Double
        Public amt2 As Double
        Public trsDt As Integer
        Public premk As String
        Public premk2 As String
    End Class
    Public Class typeSouType
        Public fldId As Integer
        ''' <summary>
        ''' Each of these arrays has six slots, indexes 0 to 5.
        ''' </summary>
        Public mapIdx(5) As Integer
        Public codeIdx(5) As Integer
        Public codeVal(5) As Integer
        Public sql As String
    End Class
    Public Class typeChkType
        Public chkMode As Integer
        Public termMode As Integer
        Public formula As String
        Public mainSou As Integer
        Public chkfrom As Double
        Public chkto As Double
        Public descs As String
    End Class
    ''' <summary>
    ''' Acts only when gWAttr is 1, 2, 3, 5 or 6. When competing rolled values meet a cell,
    ''' attribute 5 keeps the smaller nonzero one and the others keep the larger; see the flush step
    ''' below.
    ''' </summary>
    Public Sub SD1700_P410_ProcSql3(lType As Integer, lOrgFile As String, lYY As String, lMM As String, lDD As String)
        Dim lCode(5) As Integer
        Dim lSql As String
        Dim xl, i, nI, k As Integer
        Dim whereStr As String

        Dim dt As DataTable
        Dim dr As DataRow
        Dim amtR As Integer
        Dim amtCnt As Integer
        Dim chkR As Integer
        Dim m02data(,,) As m02dataType
        Dim lWeek As Integer
        Dim dtNow As Date = Now
        Dim lTicks As Long = dtNow.Ticks
        Dim p1(5) As Integer
        Dim p2(5) As Integer
        Dim i1(5) As Integer
        Dim i2(5) As Integer

        Dim amount As Double
        Dim j1, j2, k1, k2, h1, h2, j, h As Integer
        Dim p3, p4 As Integer

        ' The incoming bulk-copy mark is saved here so comDB.gBcpMark can be set back after the
        ' write pass.
        Dim memBcp = gBcpMark

        ' Any runtime error jumps to Err_Renamed, which reports and then resumes at the statement
        ' after the failing one, so the method carries on instead of stopping.
        On Error GoTo Err_Renamed

        ' With no range definitions in any of the five dimensions there is nothing to roll up.
        If gCodeCnt(1) = 0 And gCodeCnt(2) = 0 And gCodeCnt(3) = 0 And gCodeCnt(4) = 0 And gCodeCnt(5) = 0 Then Exit Sub


        Select Case gWAttr
            Case 1, 2, 3, 5, 6

                setProgress(CInt(gWCurVal))
                comDB.executeSqlCommit()

                ' whereStr is reused by the update before the write pass, so the read and the
                ' rewrite cover the same field, date and code filter.
                whereStr = " where fldid=" & Format(gWFldid, "0") &
                " and yy=" & common.setFormat(lYY, "0") &
                " and mm=" & common.setFormat(lMM, "0") &
                " and dd=" & common.setFormat(lDD, "0") &
                subCom.gCodeAFldSql

                ' Column order matters: num is dr(0) and code1 to code5 are dr(1) to dr(5), which
                ' the mapping loop relies on. Only transdate>0 rows are read as source;
                ' transdate=0 rows are the kind this method writes.
                lSql = "select num,code1,code2,code3,code4,code5,transdate " &
                " from " & lOrgFile & subCom.gM02WithL & whereStr & " and transdate>0 "


                If Not comDB.tableOpen(1, 31, lSql, lOrgFile) Then
                    Exit Sub
                End If
                dt = comDB.tableGetSource(31)

                For xl = 1 To 5
                    gCodeMDef(xl) = New codeDefType
                    With gCodeMDef(xl)
                        .cnt = gCodeItemCnt(xl)
                        ' codeVal gets cnt+2 slots, and slots from cnt on stay 0. mapIdx maps the
                        ' text of each code value to its position; for example, list "10,20,30"
                        ' gives keys "10"→0, "20"→1 and "30"→2.
                        .codeList = Split(gCodeItemList(xl), ",")
                        ReDim .codeVal(.cnt + 1)
                        For k = 0 To .cnt - 1
                            .codeVal(k) = Val(.codeList(k))
                            .mapIdx.Add(k, Format(.codeVal(k)))
                        Next
                        ' A dimension with no listed codes becomes a single slot keyed "0", so
                        ' only rows whose code in that column is 0 survive the mapping below.
                        If .cnt = 0 Then
                            .mapIdx.Add(0, Format(0))
                            .cnt = 1
                        End If
                        For k = 1 To gCodeCnt(xl)
                            With gCodeDef(xl, k)
                                ' idxVal is the position the rolled sum is written to. If the
                                ' value is not listed, idxVal keeps whatever it already held.
                                If gCodeMDef(xl).mapIdx.Contains(Format(.codeVal)) Then
                                    .idxVal = gCodeMDef(xl).mapIdx(Format(.codeVal))
                                End If
                                ' When valFrom is not listed, the scan takes the first listed
                                ' value not below valFrom. If that value is within valTo it starts
                                ' there, otherwise one position earlier, never below 0. With list
                                ' 10,20,30, valFrom 15 and valTo 25 give idxFrom 1, while valFrom
                                ' 15 and valTo 18 give idxFrom 0. If no value qualifies, idxFrom
                                ' stays 1.
                                If gCodeMDef(xl).mapIdx.Contains(Format(.valFrom)) Then
                                    .idxFrom = gCodeMDef(xl).mapIdx(Format(.valFrom))
                                Else
                                    .idxFrom = 1
                                    For i = 0 To gCodeMDef(xl).cnt
                                        If .valFrom <= gCodeMDef(xl).codeVal(i) Then
                                            If .valTo >= gCodeMDef(xl).codeVal(i) Then
                                                .idxFrom = i
                                            Else
                                                .idxFrom = Math.Max(i - 1, 0)
                                            End If
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' When valTo is not listed, the scan from idxFrom keeps the last
                                ' position whose value does not exceed valTo and stops at the
                                ' first larger one. With 10,20,30, idxFrom 1 and valTo 25 it ends
                                ' at 1. These scans follow list order, so they match a numeric
                                ' range only when the list is ascending.
                                If gCodeMDef(xl).mapIdx.Contains(Format(.valTo)) Then
                                    .idxTo = gCodeMDef(xl).mapIdx(Format(.valTo))
                                Else
                                    .idxTo = i
                                    For i = .idxFrom To gCodeMDef(xl).cnt
                                        If .valTo < gCodeMDef(xl).codeVal(i) Then
                                            Exit For
                                        Else
                                            .idxTo = i
                                        End If
                                    Next
                                End If

                            End With
                        Next
                    End With
                Next

                ' m02data is indexed by the positions of code1 to code3. Each filled cell holds a
                ' block whose 2-D arrays are indexed by the code4 and code5 positions, and blocks
                ' are created only when first needed.
                ReDim m02data(gCodeMDef(1).cnt + 1, gCodeMDef(2).cnt + 1, gCodeMDef(3).cnt + 1)
                For Each dr In dt.Rows
                    amtR = 0
                    For xl = 1 To 5
                        ' Format(dr(xl)) must give the same text as the list entry for a match. A
                        ' row with any unlisted code is dropped entirely.
                        If gCodeMDef(xl).mapIdx.Contains(Format(dr(xl))) Then
                            lCode(xl) = gCodeMDef(xl).mapIdx(Format(dr(xl)))
                        Else
                            lCode(xl) = 0
                            amtR = 1
                        End If
                    Next
                    If amtR = 0 Then
                        If m02data(lCode(1), lCode(2), lCode(3)) Is Nothing Then
                            m02data(lCode(1), lCode(2), lCode(3)) = New m02dataType()
                            ReDim m02data(lCode(1), lCode(2), lCode(3)).amt(gCodeMDef(4).cnt + 1, gCodeMDef(5).cnt + 1)
                            ReDim m02data(lCode(1), lCode(2), lCode(3)).nAmt(gCodeMDef(4).cnt + 1, gCodeMDef(5).cnt + 1)
                            ReDim m02data(lCode(1), lCode(2), lCode(3)).trsmk(gCodeMDef(4).cnt + 1, gCodeMDef(5).cnt + 1)
                        End If
                        ' A row sets amt rather than adding to it, so a later row with the same
                        ' five codes replaces the earlier amount. trsmk=1 marks the cell as source
                        ' data, which the rollup never overwrites or writes back.
                        m02data(lCode(1), lCode(2), lCode(3)).amt(lCode(4), lCode(5)) = dr(0)
                        m02data(lCode(1), lCode(2), lCode(3)).trsmk(lCode(4), lCode(5)) = 1
                    End If
                Next
                ' Levels run from gMaxLvl down to 0 and dimensions from 5 to 1, so results settled
                ' at deeper levels are already in amt when definitions that sum over them are
                ' processed.
                For k = gMaxLvl To 0 Step -1
                    For i = 5 To 1 Step -1
                        If gCodeCnt(i) > 0 Then
                            amtCnt = 0
                            ' Definitions are visited from last to first. amtCnt counts cells
                            ' given a pending sum since the last flush.
                            For xl = gCodeCnt(i) To 1 Step -1
                                If gCodeDef(i, xl).level = k Then

                                    ' Every other dimension spans all listed positions while
                                    ' dimension i is pinned to the target idxVal, so each target
                                    ' cell is visited once per combination of the other four
                                    ' codes.
                                    For nI = 1 To 5
                                        p1(nI) = 0
                                        p2(nI) = gCodeMDef(nI).cnt - 1
                                    Next
                                    p1(i) = gCodeDef(i, xl).idxVal
                                    p2(i) = gCodeDef(i, xl).idxVal
                                    For j1 = p1(1) To p2(1)
                                        For j2 = p1(2) To p2(2)
                                            For k1 = p1(3) To p2(3)
                                                For h1 = p1(4) To p2(4)
                                                    For h2 = p1(5) To p2(5)
                                                        amtR = 0
                                                        ' Only cells without source data receive a rolled
                                                        ' sum.
                                                        If m02data(j1, j2, k1) Is Nothing Then
                                                            amtR = 1
                                                        Else
                                                            If m02data(j1, j2, k1).trsmk(h1, h2) = 0 Then
                                                                amtR = 1
                                                            End If
                                                        End If
                                                        If amtR > 0 Then
                                                            amount = 0
                                                            ' The summed range keeps the target's other four
                                                            ' coordinates and spans idxFrom to idxTo in
                                                            ' dimension i. For example, a dimension 2 target at
                                                            ' position 3 with range 0 to 2 gets amt at
                                                            ' (a,0..2,c,d,e) added together for cell
                                                            ' (a,3,c,d,e).
                                                            i1(1) = j1 : i2(1) = j1
                                                            i1(2) = j2 : i2(2) = j2
                                                            i1(3) = k1 : i2(3) = k1
                                                            i1(4) = h1 : i2(4) = h1
                                                            i1(5) = h2 : i2(5) = h2
                                                            i1(i) = gCodeDef(i, xl).idxFrom
                                                            i2(i) = gCodeDef(i, xl).idxTo
                                                            For p3 = i1(1) To i2(1)
                                                                For p4 = i1(2) To i2(2)
                                                                    For j = i1(3) To i2(3)
                                                                        If Not IsNothing(m02data(p3, p4, j)) Then
                                                                            For k2 = i1(4) To i2(4)
                                                                                For h = i1(5) To i2(5)
                                                                                    amount += m02data(p3, p4, j).amt(k2, h)
                                                                                Next
                                                                            Next
                                                                        End If
                                                                    Next
                                                                Next
                                                            Next
                                                            ' A zero sum leaves the cell untouched. Nonzero sums
                                                            ' accumulate in nAmt, so several definitions with
                                                            ' the same target add together before the flush.
                                                            If amount <> 0 Then
                                                                If m02data(j1, j2, k1) Is Nothing Then
                                                                    m02data(j1, j2, k1) = New m02dataType()
                                                                    ReDim m02data(j1, j2, k1).amt(gCodeMDef(4).cnt + 1, gCodeMDef(5).cnt + 1)
                                                                    ReDim m02data(j1, j2, k1).nAmt(gCodeMDef(4).cnt + 1, gCodeMDef(5).cnt + 1)
                                                                    ReDim m02data(j1, j2, k1).trsmk(gCodeMDef(4).cnt + 1, gCodeMDef(5).cnt + 1)
                                                                End If
                                                                m02data(j1, j2, k1).nAmt(h1, h2) += amount
                                                                amtCnt += 1
                                                            End If
                                                        End If
                                                    Next
                                                Next
                                            Next
                                        Next
                                    Next
                                End If
                                ' Flushing waits until the next definition to be visited (xl-1)
                                ' targets a different position, or until xl=1 ends the list.
                                ' Consecutive definitions sharing an idxVal therefore combine
                                ' their sums first.
                                If amtCnt > 0 Then
                                    chkR = 0
                                    If xl = 1 Then
                                        chkR = 1
                                    Else
                                        If gCodeDef(i, xl).idxVal <> gCodeDef(i, xl - 1).idxVal Then
                                            chkR = 1
                                        End If
                                    End If
                                    If chkR > 0 Then
                                        amtCnt = 0
                                        For j1 = 0 To gCodeMDef(1).cnt - 1
                                            For j2 = 0 To gCodeMDef(2).cnt - 1
                                                For k1 = 0 To gCodeMDef(3).cnt - 1
                                                    If Not IsNothing(m02data(j1, j2, k1)) Then
                                                        For h1 = 0 To gCodeMDef(4).cnt - 1
                                                            For h2 = 0 To gCodeMDef(5).cnt - 1
                                                                ' Source cells (trsmk=1) are skipped, so source
                                                                ' amounts are never replaced by rolled ones.
                                                                If m02data(j1, j2, k1).trsmk(h1, h2) = 0 Then
                                                                    If m02data(j1, j2, k1).nAmt(h1, h2) <> 0 Then
                                                                        chkR = 0
                                                                        ' Attribute 5 replaces amt with the pending sum when
                                                                        ' amt is zero or larger; 6 and the rest do so when
                                                                        ' amt is zero or smaller. With amt 40 and nAmt 25,
                                                                        ' attribute 5 stores 25 and the others keep 40.
                                                                        Select Case gWAttr
                                                                            Case 5
                                                                                If m02data(j1, j2, k1).amt(h1, h2) > m02data(j1, j2, k1).nAmt(h1, h2) Or m02data(j1, j2, k1).amt(h1, h2) = 0 Then
                                                                                    chkR = 1
                                                                                End If
                                                                            Case 6
                                                                                If m02data(j1, j2, k1).amt(h1, h2) < m02data(j1, j2, k1).nAmt(h1, h2) Or m02data(j1, j2, k1).amt(h1, h2) = 0 Then
                                                                                    chkR = 1
                                                                                End If
                                                                            Case Else
                                                                                If m02data(j1, j2, k1).amt(h1, h2) < m02data(j1, j2, k1).nAmt(h1, h2) Or m02data(j1, j2, k1).amt(h1, h2) = 0 Then
                                                                                    chkR = 1
                                                                                End If

                                                                        End Select
                                                                        If chkR > 0 Then
                                                                            m02data(j1, j2, k1).amt(h1, h2) = m02data(j1, j2, k1).nAmt(h1, h2)
                                                                        End If
                                                                    End If
                                                                End If
                                                            Next
                                                        Next
                                                        ' nAmt is zeroed in every existing block after a
                                                        ' flush, so the next group of definitions starts
                                                        ' from empty pending sums.
                                                        ReDim m02data(j1, j2, k1).nAmt(gCodeMDef(4).cnt + 1, gCodeMDef(5).cnt + 1)
                                                    End If
                                                Next
                                            Next
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    Next
                Next

                    ' Before writing, existing transdate=0 rows under the same filter are updated
                    ' with the text from comDB.getDelM02Val, spliced between the table name and
                    ' the where clause. Rows with fldid of 1000000000 or more are left out.
                    comDB.executeSqlNoMsg(1, "update " & lOrgFile & comDB.getDelM02Val("") & whereStr & " and transdate=0 and  fldid<1000000000")
                    ' The 0=1 condition returns no rows, giving an empty DataTable that carries
                    ' the table's column layout for building bulk-copy rows.
                    comDB.tableOpen(1, 65, "select top 0 *  from " & lOrgFile & " where fldid=0 and 0=1", lOrgFile)
                    dt = comDB.tableGetSource(65)

                    comDB.bcpInit()
                    comDB.bcpGenFile(dt, lOrgFile, "")

                    comDB.gBcpMark = 1
                    For j1 = 0 To gCodeMDef(1).cnt - 1
                        For j2 = 0 To gCodeMDef(2).cnt - 1
                            For k1 = 0 To gCodeMDef(3).cnt - 1
                                If Not IsNothing(m02data(j1, j2, k1)) Then
                                    For h1 = 0 To gCodeMDef(4).cnt - 1
                                        For h2 = 0 To gCodeMDef(5).cnt - 1
                                            ' Only derived cells with a nonzero amount are
                                            ' written, each as a transdate=0 row with empty premk
                                            ' and postmk. Positions are turned back into code
                                            ' values through codeVal. lWeek counts the written
                                            ' rows, and dt is cleared after every 300th.
                                            If m02data(j1, j2, k1).trsmk(h1, h2) = 0 Then
                                                If m02data(j1, j2, k1).amt(h1, h2) <> 0 Then
                                                    lWeek += 1
                                                    dr = dt.NewRow
                                                    dr("fldid") = gWFldid
                                                    dr("yy") = lYY
                                                    dr("mm") = lMM
                                                    dr("dd") = lDD
                                                    dr("code1") = gCodeMDef(1).codeVal(j1)
                                                    dr("code2") = gCodeMDef(2).codeVal(j2)
                                                    dr("code3") = gCodeMDef(3).codeVal(k1)
                                                    dr("code4") = gCodeMDef(4).codeVal(h1)
                                                    dr("code5") = gCodeMDef(5).codeVal(h2)
                                                    dr("transdate") = 0
                                                    dr("premk") = ""
                                                    dr("postmk") = ""
                                                    dr("num") = m02data(j1, j2, k1).amt(h1, h2)
                                                    comDB.bcpWriteRow(dr)
                                                    If lWeek Mod 300 = 0 Then
                                                        dt.Clear()
                                                    End If
                                                End If
                                            End If
                                        Next
                                    Next
                                End If
                            Next
                        Next
                    Next
                ' The bulk copy is completed and the saved mark restored. m02data then shrinks to
                ' a 2x2x2 array of empty cells, which drops the blocks.
                comDB.bcpFinish()
                comDB.gBcpMark = memBcp
                ReDim m02data(1, 1, 1)
            Case Else


        End Select
        Exit Sub
Err_Renamed:
        ' The message carries the last SQL held in lSql and the error text before execution
        ' resumes.
        sysStdMsg("E000", "sd1700 p410_procSql22 err::" & lSql & ":" & Err.Description)
        Resume Next
    End Sub
    '******************** 將一筆資料 填入xls檔 ****************************
    Sub setXlsItem()
        ' Appends gXlsVal(1) to gXlsVal(8) to gXlsPast as one tab-separated line ending in vbCr,
        ' and gCurRow advances once per call.
        Dim i As Integer
        For i = 1 To 8
            gXlsPast.Append(gXlsVal(i))
            If i < 8 Then gXlsPast.Append(vbTab)
        Next
        gXlsPast.Append(vbCr)
        ' Past gXls.sStrWriteBuffer characters, the buffer is pasted into gRptSheet at
        ' gXlsCol/gXlsRow and cleared. gXlsRow then moves to the row after the current one, which
        ' was part of the pasted block. Lines under the threshold remain in gXlsPast when the call
        ' returns.
        If gXlsPast.Length > gXls.sStrWriteBuffer Then
            gXls.pastData(2, gRptSheet, Format(gXlsCol), Format(gXlsRow), gXlsPast.ToString)
            gXlsPast.Clear()
            gXlsRow = gCurRow + 1
        End If
        gCurRow += 1
    End Sub
    ' sd17000_condDefine 轉換成 m02 名稱
    Function getM02Change(lSou As String, lAlais As String) As String

        '------------------------------- 轉換欄位 fldid->m02.fldid -----------------------------------
        lSou = common.getReplace(lSou, "fldid", lAlais & ".fldid")
        ' Each step passes the text through common.getReplace, pairing a bare m02 column name with
        ' its alias-qualified form. The order is fldid, code, yy, mm, dd, num, transdate, premk,
        ' postmk, and the final text is returned.
        lSou = common.getReplace(lSou, "code", lAlais & ".code")
        lSou = common.getReplace(lSou, "yy", lAlais & ".yy")
        lSou = common.getReplace(lSou, "mm", lAlais & ".mm")
        lSou = common.getReplace(lSou, "dd", lAlais & ".dd")
        lSou = common.getReplace(lSou, "num", lAlais & ".num")
        lSou = common.getReplace(lSou, "transdate", lAlais & ".transdate")
        lSou = common.getReplace(lSou, "premk", lAlais & ".premk")
        lSou = common.getReplace(lSou, "postmk", lAlais & ".postmk")
        getM02Change = lSou
    End Function
    '------------------------ getM02TmpFile 取得 暫存傳票細档 -------------------------
    Function getM02TmpFile() As String
        ' During hour 23 the first call clears gWTmpTable so a fresh table gets built, and
        ' gwTmpCreateMk stops later calls in that hour from repeating this. Outside hour 23 the
        ' mark is reset for the next night.
        If Now.Hour = 23 Then
            If gwTmpCreateMk = 0 Then gWTmpTable = ""
            gwTmpCreateMk = 1
        Else
            gwTmpCreateMk = 0
        End If


        ' A remembered table is emptied and reused. Otherwise a new name comes from
        ' comDB.getTmpTableS and is kept in gWTmpTable.
        If Len(gWTmpTable) > 0 Then
            executeSql(1, "truncate table " & gWTmpTable)
            getM02TmpFile = gWTmpTable
        Else
            gWTmpTable = comDB.getTmpTableS("")
            If Len(gM02) = 0 Then
                gM02 = "stm02"
            End If
            ' select top (0) ... into copies the column layout of gM02 (stm02 when empty) without
            ' any rows.
            executeSqlBatch(1, "select top (0) * into " & gWTmpTable & " from " & gM02 & " with (nolock) where 0=1")
            ' Pkey orders the codes 1 to 5. Akey1 to Akey4 each move one of code1 to code4 to the
            ' end, behind the other four codes.
            executeSqlBatch(1, "create  index Pkey  on " & gWTmpTable & "(fldid,yy,mm,dd,code1,code2,code3,code4,code5,transdate,num)")
            executeSqlBatch(1, "create  index Akey1 on " & gWTmpTable & "(fldid,yy,mm,dd,code2,code3,code4,code5,code1,transdate,num)")
            executeSqlBatch(1, "create  index Akey2 on " & gWTmpTable & "(fldid,yy,mm,dd,code1,code3,code4,code5,code2,transdate,num)")
            executeSqlBatch(1, "create  index Akey3 on " & gWTmpTable & "(fldid,yy,mm,dd,code1,code2,code4,code5,code3,transdate,num)")
            executeSqlBatch(1, "create  index Akey4 on " & gWTmpTable & "(fldid,yy,mm,dd,code1,code2,code3,code5,code4,transdate,num)")
            executeSqlCommit(1)
            getM02TmpFile = gWTmpTable
        End If

    End Function
    ''' <summary>
    ''' Per-dimension code list: cnt positions, codeList the raw text entries, codeVal their
    ''' numbers, and mapIdx a Collection keyed by a value's text whose items are positions.
    ''' </summary>
    Public Class codeDefType
        Public cnt As Integer
        Public codeList() As String
        Public codeVal() As Integer
        Public mapIdx As New Collection
    End Class
    ''' <summary>
    ''' One block per code1/code2/code3 position triple, with arrays indexed by the code4 and code5
    ''' positions. amt holds source or settled amounts, nAmt the pending rolled sums, and trsmk is 1
    ''' where amt came from a source row.
    ''' </summary>
    Public Class m02dataType
        Public amt(,) As Double
        Public nAmt(,) As Double
        Public trsmk(,) As Byte
    End Class

End Class
