' Prints or exports the form's workbook through one of two engines: Excel automation held in
' apExcel, or a Spire.Xls workbook held in apExcel2. Command options read through getCmdAssign
' choose the engine. printSP2 is the main entry point. It calls saveSPFile, then either opens that
' file in a new Excel instance and hands off to printXLS2, or prints or saves a PDF directly with
' Spire. printXLS2 removes placeholder markers such as "$C3$" through clearSheetMark before it
' prints. xlsShowSp and convertODS save and open the file, and can convert it to an .ods copy
' first.
Imports System.IO
Imports System.Text
Imports Spire.Xls
Partial Public Class comExcel
    Inherits System.Windows.Forms.Form
    Public Sub printSP2(ByVal lKind As Int32)
        Dim sLog As String
        On Error GoTo EndRoutine
        ' Tstamp starts as the workbook path and becomes the PDF target used by the Spire branch.
        Dim Tstamp As String = apExcelFile
        Dim Str2 As String
        Dim Str1 As String
        ' ".xlsx" must be replaced before ".xls"; in the other order "book.xlsx" would become
        ' "book.pdfx".
        Str1 = ".xlsx" : Str2 = ".pdf" : Tstamp = getReplace(Tstamp, Str1, Str2)
        Str1 = ".xls" : Str2 = ".pdf" : Tstamp = getReplace(Tstamp, Str1, Str2)
        ' sLog collects one marker per step, so the error message shows how far the routine got.
        sLog = sLog & "a"
        sheetDeleteSP(0, "")
        If defXlsTextMode > 0 Then
            convertSpireText(apExcel2)
        End If
        sLog = sLog & "b"
        saveSPFile()
        sLog = sLog & "@"
        ' A positive NPDF option stops here, after the workbook is saved and before any printing
        ' or PDF output.
        If Val(getCmdAssign("NPDF")) > 0 Then
            Exit Sub
        End If

        ' A sum of 0 means neither DODS nor xlssp is set, which selects the Excel automation
        ' route.
        Select Case Val(getCmdAssign("DODS")) + Val(getCmdAssign("xlssp"))
            Case 0
                ' Resume Next stops a failed Excel start from jumping to the handler; apExcel is
                ' left Nothing and is checked next.
                On Error Resume Next
                sLog = sLog & "f"
                apExcel = New Microsoft.Office.Interop.Excel.Application
                If apExcel Is Nothing Then
                    ' When Excel cannot be created, these switches are appended to sCommand as a
                    ' fallback.
                    sCommand = sCommand & " xlssp=1 npdf=1"
                End If
                sLog = sLog & "g"
        End Select
        On Error GoTo EndRoutine
        sLog = sLog & "c"
        ' The option sum is read again here because sCommand may have changed above.
        Select Case Val(getCmdAssign("DODS")) + Val(getCmdAssign("xlssp"))
            Case 0
                sLog = sLog & "Xls"
                apExcel.Application.Visible = False
                apExcel.Application.Workbooks.Open(apExcelFile)
                apExcel.DisplayAlerts = False             '取消警告訊息
                ' Save modes above 1 save the workbook, then save it again as Excel 8 format under
                ' a random name built by getRandom(7) and getDefXls.
                Select Case defXlsSaveMode
                    Case Is <= 1
                    Case Else
                        Tstamp = getRandom(7) & getDefXls()
                        apExcel.Application.ActiveWorkbook.Save()
                        setSleep(0.1)
                        apExcel.Application.ActiveWorkbook.SaveAs(Tstamp, Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8)
                End Select
                ' printXLS2 works on the workbook opened above; afterwards the COM object is
                ' released and apExcelFile is cleared.
                printXLS2(lKind)
                apExcel.Application.ActiveWorkbook.Close()
                apExcel.Quit()
                System.Runtime.InteropServices.Marshal.ReleaseComObject(apExcel)
                apExcel = Nothing
                apExcelFile = ""
            Case Else
                sLog = sLog & "SP"
                ' A size ratio of exactly 1 is replaced with 0.93, so by default every sheet is
                ' shrunk to 93 percent of its zoom.
                If sysPrint.comSizeRt = 1 Then
                    sysPrint.comSizeRt = 0.93
                End If
                Dim i As Int32
                Dim bWide As Int32
                bWide = 0
                For i = 0 To apExcel2.Worksheets.Count - 1
                    apExcel2.Worksheets.Item(i).PageSetup.Zoom = apExcel2.Worksheets.Item(i).PageSetup.Zoom * sysPrint.comSizeRt
                    ' Any sheet whose orientation value is not 1 sets bWide to -1, and the whole
                    ' print document is then landscape.
                    Select Case apExcel2.Worksheets.Item(i).PageSetup.Orientation
                        Case 1
                        Case Else
                            bWide = -1
                    End Select
                Next
                setPrinterSp()
                ' bWide is converted to Boolean here: -1 becomes True and 0 becomes False.
                apExcel2.PrintDocument.DefaultPageSettings.Landscape = bWide
                apExcel2.PrintDocument.PrinterSettings.PrintFileName = Tstamp
                Dim Sstr As String
                Sstr = apExcel2.PrintDocument.PrinterSettings.PrinterName
                ' The xlssp option, or a printer name containing any of the three listed
                ' substrings (case-insensitive), saves a PDF to Tstamp instead of sending the
                ' document to the printer.
                If Val(getCmdAssign("xlssp")) > 0 OrElse InStr(1, Sstr, "acrobat", vbTextCompare) > 0 OrElse InStr(1, Sstr, "Adobe", vbTextCompare) > 0 OrElse InStr(1, Sstr, "PDF", vbTextCompare) > 0 Then
                    apExcel2.SaveToFile(Tstamp, FileFormat.PDF)
                Else
                    apExcel2.PrintDocument.Print()
                End If
        End Select
        Exit Sub
EndRoutine:
        ' Resume Next continues with the line after the one that failed, so one failure does not
        ' end the routine.
        sysStdMsg("E00", "printsp2 org:" & sLog & ":" & Err.Description)
        Resume Next
    End Sub
    Public Sub printXLS2(ByVal lKind As Int32)
        ' The routine requires an Excel instance that is already open with the workbook loaded.
        If apExcel Is Nothing Then
            Exit Sub
        End If
        On Error GoTo EndRoutine
        ' Markers are removed and the sheet is centred, then A1 is selected and the workbook
        ' saved, so the output reflects the cleaned content.
        clearSheetMark(1)
        setXlsCenter()
        apExcel.Sheets(1).Range("A1").Select()
        apExcel.Application.ActiveWorkbook.Save()
        ' A default printer name containing "pdf" (any case) produces a file; any other name sends
        ' the workbook to that printer.
        If InStr(1, sysPrint.defPrinter, "pdf", vbTextCompare) > 0 Then
            If sysPrint.genPDFMk >= 0 Then
                Dim Tstamp As String
                Tstamp = apExcelFile
                Dim Str2 As String
                Dim Str1 As String
                Str1 = ".xlsx" : Str2 = ".pdf" : Tstamp = getReplace(Tstamp, Str1, Str2)
                Str1 = ".xls" : Str2 = ".pdf" : Tstamp = getReplace(Tstamp, Str1, Str2)
                ' The old PDF at the derived path is deleted before a new one is written.
                killFile(Tstamp)
                ' SPDF=2 chooses a new file in getOutPath(): named after sPageHead if set, else
                ' gPgmFunid plus 8 random characters, else 5 random characters.
                Select Case getCmdAssignInt("SPDF")
                    Case 1
                        apExcel.SaveToFile(Tstamp, FileFormat.PDF)
                    Case 2
                        If Len(sysPrint.sPageHead) > 0 Then
                            Tstamp = getOutPath() & sysPrint.sPageHead & ".pdf"
                        ElseIf Len(gPgmFunid) > 0 Then
                            Tstamp = getOutPath() & gPgmFunid & getRandom(8) & ".pdf"
                        Else
                            Tstamp = getOutPath() & getRandom(5) & ".pdf"
                        End If
                End Select
                xlsConvertPdf(apExcel, Tstamp)
            End If
        Else
            ' The fifth PrintOutEx argument is ActivePrinter, so the job goes to
            ' sysPrint.defPrinter.
            apExcel.Application.ActiveWorkbook.PrintOutEx(, , , , sysPrint.defPrinter)
        End If
        Exit Sub
EndRoutine:
        Resume Next
    End Sub
    Public Sub clearSheetMark(ByVal lKind As Int32)
        ' xlsSpireMk chooses which engine's workbook is cleaned.
        If xlsSpireMk > 0 Then
            clearSheetMarkSP(lKind)
        Else
            clearSheetMarkXls(lKind)
        End If
    End Sub
    ''' <summary>
    ''' For each marker number 1 to gXlsBColCnt, every sheet is searched for "$BFn$", "$BCn$" and
    ''' "$Cn$", and only that text is cut from the matching cells.
    ''' </summary>
    Public Sub clearSheetMarkSP(ByVal lKind As Int32)
        Dim lRow As Int32
        If apExcel2 Is Nothing Then
            Exit Sub
        End If
        Dim sr As Spire.Xls.CellRange()
        Dim Key As String
        Dim sStr As String
        Dim [cStr] As String
        Dim i As Int32
        Dim aXls As Worksheet
        For lRow = 1 To gXlsBColCnt
            For i = 0 To apExcel2.Worksheets.Count - 1
                aXls = apExcel2.Worksheets(i)
                Try
                    ' Format(lRow, "") gives the plain number, so lRow=3 builds "$BF3$".
                    Key = "$BF" & Format(lRow, "") & "$"
                    sr = aXls.FindAllString(Key, False, False)
                    For x As Int32 = 0 To sr.Length - 1
                        [cStr] = sr(x).Text
                        sStr = ""
                        sr(x).Text = getReplace([cStr], Key, sStr)
                    Next
                    Key = "$BC" & Format(lRow, "") & "$"
                    sr = aXls.FindAllString(Key, False, False)
                    For x As Int32 = 0 To sr.Length - 1
                        sStr = sr(x).Text
                        [cStr] = ""
                        sr(x).Text = getReplace(sStr, Key, [cStr])
                    Next
                    Key = "$C" & Format(lRow, "") & "$"
                    sr = aXls.FindAllString(Key, False, False)
                    For x As Int32 = 0 To sr.Length - 1
                        [cStr] = sr(x).Text
                        sStr = ""
                        sr(x).Text = getReplace([cStr], Key, sStr)
                    Next
                Catch ex As Exception

                End Try
                aXls = Nothing
            Next
        Next
        ' Both marker lists are cleared after the loops, even when gXlsBColCnt is below 1 and
        ' nothing was searched.
        excelMarkList = ""
        excelMarkListN = ""
    End Sub
    Public Sub clearSheetMarkXls(ByVal lKind As Int32)
        Dim lIdx As Integer
        If apExcel Is Nothing Then
            Exit Sub
        End If
        On Error GoTo EndRoutine
        With apExcel
            Dim lRow As Integer
            ' The first pass removes markers with ReplaceFormat:=True, which applies the style set
            ' on the next line to the cells it changes.
            .Application.ReplaceFormat.Clear()
            .Application.ReplaceFormat.Font.FontStyle = "粗體"
            For lIdx = .Application.Sheets.Count To 1 Step -1
                ' LookAt:=2 is a partial-cell match and SearchOrder:=1 searches by rows, so
                ' markers embedded in longer text are removed.
                .Sheets(lIdx).Cells.Replace(what:="$B$", Replacement:="", LookAt:=2, SearchOrder:=1, MatchCase:=False, ReplaceFormat:=True)
                .Sheets(lIdx).Cells.Replace(what:="$BA$", Replacement:="", LookAt:=2, SearchOrder:=1, MatchCase:=False, ReplaceFormat:=True)
                For lRow = 1 To gXlsBColCnt
                    .Sheets(lIdx).Cells.Replace(what:="$C" & Format(lRow, "") & "$", Replacement:="", LookAt:=2, SearchOrder:=1, MatchCase:=False, ReplaceFormat:=True)
                    .Sheets(lIdx).Cells.Replace(what:="$BF" & Format(lRow, "") & "$", Replacement:="", LookAt:=2, SearchOrder:=1, MatchCase:=False, ReplaceFormat:=True)
                    .Sheets(lIdx).Cells.Replace(what:="$BC" & Format(lRow, "") & "$", Replacement:="", LookAt:=2, SearchOrder:=1, MatchCase:=False, ReplaceFormat:=True)
                Next
            Next
            ' The replace format is reset, and a second pass repeats the removals without applying
            ' any format.
            .Application.ReplaceFormat.Clear()
            ' The loop runs from the last sheet down, so sheet 1 with A1 selected is left active
            ' when it finishes.
            For lIdx = .Application.Sheets.Count To 1 Step -1
                .Sheets(lIdx).Cells.Replace(what:="$B$", Replacement:="", LookAt:=2, SearchOrder:=1, MatchCase:=False)
                .Sheets(lIdx).Cells.Replace(what:="$BA$", Replacement:="", LookAt:=2, SearchOrder:=1, MatchCase:=False)
                For lRow = 1 To gXlsBColCnt
                    .Sheets(lIdx).Cells.Replace(what:="$C" & Format(lRow, "") & "$", Replacement:="", LookAt:=2, SearchOrder:=1, MatchCase:=False)
                    .Sheets(lIdx).Cells.Replace(what:="$BF" & Format(lRow, "") & "$", Replacement:="", LookAt:=2, SearchOrder:=1, MatchCase:=False)
                    .Sheets(lIdx).Cells.Replace(what:="$BC" & Format(lRow, "") & "$", Replacement:="", LookAt:=2, SearchOrder:=1, MatchCase:=False)
                Next
                .Sheets(lIdx).Select()
                .Sheets(lIdx).Range("A1").Select()
            Next
        End With
        ' An error jumps past this line to the label, leaving excelMarkList unchanged.
        excelMarkList = ""
EndRoutine:
    End Sub
    Overloads Shared Sub setPrinter(ByVal lXls As Microsoft.Office.Interop.Excel.Application)
        On Error Resume Next
        ' An empty default printer name leaves Excel's active printer unchanged.
        If Len(sysPrint.defPrinter) <= 0 Then
            Exit Sub
        End If
        Dim I As Int32
        For I = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            ' Err is cleared before each attempt, so Err.Number reflects only that assignment.
            Err.Clear()
            lXls.ActivePrinter = sysPrint.defPrinter
            If Err.Number = 0 Then Exit For
            Err.Clear()
            lXls.ActivePrinter = sysPrint.defPrinter & " on ne" & Format(I, "00") & ":"
            If Err.Number = 0 Then Exit For
            Err.Clear()
            lXls.ActivePrinter = "傳送至 " & sysPrint.defPrinter & " on nu" & Format(I, "0") & ":"
            If Err.Number = 0 Then Exit For
            Err.Clear()
            lXls.ActivePrinter = sysPrint.defPrinter & " on LPT" & Format(I, "0") & ":"
            If Err.Number = 0 Then Exit For
        Next
    End Sub
    Public Sub setPrinterSp()
        On Error Resume Next
        ' The Spire print document takes the name and full settings of sysPrint.PrintDefDoc; any
        ' error here is ignored.
        apExcel2.PrintDocument.PrinterSettings.PrinterName = sysPrint.PrintDefDoc.PrinterSettings.PrinterName
        apExcel2.PrintDocument.PrinterSettings = sysPrint.PrintDefDoc.PrinterSettings
        apExcel2.PrintDocument.DocumentName = sysPrint.sPageHead
    End Sub

    ''' <summary>
    ''' A column or row of 0 or less is left out, so (3,5) gives "C5" and (0,5) gives "5".
    ''' </summary>
    Shared Function getCellName(ByVal lCol As Int32, ByVal lRow As Int32) As String
        Dim sStr As New StringBuilder
        If lCol > 0 Then
            sStr.Append(getCellColName(lCol))
        End If
        If lRow > 0 Then
            sStr.Append(Format(lRow, ""))
        End If
        Return sStr.ToString
    End Function
    ''' <summary>
    ''' Worked examples: 28 gives Chr(64+1)="A" and remainder 2 gives "B", so the result is "AB". 52
    ''' is an exact multiple, so it uses Chr(63+2)="B" and then "Z", giving "BZ".
    ''' </summary>
    Shared Function getCellColName(ByVal lCol As Int32) As String
        Select Case lCol
            Case Is > 26
                If lCol Mod 26 = 0 Then
                    getCellColName = Chr(63 + Int(lCol / 26))
                    lCol = 26
                Else
                    getCellColName = Chr(64 + Int(lCol / 26))
                    lCol = lCol Mod 26
                End If
        End Select
        getCellColName = getCellColName & Chr(64 + lCol)
    End Function

    ''' <summary>
    ''' lKind 1 also deletes sheets through sheetDeleteSP and calls setTopPosSP before saving.
    ''' </summary>
    Public Sub xlsShowSp(ByVal lKind As Int32)    'lKind=0 覆寫 1另存新檔
        On Error Resume Next
        Select Case lKind
            Case 0
                saveSPFile()
            Case 1
                sheetDeleteSP(0, "")
                setTopPosSP()
                saveSPFile()
                ' The file is converted and opened only when sshowMsg is 0 or the auto option is
                ' at least 20.
                If sshowMsg = 0 OrElse getCmdAssignInt("auto") >= 20 Then
                    convertODS(apExcelFile)
                    Select Case getCmdAssignInt("DODS")
                        Case 2
                            ' DODS=2 opens the .ods copy, whose name is built with the same
                            ' .xlsx-then-.xls replacement as convertODS.
                            apShell(getReplace(getReplace(apExcelFile, ".xlsx", ".ods"), ".xls", ".ods"))
                        Case Else
                            apShell(apExcelFile)
                    End Select
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Returns the path that was produced: the source path unchanged when DODS is 0 or the name
    ''' already contains ".ods", otherwise the derived .ods path.
    ''' </summary>
    Public Function convertODS(ByVal lSouFile As String) As String
        Dim spRt As Single
        Select Case Val(getCmdAssign("DODS"))
            Case 0
                convertODS = lSouFile
                Exit Function
        End Select
        convertODS = lSouFile & ""
        With convertODS
            Dim tFile As String = convertODS
            ' The compare mode 1 makes the ".ods" check case-insensitive.
            If InStr(1, convertODS, ".ods", 1) > 0 Then
            Else
                convertODS = getReplace(convertODS, ".xlsx", ".ods")
                convertODS = getReplace(convertODS, ".xls", ".ods")
                convertODS = getReplace(convertODS, "\/", "\")
                Select Case defODSSaveMode
                    Case 1
                        Dim objDesk As Object
                        objDesk = CreateObject("com.sun.star.ServiceManager").createInstance("com.sun.star.frame.Desktop")
                        Dim strFile As String = "file:///" & getReplace(tFile, "\", "/")
                        Dim objArgs() As Object = {}
                        Dim objDoc As Object = objDesk.LoadComponentFromUrl(strFile, "_blank", 0, objArgs)
                        '另存檔
                        strFile = "file:///" & getReplace(convertODS, "\", "/")
                        objDoc.storetoURL(strFile, objArgs)
                        objDoc.Close(False)
                    Case Else
                        ' odsrt is a percentage; for example odsrt=80 gives 0.8, so a sheet zoom
                        ' of 100 becomes 80 before saving.
                        If getCmdAssignInt("odsrt") > 0 Then
                            spRt = getCmdAssignInt("odsrt") / 100
                            For i As Int32 = 0 To apExcel2.Worksheets.Count - 1
                                apExcel2.Worksheets.Item(i).PageSetup.Zoom = apExcel2.Worksheets.Item(i).PageSetup.Zoom * spRt
                            Next
                        End If
                        ' Mode 1 converts the file on disk, while this branch writes the in-memory
                        ' Spire workbook, so any zoom scaling above is included.
                        apExcel2.SaveToFile(convertODS, CType(2, FileFormat))
                End Select
            End If
        End With
    End Function
End Class
