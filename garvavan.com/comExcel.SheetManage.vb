' Manages the sheets of an output workbook held either as an Excel interop object (apExcel) or as
' a Spire.Xls workbook (apExcel2), with paired SP and XLS variants for deleting, pruning,
' renaming, moving and adding sheets. Adding appends each name to the comma-wrapped gXlsSheetList,
' which the remove routines later use as a keep-list. Renaming records original/new pairs in
' gXlsSheetOrg, gXlsSheetNew and gXlsSheetCnt so a sheet is not renamed twice. closeLinkXls
' finishes a job: it saves, optionally converts to xlsx, PDF or ODS, closes or quits Excel, then
' reloads the saved file into Spire for CSV, JPG, ODF or HTML exports. Option Compare Text makes
' every "=" string comparison here case-insensitive.
Option Compare Text

Imports System.Math
Imports System.Drawing.Color
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports Renvozo.Report

'=====================================================================================================================================
'comExcel:EXCEL数表操作 
'---------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

    '进入EXCEL 

    '----EXCEL列印用 sheet增加时---------

    '========================================================================================
    '==	closeLink(int lType) 文书关闭
    '----------------------------------------------------------------------------------------
    '	引数: in	int	lKind	0:自动 1:bookclose,app.quit 2:block Quit
    '		'delete move等全部完了后save
    '	返回值:
    '	备考:
    '========================================================================================
    Public Sub closeLinkXls(lKind As Integer)
        ' Errors jump to closeXls_exit, which resumes at the next statement, so each failing step
        ' is skipped and the rest of the close sequence still runs.
        On Error GoTo closeXls_exit
        Dim wFile As String, wFileName As String
        If Not IsNothing(apExcel) Then
            wFile = ""
            ' Collapses doubled backslashes in the workbook path before it is used for saving and
            ' for deriving the output base name.
            apExcelFile = getReplace(apExcelFile, "\\", "\")
            ' With type 0 and an empty name, sheetDeleteXls only runs clearSheetMark(1), because
            ' its delete branch needs a non-empty name and type 1 or 9.
            Call sheetDeleteXls(0, "")
            Call setTopPos()
            Call setXlsCenter()
            '==,"===================================================================
            If Not IsNothing(apExcel.Application.ActiveWorkbook) Then
                ' Saving first means the reloads from apExcelFile in the Spire branch and in the
                ' export block read the current content.
                apExcel.Application.ActiveWorkbook.Save()
            End If
            ' A defXlsVer of 1 or less skips all format handling below.
            Select Case defXlsVer
                Case Is <= 1
                Case Else
                    Select Case common.sUnitMode
                        ' In unit mode 6, Excel's workbook is closed and the saved file is
                        ' reopened in a separate Spire workbook. That workbook is processed by
                        ' setXlsObj and written back to the same path.
                        Case 6
                            Dim wBook2 As New Spire.Xls.Workbook
                            apExcel.Application.ActiveWorkbook.Close
                            If apExcel2 Is Nothing Then
                                Call createLinkSP()
                            End If
                            wBook2.LoadFromFile(apExcelFile)
                            Call setXlsObj(wBook2)
                            SaveSpireToFile(wBook2, apExcelFile)
                        Case Else
                            '------------------
                            '会不同格式存在于目录下 特殊情况
                            If InStr(1, apExcelFile, ".xlsx", CompareMethod.Text) = 0 AndAlso InStr(1, apExcelFile, ".xls", CompareMethod.Text) > 0 Then
                                Dim wOrgFile As String = apExcelFile
                                apExcelFile = getReplace(apExcelFile, ".xls", ".xlsx")
                                Call killFile(apExcelFile)
                                apExcel.Application.ActiveWorkbook.SaveAs(apExcelFile, FileFormat:=Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook)
                                Call killFile(wOrgFile)
                            End If
                    End Select
                    '----
            End Select
            '========================================================================================
            wFileName = getReplace(apExcelFile, ".ods", "")
            wFileName = getReplace(wFileName, ".xlsx", "")
            wFileName = getReplace(wFileName, ".xls", "")
            wFileName = getReplace(wFileName, "\/", "\")
            ' PDF output happens only when gXlsprintMk is 0 and either the default printer name
            ' contains "pdf" or genPDFMk is positive. A negative genPDFMk suppresses it even when
            ' the printer matches.
            If gXlsprintMk = 0 Then
                If InStr(1, sysPrint.defPrinter, "PDF", CompareMethod.Text) > 0 OrElse sysPrint.genPDFMk > 0 Then
                    If sysPrint.genPDFMk >= 0 Then
                        Call xlsConvertPdf(apExcel, wFileName & ".pdf")
                    End If
                End If
            End If
            ' ODS output is requested by the "opd" command option or by genODSMk = 1.
            If getCmdAssignInt("opd") > 0 OrElse sysPrint.genODSMk = 1 Then
                If defODSSaveMode = 1 Then
                    apExcel.Application.ActiveWorkbook.Close
                    Dim loXServiceManager As Object
                    Dim loXDesktop As Object
                    Dim loUrl As String
                    Dim laArgs() As Object
                    Dim loDesktopComp As Object
                    loXServiceManager = CreateObject("com.sun.star.ServiceManager")
                    loXDesktop = loXServiceManager.createInstance("com.sun.star.frame.Desktop")
                    loUrl = "file:///" & getReplace(wFileName & ".ods", "\", "/")
                    laArgs = New Object() {}
                    loDesktopComp = loXDesktop.LoadComponentFromUrl(loUrl, "_blank", 0, laArgs)
                    loUrl = "file:///" & getReplace(apExcelFile, "\", "/")
                    loDesktopComp.storetoURL(loUrl, laArgs)
                    loDesktopComp.Close(False)
                Else
                    ' Otherwise Excel itself writes the ODS copy beside the base name.
                    apExcel.Application.ActiveWorkbook.SaveAs(wFileName & ".ods", FileFormat:=Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenDocumentSpreadsheet)
                End If
            End If
            ' The workbook is closed when the XNC option is 0 or lKind is 10 or more. Otherwise it
            ' stays open and Excel is made visible.
            If Val(common.getCmdAssign("XNC")) = 0 OrElse lKind >= 10 Then
                apExcel.Application.ActiveWorkbook.Close
                ' When lKind is above 1, Excel is also quit and its COM object released. apExcel
                ' is set to Nothing so the Nothing checks in this and the delete routines skip
                ' later work.
                If lKind > 1 Then
                    apExcel.Quit()
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(apExcel)
                    apExcel = Nothing
                End If
                ' The listed unit modes never reach killFile.
                Select Case common.sUnitMode
                    Case 2, 5, 6, 10, 12, 15, 22
                    Case Else
                        If sysPrint.genODSMk = 1 OrElse sysPrint.genCsvMk > 0 Then
                            ' Together with the outer test, killFile runs when exactly one of ODS
                            ' (genODSMk = 1) and CSV (genCsvMk > 0) is requested. When both are
                            ' requested it does not run.
                            If sysPrint.genODSMk = 0 OrElse sysPrint.genCsvMk = 0 Then
                                Call killFile(wFile)
                            End If
                        End If
                End Select
            Else
                apExcel.Visible = True
            End If
            '--------------------------
            If sysPrint.genCsvMk + sysPrint.genODSMk + sysPrint.genHtmlMk > 0 Then
                apExcel2 = New Spire.Xls.Workbook
                apExcel2.LoadFromFile(apExcelFile)
                '
                If sysPrint.genCsvMk > 0 Then
                    wFile = wFileName
                    Call saveSPFile2(apExcel2, wFile, 3)
                End If
                '
                If sysPrint.genJpgMk > 0 Then
                    wFile = wFileName
                    Call saveSPFile(wFile, 4)
                End If
                '
                If InStr(1, sysPrint.defPrinter, "ODF", CompareMethod.Text) > 0 Then
                    wFile = wFileName
                    Call saveSPFile2(apExcel2, wFile, 5)
                End If
                '
                If InStr(1, sysPrint.defPrinter, "HTM", CompareMethod.Text) > 0 OrElse sysPrint.genHtmlMk > 0 Then
                    wFile = wFileName
                    Call saveSPFile2(apExcel2, wFile, 9)
                Else
                    Exit Sub
                End If
            End If
        End If
        Exit Sub
' Shared error target: resumes after whichever statement failed.
closeXls_exit:
        Resume Next
    End Sub
    '========================================================================================
    '==	sub xlsMain(int lType, string lFunid, string lFileId)
    '----------------------------------------------------------------------------------------
    '	机能:Query set item init 
    '	返回值:
    '	备考:
    '	Call by:menu03 grid
    '========================================================================================
    Sub xlsMain(lType As Integer, lFunid As String, lFileId As String)
        ' Stores the arguments in form-level fields before readQueryData and the grid handling
        ' run.
        defType = lType
        defFunid = lFunid
        defFileId = getText(lFileId)
        '---画面消去
        ffileid.Text = getText(lFileId)
        fcname.Text = ""
        '--- 档案set值
        Call readQueryData()
        '-- grid check

        Select Case dataGrid1.RowCount
            Case 0
                Call initForm(1)
                cmdExe.Text = "新增"
                Call newForm()
                fcname.Text = getTextName(lFileId)
                fileid.Text = getText(lFileId)
                TabControl1.SelectTab(1)
            Case 1
                Call gridSetSelectAll(dataGrid1)
                rowAry = gridGetSelect(dataGrid1)
                If rowAry.curRow >= 0 Then
                    ' A zero result from fileToForm leaves the "修改" (modify) label and tab unset.
                    If fileToForm() = 0 Then
                        Exit Select
                    End If
                    '---画面set
                    ffileid.Text = getText(lFileId)
                    cmdExe.Text = "修改"
                    TabControl1.SelectTab(1)
                End If
            Case Else
        End Select
        ' The form is shown modally only when sshowMsg is 0.
        If sshowMsg = 0 Then
            Me.ShowDialog()
        End If
    End Sub
    '========================================================================================
    '==	sheetDelete 
    '----------------------------------------------------------------------------------------
    '	引数: in	Int	lType  0: lOrgSheet=""
    '	机能: sheet delete 
    '	返回值:
    '	备考:
    '========================================================================================
    Public Sub sheetDeleteSP(lType As Integer, lOrgSheet As String)
        ' Errors are ignored, so a missing sheet name is silently skipped. clearSheetMark(1) runs
        ' whenever a workbook exists, whatever lType is. A sheet is removed only for type 1 or 9
        ' with a non-empty name.
        On Error Resume Next
        If apExcel2 Is Nothing Then
            Exit Sub
        End If
        With apExcel2
            Call clearSheetMark(1)
            If Len(lOrgSheet) > 0 Then
                Select Case lType
                    Case 1, 9
                        .Worksheets.Remove(lOrgSheet)
                End Select
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same rules as sheetDeleteSP, applied to the Excel interop workbook.
    ''' </summary>
    Public Sub sheetDeleteXls(lType As Integer, lOrgSheet As String)
        On Error Resume Next
        If apExcel Is Nothing Then
            Exit Sub
        End If
        With apExcel
            Call clearSheetMark(1)
            If Len(lOrgSheet) > 0 Then
                Select Case lType
                    Case 1, 9
                        .Sheets(lOrgSheet).Delete()
                End Select
            End If
        End With
    End Sub

    ''' <summary>
    ''' Keeps only sheets whose names appear in a comma-wrapped list, comparing without regard to
    ''' case. For example ",Sum,Jan," keeps "Sum" and "Jan" and removes the rest. An empty list
    ''' removes nothing.
    ''' </summary>
    Public Sub removeSheetSP(lXlsSheetList As String)
        Dim i As Integer
        If Len(lXlsSheetList) > 0 Then
            On Error Resume Next
            ' Walks backwards over Spire's zero-based indexes so a removal never shifts a sheet
            ' that is still to be visited.
            For i = apExcel2.Worksheets.Count - 1 To 0 Step -1
                If InStr(1, lXlsSheetList, "," & apExcel2.Worksheets(i).Name & ",", CompareMethod.Text) = 0 Then
                    apExcel2.Worksheets.Remove(i)
                End If
            Next
        End If
    End Sub
    Public Sub removeSheetXLS(lXlsSheetList As String)
        Dim i As Integer
        If Len(lXlsSheetList) > 0 Then
            On Error Resume Next
            ' Excel sheets are one-based, so the backward walk runs from Count down to 1.
            For i = apExcel.Application.Sheets.Count To 1 Step -1
                If InStr(1, lXlsSheetList, "," & apExcel.Application.Sheets(i).Name & ",", CompareMethod.Text) = 0 Then
                    apExcel.Application.Sheets(i).Delete
                End If
            Next
        End If
    End Sub
    '========================================================================================
    '==	sheetRen 
    '----------------------------------------------------------------------------------------
    '	引数: in	string	lOrgSheet
    '	       in	string	lNewSheet
    '	機能:sheet replace 
    '	返回值:
    '	備考:
    '========================================================================================
    Public Sub sheetRenSP(lOrgSheet As String, lNewSheet As String)
        Dim lFlgMk As Integer, i As Integer
        Dim loFlgCnt As Integer, loNewSheet As String
        Dim LoSheetID As Integer
        On Error GoTo L1
        ' Names that differ only in case count as the same, and nothing is renamed.
        If LCase(lOrgSheet) = LCase(lNewSheet) Then
            Exit Sub
        End If
        lFlgMk = 0
        loFlgCnt = 0
        loNewSheet = lNewSheet
        LoSheetID = apExcel2.Worksheets.Count - 1
        '--------------------------------------
        For i = 0 To gXlsSheetCnt - 1
            If gXlsSheetOrg(i) = lOrgSheet Then
                lNewSheet = gXlsSheetNew(i)
                Exit Sub
            End If
        Next
        '=== sheetRen 
        Do
            lFlgMk = 0
            For i = 0 To LoSheetID
                If LCase(lNewSheet) = LCase(apExcel2.Worksheets(i).Name) Then
                    lFlgMk = 1
                    Exit For
                End If
            Next
            If lFlgMk = 0 Then
                Exit Do
            End If
            loFlgCnt = loFlgCnt + 1
            If loFlgCnt > 20 Then
                Exit Sub
            End If
            lNewSheet = loNewSheet & "(" & Format(loFlgCnt) & ")"
        Loop

        ' The rename also makes the new name the current sheet.
        apExcel2.Worksheets(lOrgSheet).Name = lNewSheet
        curSheet = lNewSheet
        '--------------------------------------
        gXlsSheetOrg(gXlsSheetCnt) = lOrgSheet
        gXlsSheetNew(gXlsSheetCnt) = lNewSheet
        gXlsSheetCnt += 1
        If gXlsSheetCnt Mod 5 = 0 Then
            ReDim Preserve gXlsSheetOrg(gXlsSheetCnt + 10)
            ReDim Preserve gXlsSheetNew(gXlsSheetCnt + 10)
        End If
        '--------------------------------------
L1:
    End Sub
    '========================================================================================
    '==	sheetRen 
    '----------------------------------------------------------------------------------------
    '	引数: in	string	lOrgSheet
    '	       in	string	lNewSheet
    '	機能:sheet replace 
    '	返回值:
    '	備考:
    '========================================================================================
    Public Sub sheetRenXLS(lOrgSheet As String, lNewSheet As String)
        Dim lFlgMk As Integer, i As Integer
        Dim loFlgCnt As Integer, loNewSheet As String, loSjNewSheet As String
        On Error Resume Next
        '---
        If LCase(lOrgSheet) = LCase(lNewSheet) Then
            For i = 1 To apExcel.Sheets.Count
                If apExcel.Sheets(i).Name = lNewSheet Then
                    apExcel.Application.Sheets(lNewSheet).Select
                    Exit Sub
                End If
            Next
            apExcel.Application.Sheets(1).Select
            lNewSheet = apExcel.Application.Sheets(1).name
        Else
            ' The counter starts at 1 and rises before use, so the first alternative here is
            ' "Jan(2)". This variant has no attempt limit.
            loFlgCnt = 1 : loNewSheet = lNewSheet
            loSjNewSheet = "," & lNewSheet & ","
            '--------------------------------------
            For i = 0 To gXlsSheetCnt - 1
                If gXlsSheetOrg(i) = lOrgSheet Then
                    lNewSheet = gXlsSheetNew(i)
                    Exit Sub
                End If
            Next
            '--------------------------------------
            Do
                lFlgMk = 0
                For i = 1 To apExcel.Sheets.Count
                    If LCase(lNewSheet) = LCase(apExcel.Sheets(i).name) Then
                        lFlgMk = 1
                        Exit For
                    End If
                Next
                If lFlgMk = 0 Then
                    Exit Do
                End If
                loFlgCnt = loFlgCnt + 1
                lNewSheet = loNewSheet & "(" & Format(loFlgCnt) & ")"
            Loop
            ' Renames, selects the sheet and makes it the current sheet, then records the pair in
            ' the same growing table used by sheetRenSP.
            apExcel.Sheets(lOrgSheet).Name = lNewSheet
            apExcel.Application.Sheets(lNewSheet).Select
            curSheet = lNewSheet
            '--------------------------------------
            gXlsSheetOrg(gXlsSheetCnt) = lOrgSheet
            gXlsSheetNew(gXlsSheetCnt) = lNewSheet
            gXlsSheetCnt += 1
            If gXlsSheetCnt Mod 5 = 0 Then
                ReDim Preserve gXlsSheetOrg(gXlsSheetCnt + 10)
                ReDim Preserve gXlsSheetNew(gXlsSheetCnt + 10)
            End If
            '--------------------------------------
        End If
    End Sub
    '========================================================================================
    '==	sheetMove 
    '----------------------------------------------------------------------------------------
    '	引数: in	int	lType
    '           In	string	lSheetName
    '	機能:sheet Move 
    '	返回值:
    '	備考:
    '========================================================================================
    Public Sub sheetMoveSP(lType As Integer, lSheetName As String)
        ' Type 1 moves the sheet to the last index (Count-1) and type 2 to index 0. Other types,
        ' or a missing name, do nothing.
        On Error Resume Next
        With apExcel2
            Select Case lType
                Case 1  '1:後ろ
                    .Worksheets(lSheetName).MoveWorksheet(apExcel2.Worksheets.Count - 1)
                Case 2  '2:最初
                    .Worksheets(lSheetName).MoveWorksheet(0)
            End Select
        End With
    End Sub
    ''' <summary>
    ''' Same as sheetMoveSP, using Excel's one-based After/Before positioning.
    ''' </summary>
    Public Sub sheetMoveXLS(lType As Integer, lSheetName As String)
        On Error Resume Next
        With apExcel
            Select Case lType
                Case 1  '1:後ろ
                    .Sheets(lSheetName).Move(After:=.Sheets(apExcel.Application.Sheets.Count))
                Case 2  '2:最初
                    .Sheets(lSheetName).Move(Before:=.Sheets(1))
            End Select
        End With
    End Sub

    '========================================================================================
    '==	sheetAdd 
    '----------------------------------------------------------------------------------------
    '	引数: in	int	lType
    '           in	string	lOrgSheet
    '	       in	string	lSheetName
    '	機能:sheet add          
    '	返回值:
    '	備考:
    '       lType >= 10:不重复追加
    '========================================================================================
    Public Sub sheetAddSP(lType As Integer, lOrgSheet As String, ByRef lSheetName As String)
        Dim i As Integer
        On Error Resume Next
        ' Replaces half-width and full-width slashes with "-", then trims the name to 30
        ' characters. The adjusted name is returned through ByRef lSheetName.
        lSheetName = getReplace(lSheetName, "/", "-")  'sheet name can'tuse charactorコード变更
        lSheetName = getReplace(lSheetName, "／", "-")  'sheet name can'tuse charactorコード变更
        With apExcel2
            lSheetName = Mid(lSheetName, 1, 30) 'PHPEXCEL only 30 space
            '---
            For i = 0 To .Worksheets.Count - 1
                If .Worksheets(i).Name = lSheetName Then
                    If lType = 1 OrElse lType = 10 Then
                        Exit Sub
                    End If
                    lSheetName = lSheetName & Format(.Worksheets.Count + 1)
                    Exit For
                End If
            Next
            ' Keeps the list in ",a,b," form so the remove routines can match ",name," exactly.
            If Len(gXlsSheetList) = 0 Then
                gXlsSheetList = ","
            End If
            gXlsSheetList = gXlsSheetList & lSheetName & ","
            '----sheet add
            If Len(lOrgSheet) > 0 Then
                .Worksheets.Add(lSheetName)
                .Worksheets(lSheetName).CopyFrom(.Worksheets(lOrgSheet))
                '----printTitle set EXCELと重なる問題
                If Len(gxlsPrintTitle) = 0 Then
                    Dim wPrintTitle As String = .Worksheets(lOrgSheet).PageSetup.PrintTitleRows
                    If Len(wPrintTitle) > 0 Then
                        If InStr(wPrintTitle, "!", CompareMethod.Text) > 0 Then
                            wPrintTitle = Mid(wPrintTitle, InStr(wPrintTitle, "!", CompareMethod.Text) + 1)
                        End If
                        If InStr(wPrintTitle, "#", CompareMethod.Text) = 0 AndAlso InStr(1, wPrintTitle, "ref", CompareMethod.Text) = 0 Then 'ERR時
                            .Worksheets(lSheetName).PageSetup.PrintTitleRows = wPrintTitle
                            gxlsPrintTitle = wPrintTitle
                        End If
                    End If
                End If
            Else
                .Worksheets.Add(lSheetName)
                ' Without a template, types 10 and above also move the new sheet to position
                ' Count.
                If lType >= 10 Then
                    .Worksheets(lSheetName).MoveWorksheet((.Worksheets.Count))
                End If
            End If
            '----------------
            If lType < 10 Then  'sheet add
                ' In unit mode 1, whenever the sheet count becomes a multiple of 3, the workbook
                ' is saved and reloaded through reLoadFile.
                Select Case common.sUnitMode
                    Case 1
                        'メモリー空き不足予防
                        If apExcel2.Worksheets.Count Mod 3 = 0 Then
                            Call reLoadFile(apExcelFile)
                        End If
                End Select
            End If
            '----------------
        End With
        Exit Sub
sheetAddSP_Err:
        Call sysStdMsg("E00", "sheetAddSP :" & Err.Description)
        Resume Next

    End Sub
    '===
    Public Sub reLoadFile(lFile As String)
        ' Saves apExcel2 to the given path, then loads that file back into the same object. Errors
        ' are ignored.
        On Error Resume Next
        SaveSpireToFile(apExcel2, lFile)
        apExcel2.LoadFromFile(lFile)
    End Sub
    Public Sub saveTempFile(lFile As String)
        ' Writes apExcel2 to the given path without reloading it.
        On Error Resume Next
        SaveSpireToFile(apExcel2, lFile)
    End Sub
End Class
'---------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
'=====================================================================================================================================
