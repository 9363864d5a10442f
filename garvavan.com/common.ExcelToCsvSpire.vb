' Converts a workbook into a comma-separated text file with a random name and returns that name,
' or returns an empty string after reporting the error through stdForm.setMessage. An .ods file is
' first resaved to .xlsx through Excel automation. The input string carries the path and, after
' its first comma, a sheet specification whose marker characters choose the sheets and whether
' each row starts with the sheet name. Spire.Xls loads and recalculates the workbook, and each
' chosen sheet is written row by row through comIO handle 2, which is opened before the sheet loop
' and closed after it. Option Compare Text makes the sheet-name comparisons and InStr searches
' case-insensitive.
Option Compare Text

Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web
Imports System.Xml
Imports System.Management
Imports System.IO.Ports
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.DirectoryServices.AccountManagement
Imports Newtonsoft.Json
Imports Spire.Pdf
Imports Excel = Microsoft.Office.Interop.Excel
Imports Spire.Xls
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading.Thread
Imports System.DirectoryServices
Imports System.Reflection.Emit
Imports Microsoft.Office.Interop

Partial Public Class common

    '--- Excel 處理 ---
    Public Shared Function excelToCsvSP(ByVal lType As Integer, ByVal lFile As String) As String
        Dim lSheetName As String = ""
        Dim lSheetNameWord As String = ""
        Dim lFileHead As String
        Dim lFileName As String
        Dim lIsSheetExist As Integer
        Dim iSheet As Integer
        Dim iIsExcelFormat As Integer
        Dim iIsSheetMatch As Integer
        Dim iRows As Integer
        Dim iColumns As Integer
        Dim iCol As Integer
        Dim iRow As Integer
        Dim iLastRow As Integer
        Dim iLastColumn As Integer
        Dim lCell As String
        Dim iLen As Integer
        Dim lNoWord As String = ""
        Dim iTmp As Integer
        Dim lNextFile As String = ""
        Dim lCharset As String
        Dim lRowData As StringBuilder = New StringBuilder

        Dim workBook As New Spire.Xls.Workbook

        ' Failures do not stop the function; Err is cleared and checked only around opening and
        ' loading, so a later error can leave partial output.
        On Error Resume Next

        ' Splits at the first comma, so "a.xlsx, Sales*" gives the path "a.xlsx" and the sheet
        ' spec "Sales*".
        lFileHead = lFile
        lIsSheetExist = InStr(lFile, ",")
        If lIsSheetExist > 0 Then
            lFileHead = Microsoft.VisualBasic.Left(lFile, lIsSheetExist - 1)
            lSheetNameWord = Mid(lFile, lIsSheetExist + 1)
        End If
        lFileHead = Trim(lFileHead)
        lSheetNameWord = Trim(lSheetNameWord)

        ' Dir returns an empty string when no file matches, which the check below turns into an
        ' error message.
        lFileName = Dir(lFileHead)
        If InStr(lSheetNameWord, "$") > 0 Then
            ' A "$" followed by a digit, as in "$2", is kept so a sheet can be chosen by position;
            ' any other "$" is removed and sets format 1, which writes the sheet name and a comma
            ' before each row.
            Select Case Microsoft.VisualBasic.Mid(lSheetNameWord, InStr(lSheetNameWord, "$"), 3)
                Case "$1" To "$9"
                Case Else
                    iIsExcelFormat = 1
                    lSheetNameWord = Replace(lSheetNameWord, "$", "")
            End Select
        End If
        ' "@" sets format 2, which writes the sheet name directly before each row with no
        ' separator.
        If InStr(lSheetNameWord, "@") > 0 Then
            iIsExcelFormat = 2
            lSheetNameWord = Replace(lSheetNameWord, "@", "")
        End If
        ' The text before "*" becomes a name prefix, so "Sales*" matches any sheet whose name
        ' starts with "Sales".
        If InStr(lSheetNameWord, "*") > 0 Then
            lSheetName = Trim(Mid(lSheetNameWord, 1, InStr(lSheetNameWord, "*") - 1))
            iLen = Len(lSheetName)
        End If
        ' Sentinel expected in no real sheet name, so the containment test in the loop stays false
        ' unless "?" supplied a word.
        lNoWord = "ZZZZZZZZZZXX"
        If InStr(lSheetNameWord, "?") > 0 Then
            lNoWord = Replace(lSheetNameWord, "?", "")
        End If

        If Len(lFileName) = 0 Then
            stdForm.setMessage(9, "Excel 檔案錯誤, 無法開啟 (" & lFileHead & ")" & sRtnMark & Err.Description)
            Return ""
        End If

        ' An .ods file is resaved by Excel under a random .xlsx name, and that name replaces the
        ' path that Spire loads.
        If InStr(1, lFileHead, ".ods", vbTextCompare) > 0 Then
            Dim lNewFile As String = getRandom(6) & ".xlsx"
            Dim xlApp As Excel.Application = CreateObject("Excel.Application")
            Err.Clear()
            xlApp.Application.Workbooks.Open(lFileHead, , True)
            If Err.Number Then
                ' The retry against CurDir happens only for a path without a backslash.
                If InStr(lFileHead, "\") = 0 Then
                    Err.Clear()
                    xlApp.Application.Workbooks.Open(CurDir() & "\" & lFileHead, , True)
                End If
            End If
            If Err.Number Then
                stdForm.setMessage(9, "Excel 檔案錯誤, 無法開啟 (" & lFileHead & ")" & sRtnMark & Err.Description)
                xlApp.Quit()
                System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
                Return ""
            End If
            ' Alerts are turned off so SaveAs does not prompt.
            xlApp.DisplayAlerts = False
            xlApp.Application.ActiveWorkbook.SaveAs(lNewFile, Excel.XlFileFormat.xlOpenXMLWorkbook)
            xlApp.Application.ActiveWorkbook.Close()
            xlApp.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            xlApp = Nothing
            lFileHead = lNewFile
        End If

        Err.Clear()
        workBook.LoadFromFile(lFileHead)
        If Err.Number Then
            stdForm.setMessage(9, "Excel 檔案錯誤, 無法開啟 (" & lFileHead & ")" & sRtnMark & Err.Description)
            Return ""
        End If

        '--- Check File Type, 看實際是 excel 或 xml ---
        If InStr(1, lFileName, ".xml", vbTextCompare) > 0 Then
        End If

        '--- 開啟 csv 檔 ---
        lNextFile = getRandom(6) & ".csv"

        comIO.writeFileOpen(2, lNextFile)

        With workBook

            ' Recalculates formulas so FormulaValue and DisplayedText reflect current results.
            .CalculateAllValue()

            '---- 指定哪一頁 ----
            iSheet = 0
            ' iRows holds the last zero-based sheet index, so by default every sheet from 0 to
            ' Count-1 is scanned.
            iRows = .Worksheets.Count - 1
            If Len(lSheetNameWord) > 0 Then
                ' AndAlso binds before OrElse, so this reads as (no "*" and no "?") or contains
                ' "$"; only the "$" case changes anything.
                If InStr(lSheetNameWord, "*") = 0 AndAlso InStr(lSheetNameWord, "?") = 0 OrElse InStr(lSheetNameWord, "$") > 0 Then
                    If InStr(lSheetNameWord, "$") > 0 Then
                        ' "$2" gives 2 and then index 1, so only the second sheet is read; "$0" or
                        ' a non-numeric value falls back to the first sheet.
                        iTmp = Val(Mid(lSheetNameWord, InStr(lSheetNameWord, "$") + 1))
                        If iTmp <= 0 Then iTmp = 1
                        iTmp = iTmp - 1
                        iSheet = iTmp
                        iRows = iTmp
                    End If
                End If
            End If

            '--- 指定 N (頁之後) ---
            If InStr(lSheetNameWord, "#") > 0 Then
                ' "#3" pins index 2 as both ends of the loop, so only that one sheet is read.
                iSheet = Val(Replace(lSheetNameWord, "#", "")) - 1
                iRows = iSheet
            End If

            '--- 讀取所有的 Sheet (可能會漏資料, 不得已才使用) ---
            For iCol = iSheet To iRows

                ' The sheet name after getReplace serves both as the match key and as the row
                ' prefix.
                lCharset = getReplace(.Worksheets(iCol).Name, " ", "")
                iIsSheetMatch = 0
                ' The prefix test applies only when "*" supplied a non-empty prefix.
                If lCharset >= lSheetName AndAlso iLen > 0 Then
                    If Mid(lCharset, 1, iLen) = lSheetName Then iIsSheetMatch = -1
                End If

                ' Any one condition selects the sheet: an empty spec selects all sheets, and the
                ' "#" and "$" forms accept the sheet already pinned by index.
                If Len(lSheetNameWord) = 0 Then iIsSheetMatch = -1
                If InStr(lCharset, lNoWord) > 0 Then iIsSheetMatch = -1
                If lSheetNameWord = lCharset Then iIsSheetMatch = -1
                If InStr(lSheetNameWord, "#") > 0 Then iIsSheetMatch = -1
                If InStr(lSheetNameWord, "$") > 0 Then iIsSheetMatch = -1

                If iIsSheetMatch Then
                    With .Worksheets(iCol)
                        iLastRow = .LastRow
                        iLastColumn = .LastColumn

                        ' Spire rows and columns are 1-based, and LastRow and LastColumn bound the
                        ' used range.
                        For iRow = 1 To iLastRow

                            lRowData.Clear()
                            Select Case iIsExcelFormat
                                Case 1
                                    lRowData.Append(lCharset).Append(",")
                                Case 2
                                    lRowData.Append(lCharset)
                            End Select

                            For iColumns = 1 To iLastColumn

                                If iColumns > 1 Then lRowData.Append(",")
                                ' A numeric cell uses its displayed text when it is NaN, comes
                                ' from a formula, or shows a leading zero not followed by "."; so
                                ' "007" stays "007", while 0.5 or 42 is written from NumberValue
                                ' without formatting.
                                If .Range(iRow, iColumns).IsAllNumber Then
                                    If Double.IsNaN(.Range(iRow, iColumns).NumberValue) OrElse
                                       Not IsNothing(.Range(iRow, iColumns).FormulaValue) OrElse
                                       Mid(.Range(iRow, iColumns).DisplayedText, 1, 1) = "0" AndAlso Mid(.Range(iRow, iColumns).DisplayedText, 1, 2) <> "0." Then
                                        lCell = .Range(iRow, iColumns).DisplayedText
                                    Else
                                        lCell = .Range(iRow, iColumns).NumberValue
                                    End If
                                Else
                                    If Not IsNothing(.Range(iRow, iColumns).FormulaValue) Then
                                        lCell = .Range(iRow, iColumns).DisplayedText
                                    Else
                                        lCell = .Range(iRow, iColumns).Value
                                    End If
                                End If
                                ' Unless the XLSRPL setting is nonzero, ASCII and full-width
                                ' commas become "$s$" and line breaks become "$cr$", keeping each
                                ' cell in one field and each row on one line; a CRLF yields a
                                ' single "$cr$".
                                If Val(getCmdAssign("XLSRPL")) = 0 Then
                                    lCell = Replace(lCell, ",", "$s$")
                                    lCell = Replace(lCell, "，", "$s$")
                                    lCell = Replace(lCell, Chr(13) & Chr(10), "$cr$")
                                    lCell = Replace(lCell, Chr(13), "")
                                    lCell = Replace(lCell, Chr(10), "$cr$")
                                End If
                                lRowData.Append(lCell)
                            Next
                            ' Writes one output line per worksheet row, including blank rows up to
                            ' LastRow.
                            comIO.writeFileLine(2, lRowData.ToString)
                        Next
                    End With

                End If
            Next

        End With

        ' Closing handle 2 before returning completes the file the caller will read.
        comIO.writeFileClose(2)

        Return lNextFile
    End Function

End Class
