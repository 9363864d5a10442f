' Writes delimited text into an Excel sheet through Interop, and merges several workbooks into one
' output workbook with Spire.Xls. pastDataXls turns text with tab-separated columns and
' CR-separated rows into a single two-dimensional array and assigns it to a sheet range in one
' write. It advances the caller's ByRef row and column cursor, using the shared excelPlusRow
' counter and the xlsMax limit. mergeSP copies every sheet of each listed source into a fresh
' workbook, gives each copy a unique name, drops the default sheets and saves. removeExtra drops
' the same default sheet names from apExcel2.
Option Compare Text
Imports System.Math
Imports System.Runtime.InteropServices
Imports Spire.Xls
Imports Spire.Xls.Core
Imports Microsoft.Office.Interop.Excel
Imports Spire.Xls.Core.Spreadsheet

Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns 1 only when a multi-cell block is written; a single-cell write or a skipped call
    ''' returns 0. lRow and lCol are the caller's cursor, and on a block write lRow moves past the
    ''' block.
    ''' </summary>
    Public Function pastDataXls(ByVal lKind As Integer, ByVal lSheetNm As String, ByRef lCol As Integer, ByRef lRow As Integer, ByRef lCol2 As Integer, ByRef lRow2 As Integer, ByRef lData As String) As Integer
        Dim llCol As Integer
        Dim lpastDataXls As Integer = 0
        Dim lcol3 As Integer
        Dim lTabCount As Integer
        Dim lstrToImg As String

        ' Any failing Interop call is skipped and the next statement runs, so a partial write
        ' still goes on to restore ScreenUpdating, events and calculation.
        On Error Resume Next

        ' Row and column are 1-based, and the end corner is clamped so that it never lies above or
        ' left of the start.
        If lRow = 0 Then lRow = 1
        If lCol = 0 Then lCol = 1
        If lRow2 < lRow Then lRow2 = lRow
        If lCol2 < lCol Then lCol2 = lCol


        ' An empty sheet name means the workbook's first sheet.
        If Len(lSheetNm) = 0 Then lSheetNm = Me.apExcel.Sheets(1).Name

        ' lcheck stays -1 for every kind except 3, so those kinds always write. Kind 3 writes only
        ' once lData is longer than sStrWriteBuffer, which lets the caller build up a buffer.
        Dim lcheck As Integer = -1
        Select Case lKind
            Case Is <= 1
                Me.closeLink(99)
                Me.open(3, common.getRandom(1), "")
            Case 2

            Case 3
                lcheck = 0
                If Len(lData) > sStrWriteBuffer Then
                    lcheck = -1
                End If
        End Select

        ' A skipped call, whether buffered kind 3 or empty data, lands in the Else branch and adds
        ' one to excelPlusRow, which is then added to the row advance on the next real write.
        If lcheck <> 0 AndAlso Len(lData) > 0 Then
            Me.insertRowF(lSheetNm)

            ' Text with no tab and no CR goes straight into one cell without moving the cursor.
            If InStr(lData, vbTab) = 0 AndAlso InStr(lData, vbCr) = 0 Then
                '只能copy一個cell不然會有問題
                With Me.apExcel.Sheets(lSheetNm)
                    With .Cells(lRow, lCol)
                        .value = lData
                    End With
                End With
            Else

                CType(Me.apExcel.Application, Object).Select()
                Me.apExcel.Sheets(lSheetNm).Select()
                Dim lcel1 As String

                ' The selection covers one cell, or the lCol,lRow to lCol2,lRow2 rectangle when
                ' the corners differ.
                If lCol = lCol2 AndAlso lRow = lRow2 Then
                    lcel1 = Me.getCellName(lCol, lRow)
                Else
                    lcel1 = Me.getCellName(lCol, lRow) & ":" & Me.getCellName(lCol2, lRow2)
                End If

                Me.apExcel.Sheets(lSheetNm).Range(lcel1).Select()

                ' A trailing CRLF and then up to two trailing CRs are stripped, so the Split below
                ' yields no empty last row.
                If Len(lData) >= 2 Then
                    If Mid(lData, Len(lData) - 1, 2) = vbCrLf Then
                        lData = Mid(lData, 1, Len(lData) - 2)
                    End If
                End If

                If Mid(lData, Len(lData), 1) = vbCr Then
                    lData = Mid(lData, 1, Len(lData) - 1)
                End If

                If Mid(lData, Len(lData), 1) = vbCr Then
                    lData = Mid(lData, 1, Len(lData) - 1)
                End If

                ' Rows are split on CR alone; any LF that remains stays inside the cell text.
                Dim data() As String = lData.Split(vbCr)

                Dim ltmp() As String

                Dim llRow2 As Integer
                Dim llCol2 As Integer
                Dim lBack As Integer

                ' The sheet is unprotected with an empty password, and screen updating, events and
                ' automatic calculation are switched off until the write ends.
                If Me.apExcel.Sheets(lSheetNm).ProtectContents Then Me.apExcel.Sheets(lSheetNm).unProtect("")
                Me.apExcel.ScreenUpdating = False
                Me.apExcel.EnableEvents = False
                Me.apExcel.Application.Calculation = XlCalculation.xlCalculationManual
                Dim lArea(,) As Object
                Dim lRange As Microsoft.Office.Interop.Excel.Range
                ' The first pass finds the widest row and applies the colour markers; the second
                ' pass builds the array.
                For llRow2 = 0 To data.Length - 1

                    ltmp = data(llRow2).Split(vbTab)
                    ' lcol3 becomes the largest column count of any row, for example 2 for rows
                    ' "a<tab>b" and "c".
                    If lcol3 < ltmp.Length Then
                        lcol3 = ltmp.Length
                    End If
                    ' A cell with $BC gets its interior colour and a cell with $BF gets its font
                    ' colour, both taken from that cell's text and applied at the matching sheet
                    ' cell.
                    If InStr(data(llRow2), "$B") > 0 Then
                        lBack = 0
                        For llCol2 = 0 To ltmp.Length - 1

                            If InStr(ltmp(llCol2), "$B") > 0 Then
                                If InStr(ltmp(llCol2), "$BC") > 0 Then
                                    Me.apExcel.Sheets(lSheetNm).Cells(llRow2 + lRow, llCol2 + lCol).interior.color = Me.getXlsBackColor(ltmp(llCol2))
                                    lBack = 1
                                End If
                                If InStr(ltmp(llCol2), "$BF") > 0 Then
                                    Me.apExcel.Sheets(lSheetNm).Cells(llRow2 + lRow, llCol2 + lCol).font.color = Me.getXlsForeColor(ltmp(llCol2))
                                    lBack = 1
                                End If
                            End If
                        Next
                        If lBack > 0 Then
                            ' Marker text such as "$BC5$" is removed from the row. Three
                            ' characters after the marker are read ("5$a"), Val gives 5, and
                            ' "$BC5$" and "$BF5$" are both replaced. A zero reading ends the loop
                            ' so it cannot spin.
                            Do While InStr(data(llRow2), "$BC") > 0 OrElse InStr(data(llRow2), "$BF") > 0
                                Dim lang As Integer
                                Dim lPos As Integer = InStr(data(llRow2), "$BC")
                                If lPos = 0 Then lPos = InStr(data(llRow2), "$BF")
                                lang = Val(Mid(data(llRow2), lPos + 3, 3))
                                If lang = 0 Then Exit Do

                                If InStr(data(llRow2), "$BC") > 0 Then
                                    data(llRow2) = common.getReplace(data(llRow2), "$BC" & Format(lang) & "$", "")
                                End If
                                If InStr(data(llRow2), "$BF") > 0 Then
                                    data(llRow2) = common.getReplace(data(llRow2), "$BF" & Format(lang) & "$", "")
                                End If
                            Loop
                        End If

                    End If
                Next
                ' The column count becomes an upper bound: 2 columns give index 1, and with 2 rows
                ' lArea becomes a 2 by 2 array. Positions that a short row does not fill stay
                ' Nothing.
                If lcol3 >= 1 Then
                    lcol3 = lcol3 - 1
                End If
                ReDim lArea(data.Length - 1, lcol3)
                For llRow2 = 0 To data.Length - 1
                    ltmp = data(llRow2).Split(vbTab)
                    For llCol2 = 0 To ltmp.Length - 1
                        lArea(llRow2, llCol2) = ltmp(llCol2)
                        ' An empty field keeps the sheet's existing non-empty value unless that
                        ' value contains "#", so blanks in the pasted text do not wipe cells.
                        If Len(lArea(llRow2, llCol2)) = 0 Then
                            If Not String.IsNullOrEmpty(Me.apExcel.Sheets(lSheetNm).Cells(lRow + llRow2, lCol + llCol2).value) Then
                                If Me.apExcel.Sheets(lSheetNm).Cells(lRow + llRow2, lCol + llCol2).value.contains("#") = 0 Then
                                    lArea(llRow2, llCol2) = Me.apExcel.Sheets(lSheetNm).Cells(lRow + llRow2, lCol + llCol2).value
                                End If
                            End If
                        End If
                    Next
                Next


                ' One Value assignment writes the whole block, from lRow,lCol to the last row and
                ' column lcol3.
                lRange = apExcel.Sheets(lSheetNm).Range(apExcel.Sheets(lSheetNm).Cells(lRow, lCol), apExcel.Sheets(lSheetNm).Cells(lRow + data.Length - 1, lCol + lcol3))
                lRange.Value = lArea


                ' Every "$cr$" on the whole sheet, not only in this block, becomes an in-cell line
                ' feed.
                If InStr(lData, "$cr$") > 0 Then
                    Me.apExcel.Sheets(lSheetNm).Cells.Replace(What:="$cr$", Replacement:=vbLf, LookAt:=XlLookAt.xlPart,
                                                      SearchOrder:=XlSearchOrder.xlByRows, MatchCase:=False)

                End If

                Dim lStartRow As Integer = lRow
                ' The cursor moves down one row plus the excelPlusRow calls that were skipped
                ' before, and the counter then resets.
                lRow = lRow + (excelPlusRow + 1)
                excelPlusRow = 0


                ' At xlsMax the output wraps to row 1 of a new column band. The tabs in the first
                ' line are counted; for "a<tab>b<tab>c" that is 2, so lCol moves right by 2 + 6 =
                ' 8.
                If lRow >= xlsMax Then
                    For llCol = 1 To Len(lData)
                        Select Case Mid(lData, llCol, 1)
                            Case vbTab
                                lTabCount = lTabCount + 1
                            Case vbLf, vbCr
                                Exit For
                        End Select
                    Next
                    lCol = lCol + lTabCount + 6
                    lRow = 1
                End If

                ' Clearing the ByRef lData tells the caller that the buffer was used.
                lData = ""
                lpastDataXls = 1

                Me.apExcel.Sheets(lSheetNm).Range(Me.getCellName(1, 1)).Select()

                ' When gXlsAutoFit is set, row heights are fitted over columns 1 to 50 for the
                ' rows just written.
                If gXlsAutoFit <> 0 Then
                    Me.apExcel.Sheets(lSheetNm).Range(Me.getCellName(1, lStartRow) & ": " & Me.getCellName(50, lStartRow + data.Length - 1)).Rows.AutoFit
                End If

                Me.apExcel.ScreenUpdating = True
                Me.apExcel.EnableEvents = True
                Me.apExcel.Application.Calculation = XlCalculation.xlCalculationAutomatic

                ' Windows messages are pumped around the clipboard clear, so that any paste still
                ' pending is not cut off.
                Call stdForm.setDoevent()
                Clipboard.Clear()
                Call stdForm.setDoevent()
                If Not String.IsNullOrEmpty(lstrToImg) Then
                    Clipboard.SetText(lstrToImg)
                End If
            End If
        Else
            ' This covers a skipped kind 3 call or empty data.
            excelPlusRow += 1
        End If
        Return lpastDataXls
    End Function
    ''' <summary>
    ''' Returns -1 only when every source that exists loaded without error and the saved output has
    ''' a length above zero. It returns 0 otherwise, including when an old output file cannot be
    ''' removed.
    ''' </summary>
    Public Function mergeSP(ByVal lOutFile As String, ByVal lSouList As String) As Integer
        Dim lar1() As String
        Dim lsourcePath As String = lSouList
        Dim lOutFile2 As String = lOutFile

        Dim doc As Spire.Xls.Workbook = New Spire.Xls.Workbook()
        Dim sourceDoc As Spire.Xls.Workbook = New Spire.Xls.Workbook()

        On Error Resume Next

        ' lSouList may separate file names with CRLF, CR, LF or ";", and each of these becomes ";"
        ' before the split.
        lsourcePath = common.getReplace(lsourcePath, vbCrLf, vbCr)
        lsourcePath = common.getReplace(lsourcePath, vbCr, ";")
        lsourcePath = common.getReplace(lsourcePath, vbLf, ";")

        lar1 = Split(lsourcePath, ";")
        '檔名判斷

        Dim lName2 As String
        Dim lName3 As String
        Dim ll As Integer

        Dim lExit As Integer
        Dim lset As String
        Dim lFail As Integer = 0
        ' With no output name given, the output is named after the first source with "合併" added.
        ' It takes an "x" suffix when that source resolves only as an .xlsx file.
        If Len(lOutFile2) = 0 Then
            lOutFile2 = common.getReplace(lar1(0), ".xls", "") & "合併.xls"
            lset = Trim(lar1(0))
            '如有OFFICE 2010 有以上可用
            If Len(Dir(lset)) = 0 Then
                If Len(lset) > 0 Then lset = lset & "x"
            End If
            '2015/10/23 WIN10解決word xlsx 被判斷成xls issue
            If Len(lset) > 0 AndAlso InStr(1, lset, ".xlsx", vbTextCompare) > 0 Then
                If Len(Dir(lset)) > 0 Then
                    lOutFile2 = lOutFile2 & "x"
                End If
            End If
        End If

        ' Under On Error Resume Next, Kill on a missing file is ignored; only a file that still
        ' has length afterwards stops the merge.
        Kill(lOutFile2)

        If comIO.getFileLen(lOutFile2) > 0 Then
            MsgBox("合併檔名無法清除! (" & lOutFile2 & ")")
            Return 0
        End If

        ' The output path is kept in apExcelFile for the rest of the class.
        apExcelFile = lOutFile2

        Dim lAdd As String = ","
        For ll1 = 0 To lar1.Length - 1

            lName3 = Trim(lar1(ll1))
            ' A name without ".xls" gets it added. If no such file exists, "x" is appended and
            ' .xlsx is tried, and a name found under neither is skipped without counting as a
            ' failure.
            If Len(lName3) > 0 Then
                If InStr(1, lName3, ".xls", vbTextCompare) = 0 Then
                    lName3 = lName3 & ".xls"
                End If
            End If
            '如有OFFICE 2010 有以上可用
            If Len(Dir(lName3)) = 0 Then
                If Len(lName3) > 0 Then lName3 = lName3 & "x"
            End If

            If Len(Dir(lName3)) > 0 AndAlso Len(lName3) > 0 Then
                Dim lname As String
                ' A source that will not load is left out (its sheets would be the previous
                ' source's), and the merge then reports 0.
                Err.Clear()
                sourceDoc.LoadFromFile(lName3)
                If Err.Number <> 0 Then lFail = 1 : Continue For
                ' Dir returns only the file name. The name is cut at its first "(" and then at its
                ' first ".", so "Sales(2).xls" gives "Sales".
                lname = Dir(lName3)
                If InStr(lname, "(") > 0 Then
                    lname = Mid(lname, 1, InStr(lname, "(") - 1)
                End If
                If InStr(lname, ".") > 0 Then
                    lname = Mid(lname, 1, InStr(lname, ".") - 1)
                End If
                ' Sheet names are limited to 30 characters. A single-sheet source uses up to 30
                ' characters of the file name. A multi-sheet source uses 15 so there is room for
                ' "_" and the source sheet name, and the result is cut to 30 again below.
                Dim lMax As Integer = 30
                If sourceDoc.Worksheets.Count > 1 Then
                    lMax = 15
                End If
                lname = Trim(Mid(lname, 1, lMax))
                For ll = 0 To sourceDoc.Worksheets.Count - 1
                    If sourceDoc.Worksheets.Count > 1 Then
                        lName2 = lname & "_" & sourceDoc.Worksheets(ll).Name
                    Else
                        lName2 = lname
                    End If
                    If Len(lName2) > 30 Then
                        lName2 = Mid(lName2, 1, 30)
                    End If
                    ' lAdd holds names as ",a,b,", so only whole names match. On a clash the last
                    ' two characters become a two-digit number, lExit * 10 + ll. lExit starts at 0,
                    ' so a first clash of "report" as sheet 1 becomes "repo01". lExit rises on each
                    ' clash until the name is unused.
                    Do While InStr(lAdd, "," & lName2 & ",") > 0
                        lName2 = Mid(lName2, 1, Math.Max(Len(lName2) - 2, 0)) & Format(lExit * 10 + ll, "00")
                        lExit += 1
                    Loop

                    lAdd = lAdd & lName2 & ","

                    ' The sheet is created under the unique name first, and the source sheet's
                    ' content is then copied into it.
                    doc.Worksheets.Add(lName2)
                    doc.Worksheets(lName2).CopyFrom(sourceDoc.Worksheets(ll))
                Next
            End If
        Next
        ' The default names sheet1 to sheet3 and 工作表1 to 工作表3 are removed, so only the copied
        ' sheets remain. A removal that finds no such sheet is ignored.
        For ll = 1 To 3
            doc.Worksheets.Remove("sheet" & Format(ll))
            doc.Worksheets.Remove("工作表" & Format(ll))
        Next

        ' The file name passed decides whether it is saved as .xls or .xlsx.
        saveSPFile2(doc, lOutFile2, 0)
        ' saveSPFile2 traps its own errors, so a failed save shows as a missing output.
        Return If(lFail = 0 AndAlso comIO.getFileLen(lOutFile2) > 0, -1, 0)
    End Function


    Public Sub removeExtra()

        On Error Resume Next

        ' Cleanup runs only when xlsSpireMk is positive, and any missing sheet is skipped by On
        ' Error Resume Next.
        If xlsSpireMk > 0 Then
            For mii = 1 To 3
                apExcel2.Worksheets.Remove("sheet" & Format(mii))
                apExcel2.Worksheets.Remove("工作表" & Format(mii))
            Next
        End If
    End Sub
End Class
