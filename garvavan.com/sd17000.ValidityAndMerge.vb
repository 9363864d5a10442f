' Maintains year-month validity ranges for a statistic item and its classification codes, and
' merges computed records held in arrays ordered through separate index arrays. sd1700_updateValid
' finds each fldid's month span in gM02 and passes it to sd1700_P401_Proc. That method widens the
' item's range in stc07 and inserts or widens stc17 rows for each code slot.
' sd1700_P410_InsertData accumulates gComNew into gComAdd through the sorted index gComIdx2.
' sd1700_P410_MerageData later folds those entries, in index order, into gComAmt via gComIdx1 and
' physically sorts gComAmt, with shared gCom* fields carrying the search window and last position
' between calls.
Partial Public Class sd17000
    Inherits garvavan.com.stdForm

    ''' <summary>
    ''' Rebuilds validity ranges for every fldid that has gM02 rows within lYMF..lYMT, compared as
    ''' yy*100+mm, and a zero bound means sDateYM. lType is not read here, and each item is
    ''' processed with type 5, which skips the updValid/updv gate in sd1700_P401_Proc.
    ''' </summary>
    Public Sub sd1700_updateValid(ByVal lType As Integer, ByVal lYMF As Integer, ByVal lYMT As Integer)

        Dim sSql As String
        Dim lD01 As DataTable
        Dim lRow As DataRow
        ' Holds the caller's updValid state. CInt of True is -1, which converts back to True when
        ' it is restored at the end.
        Dim mUpd As Integer

        '更新效期資料
        mUpd = CInt(updValid.Checked)
        If lYMF = 0 Then
            lYMF = sDateYM
        End If
        If lYMT = 0 Then
            lYMT = sDateYM
        End If

        ' Forced on for the loop so sd1700_P401_Proc does not exit early.
        updValid.Checked = True
        ' One row per fldid with its earliest and latest yy*100+mm. For example, rows at yy 113 in
        ' months 2 and 7 give ymf 11302 and ymt 11307.
        sSql = "select fldid,min(yy*100+mm) ymf, max(yy*100+mm) ymt "
        sSql &= " from " & gM02 & " with (nolock) where yy*100+mm between " & Format(lYMF, "0") & " and " & Format(lYMT, "0")
        sSql &= " group by fldid order by fldid "
        Call tableOpen(1, 52, sSql, "")
        lD01 = tableGetSource(52)
        For Each lRow In lD01.Rows
            ' Must run before sd1700_P401_Proc, which reads the item from gWFldid, gWValid* and
            ' gWCodeType rather than from a fldid parameter.
            Call sd1700_P301_SetItem(5, CInt(lRow.Item("fldid")))
            Call sd1700_P401_Proc(5, gM02, CInt(lRow.Item("ymf")), CInt(lRow.Item("ymt")))
        Next
        updValid.Checked = mUpd
    End Sub
    ''' <summary>
    ''' Widens the item's validity in stc07 and each classification code's range in stc17 to cover
    ''' lDateF..lDateT. When lType is below 5, it runs only if updValid is checked or the updv
    ''' command value is non-zero. Ranges only grow: a stored bound is replaced only when it is zero
    ''' or narrower than the data.
    ''' </summary>
    Public Sub sd1700_P401_Proc(ByVal lType As Integer, ByVal lFile As String, ByVal lDateF As Integer, ByVal lDateT As Integer)

        Dim sSql As String
        Dim lMk As Integer
        Dim lYYF As Integer, lMMF As Integer
        Dim lWYMF As Integer, lWYMT As Integer
        Dim mYYF As Integer, mYYT As Integer
        Dim lD01 As DataTable
        Dim lRow As DataRow
        Dim sBuf2 As New System.Text.StringBuilder
        Dim sBuf1 As New System.Text.StringBuilder
        Dim sYm As String
        Dim sCodeASql As String

        sYm = gYmStr
        sCodeASql = gCodeAFldSql

        On Error GoTo ErrorHand
        If Not updValid.Checked AndAlso lType < 5 AndAlso getCmdAssignInt("updv") = 0 Then Exit Sub
        If gWFldid <= 0 Then Exit Sub
        If Len(gFunId) > 0 Then
            If Not IsNothing(gRunForm) Then
                gRunForm.setMessage(2, gFunId & "更新統計項基本資料及複分類效期資料 (" & Format(gWFldid, "0") & ") !")
            End If
            setMessage(2, gFunId & "更新統計項基本資料及複分類效期資料 (" & Format(gWFldid, "0") & ") !")
        End If
        ' Qualifies fldid in the year-month and code filters because the code queries below join
        ' stc17, which also has a fldid column.
        sYm = getReplace(sYm, "fldid", gM02 & ".fldid")
        sCodeASql = getReplace(sCodeASql, "fldid", gM02 & ".fldid")

        sSql = ""
        ' Current stored range as yy*100+mm, where zero means no range is stored yet.
        lWYMF = gWValidYYF * 100 + gWValidMMF
        lWYMT = gWValidYYT * 100 + gWValidMMT

        ' Int of the Double division floors, so 11307 splits into year 113 and month 7. Before
        ' writing, months above 12 are clamped to 12 and years above 255 to 255.
        lYYF = Int(lDateF / 100)
        lMMF = lDateF Mod 100
        If lMMF > 12 Then lMMF = 12
        If lYYF > 255 Then lYYF = 255
        '取μ出小效期資料
        If lWYMF > lDateF OrElse lWYMF = 0 Then
            sSql = " validyyf=" & Format(lYYF, "0") & ", " & _
                   "validmmf=" & Format(lMMF, "0")
        End If

        ' Same rule for the end: only a later or empty end rewrites validyyt/validmmt, reusing
        ' lYYF/lMMF for the end values.
        If lWYMT < lDateT OrElse lWYMT = 0 Then
            lYYF = Int(lDateT / 100)
            lMMF = lDateT Mod 100
            If lMMF > 12 Then lMMF = 12
            If lYYF > 255 Then lYYF = 255
            ' Separates the two set clauses with a comma when both bounds change.
            If Len(Trim(sSql)) > 0 Then sSql &= ", "
            sSql &= " validyyt=" & Format(lYYF, "0") & ", " & _
                    "validmmt=" & Format(lMMF, "0")
        End If
        ' No update is issued when neither bound widens.
        If Len(sSql) > 0 Then
            sSql = "update stc07 set " & sSql & " where fldid=" & Format(gWFldid, "0")
            Call executeSqlBatch(sSql)
        End If

        ' From here, a failing statement is skipped instead of jumping to ErrorHand.
        On Error Resume Next
        If gWFldid > 0 Then
            ' Up to five classification slots are processed, and a slot whose code type is 0 or
            ' less is skipped.
            For lMk = 1 To 5
                If gWCodeType(lMk) > 0 Then
                    sBuf1.Clear()
                    ' Groups the item's gM02 rows by this slot's code value. Each group carries
                    ' the matching stc17 range for that fldid, code type and code value, or nulls
                    ' when no such row exists.
                    sBuf1.Append("select ").Append(" code").Append(Format(lMk, "")).Append(",min(yy*100+ mm) as ymf,max(yy*100+mm) as ymt,stc17.ymf cymf ,stc17.ymt cymt ")
                    sBuf1.Append(" from ").Append(gM02).Append(" with (nolock) ")


                    sBuf1.Append(" left join stc17  with (nolock) on  stc17.fldid=").Append(gM02).Append(".fldid")
                    sBuf1.Append(" and codetype=").Append(Format(gWCodeType(lMk), "0"))
                    sBuf1.Append(" and codemk=code").Append(Format(lMk, ""))

                    sBuf1.Append(" where ").Append(gM02).Append(".fldid=").Append(Format(gWFldid, "0"))
                    If Len(sYm) > 0 Then
                        sBuf1.Append(" and ").Append(sYm)
                    End If
                    ' sCodeASql is appended with no separator of its own.
                    sBuf1.Append(sCodeASql)
                    sBuf1.Append(" group by ").Append(" code").Append(Format(lMk, ""))
                    sBuf1.Append(",stc17.ymf ,stc17.ymt")

                    If tableOpen(1, 57, sBuf1.ToString, gM02) Then
                        lD01 = tableGetSource(57)
                        ' Clears earlier errors so the check inside the loop stops only on a
                        ' failure while reading these rows.
                        Err.Clear()
                        sBuf2.Clear()
                        For Each lRow In lD01.Rows
                            If Err.Number > 0 Then Exit For
                            ' The parameters are reused as the per-code span, since the stc07
                            ' update no longer needs their incoming values.
                            lDateF = lRow.Item("ymf")
                            lDateT = lRow.Item("ymt")
                            ' No stc17 row exists yet, so a values tuple is queued for one batched
                            ' insert. Tuples stop being added once the buffer reaches 20000
                            ' characters, so further new codes are not inserted on this pass.
                            If IsDBNull(lRow.Item("cymf")) Then
                                If sBuf2.Length < 20000 Then
                                    sBuf2.Append(",(").Append(Format(gWFldid, "0"))
                                    sBuf2.Append(",").Append(Format(gWCodeType(lMk), "0"))
                                    sBuf2.Append(",").Append(Format(lRow.Item(0), "0"))

                                    sBuf2.Append(",").Append(Format(lDateF, "0"))
                                    sBuf2.Append(",").Append(Format(lDateT, "0")).Append(") ")
                                End If
                            Else

                                mYYF = 0 : mYYT = 0
                                If Not IsDBNull(lRow.Item("cymf")) Then mYYF = lRow.Item("cymf")
                                If Not IsDBNull(lRow.Item("cymt")) Then mYYT = lRow.Item("cymt")
                                ' For an existing row, the range is widened only when the stored
                                ' start is later, the stored end is earlier, or either is zero.
                                ' For example, stored 11303..11306 with data 11301..11305 becomes
                                ' 11301..11306.
                                If mYYF > lDateF OrElse mYYT < lDateT OrElse mYYF = 0 OrElse mYYT = 0 Then
                                    If mYYF = 0 OrElse mYYF > lDateF Then mYYF = lDateF
                                    If mYYT = 0 OrElse mYYT < lDateT Then mYYT = lDateT
                                    ' sBuf1 can be reused because the select has already been run
                                    ' and its rows are in lD01.
                                    sBuf1.Clear()
                                    sBuf1.Append("update stc17 set ymf=").Append(Format(mYYF, "0")).Append(", ymt=").Append(Format(mYYT, "0"))
                                    sBuf1.Append(" where fldid=").Append(Format(gWFldid, "0")).Append(" and codetype=").Append(Format(gWCodeType(lMk), "0"))
                                    sBuf1.Append(" and codemk=").Append(Format(lRow.Item(0), "0"))
                                    Call executeSqlBatch(sBuf1.ToString)
                                End If
                            End If
                        Next
                        If sBuf2.Length > 0 Then
                            ' Mid from position 2 drops the leading comma of the first tuple.
                            Call executeSql("insert into stc17 (fldid,codetype,codemk,ymf,ymt ) values " & Mid(sBuf2.ToString, 2))
                        End If
                    End If
                End If
            Next

            ' Commits the batched updates and inserts after all slots have been processed.
            Call executeSqlCommit(1)

        End If
        If Not IsNothing(gRunForm) Then
            gRunForm.setMessage(2, gFunId & "更新統計項資料及複分類效期資料完成 (" & Format(gWFldid, "0") & ") !")
        End If
        setMessage(2, gFunId & "更新統計項資料及複分類效期資料完成 (" & Format(gWFldid, "0") & ") !")
        Exit Sub

' Reports the error and continues with the next statement.
ErrorHand:
        sysStdMsg("E000", "sd1700 p401 err::" & Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Adds gComNew to gComAdd, keeping gComIdx2 as an index sorted by code(1) to code(7). The
    ''' binary search starts at gComCur, the slot of the previous call. A matching key merges premk
    ''' through sd17000_P420_CheckMark and combines amt1: summed for attributes 1-3 and 7-9, minimum
    ''' for 5 and maximum for 6 (zero counts as empty), taking lowCode with it. A new key is
    ''' appended and its number inserted into gComIdx2.
    ''' </summary>
    Sub sd1700_P410_InsertData()

        Dim I1 As Integer
        Dim I2 As Integer
        Dim lt As TypeCompute

        On Error Resume Next
        ' With an empty list, the search starts at the first slot.
        If gComCnt2 = 0 Then
            gComCur = 1 : gComPos = 1
        End If
        If gComCur = 0 Then
            gComCur = 1
        End If
        gComPos = gComCur : gComBegin = gComCur
        gComStart = 1 : gComEnd = gComCnt2
        If gComPos = 0 OrElse gComPos > gComCnt2 Then gComPos = 1
        Do While gComStart <= gComEnd
            gComChk = 0
            lt = gComAdd(gComIdx2(gComPos))

            ' The first code that differs decides the order: gComChk 1 means gComNew sorts after
            ' lt, and 2 means it sorts before.
            For gComWrkI = 1 To 7
                If gComNew.code(gComWrkI) = lt.code(gComWrkI) Then
                    '
                ElseIf gComNew.code(gComWrkI) > lt.code(gComWrkI) Then
                    gComChk = 1
                    GoTo c01
                Else
                    gComChk = 2
                    GoTo c01
                End If
            Next gComWrkI

c01:

            Select Case gComChk
                Case 0
                    '------------------------------------------merge data ---------------------------------------------------
                    lt.premk = sd17000_P420_CheckMark(lt.premk, gComNew.premk)
                    Select Case gWAttr
                        Case 1, 2, 3, 7, 8, 9
                            lt.amt1 = lt.amt1 + gComNew.amt1
                        Case 5
                            If lt.amt1 = 0 OrElse lt.amt1 > gComNew.amt1 Then
                                lt.amt1 = gComNew.amt1
                                For I2 = 1 To 5
                                    lt.lowCode(I2) = gComNew.lowCode(I2)
                                Next
                            End If
                        Case 6
                            If lt.amt1 = 0 OrElse lt.amt1 < gComNew.amt1 Then
                                lt.amt1 = gComNew.amt1
                                For I2 = 1 To 5
                                    lt.lowCode(I2) = gComNew.lowCode(I2)
                                Next
                            End If
                    End Select
                    ' Remembers the hit as the start point for the next call.
                    gComCur = gComPos

                    Exit Sub

                Case 1
                    gComStart = gComPos + 1
                Case 2
                    gComEnd = gComPos - 1
            End Select
            If gComStart > gComEnd Then Exit Do
            lt = Nothing
            ' Int is applied before the division, so the midpoint is a Double converted with
            ' banker's rounding. Start 1 and end 4 give 2.5, so position 2, while start 1 and end
            ' 6 give 3.5, so position 4. The result always stays between gComStart and gComEnd.
            gComPos = Int(gComStart + gComEnd) / 2
        Loop
        '------------------------------------------insert data ---------------------------------------------------
        If gComChk = 1 Then
            gComPos += 1
        End If

        ' Data is only appended, so the order lives in gComIdx2 alone.
        gComCnt2 += 1
        gComAdd(gComCnt2) = New TypeCompute
        With gComAdd(gComCnt2)
            .amt1 = gComNew.amt1
            .amt2 = gComNew.amt2
            .trsDt = gComNew.trsDt
            .premk = gComNew.premk
            .premk2 = gComNew.premk2
            For I1 = 1 To 7
                .code(I1) = gComNew.code(I1)
            Next I1
            For I1 = 1 To 5
                .lowCode(I1) = gComNew.lowCode(I1)
            Next I1
        End With
        ' Keeps the slot within 1..gComCnt2, including when the search loop did not run.
        If gComPos <= 0 Then
            gComPos = 1
        ElseIf gComPos > gComCnt2 Then
            gComPos = gComCnt2
        End If
        ' Shifts index entries from gComPos up one place, working from the top down so none is
        ' overwritten before it moves.
        For gComWrkI = gComCnt2 - 1 To gComPos Step -1
            gComIdx2(gComWrkI + 1) = gComIdx2(gComWrkI)
        Next gComWrkI
        gComIdx2(gComPos) = gComCnt2
        gComCur = gComPos
        Exit Sub
ErrorHand:
        sysStdMsg("E000", "sd1700 p410_insert err::" & Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Folds every gComAdd entry, taken in gComIdx2 order, into gComAmt and then physically sorts
    ''' gComAmt. Returns 0 when gComAdd is empty and -1 otherwise. Entries match on code(1) to
    ''' code(5), while code(6)/code(7) only choose how amounts combine. gComAmt must already be
    ''' sorted by those codes, because its index starts as the identity.
    ''' </summary>
    Function sd1700_P410_MerageData() As Integer

        Dim I1 As Integer, I2 As Integer
        Dim tAa1() As TypeCompute
        Dim lt As TypeCompute, lMk As Integer

        On Error Resume Next
        If gComCnt2 = 0 Then Return 0
        gComCur = 1 : gComPos = 1
        ' Makes room for every existing entry plus one per gComAdd entry, and Preserve keeps the
        ' current gComAmt data.
        ReDim gComIdx1(gComCnt1 + gComCnt2)
        ReDim Preserve gComAmt(gComCnt1 + gComCnt2)
        For gComWrkI = 1 To gComCnt1
            gComIdx1(gComWrkI) = gComWrkI
        Next

        For I1 = 1 To gComCnt2
            ' Visiting gComAdd in key order means starting from the previous hit keeps the
            ' searches short.
            gComPos = gComCur : gComBegin = gComCur
            gComStart = 1 : gComEnd = gComCnt1
            copyTypeCompute(gComAdd(gComIdx2(I1)), gComNew)

            ' -1 means no match was found, and a match sets it to 0 so no insert follows.
            lMk = -1
            Do While gComStart <= gComEnd
                gComChk = 0 : gComChk2 = 0
                lt = gComAmt(gComIdx1(gComPos))
                For gComWrkI = 1 To 5
                    If gComNew.code(gComWrkI) = lt.code(gComWrkI) Then
                        '
                    ElseIf gComNew.code(gComWrkI) > lt.code(gComWrkI) Then
                        gComChk = 1
                        GoTo c01
                    Else
                        gComChk = 2
                        GoTo c01
                    End If
                Next gComWrkI
c01:
                ' gComChk2 records whether the code(6)/code(7) pair differs, but it does not steer
                ' the search.
                For gComWrkI = 6 To 7
                    If gComNew.code(gComWrkI) = lt.code(gComWrkI) Then
                        '
                    ElseIf gComNew.code(gComWrkI) > lt.code(gComWrkI) Then
                        gComChk2 = 1
                        GoTo c02
                    Else
                        gComChk2 = 2
                        GoTo c02
                    End If
                Next gComWrkI
c02:

                Select Case gComChk
                    Case 0
                        '------------------------------------------merge data ---------------------------------------------------
                        lMk = 0
                        lt.premk = sd17000_P420_CheckMark(lt.premk, gComNew.premk)
                        ' An entry without code(6)/code(7) takes the new amount, and lowCode for
                        ' attributes 5 and 6, only if gFUpdate, gProcMode 0, a zero trsDt or
                        ' gWAutoForec allows it.
                        If lt.code(6) = 0 AndAlso lt.code(7) = 0 Then
                            If gFUpdate OrElse gProcMode = 0 OrElse lt.trsDt = 0 OrElse gWAutoForec Then
                                lt.code(6) = gComNew.code(6)
                                lt.code(7) = gComNew.code(7)
                                lt.amt1 = gComNew.amt1
                                Select Case gWAttr
                                    Case 5, 6
                                        For I2 = 1 To 5
                                            lt.lowCode(I2) = gComNew.lowCode(I2)
                                        Next

                                End Select

                            End If
                        ElseIf gComChk2 > 0 Then

                            ' When code(6)/code(7) differ, summed attributes replace rather than
                            ' add. Replacement happens when the old amount is zero, when both are
                            ' non-negative with gMinusMk 0 and the new amount is larger, when both
                            ' are negative and the new one is lower, or when the new one is
                            ' negative. For example, old 5 and new -2 give -2.
                            Select Case gWAttr
                                Case 1, 2, 3, 7, 8, 9
                                    If lt.amt1 = 0 OrElse ((lt.amt1 < gComNew.amt1 AndAlso lt.amt1 >= 0 AndAlso gComNew.amt1 >= 0 AndAlso gMinusMk = 0) OrElse ((lt.amt1 < 0 AndAlso gComNew.amt1 < 0 AndAlso lt.amt1 > gComNew.amt1) OrElse (lt.amt1 >= 0 AndAlso gComNew.amt1 < 0))) Then
                                        lt.amt1 = gComNew.amt1
                                    End If
                                Case 5
                                    If lt.amt1 = 0 OrElse (lt.amt1 > gComNew.amt1 AndAlso gComNew.amt1 <> 0) Then
                                        lt.amt1 = gComNew.amt1
                                        For I2 = 1 To 5
                                            lt.lowCode(I2) = gComNew.lowCode(I2)
                                        Next
                                    End If
                                Case 6
                                    If lt.amt1 = 0 OrElse (lt.amt1 < gComNew.amt1 AndAlso gComNew.amt1 <> 0) Then
                                        lt.amt1 = gComNew.amt1
                                        For I2 = 1 To 5
                                            lt.lowCode(I2) = gComNew.lowCode(I2)
                                        Next
                                    End If
                            End Select
                     Else
                            ' When code(6)/code(7) are the same, attributes 1-3 and 7-9 sum, while
                            ' 5 and 6 keep the non-zero minimum or maximum with its lowCode.
                            Select Case gWAttr
                                Case 1, 2, 3, 7, 8, 9
                                    lt.amt1 = lt.amt1 + gComNew.amt1
                                Case 5
                                    If lt.amt1 = 0 OrElse (lt.amt1 > gComNew.amt1 AndAlso gComNew.amt1 <> 0) Then
                                        lt.amt1 = gComNew.amt1
                                        For I2 = 1 To 5
                                            lt.lowCode(I2) = gComNew.lowCode(I2)
                                        Next
                                    End If
                                Case 6
                                    If lt.amt1 = 0 OrElse (lt.amt1 < gComNew.amt1 AndAlso gComNew.amt1 <> 0) Then
                                        lt.amt1 = gComNew.amt1
                                        For I2 = 1 To 5
                                            lt.lowCode(I2) = gComNew.lowCode(I2)
                                        Next
                                    End If
                            End Select
                        End If
                        ' The entry always ends with the new code(6)/code(7), even when its amount
                        ' was kept.
                        lt.code(6) = gComNew.code(6)
                        lt.code(7) = gComNew.code(7)
                        gComCur = gComPos

                        Exit Do
                    Case 1
                        gComStart = gComPos + 1
                    Case 2
                        gComEnd = gComPos - 1
                End Select
                lt = Nothing
                If gComStart > gComEnd Then Exit Do
                gComPos = Int(gComStart + gComEnd) / 2
            Loop
            ' lMk is still -1 (True) only when no match was found.
            If lMk Then
                '------------------------------------------insert data ---------------------------------------------------
                If gComChk = 1 Then
                    gComPos += 1
                End If
                gComCnt1 += 1
                gComAmt(gComCnt1) = New TypeCompute
                With gComAmt(gComCnt1)
                    .amt1 = gComNew.amt1
                    .amt2 = gComNew.amt2
                    .trsDt = gComNew.trsDt
                    .premk = gComNew.premk
                    .premk2 = gComNew.premk2
                    For I2 = 1 To 7
                        .code(I2) = gComNew.code(I2)
                    Next I2
                    For I2 = 1 To 5
                        .lowCode(I2) = gComNew.lowCode(I2)
                    Next I2
                End With
                ' Opens gComPos in the index by shifting entries from the top down.
                For I2 = gComCnt1 - 1 To gComPos Step -1
                    gComIdx1(I2 + 1) = gComIdx1(I2)
                Next I2
                gComIdx1(gComPos) = gComCnt1
                gComCur = gComPos
            End If
        Next I1
        ' gComIdx1(i) names the entry that belongs at position i. Entries that are out of place
        ' are snapshotted first, because the second pass overwrites slots that other positions
        ' still read from.
        ReDim tAa1(gComCnt1)
        For I1 = 1 To gComCnt1
            If gComIdx1(I1) <> I1 Then
                tAa1(I1) = New TypeCompute
                copyTypeCompute(gComAmt(I1), tAa1(I1))
            End If
        Next I1
        '------------------------------------------merage index to data so sort data ---------------------------------------------------
        For I1 = 1 To gComCnt1
            ' If gComIdx1(i) is j with j not equal to i, then j cannot be a fixed point, so
            ' tAa1(j) was filled in the first pass. For example, index 2,1,3 puts old entry 2 in
            ' slot 1 and old entry 1 in slot 2, and leaves slot 3 unchanged.
            If gComIdx1(I1) <> I1 Then
                copyTypeCompute(tAa1(gComIdx1(I1)), gComAmt(I1))
            End If
        Next I1
        Return -1
ErrorHand:
        sysStdMsg("E000", "sd1700 p410_merageData err::" & Err.Description)
        Resume Next
    End Function

End Class
