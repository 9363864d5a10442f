' Saves a Spire workbook in the format chosen by lVer: native spreadsheet, ODS, CSV, JPG per
' sheet, PDF, XML, or a set of HTML pages with an index page. For the native and ODS formats,
' Spire writes the file first and a hidden Excel (or an office ServiceManager over COM) then
' reopens it to recalculate, apply print titles, page order, headers or centering, or convert it.
' The shared apExcel field holds each Excel session, and setXlsCenter is called only while apExcel
' has the workbook open, before it is saved. The CSV, JPG and HTML branches take their sheet
' count, and for CSV the cell text, from apExcel2 rather than lExcel. Option Compare Text makes
' comparisons such as the InStr test for ".xls" case-insensitive.
Option Compare Text

Imports Microsoft.Office.Interop
Imports Spire.Xls

Partial Public Class comExcel
    Inherits System.Windows.Forms.Form


    '存檔 Spire
    Public Sub saveSPFile2(lExcel As Workbook, lFile As String, lVer As Integer)
        ' Any failing statement, including COM calls into Excel, is skipped and execution
        ' continues with the next line, so no error reaches the caller.
        On Error Resume Next
        Dim i As Integer, sPageMode As Integer

        sPageMode = defXlsSaveMode + defODSSaveMode
        ' Read once from the first sheet. A value of 2 or more later forces Excel to open and is
        ' copied to every sheet's page order.
        Dim lOrder As Integer = lExcel.Worksheets(0).PageSetup.Order
        If sPageMode <= 0 AndAlso defODSSaveMode > 0 Then sPageMode = defODSSaveMode

        ' The XORT orientation is applied to every sheet before any branch saves, so it affects
        ' all output formats.
        If getCmdAssignInt("XORT") > 0 Then
            Dim sOrt As Integer = getCmdAssignInt("XORT")
            For i = 0 To lExcel.Worksheets.Count - 1
                lExcel.Worksheets(i).PageSetup.Orientation = sOrt
            Next
        End If
        ' 0/1 native, 2 ODS, 3 CSV, 4 JPG, 5 PDF, 8 XML, 9 HTML. Any other value saves nothing,
        ' apart from the orientation change above.
        Select Case lVer
            Case 0, 1
                '"自動判斷副檔名"
                SaveSpireToFile(lExcel, lFile)

                ' A positive xlsf reopens the saved file in hidden Excel with automatic
                ' calculation and RecalculateBeforeSave, so the file saved in place holds
                ' Excel-computed results.
                If Val(getCmdAssign("xlsf")) > 0 Then
                    apExcel = New Excel.Application
                    apExcel.Application.Visible = False
                    apExcel.Application.Workbooks.Open(lFile)
                    apExcel.DisplayAlerts = False
                    apExcel.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic
                    apExcel.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic
                    apExcel.RecalculateBeforeSave = True

                    apExcel.Application.ActiveWorkbook.Save()
                    apExcel.Application.ActiveWorkbook.Close()
                    apExcel.Quit()
                    ' Releases the COM object and clears the shared field. Every Excel session in
                    ' this Sub ends this way.
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(apExcel)
                    apExcel = Nothing
                End If

                ' Val returns 0 for an absent or non-numeric xlssp, so post-processing runs unless
                ' xlssp is positive.
                If (Val(getCmdAssign("xlssp")) = 0) Then
                    ' A print title alone opens Excel only when the last sheet has no
                    ' PrintTitleRows yet. Centering, page order 2 or more, or per-sheet page
                    ' settings open it regardless.
                    If (Len(gxlsPrintTitle) > 0 OrElse gDefXlsCenter > 0 OrElse lOrder >= 2 OrElse xlsPageSheetCnt > 0) AndAlso (Len(lExcel.Worksheets(lExcel.Worksheets.Count - 1).PageSetup.PrintTitleRows) = 0 OrElse gDefXlsCenter > 0 OrElse lOrder >= 2 OrElse xlsPageSheetCnt > 0) Then
                        apExcel = New Excel.Application
                        apExcel.Application.Visible = False
                        apExcel.Application.Workbooks.Open(lFile)
                        apExcel.DisplayAlerts = False
                        '判斷列印Title search
                        If Len(gxlsPrintTitle) > 0 OrElse lExcel.Worksheets(0).PageSetup.Order >= 2 OrElse xlsPageSheetCnt > 0 Then
                            For i = 1 To apExcel.Application.Sheets.Count
                                If Len(gxlsPrintTitle) > 0 Then
                                    If Len(apExcel.Worksheets(i).PageSetup.PrintTitleRows) = 0 Then
                                        ' Only sheets with no title rows get one. The sheet name
                                        ' is quoted, so a title like $1:$2 on sheet "My Sheet"
                                        ' becomes 'My Sheet'!$1:$2.
                                        apExcel.Worksheets(i).PageSetup.PrintTitleRows = "'" & apExcel.Sheets(i).name & "'!" & gxlsPrintTitle
                                    End If
                                End If
                                If lOrder >= 2 Then
                                    apExcel.Worksheets(i).PageSetup.Order = lOrder
                                End If
                                If xlsPageSheetCnt > 0 Then
                                    Dim sPage As Object
                                    ' Modes below 4 leave headers untouched. Modes 4 and above
                                    ' reset the first page number and clear both headers. Modes 4
                                    ' and 5 then turn on separate odd/even headers with the two
                                    ' texts on opposite sides; higher modes leave the headers
                                    ' cleared.
                                    If xlsPageMode2(i) < 4 Then
                                        '不處理
                                    Else
                                        ' Declared as Object, so EvenPage and the other properties
                                        ' are resolved at run time.
                                        sPage = apExcel.Sheets(i).PageSetup
                                        sPage.FirstPageNumber = xlsPageFirstPage(i)
                                        sPage.RightHeader = ""
                                        sPage.LeftHeader = ""
                                        sPage.EvenPage.LeftHeader.text = ""
                                        sPage.EvenPage.rightHeader.text = ""
                                        Select Case xlsPageMode2(i)
                                            Case 4

                                                sPage.OddAndEvenPagesHeaderFooter = True
                                                sPage.RightHeader = xlsPageRight(i)
                                                sPage.EvenPage.LeftHeader.text = xlsPageLeft(i)

                                            Case 5
                                                sPage.OddAndEvenPagesHeaderFooter = True
                                                sPage.LeftHeader = xlsPageLeft(i)
                                                sPage.EvenPage.rightHeader.text = xlsPageRight(i)

                                        End Select
                                        sPage = Nothing
                                    End If
                                End If
                            Next
                        End If
                        ' Runs while the workbook is still open in apExcel, before Save.
                        If gDefXlsCenter > 0 Then
                            setXlsCenter()
                        End If
                        apExcel.Application.ActiveWorkbook.Save()
                        apExcel.Application.ActiveWorkbook.Close()
                        apExcel.Quit()
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(apExcel)
                        apExcel = Nothing
                    End If
                End If
            Case 2
                '"ODS格式"
                Select Case sPageMode
                    ' Spire writes the ODS directly, after optional text conversion and formula
                    ' handling.
                    Case Is <= 0
                        If defXlsTextMode > 0 Then
                            convertSpireText(lExcel)
                        End If
                        ' Unit modes 6 and 10 always call spFileForumla with 2. Other modes call
                        ' it only when gOdsFormula is positive, passing that value.
                        Select Case sUnitMode
                            Case 6, 10
                                '設定為匯率值
                                spFileForumla(lExcel, 2)
                            Case Else
                                Select Case gOdsFormula
                                    Case Is > 0
                                        spFileForumla(lExcel, gOdsFormula)
                                End Select

                        End Select
                        lExcel.SaveToFile(lFile, FileFormat.ODS)

                    Case Else
                        Dim sFile As String = getRandom(7) & ".xlsx"
                        If defXlsVer = 1 Then sFile = getRandom(7) & ".xls"
                        killFile(sFile)
                        ' Text conversion is skipped when the ServiceManager route (mode 1) will
                        ' do the conversion.
                        If defXlsTextMode > 0 AndAlso defODSSaveMode <> 1 Then
                            convertSpireText(lExcel)
                        End If
                        If getCmdAssignInt("odsrt") > 0 Then
                            ' odsrt is a percentage, and "/" is floating division: odsrt=80 gives
                            ' 0.8, so a sheet zoom of 100 becomes 80.
                            Dim zRt As Single = CSng(getCmdAssignInt("odsrt") / 100)
                            For i = 0 To lExcel.Worksheets.Count - 1
                                lExcel.Worksheets(i).PageSetup.Zoom = lExcel.Worksheets(i).PageSetup.Zoom * zRt
                            Next
                        End If
                        SaveSpireToFile(lExcel, sFile)
                        If defODSSaveMode = 1 Then
                            Dim oMan As Object, oDesk As Object, oDoc As Object, oUrl As String

                            oMan = CreateObject("com.sun.star.ServiceManager")
                            oDesk = oMan.createInstance("com.sun.star.frame.Desktop")
                            oUrl = "file:///" & getReplace(sFile, "\", "/")
                            Dim oPro(-1) As Object
                            oDoc = oDesk.LoadComponentFromUrl(oUrl, "_blank", 0, oPro)
                            oUrl = "file:///" & getReplace(lFile, "\", "/")
                            oDoc.storetoURL(oUrl, oPro)
                            oDoc.Close(False)
                        Else
                            ' Otherwise Excel opens the temporary file, runs setXlsCenter while it
                            ' is open, and uses SaveAs with format code 60 to write lFile.
                            apExcel = New Excel.Application
                            apExcel.Application.Visible = False
                            apExcel.Application.Workbooks.Open(sFile)
                            apExcel.DisplayAlerts = False
                            setXlsCenter()
                            apExcel.Application.ActiveWorkbook.SaveAs(lFile, 60)
                            apExcel.Application.ActiveWorkbook.Close()
                            apExcel.Quit()
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(apExcel)
                            apExcel = Nothing
                        End If
                        killFile(sFile)

                End Select
            Case 3
                ' "csv 文字檔"
                Dim lStr As New System.Text.StringBuilder
                ' Cells are read from apExcel2, not lExcel. Unit mode 17 limits output to the
                ' first sheet.
                Dim sCols As Integer = apExcel2.Worksheets.Count
                ' Called once with mode 0 and empty text before the loop. Each sheet's rows are
                ' then written with mode -1 to the same lFile.csv, so sheets are concatenated in
                ' one file.
                writeFileText(8, lFile & ".csv", "", 0)
                Select Case sUnitMode
                    Case 17
                        sCols = 1
                End Select
                For I1 = 1 To sCols
                    lStr.Clear()
                    With apExcel2.Worksheets(I1 - 1)
                        ' Each row is scanned from the last column backwards for the rightmost
                        ' non-empty displayed text. Trailing empty cells are dropped and fully
                        ' empty rows are omitted: cells a,"",b,"" give lMax=3 and the line a,,b.
                        For i = 1 To .LastRow
                            Dim j As Integer = 0, lMax As Integer = 0
                            For j = .LastColumn To 1 Step -1
                                If Len(.Range(i, j).DisplayedText) > 0 Then
                                    lMax = j
                                    Exit For
                                End If
                            Next
                            If lMax > 0 Then
                                For j = 1 To lMax
                                    If j > 1 Then
                                        lStr.Append(",")
                                    End If
                                    ' Double quotes become single quotes, so wrapping a
                                    ' comma-containing field in quotes needs no escaping: 1,234 is
                                    ' written as "1,234".
                                    Dim sText As String = Replace(.Range(i, j).DisplayedText, Chr(34), "'")
                                    If InStr(sText, ",") > 0 Then
                                        lStr.Append(Chr(34)).Append(sText).Append(Chr(34))
                                    Else
                                        lStr.Append(sText)
                                    End If
                                Next
                                lStr.AppendLine()
                            End If
                        Next
                    End With
                    writeFileText(8, lFile & ".csv", lStr.ToString, -1)
                Next
            Case 4
                ' The loop count comes from apExcel2, but images come from lExcel's sheets. Names
                ' count from 1, so the first sheet goes to lFile1.jpg.
                For i = 0 To apExcel2.Worksheets.Count - 1
                    killFile(lFile & Format(i + 1, "#") & ".jpg")
                    lExcel.Worksheets(i).SaveToImage(lFile & Format(i + 1, "#") & ".jpg")
                Next

            Case 5
                ' The odsrt value stored in l is replaced in both branches below before it is
                ' used.
                Dim l As Single = CSng(getCmdAssignInt("odsrt") / 100), sFile As String
                Dim sMode As Integer
                sFile = lFile

                ' A target without ".xls" (matched in any case) takes its Excel source from
                ' apExcelFile, or else from lFile plus gDefXlsSub.
                If InStr(1, sFile, ".xls") = 0 Then
                    If Len(apExcelFile) > 0 Then
                        sFile = apExcelFile
                    Else
                        sFile = sFile & gDefXlsSub
                    End If
                End If
                ' .xlsx must be stripped before .xls, or rep.xlsx would become repx.pdf instead of
                ' rep.pdf.
                lFile = getReplace(lFile, ".xlsx", "")
                lFile = getReplace(lFile, ".xls", "")
                ' Unit modes 6, 15 and 22, or a positive xlssp, make Spire write the PDF itself.
                Select Case sUnitMode
                    Case 6, 15, 22
                        sMode = 1
                End Select
                If Val(getCmdAssign("xlssp")) > 0 Then
                    sMode = 1
                End If
                Select Case sMode
                    Case Is > 0
                        ' l is fixed at 0.9, so every sheet zoom shrinks to 90% (100 becomes 90)
                        ' before the Spire PDF save.
                        l = 0.9
                        If l <> 1 Then
                            For i = 0 To lExcel.Worksheets.Count - 1
                                lExcel.Worksheets(i).PageSetup.Zoom = lExcel.Worksheets(i).PageSetup.Zoom * l
                            Next
                        End If
                        lExcel.SaveToFile(lFile & ".pdf", FileFormat.PDF)
                    Case Else
                        l = 1

                        ' A separate local Excel instance, not apExcel, opens the spreadsheet file
                        ' and hands it to xlsConvertPdf.
                        Dim sBook As New Excel.Application
                        sBook.Application.Visible = False
                        sBook.Application.Workbooks.Open(sFile)
                        sBook.DisplayAlerts = False
                        xlsConvertPdf(sBook, lFile & ".pdf")
                        '離開EXCEL
                        sBook.Application.ActiveWorkbook.Close()
                        sBook.Quit()
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(sBook)
                End Select
            Case 8
                ' Extensions are stripped in the same order as for PDF before ".xml" is added.
                lFile = getReplace(lFile, ".xlsx", "")
                lFile = getReplace(lFile, ".xls", "")
                lExcel.SaveToFile(lFile & ".xml", 4)
            Case 9
                Dim sText As New System.Text.StringBuilder
                ' With "#", Format(0) yields an empty string, so the first sheet file has no digit
                ' in its name; with "0" it gets "0". Sheet 2 gets "1" either way.
                Dim sFile As String, sFormat As String = "0"
                sFile = lFile
                Select Case sUnitMode
                    Case 10, 16
                        sFormat = "#"
                End Select

                If InStrRev(sFile, "\") > 0 Then
                    '路徑不適用
                    sFile = Mid(sFile, InStrRev(sFile, "\") + 1)
                End If
                sText.Append("<!DOCTYPE html><html lang='zh-Hant'><title>" & sysPrint.sPageHead & "</title>")
                sText.Append("<body><style>h1{font-size:2em;}</style><div><h1>" & sysPrint.sPageHead & "</h1></div><div>")
                For i = 0 To apExcel2.Worksheets.Count - 1
                    killFile(lFile & Format(i, sFormat) & ".html")
                    lExcel.Worksheets(i).SaveToHtml(lFile & Format(i, sFormat) & ".html")
                    ' Each link loads its sheet page into the iframe through sethtml. Link labels
                    ' count from 1 while file numbers start at 0 (or blank).
                    sText.Append("<a href=""javascript: sethtml('#funid#" & Format(i, sFormat) & ".html');"">第" & Format(i + 1) & "頁</a>&nbsp;")
                Next

                Select Case sUnitMode
                    Case 10
                        sText.Append("<a href=#funid#.xls title='Excel'>XLS</a>&nbsp;")
                        sText.Append("<a href=#funid#" & Format(0, sFormat) & ".csv  title='csv' >CSV</a>&nbsp;")
                    Case 16
                        sText.Append("<a href=#funid#1.csv  title='試算表'>試算表</a>&nbsp;")
                End Select
                ' The ODS and PDF links are added in every unit mode and use the same base name.
                sText.Append("<a href=#funid#.ods title='Open document'>ODS</a>&nbsp;")
                sText.Append("<a href=""javascript: sethtml('#funid#.pdf');"" title='PDF'>PDF</a>&nbsp;")

                ' The iframe starts on the first sheet page. The script sizes it to the window
                ' height minus 56 pixels and resizes it again whenever the window is resized.
                sText.Append("</div><div><iframe id=result width=100% height=600 src=#funid#" & Format(0, sFormat) & ".html frameborder=0 scrolling=auto title='" & sysPrint.sPageHead & "'></iframe></div></body>").AppendLine
                sText.Append("<script>function resize(){document.getElementById('result').height=document.documentElement.clientHeight-56;}").AppendLine
                sText.Append("function sethtml(lurl){document.getElementById('result').src=lurl;}").AppendLine
                sText.Append("window.onresize=function(){resize();}").AppendLine
                sText.Append("resize();</script></html>").AppendLine
                Dim sHTML As String = getReplace(sText.ToString, "#funid#", sFile)
                ' The index page is written to lFile.html through the two-argument writeFileText.
                writeFileText(lFile & ".html", sHTML)
        End Select


    End Sub

End Class
