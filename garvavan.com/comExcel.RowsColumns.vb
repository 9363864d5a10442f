' Row, column, freeze-pane, placeholder-replacement, row-deletion and print operations for the
' form's open workbook. Each is a public dispatcher that checks xlsSpireMk: when it is above zero
' the call goes to an SP/Sp variant working on the Spire.Xls workbook apExcel2, otherwise to an
' Xls variant that drives Excel through the late-bound apExcel object. Most variants run under On
' Error Resume Next, so a failing step is skipped and the remaining steps still run. Deleting a
' row resets the shared fields xlsInsRow and xlsInsCnt, and print sets gXlsprintMk before
' dispatching.
Option Compare Text

Imports System.Math
Imports System.Data
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports Excel = Microsoft.Office.Interop.Excel
Imports Spire.Xls
Imports Spire.Pdf
Imports Spire.Pdf.Graphics
Imports System.Drawing.Printing
Imports Spire.Pdf.Exporting.XPS.Schema
Imports Spire.Xls.Core.Spreadsheet
Imports Spire.Xls.Core
Imports Spire.Xls.Core.Spreadsheet.Collections
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices

Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Interop-only, with no dispatcher. A type below 99 first calls insertRowXls for the same row.
    ''' The height step runs only for a positive lRowHeight, and lType decides whether lRowHeight is
    ''' a height in points or a scale factor.
    ''' </summary>
    Public Sub insertRowHeightXls(ByVal lType As Integer, ByVal lSheetName As String, ByVal lOrgRow As Integer, ByVal lRowHeight As Single)
        On Error Resume Next
        If lType < 99 Then
            insertRowXls(lType, lSheetName, lOrgRow)
        End If
        If lRowHeight > 0 Then
            Dim lHeight As Single
            Dim xlSheet As Object = apExcel.Sheets(lSheetName)
            ' For types up to 199 the value is an absolute height, but it is not allowed below 60%
            ' of the row's current height. For example, a current height of 20 with a request of
            ' 10 gives 12.
            If lType <= 199 Then
                If lRowHeight < xlSheet.Rows(lOrgRow).RowHeight * 0.6 Then
                    lRowHeight = xlSheet.Rows(lOrgRow).RowHeight * 0.6
                End If
                xlSheet.Rows(Format(lOrgRow, "")).RowHeight = lRowHeight
            Else
                ' From type 200 up, lRowHeight is a factor. Error state is cleared first so the
                ' check below only sees failures from this step. For example, a current height of
                ' 20 with factor 2 gives 20*0.05 + 20*0.95*2 = 39, and the result is capped at
                ' 400.
                Err.Clear()
                lHeight = xlSheet.Rows(Format(lOrgRow, "")).RowHeight * 0.05 + xlSheet.Rows(Format(lOrgRow, "")).RowHeight * 0.95 * lRowHeight
                If lHeight > 400 Then
                    lHeight = 400
                End If
                xlSheet.Rows(Format(lOrgRow, "")).RowHeight = lHeight
                ' If reading or assigning the scaled height raised an error, the row falls back to
                ' the 400 cap.
                If Err.Number <> 0 Then
                    xlSheet.Rows(Format(lOrgRow, "")).RowHeight = 400
                End If
            End If
            xlSheet = Nothing
        End If
    End Sub

    Public Sub insertMultiRow(ByVal lType As Integer, ByVal lSheetName As String, ByVal lOrgRow As Integer, ByVal lMultiRow As Integer)
        If xlsSpireMk > 0 Then
            insertMultiRowSp(lType, lSheetName, lOrgRow, lMultiRow)
            Exit Sub
        End If
        insertMultiRowXls(lType, lSheetName, lOrgRow, lMultiRow)
    End Sub

    Public Sub insertMultiRowSp(ByVal lType As Integer, ByVal lSheetName As String, ByVal lOrgRow As Integer, ByVal lMultiRow As Integer)
        ' Spire inserts lMultiRow rows beginning just below lOrgRow with default formatting. No
        ' content is copied and lType is ignored.
        apExcel2.Worksheets(lSheetName).InsertRow(lOrgRow + 1, lMultiRow, InsertOptionsType.FormatDefault)
    End Sub

    Public Sub insertMultiRowXls(ByVal lType As Integer, ByVal lSheetName As String, ByVal lOrgRow As Integer, ByVal lMultiRow As Integer)
        On Error Resume Next
        ' Copies the block lOrgRow..lEndRow and inserts the copy directly below it. For example,
        ' lOrgRow 5 and lMultiRow 3 copy rows 5:7 into new rows 8:10. CutCopyMode is reset
        ' afterwards to end the copy state.
        Dim lEndRow As Integer = lOrgRow + lMultiRow - 1
        Dim xlSheet As Object = apExcel.Sheets(lSheetName)
        xlSheet.Rows(Format(lOrgRow, "") & ":" & Format(lEndRow, "")).Select()
        xlSheet.Application.Selection.Copy()
        xlSheet.Rows(Format(lEndRow + 1, "") & ":" & Format(lEndRow + lMultiRow, "")).Select()
        xlSheet.Application.Selection.Insert(Shift:=-4121)
        xlSheet.Application.CutCopyMode = False
        ' For types above 10, each original row and its copy are paired (5 with 8, 6 with 9, and
        ' so on). In the original, "!" becomes "#". In the copy, any "#" becomes "!", so only the
        ' new rows keep "!" markers.
        If lType > 10 Then
            Dim i As Integer
            For i = 1 To lMultiRow
                xlSheet.Rows(lOrgRow + i - 1).Select()
                xlSheet.Application.Selection.Replace(What:="!", Replacement:="#")
                xlSheet.Rows(lOrgRow + lMultiRow + i - 1).Select()
                xlSheet.Application.Selection.Replace(What:="#", Replacement:="!")
            Next
        End If
        xlSheet = Nothing
    End Sub

    Public Sub insertMultiRowHeight(ByVal lType As Integer, ByVal lSheetName As String, ByVal lOrgRow As Integer, ByVal lMultiRow As Integer, ByVal lRowHeight As Single)
        If xlsSpireMk > 0 Then
            insertMultiRowHeightSP(lType, lSheetName, lOrgRow, lMultiRow, lRowHeight)
            Exit Sub
        End If
        insertMultiRowHeightXls(lType, lSheetName, lOrgRow, lMultiRow, lRowHeight)
    End Sub

    Public Sub insertMultiRowHeightSP(ByVal lType As Integer, ByVal lSheetName As String, ByVal lOrgRow As Integer, ByVal lMultiRow As Integer, ByVal lRowHeight As Single)
        On Error Resume Next
        ' Goes back through the insertMultiRow dispatcher rather than calling the Spire variant
        ' directly, so the insert follows the current xlsSpireMk.
        insertMultiRow(lType, lSheetName, lOrgRow, lMultiRow)
        Dim xlSheet As Worksheet = apExcel2.Worksheets(lSheetName)
        Dim i As Integer
        ' Heights are applied to rows lOrgRow through lOrgRow+lMultiRow-1, one row at a time. For
        ' example, lOrgRow 5 and lMultiRow 3 set rows 5, 6 and 7. A height of zero or less skips
        ' this step.
        Dim lStartRow As Integer = lOrgRow - 1
        If lRowHeight > 0 Then
            For i = 1 To lMultiRow
                xlSheet.SetRowHeight(lStartRow + i, lRowHeight)
            Next
        End If
        xlSheet = Nothing
    End Sub

    Public Sub insertMultiRowHeightXls(ByVal lType As Integer, ByVal lSheetName As String, ByVal lOrgRow As Integer, ByVal lMultiRow As Integer, ByVal lRowHeight As Single)
        On Error Resume Next
        insertMultiRow(lType, lSheetName, lOrgRow, lMultiRow)
        If lRowHeight > 0 Then
            Dim lStartRow As Integer = lOrgRow - 1
            Dim xlSheet As Object = apExcel.Sheets(lSheetName)
            ' Sets the same range as the Spire variant, rows lOrgRow to lOrgRow+lMultiRow-1, in a
            ' single Rows assignment.
            xlSheet.Rows(Format(lStartRow + 1, "") & ":" & Format(lStartRow + lMultiRow, "")).RowHeight = lRowHeight
            xlSheet = Nothing
        End If
    End Sub

    Public Sub setRowHeight(ByVal lType As Integer, ByVal lSheetName As String, ByVal lOrgRow As Integer, ByVal lRowHeight As Single)
        If xlsSpireMk > 0 Then
            setRowHeightSP(lType, lSheetName, lOrgRow, lRowHeight)
            Exit Sub
        End If
        setRowHeightXls(lType, lSheetName, lOrgRow, lRowHeight)
    End Sub

    Public Sub setRowHeightSP(ByVal lType As Integer, ByVal lSheetName As String, ByVal lOrgRow As Integer, ByVal lRowHeight As Single)
        On Error Resume Next
        Dim xlSheet As Worksheet = apExcel2.Worksheets(lSheetName)
        ' A type of 1 or less always sets the height, with no positivity check. Higher types only
        ' ever grow the row, leaving it alone when it is already at least lRowHeight.
        Select Case lType
            Case Is <= 1
                xlSheet.SetRowHeight(lOrgRow, lRowHeight)
            Case Else
                If xlSheet.GetRowHeight(lOrgRow) < lRowHeight Then
                    xlSheet.SetRowHeight(lOrgRow, lRowHeight)
                End If
        End Select
        xlSheet = Nothing
    End Sub

    Public Sub setRowHeightXls(ByVal lType As Integer, ByVal lSheetName As String, ByVal lOrgRow As Integer, ByVal lRowHeight As Single)
        On Error Resume Next
        If lRowHeight > 0 Then
            Dim xlSheet As Object = apExcel.Sheets(lSheetName)
            Dim lHeight As Double = lRowHeight
            ' The interop path ignores lType. It skips heights of zero or less and caps larger
            ' ones at 400.
            If lHeight > 400 Then
                lHeight = 400
            End If
            xlSheet.Rows(Format(lOrgRow, "")).RowHeight = lHeight
            xlSheet = Nothing
        End If
    End Sub

    Public Sub setColumnWidth(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer, ByVal lWidth As Single)
        If xlsSpireMk > 0 Then
            setColumnWidthSP(lType, lSheetName, lCol, lWidth)
            Exit Sub
        End If
        setColumnWidthXls(lType, lSheetName, lCol, lWidth)
    End Sub

    Public Sub setColumnWidthSP(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer, ByVal lWidth As Single)
        apExcel2.Worksheets(lSheetName).SetColumnWidth(lCol, lWidth)
    End Sub

    Public Sub setColumnWidthXls(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer, ByVal lWidth As Single)
        On Error Resume Next
        ' Excel is given the column reference returned by getCellColName for lCol, while Spire
        ' takes the column number directly.
        apExcel.Sheets(lSheetName).columns(getCellColName(lCol)).ColumnWidth = lWidth
    End Sub

    Public Sub setFreezePanes(ByVal lSheetName As String, ByVal lRow As Integer, ByVal lCol As Integer)
        If xlsSpireMk > 0 Then
            apExcel2.Worksheets(lSheetName).FreezePanes(lRow, lCol)
            Exit Sub
        End If
        ' The interop path acts on the active window, so lSheetName only matters for Spire. A row
        ' or column of 1 or less leaves that split unassigned before freezing.
        If lRow > 1 Then
            apExcel.Application.ActiveWindow.SplitRow = lRow
        End If
        If lCol > 1 Then
            apExcel.Application.ActiveWindow.SplitColumn = lCol
        End If
        apExcel.Application.ActiveWindow.FreezePanes = True
    End Sub

    Public Sub replaceCell(ByVal lType As Integer, ByVal lSheetName As String, ByVal lMark As String, ByVal lText As String)
        ' An empty mark does nothing in either overload. This overload passes an empty format, so
        ' values are written according to whether they are numeric.
        If Len(lMark) > 0 Then
            If xlsSpireMk > 0 Then
                replaceCellSP(lType, lSheetName, lMark, lText, "")
                Exit Sub
            End If
            replaceCellXls(lType, lSheetName, lMark, lText, "")
        End If
    End Sub

    Public Sub replaceCell(ByVal lType As Integer, ByVal lSheetName As String, ByVal lMark As String, ByVal lText As String, ByVal lFmt As String)
        If Len(lMark) > 0 Then
            If xlsSpireMk > 0 Then
                replaceCellSP(lType, lSheetName, lMark, lText, lFmt)
                Exit Sub
            End If
            replaceCellXls(lType, lSheetName, lMark, lText, lFmt)
        End If
    End Sub

    Public Sub replaceCellSP(ByVal lType As Integer, ByVal lSheetName As String, ByVal lMark As String, ByVal lText As String, ByVal lFmt As String)
        On Error Resume Next
        Dim xlSheet As Worksheet = apExcel2.Worksheets(lSheetName)
        ' Collects every cell containing the mark and exits when none is found, so only cells
        ' holding the mark are rewritten.
        Dim lRanges As CellRange() = xlSheet.FindAllString(lMark, False, False)
        If lRanges Is Nothing OrElse lRanges.Length = 0 Then
            Exit Sub
        End If
        Dim lValue As String
        Dim lNumFmt As Boolean = False
        Dim lFirst As Char
        If Not String.IsNullOrEmpty(lFmt) Then
            lFirst = lFmt(0)
            ' A format starting with one of "#", "+", "-", space, "(" or "0" is treated as
            ' numeric. For example, "#,##0" writes a number with that NumberFormat, while "yyyy"
            ' writes text produced by common.setFormat.
            lNumFmt = "#+- (0".Contains(CStr(lFirst))
        End If
        ' The mark is replaced within each cell's existing text. With no format, a value that
        ' parses as numeric is stored as a number and anything else as text.
        For Each lCell As CellRange In lRanges
            lValue = common.getReplace(lCell.Text, lMark, lText)
            If Len(lFmt) > 0 Then
                If lNumFmt Then
                    lCell.NumberFormat = lFmt
                    lCell.NumberValue = CDbl(common.getValue(lValue))
                Else
                    lCell.Text = common.setFormat(lValue, lFmt)
                End If
            ElseIf IsNumeric(lValue) Then
                lCell.NumberValue = CDbl(lValue)
            Else
                lCell.Text = lValue
            End If
        Next
        xlSheet = Nothing
    End Sub

    Public Sub replaceCellXls(ByVal lType As Integer, ByVal lSheetName As String, ByVal lMark As String, ByVal lText As String, ByVal lFmt As String)
        On Error Resume Next
        Dim lRow, lCol As Integer
        Dim xlSheet As Object = apExcel.Sheets(lSheetName)
        ' Replacements longer than 250 characters skip Cells.Replace. Instead, the first cell
        ' found is overwritten with the whole of lText, and only that one cell changes.
        If Len(lText) > 250 Then
            xlSheet.Cells.Find(lMark).Activate()
            lRow = xlSheet.Application.ActiveCell.Row
            lCol = xlSheet.Application.ActiveCell.Column
            ' If Find returns nothing, Activate fails silently and the previously active cell
            ' stays active. This check stops that unrelated cell from being overwritten. Because
            ' of Option Compare Text, the InStr comparison is case-insensitive.
            If InStr(1, xlSheet.Cells(lRow, lCol).Value, lMark) > 0 Then
                xlSheet.Cells(lRow, lCol).NumberFormat = "&"
                xlSheet.Cells(lRow, lCol).Value = lText
            End If
        Else
            ' Replaces the mark inside every cell of the sheet without regard to case.
            xlSheet.Cells.Replace(what:=lMark, Replacement:=lText, LookAt:=2, MatchCase:=False)
        End If
        xlSheet = Nothing
    End Sub

    Public Sub deleteRow(ByVal lType As Integer, ByVal lSheetName As String, ByVal lRow As Integer)
        If xlsSpireMk > 0 Then
            deleteRowSp(lType, lSheetName, lRow)
            Exit Sub
        End If
        deleteRowXls(lType, lSheetName, lRow)
    End Sub

    Public Sub deleteRowSp(ByVal lType As Integer, ByVal lSheetName As String, ByVal lRow As Integer)
        On Error Resume Next
        Dim xlSheet As Worksheet = apExcel2.Worksheets(lSheetName)
        With xlSheet
            .DeleteRow(lRow)
            ' Every row deletion, on either path, resets both shared fields to zero.
            xlsInsRow = 0
            xlsInsCnt = 0
        End With
    End Sub

    Public Sub deleteRowXls(ByVal lType As Integer, ByVal lSheetName As String, ByVal lRow As Integer)
        On Error Resume Next
        Dim xlSheet As Object = apExcel.Sheets(lSheetName)
        xlSheet.Rows(Format(lRow, "") & ":" & Format(lRow, "")).Select()
        ' Selects the whole row, makes column A active, then deletes the selection so the rows
        ' below move up.
        xlSheet.Range("A" & Format(lRow, "")).Activate()
        xlSheet.Application.Selection.Delete(Shift:=-4162)
        xlsInsRow = 0
        xlsInsCnt = 0
        xlSheet = Nothing
    End Sub

    Public Sub print(ByVal lKind As Integer)
        ' The flag is set before dispatching, so it is 1 whichever path prints.
        gXlsprintMk = 1
        If xlsSpireMk > 0 Then
            printSp(lKind)
            Exit Sub
        End If
        printXls(lKind)
    End Sub

    Public Sub printSp(ByVal lKind As Integer)
        printSP2(lKind)
    End Sub

    Public Sub printXls(ByVal lKind As Integer)
        If apExcel IsNot Nothing Then
            printXLS2(lKind)
            ' After printing through Excel, the active workbook is closed. Nothing happens when
            ' apExcel is Nothing.
            CType(apExcel.Application.ActiveWorkbook, Excel._Workbook).Close()
        End If
    End Sub

    ''' <summary>
    ''' Prints like print but does not set gXlsprintMk, and on the interop path it leaves the
    ''' workbook open.
    ''' </summary>
    Public Sub print2(ByVal lKind As Integer)
        If xlsSpireMk > 0 Then
            printSP2(lKind)
            Exit Sub
        End If
        printXLS2(lKind)
    End Sub

End Class
