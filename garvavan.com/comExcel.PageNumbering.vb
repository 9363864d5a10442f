' Manages worksheets and page headers and footers across two workbook objects: apExcel, an Excel
' Interop application, and apExcel2, selected by xlsSpireMk. Work that needs Excel itself, such as
' running a macro or clearing even-page headers, saves the workbook with saveSPFile, opens
' apExcelFile in a hidden Excel, does the work, saves and closes, then reloads the file into
' apExcel2 through openSP or LoadFromFile. setSheetPageSP writes header and footer strings on
' apExcel2 sheets, but for modes 4 and 5 it records them in the xlsPage* arrays instead. Option
' Compare Text makes every sheet-name comparison here case-insensitive.
Option Compare Text

Imports Microsoft.Office.Interop

Partial Public Class comExcel
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Selects the sheet if one with the cleaned name exists; otherwise it copies lOrgSheet to the
    ''' end, or adds a blank sheet, and names it. Errors are skipped, so a failing step leaves the
    ''' rest to run.
    ''' </summary>
    Sub sheetAddXls(ByVal lType As Integer, ByVal lOrgSheet As String, ByVal lSheetName As String)
        On Error Resume Next
        Dim I As Integer
        lSheetName = getReplace(lSheetName, "/", "-")
        lSheetName = getReplace(lSheetName, "／", "-")
        With apExcel
            ' The name is cleaned and cut before the duplicate check, so a 35-character name is
            ' matched and stored as its first 30 characters.
            If Len(lSheetName) > 30 Then lSheetName = Mid(lSheetName, 1, 30)
            For I = 1 To .Application.Sheets.Count
                ' Case-insensitive, so "SHEET1" matches an existing "Sheet1" and that sheet is
                ' reused.
                If .Sheets(I).Name = lSheetName Then
                    '同一Sheet在
                    .Sheets(I).Select()
                    Exit Sub
                End If
            Next I
            ' Only new sheets are recorded, each wrapped in commas, so two additions give ",A,,B,"
            ' and a search for ",A," matches whole names only.
            gXlsSheetList += "," & lSheetName & ","
            If Len(lOrgSheet) > 0 Then
                .Sheets(lOrgSheet).Select()
                ' The copy goes after the last sheet, so index Count is the new sheet, which is
                ' then selected and renamed.
                .Sheets(lOrgSheet).Copy(After:=.Sheets(.Application.Sheets.Count))
                .Sheets(.Application.Sheets.Count).Select()
                .Sheets(.Application.Sheets.Count).Name = lSheetName
            Else
                ' Sheets.Add makes the new sheet active, which is why ActiveSheet is the one
                ' renamed.
                .Sheets.Add() '複写なし　添加
                .ActiveSheet.Name = lSheetName
            End If
        End With
    End Sub

    ''' <summary>
    ''' xlsSpireMk = 0 counts Excel sheets; any other value counts apExcel2 worksheets.
    ''' </summary>
    Public Function getSheetCount() As Integer
        If xlsSpireMk = 0 Then
            getSheetCount = getSheetCountXLS()
        Else
            getSheetCount = getSheetCountSP()
        End If
    End Function

    Public Function getSheetCountSP() As Integer
        Return apExcel2.Worksheets.Count
    End Function

    Public Function getSheetCountXLS() As Integer
        Return apExcel.Application.Sheets.Count
    End Function

    ''' <summary>
    ''' Works only when sUnitMode is 17. An empty name exits at once, so the GarvavanRun fallback in
    ''' runXls is not reached from here.
    ''' </summary>
    Sub runSP(ByVal lType As Integer, ByVal lMarcoNm As String)
        Dim ldefMode As Integer

        If Len(lMarcoNm) = 0 Then Exit Sub
        Select Case sUnitMode
            Case 17
                ' defXlsVer is forced to 1 while Excel holds the file and restored once Excel is
                ' released.
                ldefMode = defXlsVer
                defXlsVer = 1

                saveSPFile()
                apExcel = New Excel.Application
                apExcel.Application.Visible = False
                apExcel.Application.Workbooks.Open(apExcelFile)
                apExcel.DisplayAlerts = False '警告メッセージを抑制

                runXls(1, lMarcoNm)

                ' Saving before closing puts the macro's changes into apExcelFile, which openSP
                ' then reloads.
                apExcel.Application.ActiveWorkbook.Save()
                apExcel.Application.ActiveWorkbook.Close()
                ' The Excel stand-in is no COM object: ReleaseComObject refuses it and the run goes on.
                On Error Resume Next
                apExcel.Quit()
                System.Runtime.InteropServices.Marshal.ReleaseComObject(apExcel)
                apExcel = Nothing
                defXlsVer = ldefMode

                openSP(1, apExcelFile, "")

        End Select

    End Sub

    Sub runXls(ByVal lType As Integer, ByVal lMarcoNm As String)
        On Error Resume Next
        Dim mMacro As String = lMarcoNm
        ' An empty name falls back to the workbook macro GarvavanRun. Errors are ignored, so a
        ' missing macro fails silently.
        If Len(mMacro) = 0 Then mMacro = "GarvavanRun"
        ' The macro runs only when getCmdAssignInt("MRUN") returns 0.
        If getCmdAssignInt("MRUN") = 0 Then
            apExcel.Application.Run(mMacro)
        End If
    End Sub

    Sub setSheetPage(ByVal lSheetName As String, ByVal lMode1 As Integer, ByVal lMode2 As Integer,
                     ByVal lPage As Integer, ByVal lLeft As String, ByVal lRight As String)
        ' Passes an empty font name, size 0 and bold 0, so no font prefix is built.
        setSheetPage(lSheetName, lMode1, lMode2, lPage,
                     lLeft, lRight, "", 0, 0)
    End Sub

    Sub setSheetPageClear()
        ' mMode 1 clears through apExcel, but only if it exists; 0 means apExcel2 was cleared
        ' directly; 2, chosen when xchead is nonzero, round-trips the file through Excel.
        Dim I As Integer, mMode As Integer
        mMode = 1
        If xlsSpireMk > 0 Then
            If getCmdAssignInt("xchead") = 0 Then
                If Not IsNothing(apExcel2) Then
                    ' apExcel2 worksheets are indexed from 0, Excel sheets from 1.
                    For I = 0 To apExcel2.Worksheets.Count - 1
                        With apExcel2.Worksheets(I).PageSetup
                            .CenterHeader = ""
                            .LeftHeader = ""
                            .RightHeader = ""
                            .CenterFooter = ""
                            .LeftFooter = ""
                            .RightFooter = ""
                        End With
                    Next I
                End If
                mMode = 0
            Else
                mMode = 2
            End If
        End If
        If mMode > 0 Then
            On Error Resume Next
            If mMode = 2 OrElse Not IsNothing(apExcel) Then
                If mMode = 2 Then
                    saveSPFile()
                    ' An existing Excel instance is reused rather than replaced.
                    If apExcel Is Nothing Then apExcel = New Excel.Application
                    apExcel.Application.Visible = False
                    apExcel.Application.Workbooks.Open(apExcelFile)
                    apExcel.DisplayAlerts = False '警告メッセージを抑制
                End If
                For I = 1 To apExcel.Sheets.Count
                    With apExcel.Sheets(I).PageSetup
                        .CenterHeader = ""
                        .LeftHeader = ""
                        .RightHeader = ""
                        .CenterFooter = ""
                        .LeftFooter = ""
                        .RightFooter = ""
                        ' The apExcel2 loop does not reach the even-page headers and centre
                        ' footer; they are cleared only here.
                        .EvenPage.CenterHeader.text = ""
                        .EvenPage.LeftHeader.text = ""
                        .EvenPage.rightHeader.text = ""
                        .EvenPage.Centerfooter.text = ""
                    End With
                Next
                If mMode = 2 Then
                    apExcel.Application.ActiveWorkbook.Save()
                    apExcel.Application.ActiveWorkbook.Close()
                    ' Reloads the saved file so apExcel2 holds the cleared headers.
                    apExcel2.LoadFromFile(apExcelFile)
                End If
            End If
        End If
    End Sub


    Sub setSheetPageSP(ByVal lSheetName As String, ByVal lMode1 As Integer,
                       ByVal lMode2 As Integer, ByVal lPage As Integer,
                       ByVal lLeft As String, ByVal lRight As String,
                       ByVal lFontName As String, ByVal lFontSize As Integer, ByVal lFontBold As Integer,
                       ByVal lPrt As String)
        On Error Resume Next
        Dim mFont As String = ""
        ' Builds an Excel header font prefix. For example, "Arial" with bold and size 12 gives
        ' &"Arial,粗體"&12 followed by a space; size 10 alone gives "&10 ".
        If Len(lFontName) > 0 Then mFont += lFontName
        If lFontBold Then mFont += ",粗體"
        If Len(mFont) > 0 Then mFont = "&""" & mFont & """"
        If lFontSize Then mFont += "&" & Format(lFontSize, "")
        If Len(mFont) > 0 Then mFont += " "

        With apExcel2.Worksheets(lSheetName).PageSetup
            ' Only the first call for a sheet, or a call for a sheet other than the last one, sets
            ' FirstPageNumber. Later calls for the same sheet go straight to the writing below.
            If xlsFirst = 0 OrElse xlsFirstNm <> lSheetName Then
                .FirstPageNumber = lPage
                xlsFirstNm = lSheetName
                xlsFirst = 1
                If (lMode2 >= 4) Then
                    xlsPageSheetCnt += 1
                    ' Each recorded sheet grows the arrays by one slot. The left text keeps lPrt
                    ' before lLeft, and the right text puts lRight before lPrt.
                    ReDim Preserve xlsPageMode1(xlsPageSheetCnt), xlsPageMode2(xlsPageSheetCnt),
                        xlsPageSheet(xlsPageSheetCnt), xlsPageRight(xlsPageSheetCnt),
                        xlsPageLeft(xlsPageSheetCnt), xlsPageFirstPage(xlsPageSheetCnt)
                    xlsPageMode1(xlsPageSheetCnt) = lMode1
                    xlsPageMode2(xlsPageSheetCnt) = lMode2
                    xlsPageSheet(xlsPageSheetCnt) = lSheetName
                    xlsPageFirstPage(xlsPageSheetCnt) = lPage
                    xlsPageLeft(xlsPageSheetCnt) = mFont & lPrt & lLeft
                    xlsPageRight(xlsPageSheetCnt) = mFont & lRight & lPrt
                    Select Case lMode2
                        Case 4
                            ' The stored mode follows the parity of the first page: mode 4 with
                            ' lPage 2 is stored as 5, and mode 5 with lPage 3 is stored as 4.
                            If lPage Mod 2 = 0 Then
                                xlsPageMode2(xlsPageSheetCnt) = 5
                            End If
                            Exit Sub
                        Case 5
                            If lPage Mod 2 = 1 Then
                                xlsPageMode2(xlsPageSheetCnt) = 4
                            End If
                            Exit Sub
                        Case Else
                            Exit Sub
                    End Select
                End If
            End If

            ' lMode1 1 writes headers, 2 writes footers, and 3 writes headers without lPrt. lMode2
            ' 0 or 1 picks the centre, 2 the left and 3 the right. For example, lMode1 2, lMode2
            ' 3, lRight "Page " and lPrt "&P" set RightFooter to the prefix plus "Page &P". A
            ' later lMode2 of 4 or more matches no case and writes nothing.
            Select Case lMode1
                Case 1
                    Select Case lMode2
                        Case 0, 1
                            .CenterHeader = mFont & lLeft & lPrt
                        Case 2
                            .LeftHeader = mFont & lPrt & lLeft
                        Case 3
                            .RightHeader = mFont & lRight & lPrt
                    End Select
                Case 2
                    Select Case lMode2
                        Case 0, 1
                            .CenterFooter = mFont & lLeft & lPrt
                        Case 2
                            .LeftFooter = mFont & lPrt & lLeft
                        Case 3
                            .RightFooter = mFont & lRight & lPrt
                    End Select
                Case 3
                    Select Case lMode2
                        Case 0, 1
                            .CenterHeader = mFont & lLeft
                        Case 2
                            .LeftHeader = mFont & lLeft
                        Case 3
                            .RightHeader = mFont & lRight
                    End Select
            End Select
        End With
    End Sub

End Class
