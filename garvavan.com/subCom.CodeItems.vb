' Builds in-memory range tables for up to five code slots from the stc09 code-definition rows, and
' decodes field layout strings. setFldItem clears the shared arrays and counters, reads the
' field's attributes, then calls setCodeItem once per slot. setCodeItem loads command-line filters
' through setCodeValue, queries stc09, turns each row into entries in gCodeDef, splits overlapping
' ranges and assigns nesting levels. getCodeSql reads slot 1 back as text. commDeFormat parses a
' layout string into a TypeFld and carries font marks from call to call in sCommFont, which
' commFormatInit resets.
Option Compare Text

Imports System.Data.OleDb
Imports System.Management
Imports System.IO.Compression
Imports System.Text
Imports System.Math

Imports System.Data.SqlClient
Imports System.Runtime
Imports System.ComponentModel
Imports System.Xml

Partial Public Class subCom

    ''' <summary>
    ''' Fills slot lIdx of gCodeDef with code/range entries for code type lFldid. It returns filter
    ''' text only when lFldid matches one of the command-assigned filter types; otherwise it returns
    ''' an empty string.
    ''' </summary>
    Public Shared Function setCodeItem(ByVal lIdx As Integer, ByVal lFldid As Integer) As String
        Dim sqlStr As String, lSpc As Integer, lVal As Integer
        Dim a2 As String, a3 As String, i As Integer, j As Integer, lLevel As Integer, lBefore As Integer, lTerm As Integer
        Dim lBefore2 As Integer
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder()
        Dim dt As DataTable
        Dim dr As DataRow
        Dim sbItem As System.Text.StringBuilder = New System.Text.StringBuilder()

        ' Any runtime error shows a message box and resumes at the next statement, so the slot can
        ' be left partly filled.
        On Error GoTo setCodeItemError

        ' The slot is cleared before the zero check, so lFldid 0 leaves an empty slot whose
        ' gCodeFldid is 0.
        gCodeFldid(lIdx) = lFldid
        gCodeCnt(lIdx) = 0
        gCodeItemCnt(lIdx) = 0
        gCodeItemList(lIdx) = "" '116/12/14
        If lFldid = 0 Then
            Return ""
        End If

        ' Loads the command filter pairs on first use; the gCodeAType loop below depends on them.
        setCodeValue() ' 2016/12/04

        sqlStr = "select * from stc09 with (nolock) where codetype=" & Format(lFldid, "0")

        ' 主指標:其中一個條件 added on 2014/07/05

        Dim defMk As Integer = 0

        ' The leading comma is stripped later with Mid(..., 2), so sb is never empty at the return
        ' check.
        sb.Append(",")

        ' Only the first filter slot with this type narrows the query; defMk records that slot's
        ' index for the return value.
        For i = 1 To gCodeAMax
            If gCodeAType(i) = lFldid Then
                sqlStr += comDB.getDefSqlParse(1, " and ", "codemk", gCodeAValue(i))

                defMk = i

                sb.Append(gCodeAValue(i))

                Exit For
            End If
        Next
        sqlStr &= " order by codemk"

        ' Rows come back in codemk order, so entries are appended in code order.
        dt = comDB.tableOpenDup(0, 1, sqlStr, "stc09")

        lTerm = 0 ' 年度
        lLevel = 0
        For Each dr In dt.Rows
            ' The item count and item list include every row, even summk 0 rows that create no
            ' range entry.
            gCodeItemCnt(lIdx) += 1
            sbItem.Append(",").Append(dr("codemk"))

            Select Case dr("summk")
                Case 0 ' 空白代碼 added on 2016/03/04 可用作選項名稱
                    Continue For
                Case 1 ' 數字
                    gCodeCnt(lIdx) += 1 '代碼層指標
                    ' Capacity grows in steps. Starting from gMaxCnt 0, entry 1 sizes the column
                    ' bound to 1, entry 2 to 3, entry 3 to 6. The bound always equals gMaxCnt, so
                    ' index gCodeCnt stays within it.
                    If gCodeCnt(lIdx) >= gMaxCnt Then
                        ' ReDim Preserve can resize only the last dimension, so all five slots
                        ' share one column capacity.
                        ReDim Preserve gCodeDef(5, gCodeCnt(lIdx) + gMaxCnt)
                        gMaxCnt = gCodeCnt(lIdx) + gMaxCnt
                    End If
                    gCodeDef(lIdx, gCodeCnt(lIdx)) = New subCom.TypeCodeValue()
                    With gCodeDef(lIdx, gCodeCnt(lIdx))
                        .codeVal = dr("codemk")
                        .valFrom = dr("sumfrom") ' 連結符號左邊
                        .valTo = dr("sumto") ' 連結符號右邊
                        If Not IsDBNull(dr("procseq")) Then
                            .level = dr("procseq")
                        End If
                        sb.Append(",").Append(Format(.valFrom, "0")).Append("-").Append(Format(.valTo, "0"))
                    End With
                ' Term rows read their ranges from the text in sumterm/sumterm2. Setting lTerm
                ' skips the overlap splitting further down.
                Case 2
                    lTerm = -1

                    a3 = ""
                    If Not IsDBNull(dr("sumterm")) Then
                        a3 = Trim(dr("sumterm"))
                    End If
                    If Not IsDBNull(dr("sumterm2")) Then
                        a3 &= Trim(dr("sumterm2")) '  訂定起使年度
                    End If

                    ' Text containing ";" is a list of segments, each optionally written
                    ' "start:ranges". One segment is chosen as a3.
                    If InStr(a3, ";", CompareMethod.Text) > 0 Then
                        Dim sum() As String
                        sum = Split(a3 & ";", ";", , CompareMethod.Text)
                        lBefore = 0
                        ' The ";" appended before Split makes the last element empty. The loop
                        ' skips empty elements and takes the last non-empty segment.
                        If gCodeYM = 0 Then '  114/06/10 非主題式段別使用最新01:xxxx
                            For i = sum.Length - 1 To 0 Step -1 ' 由後面抓最新段數
                                If Len(Trim(sum(i))) > 0 Then
                                    a3 = sum(i)
                                    If InStr(a3, ":", CompareMethod.Text) > 0 Then
                                        ' The number before the first colon becomes gCodeTermYM,
                                        ' and the rest becomes the range text.
                                        gCodeTermYM = common.getValue(Mid(a3, 1, InStr(a3, ":", CompareMethod.Text) - 1))
                                        a3 = Mid(a3, InStr(a3, ":", CompareMethod.Text) + 1)
                                        Exit For
                                    Else
                                        Exit For
                                    End If
                                End If
                            Next
                        Else
                            ' Segments are walked in order. A segment without a colon keeps the
                            ' previous segment's start value.
                            For i = 0 To sum.Length - 1
                                a2 = sum(i)
                                If Len(a2) > 0 Then

                                    If InStr(a2, ":", CompareMethod.Text) > 0 Then
                                        lBefore = common.getValue(Mid(a2, 1, InStr(a2, ":", CompareMethod.Text) - 1))
                                        a2 = Mid(a2, InStr(a2, ":", CompareMethod.Text) + 1)
                                        If InStr(a2, ":", CompareMethod.Text) > 0 Then
                                            a2 = Mid(a2, 1, InStr(a2, ":", CompareMethod.Text) - 1)
                                        End If
                                    End If
                                    ' Example: with a3 "2014:1,2;2016:3,4" and gCodeYM 2015, the
                                    ' first segment gives a3 = "1,2". The second starts after
                                    ' 2015, so gCodeTermYM becomes 2016 if it was 0 or smaller,
                                    ' and the search stops.
                                    If lBefore <= gCodeYM Then
                                        a3 = a2
                                    Else
                                        If lBefore > 0 Then
                                            If gCodeTermYM = 0 OrElse gCodeTermYM < lBefore Then
                                                gCodeTermYM = lBefore
                                                Exit For
                                            Else
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                    sb.Append(",").Append(a3)

                    lBefore = 0
                    lBefore2 = 0

                    ' Turns the range text into entries character by character. Digits build a
                    ' number, "-" closes the low end, and "," emits an entry. Example:
                    ' "101-105,110" gives 101..105 at the comma and 110..110 after the loop.
                    ' Characters not listed are ignored.
                    Dim ii As Integer = Len(a3)
                    For i = 1 To ii
                        Select Case Mid(a3, i, 1)
                            Case "0" To "9"
                                lBefore = lBefore * 10 + Val(Mid(a3, i, 1))
                            Case "-" ' 減號
                                lBefore2 = lBefore
                                lBefore = 0
                            Case " "
                            ' A ";" or ":" discards any pending numbers.
                            Case ";", ":"
                                lBefore2 = 0
                                lBefore = 0
                            Case ","
                                gCodeCnt(lIdx) += 1 '代碼層指標
                                If gCodeCnt(lIdx) >= gMaxCnt Then
                                    ReDim Preserve gCodeDef(5, gCodeCnt(lIdx) + gMaxCnt)
                                    gMaxCnt = gCodeCnt(lIdx) + gMaxCnt
                                End If
                                gCodeDef(lIdx, gCodeCnt(lIdx)) = New subCom.TypeCodeValue()
                                With gCodeDef(lIdx, gCodeCnt(lIdx))
                                    .codeVal = dr("codemk")
                                    .valFrom = lBefore
                                    .valTo = lBefore
                                    If Not IsDBNull(dr("procseq")) Then
                                        .level = dr("procseq")
                                    End If
                                    If lBefore2 > 0 Then
                                        .valFrom = lBefore2
                                    End If
                                    ' Any leveled term entry sets lLevel, which turns off the
                                    ' automatic level pass below.
                                    If .level > 0 Then lLevel = -1
                                End With
                                lBefore2 = 0
                                lBefore = 0
                        End Select
                    Next
                    ' Emits the last number, which has no trailing comma.
                    If lBefore > 0 Then
                        gCodeCnt(lIdx) += 1 '代碼層指標
                        If gCodeCnt(lIdx) >= gMaxCnt Then
                            ReDim Preserve gCodeDef(5, gCodeCnt(lIdx) + gMaxCnt)
                            gMaxCnt = gCodeCnt(lIdx) + gMaxCnt
                        End If
                        gCodeDef(lIdx, gCodeCnt(lIdx)) = New subCom.TypeCodeValue()
                        With gCodeDef(lIdx, gCodeCnt(lIdx))
                            .codeVal = dr("codemk")
                            .valFrom = lBefore
                            .valTo = lBefore
                            If Not IsDBNull(dr("procseq")) Then
                                .level = dr("procseq")
                                If gMaxLvl < .level Then gMaxLvl = .level
                            End If
                            If lBefore2 > 0 Then
                                .valFrom = lBefore2
                            End If
                            If .level > 0 Then lLevel = -1
                        End With
                    End If
            End Select
        Next

        ' Runs only when no term rows were read. It cuts each child code's range out of every
        ' entry whose range contains that child's code and start.
        If lTerm = 0 Then ' 無必填年度時(主指標以上timebeg;timeend為定義範圍)
            i = 0
            ' The condition rereads gCodeCnt, so pieces appended by splits are processed too.
            Do While i < gCodeCnt(lIdx)
                i += 1
                j = 0
                lSpc = 0
                ' lVal is the count before this entry's pass; pieces added during the pass lie
                ' after it.
                lVal = gCodeCnt(lIdx)
                Do While j < gCodeCnt(lIdx)
                    j += 1
                    If j <> i Then
                        Select Case gCodeDef(lIdx, j).codeVal
                            ' "Case a To b" matches a <= v <= b, so an entry whose valFrom exceeds
                            ' valTo matches nothing.
                            Case gCodeDef(lIdx, i).valFrom To gCodeDef(lIdx, i).valTo
                                Select Case gCodeDef(lIdx, j).valFrom
                                    Case gCodeDef(lIdx, i).valFrom To gCodeDef(lIdx, i).valTo
                                        ' Example: entry i is code 100 with range 100..199, and j
                                        ' is code 120 with range 120..129. The starts differ and
                                        ' 129 < 199, so i becomes 100..119 and a new code-100
                                        ' entry 130..199 is appended.
                                        If gCodeDef(lIdx, j).valFrom = gCodeDef(lIdx, i).valFrom Then
                                            ' 可以下面一段來合併或串鏈
                                            gCodeDef(lIdx, i).valFrom = gCodeDef(lIdx, j).valTo + 1
                                        Else
                                            ' When j reaches or passes i's end, only i's tail is
                                            ' cut.
                                            If gCodeDef(lIdx, j).valTo >= gCodeDef(lIdx, i).valTo Then
                                                gCodeDef(lIdx, i).valTo = gCodeDef(lIdx, j).valFrom - 1
                                            Else
                                                gCodeCnt(lIdx) += 1 '代碼層指標
                                                If gCodeCnt(lIdx) > gMaxCnt Then
                                                    ReDim Preserve gCodeDef(5, gCodeCnt(lIdx) + gMaxCnt)
                                                    gMaxCnt = gCodeCnt(lIdx) + gMaxCnt
                                                End If
                                                gCodeDef(lIdx, gCodeCnt(lIdx)) = New subCom.TypeCodeValue()
                                                With gCodeDef(lIdx, gCodeCnt(lIdx))
                                                    .codeVal = gCodeDef(lIdx, i).codeVal
                                                    .valFrom = gCodeDef(lIdx, j).valTo + 1
                                                    .valTo = gCodeDef(lIdx, i).valTo
                                                    gCodeDef(lIdx, i).valTo = gCodeDef(lIdx, j).valFrom - 1
                                                End With
                                                lSpc = -1
                                            End If
                                        End If
                                End Select
                                ' After a split, the same child range is also cut out of the
                                ' pieces added since lVal.
                                If lSpc = -1 Then
                                    For i2 As Integer = lVal + 1 To gCodeCnt(lIdx)
                                        Select Case gCodeDef(lIdx, j).valFrom
                                            Case gCodeDef(lIdx, i2).valFrom To gCodeDef(lIdx, i2).valTo
                                                If gCodeDef(lIdx, j).valFrom = gCodeDef(lIdx, i2).valFrom Then
                                                    ' 可以下面一段來合併或串鏈
                                                    gCodeDef(lIdx, i2).valFrom = gCodeDef(lIdx, j).valTo + 1
                                                Else
                                                    If gCodeDef(lIdx, j).valTo >= gCodeDef(lIdx, i2).valTo Then
                                                        gCodeDef(lIdx, i2).valTo = gCodeDef(lIdx, j).valFrom - 1
                                                    Else
                                                        gCodeCnt(lIdx) += 1 '代碼層指標
                                                        If gCodeCnt(lIdx) > gMaxCnt Then
                                                            ReDim Preserve gCodeDef(5, gCodeCnt(lIdx) + gMaxCnt)
                                                            gMaxCnt = gCodeCnt(lIdx) + gMaxCnt
                                                        End If
                                                        gCodeDef(lIdx, gCodeCnt(lIdx)) = New subCom.TypeCodeValue()
                                                        With gCodeDef(lIdx, gCodeCnt(lIdx))
                                                            .codeVal = gCodeDef(lIdx, i2).codeVal
                                                            .valFrom = gCodeDef(lIdx, j).valTo + 1
                                                            .valTo = gCodeDef(lIdx, i2).valTo
                                                            gCodeDef(lIdx, i2).valTo = gCodeDef(lIdx, j).valFrom - 1
                                                        End With
                                                    End If
                                                End If
                                        End Select
                                    Next
                                End If
                        End Select
                    End If
                Loop
            Loop
        End If

        ' Not 0 is -1 (True) and Not -1 is 0 (False). The pass therefore runs only when no term
        ' entry carried a procseq level above 0.
        If Not lLevel Then
            ' Repeats until a full pass changes nothing. Any entry whose code lies in another
            ' entry's range gets a level at least one higher than that entry. Example: A spans
            ' 100..199 at level 0, B is code 150 spanning 150..159, and C is code 155. B becomes
            ' level 1, then C becomes level 2.
            Do
                lTerm = 0
                For i = 1 To gCodeCnt(lIdx)
                    For j = 1 To gCodeCnt(lIdx)
                        If j <> i Then
                            With gCodeDef(lIdx, i)
                                Select Case gCodeDef(lIdx, j).codeVal
                                    Case .valFrom To .valTo
                                        If .level >= gCodeDef(lIdx, j).level Then
                                            gCodeDef(lIdx, j).level = .level + 1
                                            If gMaxLvl < gCodeDef(lIdx, j).level Then gMaxLvl = gCodeDef(lIdx, j).level
                                            lTerm = -1
                                        End If
                                End Select
                            End With
                        End If
                    Next
                Next
                ' Ranges that contain each other in a cycle would raise levels without end. This
                ' guard empties the slot, which ends the loop. gMaxLvl is shared across all slots.
                If gMaxLvl > 32700 Then
                    common.sysStdMsg("E000", "請檢核代碼定義是否有錯誤!")
                    gCodeCnt(lIdx) = 0
                    lTerm = 0
                End If
            Loop Until lTerm = 0
        End If

        setCodeItem = ""
        ' Returns the filter value followed by ",from-to" for each numeric row and ",text" for
        ' each term row. It also appends a condition on column "code" plus the slot number to
        ' gCodeAFldSql, which accumulates across slots.
        If defMk > 0 Then
            If sb.Length > 0 Then
                setCodeItem = Mid(sb.ToString, 2)
                '21/03/21
                gCodeAFldSql &= comDB.getDefSqlParse(1, " and ", "code" & Format(lIdx, "0"), Mid(sb.ToString, 2))
            End If
        End If

        ' Comma list of every codemk read, with the leading comma removed.
        gCodeItemList(lIdx) = Mid(sbItem.ToString, 2)

        Exit Function

' Resume Next continues after the failing statement, so the function still returns.
setCodeItemError:
        MsgBox(Err.Description)
        Resume Next

    End Function

    ''' <summary>
    ''' Reads up to five CODTYP/CODMK command assignments into the filter arrays.
    ''' </summary>
    Public Shared Sub setCodeValue()
        Dim i As Integer
        ' Runs only while gCodeAMax is 0, so the assignments are read once. gCodeAMax ends at the
        ' highest slot that has a positive type and a non-blank mark.
        If gCodeAMax = 0 Then
            gCodeAFldSql = ""
            For i = 1 To 5
                If common.getCmdAssignInt("CODTYP" & Format(i, "")) > 0 AndAlso _
                    Not String.IsNullOrWhiteSpace(common.getCmdAssign("codmk" & Format(i, ""))) Then
                    gCodeAType(i) = common.getCmdAssignInt("CODTYP" & Format(i, ""))
                    gCodeAValue(i) = common.getCmdAssign("CODMK" & Format(i, ""))
                    If gCodeAType(i) > 0 Then gCodeAMax = i
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns lCodeVal followed by ",from-to" for each slot-1 entry with that code. Example: code
    ''' 100 split into 100..119 and 130..199 gives "100,100-119,130-199".
    ''' </summary>
    Public Shared Function getCodeSql(ByVal lFldid As Integer, ByVal lCodeVal As Integer) As String

        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder()
        Dim lIdx As Integer
        ' Slot 1 is rebuilt only when it holds another type. This call does not reset gCodeDef or
        ' gMaxCnt the way setFldItem does.
        If gCodeFldid(1) <> lFldid Then
            setCodeItem(1, lFldid)
        End If
        sb.Append(Format(lCodeVal, "0"))

        For lIdx = 1 To subCom.gCodeCnt(1)
            With subCom.gCodeDef(1, lIdx)
                If .codeVal = lCodeVal Then
                    sb.Append(",").Append(Format(.valFrom, "0")).Append("-").Append(Format(.valTo, "0"))
                End If
            End With
        Next

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Rebuilds all code slots for field lFldid. Returns 0 when the field does not exist and -1
    ''' (True) otherwise.
    ''' </summary>
    Public Shared Function setFldItem(ByVal lFldid As Integer) As Integer
        Dim i As Integer, i2 As Integer

        On Error GoTo setFldItemError

        ' These resets make every slot start from empty tables and zero capacity before
        ' setCodeItem grows them.
        ReDim gCodeDef(5, 5)
        ReDim gCodeSpcSql(5, 5)
        gCodeSpcMax = 0
        gMaxCnt = 0
        gMaxLvl = 0
        gCodeAFldSql = ""

        For i = 1 To 5
            gCodeCnt(i) = 0
        Next

        Dim r As FldType = getFldAttr(lFldid)
        ' Returns with all slot counts already zeroed.
        If r.exist = 0 Then
            Return 0
        End If

        ' Cleared here because setCodeItem's dated-segment path raises gCodeTermYM only when it is
        ' 0 or smaller than the new value.
        gCodeTermYM = 0
        For i = 1 To 5
            ' Slots whose codeType is 0 are only cleared by setCodeItem.
            setCodeItem(i, r.codeType(i)) ' 暫不處理確定為第一段  *****???
        Next

        ReDim gCodeSpcSql(1, 5)
        ' For chkFld of 1000 or more, spcSql is copied cell by cell into a table with five spare
        ' columns, and gCodeSpcMax holds its row count.
        If r.chkFld >= 1000 Then
            ReDim gCodeSpcSql(r.spcSql.GetLength(0), r.spcSql.GetLength(1) + 5)
            For i = 0 To r.spcSql.GetLength(0) - 1
                For i2 = 0 To r.spcSql.GetLength(1) - 1
                    gCodeSpcSql(i, i2) = r.spcSql(i, i2)
                Next
            Next
            gCodeSpcMax = r.spcSql.GetLength(0)
        End If

        Return -1

setFldItemError:
        MsgBox(Err.Description)
        Resume Next

    End Function

    ''' <summary>
    ''' Decodes a layout string into a new TypeFld. Character 1 is the shape, then four 5-character
    ''' numbers give left, top, width and height.
    ''' </summary>
    Public Shared Sub commDeFormat(ByRef lArray As subCom.TypeFld, ByVal lStr As String)
        Dim lCode As String

        ' A failing statement is skipped, so a malformed fragment leaves that property at its
        ' reset value.
        On Error Resume Next

        ' sCommFont persists between calls so a later "P" mark can reuse earlier font settings.
        If sCommFont Is Nothing Then
            sCommFont = New subCom.TypeCommFont()
        End If

        lArray = New subCom.TypeFld()

        With lArray
            .enable = -1
            .shape = getShape(Mid(lStr, 1, 1))
            ' Val reads the leading number of each fixed slice, so "  120" gives 120.
            .left = Val(Mid(lStr, 2, 5))
            .top = Val(Mid(lStr, 7, 5))
            .width = Val(Mid(lStr, 12, 5))
            .height = Val(Mid(lStr, 17, 5))
            .fontSize = Nothing
            .fontBold = Nothing
            .fontItalic = Nothing
            .fontUnderline = Nothing
            .fontName = ""
            .zeroMk = Nothing
            .zeroMk2 = Nothing
            .decimal1 = Nothing
            .format = ""
            .fldStr = ""
            .fldName = ""
            .fldOpt = ""
            .fldTerm = ""
            .validf = Nothing
            .validt = Nothing
            .attr = Nothing
            .xmlTag = ""

            ' The marks start at character 22 and are read through comText channel 2. memoGetMark
            ' returns the mark name and places its value in lCode.
            comText.memoTextStart(2, Mid(lStr, 22))
            Do
                Select Case comText.memoGetMark(2, lCode)
                    ' Copies the remembered size, bold, color, italic, name and format, but not
                    ' underline.
                    Case "P"
                        .fontSize = sCommFont.fontSize
                        .fontBold = sCommFont.fontBold
                        .fColor = sCommFont.fontColor
                        .fontItalic = sCommFont.fontItalic
                        .fontName = sCommFont.fontName
                        .format = sCommFont.format
                    Case "S"
                        ' Each font mark also updates sCommFont, so it becomes the default for
                        ' later "P" marks.
                        .fontSize = Val(lCode)
                        sCommFont.fontSize = .fontSize
                    Case "B"
                        .fontBold = Val(lCode)
                        sCommFont.fontBold = .fontBold
                    Case "C"
                        .fColor = Val(lCode)
                        sCommFont.fontColor = .fColor
                    Case "I"
                        .fontItalic = Val(lCode)
                        sCommFont.fontItalic = .fontItalic
                    Case "U"
                        .fontUnderline = Val(lCode)
                        sCommFont.fontUnderline = .fontUnderline
                    Case "N"
                        .fontName = lCode
                        sCommFont.fontName = .fontName
                    Case "Z"
                        .zeroMk = Val(lCode)
                    Case "Y"
                        .zeroMk2 = Val(lCode)
                    Case "D"
                        .decimal1 = Val(lCode)
                    Case "L"
                        .length = Val(lCode)
                    Case "A" ' ATTR  統計保密
                        .attr = Val(lCode)
                    Case "F"
                        .format = lCode
                        sCommFont.format = .format
                    Case "R"
                        .fldStr = RTrim(lCode)
                    Case "M"
                        .fldName = RTrim(lCode)
                    Case "O"
                        .fldOpt = RTrim(lCode)
                    Case "T"
                        .fldTerm = RTrim(lCode)
                    Case "VF"
                        .validf = Val(lCode)
                    Case "VT"
                        .validt = Val(lCode)
                    Case "XML"
                        .xmlTag = Trim(lCode)
                        ' Strips commas, CR and LF, and turns ; ( ) ～ 、 into underscores. Example:
                        ' "A;B(C)" becomes "A_B_C_".
                        .xmlTag = common.getReplace(.xmlTag, ",", "")
                        .xmlTag = common.getReplace(.xmlTag, ";", "_")
                        .xmlTag = common.getReplace(.xmlTag, "(", "_")
                        .xmlTag = common.getReplace(.xmlTag, ")", "_")
                        .xmlTag = common.getReplace(.xmlTag, "～", "_")
                        .xmlTag = common.getReplace(.xmlTag, "、", "_")
                        .xmlTag = common.getReplace(.xmlTag, vbCr, "")
                        .xmlTag = common.getReplace(.xmlTag, vbLf, "")
                    ' The loop ends only on an "END" or empty mark. When validf is set and validt
                    ' is 0, validt is given a default end value.
                    Case "END", ""
                        If .validf > 0 Then
                            If .validt = 0 Then .validt = 12712
                        End If
                        Exit Do
                End Select
            Loop
        End With

        Exit Sub
        common.sysStdMsg("E000", Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Gives the next layout a fresh font state, so its "P" marks do not inherit settings from
    ''' earlier layouts.
    ''' </summary>
    Public Shared Sub commFormatInit()
        sCommFont = New subCom.TypeCommFont()
    End Sub

End Class
