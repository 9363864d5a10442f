' Finishes a report workbook: it saves, converts, splits into files and opens workbooks built
' either through Excel COM automation (apExcel) or through a Spire.Xls workbook (apExcel2). The
' three-argument xlsShowXls and xlsShowSp first save under the given path, delete the old file,
' update apExcelFile, and then call their one-argument overloads to act on lKind. setTopPos picks
' the per-sheet cleanup for whichever engine xlsSpireMk selects, and runs before each save.
' closeLinkSP writes the Spire workbook plus the extra outputs that command switches and sysPrint
' flags request, then moves apExcelFile into apExcelFile2. Option Compare Text makes the InStr
' extension tests ignore case.
Option Compare Text
Option Explicit On

Imports Microsoft.Office.Core
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Imports System.Windows.Forms.DataVisualization
Imports System.Windows.Forms.DataVisualization.Charting

Imports Spire.Pdf
Imports Spire.Pdf.Bookmarks
Imports Spire.Pdf.Exporting.XPS.Schema

Imports Spire.Xls
Imports Spire.Xls.Core
Imports Spire.Xls.Core.ConditionalFormats
Imports Spire.Xls.Core.Spreadsheet.Charts
Imports Spire.Xls.Core.Spreadsheet.Collections
Imports Spire.Xls.Core.Spreadsheet.HTMLExport.Options
Imports Spire.Xls.Core.Spreadsheet.Shapes
Imports Spire.Xls.Core.Spreadsheet.Chart

Partial Public Class comExcel
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' lKind 0 hides Excel, 1 finalizes the file, and 2 hides Excel only when sShowXls &gt; 0; any
  ''' other value does nothing. Because of On Error Resume Next, a failing step is skipped and the
  ''' later steps still run.
  ''' </summary>
  Public Sub xlsShowXls(ByVal lKind As Int32)
    On Error Resume Next
    'lKind = 0 : close
    'lKind = 1 : 結束
    'lKind = 2 : 中間
    If apExcel Is Nothing Then Exit Sub

    Select Case lKind
      Case 0
        apExcel.Visible = False
      Case 1
        sheetDeleteXls(0, "") '清除隱藏頁中,多於一頁
        setTopPos()
        apExcel.Application.ActiveWorkbook.Save()
        Select Case defXlsVer
          Case Is > 1
            Select Case sUnitMode
              Case 6
                Dim itmp As New Spire.Xls.Workbook()

                ' Excel must close the saved workbook first, so that Spire can reload that file,
                ' run setXlsObj on it and write it back over the same path.
                apExcel.Application.ActiveWorkbook.Close()
                If apExcel2 Is Nothing Then Call createLinkSP()
                itmp.LoadFromFile(apExcelFile)
                Call setXlsObj(itmp)
                Call SaveSpireToFile(itmp, apExcelFile)
              Case Else
                ' Example: "rpt.xls" contains ".xls" but not ".xlsx", so it is saved again as
                ' "rpt.xlsx" in OpenXML format and the .xls is deleted. A name already ending in
                ' ".xlsx" is left alone.
                If InStr(1, apExcelFile, ".xlsx") = 0 AndAlso InStr(1, apExcelFile, ".xls") > 0 Then
                  Dim idsFile As String
                  idsFile = apExcelFile
                  apExcelFile = getReplace(apExcelFile, ".xls", ".xlsx")
                  killFile(apExcelFile)
                  apExcel.Application.ActiveWorkbook.SaveAs(apExcelFile, FileFormat:=Excel.XlFileFormat.xlOpenXMLWorkbook)
                  killFile(idsFile)
                  apExcel.Application.ActiveWorkbook.Close()
                End If
            End Select
        End Select
        ' The workbook is closed before apShell opens the file, so Excel is no longer holding it.
        If sshowMsg = 0 OrElse getCmdAssignInt("auto") >= 20 Then
          If Not IsNothing(apExcel) AndAlso Not IsNothing(apExcel.Application.ActiveWorkbook) Then
            apExcel.Application.ActiveWorkbook.Close()
          End If

          If getCmdAssignInt("DODS") > 0 Then
            If apExcel2 Is Nothing Then Call createLinkSP()

            ' apShell gets the path as it was before convertODS ran, not whatever apExcelFile
            ' holds afterwards.
            Dim isysFile As String = apExcelFile
            apExcel2.LoadFromFile(apExcelFile)
            Call convertODS(apExcelFile)
            Call apShell(isysFile)
          Else
            Call apShell(apExcelFile)
          End If
        End If

      Case 2
        If sShowXls > 0 Then
          apExcel.Visible = False
        End If
    End Select
  End Sub
  ''' <summary>
  ''' Spire counterpart of the overload below. A name with neither ":" nor "/" is placed under
  ''' getOutPath() before saveSPFile writes it.
  ''' </summary>
  Public Sub xlsShowSp(ByVal lKind As Int32, ByVal lXlsFile As String, ByVal lOrgFile As String)
    Dim isysFile As String
    If Len(lXlsFile) > 0 Then
      isysFile = lXlsFile
      If InStr(isysFile, ":") = 0 AndAlso InStr(isysFile, "/") = 0 Then isysFile = getOutPath() & isysFile
      Call saveSPFile(isysFile, 0)
      ' The old file is deleted only when its path differs from the new one, so saving again under
      ' the same name never removes the result.
      If Len(lOrgFile) > 0 AndAlso lOrgFile <> isysFile Then killFile(lOrgFile)
      apExcelFile = isysFile
    End If
    Call xlsShowSp(lKind)
  End Sub

  Public Sub xlsShowXls(ByVal lKind As Int32, ByVal lXlsFile As String, ByVal lOrgFile As String)
    Dim isysFile As String
    On Error Resume Next
    'lKind = 0 : close
    'lKind = 1 : 結束
    'lKind = 2 : 中間
    If apExcel Is Nothing Then Exit Sub
    If Len(lXlsFile) > 0 Then
      Call setTopPos()
      isysFile = lXlsFile
      ' A path without ":" (or "/", this system's root) is taken as relative to the output folder.
      If InStr(isysFile, ":") = 0 AndAlso InStr(isysFile, "/") = 0 Then isysFile = getOutPath() & isysFile

      ' The format follows the extension: ".xlsx" gives OpenXML, and any other name gives the
      ' legacy xlWorkbookNormal format.
      apExcel.Application.ActiveWorkbook.SaveAs(isysFile, FileFormat:=If(InStr(1, isysFile, ".xlsx") > 0, Excel.XlFileFormat.xlOpenXMLWorkbook, Excel.XlFileFormat.xlWorkbookNormal))
      If Len(lOrgFile) > 0 AndAlso lOrgFile <> isysFile Then killFile(lOrgFile)
      apExcelFile = isysFile
    End If
    Call xlsShowXls(lKind)
  End Sub

  ''' <summary>
  ''' Splits the workbook into one file per sheet plus an index workbook of hyperlinks. A "%" in
  ''' lFileNm marks where the sheet name goes. Example: "D:\out\rpt.xlsx" with sheets A and B
  ''' becomes the pattern "D:\out\%_rpt.xlsx", which gives "D:\out\A_rpt.xlsx", "D:\out\B_rpt.xlsx"
  ''' and the index "D:\out\rpt目錄.xlsx".
  ''' </summary>
  Public Sub xlsSheetFileXls(ByVal lKind As Int32, ByVal lFileNm As String, ByVal lPwd As String)
    Dim ii As Int32, jj As Int32
    Dim is1 As String, is2 As String, jlFnmD() As String
    Dim js4 As String
    Dim iyCnt As Int32
    Dim idefXls As String

    On Error Resume Next
    Dim sheetnm() As String

    idefXls = getDefXls()

    If InStr(1, lFileNm, ".xlsx") = 0 AndAlso InStr(1, lFileNm, ".xls") > 0 Then
      idefXls = ".xls"
    Else
      idefXls = ".xlsx"
    End If
    apExcel.Application.Workbooks.Open(apExcelFile)

    is2 = lFileNm
    If Len(is2) = 0 Then is2 = getRandom(3) & getDefXls()
    If InStr(is2, ":") = 0 Then is2 = getOutPath() & is2

    If InStr(1, is2, idefXls) = 0 Then is2 = is2 & idefXls
    If InStr(1, is2, "%") = 0 Then
      is1 = System.IO.Path.GetFileName(is2)
      is2 = getReplace(is2, is1, "%_" & is1)
    End If
    ' Replacing "%" with "*" turns the pattern into a wildcard, so older outputs such as
    ' "D:\out\*_rpt.xlsx" are deleted first.
    Kill(getReplace(is2, "%", "*"))

    apExcel.DisplayAlerts = False
    With apExcel
      Call setPrinter(apExcel)

      iyCnt = .Application.Sheets.Count
      ReDim sheetnm(iyCnt)
      ReDim jlFnmD(iyCnt)
      ReDim sheetnm(iyCnt)
      ReDim jlFnmD(iyCnt)
      js4 = is2
      js4 = getReplace(js4, "%_", "")
      js4 = getReplace(js4, "%", "")
      js4 = getReplace(js4, idefXls, "目錄" & idefXls)
      For ii = 1 To iyCnt  '改檔案名
        sheetnm(ii) = .Application.Sheets(ii).name
        jlFnmD(ii) = getReplace(is2, "%", sheetnm(ii))
      Next

      .Application.ActiveWorkbook.Save()
      .Application.ActiveWorkbook.Close()
      ' Every per-sheet file starts as a full copy of the saved workbook. The loop below then
      ' trims each copy down to its own sheet.
      For ii = 1 To iyCnt
        killFile(jlFnmD(ii))
        fileCopy2(apExcelFile, jlFnmD(ii))
      Next
      killFile(js4)

      .Application.Workbooks.Add()
      .Application.ActiveWorkbook.SaveAs(js4, FileFormat:=If(idefXls = ".xlsx", Excel.XlFileFormat.xlOpenXMLWorkbook, Excel.XlFileFormat.xlWorkbookNormal))

      ' Row ii of the index gets the sheet name and a link to the bare file name that Dir returns,
      ' so the links resolve next to the index. A row whose copy is missing stays blank.
      For ii = 1 To iyCnt
        is2 = Dir(jlFnmD(ii))
        If Len(is2) > 0 Then
          .Sheets(1).Cells(ii, 1).value = sheetnm(ii)
          .Sheets(1).Hyperlinks.Add(.Sheets(1).Range((getCellName(1, ii) & ":" & getCellName(1, ii))), is2)
        End If
      Next
      .Application.ActiveWorkbook.Save()
      .Application.ActiveWorkbook.Close()

      For ii = 1 To iyCnt
        .Application.Workbooks.Open(jlFnmD(ii))

        ' Sheets are deleted from the last to the first so that the indexes not yet visited do not
        ' shift. Only sheet ii survives.
        For jj = iyCnt To 1 Step -1
          If jj <> ii Then .Application.Sheets(jj).Delete()
        Next
        If Len(lPwd) > 0 Then .ActiveWorkbook.Password = lPwd
        If lKind = 2 Then .Application.ActiveWorkbook.PrintOutEx()

        .Application.ActiveWorkbook.Save()
        ' Each file is closed unless there is only one sheet or XSHOW is set. In those cases
        ' xlsShow(1) takes over.
        If iyCnt > 1 AndAlso Val(getCmdAssign("XSHOW")) = 0 Then
          .Application.ActiveWorkbook.Close()
        Else
          xlsShow(1)
        End If
      Next
    End With
  End Sub

  Public Sub setTopPos()
    If xlsSpireMk > 0 Then
      Call setTopPosSP()
    Else
      Call setTopPosXls()
    End If
  End Sub

  Public Sub setTopPosSP()
    Dim ii As Int32, jj As Int32, ix As Int32
    Dim iy As Double

    ' XSIZ multiplies every sheet's zoom. For example, XSIZ 2 turns a zoom of 50 into 100, and 0
    ' leaves the zoom unchanged.
    iy = getCmdAssignInt("XSIZ")
    On Error GoTo L0
    ' For each sheet, the first of rows 1–6 in column A that is unmerged and taller than 0.1
    ' becomes active. If none qualifies, column B is tried, although the height test still reads
    ' column A.
    For ii = apExcel2.Worksheets.Count - 1 To 0 Step -1
      ix = 0
      For jj = 1 To 6
        If Not apExcel2.Worksheets(ii)(jj, 1).HasMerged AndAlso
            apExcel2.Worksheets(ii)(jj, 1).RowHeight > 0.1 Then
          apExcel2.Worksheets(ii)(jj, 1).Activate()
          ix = 1
          Exit For
        End If
      Next
      If ix = 0 Then
        For jj = 1 To 6
          If Not apExcel2.Worksheets(ii)(jj, 2).HasMerged AndAlso
              apExcel2.Worksheets(ii)(jj, 1).RowHeight > 0.1 Then
            apExcel2.Worksheets(ii)(jj, 2).Activate()
            ix = 1
            Exit For
          End If
        Next
      End If

      '如果縮小,放大頁面
      If iy > 0 Then
        apExcel2.Worksheets(ii).PageSetup.Zoom = apExcel2.Worksheets(ii).PageSetup.Zoom * iy
      End If
    Next
    ' Formulas are recalculated and the first sheet (Spire index 0) is left active.
    apExcel2.CalculateAllValue()
    apExcel2.Worksheets(0).Activate()
    Exit Sub

' Any error resumes at the next statement, so one failing sheet does not stop the loop.
L0:
    Resume Next
  End Sub

  Public Sub setTopPosXls()
    Dim ii As Int32
    On Error GoTo L0
    For ii = apExcel.Sheets.Count To 1 Step -1
      apExcel.Sheets(ii).range("a1").Select()
      ' When sUnitMode is 22, every cell from A1 to the used-range extent is set to Times New
      ' Roman.
      Select Case sUnitMode
        Case 22
          With apExcel.Sheets(ii)
            '把整列沒有註明者均Times New Roman
            .Range("A1:" & getCellName(.UsedRange.Columns.Count, .UsedRange.Rows.Count)).Font.Name = "Times New Roman"
          End With
      End Select
    Next

    Exit Sub
L0:
    Resume Next
  End Sub

  ''' <summary>
  ''' An empty password leaves the workbook unprotected and unsaved. Otherwise the workbook is
  ''' protected and saveSPFile writes it.
  ''' </summary>
  Public Sub xlsSetPwdSP(ByVal lKind As Int32, ByVal lPwd As String)
    If Len(lPwd) = 0 Then Exit Sub
    On Error Resume Next
    apExcel2.Protect(lPwd, False, False)
    Call saveSPFile()
  End Sub

  ''' <summary>
  ''' Sets the open password on the active Excel workbook and saves it. An empty password changes
  ''' nothing.
  ''' </summary>
  Public Sub xlsSetPwdXls(ByVal lKind As Int32, ByVal lPwd As String)
    If Len(lPwd) = 0 Then Exit Sub
    On Error Resume Next
    With apExcel.Application
      .ActiveWorkbook.Password = lPwd
      .ActiveWorkbook.Save()
    End With
  End Sub

  ''' <summary>
  ''' lKind 98 or a missing Spire workbook skips everything. Otherwise the workbook is cleaned up,
  ''' saved and converted.
  ''' </summary>
  Public Sub closeLinkSP(ByVal lKind As Int32)
    Dim is1 As String
    Dim js1 As String

    If lKind = 98 OrElse IsNothing(apExcel2) Then Exit Sub
    sheetDeleteSP(0, "")
    setTopPos()
    If Len(apExcelFile) > 0 Then
      Call saveSPFile()
      ' ".xlsx" is stripped before ".xls"; the other order would turn "rpt.xlsx" into "rptx".
      ' Example: "D:\out\rpt.xlsx" becomes the base "D:\out\rpt".
      js1 = getReplace(apExcelFile, ".ods", "")
      js1 = getReplace(js1, ".xlsx", "")
      js1 = getReplace(js1, ".xls", "")
      js1 = getReplace(js1, "\/", "\")
      ' Each output that is enabled is written from the base name, and apExcelFileP ends up
      ' holding the last one written.
      If getCmdAssignInt("opd") > 0 OrElse
          getCmdAssignInt("DODS") > 0 OrElse sysPrint.genODSMk = 1 Then
        is1 = js1 & ".ods"
        saveSpireFile(is1, 2)
        apExcelFileP = is1
      End If

      If sysPrint.genCsvMk > 0 Then
        is1 = js1
        saveSpireFile(is1, 3)
        apExcelFileP = is1
      End If

      If sysPrint.genJpgMk > 0 OrElse getCmdAssignInt("jpg") > 0 Then
        is1 = js1
        saveSpireFile(is1, 4)
        apExcelFileP = is1
      End If

      If InStr(1, sysPrint.defPrinter, "ODF") > 0 Then
        is1 = js1
        saveSpireFile(is1, 5)
        apExcelFileP = is1
      End If

      If InStr(1, sysPrint.defPrinter, "PDF") > 0 OrElse sysPrint.genPDFMk > 0 Then
        ' A negative genPDFMk suppresses this output even when the printer name contains "PDF".
        If sysPrint.genPDFMk >= 0 Then
          is1 = js1
          saveSpireFile(is1, 5)
          apExcelFileP = is1
        End If
      End If

      If InStr(1, sysPrint.defPrinter, "HTM") > 0 OrElse sysPrint.genHtmlMk > 0 Then
        is1 = js1
        saveSpireFile(is1, 9)
        apExcelFileP = is1
      End If
      ' The source file is deleted only when sUnitMode is outside the listed set and one of
      ' genODSMk/genCsvMk is 1 while the other is 0. For example, ODS=1 with CSV=0 deletes it, but
      ' ODS=1 with CSV=1 keeps it.
      If Val(getCmdAssign("XNC")) = 0 OrElse lKind >= 10 Then
        is1 = apExcelFile
        Select Case sUnitMode
          Case 2, 5, 6, 10, 12, 15, 22
          Case Else
            If sysPrint.genODSMk = 1 OrElse sysPrint.genCsvMk = 1 Then
              If sysPrint.genODSMk = 0 OrElse sysPrint.genCsvMk = 0 Then
                killFile(is1)
              End If
            End If
        End Select
      End If
      ' Clearing apExcelFile makes later calls skip this save block. The path stays available in
      ' apExcelFile2.
      apExcelFile2 = apExcelFile : apExcelFile = ""
    End If
  End Sub
End Class
