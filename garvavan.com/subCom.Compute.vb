' Works out protected year-month limits and evaluates arithmetic formula strings for the subCom
' class. getAssritDate fills the shared gProtectYm array (cycles 0 to 10) and gValDtF from command
' settings (PYM, VDT, PMM) or from the std10 and stc12 tables. getProtectYm then reads that array,
' so getAssritDate must run first. Formulas pass from getComputePlus to getCompute, which turns
' the text into a token list, then to getTermCompute, which evaluates it. Operation field records
' are also encoded, decoded and copied in a fixed-width layout.
Option Compare Text

Imports Newtonsoft.Json.Linq
Imports Spire.Pdf
Imports Spire.Pdf.Fields
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Runtime

Partial Public Class subCom

    '======================================================================
    '* Subroutine / Sub  Name 副程式名稱: getAssritDate
    '* Function     功能說明: 取資料檔之有效期間
    '*
    '* 傳入參數		Parameters
    '* Parm1		lKinds(I)=0線上 1上年度 2批次
    '*          lType(I)=0主檔 1例次檔 up table
    '* 
    '* Relative file相關檔案: common.sCmd,stc12,"VDT"
    '* subprogram 副程式table: std10
    '*
    '* 備註:若有傳入功能代碼時
    '* 若有明定處理年月之功能代碼,則處理年月不可修改取值傳入年月
    '******************************************************
    Public Shared Sub getAssritDate(ByVal lKinds As Integer, ByVal lType As Integer)
        Dim lValue As Integer = 0
        Dim lSpos As Integer = 0
        Dim lStr As String = ""
        Dim lData As String = Nothing
        Dim lRowErr As DataRow = Nothing
        Dim lProtMk As Integer = 0

        Dim lYm As Integer
        Dim lI As Integer

        ' A positive PYM overrides every table lookup: it fills cycle 0 and is the default for
        ' PYM1 to PYM10, so PYM 11306 with only PYM3 = 11303 gives 11303 for cycle 3 and 11306 for
        ' every other cycle.
        lValue = getCmdAssignInt("PYM")
        If lValue > 0 Then '有設定處理年月
            gProtectYm(0) = lValue
            For lI = 1 To 10
                gProtectYm(lI) = getCmdAssignInt("PYM" & Format(lI, ""))
                If gProtectYm(lI) = 0 Then
                    gProtectYm(lI) = gProtectYm(0)
                End If
            Next lI
            ' On this path VDT changes gValDtF only when it is above 100; smaller values leave
            ' gValDtF as it was.
            If getCmdAssignInt("VDT") > 100 Then
                gValDtF = getCmdAssignInt("VDT")
            End If
        Else
            ' Slot 14 holds the user's std10 row here and is reused for stc12 below, so the row
            ' must be read before stc12 is opened. Only the last digit of the absolute updmk
            ' counts, e.g. -23 gives 3.
            If tableOpenNoErr(1, 14, "Select updmk  From std10  Where userid='" & Replace(sUserid, "'", "''") & "' and updmk > 0 ", "std10") Then
                lRowErr = tableGetSource(14).Rows(0)
                With lRowErr
                    lProtMk = Math.Abs(.Item("updmk")) Mod 10
                End With
            End If

            ' A user with a nonzero mark and no VDT gets every cycle cleared to 0 and returns
            ' before stc12 or gValDtF are touched.
            If lProtMk > 0 Then
                If getCmdAssignInt("VDT") = 0 Then
                    gProtectYm(0) = 0
                    For lI = 1 To 10
                        gProtectYm(lI) = gProtectYm(0)
                    Next lI
                    Exit Sub
                End If
            End If

            ' If the stc12 row for lType cannot be read, all cycles are cleared and lRowErr is
            ' emptied, so the VDT step below cannot take validdt.
            If Not tableOpen(1, 14, "Select * From stc12 where seq=" & Format(lType, "0"), "stc12") Then
                lRowErr = Nothing
                gProtectYm(0) = 0
                For lI = 1 To 10
                    gProtectYm(lI) = gProtectYm(0)
                Next lI
            Else
                lRowErr = tableGetSource(14).Rows(0)
                With lRowErr
                    Dim lOutYy(10) As Integer
                    Dim lOutMm(10) As Integer
                    Dim lPYmOper As Integer
                    Dim lDtInt As Integer
                    Dim lDtIdx As Integer
                    ' Index 0 holds the base year and month. A year of 1 to 10 means the current
                    ' year, so sDateYY and sDateMM replace both.
                    lOutYy(0) = !yy
                    lOutMm(0) = !mm
                    '系統若設定為當年度則直接取當年度之本期年月
                    If lOutYy(0) <= 10 And lOutYy(0) > 0 Then
                        lOutYy(0) = sDateYY
                        lOutMm(0) = sDateMM
                    End If

                    ' The deftxt memo is scanned mark by mark. Each VCn mark sets cycle n from a
                    ' yyymm number, e.g. VC3 with 11304 gives year 113, month 4. The loop ends on
                    ' END or an empty mark, and other marks are passed over.
                    memoStart(3, lRowErr, "deftxt")
                    Do
                        lStr = memoGetMark(3, lData)
                        Select Case lStr
                            Case "VC1" To "VC9"
                                lDtIdx = Val(Mid(lStr, 3))
                                lDtInt = Val(lData)
                                lOutYy(lDtIdx) = lDtInt / 100
                                lOutMm(lDtIdx) = lDtInt Mod 100
                            Case "END", ""
                                Exit Do
                        End Select
                    Loop
                    ' PMM sets how many months to step back: 0 (unset) means 2, and any other
                    ' value steps back PMM minus 1, so PMM 1 means no shift.
                    lPYmOper = getCmdAssignInt("PMM")

                    If lPYmOper = 0 Then
                        lPYmOper = 2
                    Else
                        lPYmOper = lPYmOper - 1
                    End If
                    ' A cycle with no year or month of its own takes index 0's. A month of 0 is
                    ' treated as December, e.g. year 113, month 0, step 2 gives 11310.
                    For lI = 0 To 10
                        If lOutYy(lI) = 0 Then lOutYy(lI) = lOutYy(0)
                        If lOutMm(lI) = 0 Then lOutMm(lI) = lOutMm(0)
                        If (lOutMm(lI) = 0) Then
                            gProtectYm(lI) = (lOutYy(lI) * 100 + 12) - lPYmOper
                        Else
                            If (lOutMm(lI) <= lPYmOper) Then
                                ' A month at or below lPYmOper borrows a year: year 113, month 1,
                                ' lPYmOper 2 gives 11211.
                                gProtectYm(lI) = ((lOutYy(lI) - 1) * 100 + lOutMm(lI) + 12) - lPYmOper
                            Else
                                ' Example: year 113, month 6, step 2 gives 11304.
                                gProtectYm(lI) = (lOutYy(lI) * 100 + lOutMm(lI)) - lPYmOper
                            End If
                        End If
                    Next lI
                End With
            End If
            lYm = getCmdAssignInt("VDT")
            If lYm > 0 Then
                ' A VDT of 1 to 99 takes validdt from the stc12 row when it was read; 100 or above
                ' is used as the value itself.
                If lYm < 100 Then
                    If lRowErr IsNot Nothing Then gValDtF = lRowErr("validdt")
                Else
                    gValDtF = lYm
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the protected yyymm for a cycle, starting from the gProtectYm value that
    ''' getAssritDate stored.
    ''' </summary>
    Public Shared Function getProtectYm(ByVal lCycle As Integer) As Integer
        Dim lYm As Integer
        Dim lYym As Integer
        Dim lyy As Integer, lmm As Integer


        lYm = gProtectYm(lCycle)
        ' When gFunIdYm and gChkDateLmt are both set, the function-code month decides and the term
        ' shift below is skipped. An empty stored value, or one above 12500, is replaced by
        ' gFunIdYm. Limit 1 keeps the later of the two, limit 2 the earlier, and any other limit
        ' takes gFunIdYm. E.g. gFunIdYm 11305 with stored 11303 gives 11305 under 1 and 11303
        ' under 2.
        If (gFunIdYm > 0) AndAlso (gChkDateLmt > 0) Then
            If (lYm > 12500) Or (lYm = 0) Then
                lYm = gFunIdYm
            End If
            Select Case (gChkDateLmt)
                Case 1 '前期不可新增
                    If (gFunIdYm > lYm) Then
                        lYm = gFunIdYm
                    End If
                Case 2 '當期不可異動
                    If (gFunIdYm < lYm) Then
                        lYm = gFunIdYm
                    End If
                Case Else 'Case 0
                    lYm = gFunIdYm
            End Select
            getProtectYm = lYm
            Exit Function
        End If

        ' A zero or negative stored value means no limit and is returned as 0.
        If lYm <= 0 Then
            getProtectYm = 0
            Exit Function
        End If
        '計算當期月份
        lyy = Int(lYm / 100)
        ' The value is split into year and month. With a nonzero gChkDateTerm they are joined back
        ' unchanged.
        lmm = lYm Mod 100
        If (gChkDateTerm = 0) Then
            ' When gChkDateTerm is 0, cycle 2 steps back three months, 3 six months and 4 to 8 one
            ' year; cycles 0, 1, 9 and 10 stay as they are. A month at or below 0 borrows a year,
            ' e.g. 11308 in cycle 2 gives 11305 and 11302 gives 11211.
            Select Case lCycle
                Case 0, 1
                Case 2 '季
                    lmm = lmm - 3
                    If lmm <= 0 Then lmm = lmm + 12 : lyy = lyy - 1
                Case 3 '半年
                    ' Example: 11304 in cycle 3 gives month -2, which becomes 10 of the year
                    ' before, so 11210.
                    lmm = lmm - 6
                    If lmm <= 0 Then lmm = lmm + 12 : lyy = lyy - 1
                Case 4 To 8 '年
                    ' Cycles 4 to 8 lower only the year, so 11304 gives 11204.
                    lyy = lyy - 1
            End Select
        End If
        lYym = lyy * 100 + lmm
        getProtectYm = lYym

    End Function

#Region "OPERATION"

    ''' <summary>
    ''' Fills a new TypeOprFld from a fixed-width record. fldId is characters 1 to 10 and fldIdx is
    ''' 11 to 15, then five 25-character operand blocks start at 16, 41, 66, 91 and 116. Each block
    ''' holds a 10-character code followed by 5-character value-length, pad and year-offset fields.
    ''' oper, head and compYY are not read from the record.
    ''' </summary>
    Public Shared Sub commOprDeFormat(ByRef lArray As TypeOprFld, ByVal lStr As String)

        Dim lI As Integer
        lArray = New TypeOprFld
        With lArray

            '--------------------------------------------------------- 
            '* 項目 長度 格式 說明 起位
            '  運算後欄位代碼(fld_id) 10 x
            '  運算型態(oper),0-補0,1-加法,2-減法,3-多者減少者,4-少者減多者,5-絕對加法 62
            '  資料前(後)補幾碼(fld_idx) 5 9 前(後)補零碼數,小於0者為補空碼數
            '  運算數欄位代碼1(code_id) 10 X 63
            '  運算數欄位資料長度1(code_val) 5 9 例:100=.00,102=.20,0=整數 73
            '  運算數欄位前(後)補幾碼1(code_idx) 5 9 前(後)補零碼數,小於0者為補空碼數 78
            '  運算數欄位年度1(rel_idx) 5 9 與運算欄位相差之年度(0:當年 1:往前一年 9:不含年度 83
            '  '-----------------------------------------------------------------------------------------------
            '  第二個運算欄位至第五個運算欄位 88~233
            '  運算屬性(attr) 0:無 1:列印需分行(以存檔之fld_id為列印keyword 屬性同oper) 234 
            '------------------------------------------------------------------------------------------------------

            .fldId = Val(Mid$(lStr, 1, 10))
            .fldIdx = Val(Mid$(lStr, 11, 5))
            For lI = 1 To 5
                ' For block 2, lI*25-9 is 41, so codeVal starts at 51, codeIdx at 56 and relIdx at
                ' 61. Fields past the end of a short string read as 0 through Val.
                .codeId(lI) = Val(Mid$(lStr, lI * 25 - 9, 10))
                .codeVal(lI) = getValueLen(Mid$(lStr, lI * 25 + 1, 5))
                .codeIdx(lI) = Val(Mid$(lStr, lI * 25 + 6, 5))
                .relIdx(lI) = Val(Mid$(lStr, lI * 25 + 11, 5))
            Next lI
            ' attr is everything from character 141 on, so it is present only after all five
            ' blocks.
            If Len(lStr) > 140 Then
                .attr = Val(Mid$(lStr, 141))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds the record that commOprDeFormat reads, in the same field order. It matches that
    ''' layout only if SFrmt10 and SFrmt5 give 10- and 5-character fields and getFormatFix gives the
    ''' 5 characters that getValueLen reads. oper, head and compYY are not written.
    ''' </summary>
    Public Shared Function commOprFormat(ByRef lArray As TypeOprFld) As String
        Dim lStr As New StringBuilder
        Dim lI As Integer
        With lArray
            '--------------------------------------------------------- 
            '* 項目 長度 格式 說明 起位
            '  運算後欄位代碼(fld_id) 10 x
            '  運算型態(oper),0-補0,1-加法,2-減法,3-多者減少者,4-少者減多者,5-絕對加法 62
            '  資料前(後)補幾碼(fld_idx) 5 9 前(後)補零碼數,小於0者為補空碼數
            '  運算數欄位代碼1(code_id) 10 X 63
            '  運算數欄位資料長度1(code_val) 5 9 例:100=.00,102=.20,0=整數 73
            '  運算數欄位前(後)補幾碼1(code_idx) 5 9 前(後)補零碼數,小於0者為補空碼數 78
            '  運算數欄位年度1(rel_idx) 5 9 與運算欄位相差之年度(0:當年 1:往前一年 9:不含年度 83
            '  '-----------------------------------------------------------------------------------------------
            '  第二個運算欄位至第五個運算欄位 88~233
            '  運算屬性(attr) 0:無 1:列印需分行(以存檔之fld_id為列印keyword 屬性同oper) 234 
            '------------------------------------------------------------------------------------------------------
            lStr.Append(Format(.fldId, SFrmt10))
            lStr.Append(Format(.fldIdx, SFrmt5))

            For lI = 1 To 5
                lStr.Append(Format(.codeId(lI), SFrmt10))
                lStr.Append(getFormatFix(.codeVal(lI), SFrmt5))
                lStr.Append(Format(.codeIdx(lI), SFrmt5))
                lStr.Append(Format(.relIdx(lI), SFrmt5))
            Next lI
            ' attr goes last and has no fixed width.
            lStr.Append(Format(.attr, "0"))
        End With
        Return lStr.ToString
    End Function

    ''' <summary>
    ''' Replaces lAry with a new TypeOprFld holding lSouAry's scalar fields and elements 1 to 5 of
    ''' its four arrays. Element 0 of each array is not copied.
    ''' </summary>
    Public Shared Sub commCopyOpr(ByRef lSouAry As TypeOprFld, ByRef lAry As TypeOprFld)
        Dim lI As Integer

        lAry = New TypeOprFld
        With lAry

            '--------------------------------------------------------- 
            '* 項目 長度 格式 說明 起位
            '  運算後欄位代碼(fld_id) 10 x
            '  運算型態(oper),0-補0,1-加法,2-減法,3-多者減少者,4-少者減多者,5-絕對加法 62
            '  資料前(後)補幾碼(fld_idx) 5 9 前(後)補零碼數,小於0者為補空碼數
            '  運算數欄位代碼1(code_id) 10 X 63
            '  運算數欄位資料長度1(code_val) 5 9 例:100=.00,102=.20,0=整數 73
            '  運算數欄位前(後)補幾碼1(code_idx) 5 9 前(後)補零碼數,小於0者為補空碼數 78
            '  運算數欄位年度1(rel_idx) 5 9 與運算欄位相差之年度(0:當年 1:往前一年 9:不含年度 83
            '  '-----------------------------------------------------------------------------------------------
            '  第二個運算欄位至第五個運算欄位 88~233
            '  運算屬性(attr) 0:無 1:列印需分行(以存檔之fld_id為列印keyword 屬性同oper) 234 
            '------------------------------------------------------------------------------------------------------
            .fldId = lSouAry.fldId
            .attr = lSouAry.attr
            .head = lSouAry.head
            .oper = lSouAry.oper
            .fldIdx = lSouAry.fldIdx
            .compYY = lSouAry.compYY
            For lI = 1 To 5
                .codeId(lI) = lSouAry.codeId(lI)
                .codeVal(lI) = lSouAry.codeVal(lI)
                .codeIdx(lI) = lSouAry.codeIdx(lI)
                .relIdx(lI) = lSouAry.relIdx(lI)
            Next lI
        End With

    End Sub
#End Region

#Region "運算公式主檔"
    ' 傳入 項目代碼字串 計算公式字串 傳出為計算結果
    Public Shared Function getComputePlus(lType As Integer, lTerm As String) As Double
        ' A blank formula evaluates as 0. Field references (f or F followed by digits) become 0,
        ' so "F12+3" is computed as "0+3".
        If String.IsNullOrWhiteSpace(lTerm) Then Return getCompute(lType, "0")
        Dim lTerm1 = Regex.Replace(lTerm, "[fF]\d+", "0")
        Return getCompute(lType, lTerm1)
    End Function
    '======================================================================
    '* Subroutine / Sub  Name 副程式名稱: getCompute
    '* Function     功能說明: 去除內含英文
    '*
    '* 傳入參數		Parameters
    '*          lTerm(I)
    '* Return訊息      Return values
    '*          data(O)
    '*
    '* Relative file相關檔案:
    '* subprogram 副程式      table: getTermCompute
    '*          其他副程式        function:
    '******************************************************
    Public Shared Function getCompute(ByVal lType As Integer, ByVal lTerm As String) As Double

        Dim lStk As New List(Of String)()   '存放運算子和數字
        Dim lNumBuffer As New StringBuilder() '暫存當前數字字串
        Dim lSign = 1                      '正負號標記（+ = 1, - = -1）
        Dim lDepth As Integer = 0
        Dim lNegDepth As New List(Of Integer)()

        ' After a runtime error, execution resumes at the statement following the one that failed.
        On Error GoTo L0
        ' Letters c and C and all spaces are removed before scanning. Every other non-operator
        ' character is added to the current number, which is read with Val.
        lTerm = Regex.Replace(lTerm, "[cC ]", "", RegexOptions.Compiled)
        Dim lTerms As Char() = lTerm.ToCharArray

        '先在堆疊推入一個空值，這樣若第一個是數字，他會直接壓在上面
        lStk.Add("")
        ' The empty first entry counts as an operator in IsOperator, since any string contains the
        ' empty string, so a leading minus is unary. Because this entry sits at index 0,
        ' lStk.Count - 1 passed at the end is the index of the last token.
        For i As Integer = 0 To lTerms.Length - 1
            Dim ch As Char = lTerms(i)

            Select Case ch
                Case "%"c, "("c, ")"c, "*"c, "+"c, "-"c, "/"c, "E"c, "P"c, "\"c, "^"c, "p"c
                    '當遇到運算子，先儲存緩衝區的數字與正負號
                    If lNumBuffer.Length > 0 Then
                        Dim lValue As Double = Val(lNumBuffer.ToString) * lSign
                        lStk.Add(lValue.ToString)
                        lNumBuffer.Clear()
                        lSign = 1
                    End If
                    ' A minus before "(" is rewritten as "( -1 *" and its depth is recorded, so
                    ' the matching ")" adds a second ")". Example: "-(2+3)" gives "", (, -1, *, (,
                    ' 2, +, 3, ), ).
                    If ch = "("c AndAlso lSign = -1 Then
                        lStk.Add("(")
                        lStk.Add("-1")
                        lStk.Add("*")
                        lNegDepth.Add(lDepth)
                        lSign = 1
                    End If

                    '' 判斷正負號處理（處理單目運算子情境
                    If ch = "+"c OrElse ch = "-"c Then
                        ' A + or - at the start, after another operator or after "(" is unary. ")"
                        ' is not in IsOperator's list, so a minus after it is binary.
                        If lStk.Count = 0 OrElse IsOperator(lStk.Last()) Then
                            If ch = "-"c Then
                                ' A unary minus is held in lSign until the next number is flushed,
                                ' or negates a following parenthesised group; a unary plus is dropped.
                                lSign = -1
                            End If
                            Continue For
                        End If
                    End If
                    lStk.Add(ch.ToString)
                    If ch = "("c Then lDepth += 1
                    If ch = ")"c Then
                        lDepth -= 1
                        ' Only the most recently recorded depth is checked, so nested negated
                        ' groups close innermost first.
                        If lNegDepth.Count > 0 AndAlso lNegDepth(lNegDepth.Count - 1) = lDepth Then
                            lStk.Add(")")
                            lNegDepth.RemoveAt(lNegDepth.Count - 1)
                        End If
                    End If
                Case Else
                    lNumBuffer.Append(ch)
            End Select
        Next

        ' 最後處理尾端數字
        If lNumBuffer.Length > 0 Then
            ' A trailing number is flushed with any pending sign, e.g. "2*-3" ends with the token
            ' -3.
            Dim lValue As Double = Val(lNumBuffer.ToString) * lSign
            lStk.Add(lValue.ToString)
        End If

        Dim lPreMk As String = ""
        Dim lPostMk As String = ""
        ' The token list and its last index go to getTermCompute, with lPreMk and lPostMk starting
        ' empty.
        Return getTermCompute(lStk.ToArray, lStk.Count - 1, lPreMk, lPostMk)
L0:
        Resume Next
    End Function

    ''' <summary>
    ''' Returns True for the empty string and for each listed single character. Multi-character
    ''' tokens such as "-1" are not substrings of the list and return False. Lowercase p is not
    ''' matched, because String.Contains compares ordinally.
    ''' </summary>
    Private Shared Function IsOperator(ByVal s As String) As Boolean
        Return "+-*/(^PE%\".Contains(s)
    End Function

    Public Shared Function getTermCompute(ByVal lStk() As String, ByVal lStkCnt As Integer, ByRef lPreMk As String, ByRef lPostMk As String) As Double
        ' lCnt gets lStkCnt + 1 elements, indices 0 to lStkCnt, one for each token. The string
        ' that getTermComputeChar returns, starting from 1, is converted with Val.
        Dim lCnt() As Integer = New Integer(lStkCnt) {}
        getTermCompute = Val(getTermComputeChar(1, lStk, lCnt, lStkCnt, lPreMk, lPostMk))
    End Function

#End Region
End Class
