' Checks statistics records against configured rules and sets up the form's run options. The
' formula check sums each term from the statistics table, evaluates the formula and tests the
' result against the rule's bounds. The deviation check loads a history series and flags the
' latest value by its standard-deviation multiple. Both write a report row through
' sd1700_P301_PrintTitle, the shared gXlsVal slots and setXlsItem, and raise gProcErrCnt. Other
' routines validate the requested date range, set control states from command parameters, run
' configured SQL templates and pick a check mark; Option Compare Text makes the string Select
' Cases below case-insensitive.
Option Compare Text
Partial Public Class sd17000
    Inherits stdForm
    '----------------------------------------------------';
    ' 功. 能: 統計資料處理 ;
    ' 模組 : sd17000.vb ;
    '----------------------------------------------------';
    '
    ' 公用變數 ;

    '----------------------------------------------------';
    ' sd1700_p610_checkFormula - 檢核公式 ;
    '----------------------------------------------------';
    Sub sd1700_P610_CheckFormula(lFile As String, lDate As Integer, lIdx As Integer, lIdx2 As Integer, lRow As DataRow)
        Dim j As Integer
        Dim mFld As String
        Dim mCnt As Integer
        Dim mMonth1 As Integer, mMonth2 As Integer
        Dim mValue As Double
        Dim mNum1, mNum2 As Double
        Dim mWSql As String
        Dim kWSql As String
        Dim mResult() As String
        Dim MtxMark As Integer
        Dim mDescs As String, mUpdMk As String
        Dim mChkMk As Integer
        Dim mRow As DataRow
        ' mResult is 1-based, one slot per formula token; it starts small and grows in the loop.
        ReDim mResult(1)

        ' Any runtime error is reported by Err_Prc, and Resume Next then continues at the
        ' statement after the one that failed.
        On Error GoTo Err_Prc

        mMonth1 = lDate
        mMonth2 = lDate

        ' The day part of lDate limits every term query, e.g. 20240315 gives "dd=15"; a monthly
        ' date such as 20240300 gives "dd=0".
        kWSql = " and dd=" & Format(lDate Mod 100, "0")

        ' 特殊(變數)織入
        MtxMark = -1
        mCnt = 0
        mNum1 = 0
        mNum2 = 0
        mDescs = gChkAtr(lIdx2, lIdx).descs

        ' Both marker spellings are stripped so they never appear in the printed description.
        If InStr(1, gChkAtr(lIdx2, lIdx).descs, "$nabs$", CompareMethod.Text) > 0 OrElse InStr(1, gChkAtr(lIdx2, lIdx).descs, "#24#NABS#24#", CompareMethod.Text) > 0 Then
            mDescs = common.getReplace(mDescs, "#24#NABS#24#", "")
            mDescs = common.getReplace(mDescs, "$nabs$", "")
            MtxMark = 0
        End If

        ' Loads the rule's formula into the term reader; each later getTermFormula call returns
        ' the next token text, with its numeric arguments read back from mNum1 and mNum2.
        comText.getTermStart(2, gChkAtr(lIdx2, lIdx).formula)

        Do
            mFld = comText.getTermFormula(2, mNum1, mNum2)
            mCnt = mCnt + 1
            ' Grows in blocks of ten: at mCnt 1, 11, 21 the upper bound becomes 11, 21, 31, so the
            ' current slot always exists.
            If mCnt Mod 10 = 1 Then ReDim Preserve mResult(mCnt + 10)

            Select Case mFld
                Case "M"
                    '設定年月, 操作
                    Select Case mNum1
                        ' Date-window token: the window is reset to lDate, then getTermDate moves
                        ' mMonth1/mMonth2 by the token's arguments. It fills no operand slot, so
                        ' mCnt is stepped back.
                        Case 1 To 6, 20 To 99
                            mMonth1 = lDate
                            mMonth2 = lDate
                            subCom.getTermDate(mNum1, mNum2, mMonth1, mMonth2)
                            mCnt = mCnt - 1

                        ' Mode 10 stores mNum2 as a literal operand.
                        Case 10
                            '設定變數
                            mResult(mCnt) = mNum2
                    End Select

                Case "F", "S"
                    ' mNum1 is the source index; only sources within gSouCnt for this rule set are
                    ' queried.
                    If mNum1 <= gSouCnt(lIdx2) Then
                        mWSql = "select round(sum(num),8) from " & lFile & " where fldid=" & Format(gSouAtr(lIdx2, mNum1).fldId, "0")
                        ' Year comes from mMonth1 only, and months span mMonth1 to mMonth2, e.g.
                        ' 20240115 and 20240315 give yy=2024 and mm between 1 and 3.
                        mWSql = mWSql & " and yy=" & Format(Int(mMonth1 / 10000), "0")
                        mWSql = mWSql & " and mm between " & Format((Int(mMonth1 / 100) Mod 100), "0") & " and " & Format((Int(mMonth2 / 100) Mod 100), "0")
                        mWSql = mWSql & kWSql

                        ' Each mapIdx(j) in 1..5 ties a code column to field j of lRow, e.g.
                        ' mapIdx(2)=4 adds "and code4=" with lRow(2).
                        For j = 1 To 5
                            Select Case gSouAtr(lIdx2, mNum1).mapIdx(j)
                                Case 1 To 5
                                    mWSql = mWSql & " and code" & Format(gSouAtr(lIdx2, mNum1).mapIdx(j)) & "=" & Format(lRow(j), "0")
                            End Select
                        Next j

                        mWSql = mWSql & " and (" & gSouAtr(lIdx2, mNum1).sql & ") "
                        ' A failed open, or a NULL sum when no rows match, both give 0 for this
                        ' term.
                        If tableOpen(1, 80, mWSql, lFile) Then
                            mRow = tableGetSource(80).Rows(0)
                            If IsDBNull(mRow.Item(0)) Then
                                mResult(mCnt) = 0
                            Else
                                mResult(mCnt) = mRow.Item(0)
                            End If
                        Else
                            mResult(mCnt) = 0
                        End If
                    End If

                ' END takes no slot, so mCnt ends as the number of filled slots.
                Case "END"
                    mCnt = mCnt - 1
                    Exit Do

                Case Else
                    ' Any other token (operator or bracket text) is stored as is for
                    ' getTermCompute.
                    mResult(mCnt) = mFld

            End Select
        Loop

        ' Evaluates slots 1..mCnt into one number.
        mValue = subCom.getTermCompute(mResult, mCnt, "", "")

        If MtxMark <> 0 Then mValue = Math.Abs(mValue)

        mChkMk = 0
        ' mChkMk=1 means the rule fires. Modes 10 to 14 compare against chkfrom alone.
        Select Case gChkAtr(lIdx2, lIdx).chkMode
            Case 10   '不等於
                If mValue <> gChkAtr(lIdx2, lIdx).chkfrom Then
                    mChkMk = 1
                End If
                Exit Select
            Case 11   '小於等於
                If mValue <= gChkAtr(lIdx2, lIdx).chkfrom Then
                    mChkMk = 1
                End If
                Exit Select
            Case 12   '小於
                If mValue < gChkAtr(lIdx2, lIdx).chkfrom Then
                    mChkMk = 1
                End If
                Exit Select
            Case 13   '大於等於
                If mValue >= gChkAtr(lIdx2, lIdx).chkfrom Then
                    mChkMk = 1
                End If
                Exit Select
            Case 14   '大於
                If mValue > gChkAtr(lIdx2, lIdx).chkfrom Then
                    mChkMk = 1
                End If
            ' Modes 0 and 1: with a bound set, fires inside the inclusive range, e.g. chkfrom 5,
            ' chkto 10 fires for 7 and 10; with both bounds 0, fires on any non-zero value.
            Case 0, 1
                If (gChkAtr(lIdx2, lIdx).chkfrom <> 0 OrElse gChkAtr(lIdx2, lIdx).chkto <> 0) Then
                    If (mValue >= gChkAtr(lIdx2, lIdx).chkfrom AndAlso gChkAtr(lIdx2, lIdx).chkto >= mValue) Then
                        mChkMk = 1
                    End If
                ElseIf gChkAtr(lIdx2, lIdx).chkfrom = 0 AndAlso gChkAtr(lIdx2, lIdx).chkto = 0 Then
                    If mValue <> 0 Then
                        mChkMk = 1
                    End If
                End If
        End Select

        If mChkMk > 0 Then
            sd1700_P301_PrintTitle()

            ' A zero day marks monthly data, so only year and month are printed.
            If lDate Mod 100 = 0 Then
                gXlsVal(1) = common.setFormat(lDate / 100, "#00/00")
            Else
                gXlsVal(1) = common.setFormat(lDate, "#00/00/00")
            End If

            ' mUpdMk joins the description and formatted value; only its length is used below.
            mUpdMk = mDescs & " (" & Format(mValue, "#,###.#####") & ")"
            ' Rule sets after the first carry their index, e.g. lIdx2=2 prints "desc(2)".
            If lIdx2 > 1 Then
                mDescs = mDescs & "(" & Format(lIdx2, "") & ")"
            End If

            gXlsVal(2) = Format(mValue, "")
            If Len(mUpdMk) <= 20 Then
                gXlsVal(8) = mDescs
                setXlsItem()
            Else
                gXlsVal(8) = ""
                gXlsVal(8) = mDescs
                setXlsItem()
            End If

            ' Counts flagged rows for the run.
            gProcErrCnt += 1
        End If


        Exit Sub

' Errors are reported and skipped, not raised to the caller.
Err_Prc:
        common.sysStdMsg("E000", "sd1700 p610_checkFormul err:" & Err.Description)
        Resume Next

    End Sub
    '----------------------------------------------------';
    ' sd1700_p620_checkstdvar - 標準差檢核 ;
    ' Create 2003/03/05 ;
    ' Start=起算年度月數         =MAIN= 3 ;
    ' Start=結束年度月數         =MAIN= 5 ;
    ' Start=標準差最小倍數      =MAIN= 15 ;
    ' Start=標準差最大倍數      =MAIN= 16 ;
    '----------------------------------------------------';
    Sub sd1700_P620_CheckStdVar(lFile As String, lDate As Integer, lIdx As Integer, lIdx2 As Integer, lRow As DataRow)

        Dim i, j, mCnt As Integer
        Dim mLen As Integer
        Dim mMonth2 As Integer
        Dim mYy1 As Integer, mYy2 As Integer
        Dim mMon1 As Integer
        Dim mSouIdx As Integer
        Dim mAvg, mSum, mSum2 As Double
        Dim mSql As String
        Dim mDdSql As String
        Dim mRow As DataRow
        Dim mTable As DataTable
        Dim mStatAmt As Double
        Dim mNum() As Double      ' 儲存年度資料

        On Error GoTo Err_Prc

        ' Splits lDate, e.g. 20240315 gives year 2024 and month 3; month 0 means yearly data.
        mYy2 = Int(lDate / 10000)
        mMonth2 = Int(lDate / 100) Mod 100
        mMon1 = Int(lDate / 100) Mod 100

        mSouIdx = gChkAtr(lIdx2, lIdx).mainSou

        ' A zero period count defaults to 10 years for yearly data or 36 months for monthly data.
        ' The default is written back into gChkAtr, so later calls for this rule reuse it.
        If gChkAtr(lIdx2, lIdx).termMode = 0 Then
            If mMon1 = 0 Then
                gChkAtr(lIdx2, lIdx).termMode = 10
            Else
                gChkAtr(lIdx2, lIdx).termMode = 36
            End If
        End If

        '長度包括起算年度
        mLen = gChkAtr(lIdx2, lIdx).termMode

        ' 判斷是否為成長率
        Select Case gChkAtr(lIdx2, lIdx).chkMode
            ' Growth-rate mode fetches one extra period to act as the baseline for the first
            ' difference.
            Case 3
                mLen = mLen + 1
        End Select

        mDdSql = " and dd=" & Format(lDate Mod 100, "")

        ' 增修抓起算年底
        ' 長期抓起算年月才開始
        mSql = "select num " &
               " from " & lFile &
               " where fldid =" & Format(gSouAtr(lIdx2, mSouIdx).fldId, "0")
        If mMon1 = 0 Then
            ' Yearly window ends at mYy2, e.g. mLen 10 and 2024 give yy 2015..2024 with mm=0 and
            ' dd=0.
            mYy1 = mYy2 - mLen + 1
            mSql = mSql & " and yy between " & Format(mYy1, "0") & " and " & Format(mYy2, "0") &
                          " and mm=0" &
                          " and dd=0 "
        Else
            ' Works out the first month of an mLen-month window ending at mMonth2. Month 9 with
            ' mLen 6 stays in the same year from month 4. Month 3 with mLen 36 gives mYy1 =
            ' 2024-Int(32/12)-1 = 2021 and mMon1 = 12-(32 Mod 12) = 4, i.e. 2021/04..2024/03.
            Select Case mLen
                Case Is <= mMon1
                    mYy1 = mYy2              ' 起算年月取起算年
                    mMon1 = mMon1 - (mLen - 1)    ' 起算月數跟著取
                Case Else
                    mYy1 = mYy2 - Int((mLen - mMon1 - 1) / 12) - 1   ' 起算年提前
                    mMon1 = 12 - (mLen - mMonth2 - 1) Mod 12           ' 起算月已算好
            End Select

            ' mm<>0 leaves out yearly total rows.
            mSql = mSql & " and mm<>0 " & mDdSql
            ' 先抓起算年
            mSql = mSql & " and ((yy = " & Format(mYy1, "0") &
                          " and mm>= " & Format(mMon1, "0") & ") "
            ' Whole middle years are added only when the start and end years are more than one
            ' apart.
            If mYy1 + 1 < mYy2 Then
                ' 中間的年度整年抓
                mSql = mSql & " or (yy between " & Format(mYy1 + 1, "0") &
                              " and " & Format(mYy2 - 1, "0") & ") "
            End If
            ' 最後要抓到基底年最後月
            mSql = mSql & " or (yy = " & Format(mYy2, "0") &
                          " and mm<=" & Format(mMonth2, "0") & ")) "
        End If

        For j = 1 To 5
            Select Case gSouAtr(lIdx2, mSouIdx).mapIdx(j)
                Case 1 To 5
                    mSql = mSql & " and code" & Format(gSouAtr(lIdx2, mSouIdx).mapIdx(j), "") & "=" & Format(lRow(j), "0")
            End Select
        Next j

        mSql = mSql & " and (" & gSouAtr(lIdx2, mSouIdx).sql & ") "
        ' Chronological order matters: the last row is the period being checked, and growth mode
        ' differences consecutive rows.
        mSql = mSql & " order by yy, mm, dd "
        ' No check is done when the query cannot be opened.
        If Not tableOpen(1, 80, mSql, lFile) Then
            Exit Sub
        End If

        ' 檢核
        mTable = tableGetSource(80)
        mRow = mTable.Rows(0)
        mCnt = 0
        mAvg = 0
        mSum = 0
        mStatAmt = 0
        mSum2 = 0
        Select Case gChkAtr(lIdx2, lIdx).chkMode
            Case 3
                ' In growth mode the first row is only the baseline.
                mStatAmt = CDbl(mRow.Item(0)) ' 讀入一筆起算年底的值
        End Select

        ' mNum is 1-based, sized for mLen values and enlarged if more rows arrive.
        ReDim mNum(mLen)
        ' Growth mode starts one row later; values 100, 110, 125 become differences 10 and 15.
        For i = If(gChkAtr(lIdx2, lIdx).chkMode = 3, 1, 0) To mTable.Rows.Count - 1
            mRow = mTable.Rows(i)
            mCnt = mCnt + 1
            If mCnt > mLen Then ReDim Preserve mNum(mCnt)    ' 擴大陣列

            ' Modes other than 2 and 3 leave the slot at 0 while still counting it.
            Select Case gChkAtr(lIdx2, lIdx).chkMode
                Case 2
                    mNum(mCnt) = mRow.Item(0)
                Case 3
                    mNum(mCnt) = mRow.Item(0) - mStatAmt
                    mStatAmt = mRow.Item(0)
            End Select
            mSum = mSum + mNum(mCnt)
        Next

        ' No compared rows means there is nothing to compare.
        If mCnt <= 0 Then
            Exit Sub
        End If

        '起算年度-檢核年度區間平均數
        ' 算出平均數
        mAvg = mSum / mCnt

        ' 算出總和
        For i = 1 To mCnt
            ' Sum of squared deviations from the mean.
            mSum2 = mSum2 + (mNum(i) - mAvg) ^ 2
        Next

        ' Identical values give zero spread, so the later division would fail; nothing is
        ' reported. After this the spread becomes the population standard deviation (divided by
        ' mCnt).
        If mSum2 = 0 Then
            Exit Sub
        End If

        ' 求標準差
        mSum2 = (mSum2 / mCnt) ^ 0.5

        ' 最大值取mCnt項目
        mStatAmt = Math.Abs(mNum(mCnt) - mAvg) / mSum2

        ' 檢查起迄值
        Select Case mStatAmt
            ' The multiple is |last − mean| / deviation. For values 10, 10, 16 the mean is 12 and
            ' the deviation is √8 ≈ 2.83, so the multiple is 4/2.83 ≈ 1.41. It is reported only
            ' when chkfrom ≤ multiple ≤ chkto.
            Case Is < gChkAtr(lIdx2, lIdx).chkfrom
                Exit Sub
            Case Is > gChkAtr(lIdx2, lIdx).chkto
                Exit Sub
        End Select

        ' 印出發生之驗核值
        sd1700_P301_PrintTitle()

        If lDate Mod 100 = 0 Then
            gXlsVal(1) = Format(lDate / 100, "#00/00")
        Else
            gXlsVal(1) = Format(lDate, "#00/00/00")
        End If
        gXlsVal(2) = Format(mStatAmt, "")
        ' The report shows both the multiple and the deviation behind it.
        gXlsVal(8) = gChkAtr(lIdx2, lIdx).descs & " (倍數:" & Format(mStatAmt, "#,###.#####") & "/標準差:" & Format(mSum2, "#,###.#####") & ")"

        setXlsItem()

        gProcErrCnt += 1
        Exit Sub

' Errors are reported and skipped, as in the formula check.
Err_Prc:
        common.sysStdMsg("E000", "sd1700 p620_checkstdvar err:" & Err.Description)
        Resume Next

    End Sub
    '----------------------------------------------------';
    ' sd1700_r400_Check - 檢核 ;
    '----------------------------------------------------';
    Public Function sd1700_R400_Check(lField As String) As Integer
        Dim mRet As Integer
        Dim protectYmf, ymf, ymt As Integer
        Dim mMsg As String

        ' True stored in an Integer is -1, so success returns -1 and failure returns 0.
        mRet = True

        ' Year-month up to which data may not be changed.
        protectYmf = getProtectYm(1)


        ' 取資料時間起值
        ymf = getValue(fymf.Text)

        ' 取資料時間迄值
        ymt = getValue(fymt.Text)

        ' An empty end defaults to the start.
        If ymt = 0 Then
            ymt = ymf
        End If

        ' AndAlso binds tighter than OrElse. The start is rejected when it lies before the
        ' protected month; when gChkDateLmt>0 and gChkDateTerm=0, it is also rejected when equal
        ' to it.
        If fTrans.Checked Then
            ' 轉入模式, 年月不得超過現值日年月
            If protectYmf > ymf OrElse gChkDateLmt > 0 AndAlso gChkDateTerm = 0 AndAlso protectYmf >= ymf Then
                ' The "(含)" wording marks the inclusive case.
                If gChkDateLmt = 0 OrElse gChkDateTerm > 0 Then
                    mMsg = "不可增修 " + Format(ymf, "#00/00") + " 以前之統計資料! "
                Else
                    mMsg = "不可增修 " + Format(ymf, "#00/00") + " (含)以前之統計資料! "
                End If
                setMessage(9, mMsg)

                sysSetFocus(fymf)
                ' The caller sees 0 and the start field gets focus.
                mRet = 0
                GoTo Exit_Prc
            End If
        End If

        If fTrans.Checked Then
            ' A positive TRSYM parameter is a lower bound that both the start and the end must
            ' meet.
            If getCmdAssignInt("TRSYM") > 0 Then
                If ymf < getCmdAssignInt("TRSYM") OrElse
                    ymt < getCmdAssignInt("TRSYM") Then

                    setMessage(9, "不可處理 " + Format(getCmdAssign("TRSYM"), "#00/00") + " 以前統計資料之轉檔(參數設定)! ")

                    sysSetFocus(fymf)
                    mRet = 0
                End If
            End If
        End If

Exit_Prc:
        sd1700_R400_Check = mRet
    End Function
    '----------------------------------------------------';
    ' sd1700_setInitParm - 設定初值 ;
    ' 2016/08/15 新版資料更新權限 ;
    '----------------------------------------------------';
    Sub sd1700_SetInitParm(lType As Integer, lMark As String, lObject As checkBox)
        Dim mVal As Integer

        ' A missing control or parameter error is ignored.
        On Error Resume Next
        ' 屬性
        '0=所有
        '1=處理資料
        '2=檢核
        '3=garvavan_web
        mVal = getCmdAssignInt(lMark)

        ' Parameter value: a non-zero units digit means checked, and 10 or more disables. E.g. 11
        ' is checked and disabled, 10 is unchecked and disabled. Type 2 acts only when the
        ' parameter exists, and type 3 only disables.
        Select Case lType
            Case Is <= 1
                lObject.Checked = CBool(mVal Mod 10)
            Case 2
                ' 只有檢核
                If Len(getCmdAssign(lMark)) > 0 Then
                    lObject.Checked = CBool(mVal Mod 10)
                    If mVal >= 10 Then
                        lObject.Enabled = False
                    End If
                End If
            Case 3
                ' garvavan_web版
                If mVal >= 10 Then
                    lObject.Enabled = False
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Same rules as sd1700_SetInitParm, for a RadioButton.
    ''' </summary>
    Sub sd1700_SetInitParm2(lType As Integer, lMark As String, lObject As RadioButton)
        Dim mVal As Integer

        On Error Resume Next
        ' 屬性
        '0=所有
        '1=處理資料
        '2=檢核
        '3=garvavan_web
        mVal = getCmdAssignInt(lMark)

        Select Case lType
            Case Is <= 1
                lObject.Checked = CBool(mVal Mod 10)
            Case 2
                ' 只有檢核
                If Len(getCmdAssign(lMark)) > 0 Then
                    lObject.Checked = CBool(mVal Mod 10)
                    If mVal >= 10 Then
                        lObject.Enabled = False
                    End If
                End If
            Case 3
                ' garvavan_web版
                If mVal >= 10 Then
                    lObject.Enabled = False
                End If
        End Select
    End Sub
    '----------------------------------------------------';
    ' sd1700_specSqlProc - 特殊SQL資料處理 ;
    '----------------------------------------------------';
    Sub sd1700_SpecSqlProc(lType As Integer, lFile As String,
                           lYY As String, lMM As String, lDD As String)
        Dim lSql As String
        Dim i, mIdx As Integer
        Dim mIsDo As Integer
        Dim mTmpTbl As String

        ' lType 1 and 2 map to columns 0 and 1; 0 also uses column 0.
        mIdx = lType
        If mIdx > 0 Then
            mIdx = mIdx - 1
        End If

        Try
            ' Returns early, without commit or temp table, when this column has no template.
            For i = 0 To gCodeSpcSql.GetLength(0) - 1
                If IsNothing(gCodeSpcSql(i, mIdx)) = False AndAlso
                     Len(gCodeSpcSql(i, mIdx)) > 0 Then
                    mIsDo = 1
                    Exit For
                End If
            Next i

            If mIsDo = 0 Then Exit Sub

            ' 修改抓一個資料庫,排隊動態建立TmpTable資料表
            executeSqlCommit()
            mTmpTbl = getTmpTable("")

            For i = 0 To gCodeSpcSql.GetLength(0) - 1
                If IsNothing(gCodeSpcSql(i, mIdx)) = False AndAlso
                    Len(gCodeSpcSql(i, mIdx)) > 0 Then
                    Try
                        ' Placeholders are replaced by plain text substitution; order matters only
                        ' if a replacement value contains another placeholder.
                        lSql = gCodeSpcSql(i, mIdx)
                        lSql = getReplace(lSql, "&fldid&", Format(gWFldid, "0"))
                        lSql = getReplace(lSql, "&tbl&", lFile)
                        lSql = getReplace(lSql, "&m01&", gM01)
                        lSql = getReplace(lSql, "&m02&", gM02)
                        lSql = getReplace(lSql, "&m03&", gM03)
                        lSql = getReplace(lSql, "&w01&", gW01)
                        lSql = getReplace(lSql, "&w02&", gW02)
                        lSql = getReplace(lSql, "&w03&", gW03)
                        lSql = getReplace(lSql, "&codsql&", gCodeAFldSql)
                        lSql = getReplace(lSql, "&yy&", lYY)
                        lSql = getReplace(lSql, "&mm&", lMM)
                        lSql = getReplace(lSql, "&dd&", lDD)
                        lSql = getReplace(lSql, "&trsdt&", gTrsDate)
                        lSql = getReplace(lSql, "&tmptbl&", mTmpTbl)

                        ' Each template has its own Try, so one failing statement does not stop
                        ' the rest.
                        executeSqlBatch(lSql)

                    Catch ex2 As Exception
                    End Try
                End If
            Next i

        Catch ex As Exception
            MsgBox(Err.Description)
        End Try

        ' Runs after a caught outer error too, but not after the early exit.
        executeSqlCommit()

    End Sub

    Sub sd17000_Click_Update()
        Dim iYCopyPwd As Integer      '是否啟動密碼
        Dim iYOtherUpd As Integer 'n不需要輸入密碼,Y需要輸入密碼
        On Error Resume Next

        iYCopyPwd = getCmdAssignInt("TRSOPT")
        iYOtherUpd = getCmdAssignInt("TRSOPT2")

        If fTrans.Checked Then

            '要輸入密碼
            If iYCopyPwd = 0 OrElse iYOtherUpd > 0 Then
                fUpdate.Enabled = True
                fYearUpdate.Enabled = True
            End If
        Else '不需要輸入密碼

            fUpdate.Enabled = False
            updValid.Enabled = False
            fYearUpdate.Enabled = False

        End If

        If fChk.Checked Then
            If iYCopyPwd = 0 OrElse iYOtherUpd > 0 Then
                FDetail.Enabled = True
                SkipPage.Enabled = True
                advChk.Enabled = True
                SkipYear.Enabled = True
            End If
        Else
            FDetail.Enabled = False
            SkipPage.Enabled = False
            advChk.Enabled = False
            SkipYear.Enabled = False
        End If

        '啟動 KEYIN   參數
        sd1700_SetInitParm(3, "KEYIN", fKeyIn)
        '啟動權限參數
        sd1700_SetInitParm(3, "FDISK", fDisk)
        sd1700_SetInitParm(3, "FBASE", fBase)
        sd1700_SetInitParm(3, "FDISKCLS", fDiskClear)

        sd1700_SetInitParm2(3, "TRAN", fTrans)
        sd1700_SetInitParm(3, "FUPD", fUpdate)
        sd1700_SetInitParm(3, "UVLD", updValid)
        sd1700_SetInitParm(3, "YUPD", fYearUpdate)
        sd1700_SetInitParm(3, "ADVCHK", advChk)

        sd1700_SetInitParm2(3, "FADVCHK", FAdvChk)

        sd1700_SetInitParm2(3, "FYEARPROC", FYearProc)
        ' Hidden by default; a positive TRSYEAR shows and enables it even if FYEARPROC disabled
        ' it.
        FYearProc.Enabled = False
        FYearProc.Visible = False

        If getCmdAssignInt("TRSYEAR") > 0 Then
            FYearProc.Enabled = True
            FYearProc.Visible = True
        End If
    End Sub

    '檢查主檔檢核條件
    Function sd17000_P420_CheckMark(ByVal lPreMk1 As String, ByVal lPreMk2 As String) As String
        ' Falls back to the second mark only when the first is blank; the first is returned
        ' untrimmed.
        If Len(Trim(lPreMk1)) = 0 AndAlso Len(Trim(lPreMk2)) > 0 Then
            sd17000_P420_CheckMark = lPreMk2
        Else
            sd17000_P420_CheckMark = lPreMk1
        End If
    End Function

    Overloads Sub setInit(ByVal lform As stdForm, ByVal lKind As Integer, ByVal lYMF As Integer,
                          ByVal lYMT As Integer, ByVal lType As Integer, ByVal lFunList As String, ByVal lFldList As String)
        ' Mode is chosen before the fields are filled; Format with "#" leaves a zero value as an
        ' empty field.
        gRunForm = lform

        setInit(lKind)

        fymf.Text = Format(lYMF, "#")
        fymt.Text = Format(lYMT, "#")
        ftype.Text = Format(lType, "#")
        ffunid.Text = lFunList
        ffldid.Text = lFldList

        gType = lType

        setMessage(0, "")

    End Sub

    '設定執行種類
    Overloads Sub setInit(ByVal lKind As Integer)

        ' Kind 10 starts as transfer-check, but a positive 17RO or 17trs parameter switches it to
        ' plain transfer.
        Select Case lKind
            Case 0
                fTrans.Checked = True   '轉檔模式

            Case 1
                fChk.Checked = True

            Case 2
                advChk.Checked = True   '進階檢核

            Case 10
                fTransChk.Checked = True
                ' 求取一個參數即可
                If Val(getCmdAssign("17RO")) > 0 OrElse Val(getCmdAssign("17trs")) > 0 Then
                    fTrans.Checked = True
                    fTransChk.Checked = False
                End If

        End Select
    End Sub
    '----------------------------------------------------';
    ' sd1700_p420_getMark - 取得檢核條件 ;
    '----------------------------------------------------';
    Function sd17000_P420_GetMark(ByVal lPreMk As String,
                                  ByVal lPostMk As String, ByVal lTrsDt As Integer) As String
        Dim mS1 As String

        ' No configured list or no transfer date means no mark.
        If Len(gProcMarkList) = 0 OrElse lTrsDt = 0 Then
            Return ""
        End If

        mS1 = Trim(lPreMk)
        ' Substring match ignoring case, so "AB" is accepted against a list containing "XABY";
        ' lPreMk wins over lPostMk.
        If Len(mS1) > 0 AndAlso gProcMarkList.IndexOf(mS1, StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return mS1
        End If

        mS1 = Trim(lPostMk)
        If Len(mS1) > 0 AndAlso gProcMarkList.IndexOf(mS1, StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return mS1
        End If

        Return ""
    End Function

End Class
