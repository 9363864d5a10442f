' Reads, writes and formats worksheet cells for the comExcel form through one of two back ends:
' Excel automation through apExcel, or the Spire.Xls workbook apExcel2. Each call picks the back
' end by whether xlsSpireMk is above zero. getCell, setOrient, setMerge and setCell test that flag
' and pass their arguments unchanged to a Spire or Xls twin. setBaseCellXls uses only apExcel: it
' finds a text mark on a named sheet, falling back to the other sheets, and stores the result in
' shared fields such as xlsMarkList, xlsMarkRow, xlsMarkCol, xlsMarkValue and rtnMarkValue. It
' also keeps running lists of marks listed and marks missed, so its result depends on earlier
' calls. Option Compare Text makes the plain = and <> string tests here case-insensitive.
Option Compare Text

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Spire.Xls
Imports Spire.Xls.Core

Partial Public Class comExcel
    Inherits Form

    '声明excel中间变量

    Public Function setBaseCellXls(ByVal lType As Integer, ByRef lSheetName As String, ByRef lCol As Integer, ByRef lRow As Integer, ByVal lXlsMark As String) As Integer
        'lType=0查找lXlsMark，
        'lType=1找含有data的第一列，第一行,从最后一行找
        'lType=8,判断是否在当前sheet中有标题，并给标题赋行，列的值
        On Error Resume Next
        ' rtnX is never reassigned, so every lType except 8 returns -1 once the sheet checks pass.
        Dim rtnX As Integer = -1
        Dim iStr As Integer = 0

        If apExcel.Sheets.Item(lSheetName) Is Nothing Then
            Return 0
        End If
        If apExcel.ActiveSheet Is Nothing Then
            Return 0
        End If
        Dim apSheet As Object = apExcel.Sheets.Item(lSheetName)
        Dim lTmpRange As Object

        ' A row or column of zero or less becomes the first row or column of the sheet's Cells
        ' range, which is 1, so a failed Find leaves A1 as the spot that gets tested below.
        If lRow <= 0 Then

            lRow = apSheet.Cells.Row
        End If
        If lCol <= 0 Then

            lCol = apSheet.Cells.Column
        End If

        ' A cache hit, meaning the same mark as the last hit stored below, reuses the stored row,
        ' column and value whatever lSheetName is. It neither searches nor writes the sheet, and
        ' it leaves excelCurMark as it was.
        If xlsMarkList = lXlsMark Then
            lRow = xlsMarkRow
            lCol = xlsMarkCol
            rtnMarkValue = xlsMarkValue
            iStr = 1
        Else
            excelCurMark = ""
            excelPlusRow = 0
            apSheet.range("a1").select()
            ' Find returns Nothing when the mark is absent, and lRow and lCol then keep the values
            ' they already had.
            lTmpRange = apSheet.Cells.Find(lXlsMark)
            If Not IsNothing(lTmpRange) Then
                lRow = lTmpRange.row
                lCol = lTmpRange.Column
            End If
            If lRow >= 1 And lCol >= 1 Then

                Dim iPos As Integer
                iPos = 1
                Dim iData As String
                Dim lReplace As String
                ' A position is accepted only if that cell really contains the mark. For example,
                ' if Find fails and lRow = lCol = 1, an A1 holding "Total" does not match "#X", so
                ' the mark counts as not found here.
                If InStr(iPos, apSheet.cells(lRow, lCol).value, lXlsMark, CompareMethod.Text) > 0 Then
                    iStr = 1
                    xlsMarkList = lXlsMark
                    xlsMarkRow = lRow
                    xlsMarkCol = lCol
                    iData = apSheet.cells(lRow, lCol).value
                    lReplace = ""
                    ' getReplace gets the cell text and the mark, and its result becomes the
                    ' stored mark value; the cell is then set to iData as it stands after that
                    ' call.
                    xlsMarkValue = getReplace(iData, lXlsMark, lReplace)
                    apSheet.cells(lRow, lCol).value = iData

                    rtnMarkValue = xlsMarkValue
                End If

            End If
            If iStr = 0 Then
                ' excelMarkListN lists marks already missed on every sheet, separated by "|". The
                ' test matches whole entries, so "#A" is still searched once "#AB|" is listed.
                If InStr(1, "|" + excelMarkListN, "|" + lXlsMark + "|", CompareMethod.Text) = 0 Then
                    Dim x As Integer
                    ' Other sheets are scanned in index order, and the scan stops at the first one
                    ' whose cell still contains the mark after the write-back.
                    For x = 1 To apExcel.Sheets.Count
                        Dim apSheet1 As Object = apExcel.Sheets.Item(x)


                        If apSheet1.name <> lSheetName Then
                            apSheet1.range("a1").select()
                            lTmpRange = apSheet1.Cells.Find(lXlsMark)
                            If Not IsNothing(lTmpRange) Then
                                lRow = lTmpRange.row
                                lCol = lTmpRange.Column
                                Dim iData, cValue, lReplace As String
                                iData = lTmpRange.value
                                lReplace = ""
                                ' Row, column and value are set before the check below. If the
                                ' written-back cell lost the mark and no later sheet matches, the
                                ' caller gets this sheet's position and value, lSheetName stays
                                ' unchanged and the mark is listed as missed. This branch never
                                ' updates xlsMarkList, so a repeat call searches again.
                                cValue = getReplace(iData, lXlsMark, lReplace)
                                lTmpRange.Value = iData
                                xlsMarkValue = cValue
                                rtnMarkValue = xlsMarkValue
                                If InStr(1, lTmpRange.value, lXlsMark, CompareMethod.Text) > 0 Then
                                    iStr = 1
                                    ' lSheetName is ByRef, so the caller learns which sheet held
                                    ' the mark.
                                    lSheetName = apExcel.Sheets.Item(x).name

                                    Exit For
                                End If
                            End If
                        End If
                        apSheet1 = Nothing
                    Next
                    If iStr = 0 Then
                        ' Later calls with this mark skip the other-sheet scan, though the named
                        ' sheet is still searched first.
                        excelMarkListN = excelMarkListN + lXlsMark + "|"

                    End If
                End If
            End If
            If InStr(lXlsMark, "#", CompareMethod.Text) > 0 Then
                ' This is a substring test, unlike the whole-entry test above, so "#A" is not
                ' added once "#AB|" is present.
                If InStr(1, excelMarkList, lXlsMark, CompareMethod.Text) = 0 Then
                    excelMarkList = excelMarkList + lXlsMark + "|"
                End If
                excelCurMark = lXlsMark
            End If
        End If
        ' lType 8 returns -1 if the mark was found and 0 if not, before the column-A scan and the
        ' defaulting below.
        If lType = 8 Then
            If iStr > 0 Then
                Return -1
            Else
                Return 0
            End If
        End If
        apSheet = Nothing
        If lType = 1 Then
            ' Rows 10 down to 1 of column A are walked. A blank or "data" cell that is not merged
            ' becomes the candidate, and "data" ends the walk. For example, with A1="Title",
            ' A3="data" and the rest blank, the candidate falls from 10 to 4 and the walk ends at
            ' 3. With no "data" cell, it ends at row 2 when A1's text is reached.
            If lCol <= 0 And lRow <= 0 Then
                With apExcel.Sheets.Item(lSheetName)
                    Dim x As Integer = 10
                    Do While x >= 1
                        If Len(Trim(.Cells(x, 1).value)) <> 0 Then
                            If InStr(1, .Cells(x, 1).value, "data", CompareMethod.Text) <= 0 Then
                                GoTo NextX
                            End If
                        End If
                        If Not .Cells(x, 1).MergeCells Then
                            lRow = x
                            lCol = 1
                            If InStr(1, .cells(x, 1).value, "data", CompareMethod.Text) > 0 Then
                                Exit Do
                            End If
                        End If
                        GoTo NextStep
NextX:
                        ' Text without "data" ends the walk only once a candidate row exists;
                        ' above the first candidate it is simply skipped.
                        If Len(Trim(.Cells(x, 1).value)) > 0 And lRow > 0 Then
                            Exit Do
                        End If
NextStep:
                        x = x - 1
                    Loop
                End With
            End If
        End If
        ' Whatever path was taken, the caller never gets a coordinate below 1.
        If lCol <= 0 Then lCol = 1
        If lRow <= 0 Then lRow = 1
        Return rtnX
    End Function

    Public Function getCell(lSheetName As Integer, lCol As Integer, lRow As Integer) As String
        ' The number is passed on as its text, so the sheet is looked up under that string with
        ' lKind 0.
        Return getCell(0, CStr(lSheetName), lCol, lRow)
    End Function

    Public Function getCell(lKind As Integer, lSheetName As String, lCol As Integer, lRow As Integer) As String
        If xlsSpireMk > 0 Then
            Return getCellSP(lKind, lSheetName, lCol, lRow)
        Else
            Return getCellXls(lKind, lSheetName, lCol, lRow)
        End If
    End Function
    Public Function getCellSP(lKind As Integer, lSheetName As String, lCol As Integer, lRow As Integer) As String
        On Error Resume Next
        Dim wsh As Spire.Xls.Worksheet
        wsh = apExcel2.Worksheets.Item(lSheetName)
        With wsh
            ' A numeric cell is converted with Format using an empty format string; any other cell
            ' yields its NumberText.
            If .Range(lRow, lCol).IsAllNumber Then
                getCellSP = Format(.Range(lRow, lCol).NumberValue, "")
            Else
                getCellSP = .Range(lRow, lCol).NumberText
            End If
            ' lKind 1 reads the cell and then clears it; getCellXls does the same.
            If lKind = 1 Then
                .Range(lRow, lCol).Text = ""
            End If
            Return getCellSP
        End With
    End Function

    Public Function getCellXls(lKind As Integer, lSheetName As String, lCol As Integer, lRow As Integer) As String
        Try

            With apExcel.Sheets.Item(lSheetName)
                getCellXls = .Cells(lRow, lCol).value
                If lKind = 1 Then
                    apExcel.Sheets.Item(lSheetName).Cells(lRow, lCol).value = ""
                End If
            End With
        Catch ex As Exception

            ' Any exception, such as an unknown sheet name, yields an empty string instead of
            ' propagating.
            Return ""
        End Try

    End Function

    Public Sub setOrient(lSheetName As String, lOrient As Integer)
        On Error Resume Next
        If xlsSpireMk > 0 Then
            ' The same integer is handed to either back end as it stands, and On Error Resume Next
            ' ignores a failed assignment.
            apExcel2.Worksheets.Item(lSheetName).PageSetup.Orientation = lOrient
            Return
        End If
        apExcel.Sheets.Item(lSheetName).PageSetup.Orientation = lOrient
    End Sub


    Public Sub setMerge(ByVal lType As Integer, ByVal lSheetName As String, ByVal lColF As Integer, ByVal lColt As Integer, ByVal lRowF As Integer, ByVal lRowT As Integer, ByVal lCenter As Integer)
        If xlsSpireMk > 0 Then
            setMergeSp(lType, lSheetName, lColF, lColt, lRowF, lRowT, lCenter)
            Return
        End If
        setMergeXls(lType, lSheetName, lColF, lColt, lRowF, lRowT, lCenter)

    End Sub

    Public Sub setMergeSp(ByVal lType As Integer, ByVal lSheetName As String, ByVal lColF As Integer, ByVal lColt As Integer, ByVal lRowF As Integer, ByVal lRowT As Integer, ByVal lCenter As Integer)
        With apExcel2.Worksheets.Item(lSheetName)

            Dim rngMerge As CellRange

            ' The merge range is written as "first:last" from getCellName for the two corner
            ' cells.
            rngMerge = .Range(getCellName(lColF, lRowF) & ":" & getCellName(lColt, lRowT))
            rngMerge.Merge()
            ' lCenter values other than 1, 2 and 3 leave the horizontal alignment as it was.
            Select Case lCenter
                Case 1
                    rngMerge.HorizontalAlignment = HorizontalAlignType.Center
                Case 2
                    rngMerge.HorizontalAlignment = HorizontalAlignType.Right
                Case 3
                    rngMerge.HorizontalAlignment = HorizontalAlignType.Left
            End Select

            rngMerge = Nothing
        End With
    End Sub

    Public Sub setMergeXls(ByVal lType As Integer, ByVal lSheetName As String, ByVal lColF As Integer, ByVal lColt As Integer, ByVal lRowF As Integer, ByVal lRowT As Integer, ByVal lCenter As Integer)

        Dim wsh As Object
        wsh = apExcel.Sheets.Item(lSheetName).Range(getCellName(lColF, lRowF) & ":" & getCellName(lColt, lRowT))
        With wsh
            .MergeCells = True
            ' ShrinkToFit is set on every call here, but not on the Spire path.
            .ShrinkToFit = True
            ' Every nonzero lCenter, 2 and 3 included, gets the same alignment value here.
            If lCenter <> 0 Then
                .HorizontalAlignment = -4108
            End If
        End With
        wsh = Nothing
    End Sub

    Public Sub setCell(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer, ByVal lRow As Integer, ByVal lText As String, ByVal lFormat As String)
        ' Shorter overloads fill the missing link, font and colour arguments with "" or 0 and go
        ' through the full overload.
        setCell(lType, lSheetName, lCol, lRow, "", lText, lFormat, "", 0, 0, 0, 0, 0, 0)
    End Sub
    Public Sub setCell(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer, ByVal lRow As Integer, ByVal lText As String, ByVal lFormat As String, ByVal lFontName As String, ByVal lFontSize As Single, ByVal lFontBold As Integer, ByVal lFontItalic As Integer, ByVal lFontUnderLine As Integer, ByVal lColor As Long)
        setCell(lType, lSheetName, lCol, lRow, "", lText, lFormat, lFontName, lFontSize, lFontBold, lFontItalic, lFontUnderLine, lColor, 0)
    End Sub
    Public Sub setCell(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer, ByVal lRow As Integer, ByVal lLink As String, ByVal lText As String, ByVal lFormat As String, ByVal lFontName As String, ByVal lFontSize As Single, ByVal lFontBold As Integer, ByVal lFontItalic As Integer, ByVal lFontUnderLine As Integer, ByVal lColor As Long)
        setCell(lType, lSheetName, lCol, lRow, lLink, lText, lFormat, lFontName, lFontSize, lFontBold, lFontItalic, lFontUnderLine, lColor, 0)
    End Sub
    Public Sub setCell(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer, ByVal lRow As Integer, ByVal lLink As String, ByVal lText As String, ByVal lFormat As String, ByVal lFontName As String, ByVal lFontSize As Single, ByVal lFontBold As Integer, ByVal lFontItalic As Integer, ByVal lFontUnderLine As Integer, ByVal lColor As Long, ByVal lBColor As Integer)
        ' Only this overload chooses between back ends, so every setCell call reaches setCellSp or
        ' setCellXls from here.
        If xlsSpireMk > 0 Then
            setCellSp(lType, lSheetName, lCol, lRow, lLink, lText, lFormat, lFontName, lFontSize, lFontBold, lFontItalic, lFontUnderLine, lColor, lBColor)
            Return
        End If
        setCellXls(lType, lSheetName, lCol, lRow, lLink, lText, lFormat, lFontName, lFontSize, lFontBold, lFontItalic, lFontUnderLine, lColor, lBColor)
    End Sub

End Class
