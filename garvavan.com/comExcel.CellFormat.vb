' Sets cell formatting, cell comments, autofilters and row insertion on a worksheet. Each public
' call goes to an Excel interop path through apExcel, or to a Spire.Xls path through apExcel2 when
' xlsSpireMk is above zero. A format string is judged by its content. One without "&", "@" or "/"
' is applied as a number format, and one starting with "&" or "@" makes the range text. The flag
' gXlsNumShift suppresses the next number format and is reset to zero by the call that consumes
' it. In mode 2 the attribute calls only record a style key and a per-cell mark in gXlsRange and
' leave the sheet untouched. Option Compare Text makes every string comparison here
' case-insensitive.
Option Compare Text

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic
Imports System
Imports Spire.Pdf
Imports System.Text
Imports Spire.Xls
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class comExcel

    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Formats a range given as an address string. Size, bold, italic and both colours are written
    ''' only when nonzero, so zero means "leave as it is" and this routine can never switch bold or
    ''' italic off.
    ''' </summary>
    Public Sub setCellAttrXls(ByVal lType As Integer, ByVal lSheetName As String, ByVal lRange As String, ByVal lFormat As String, ByVal lFontName As String, ByVal lFontSize As Single, ByVal lFontBold As Integer, ByVal lFontItalic As Integer, ByVal lFontUnderLine As Integer, ByVal lColor As Integer, ByVal lBColor As Integer)
        On Error Resume Next

        With apExcel.Sheets(lSheetName).Range(lRange)
            ' A format containing "/" anywhere, or "&" or "@" after the first character, matches
            ' neither branch and leaves the number format alone. For example "yyyy/mm/dd" changes
            ' nothing, while "@x" makes the range text.
            If Len(lFormat) > 0 And _
                InStr(lFormat, "&") = 0 And _
                InStr(lFormat, "@") = 0 And _
                InStr(lFormat, "/") = 0 Then
                ' A nonzero gXlsNumShift skips exactly one number format, and the next line clears
                ' it whether or not the format was skipped.
                If gXlsNumShift = 0 Then
                    .NumberFormat = lFormat
                End If
                gXlsNumShift = 0
            ElseIf Mid(lFormat, 1, 1) = "&" Or Mid(lFormat, 1, 1) = "@" Then
                .NumberFormatLocal = "@"
            End If
            If Len(lFontName) > 0 Then
                .Font.Name = lFontName
                ' In unit mode 22 the requested font is set first and then replaced by Times New
                ' Roman.
                Select Case sUnitMode
                    Case 22
                        If .Font.Name <> "Times New Roman" Then
                            .Font.Name = "Times New Roman"
                        End If
                End Select
            End If
            If lFontSize > 0 Then
                .Font.Size = lFontSize
            End If
            If lFontBold <> 0 Then
                .Font.Bold = lFontBold
            End If

            If lFontItalic <> 0 Then
                .Font.Italic = lFontItalic
            End If
            ' sysPrint.getColor turns the colour code into a System.Drawing colour, and ToOle
            ' converts that into the integer the interop Color property takes.
            If lColor <> 0 Then .Font.Color = System.Drawing.ColorTranslator.ToOle(sysPrint.getColor(lColor))
            If lBColor <> 0 Then .Interior.Color = System.Drawing.ColorTranslator.ToOle(sysPrint.getColor(lBColor))
        End With
    End Sub


    Public Function setCellAttr(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer, ByVal lCol2 As Integer, ByVal lRow As Integer, ByVal lRow2 As Integer, ByVal lFormat As String, ByVal lFontName As String, ByVal lFontSize As Single, ByVal lFontBold As Integer, ByVal lFontItalic As Integer, ByVal lFontUnderLine As Integer, ByVal lColor As Integer) As Integer
        ' Passes a background colour of 0, which every path treats as "keep the current
        ' background".
        Return setCellAttr(lType, lSheetName, lCol, lCol2, lRow, lRow2, lFormat, lFontName, lFontSize, lFontBold, lFontItalic, lFontUnderLine, lColor, 0)
    End Function

    Public Function setCellAttr(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer, ByVal lCol2 As Integer, ByVal lRow As Integer, ByVal lRow2 As Integer, ByVal lFormat As String, ByVal lFontName As String, ByVal lFontSize As Single, ByVal lFontBold As Integer, ByVal lFontItalic As Integer, ByVal lFontUnderLine As Integer, ByVal lColor As Integer, ByVal lBColor As Integer) As Integer

        ' Both paths return 1 for modes 0 to 3. Any other lType falls through their Select and
        ' returns 0.
        If xlsSpireMk > 0 Then
            Return setCellAttrSp(lType, lSheetName, lCol, lCol2, lRow, lRow2, lFormat, lFontName, lFontSize, lFontBold, lFontItalic, lFontUnderLine, lColor, lBColor)
        End If
        Return setCellAttrXls(lType, lSheetName, lCol, lCol2, lRow, lRow2, lFormat, lFontName, lFontSize, lFontBold, lFontItalic, lFontUnderLine, lColor, lBColor)

    End Function

    Public Function setCellAttrSp(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer, ByVal lCol2 As Integer, ByVal lRow As Integer, ByVal lRow2 As Integer, ByVal lFormat As String, ByVal lFontName As String, ByVal lFontSize As Single, ByVal lFontBold As Integer, ByVal lFontItalic As Integer, ByVal lFontUnderLine As Integer, ByVal lColor As Integer, ByVal lBColor As Integer) As Integer
        On Error Resume Next
        Dim rangStr As String
        Dim k As Integer
        Dim aRange As CellRange
        Dim sFind As Integer

        Select Case lType
            Case 0, 1

                If lRow <= 0 Then
                    ' A row of zero or less means whole columns limited to rows 1 to 100, and
                    ' lRow2 is ignored. Otherwise the range runs from (lCol, lRow) to (lCol2,
                    ' lRow2).
                    rangStr = getCellColName(lCol) & "1:" & getCellColName(lCol2) & Format(100, "")
                Else
                    rangStr = getCellName(lCol, lRow) & ":" & getCellName(lCol2, lRow2)

                End If
                aRange = apExcel2.Worksheets(lSheetName).Range(rangStr)

                If Len(lFormat) > 0 And _
                InStr(lFormat, "&") = 0 And _
                InStr(lFormat, "@") = 0 And _
                InStr(lFormat, "/") = 0 Then
                    If gXlsNumShift = 0 Then
                        aRange.NumberFormat = lFormat
                    End If
                    gXlsNumShift = 0
                    ' Right alignment is applied only together with a number format, so text and
                    ' unformatted ranges keep their alignment.
                    aRange.Style.HorizontalAlignment = HorizontalAlignType.Right
                ElseIf Mid(lFormat, 1, 1) = "&" Or Mid(lFormat, 1, 1) = "@" Then
                    aRange.NumberFormat = "@"
                End If

                If Len(lFontName) > 0 Then
                    aRange.Style.Font.FontName = lFontName
                    Select Case sUnitMode
                        Case 22
                            If aRange.Style.Font.FontName <> "Times New Roman" Then
                                aRange.Style.Font.FontName = "Times New Roman"
                            End If
                    End Select
                End If
                If lFontSize > 0 Then
                    aRange.Style.Font.Size = lFontSize
                End If
                If lFontBold <> 0 Then
                    ' The integer flag converts to Boolean, so any nonzero value sets bold on.
                    aRange.Style.Font.IsBold = lFontBold
                End If

                If lFontItalic <> 0 Then
                    aRange.Style.Font.IsItalic = lFontItalic
                End If
                If lColor <> 0 Then
                    aRange.Style.Font.Color = sysPrint.getColor(lColor)
                End If
                If lBColor <> 0 Then
                    aRange.Style.Color = sysPrint.getColor(lBColor)
                End If

                Return 1

            Case 2
                ' The builder is shared and cleared on each call, so the key must be copied to a
                ' string before the next call reuses it.
                If gXlsBuf Is Nothing Then gXlsBuf = New System.Text.StringBuilder()
                gXlsBuf.Clear()
                ' Values are concatenated, so format "0", font "Arial", size 10, bold 1, italic 0,
                ' colour 3 and background 0 give the key "0Arial1010_3_0".
                gXlsBuf.Append(lFormat).Append(lFontName).Append(lFontSize).Append(lFontBold).Append(lFontItalic).Append("_").Append(lColor).Append("_").Append(lBColor)
                Dim s As String = gXlsBuf.ToString()
                ' Linear search in which the first entry whose key matches takes the cell. Only
                ' (lCol, lRow) is marked; lCol2 and lRow2 play no part in this mode.
                For k = 0 To gXlsRangeCnt - 1
                    With gXlsRange(k)
                        If .list = s Then
                            .mark(lCol, lRow) = 1
                            sFind = 1
                            Exit For
                        End If
                    End With
                Next k
                If sFind = 0 Then
                    ' Grows the array in steps of ten. At a count of 0 the upper bound becomes 10,
                    ' and at a count of 10 it becomes 20, so a free slot always exists at
                    ' gXlsRangeCnt.
                    If gXlsRangeCnt Mod 10 = 0 Then
                        ReDim Preserve gXlsRange(gXlsRangeCnt + 10)
                    End If
                    gXlsRange(gXlsRangeCnt) = New xlsCellType()
                    With gXlsRange(gXlsRangeCnt)
                        .list = s
                        .format = lFormat
                        .fontname = lFontName
                        .fontSize = lFontSize
                        .fontBold = lFontBold
                        .fontItalic = lFontItalic
                        .fontUnderline = lFontUnderLine
                        .fontColor = lColor
                        .backColor = lBColor
                        ' Each entry holds a full gXlsColMax by gXlsRowMax grid. A cell outside
                        ' that grid raises an error that On Error Resume Next passes over, so the
                        ' entry is still added but that cell stays unmarked.
                        ReDim .mark(gXlsColMax, gXlsRowMax)
                        .mark(lCol, lRow) = 1
                    End With
                    gXlsRangeCnt += 1
                End If
                Return 1


            ' Mode 3 reports success without touching the sheet or the recorded styles.
            Case 3
                Return 1
        End Select


    End Function

    ''' <summary>
    ''' The interop counterpart of setCellAttrSp, with the same modes and range rules. Here size,
    ''' bold and italic are compared with the range's current values and written whenever they
    ''' differ, so passing 0 does switch bold or italic off.
    ''' </summary>
    Public Function setCellAttrXls(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer, ByVal lCol2 As Integer, ByVal lRow As Integer, ByVal lRow2 As Integer, ByVal lFormat As String, ByVal lFontName As String, ByVal lFontSize As Single, ByVal lFontBold As Integer, ByVal lFontItalic As Integer, ByVal lFontUnderLine As Integer, ByVal lColor As Integer, ByVal lBColor As Integer) As Integer
        On Error Resume Next
        Dim rangStr As String
        Dim k As Integer
        Dim sFind As Integer

        Select Case lType
            Case 0, 1
                If lRow <= 0 Then
                    rangStr = getCellColName(lCol) & "1:" & getCellColName(lCol2) & Format(100, "")
                Else
                    rangStr = getCellName(lCol, lRow) & ":" & getCellName(lCol2, lRow2)

                End If
                With apExcel.Sheets(lSheetName).Range(rangStr)
                    If Len(lFormat) > 0 And _
                    InStr(lFormat, "&") = 0 And _
                    InStr(lFormat, "@") = 0 And _
                    InStr(lFormat, "/") = 0 Then
                        If gXlsNumShift = 0 Then
                            .NumberFormat = lFormat
                        End If
                        gXlsNumShift = 0
                        .HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlRight
                    ElseIf Mid(lFormat, 1, 1) = "&" Or Mid(lFormat, 1, 1) = "@" Then
                        .NumberFormatLocal = "@"
                    End If
                    If Len(lFontName) > 0 Then
                        .font.name = lFontName
                        Select Case sUnitMode
                            Case 22
                                If .Font.Name <> "Times New Roman" Then
                                    .Font.Name = "Times New Roman"
                                End If
                        End Select
                    End If
                    ' With On Error Resume Next in force, a value Excel rejects is skipped and the
                    ' remaining attributes are still applied.
                    If .Font.Size <> lFontSize Then
                        .Font.Size = lFontSize
                    End If
                    ' Example: if the range is currently bold and lFontBold is 0, the values
                    ' differ and bold is set off.
                    If .Font.Bold <> lFontBold Then
                        .Font.Bold = lFontBold
                    End If
                    If .font.italic <> lFontItalic Then
                        .Font.Italic = lFontItalic
                    End If
                    If lColor <> 0 Then
                        .Font.Color = System.Drawing.ColorTranslator.ToOle(sysPrint.getColor(lColor))
                    End If
                    If lBColor <> 0 Then
                        .Interior.Color = System.Drawing.ColorTranslator.ToOle(sysPrint.getColor(lBColor))
                    End If

                End With
                Return 1

            Case 2
                If gXlsBuf Is Nothing Then gXlsBuf = New System.Text.StringBuilder()
                gXlsBuf.Clear()
                ' This key holds underline and both colours, separated by "_".
                gXlsBuf.Append(lFormat).Append(lFontName).Append(lFontSize).Append(lFontBold).Append(lFontItalic).Append(lFontUnderLine).Append("_").Append(lColor).Append("_").Append(lBColor)
                Dim s As String = gXlsBuf.ToString()
                ' Matches keys in the same way as the Spire path, and the key here also includes
                ' underline, so two styles that differ only in underline get separate entries.
                For k = 0 To gXlsRangeCnt - 1
                    With gXlsRange(k)
                        If .list = s Then
                            .mark(lCol, lRow) = 1
                            sFind = 1
                            Exit For
                        End If
                    End With
                Next k
                If sFind = 0 Then
                    If gXlsRangeCnt Mod 10 = 0 Then
                        ReDim Preserve gXlsRange(gXlsRangeCnt + 10)
                    End If
                    gXlsRange(gXlsRangeCnt) = New xlsCellType()
                    With gXlsRange(gXlsRangeCnt)
                        .list = s
                        .format = lFormat
                        .fontname = lFontName
                        .fontSize = lFontSize
                        .fontBold = lFontBold
                        .fontItalic = lFontItalic
                        .fontUnderline = lFontUnderLine
                        .fontColor = lColor
                        .backColor = lBColor
                        ReDim .mark(gXlsColMax, gXlsRowMax)
                        .mark(lCol, lRow) = 1
                    End With
                    gXlsRangeCnt += 1
                End If
                Return 1


            Case 3
                Return 1
        End Select


    End Function

    Public Sub setCellReMark(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer, ByVal lRow As Integer, ByVal lReMark As String)
        ' Uses the same dispatch rule as setCellAttr.
        If xlsSpireMk > 0 Then
            setCellReMarkSp(lType, lSheetName, lCol, lRow, lReMark)
            Return
        End If
        setCellReMarkXls(lType, lSheetName, lCol, lRow, lReMark)

    End Sub
    Public Sub setCellReMarkSp(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer, ByVal lRow As Integer, ByVal lReMark As String)

    End Sub

    Public Sub setCellReMarkXls(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer, ByVal lRow As Integer, ByVal lReMark As String)
        ' An empty remark returns before any sheet or cell is touched.
        If Len(lReMark) = 0 Then Exit Sub

        On Error Resume Next
        ' add
        With apExcel.Sheets(lSheetName).Cells(lRow, lCol)
            ' The comment is added hidden, so Excel shows only its indicator until the cell is
            ' hovered.
            .AddComment()
            .Comment.Visible = False
            .Comment.Text(Text:=lReMark)
        End With
    End Sub

    Public Sub rowFilter(ByVal lType As Integer, ByVal lSheetName As String, ByVal lRow As Integer)
        If xlsSpireMk > 0 Then
            rowFilterSp(lType, lSheetName, lRow)
            Return
        End If
        rowFilterXls(lType, lSheetName, lRow)

    End Sub
    Public Sub rowFilterSp(ByVal lType As Integer, ByVal lSheetName As String, ByVal lRow As Integer)

    End Sub
    Public Sub rowFilterXls(ByVal lType As Integer, ByVal lSheetName As String, ByVal lRow As Integer)
        ' Works through the selection: the row is selected and AutoFilter is then toggled on it.
        ' Format turns row 3 into "3" for Rows. No error handler is set here, so failures reach
        ' the caller.
        apExcel.Sheets(lSheetName).Rows(Format(lRow, "")).Select()
        apExcel.Selection.AutoFilter()

    End Sub

    Public Sub insertRow(ByVal lType As Integer, ByVal lSheetName As String, ByVal lOrgRow As Integer)
        If xlsSpireMk > 0 Then
            insertRowSP(lType, lSheetName, lOrgRow)
            Return
        End If
        insertRowXls(lType, lSheetName, lOrgRow)

    End Sub
    Public Sub insertRowSP(ByVal lType As Integer, ByVal lSheetName As String, ByVal lOrgRow As Integer)

        Dim sCol As Integer
        On Error Resume Next
        ' A positive gDisableInsertRow turns every insertion request into a no-op.
        If gDisableInsertRow > 0 Then
            Exit Sub
        End If
        With apExcel2.Worksheets(lSheetName)

            Select Case lType
                ' An lType of 1 or less, or above 10, inserts rows right after lOrgRow at once.
                ' Values from 2 to 10 only defer the request.
                Case Is <= 1, Is > 10
                    Dim aRowCnt As Integer = 1
                    Select Case lType
                        ' Above 100, the last digit is the number of rows: 103 inserts 3 rows,
                        ' while 100 inserts 1 because it is not above 100.
                        Case Is > 100
                            aRowCnt = lType Mod 10
                    End Select
                    .InsertRow(lOrgRow + 1, aRowCnt, CType(0, InsertOptionsType)) '插入一行且格式与上一行相同，上一行为固定行

                Case Else
                    ' Deferred mode inserts nothing. It keeps the first row requested in xlsInsRow
                    ' and counts requests in xlsInsCnt until xlsInsRow is set back to 0 elsewhere.
                    If xlsInsRow = 0 Then
                        xlsInsRow = lOrgRow
                        xlsInsCnt = 0
                    End If
                    xlsInsCnt += 1
            End Select
            ' From 11 to 99, the single row just inserted is filled from lOrgRow as a template.
            If lType > 10 And lType < 100 Then  '带格式插入(进行模式设置)
                Dim sMax As Integer
                ' The last digit gives the column count in tens: 12 covers 20 columns, 20 falls
                ' back to 30, and 19 covers 200.
                sMax = (lType Mod 10) * 10
                If sMax = 0 Then
                    sMax = 30
                End If
                If sMax = 90 Then
                    sMax = 200
                End If
                For sCol = 1 To sMax
                    ' The order matters. The source cell is rewritten first, and the new row's
                    ' value is then derived from that rewritten content with the two characters
                    ' reversed.
                    .Item(lOrgRow, sCol).Value = getReplace(.Item(lOrgRow, sCol).Value, "!", "#")
                    .Item(lOrgRow + 1, sCol).Value = getReplace(.Item(lOrgRow, sCol).Value, "#", "!")
                    ' Numeric text left in the source cell is stored back as a number, so it is
                    ' not kept as a string.
                    If IsNumeric(.Item(lOrgRow, sCol).Value) Then
                        .Item(lOrgRow, sCol).NumberValue = CDbl(.Item(lOrgRow, sCol).Value)
                    End If
                Next sCol
            End If

        End With

    End Sub
End Class
