' Builds a formatted single-sheet workbook with Spire.Xls from comma- and line-delimited text,
' then saves it as Excel, CSV, XML, PDF or an HTML table and returns the target path. writeExcel
' runs in stages. It writes each input line into a sheet row, then finds the title, the header
' band and the last table row by inspecting cell contents. Next it applies merges, number formats,
' shading, borders and page setup, and finally saves by output mode. Option Compare Text makes the
' string comparisons done by operators, Select Case and InStr case-insensitive. Errors go to one
' handler that logs the first failure and resumes, so later stages still run; the shared sUnitMode
' steers print layout.
Option Compare Text

Imports System.Text
Imports Spire.Xls

Partial Public Class comExcel
    Inherits Form

    ''' <summary>
    ''' Returns lPath &amp; lFile whatever happens below. A file is written only for lOutMode 1, 5,
    ''' 6, 7, 9, 11 or 12; any other mode returns the path without saving. lKind of 10 or more fixes
    ''' the header at row 1, while below 10 lKind Mod 10 of 0, 2 or 3 also gets the title layout.
    ''' </summary>
    Public Shared Function writeExcel(lKind As Integer, lOutMode As Integer, lFile As String, lOutHtml As String, lQuery As String, lPath As String) As String
        ' 目的  :將資料輸出Excel檔案
        ' 參數  :lKind  >=10 文字模式 2 表頭自第2列起
        '        lOutMode 1,5=Excel 6=list 7=xml 9=PDF 11,12=html
        '           lFile 檔案名 lOutHtml 資料
        '       lQuery 設定資料
        '        " xhm=" _            '1,xhm 表頭合併
        '        & " xhf=" _          '2,xhf 固定列
        '        & " xht=" _          '3,表頭結束列
        '        & " mrf=" _          '4,開合併起始列
        '        & " mrl=" _          '5,開合併間隔
        '        & " mcol=" _         '6,開合併欄位
        '        & " nmg=" _          '6,不合併
        '        & " xmrg=" _         '7,合併區域 (0,1,1,4)
        '        & " xhc="            '8,著色區域
        On Error GoTo chkErr
        Dim mBook As New Workbook
        ' Val turns an absent or non-numeric option into 0, and 0 switches each of these options
        ' off below.
        Dim nHeadMerge As Integer = CInt(Val(getCmdItem("xhm", lQuery)))
        Dim nFreeze As Integer = CInt(Val(getCmdItem("xhf", lQuery)))
        Dim nNoTitle As Integer = CInt(Val(getCmdItem("xht", lQuery)))
        Dim xmrg As String = getCmdItem("xmrg", lQuery)
        Dim xhc As String = getCmdItem("xhc", lQuery)
        Dim nNoMerge As Integer = CInt(Val(getCmdItem("nmg", lQuery)))
        ' An empty mcol still splits into one element, which keeps the periodic column merge
        ' further down off because it needs at least two elements.
        Dim lMergeCol() As String = Split(getCmdItem("mcol", lQuery), ",")
        Dim lMergFromRow As String = getCmdItem("mrf", lQuery)
        Dim lMergeLen As String = getCmdItem("mrl", lQuery)
        ' lWord collects stage markers as the method advances, so the error handler can report how
        ' far the export got.
        Dim lWord As String = "A"

        ' The return value is set before any work, so the caller receives the path even when a
        ' later stage fails and the handler resumes.
        writeExcel = lPath & lFile
        Err.Clear()
        mBook.Version = ExcelVersion.Version2013
        Dim nErr, iRow, i, nMgFromRow, iLast, nMgLen, nEnd, nMaxCol As Integer
        Dim iStart As Integer = 2
        Dim iEnd, iOutCol, j, nColCount, nNumSum As Integer
        Dim lCommand2 As String
        Dim nMgStart, nMgEnd, iSheet As Integer
        Dim lBaseRow As String
        Dim nMgCol() As Integer
        Dim nIsNum, nTitle, nTopRow As Integer
        Dim nFmgFromCol As Integer = 1
        Dim iCol, nFmgWidth As Integer
        Dim lSetCol(), strArr(), lMrgArr(), lColorArr(), lSetWriteFormat() As String
        Dim iType() As Integer
        Dim lCommand As String
        Dim nMrgCol As Integer

        ' Text mode starts the header at row 1; otherwise the default of 2 stays, which enables
        ' the title layout block below.
        Select Case lKind
            Case Is >= 10
                iStart = 1
        End Select
        Dim mSheet As Worksheet = mBook.Worksheets(0)
        ' Input decoding: @n@ stands for an ampersand, bold tags are dropped, and each
        ' CRLF-separated line becomes one sheet row.
        lOutHtml = Replace(lOutHtml, "@n@", "&")
        lOutHtml = Replace(lOutHtml, "<b>", "")
        lOutHtml = Replace(lOutHtml, "</b>", "")
        strArr = Split(lOutHtml, vbCrLf)

        ' iSheet is the sheet row being written; it advances once per input line, empty lines
        ' included, so sheet row n holds input line n.
        iSheet = 1
        ' nMgCol holds a per-field flag for @-marked fields, and nMgLen tracks its usable size
        ' until the column count replaces it after writing.
        nMgCol = New Integer(10) {}
        nMgLen = 10
        Select Case strArr.Length
            Case Is <= 10
                nTopRow = strArr.Length / 2
            Case Else
                nTopRow = strArr.Length - 10 ' 抓取標題 行
        End Select
        nTitle = 0 '抓取標題 行
        For iRow = 1 To strArr.Length
            getSplit(strArr(iRow - 1), ",", lSetCol)
            ' In the tail, each empty line raises nTitle, and a non-empty line after at most one
            ' blank resets it. Once two or more blanks have been seen, every later non-empty line
            ' is kept whole in one field instead of being split on commas, so footnotes with
            ' commas stay in one cell.
            If iRow > nTopRow Then
                If Len(strArr(iRow - 1)) = 0 Then
                    nTitle = nTitle + 1
                ElseIf nTitle <= 1 Then
                    nTitle = 0
                Else
                    ReDim lSetCol(1)
                    lSetCol(0) = strArr(iRow - 1)
                End If
            End If
            iOutCol = 1
            nColCount = 0

            ' Grows the flag array whenever a row has more fields than any seen so far.
            If nMgLen < lSetCol.Length Then
                ReDim Preserve nMgCol(lSetCol.Length + 10)
                nMgLen = lSetCol.Length
            End If

            For iCol = 0 To lSetCol.Length - 1 '               ' 逐欄執行
                j = 1
                ' A field that opens with a quote but has no closing quote is the first part of a
                ' quoted value cut by the comma split. Setting j to 0 stops the output column from
                ' advancing, so the following field is appended to the same cell by the
                ' concatenation below. The first two fields are not handled this way.
                Select Case Mid(lSetCol(iCol), 1, 1)
                    Case Chr(34) ' 如果是文字 且有逗號分隔符號會誤判
                        If InStr(2, lSetCol(iCol), Chr(34)) = 0 Then
                            If iCol > 1 Then
                                lSetCol(iCol - 1) = lSetCol(iCol - 1) & ","
                                j = 0
                            End If
                        End If
                    Case Else
                End Select
                ' Quotes are stripped before @42@ is turned back into a quote, so escaped quotes
                ' survive. <br> and $c2$ are first normalised to $cr$ and then to a line feed, and
                ' @54@ and @541@ restore commas that were escaped to survive the split.
                lSetCol(iCol) = Replace(lSetCol(iCol), Chr(34), "")
                lSetCol(iCol) = Replace(lSetCol(iCol), "null", "")
                lSetCol(iCol) = Replace(lSetCol(iCol), "<br>", "$cr$") ' 前面使用換行
                lSetCol(iCol) = Replace(lSetCol(iCol), "$c2$", "$cr$") ' 前面使用換行
                lSetCol(iCol) = Replace(lSetCol(iCol), "@42@", Chr(34))
                lSetCol(iCol) = Replace(lSetCol(iCol), "@54@", ",") ' 在 "" 內仍視為逗號的還原
                lSetCol(iCol) = Replace(lSetCol(iCol), "@541@", "，") ' 在 "" 內仍視為逗號的還原
                lSetCol(iCol) = Replace(lSetCol(iCol), "$cr$", vbLf)


                ' A leading @ sets this field's flag in nMgCol, which the row-scoring pass below
                ' reads for non-numeric cells; the marker itself is removed from the value.
                Select Case Mid(lSetCol(iCol), 1, 1)
                    Case Chr(64) ' @ 欄位格式設定
                        If nMgLen < iCol Then
                            ReDim Preserve nMgCol(iCol + 10)
                            nMgLen = iCol + 10
                        End If
                        nMgCol(iCol) = 1  ' @ 欄位格式設定
                        lSetCol(iCol) = Mid(lSetCol(iCol), 2)
                    Case Else
                End Select

                ' On the first row, the first non-empty field past index 5 is remembered in
                ' nFmgWidth, which later bounds the title merge.
                If Len(lSetCol(iCol)) > 0 Then
                    If iRow = 1 Then
                        If iCol > 5 Then
                            If nFmgWidth = 0 Then
                                nFmgWidth = iCol
                            End If
                        End If
                    End If
                    ' Text is appended to whatever the cell already holds, which is what rejoins a
                    ' split quoted value when j is 0.
                    mSheet.Item(iSheet, iOutCol).Text = mSheet.Item(iSheet, iOutCol).Text & lSetCol(iCol)
                    nColCount = nColCount + 1
                End If

                If j > 0 Then iOutCol = iOutCol + 1

            Next iCol
            iSheet = iSheet + 1
        Next iRow
        ' nMgFromRow is one past the last written row, with a floor of 3; it bounds the later
        ' scans, merges and font ranges.
        nMgFromRow = iSheet

        ' nMgLen now becomes the sheet's used column count, capped at 35535, and the flag array is
        ' resized to match.
        nMgLen = mSheet.LastColumn
        If nMgFromRow <= 3 Then nMgFromRow = 3
        If nMgLen >= 35535 Then
            nMgLen = 35535
            If Len(lOutHtml) <= 2 Then
                nMgLen = 1
            End If
        End If
        ReDim Preserve nMgCol(nMgLen)

        ' A literal undefined title is blanked, and Option Compare Text makes this match any
        ' capitalisation.
        If mSheet.Item(1, 1).Value = "undefined" Then
            mSheet.Item(1, 1).Value = ""
        End If

        mSheet.Range("A1:B" & Format(nMgFromRow, "")).Style.Font.FontName = "微軟正黑體"
        ' Title layout runs only when the header does not start at row 1, and only for lKind Mod
        ' 10 of 0, 2 or 3.
        If iStart > 1 Then
            Select Case lKind Mod 10
                Case 0, 2, 3
                    ' For sheets wider than four columns without xhm, the title moves from A1 into
                    ' B1 when B1 is empty and is then styled. It is merged across row 1 from
                    ' column 2 to nFmgWidth. An nFmgWidth of 255 or more skips the merge, and so
                    ' does nmg.
                    If nMgLen > 4 AndAlso nHeadMerge = 0 Then
                        nFmgFromCol = 2
                        If Len(mSheet.Item(1, 1).Value) > 0 Then
                            If Len(mSheet.Item(1, 2).Value) = 0 Then
                                mSheet.Item(1, 2).Value = mSheet.Item(1, 1).Value
                                ' 標題可分2行
                                mSheet.Item(1, 1).Value = ""
                            End If
                        End If
                        mSheet.Item(1, 2).Style.Font.Size = 14
                        mSheet.Item(1, 2).Style.Font.IsBold = True
                        If nMgLen > 3 Then
                            If nFmgWidth >= 255 Then
                            Else
                                ' 表頭合併儲存格
                                If nFmgWidth <= 0 Then
                                    ' Without a width from the first row, the merge runs to the
                                    ' column before the first non-empty row-1 cell from column 3
                                    ' on, or else to nMgLen - 1. With nMgLen 8 and text in B1 and
                                    ' E1, nFmgWidth becomes 4 and columns 2 to 4 of row 1 are
                                    ' merged.
                                    nFmgWidth = nMgLen - 1
                                    For iCol = 3 To nMgLen - 1
                                        If Len(Trim(mSheet.Item(1, iCol).Value)) > 0 Then nFmgWidth = iCol - 1 : Exit For
                                    Next iCol
                                End If
                                If nNoMerge = 0 Then
                                    If nFmgWidth > nFmgFromCol Then
                                        With (mSheet.Range(getCellName(nFmgFromCol, 1) & ":" & getCellName(nFmgWidth, 1)))
                                            .Merge()
                                            .HorizontalAlignment = HorizontalAlignType.Center
                                        End With
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' Otherwise the title moves from B1 into A1 when A1 is empty. With xhm
                        ' set, each of the first xhm rows is merged from nFmgFromCol to the last
                        ' column and centred.
                        If Len(mSheet.Item(1, 2).Value) > 0 Then
                            If Len(mSheet.Item(1, 1).Value) = 0 Then
                                mSheet.Item(1, 1).Value = mSheet.Item(1, 2).Value
                                ' 標題可分2行
                                mSheet.Item(1, 2).Value = ""
                                nFmgFromCol = 2
                            End If
                        End If

                        mSheet.Item(1, 1).Style.Font.Size = 14
                        mSheet.Item(1, 1).Style.Font.IsBold = True
                        If nHeadMerge > 0 Then
                            If nFmgFromCol < nMgLen Then

                                For iRow = 1 To nHeadMerge
                                    With (mSheet.Range(getCellName(nFmgFromCol, iRow) & ":" & getCellName(nMgLen, iRow)))
                                        .Merge()
                                        .HorizontalAlignment = HorizontalAlignType.Center
                                    End With
                                Next iRow

                            End If
                        End If
                    End If
                    mSheet.SetRowHeight(1, 25)
                    mSheet.SetRowHeight(2, 25)

                Case Else
            End Select
        End If


        ' iType marks header columns with -1, and its slot 0 is reused below as scratch for a
        ' cell's decimal count.
        ReDim iType(nMgLen)
        ' Number formats indexed by decimal count, 0 to 6, used for numeric data cells.
        ReDim lSetWriteFormat(6)
        lSetWriteFormat(0) = "###,###,##0"
        lSetWriteFormat(1) = "###,###,##0.0"
        lSetWriteFormat(2) = "###,###,##0.00"
        lSetWriteFormat(3) = "###,###,##0.000"
        lSetWriteFormat(4) = "###,###,##0.0000"
        lSetWriteFormat(5) = "###,###,##0.00000"
        lSetWriteFormat(6) = "###,###,##0.000000"

        ' Header detection, where iStart is the first header row and iEnd the last. Text mode
        ' fixes both at row 1; otherwise both default to row 3, or to row 2 for lKind 2.
        Select Case lKind
            Case Is >= 10
                iStart = 1
                iEnd = 1
            Case Else
                iEnd = 3
                iStart = 3
                Select Case lKind
                    Case 2
                        iEnd = 2
                        iStart = 2
                    Case Else
                End Select
                '表頭所占行數

                nEnd = (nMgLen - 2) / 2 - 1
                ' nEnd, the last row-2 column examined, is (nMgLen - 2) / 2 - 1. With nMgLen 10,
                ' columns 2 and 3 of row 2 are checked. Any cell there holding more than one
                ' non-blank character makes row 2 the first header row.
                iRow = 2
                If nEnd > 1 Then
                    For iCol = 2 To nEnd
                        If Len(Trim(mSheet.Item(iRow, iCol).Text)) > 1 Then
                            iStart = iRow : Exit For
                        End If
                    Next iCol
                ElseIf nEnd >= 0 Then
                    ' For narrow sheets only column 2 of row 2 is checked; nMgLen 5 gives 0.5,
                    ' which rounds to 0 and lands here. A unit label, meaning text with 單位 or unit
                    ' plus an ASCII or full-width colon, does not count as a header.
                    iCol = 2
                    If Len(Trim(mSheet.Item(2, iCol).Text)) > 1 Then
                        If (InStr(mSheet.Item(2, iCol).Text, "單位") > 0 OrElse InStr(1, mSheet.Item(2, iCol).Text, "unit") > 0) AndAlso (InStr(mSheet.Item(2, iCol).Text, ":") > 0 OrElse InStr(mSheet.Item(2, iCol).Text, "：") > 0) Then

                        Else
                            iStart = iRow
                        End If
                    End If
                End If

                ' When row 3 stays the header start, row 2 is treated as a subtitle line. Text in
                ' its last column is appended to the column before, and those two cells are merged
                ' and right-aligned unless nmg is set.
                If iStart = 3 Then
                    If Len(mSheet.Item(2, nMgLen).Text) > 0 Then
                        mSheet.Item(2, nMgLen - 1).Text = mSheet.Item(2, nMgLen - 1).Text & mSheet.Item(2, nMgLen).Text
                        mSheet.Item(2, nMgLen).Text = ""
                    End If
                    If nNoMerge = 0 AndAlso nMgLen > 1 Then
                        If Len(mSheet.Item(2, nMgLen).Text) > 0 OrElse Len(mSheet.Item(2, nMgLen - 1).Text) > 0 Then
                            With mSheet.Range(getCellName(nMgLen - 1, 2) & ":" & getCellName(nMgLen, 2))
                                .Merge()
                                .HorizontalAlignment = HorizontalAlignType.Right
                            End With
                        End If
                    End If
                End If

                ' The header band starts as one row; next comes the rightmost non-empty column
                ' among the three rows after it.
                iEnd = iStart

                iRow = iStart + 1
                nMaxCol = 0
                For iRow = iStart + 1 To iStart + 3

                    For iCol = nMgLen To 2 Step -1
                        If Len(Trim(mSheet.Item(iRow, iCol).Text)) > 0 Then
                            If iCol > nMaxCol Then
                                nMaxCol = iCol
                                Exit For
                            End If
                        End If
                    Next iCol

                Next iRow
                ' When those rows reach the last column, each is judged by its rightmost cell. A
                ' number isNumeric2 accepts, or a leading +, -, $, ., ( or *, ends the band. Text
                ' or an empty cell extends iEnd to that row, while a digit-led cell isNumeric2
                ' rejects defers to the cell on its left. With iStart 3, row 4 ending in text and
                ' row 5 ending in -5 give iEnd 4. Otherwise the width shrinks to nMaxCol.
                If nMaxCol >= nMgLen Then
                    For iRow = iStart + 1 To iStart + 3
                        nIsNum = 0
                        For iCol = nMgLen To 2 Step -1
                            Select Case Mid(Trim(mSheet.Item(iRow, iCol).Text), 1, 1)
                                Case "0" To "9ZZZ"
                                    If isNumeric2(mSheet.Item(iRow, iCol).Text) <> 0 Then
                                        nIsNum = 1
                                        Exit For  '數字
                                    End If

                                Case "+", "-", "$", ".", "-", "(", "*" ' 負數
                                    nIsNum = 1
                                    Exit For  '數字

                                Case Else
                                    ' 文字

                                    iEnd = iRow

                                    Exit For

                            End Select

                        Next iCol
                        If nIsNum = 0 Then
                            iEnd = iRow
                        Else
                            Exit For
                        End If
                    Next iRow
                Else
                    nMgLen = nMaxCol
                End If

                If nMgLen < 1 Then
                    nMgLen = 1 '最少1 欄
                End If


                ' Each header row is bolded and wrapped. Unless nmg is set, on every header row
                ' but the last each non-empty cell closes the run since the previous label and
                ' merges it. With labels in columns 2 and 5 of row 3, reaching column 5 merges
                ' columns 2 to 4, and the final run is merged after the loop.
                For iRow = iStart To iEnd
                    nMgStart = 2 '初值設為2
                    nMgEnd = 2   '初值設為2
                    For iCol = 2 To nMgLen
                        If Len(mSheet.Item(iRow, iCol).Text) > 0 Then
                            If nNoMerge = 0 AndAlso nMgEnd > nMgStart Then  ' 未合併  起點<>迄點  未在起始行
                                If iRow < iEnd Then '  可合併
                                    mSheet.Range(getCellName(nMgStart, iRow) & ":" & getCellName(nMgEnd, iRow)).Merge()
                                End If
                            End If
                            nMgStart = iCol
                        End If '資料存在
                        nMgEnd = iCol     '  欄
                        mSheet.Item(iRow, iCol).Style.Font.IsBold = True
                        mSheet.Item(iRow, iCol).Style.WrapText = True
                        iType(iCol) = -1
                    Next iCol


                    If nNoMerge = 0 Then
                        If nMgEnd > nMgStart AndAlso iRow < iEnd Then
                            mSheet.Range(getCellName(nMgStart, iRow) & ":" & getCellName(nMgEnd, iRow)).Merge()
                            ' 未合併  起點<>迄點  未在起始行
                        End If
                    End If
                    mSheet.SetRowHeight(iRow, mSheet.GetRowHeight(iRow) + 8)
                Next iRow

                ' In a multi-row header, leading columns whose second header row is empty are
                ' merged down through the whole band; the first column with text there stops this.
                If iEnd > iStart Then
                    For iCol = 1 To nMgLen
                        If Len(mSheet.Item(iStart + 1, iCol).Text) > 0 Then '資料存在
                            Exit For
                        End If
                        mSheet.Range(getCellName(iCol, iStart) & ":" & getCellName(iCol, iEnd)).Merge()
                    Next iCol
                End If
        End Select

        lWord = lWord & "7:" & Format(iEnd, "") & ">" & Format(nMgFromRow, "")
        ' Data rows after the header are scored to find the last table row. Numeric cells get a
        ' format by decimal count, capped at 6, plus a numeric value. Each cell adds its column
        ' number to nNumSum when number-like: a number, -, --, ..., text with a slash, or text
        ' numeric from its third character. Plain or @-flagged text adds one less.
        For iRow = iEnd + 1 To nMgFromRow
            nNumSum = 0
            For iCol = 2 To nMgLen
                If String.IsNullOrEmpty(mSheet.Item(iRow, iCol).Text) Then
                Else
                    lCommand = mSheet.Item(iRow, iCol).Text

                    If IsNumeric(lCommand) Then
                        iType(0) = getPointLen(lCommand)
                        If iType(0) >= 6 Then iType(0) = 6
                        mSheet.Item(iRow, iCol).NumberFormat = lSetWriteFormat(iType(0))
                        mSheet.Item(iRow, iCol).NumberValue = getDouble(lCommand)
                        nNumSum = nNumSum + iCol
                    Else
                        If nMgCol(iCol) > 0 Then  ' Text @ 強迫格式
                            If Len(lCommand) > 0 Then
                                nNumSum = nNumSum + iCol - 1
                            End If
                        Else
                            Select Case Trim(lCommand)
                                Case "-", "--", "..."
                                    mSheet.Item(iRow, iCol).HorizontalAlignment = HorizontalAlignType.Right
                                    nNumSum = nNumSum + iCol

                                Case Else
                                    If InStr(lCommand, "/") > 0 Then
                                        nNumSum = nNumSum + iCol
                                    ElseIf isNumeric2(Mid(Trim(lCommand) & "  ", 3)) <> 0 Then ' 日期
                                        mSheet.Item(iRow, iCol).HorizontalAlignment = HorizontalAlignType.Right
                                        nNumSum = nNumSum + iCol  ' 數值  標題  符號 不計入

                                    ElseIf Len(lCommand) > 0 Then
                                        nNumSum = nNumSum + iCol - 1    ' 非數值扣回

                                    End If
                            End Select


                        End If
                    End If
                End If
            Next iCol

            ' A row scoring above 2 counts as table content. A note alone in column 2 scores 1 and
            ' is left out, while a number in column 3 scores 3 and makes that row iLast.
            If nNumSum > 2 Then
                iLast = iRow
            End If
        Next iRow
        ' When no row qualifies, the table ends at row 1.
        If iLast = 0 Then
            iLast = 1
        End If

        ' xhf, when given, replaces the detected header start, and xht replaces the header end,
        ' whatever detection found.
        If nFreeze > 0 Then ' 指定表頭
            iStart = nFreeze
            iEnd = nNoTitle
        End If

        lWord = lWord & "8"

        ' xmrg is read in groups of four values, each giving two rows and two columns of one
        ' rectangle to merge and centre. A trailing incomplete group is ignored, so 7 values give
        ' a single merge.
        If Len(xmrg) > 0 Then
            lMrgArr = xmrg.Split(","c)
            For iRow = 0 To lMrgArr.Length - 1 Step 4
                If iRow + 4 <= lMrgArr.Length Then
                    With (mBook.Worksheets(0).Range(getCellName(CInt(Val(lMrgArr(iRow + 1))), CInt(Val(lMrgArr(iRow)))) & ":" & getCellName(CInt(Val(lMrgArr(iRow + 3))), CInt(Val(lMrgArr(iRow + 2))))))
                        .Merge()
                        .HorizontalAlignment = HorizontalAlignType.Center
                    End With
                End If
            Next iRow
        End If

        ' Periodic vertical merges start at mrf, or at the header start when mrf is 0, and merge
        ' every block of mrl rows in each column listed in mcol. With mrf 4, mrl 2 and mcol 3,5,
        ' rows 4-5, 6-7 and so on are merged in columns 3 and 5. An mrl of 1 merges nothing.
        If lMergeCol.Length > 1 AndAlso lMergeLen > 0 Then
            If lMergFromRow = 0 Then lMergFromRow = iStart
            For iRow = lMergFromRow To nMgFromRow Step lMergeLen
                For iCol = 0 To lMergeCol.Length - 1 ' 逐欄
                    nMrgCol = CInt(Val(lMergeCol(iCol)))
                    If nMrgCol > 0 And lMergeLen > 1 Then
                        With (mBook.Worksheets(0).Range(getCellName(nMrgCol, iRow) & ":" & getCellName(nMrgCol, iRow + lMergeLen - 1)))
                            .Merge()
                        End With
                    End If
                Next iCol
            Next iRow
        End If

        ' xhc uses the same four-value groups to shade and centre rectangles in the header colour.
        If Len(xhc) > 0 Then
            lColorArr = xhc.Split(","c)
            For iRow = 0 To lColorArr.Length - 1 Step 4 '
                If iRow + 4 <= lColorArr.Length Then
                    With (mBook.Worksheets(0).Range(getCellName(CInt(Val(lColorArr(iRow + 1))), CInt(Val(lColorArr(iRow)))) & ":" & getCellName(CInt(Val(lColorArr(iRow + 3))), CInt(Val(lColorArr(iRow + 2))))))
                        .Style.Color = Color.FromArgb(247, 246, 226)
                        .HorizontalAlignment = HorizontalAlignType.Center
                    End With
                End If
            Next iRow
        End If

        lWord = lWord & "9 :" & Format(iStart, "") & ":" & getCellColName(nMgLen) & " / " & Format(iEnd, "") & ">" & Format(iLast, "")

        ' Row bounds are clamped to the written rows before ranges are built. lBaseRow holds the
        ' range start and end column without the end row, so appending iEnd gives the header band
        ' and appending iLast gives the whole table.
        If iStart > nMgFromRow Then iStart = nMgFromRow
        If iLast > nMgFromRow Then iLast = nMgFromRow
        If iEnd > nMgFromRow Then iEnd = nMgFromRow

        lBaseRow = "A" & Format(iStart, "") & ":" & getCellColName(nMgLen)

        ' Columns are auto-fitted to the table. Any column left at width 50 or more is reduced to
        ' 20 plus a fifth of that width, so 80 becomes 36, and wrapping is switched on in the
        ' table rows.
        With (mSheet.Range(lBaseRow & Format(iLast, "")))
            .AutoFitColumns()
        End With

        For iCol = 1 To nMgLen - 1
            j = 0
            Select Case mSheet.Columns(iCol).ColumnWidth
                Case Is < 50
                Case Else
                    mBook.Worksheets(0).Columns(iCol).ColumnWidth = 20 + mSheet.Columns(iCol).ColumnWidth / 5
                    For i = iStart To iLast
                        mSheet.Item(i, iCol + 1).Style.WrapText = True
                    Next i
            End Select
        Next iCol

        ' The header band is shaded and centred, the table is top-aligned, and thin black borders
        ' are drawn around and inside it.
        lWord = lWord & "#"
        ' 5-4.設定底色
        mSheet.Range(lBaseRow & Format(iEnd, "")).Style.Color = Color.FromArgb(247, 246, 226)
        lWord = lWord & "!"
        ' 5-5.設定水平置中
        mSheet.Range(lBaseRow & Format(iEnd, "")).HorizontalAlignment = HorizontalAlignType.Center
        mSheet.Range(lBaseRow & Format(iLast, "")).VerticalAlignment = VerticalAlignType.Top

        lWord = lWord & "$"

        ' 5-6.設定外框
        ' 寫框線

        mSheet.Range(lBaseRow & Format(iLast, "")).BorderAround(LineStyleType.Thin, Color.Black)
        mSheet.Range(lBaseRow & Format(iLast, "")).BorderInside(LineStyleType.Thin, Color.Black)

        ' The font and row auto-fit cover all written rows, footnotes included.
        mSheet.Range(lBaseRow & Format(nMgFromRow, "0")).Style.Font.FontName = "微軟正黑體"
        mSheet.Range(lBaseRow & Format(nMgFromRow, "0")).AutoFitRows()
        ' 自動調整列高
        lWord = lWord & "QQ"
        ' Margins are near zero. FitToPagesTall of 0 sets no page limit on height, and rows 1 to
        ' iEnd repeat on each printed page.
        mSheet.PageSetup.TopMargin = 0.1
        mSheet.PageSetup.LeftMargin = 0.1
        mSheet.PageSetup.RightMargin = 0.1
        mSheet.PageSetup.BottomMargin = 0.1

        mSheet.PageSetup.FitToPagesTall = 0 '  不另增頁
        mSheet.PageSetup.PrintTitleRows = "$1:$" & Format(iEnd, "0")

        ' sUnitMode 2 prints landscape Int(nMgLen / 100) + 1 pages wide, so 150 columns give 2.
        ' Otherwise the sheet is centred: under 11 columns it fits one page wide in portrait, and
        ' wider sheets go landscape.
        Select Case sUnitMode
            Case 2
                mSheet.PageSetup.FitToPagesWide = Int(nMgLen / 100) + 1
                mSheet.PageSetup.Orientation = PageOrientationType.Landscape
            Case Else
                mSheet.PageSetup.CenterHorizontally = True
                Select Case nMgLen
                    Case Is < 11
                        mSheet.PageSetup.FitToPagesWide = 1
                        mSheet.PageSetup.Orientation = PageOrientationType.Portrait
                    Case Else
                        mSheet.PageSetup.Orientation = PageOrientationType.Landscape
                End Select
        End Select


        mSheet = Nothing
        lWord = lWord & "B"

        Select Case lOutMode
            Case 1, 5 'excel
                ' The .xlsx test is case-insensitive under Option Compare Text; any other name is
                ' saved in the 97-2003 format.
                If InStr(1, writeExcel, ".xlsx") > 0 Then
                    mBook.SaveToFile(writeExcel, FileFormat.Version2013)
                Else
                    mBook.SaveToFile(writeExcel, FileFormat.Version97to2003)
                End If
            Case 6 'list
                mBook.SaveToFile(writeExcel, FileFormat.CSV)
            Case 7 'xml
                mBook.SaveToFile(writeExcel, FileFormat.XML)
            Case 9 'pdf
                mBook.SaveToFile(writeExcel, FileFormat.PDF)
            ' HTML output has one header row taken from row iEnd, followed by table rows iEnd + 1
            ' to iLast. A header cell is prefixed with the row 2 label and an underscore when iEnd
            ' is past row 2 and both cells have text.
            Case 11, 12 'email
                Dim sa As New StringBuilder
                sa.AppendLine("<!DOCTYPE html><html lang=""zh-Hant""><meta http-equiv=""Content-Type"" content=""text/html charset=utf-8"">")
                sa.AppendLine("<style>")
                sa.AppendLine("td {text-align: right }")
                sa.AppendLine("th {background-color: azure }")
                sa.AppendLine("</style>")
                Dim szSheet As Worksheet = mBook.Worksheets(0)
                sa.AppendLine("<table border=1><tr>")
                For iRow = iEnd To iEnd
                    For iCol = 1 To szSheet.LastColumn
                        If iRow > 2 AndAlso Len(szSheet.Item(2, iCol).Value) > 0 AndAlso Len(szSheet.Item(iRow, iCol).Value) > 0 Then
                            lCommand2 = szSheet.Item(2, iCol).Value & "_" & szSheet.Item(iRow, iCol).Value
                        ElseIf iRow > 2 Then
                            lCommand2 = szSheet.Item(2, iCol).Value & szSheet.Item(iRow, iCol).Value
                        Else
                            lCommand2 = szSheet.Item(iRow, iCol).Value
                        End If
                        sa.Append("<th>").Append(lCommand2).Append("</th>")
                    Next iCol
                Next iRow
                sa.AppendLine("</tr>")
                For iRow = iEnd + 1 To iLast
                    sa.AppendLine("<tr>")
                    For iCol = 1 To szSheet.LastColumn
                        j = 0
                        lCommand2 = szSheet.Item(iRow, iCol).Value

                        ' Number-like cells and placeholder marks go into td cells, everything
                        ' else into th. Mode 11 shows the cell's displayed number text; mode 12
                        ' uses the raw value and shortens - to . and -- to ..
                        If isNumeric2(szSheet.Item(iRow, iCol).Value) <> 0 Then
                            j = 1
                        Else
                            Select Case lCommand2
                                Case "-", "--", "...", "**", "***", "*", "u", "r", "f"
                                    j = 1
                            End Select
                        End If
                        If j > 0 Then
                            Select Case lOutMode
                                Case 11  ' email 用全顯示
                                    lCommand2 = szSheet.Item(iRow, iCol).NumberText

                                Case 12
                                    lCommand2 = szSheet.Item(iRow, iCol).Value
                                    Select Case Trim(lCommand2)
                                        Case "-"
                                            lCommand2 = "."
                                        Case "--"
                                            lCommand2 = ".."
                                        Case "..."
                                            lCommand2 = "..."

                                    End Select
                            End Select
                            sa.AppendLine("<td>").Append(lCommand2).Append("</td>")
                        Else
                            sa.AppendLine("<th>").Append(szSheet.Item(iRow, iCol).Value).Append("</th>")
                        End If
                    Next iCol
                    sa.AppendLine("</tr>")
                Next iRow
                sa.AppendLine("</table>")
                ' Rows after the table, such as notes, follow it as plain lines separated by <br>.
                For iRow = iLast + 1 To szSheet.LastRow
                    sa.AppendLine("<br>")
                    For iCol = 1 To szSheet.LastColumn
                        sa.Append(szSheet.Item(iRow, iCol).Value)
                    Next iCol
                Next iRow

                szSheet = Nothing
                sa.AppendLine("</html>")
                ' The 單位： label text is removed before the page is written as UTF text to the
                ' returned path.
                lCommand2 = getReplace(sa.ToString, "單位：", "")
                comIO.writeFileTextUTF(writeExcel, lCommand2)
        End Select
        ' Exit Function keeps normal completion out of the handler.
        Exit Function
chkErr:
        ' Only the first error is logged, with the lWord stage trail, the current row and column,
        ' and the start of the input. Resume Next then carries on with the statement after the
        ' failing one, so the export continues.
        If nErr = 0 Then
            Call sysStdMsg("E00", "writeExcel Err @:" & lWord & ">" & Format(iRow, "") & "/" & Format(iCol, "") & ">" & Err.Description & "  data:" & Mid(lOutHtml, 1, 100))
            nErr = nErr + 1
        End If
        Resume Next
    End Function


End Class
