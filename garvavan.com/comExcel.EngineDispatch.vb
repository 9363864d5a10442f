' Each workbook operation here is sent to one of two back ends, chosen by xlsSpireMk: the
' Spire.Xls methods ending in SP, which work on apExcel2, or the Excel interop methods ending in
' Xls, which drive apExcel. A typical run is open, which calls openInit to reset the shared print,
' mark and line state and sets apExcelFile, then sheet, paste and page calls, then a save and
' closeLink. apExcelFile is the shared current path that open, saveSPFile, xlsSheetFileSP and
' mergeXls1 set or read. Option Compare Text makes every InStr and string "=" here
' case-insensitive, so ".XLS" or "FIXED" match their lower-case tests.
Option Compare Text

Imports Microsoft.Office.Interop
Imports Spire.Xls
Imports System.Data.SqlClient
Imports System.Math
Imports System.Runtime.InteropServices

Partial Public Class comExcel
    Inherits System.Windows.Forms.Form          'Form继承


    ''' <summary>
    ''' Merges workbooks through its own locally declared Excel instance. The first existing source
    ''' is copied to the output and opened as workbook 1; each later source is opened as workbook 2,
    ''' its sheets are copied to the end of workbook 1, and it is closed. The Boolean result is
    ''' converted to Integer, so success gives -1 (True) and failure gives 0.
    ''' </summary>
    Public Function mergeXls1(ByVal lOutFile As String, ByVal lSouList As String) As Integer
        Dim i As Integer, j As Integer, n As Integer, z As Integer
        Dim lSouFile As String, lMark As String, lSheetName As String
        Dim apExcel As Excel.Application
        apExcel = New Excel.Application
        Dim lBlcMark As String
        Dim lErrMk As Integer

        lBlcMark = ""

        '開始合併檔案
        On Error GoTo Err_Line
        Dim lList() As String

        ' Separators are normalised so that line-separated and semicolon-separated lists both
        ' work. CRLF goes first so that it yields one ";" rather than two. Example: "a.xls" CRLF
        ' "b" becomes "a.xls;b".
        lSouList = common.getReplace(lSouList, vbCrLf, vbCr)
        lSouList = common.getReplace(lSouList, vbCr, ";")
        lSouList = common.getReplace(lSouList, vbLf, ";")

        ' Empty entries, such as one left by a trailing ";", are skipped later by the Len checks.
        lList = Split(lSouList, ";")
        '20140324 未傳入欲合併的檔案名稱
        If Len(lOutFile) = 0 Then
            ' With no output name, one is derived from the first source: "合併" before its extension.
            ' Example: a.xls becomes a合併.xls.
            lOutFile = Mid(lList(0), 1, InStrRev(lList(0), ".") - 1) & "合併" & Mid(lList(0), InStrRev(lList(0), "."))
        End If
        '先刪除舊資料
        Kill(lOutFile)
        ' If the old output still has content after Kill, for instance because it is locked, the
        ' merge stops with 0 before any workbook is opened.
        If comIO.getFileLen(lOutFile) > 0 Then
            MsgBox("合併檔名無法清除! (" & lOutFile & ")")
            Return False
        End If

        ' The merged file becomes the shared current file, so later calls work on it.
        apExcelFile = lOutFile
        ' A failure from here on (the Kill above may fail harmlessly) makes the merge report 0.
        lErrMk = 0
        ' n counts only sources that exist, so the first existing entry becomes the base even when
        ' earlier entries are missing.
        n = 0
        For i = 0 To lList.Length - 1
            lSouFile = Trim(lList(i))
            ' Names are completed in two steps. A name without ".xls" gets ".xls", and if that
            ' file is absent an "x" is added. Example: "report" tries "report.xls", then
            ' "report.xlsx". "a.xlsx" already contains ".xls" and is left alone.
            If Len(lSouFile) > 0 And InStr(1, lSouFile, ".xls") = 0 Then lSouFile = lSouFile & ".xls"
            If Len(Dir(lSouFile)) = 0 And Len(lSouFile) > 0 Then lSouFile = lSouFile & "x"
            ' A name that exists in neither form is skipped without any message.
            If Len(Dir(lSouFile)) > 0 And Len(lSouFile) > 0 Then
                If n = 0 Then
                    ' The first source is copied rather than opened, so no source file is changed
                    ' by the merge. lBlcMark is empty, so the name is used as is.
                    comIO.fileCopy2(lSouFile + lBlcMark, lOutFile)
                    ' Alerts are turned off so that the later SaveAs can overwrite without a
                    ' prompt.
                    apExcel.DisplayAlerts = False
                    apExcel.Application.Workbooks.Open(lOutFile)
                Else
                    ' Only the output stays open between sources, and each source is closed at the
                    ' end of its pass, so the source just opened is always Workbooks(2).
                    apExcel.Application.Workbooks.Open((lSouFile + lBlcMark)) '20150402 .xls.xlsx若加入lBlcMark會定錯檔名
                    z = z + 1
                    For j = 1 To apExcel.Workbooks(2).Sheets.Count
                        lSheetName = apExcel.Workbooks(2).Sheets(j).name
                        If InStr(1, lSheetName, "sheet") > 0 Then
                            ' 20140428 Sheetn改名為工作表n
                        End If
                        If InStr(1, lSheetName, "工作表") > 0 Then
                        End If
                        apExcel.Workbooks(2).Sheets(j).Select()
                        ' Each sheet goes after the current last sheet, so the order is kept:
                        ' sources in list order, then sheets in their own order. Example: an
                        ' output holding Sheet1, merged with a source holding S1 and S2, ends as
                        ' Sheet1, S1, S2. Excel itself renames any copied sheet whose name is
                        ' already taken.
                        apExcel.Workbooks(2).Sheets(j).Copy(After:=apExcel.Workbooks(1).Sheets(apExcel.Workbooks(1).Sheets.Count))
                    Next
                    apExcel.Workbooks(2).Close()
                End If
                n = n + 1
            End If
        Next
        ' The first sheet is selected so that the saved file opens on it.
        apExcel.Sheets(1).Select()
        ' The file is saved in the Open XML (xlsx) format whatever extension lOutFile has.
        apExcel.Application.Workbooks(1).SaveAs(lOutFile, Excel.XlFileFormat.xlOpenXMLWorkbook)
        apExcel.Application.Workbooks(1).Close()
        apExcel.Quit()
        ' The result is taken before the release, which is clean-up and no part of the merge.
        mergeXls1 = (lErrMk = 0)
        Marshal.ReleaseComObject(apExcel)
        Exit Function
' Errors resume at the statement after the failing one, so the merge carries on and still reaches
' the save, but no longer reports success.
Err_Line:
        '20150818 我要試圖修復此檔案，會破壞檔案所以將覆蓋...
        lErrMk = 1
        Resume Next
        Return True
    End Function
    '--初始化變數
    Public Sub openInit()
        ' The ReDims below run without Preserve, so each open starts with empty page-setting
        ' arrays, indices 0 to 10.
        createLink()
        gLoginMk = 1          '防呆之刪除的時間
        xlsFirst = 0
        xlsPageSheetCnt = 0

        ReDim xlsPageMode1(10)
        ReDim xlsPageMode2(10)
        ReDim xlsPageSheet(10)
        ReDim xlsPageRight(10)
        ReDim xlsPageLeft(10)
        ReDim xlsPageFirstPage(10)

        '行號的解開Mark
        ReDim gXlsLineList(10)         '最大是10列
        curSheet = ""                  '目前所在工作表名稱

        xlsMarkList = ""
        xlsMarkRow = 0
        xlsMarkCol = 0

        excelMarkList = ""
        excelPlusRow = 0

        gXlsprintMk = 0
        '勿注解配合lEditMk.Value = CHKED
        gXlsLineCnt = 0    '20120324 bug 連續填寫第二列的資料會錯
        '正常機器的版面Excel是-4164 橫的是2
        If gXlsPageKind = 0 Then '只能執行'每個作業初始化
            ' gXlsPageKind is read from the XPAGE assignment only while it is still 0, and 0
            ' becomes -1. The first value found therefore holds for every later open.
            gXlsPageKind = Val(getCmdAssign("XPAGE"))
            If gXlsPageKind = 0 Then gXlsPageKind = -1
        End If

    End Sub
    '開啟任何項目內之Excel
    Public Overloads Sub open(lKind As Integer, lFileId As String, lExtFile As String)
        ' A blank id does nothing, not even a close. Kinds below 2 close the current link before
        ' reopening; higher kinds keep it open.
        If Len(Trim(lFileId)) = 0 Then Exit Sub
        If lKind < 2 Then Call closeLink(lKind)
        openInit()

        ' The path is resolved before dispatch, so both back ends see the same apExcelFile.
        apExcelFile = getExcelName(lFileId, lExtFile)
        If xlsSpireMk > 0 Then
            openSP(lKind, lFileId, lExtFile)
            Exit Sub
        Else
            openXls(lKind, lFileId, lExtFile)
        End If

    End Sub
    '--開啟檔案
    Public Overloads Sub open(lFile As String)
        openInit()
        If Len(lFile) = 0 Then
            lFile = common.getRandom(6) & gDefXlsSub '20100519 以前是放暫存的變數，這會讓匯入門牌時，多合併前一次匯入之檔案，改用亂數產生
        End If
        ' Turns each "\/" in the path into "\".
        lFile = common.getReplace(lFile, "\/", "\") '附件附加資料夾在\/無法開新檔

        ' For sUnitMode 3 or 6 with defXlsVer above 1, a ".xls" file is converted first. It is
        ' loaded through Spire, saved under a ".xlsx" name built through getXlsFile, and the old
        ' file is deleted. lFile then names the new file and is opened below. The test for ".xlsx"
        ' comes first because ".xlsx" also contains ".xls".
        If defXlsVer > 1 Then
            Select Case sUnitMode
                Case 3, 6  '20150313 
                    If InStr(1, lFile, ".xlsx") = 0 And InStr(1, lFile, ".xls") > 0 Then
                        Dim tmpFile = lFile
                        openSP(tmpFile)
                        lFile = common.getReplace(lFile, ".xls", ".xlsx")
                        lFile = getXlsFile(lFile, gDefXlsSub)
                        SaveSpireToFile(apExcel2, lFile)
                        comIO.killFile(tmpFile)
                    End If
            End Select
        End If

        apExcelFile = lFile
        If xlsSpireMk > 0 Then
            openSP(lFile)
            Exit Sub
        Else
            openXls(lFile)
        End If

    End Sub
    '回傳指定之工作表代號 '1:表單內容 '2:欄位說明 '3:附件內容 20120808
    Public Sub sheetDelete(ByVal lType As Integer, ByVal lOrgSheet As String)
        If xlsSpireMk > 0 Then
            sheetDeleteSP(lType, lOrgSheet)
        Else
            sheetDeleteXls(lType, lOrgSheet)
        End If
    End Sub
    Public Sub removeSheet()
        ' Uses the shared sheet list gXlsSheetList as the set to remove.
        removeSheet(gXlsSheetList)
    End Sub
    '刪除單頁的表單 使用時機:執行存入前呼叫，選取第一頁，刪除其餘所有的頁次  20120808
    Public Sub removeSheet(ByVal lXlsSheetList As String)
        If xlsSpireMk > 0 Then
            removeSheetSP(lXlsSheetList)
        Else
            removeSheetXLS(lXlsSheetList)
        End If
    End Sub
    '更新工作表名稱  20120808
    Public Sub sheetRen(ByVal lOrgSheet As String, ByVal lNewSheet As String)
        If xlsSpireMk > 0 Then
            sheetRenSP(lOrgSheet, lNewSheet)
        Else
            sheetRenXLS(lOrgSheet, lNewSheet)
        End If
    End Sub
    Public Sub sheetMove(ByVal lType As Integer, ByVal lSheetName As String)
        If xlsSpireMk > 0 Then
            sheetMoveSP(lType, lSheetName)
        Else
            sheetMoveXLS(lType, lSheetName)
        End If
    End Sub
    '20120824 增加lSheetName可以更新新頁名稱
    Public Sub sheetAdd(ByVal lType As Integer, ByVal lOrgSheet As String, ByRef lSheetName As String)
        If xlsSpireMk > 0 Then
            sheetAddSP(lType, lOrgSheet, lSheetName)
        Else
            sheetAddXls(lType, lOrgSheet, lSheetName)
        End If
    End Sub

    '執行巨集
    Public Sub run(ByVal lType As Integer, ByVal lMarcoNm As String)
        If xlsSpireMk > 0 Then
            runSP(lType, lMarcoNm)
        Else
            runXls(lType, lMarcoNm)
        End If
    End Sub
    Public Sub setSheetPage(ByVal lSheetName As String, ByVal lMode1 As Integer, ByVal lMode2 As Integer, ByVal lPage As Integer, ByVal lLeft As String, ByVal lRight As String, ByVal lFontName As String, ByVal lFontSize As Integer, ByVal lFontBold As Integer)
        '設定:每頁保留表頭列,不縮放比例，改成頁面符合A4大小
        '20120713 改
        If xlsSpireMk > 0 Then
            ' This overload always passes "&p", the Excel page-number field, as the page text.
            setSheetPageSP(lSheetName, lMode1, lMode2, lPage, lLeft, lRight, lFontName, lFontSize, lFontBold, "&p")
        Else
            setSheetPageXls(lSheetName, lMode1, lMode2, lPage, lLeft, lRight, lFontName, lFontSize, lFontBold, "&p")
        End If
    End Sub
    '-------------------以下為xls印表單分頁應用---------------------------------
    Public Sub setSheetPage(ByVal lSheetName As String, ByVal lMode1 As Integer, ByVal lMode2 As Integer, ByVal lPage As Integer, ByVal lLeft As String, ByVal lRight As String, ByVal lFontName As String, ByVal lFontSize As Integer, ByVal lFontBold As Integer, ByVal lPrtPage As String)
        Dim i As Integer, j As Integer, lCh As String
        Dim lNewPrtPage As String
        '20170410 
        If InStr(lPrtPage, "&") > 0 Or Len(lPrtPage) = 0 Then
            lNewPrtPage = lPrtPage
        Else
            For i = 1 To Len(lPrtPage)
                lCh = Mid(lPrtPage, i, 1)
                If lCh = "#" Or lCh = "0" Or lCh = "," Then
                    If j = 0 Then lNewPrtPage = lNewPrtPage + "&p" '根要有一個&p 20150820
                    j = 1
                Else
                    lNewPrtPage = lNewPrtPage + Mid(lPrtPage, i, 1)
                End If
            Next
        End If

        '20170410 '設定:每頁保留表頭列,不縮放比例，改成頁面A4大小
        If xlsSpireMk > 0 Then
            setSheetPageSP(lSheetName, lMode1, lMode2, lPage, lLeft, lRight, lFontName, lFontSize, lFontBold, lNewPrtPage)
        Else
            setSheetPageXls(lSheetName, lMode1, lMode2, lPage, lLeft, lRight, lFontName, lFontSize, lFontBold, lNewPrtPage)
        End If

    End Sub
    '設定頁首與頁尾
    Public Sub setSheetHeader(ByVal lType As Integer, ByVal lPageMode1 As Integer, ByVal lPageMode2 As Integer, ByVal lSheetName As String, ByVal lMark As String, ByVal lsouContent As String, ByVal lFontName As String, ByVal lFontSize As Integer, ByVal lFontBold As Integer)
        If xlsSpireMk > 0 Then
            setSheetHeaderSP(lType, lPageMode1, lPageMode2, lSheetName, lMark, lsouContent, lFontName, lFontSize, lFontBold)
        Else
            setSheetHeaderXls(lType, lPageMode1, lPageMode2, lSheetName, lMark, lsouContent, lFontName, lFontSize, lFontBold)
        End If
    End Sub
    ''' <summary>
    ''' The position and data arguments are ByRef, so any change the chosen back end makes to them
    ''' reaches the caller.
    ''' </summary>
    Public Function pastData(ByVal lKind As Integer, ByVal lSheetNm As String, ByRef lCol As Integer, ByRef lRow As Integer, ByRef lCol2 As Integer, ByRef lRow2 As Integer, ByRef lData As String) As Integer
        If xlsSpireMk > 0 Then
            pastData = pastDataSP(lKind, lSheetNm, lCol, lRow, lCol2, lRow2, lData)
        Else
            pastData = pastDataXls(lKind, lSheetNm, lCol, lRow, lCol2, lRow2, lData)
        End If
    End Function
    Public Function mergeXls(ByVal lOutFile As String, ByVal lSouList As String) As Integer
        ' sUnitMode 1 always merges through Excel interop, even when the Spire back end is
        ' selected.
        Select Case sUnitMode
            Case 1
                mergeXls = mergeXls1(lOutFile, lSouList)
            Case Else
                If xlsSpireMk > 0 Then
                    mergeXls = mergeSP(lOutFile, lSouList)
                Else
                    mergeXls = mergeXls1(lOutFile, lSouList)
                End If
        End Select
    End Function
    '--顯示Excel檔案
    Public Sub xlsShow(ByVal lKind As Integer)
        If xlsSpireMk > 0 Then
            xlsShowSp(lKind)
        Else
            xlsShowXls(lKind)
        End If
    End Sub
    '--顯示Excel檔案
    Public Sub xlsShow(ByVal lKind As Integer, ByVal lXlsFile As String, ByVal lOrgFile As String)
        If xlsSpireMk > 0 Then
            xlsShowSp(lKind, lXlsFile, lOrgFile)
        Else
            xlsShowXls(lKind, lXlsFile, lOrgFile)
        End If
    End Sub
    ''' <summary>
    ''' 依工作表分存檔案 (Spire): 檔名中的 "%" 換成工作表名稱 (未指定時加在檔名前), 有密碼時保護工作表。
    ''' </summary>
    Public Sub xlsSheetFileSP(lKind As Integer, ByVal lFileNm As String, ByVal lPwd As String)
        Dim lFile As String, lIdx As Integer, lSheet As Workbook
        On Error Resume Next
        lFile = lFileNm
        ' Without a name, a random one with the default extension is used. A name with no ":" or
        ' "/" is placed under the output path.
        If Len(lFile) = 0 Then lFile = getRandom(3) & getDefXls()
        If InStr(lFile, ":") = 0 AndAlso InStr(lFile, "/") = 0 Then lFile = getOutPath() & lFile
        ' Without a "%" placeholder, one is put before the file name. Example: "c:\out\a.xls"
        ' becomes "c:\out\%_a.xls", and a sheet named Sales is then written to
        ' "c:\out\Sales_a.xls".
        If InStr(1, lFile, "%") = 0 Then lFile = getReplace(lFile, System.IO.Path.GetFileName(lFile), "%_" & System.IO.Path.GetFileName(lFile))
        ' The in-memory workbook is saved first, so each reload below sees its current content.
        ' Its format follows apExcelFile: 2013 if the name holds ".xlsx", otherwise 97-2003.
        apExcel2.SaveToFile(apExcelFile, If(InStr(1, apExcelFile, ".xlsx") > 0, FileFormat.Version2013, FileFormat.Version97to2003))
        ' For each sheet, a fresh copy is loaded and every other sheet is removed. Removal runs
        ' from the last index down, so the indices still to be checked do not shift.
        For lIdx = 0 To apExcel2.Worksheets.Count - 1
            lSheet = New Workbook
            lSheet.LoadFromFile(apExcelFile)
            For j = lSheet.Worksheets.Count - 1 To 0 Step -1
                If j <> lIdx Then lSheet.Worksheets.Remove(j)
            Next
            If Len(lPwd) > 0 Then lSheet.Protect(lPwd, True, True)
            ' The output format follows lFile's extension, not apExcelFile's.
            lSheet.SaveToFile(getReplace(lFile, "%", apExcel2.Worksheets(lIdx).Name), If(InStr(1, lFile, ".xlsx") > 0, FileFormat.Version2013, FileFormat.Version97to2003))
        Next
    End Sub
    '20160802 設定表單檔案的密碼
    Public Sub xlsSheetFile(lKind As Integer, ByVal lFileNm As String, ByVal lPwd As String)
        If xlsSpireMk > 0 Then
            xlsSheetFileSP(lKind, lFileNm, lPwd)
        Else
            xlsSheetFileXls(lKind, lFileNm, lPwd)
        End If
    End Sub
    '20160822 設定spire.xls.excel及paster.xls.excel之密碼
    Public Sub xlsSetPwd(lKind As Integer, ByVal lPwd As String)
        If xlsSpireMk > 0 Then
            xlsSetPwdSP(lKind, lPwd)
        Else
            xlsSetPwdXls(lKind, lPwd)
        End If
    End Sub
    '--關閉Excel
    Public Sub closeLink(lKind As Integer)
        If xlsSpireMk > 0 Then
            closeLinkSP(lKind)
            ' Kind 99 or above also ends the interop instance, even though the Spire back end is
            ' active.
            If lKind >= 99 Then '關閉
                If Not IsNothing(apExcel) Then
                    ' As in closeLinkXls: a failing Quit or release (an instance already released after
                    ' a save, or the Excel stand-in, which is no COM object) does not stop the close.
                    On Error Resume Next
                    apExcel.Quit()
                    Marshal.ReleaseComObject(apExcel)
                    ' Clearing the reference makes a second close skip the IsNothing block.
                    apExcel = Nothing
                End If
            End If
        Else
            closeLinkXls(lKind)
        End If
    End Sub
    Public Sub HideRow(ByVal lSheet As String, ByVal lRowF As Integer, ByVal lRowT As Integer, ByVal lMark As Integer)
        If xlsSpireMk > 0 Then
            HideRowSP(lSheet, lRowF, lRowT, lMark)
        Else
            HideRowXls(lSheet, lRowF, lRowT, lMark)
        End If
    End Sub
    ''' <summary>
    ''' Hides rows lRowF through lRowT inclusive on the sheet named lSheetName. When lRowF is
    ''' greater than lRowT, the loop does nothing.
    ''' </summary>
    Public Sub HideRowSP(ByVal lSheetName As String, ByVal lRowF As Integer, ByVal lRowT As Integer, ByVal lMark As Integer)
        Dim i As Integer
        Dim worksheet As Worksheet = apExcel2.Worksheets.Item(lSheetName)
        For i = lRowF To lRowT
            worksheet.HideRow(i)
        Next
        worksheet = Nothing
    End Sub
    Public Sub HideRowXls(ByVal lSheet As String, ByVal lRowF As Integer, ByVal lRowT As Integer, ByVal lMark As Integer)
        '20100119 "&"排除範圍
        On Error Resume Next
        ' Builds a row address such as "3:7" from lRowF=3 and lRowT=7 and selects it. The nonzero
        ' or zero lMark then hides or unhides every row in the selection. An unknown sheet name is
        ' ignored under Resume Next.
        apExcel.Application.Sheets(lSheet).Rows(Format(lRowF, "0") + ":" + Format(lRowT, "0")).Select()
        apExcel.Selection.EntireRow.Hidden = lMark
    End Sub
    ''' <summary>
    ''' The extension follows defXlsVer: 1 saves as .xls, anything else as .xlsx. lFile holds the
    ''' other-format name, which is deleted so that only one copy remains. Example: with defXlsVer
    ''' 2, "a.xls" becomes "a.xlsx" and "a.xls" is deleted. If the name is already "a.xlsx", a stale
    ''' "a.xls" is still deleted.
    ''' </summary>
    Public Sub saveSPFile()
        Dim lFile As String
        If defXlsVer = 1 Then '存為xls 
            If InStr(1, apExcelFile, ".xlsx") > 0 Then
                lFile = apExcelFile
                apExcelFile = common.getReplace(apExcelFile, ".xlsx", ".xls")
            End If
        Else
            If InStr(1, apExcelFile, ".xlsx") = 0 And InStr(1, apExcelFile, ".xls") > 0 Then
                lFile = apExcelFile
                apExcelFile = common.getReplace(apExcelFile, ".xls", ".xlsx")
            ElseIf InStr(1, apExcelFile, ".xlsx") > 0 Then
                lFile = common.getReplace(apExcelFile, ".xlsx", ".xls")
            End If
        End If
        If Len(lFile) > 0 Then
            If lFile <> apExcelFile Then
                comIO.killFile(lFile)
            End If
        End If
        saveSPFile(apExcelFile, 0)
    End Sub

    '--找出Spire.xls檔案目前未處理的有等號之公式 特例:增加是否為員工註冊mark,不一樣之外掛 20140303
    Public Sub spFileForumla(ByRef lExcel As Spire.Xls.Workbook, ByVal lKind As Integer)
        '20160729 因為故意貼文字含=,造成公式解析錯誤,所以增加不作此解析
        On Error GoTo Err_Line
        If Val(getCmdAssign("spformula")) > 0 Then Exit Sub
        Dim i As Integer, j As Integer, lVal As String, lFormulaValue As String
        Dim lFirst As String, x As Integer, lTemp As String
        Dim lCmd As String, lChk As Integer, lLast As String
        Dim l As String, lNum As String, lChg As String
        For i = 0 To lExcel.Worksheets.Count - 1
            Dim lSheet As Spire.Xls.Worksheet = lExcel.Worksheets(i)
            lExcel.Worksheets(i).Select() '故意點入 20141212
            For Each objCell As CellRange In lSheet.Cells
                If objCell.HasFormula Then
                    lChk = 0
                    lVal = objCell.Formula
                    ' Kind 1 or below takes every formula. Kind 2 or above takes only formulas
                    ' that join text with "&" and contain none of count, sum or if.
                    If lKind <= 1 OrElse lKind >= 2 AndAlso InStr(lVal, "&") > 0 AndAlso InStr(1, lVal, "count") = 0 AndAlso InStr(1, lVal, "sum") = 0 AndAlso InStr(1, lVal, "if") = 0 Then
                        If InStr(1, lVal, "fixed") > 0 Then
                            ' Each fixed(expr,n) is computed on its own and replaced by its
                            ' quoted, formatted result. Only the 10 characters after "(" are read.
                            ' Example: =FIXED(A1*2,2)&"元" with A1*2 = 1234.5 gives n=2, format
                            ' "###,###,##0.00" and the rewritten formula ="1,234.50"&"元".
                            Do While InStr(1, lVal, "fixed") > 0 '20170217 可以有多個 
                                x = InStr(1, lVal, "fixed")   '排除"双引號內的运算¨"    20160729
                                ' fixed as text with no ")" after it is no call; it is left as is.
                                If InStr(x + 1, lVal, ")") = 0 Then Exit Do
                                lFirst = Mid(lVal, 1, x - 1)
                                lLast = Mid(lVal, InStr(x + 1, lVal, ")") + 1)
                                lNum = Mid(lVal, InStr(x, lVal, "(") + 1, 10)
                                Select Case Val(Mid(lNum, InStr(lNum, ",") + 1))
                                    Case 0
                                        lChg = "###,###,##0"
                                    Case 1
                                        lChg = "###,###,##0.0"
                                    Case 2
                                        lChg = "###,###,##0.00"
                                    Case Else
                                        lChg = "###,###,##0.0000"
                                End Select
                                lNum = Mid(lNum, 1, InStr(lNum, ",") - 1)
                                lFormulaValue = Format(common.getDouble(lExcel.CaculateFormulaValue("=" & lNum)), lChg)
                                lVal = lFirst & """" & lFormulaValue & """" & lLast
                            Loop
                        End If

                        ' The rewritten formula is computed as a whole. A result containing
                        ' "invalid arguments" leaves the cell's formula as it was.
                        lFormulaValue = lExcel.CaculateFormulaValue(lVal)  '於此作要糖入的公式計算
                        If InStr(lFormulaValue, "invalid arguments") = 0 Then   '有計算錯誤者不加入內容
                            ' For formulas with mid, the quoted prefix before the first "&" is
                            ' removed once from the result. Example: ="No."&MID(A1,1,3) giving
                            ' "No.ABC" stores "ABC".
                            If InStr(1, lVal, "mid") > 0 Then
                                lTemp = lVal
                                If InStr(lTemp, "&") > 0 Then
                                    lTemp = Trim(Replace(Mid(lTemp, 2, InStr(lTemp, "&") - 2), """", ""))
                                End If
                                If Len(lTemp) > 0 Then
                                    lFormulaValue = Replace(lFormulaValue, lTemp, "", 1, 1)
                                End If
                                lChk = 1
                            End If

                            ' Any "&" join, or quotes in the result, marks the value as text and
                            ' strips the quotes. A leading "!" is also dropped from "&" results.
                            If InStr(lVal, "&") > 0 OrElse InStr(lFormulaValue, """") > 0 Then
                                lFormulaValue = Replace(lFormulaValue, """", "")
                                lChk = 1
                            End If
                            If InStr(lVal, "&") > 0 Then
                                Select Case Mid(lFormulaValue, 1, 1)
                                    Case "!"
                                        lFormulaValue = Mid(lFormulaValue, 2)
                                End Select
                            End If
                            ' A remaining non-numeric result is also stored as text.
                            If lChk = 0 AndAlso Not IsNumeric(lFormulaValue) Then lChk = 1
                            If lChk > 0 Then '有文字 &就得為文字
                                ' Assigning Text or NumberValue puts the computed constant in the
                                ' cell in place of the formula.
                                objCell.Text = lFormulaValue
                            Else
                                Select Case sUnitMode '因為公式最後若都為數字,所以註冊編號不做設定為文字,否則右下角會有提示
                                    Case 6, 22, 37
                                        objCell.Text = lFormulaValue
                                    Case Else
                                        objCell.NumberValue = CDbl(lFormulaValue)
                                End Select
                            End If
                        End If '沒有錯誤者
                    End If '有&或count
                End If
            Next
            lSheet = Nothing '釋放物件
        Next i
        Exit Sub
Err_Line:
        Resume Next
    End Sub

End Class
