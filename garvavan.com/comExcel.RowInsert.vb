' Inserts copies of worksheet rows and sets their heights, through either Excel interop (apExcel)
' or Spire.Xls (apExcel2), with xlsSpireMk choosing the path. insertRowXls copies a row at once
' for some lType values. For the others it only records a pending batch in the shared fields
' xlsInsRow and xlsInsCnt, which insertRowF later inserts in one step and then clears. The height
' methods can insert rows, then size them from the first row's current height. Most methods run
' under On Error Resume Next, so failed steps are skipped silently.
Option Compare Text
Imports Spire.Xls
Imports Spire.Xls.Core

Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When gDisableInsertRow is positive, nothing happens, not even the batch counting.
    ''' </summary>
    Public Sub insertRowXls(lType As Integer, lSheetName As String, lOrgRow As Integer)
        On Error Resume Next

        If gDisableInsertRow > 0 Then
            Exit Sub
        End If

        ' The sheet is unprotected with an empty password before any edit.
        If apExcel.Sheets(lSheetName).ProtectContents Then
            apExcel.Sheets(lSheetName).Unprotect("")
        End If

        With apExcel.Sheets(lSheetName)
            Select Case lType
                ' lType 1 or less, or 11 and up, copies row lOrgRow and inserts the copy right
                ' below it. Values 2 to 10, such as 5, fall to Case Else.
                Case Is <= 1, Is >= 11
                    .Rows(Format(lOrgRow)).Select()
                    .Application.Selection.Copy()
                    .Rows(Format(lOrgRow + 1)).Select()
                    .Application.Selection.Insert(Shift:=-4121)
                    .Application.CutCopyMode = False
                Case Else
                    ' Only the first pending call sets the base row, and later calls just add to
                    ' the count. Three calls for row 7 give xlsInsRow 7 and xlsInsCnt 3, and the
                    ' lOrgRow of the later calls is ignored.
                    If xlsInsRow = 0 Then
                        xlsInsRow = lOrgRow
                        xlsInsCnt = 0
                    End If
                    xlsInsCnt += 1
            End Select
            'ValueâVÉuÇÃèÍçáÅA# Ç« ! ÇÕï€ëÂÇµÇ»Ç¢ÇÊÇ§Ç…ïœä∑ÇµÇƒÇ®Ç≠
            If lType > 10 Then
                ' "!" is swapped to "#" in the original row, then "#" back to "!" in the copy just
                ' below.
                .Rows(lOrgRow).Select()
                .Application.Selection.Replace(What:="!", Replacement:="#")
                .Rows(lOrgRow + 1).Select()
                .Application.Selection.Replace(What:="#", Replacement:="!")
            End If
        End With
    End Sub

    Public Sub insertRowF(lSheetNm As String)
        ' With no pending batch this does nothing. Both fields are reset after either path, so the
        ' next batch starts clean.
        If xlsInsRow > 0 AndAlso xlsInsCnt > 0 Then
            If xlsSpireMk > 0 Then
                insertRowFSp(lSheetNm)
            Else
                insertRowFXls(lSheetNm)
            End If

            xlsInsRow = 0
            xlsInsCnt = 0
        End If
    End Sub

    Public Sub insertRowFSp(lSheetNm As String)
        On Error Resume Next

        Err.Clear()
        With apExcel2.Worksheets(lSheetNm)
            ' The pending rows go below the base row: base 7 with count 3 gives new rows 8 to 10,
            ' formatted by FormatDefault.
            .InsertRow(xlsInsRow + 1, xlsInsCnt, InsertOptionsType.FormatDefault)
        End With
    End Sub

    Public Sub insertRowFXls(lSheetNm As String)
        On Error Resume Next
        Err.Clear()
        apExcel.Sheets(lSheetNm).Select()
        ' An error from this selection sends control to the name search below instead of the copy.
        apExcel.Sheets(lSheetNm).Rows(Format(xlsInsRow)).Select()
        If Err.Number = 0 Then
            With apExcel.Sheets(lSheetNm)
                .Application.Selection.Copy()
                ' For base 7 and count 3 the range text is "8:10".
                .Rows(Format(xlsInsRow + 1) & ":" &
                    Format(xlsInsRow + xlsInsCnt)).Select()
                .Application.Selection.Insert(Shift:=-4121)
                .Application.CutCopyMode = False
            End With
        Else            '2025/05/14
            ' The sheet is searched by name, and Option Compare Text makes the match ignore case.
            ' If no name matches, wIx2 stays 1 and the first sheet is used.
            Dim wIx, wIx2 As Integer
            wIx2 = 1                'not found error
            For wIx = 1 To apExcel.Sheets.Count
                If lSheetNm = apExcel.Sheets(wIx).name Then     '2021/12/02
                    wIx2 = wIx
                    Exit For
                End If
            Next
            With apExcel.Sheets(wIx2)      '2025/05/14
                .Select()
                .Rows(Format(xlsInsRow)).Select()
                .Application.Selection.Copy()
                .Rows(Format(xlsInsRow + 1) & ":" &
                    Format(xlsInsRow + xlsInsCnt)).Select()
                .Application.Selection.Insert(Shift:=-4121)
                .Application.CutCopyMode = False
            End With

        End If

    End Sub

    ''' <summary>
    ''' Sends the call to the Spire or interop version by xlsSpireMk. Rows lOrgRowF to lOrgRowT end
    ''' up covering the original row and its copies.
    ''' </summary>
    Public Sub insertRowHeightRange(lType As Integer, lSheetName As String, lOrgRowF As Integer, lOrgRowT As Integer, lRowHeight As Single)
        If xlsSpireMk > 0 Then
            insertRowHeightRangeSp(lType, lSheetName, lOrgRowF, lOrgRowT, lRowHeight)
        Else
            insertRowHeightRangeXls(lType, lSheetName, lOrgRowF, lOrgRowT, lRowHeight)
        End If

    End Sub

    Public Sub insertRowHeightRangeSp(lType As Integer, lSheetName As String, lOrgRowF As Integer, lOrgRowT As Integer, lRowHeight As Single)
        On Error Resume Next
        With apExcel2.Worksheets(lSheetName)
            If lType < 99 Then
                ' The XINSMK setting picks where the new rows go and how they take their format.
                xlsInsRowMk = common.getCmdAssignInt("XINSMK")
                Dim wCnt As Integer
                ' From 5 to 8, wCnt is 3 new rows. Equal bounds give 0.
                wCnt = lOrgRowT - lOrgRowF
                If xlsInsRowMk = 0 Then
                    ' With XINSMK at 0, rows are inserted after lOrgRowF with default format.
                    ' Otherwise they are inserted at lOrgRowF with FormatAsAfter.
                    .InsertRow(lOrgRowF + 1, wCnt, InsertOptionsType.FormatDefault)
                Else
                    .InsertRow(lOrgRowF, wCnt, InsertOptionsType.FormatAsAfter)
                End If
            End If

            If lRowHeight > 0 Then
                Dim wHeight As Single
                wHeight = lRowHeight
                ' Up to lType 199, lRowHeight is a height raised to at least 60% of the first row.
                ' A request of 10 for a row of 20 becomes 12.
                If lType <= 199 Then
                    If wHeight < .GetRowHeight(lOrgRowF) * 0.6 Then
                        wHeight = .GetRowHeight(lOrgRowF) * 0.6
                    End If
                Else
                    ' Above 199, lRowHeight acts as a factor. With a row of 20 and a factor of 2:
                    ' 20*0.05 + 20*0.95*2 = 1 + 38 = 39.
                    wHeight = .GetRowHeight(lOrgRowF) * 0.05 + .GetRowHeight(lOrgRowF) * 0.95 * lRowHeight
                End If

                Dim wi As Integer
                ' Every row in the range gets the same height.
                For wi = lOrgRowF To lOrgRowT
                    .SetRowHeight(wi, wHeight)
                Next

            End If
        End With
    End Sub

    Public Sub insertRowHeightRangeXls(lType As Integer, lSheetName As String, lOrgRowF As Integer, lOrgRowT As Integer, lRowHeight As Single)
        On Error Resume Next
        If lType < 99 Then
            xlsInsRowMk = common.getCmdAssignInt("XINSMK")
            If apExcel.Sheets(lSheetName).ProtectContents Then
                apExcel.Sheets(lSheetName).Unprotect("")
            End If
            With apExcel.Sheets(lSheetName)
                Dim wCnt As Integer
                wCnt = lOrgRowT - lOrgRowF
                ' Screen updates, events and calculation are held off during the insert, then
                ' turned back on right after it.
                .ScreenUpdating = False
                .EnableEvents = False
                .Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual
                ' This inserts wCnt rows. Rows 5 to 8 give new rows 6:8.
                If wCnt > 0 Then
                    ' Here the string is built by joining numbers, so rows 5 to 8 give "6:8".
                    .Rows(lOrgRowF + 1 & ":" & lOrgRowF + wCnt).Insert()
                    Dim selection As Microsoft.Office.Interop.Excel.Range = .Rows(lOrgRowF)
                    Dim insertedRange As Microsoft.Office.Interop.Excel.Range = .Range(.Rows(lOrgRowF + 1), .Rows(lOrgRowF + wCnt))

                    selection.Copy()
                    insertedRange.PasteSpecial(Microsoft.Office.Interop.Excel.XlPasteType.xlPasteAll, Microsoft.Office.Interop.Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone, , )
                End If
                .ScreenUpdating = True
                .EnableEvents = True
                .Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic
                ' With XINSMK set and more than one new row, row lOrgRowF is pasted again over
                ' rows lOrgRowF+1 to lOrgRowT.
                If xlsInsRowMk > 0 AndAlso wCnt > 1 Then
                    .Rows(Format(lOrgRowF)).Select()
                    .Application.Selection.Copy()
                    .Rows(Format(lOrgRowF + 1) & ":" &
                        Format(lOrgRowT)).Select()
                    .Paste()
                End If
                .Application.CutCopyMode = False
            End With
        End If

        If lRowHeight > 0 Then
            With apExcel.Sheets(lSheetName)
                If lType <= 199 Then
                    ' This uses the same 60% lower bound as the Spire path, here applied to the
                    ' whole row range.
                    If lRowHeight < .Rows(lOrgRowF).RowHeight * 0.6 Then
                        lRowHeight = .Rows(lOrgRowF).RowHeight * 0.6
                    End If
                    .Rows(Format(lOrgRowF) & ":" &
                                Format(lOrgRowT)).RowHeight = lRowHeight
                Else
                    Err.Clear()
                    .Rows(Format(lOrgRowF) & ":" &
                            Format(lOrgRowT)).RowHeight =
                           .Rows(Format(lOrgRowF)).RowHeight * 0.05 +
                           .Rows(Format(lOrgRowF)).RowHeight * 0.95 * lRowHeight
                    ' If setting the scaled height fails, only row lOrgRowF is set, to 400.
                    If Err.Number <> 0 Then
                        .Rows(Format(lOrgRowF)).RowHeight = 400
                    End If
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Works on a single row, sending the call to the Spire or interop version by xlsSpireMk.
    ''' </summary>
    Public Sub insertRowHeight(lType As Integer, lSheetName As String, lOrgRow As Integer, lRowHeight As Single)
        If xlsSpireMk > 0 Then
            insertRowHeightSp(lType, lSheetName, lOrgRow, lRowHeight)
        Else
            insertRowHeightXls(lType, lSheetName, lOrgRow, lRowHeight)
        End If
    End Sub

    Public Sub insertRowHeightSp(lType As Integer, lSheetName As String, lOrgRow As Integer, lRowHeight As Single)
        On Error Resume Next
        If lType < 99 Then
            ' Rows are inserted only when lType is below 99. The height step below runs for any
            ' lType.
            insertRowSP(lType, lSheetName, lOrgRow)

        End If

        With apExcel2.Worksheets(lSheetName)
            If lRowHeight > 0 Then
                Dim wHeight As Single
                wHeight = lRowHeight
                If lType > 199 Then
                    '2025/05/09
                    wHeight = .GetRowHeight(lOrgRow) * 0.05 + .GetRowHeight(lOrgRow) * 0.95 * lRowHeight
                End If

                ' Unlike the range version, the 60% lower bound applies even after scaling. The
                ' result is then capped at 400, and only lOrgRow is resized.
                If wHeight < .GetRowHeight(lOrgRow) * 0.6 Then
                    wHeight = .GetRowHeight(lOrgRow) * 0.6
                End If
                If wHeight > 400 Then
                    wHeight = 400
                End If
                .SetRowHeight(lOrgRow, wHeight)
            End If
        End With

    End Sub

End Class
