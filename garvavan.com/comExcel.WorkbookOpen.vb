' Produces spreadsheet output files from workbook content stored in table std17. It opens them
' through either the Spire.Xls library or Excel automation. read picks the extension from the
' row's filetype via getDefXlsSub, builds a unique output path with getXlsFile, and writes the
' stored content (or a template or blank workbook) to it. createLink chooses the engine from
' xlsSpireMk, and openSP or openXls loads the file into apExcel2 or apExcel; the three-argument
' openSP works from apExcelFile, which must already name the target. The members share global
' state such as defXlsVer, apExcelFile and apExcelOpen, and getDefXlsSub changes defXlsVer as a
' side effect.
Option Compare Text
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Spire.Xls
Imports Spire.Xls.Core
Imports Spire.Xls.Core.Spreadsheet
Imports Spire.Xls.Core.Spreadsheet.Collections

Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

    'limit setting

    '20200811改善無法開啟的問題

    '2021/03/20 改寫成使用Spire元件

    '開啟的sheet
    '列印時的類別
    '縮小行列時,記錄列印範圍

    '是否由windows 指令開啟
    '文件所在位址
    '2018/04/08 增加要翻譯的語系與欄位
    '2020/08/11 因為資料只有14個欄位.增加此值


    Public Function read(lType As Integer, lFunid As String,
            lFileId As String, ByRef loutFile As String) As Integer
        '功能: 自 std17 內讀取資料,再產生符合的資料
        Dim sql As String
        Dim listrow As DataRow
        Dim tcnt As Integer
        ' Errors are skipped, so a failed query leaves tcnt at its default 0 and the function
        ' falls through to writing a template or blank workbook.
        On Error Resume Next
        '2021/03/21
        getSpire()

        gXlsBColCnt = 0 '2020/08/11 加強錯誤防止

        ' The std17 lookup runs only when a function or file id is given. Quotes are doubled so an
        ' id containing ' stays inside the SQL literal.
        If Microsoft.VisualBasic.Len(lFunid) > 0 OrElse Microsoft.VisualBasic.Len(lFileId) > 0 Then
            sql = "select * from std17 where types=" + Format(lType, "0")
            If Microsoft.VisualBasic.Len(lFunid) > 0 Then
                sql = sql + " and funid='" + Replace(lFunid, "'", "''") + "' "
            End If
            sql = sql + " and fileid='" + Replace(Trim(lFileId), "'", "''") + "' "
            tcnt = tableOpen(1, 53, sql, "")
        End If
        '2021/03/22
        gDefXlsSub = getDefXls()

        ' The row's filetype overrides the default extension, e.g. filetype 2 gives .xlsm.
        If tcnt <> 0 Then
            listrow = tableGetSource(53).Rows(0)
            '2021/03/22
            gDefXlsSub = getDefXlsSub(CInt(listrow("filetype")))
        End If


        ' Naming order: a prefile command setting wins, then an empty name becomes random, then a
        ' bare name is put in the output folder; a name already holding a backslash is kept as
        ' given.
        If Microsoft.VisualBasic.Len(getCmdAssign("prefile")) > 0 Then
            '2020/08/28 要將檔名更換輸出檔名
            loutFile = getOutPath() + getCmdAssign("prefile") + getRandom(2) + gDefXlsSub
        Else
            If Microsoft.VisualBasic.Len(loutFile) = 0 Then
                loutFile = getRandom(60) & gDefXlsSub
            ElseIf InStr(loutFile, "\") = 0 Then
                loutFile = getOutPath() + loutFile + gDefXlsSub
            End If
        End If
        '2021/03/28
        loutFile = getXlsFile(loutFile, gDefXlsSub)


        '原 listnm檔
        xlsInsRow = 0  '整批顯示為 html 時,要插入的列數
        xlsInsCnt = 0  '整批顯示為 html 時,要復制的層數   
        ' Sheet bookkeeping is reset on every call, before either return, so state left by an
        ' earlier run does not carry over.
        ReDim gXlsSheetOrg(10)
        ReDim gXlsSheetNew(10)
        gXlsSheetCnt = 0
        gXlsSheetList = ""  '目前 application已開啟資料sheet list
        gxlsPrintTitle = ""
        curSheet = ""
        xlsMarkList = ""

        '不產生excel檔
        If Microsoft.VisualBasic.Len(lFunid) = 0 AndAlso Microsoft.VisualBasic.Len(lFileId) = 0 Then
            Return 0
        End If

        sql = "select content1,filetype from std17 where types=" + Format(lType, "0")
        If Microsoft.VisualBasic.Len(lFunid) > 0 Then
            sql = sql + " and funid='" + Replace(lFunid, "'", "''") + "' "
        End If
        sql = sql + " and fileid='" + Replace(Trim(lFileId), "'", "''") + "' "
        '超過 60秒即會不執行
        '2022/08/19 含不執行時亦要寫一個檔案
        If tcnt <> 0 Then
            '2023/05/06
            Dim lxlsReplaceXlsx As Integer = 0
            ' For a filetype-0 row whose name holds .xlsx, a positive sDefXlsMk swaps the name to
            ' .xls before the stored content is written, and lxlsReplaceXlsx records that a
            ' conversion back is due.
            If listrow("filetype") = 0 Then
                If InStr(1, loutFile, ".xlsx", CompareMethod.Text) > 0 Then
                    If sDefXlsMk > 0 Then
                        loutFile = getReplace(loutFile, ".xlsx", ".xls")
                        lxlsReplaceXlsx = 1
                    End If
                End If
            End If
            imageFileGen(listrow, "content1", loutFile)
            ' The .xls just written is loaded with Spire and saved under the same name plus x
            ' (r.xls becomes r.xlsx) with defXlsVer forced to 3 for the save; then the .xls is
            ' deleted and defXlsVer restored.
            If lxlsReplaceXlsx > 0 Then
                Dim xlsws As New Spire.Xls.Workbook
                Dim lsaveVer As Integer = defXlsVer
                Dim lsaveFile As String = loutFile
                xlsws.LoadFromFile(loutFile)
                loutFile += "x"
                defXlsVer = 3
                SaveSpireToFile(xlsws, loutFile)
                killFile(lsaveFile)
                defXlsVer = lsaveVer
            End If
            ' -1 tells the caller the file came from a matching std17 row; 0 means no row matched
            ' or no id was given.
            Return -1
        End If

        '產生基本檔
        If defXlsAttr > 0 Then
            ' With defXlsAttr set, the shared row with fileid defxls seeds the file.
            sql = "select content1 from std17 where  fileid='defxls' "
            tcnt = tableOpen(1, 53, sql, "")
            If tcnt <> 0 Then
                listrow = tableGetSource(53).Rows(0)
                imageFileGen(listrow, "content1", loutFile)
            End If
        End If
        ' A file under 10 bytes counts as missing, so an empty Spire workbook is saved instead; an
        ' .xls name becomes .xlsx, and defXlsVer stays at 3 afterwards.
        If getFileLen(loutFile) < 10 Then
            Dim xlsws As New Spire.Xls.Workbook
            If InStr(1, loutFile, ".xlsx", CompareMethod.Text) = 0 And InStr(1, loutFile, ".xls", CompareMethod.Text) > 0 Then
                loutFile += "x"
            End If
            defXlsVer = 3
            SaveSpireToFile(xlsws, loutFile)
        End If
        Return 0
    End Function


    '20200114
    '2021/03/26
    Shared Function getDefXls() As String
        Dim lMk As Integer = sDefXlsMk


        ' Only sDefXlsMk 1 gives .xlsx; 0, 2 or any other value gives .xls.
        Select Case lMk
            Case 1
                getDefXls = ".xlsx"
            Case Else
                getDefXls = ".xls"
        End Select

    End Function
    '20200114
    Shared Function getDefXlsSub(lType As Integer) As String
        '取得類別為 lType之預設文件附檔名
        Dim lMk As Integer
        Dim lxlsMk As Integer
        '2021/03/26
        getDefXlsSub = getDefXls()

        ' Without Spire the getDefXls extension is returned and defXlsVer is left unchanged.
        If xlsSpireMk <= 0 Then Exit Function

        Dim tType As Integer
        tType = lType


        '2021/03/28
        If tType = 0 Then
            ' Option Compare Text makes this program-id test case-insensitive. For sd4000r,
            ' sUnitMode 1 or 21 gives version 1, else 2, and sDefXlsMk 1 lifts it to 3; other
            ' programs only set 1 for unit mode 1.
            If gPgmId = "sd4000r" AndAlso defXlsVer <= 1 Then
                lMk = sUnitMode
                If lMk = 1 Or lMk = 21 Then
                    defXlsVer = 1
                Else
                    defXlsVer = 2
                End If
                lxlsMk = sDefXlsMk
                If lxlsMk = 1 Then
                    defXlsVer = 3
                End If

            Else
                '先暫時處理
                lMk = sUnitMode
                If lMk = 1 Then
                    defXlsVer = 1
                End If

            End If
        Else
            '其他程式屬 2003
            defXlsVer = 0
        End If


        ' Type 0 keeps the getDefXls result unless sDefXlsMk is 0, which gives .xls; types 1 and 2
        ' give .xlsx and .xlsm; any other value, negative included, gives .ods.
        Select Case tType
            Case 0
                If sDefXlsMk = 0 Then
                    getDefXlsSub = ".xls"
                End If
            Case 1
                getDefXlsSub = ".xlsx"
            Case 2
                getDefXlsSub = ".xlsm"
            Case Else
                getDefXlsSub = ".ods"
        End Select

    End Function
    ''' <summary>
    ''' Returns the path currently held in apExcelFile.
    ''' </summary>
    Function getXlsFile() As String
        getXlsFile = apExcelFile
    End Function


    '2021/03/28
    Shared Function getXlsFile(lOutFile As String, lDefXls As String) As String
        On Error Resume Next
        Dim lcnt As Integer = 0
        '2023/09/15 ------
        Dim ltopath As String = getPath(lOutFile)
        ' Creates the target folder before the name is tested.
        mkDir1(ltopath)
        '2023/08/21

        If InStr(1, lOutFile, lDefXls, CompareMethod.Text) = 0 Then
            ' The extension is added only if it appears nowhere in the name, so with .xls a name
            ' already ending .xlsx is left as is.
            lOutFile = lOutFile + lDefXls
        End If

        '2023/08/21  把不可接受的檔名取消
        lOutFile = getReplace(lOutFile, "?", "")
        lOutFile = getReplace(lOutFile, "*", "") '2024/02/16 由於有時會檔名? 
        lOutFile = getReplace(lOutFile, ">", "")
        lOutFile = getReplace(lOutFile, "<", "")
        lOutFile = getReplace(lOutFile, "|", "")
        ' Chr(34) is the double quote; with the five characters above it is stripped because
        ' Windows rejects them in file names.
        lOutFile = getReplace(lOutFile, Chr(34), "")

        '檔案存在則改變檔名
        killFile(lOutFile)
        ' An existing file is deleted; only if it survives does a counter go before the extension,
        ' r.xlsx then r(1).xlsx, r(2).xlsx, each deleted in turn, until getFileLen reports 0.
        Do While getFileLen(lOutFile) > 0
            If lcnt = 0 Then
                lOutFile = getReplace(lOutFile, lDefXls, "(1)" + lDefXls)
            Else
                lOutFile = getReplace(lOutFile, "(" + Format(lcnt) + ")" + lDefXls, "(" + Format(lcnt + 1) + ")" + lDefXls)
            End If
            lcnt = lcnt + 1
            killFile(lOutFile)
        Loop
        getXlsFile = lOutFile
    End Function


    ''' <summary>
    ''' Loads lFile into the Spire workbook apExcel2, creating that object if needed; when the file
    ''' does not exist, apExcel2 is reduced to one sheet and written only in the 2003 case below.
    ''' </summary>
    Sub openSP(lFile As String)
        ''開啟檔案並切換成spire
        On Error GoTo L0

        gXlsObjCnt = 0 '2020/08/31

        If apExcel2 Is Nothing Then
            createLinkSP()
        End If
        If Len(Dir(lFile)) = 0 Then
            Dim i As Integer
            ' Removing index 1 Count-1 times leaves only the first sheet, which is then renamed.
            For i = 1 To apExcel2.Worksheets.Count - 1
                apExcel2.Worksheets(1).Remove()
            Next
            apExcel2.Worksheets(0).Name = "工作表1"
            ' A workbook whose version reads 2003 but whose target name is .xlsx is saved in 2010
            ' format and reloaded so the loaded version matches the name.
            If InStr(apExcel2.Version.ToString, "2003") > 0 Then
                If InStr(1, lFile, ".xlsx", CompareMethod.Text) > 0 Then
                    apExcel2.SaveToFile(lFile, FileFormat.Version2010)
                    apExcel2.LoadFromFile(lFile)
                End If
            End If
            Exit Sub
        End If
        If InStr(1, lFile, ".csv", CompareMethod.Text) > 0 Then
            ' CSV files are parsed with a comma separator.
            apExcel2.LoadFromFile(lFile, ",")
        Else
            apExcel2.LoadFromFile(lFile)
        End If

        gXlsObjCnt = 0 '2020/08/31

        ' From here errors are skipped instead of reaching L0, which the Err check after the
        ' conversion relies on.
        On Error Resume Next
        ' Unit modes 9, 10, 11, 12, 22 and 37 leave defXlsxMk unchanged here.
        Select Case sUnitMode
            Case 9, 10, 11, 12, 22, 37
            Case Else
                If defXlsVer > 1 And defXlsxMk = 0 Then
                    defXlsxMk = 1
                End If
        End Select

        Select Case xlsSpireMk
            Case 0
            Case Is > 0
                Dim lcnt As Integer = 1
                ' Unit mode 1 programs whose id contains sdr700 keep their loaded format.
                Select Case sUnitMode
                    Case 1
                        If InStr(1, gPgmId, "sdr700", CompareMethod.Text) > 0 Then lcnt = 0
                End Select
                '根據 lcnt進行轉換成 xlsx有些暫不轉換
                If lcnt > 0 Then
                    If InStr(apExcel2.Version.ToString, "2003") > 0 Then
                        Dim lFileOri As String = lFile
                        Dim lApFile As String = apExcelFile
                        ' Example: d:\out\r.xls is saved as d:\out\r.xlsx and apExcelFile follows
                        ' it; an .xlsx name is resaved in place.
                        If InStr(1, lFile, ".xlsx", CompareMethod.Text) = 0 Then
                            lFile = getReplace(lFile, ".xls", ".xlsx")
                            apExcelFile = lFile
                        End If
                        apExcel2.SaveToFile(lFile, FileFormat.Version2010)
                        Err.Clear()
                        apExcel2.LoadFromFile(lFile)
                        ' If the converted file was not saved or will not load, the original is
                        ' loaded instead and kept, and apExcelFile names it again.
                        If Err.Number > 0 Then
                            apExcel2.LoadFromFile(lFileOri)
                            apExcelFile = lApFile
                        ElseIf InStr(1, lFileOri, ".xlsx", CompareMethod.Text) = 0 Then
                            killFile(lFileOri)
                        End If
                    End If
                End If
        End Select
        Exit Sub
' Errors before the Resume Next point show a message box and a standard E00 message, then continue
' after the failing statement.
L0:
        MsgBox(Err.Description)
        sysStdMsg("E00", "無法開啟!" & Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens or creates lFile in the Excel automation instance apExcel, which createLinkXls must
    ''' have made, and resaves it at once.
    ''' </summary>
    Sub openXls(lFile As String)
        '開啟檔案並切換成 optional
        On Error Resume Next
        apExcel.Application.Visible = False
        ' sshowMsg 0 allows Excel alerts during the open and minimizes the window at the end;
        ' other values turn alerts off and leave the window state alone.
        If sshowMsg = 0 Then
            apExcel.DisplayAlerts = True
        Else
            apExcel.DisplayAlerts = False
        End If
        apExcelFile = lFile
        ' A mixed \/ separator is collapsed to a single \.
        apExcelFile = getReplace(apExcelFile, "\/", "\")
        apExcel.Sheets(1).Range("A1").Select()
        If Len(Dir(lFile)) = 0 Then
            apExcel.Application.Workbooks.Add()
            ' A name ending in .xlsx is saved in that format, any other as a workbook-normal .xls.
            apExcel.Application.ActiveWorkbook.SaveAs(lFile, If(InStr(1, lFile, ".xlsx") > 0, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook, Microsoft.Office.Interop.Excel.XlFileFormat.xlWorkbookNormal), ,
                                            , , , Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange)
        Else
            apExcel.Application.Workbooks.Open(lFile)
            ' Alerts are turned off so the same-name SaveAs below overwrites without a prompt.
            apExcel.DisplayAlerts = False
            ' An existing file is resaved under its own name in a format chosen by Excel version:
            ' 15 and later Open XML, 12 to 14 the Excel 97-2003 binary, older versions their
            ' default.
            Select Case gExcelVer
                Case Is >= 15
                    apExcel.Application.ActiveWorkbook.SaveAs(lFile, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook, ,
                                            , , , Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange)
                Case 12 To 14
                    apExcel.Application.ActiveWorkbook.SaveAs(lFile, Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8, ,
                                            , , , Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange)
                Case Else
                    apExcel.Application.ActiveWorkbook.SaveAs(lFile, , ,
                                            , , , Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange)

            End Select

        End If
        apExcel.DisplayAlerts = False
        If sshowMsg = 0 Then
            apExcel.Application.WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMinimized
        End If
    End Sub

    Sub createLink()
        '與excel link
        '創造新的 apExcel 變數
        '2021/03/07 
        getSpire()
        ' A positive xlsSpireMk selects Spire; zero or negative selects Excel automation.
        If xlsSpireMk > 0 Then
            createLinkSP()
        Else
            createLinkXls()
        End If

    End Sub

    Sub createLinkSP()
        ' Any earlier Spire workbook is dropped, and gExcelVer gets the fixed level 20.
        apExcel2 = Nothing
        apExcel2 = New Spire.Xls.Workbook
        gExcelVer = 20

        ' apExcelOpen becomes 1 only if Err holds no error code at this point.
        If Err.Number = 0 Then apExcelOpen = 1
    End Sub

    Sub createLinkXls()
        '與excel link
        '創造新的 apExcel 變數
        apExcel = Nothing
        apExcel = New Microsoft.Office.Interop.Excel.Application
        ' gExcelVer holds Excel's version as an integer, which openXls uses to pick its save
        ' format.
        gExcelVer = getInt(apExcel.Version)
        '20171026
        Err.Clear()

        '20170802
        apExcel.Application.Visible = False
        '20170802------end
        If sshowMsg = 0 Then
            apExcel.Application.WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMinimized
        End If
        apExcel.DisplayAlerts = False

        If Err.Number = 0 Then apExcelOpen = 1
    End Sub

    ''' <summary>
    ''' Opens apExcelFile with Spire and, for kinds below 10, can write HTML frame pages beside it.
    ''' </summary>
    Sub openSP(lKind As Integer, lFileId As String, lExtFile As String)
        On Error Resume Next
        Dim apFile1 As String
        Dim openMk As Integer = 0
        apFile1 = apExcelFile
        ' A missing file is set up as a blank one-sheet workbook only for kinds up to 5; larger
        ' kinds return with nothing opened.
        If Len(Dir(apFile1)) = 0 Then
            Select Case lKind
                Case Is <= 5 'xls,htm
                    openSP(apFile1)
                Case Else
                    Exit Sub
            End Select
        Else
            If openMk = 0 Then
                openSP(apFile1)
            End If
        End If
        ' openSP may have converted the file to .xlsx under a new name.
        apFile1 = apExcelFile
        Select Case lKind
            Case Is < 10
                Err.Clear()
                apExcelOpen = 2
                ' Pages are written only when the XLSHTM command setting is positive.
                If Val(getCmdAssign("XLSHTM")) > 0 Then
                    Dim hFile As String 'Declare hFile as string
                    Dim xlsFile As String
                    Dim hFile2 As String
                    Dim hFile1 As String
                    Dim fsta As String
                    Dim fst As String
                    Dim fstitem As String
                    fsta = ""

                    xlsFile = Dir(apFile1)
                    Dim lExt As String = Mid(xlsFile, InStrRev(xlsFile, "."))
                    xlsFile = getReplace(getReplace(xlsFile, ".xlsx", ""), ".xls", "")

                    ' .xlsx is replaced before .xls, so r.xlsx gives r.htm and ritem.htm rather
                    ' than r.htmx.
                    hFile = getReplace(getReplace(apFile1, ".xlsx", ".htm"), ".xls", ".htm")
                    hFile2 = getReplace(getReplace(apFile1, ".xlsx", "item.htm"), ".xls", "item.htm")
                    ' Old pages are deleted first; deleting a missing one raises an error that
                    ' Resume Next skips.
                    Kill(hFile) 'Delete the generated file
                    Kill(hFile2) 'Delete the generated file
                    hFile1 = sPath + "xlssmp.htm"
                    FreeFile() 'Returns an Integer representing the next file number available for use by the FileOpen function
                    Err.Clear()
                    ' A template xlssmp.htm in sPath is used in place of the built-in one when it
                    ' has content.
                    fsta = readFileText(hFile1)
                    If Len(fsta) = 0 Then
                        '2012/11/09  增加 item.htm功能
                        fsta = "<html><frameset rows='35,*' frameborder='0' border='0' framespacing='0'>" + sRtnMark
                        fsta = fsta + "<frame src='#file#item.htm'  frameborder='0' border='0' framespacing='0' scrolling='no' >" + sRtnMark
                        fsta = fsta + "<frame src='#file#" + lExt + "'  frameborder='0'  border='0' framespacing='0'  scrolling='auto'>" + sRtnMark
                        fsta = fsta + "</frameset></html>" + sRtnMark

                        fsta = fsta + "#item#" + sRtnMark

                        fsta = fsta + "<html><a href='#file#" + lExt + "' target='_blank'>下載檔案請於本處按右鍵並選另存目標</a></html>"

                    End If
                    ' #file# becomes the base name without folder, so the pages refer to the
                    ' workbook and item page by name in the same folder.
                    fsta = getReplace(fsta, "#file#", xlsFile)
                    ' Text after #item# becomes the item page and text before it the main page; a
                    ' template without the marker goes wholly to the main page.
                    If InStr(1, fsta, "#item#", CompareMethod.Text) > 0 Then
                        fstitem = Mid(fsta, InStr(1, fsta, "#item#", CompareMethod.Text) + 6)
                        fsta = Mid(fsta, 1, InStr(1, fsta, "#item#", CompareMethod.Text) - 1)
                    End If
                    writeFileText(hFile, fsta) '20170630

                    writeFileText(hFile2, fstitem) '20190118
                End If
            Case Else
                ' Kinds 10 and above go to print(9) and set apExcelOpen to -1; kinds below 10 set
                ' it to 2.
                print(9)
                apExcelOpen = -1
        End Select
    End Sub


End Class
