' Pastes tab- and carriage-return-delimited text into a worksheet of the shared Spire.Xls workbook
' apExcel2: each text line becomes a sheet row and each tab-separated field becomes a cell.
' pastDataSP decides for each column whether values are stored as numbers or as text. It also
' applies inline markers for bold, colours, number formats and row-relative formulas, then can
' draw periodic borders and auto-fit the rows. Class-level state drives it: excelPlusRow counts
' calls that wrote nothing, and defXlsAttr, xlsSpireMk, gPgmPreMk and the gXlsBorder and
' gXlsAutoFit settings steer formatting. Option Compare Text makes InStr, string comparisons and
' Select Case matches here case-insensitive.
Option Compare Text

Imports garvavan.com.common

Imports Spire.Xls
Imports Spire.Pdf

Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns 1 only after a delimited block has been written; a single plain value, or a call
    ''' that writes nothing, returns 0. lRow is ByRef, so the caller's row moves on after a block.
    ''' </summary>
    Function pastDataSP(ByVal lKind As Integer, ByVal lSheetNm As String, ByRef lCol As Integer, ByRef lRow As Integer, ByRef lCol2 As Integer, ByRef lRow2 As Integer, ByRef lData As String) As Integer
        'lKind:1ｵｰﾌﾟﾝ 2:ｸﾛｰｽﾞ 3:ﾃﾞｰﾀ送り
        pastDataSP = 0
        ' gXlsAve holds one flag per column, where 1 means the column's values are stored as
        ' numbers; gXlsAve2 is how many columns have been classified.
        Dim gXlsAve() As Integer, gXlsAve2 As Integer
        Dim defHyouRow As Single = 5 * sysPrint.DotUnit
        Dim lDatas(), lData2(), l As String
        Dim gXlsDefWid As Single
        Dim i, j, k, lResult, lPastColMax As Integer
        ' With Resume Next below, any failing statement is skipped and the paste carries on with
        ' the next one.
        On Error GoTo ErrEnd
        ' A zero row or column means the first one, and each end bound is kept no smaller than its
        ' start.
        If lRow = 0 Then lRow = 1
        If lCol = 0 Then lCol = 1
        If lRow2 < lRow Then lRow2 = lRow
        If lCol2 < lCol Then lCol2 = lCol
        If Len(lSheetNm) = 0 Then lSheetNm = apExcel2.Worksheets(0).Name
        ' -1 means write now. Kind 1 or less reopens the link first. Kind 3 with data no longer
        ' than sStrWriteBuffer sets 0, so it only counts a pending row.
        lResult = -1
        Select Case lKind
            Case Is <= 1
                closeLink(99)
                open(3, getRandom(1), "")
            Case 3
                lResult = 0
                If Len(lData) > sStrWriteBuffer Then
                    lResult = -1
                End If
        End Select
        If lResult <> 0 AndAlso Len(lData) > 0 Then
            Dim oXW As Worksheet
            oXW = apExcel2.Worksheets(lSheetNm)
            ' insertRowF runs for the sheet before any cell is touched.
            insertRowF(lSheetNm)
            ' A value with no Tab or Cr goes as text into one cell, with no marker handling and no
            ' row advance.
            If InStr(lData, ControlChars.Tab) = 0 AndAlso InStr(lData, ControlChars.Cr) = 0 Then
                oXW(lRow, lCol).Text = lData
            Else
                ' A trailing CrLf and up to two trailing Cr are stripped, so Split yields no empty
                ' trailing rows; for example, "a<Tab>b<CrLf>" becomes one row.
                If Len(lData) >= 2 Then
                    If Mid(lData, Len(lData) - 1, 2) = ControlChars.CrLf Then
                        lData = Mid(lData, 1, Len(lData) - 2)
                    End If
                End If
                If Mid(lData, Len(lData), 1) = ControlChars.Cr Then
                    lData = Mid(lData, 1, Len(lData) - 1)
                End If
                If Mid(lData, Len(lData), 1) = ControlChars.Cr Then
                    lData = Mid(lData, 1, Len(lData) - 1)
                End If
                lDatas = lData.Split(ControlChars.Cr)
                For i = 0 To lDatas.Length - 1
                    ' Stray Lf characters are dropped and "$cr$" becomes an in-cell line break
                    ' before the fields are split on Tab.
                    lData2 = getReplace(getReplace(lDatas(i), ControlChars.Lf, ""), "$cr$", ControlChars.Lf).Split(ControlChars.Tab)
                    If i = 0 Then
                        ' defXlsAttr is not local, so forcing it to 0 for rows wider than 50
                        ' fields also affects later calls.
                        If lData2.Length > 50 Then
                            defXlsAttr = 0
                        End If
                        ' Two spare slots let later rows up to two fields wider still index the
                        ' array.
                        ReDim gXlsAve(lData2.Length + 1)
                        gXlsAve2 = lData2.Length
                        For j = 0 To lData2.Length - 1
                            ' The column is flagged if the target cell already has a numeric
                            ' format. When xlsSpireMk > 1, it is also flagged if the value is
                            ' numeric once spaces and commas are removed, e.g. " 1,234" becomes
                            ' "1234".
                            If defXlsAttr = 0 Then
                                If isNumericFmt(oXW(lRow + i, lCol + j).NumberFormat) Then
                                    gXlsAve(j) = 1
                                Else
                                    If xlsSpireMk > 1 Then
                                        If IsNumeric(Replace(Replace(lData2(j), " ", ""), ",", "")) Then
                                            gXlsAve(j) = 1
                                        End If
                                    End If

                                End If
                            Else
                                ' For header rows 1 to 3, a field is numeric only if it contains a
                                ' comma or starts with a space, so "1,200" is flagged but "1200"
                                ' is not.
                                If lRow <= 3 _
                                 AndAlso i = 0 Then
                                    l = getReplace(lData2(j), "$B$", "")
                                    l = getReplace(l, "$BA$", "")
                                    getXlsBackColor(l)
                                    If (IsNumeric(l)) Then
                                        If InStr(l, ",") > 0 _
                                          OrElse Mid(l, 1, 1) = " " Then
                                            gXlsAve(j) = 1
                                        End If
                                    End If
                                Else
                                    ' At row 4 the flag follows the cell's right alignment, and
                                    ' the column width is set from the measured text width. That
                                    ' width is raised to defHyouRow if smaller and converted to
                                    ' column units through DotUnit.
                                    If lRow = 4 Then
                                        If oXW(lRow, lCol + j).Style.HorizontalAlignment = HorizontalAlignType.Right Then
                                            gXlsAve(j) = 1
                                        End If

                                        gXlsDefWid = comPrinter.getTextWidth(lData2(j), oXW(lRow, lCol + j).Style.Font.FontName, oXW(lRow, lCol + j).Style.Font.Size, 0) + 6 '6ﾄﾞｯﾄのｾﾙの余白を設定
                                        If gXlsDefWid < defHyouRow Then
                                            gXlsDefWid = defHyouRow
                                        End If
                                        oXW.SetColumnWidth(lCol + j, gXlsDefWid / sysPrint.DotUnit)
                                    Else
                                        ' Pastes starting below row 4 copy the flag from the
                                        ' alignment of the cell in the row above.
                                        If oXW(lRow - 1, lCol + j).Style.HorizontalAlignment = HorizontalAlignType.Right Then
                                            gXlsAve(j) = 1
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    ElseIf lData2.Length > gXlsAve.Length Then
                        ' Columns beyond those already classified are judged only by their cell
                        ' number format.
                        ReDim Preserve gXlsAve(lData2.Length + 1)
                        For j = gXlsAve2 To lData2.Length - 1
                            If isNumericFmt(oXW(lRow + i, lCol + j).NumberFormat) Then
                                gXlsAve(j) = 1
                            End If
                        Next
                        gXlsAve2 = lData2.Length
                    End If
                    'データ送り
                    For j = 0 To lData2.Length - 1
                        If InStr(lData2(j), "$B") > 0 Then  '太字ボード
                            If InStr(lData2(j), "$BA$") > 0 Then  '太字ボード
                                ' $BA$ bolds this cell and every later field in the same row.
                                For lPastColMax = j To lData2.Length - 1
                                    lData2(j) = getReplace(lData2(j), "$BA$", "")
                                    oXW(lRow + i, lCol + lPastColMax).Style.Font.IsBold = True
                                Next
                            ElseIf InStr(lData2(j), "$B$") > 0 Then  '太字ボード
                                oXW(lRow + i, lCol + j).Style.Font.IsBold = True
                                lData2(j) = getReplace(lData2(j), "$B$", "")
                            End If
                            ' The whole field, marker included, is handed to the colour helpers.
                            If InStr(lData2(j), "$BC") > 0 Then  '背景色処理
                                oXW(lRow + i, lCol + j).Style.Color = getXlsBackColor(lData2(j))
                            End If
                            If InStr(lData2(j), "$BF") > 0 Then  '前景色処理
                                oXW(lRow + i, lCol + j).Style.Font.Color = getXlsForeColor(lData2(j))
                            End If
                            If InStr(lData2(j), "$BRED$") > 0 Then  '#9c0006の処理
                                lData2(j) = getReplace(lData2(j), "$BRED$", "")
                                oXW(lRow + i, lCol + j).Style.Font.Color = Color.Red
                            End If
                        End If

                        ' Text after "$F" becomes the cell format and the text before it the
                        ' value, e.g. "1234$F#,##0" stores 1234 with format #,##0, and the column
                        ' is flagged numeric.
                        If InStr(lData2(j), "$F") > 0 Then  '書式変更
                            oXW(lRow + i, lCol + j).NumberFormat = Mid(lData2(j), InStr(lData2(j), "$F") + 2)
                            lData2(j) = Mid(lData2(j), 1, InStr(lData2(j), "$F") - 1)
                            gXlsAve(j) = 1
                        End If
                        ' lResult2 = 1 means the field is written as a number instead of text.
                        Dim lResult2 As Integer = 0
                        If gXlsAve(j) = 1 Then  '数値として項目属性ONの場合の処理
                            If IsNumeric(lData2(j)) Then lResult2 = 1
                            If defXlsAttr > 0 Then
                                oXW(lRow + i, lCol + j).Style.HorizontalAlignment = HorizontalAlignType.Right
                            End If
                        Else
                            ' An empty field trims to " ", which also matches the Case list, so it
                            ' can flag the column for later rows.
                            If xlsSpireMk > 1 OrElse oXW(lRow + i, lCol + j).Style.HorizontalAlignment = HorizontalAlignType.Right Then
                                If isNumericFmt(oXW(lRow + i, lCol + j).NumberFormat) Then
                                    Select Case Mid(Trim(lData2(j)) & " ", 1, 1)
                                        Case "0" To "9", " ", "+", "-", "(", ")", ",", "$"
                                            gXlsAve(j) = 1
                                            lResult2 = 1
                                    End Select
                                End If
                            End If
                            ' As a fallback, "0", "0.5", "1,000" and "123" become numbers, while
                            ' "0123" stays text so its leading zero survives.
                            If lResult2 = 0 Then
                                If IsNumeric(lData2(j)) Then
                                    If lData2(j) = "0" OrElse
                                        InStr(lData2(j), ",") > 0 OrElse
                                        InStr(lData2(j), ".") > 0 OrElse
                                        Mid(lData2(j), 1, 1) <> "0" Then
                                        lResult2 = 1
                                    End If
                                End If
                            End If
                        End If
                        Select Case Mid(lData2(j), 1, 1)
                            Case "="
                                ' r0 becomes the current sheet row, and rN or r-N (N from 1 to 9)
                                ' become that row plus or minus N. At row 10, "=Ar-1*Br0" becomes
                                ' "=A9*B10".
                                If Len(lData2(j)) > 1 Then
                                    l = lData2(j)
                                    If InStr(1, l, "r") > 0 Then
                                        l = getReplace(l, "r0", Format(lRow + i, "0"))
                                        If InStr(1, l, "r") > 0 Then
                                            For k = 1 To 9
                                                l = getReplace(l, "r" & Format(k, ""), Format(lRow + i + k, "0"))
                                                l = getReplace(l, "r-" & Format(k, ""), Format(lRow + i - k, "0"))
                                            Next
                                        End If
                                    End If
                                    ' Upper-casing makes lower-case column letters valid
                                    ' references.
                                    oXW(lRow + i, lCol + j).Formula = UCase(l)

                                End If

                            Case Else
                                If Len(lData2(j)) > 0 Then
                                    ' A leading marker character in front of a number is kept as a
                                    ' quoted literal in the number format. For example, "f12"
                                    ' stores 12 with the cell's existing format prefixed by "f".
                                    If lResult2 = 0 AndAlso gPgmPreMk > 0 AndAlso IsNumeric(Mid(lData2(j), 2)) Then
                                        Select Case Mid(lData2(j), 1, 1)
                                            Case "ⓕ", "ⓟ", "ⓡ", "r", "f", "P"
                                                oXW(lRow + i, lCol + j).NumberFormat = """" & Mid(lData2(j), 1, 1) & """" & oXW(lRow + i, lCol + j).NumberFormat
                                                lData2(j) = Mid(lData2(j), 2)
                                                lResult2 = 1
                                        End Select
                                    End If
                                    If lResult2 > 0 Then
                                        oXW(lRow + i, lCol + j).NumberValue = CDbl(lData2(j))
                                    Else
                                        oXW(lRow + i, lCol + j).Text = lData2(j)
                                    End If

                                Else
                                    ' An empty field clears only cells whose current text contains
                                    ' "#", leaving other existing content in place.
                                    If InStr(oXW(lRow + i, lCol + j).Text, "#") > 0 Then
                                        oXW(lRow + i, lCol + j).Text = ""
                                    End If
                                End If
                        End Select
                    Next
                    If gXlsBorderLine > 0 Then
                        ' Borders fall on every gXlsBorderLine-th row counted from gXlsBorderRow;
                        ' with 5 and 3 that is rows 7, 10 and 13.
                        If ((lRow + i - gXlsBorderRow + 1) Mod gXlsBorderLine = 0) Then
                            setBorder(1, lSheetNm, Format(gXlsBorderColF), Format(gXlsBorderColT), Format(lRow + i), Format(lRow + i))
                        End If
                    End If
                Next
                If (gXlsAutoFit <> 0) Then
                    Err.Clear()
                    ' Row heights are fitted over columns 1 to 50 for every pasted row; Err.Clear
                    ' keeps an earlier skipped error from lingering.
                    oXW.Range(getCellName(1, lRow) & ":" & getCellName(50, lRow + lDatas.Length - 1)).AutoFitRows()
                End If
                ' The row advances by one plus the rows counted by excelPlusRow, which is then
                ' reset for the next paste.
                lRow += excelPlusRow + 1
                excelPlusRow = 0
                pastDataSP = 1
            End If
            oXW = Nothing
        Else
            ' Calls that write nothing add one pending row here, which the next block paste adds
            ' to lRow.
            excelPlusRow += 1
        End If
        Exit Function
ErrEnd:
        Resume Next
    End Function
End Class
