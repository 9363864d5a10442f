Imports System.Data.SqlClient
Imports System.Reflection
Imports NPOI.SS.UserModel
Imports NPOI.HSSF.UserModel

' Excel 輸出: 表格轉 Excel, 報表範本 (std17), CSV, Excel 轉 CSV
Public Class ExcelTests
    ' 使用者 x1 登入 (資料庫連線由登入建立)
    Friend Shared Sub Login()
        LoginTests.Query("delete from std10 where userid='x1'")
        LoginTests.Query("insert into std10 (userid,username,pwd,adnm,orgid,email,status,startfunid,lmtdate,errcnt,lastlogindt,lastlogintime,lastip,cerkey,wrktext) values " &
              "('x1',N'報表','" & common.getQxeEncode(20, "Pwd#2026") & "','','A01','x1@mail.test',0,'',0,0,0,0,'','','')")
        LoginTests.TryLogin("x1", "Pwd#2026")
        ' 預設 .xls (單位別 22/37 改為 .xlsx, 不留用前一個測試的單位設定)
        common.sDefXlsMk = 0
        comExcel.defXlsVer = 1
    End Sub

    ' 測試用的工作資料夾, 並設為目前資料夾
    Private Shared Function WorkDir() As String
        ' A GUID-named folder keeps each test's files apart. Changing into it makes outputs
        ' written to relative paths land there.
        Dim lDir As String = Path.Combine(Path.GetTempPath(), "xls" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(lDir)
        ChDir(lDir)
        ' Every test that calls WorkDir starts with sshowMsg at 1. This matters because the
        ' output-dialog test leaves it at 0.
        common.sshowMsg = 1
        Return lDir
    End Function

    ''' <summary>
    ''' The grid has no row headers and no blank new-row line, so exports hold exactly the header
    ''' and three data rows.
    ''' </summary>
    Private Shared Function Grid() As DataGridView
        Dim lGrid As New DataGridView With {.RowHeadersVisible = False, .AllowUserToAddRows = False}
        lGrid.Columns.Add("item", "品名")
        lGrid.Columns.Add("qty", "數量")
        ' The menu export test expects 15 * 256 for this column. NPOI measures widths in 1/256 of
        ' a character, so 120 here comes out as 15 characters.
        lGrid.Columns(0).Width = 120
        ' Quantities are entered as text, yet the export tests read them back as numbers such as
        ' 30.0. The export therefore turns numeric text into numeric cells.
        lGrid.Rows.Add("蘋果", "12")
        lGrid.Rows.Add("香蕉", "7")
        lGrid.Rows.Add("芭樂", "30")
        Return lGrid
    End Function

    ' 程式以 getRandom(6) (工作資料夾下的 gTmpFile 加序號) 命名的輸出檔中, lBefore 之後新產生的一個
    Private Shared Function Made(lBefore As String(), lExt As String) As String
        ' Single fails the test when the call under test produced no new file or more than one.
        Return Temps(lExt).Except(lBefore).Single
    End Function

    Private Shared Function Temps(lExt As String) As String()
        ' The call is made only for what it leaves in common.gTmpFile; its return value is
        ' dropped.
        common.getRandom(6)
        ' Only the name after the last slash or backslash is kept, so "C:\t\abc" gives "abc". The
        ' search runs in the system temp folder, not in the work folder.
        Dim lName As String = common.gTmpFile.Substring(common.gTmpFile.LastIndexOfAny({"\"c, "/"c}) + 1)
        Return Directory.GetFiles(Path.GetTempPath(), lName & "*" & lExt)
    End Function

    Friend Shared Function ReadBook(lFile As String) As IWorkbook
        ' The stream is closed as soon as the workbook is built, so the file is not held open
        ' while the test reads it or while later steps rewrite it.
        Using lStream As New FileStream(lFile, FileMode.Open, FileAccess.Read)
            Return WorkbookFactory.Create(lStream)
        End Using
    End Function

    ' std17 的 Excel 範本 (content1 存 .xls 檔, filetype 0): A1 為標題
    Friend Shared Sub SeedTemplate(lType As Integer, lFileId As String)
        ' The sheet name "報表" and the title in A1 are what the template tests look up afterwards.
        Dim lBook As New HSSFWorkbook
        Dim lSheet As ISheet = lBook.CreateSheet("報表")
        lSheet.CreateRow(0).CreateCell(0).SetCellValue("月報")
        Dim lBytes As Byte()
        Using lStream As New MemoryStream
            lBook.Write(lStream)
            lBytes = lStream.ToArray
        End Using
        ' Deleting first lets the same types/fileid pair be seeded again on every run without
        ' duplicates.
        LoginTests.Query("delete from std17 where types=" & lType & " and fileid='" & lFileId & "'")
        Using lConn As New SqlConnection(LoginTests.Conn), lComm As New SqlCommand("insert into std17 (types,funid,fileid,cname,descs,clsid,wrkid,trsdt,trstime,trsuserid,filetype,content1) values (@t,'',@f,N'月報',N'',0,0,0,0,'',0,@c)", lConn)
            lComm.Parameters.Add("@t", SqlDbType.Int).Value = lType
            lComm.Parameters.Add("@f", SqlDbType.NVarChar).Value = lFileId
            ' The workbook bytes go in as an Image parameter, so binary content needs no escaping
            ' in the SQL text.
            lComm.Parameters.Add("@c", SqlDbType.Image).Value = lBytes
            lConn.Open()
            lComm.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub TemplateFromStd17IsFilledAndSavedWithPdfAndOds()
        Login()
        WorkDir()
        SeedTemplate(17, "T17")
        comExcel.xlsSpireMk = 0
        Dim lXls As New comExcel
        Dim lFile As String = ""
        ' A result of -1 means the template was found, and lFile then holds the path of the file
        ' it was written to.
        Assert.Equal(-1, lXls.read(17, "", "T17", lFile))
        lXls.open(lFile)
        Dim lSheet As String = lXls.getSheetName("")
        ' The arguments 2, 1 mean column 2, row 1, counted from 1; the value is asserted at NPOI
        ' row 0, cell 1 (B1).
        lXls.setCell(1, lSheet, 2, 1, "六月", "")
        lXls.setMerge(1, lSheet, 2, 3, 1, 1, 1)
        ' Tabs split columns and vbCr splits rows, starting at column 1, row 3. The second pasted
        ' line therefore lands at NPOI row 3, and its "7" reads back as the number 7.0.
        lXls.pastData(2, lSheet, 1, 3, "蘋果" & vbTab & "12" & vbCr & "香蕉" & vbTab & "7" & vbCr)
        ' 印表機為 PDF 時另存 .pdf, opd 設定另存 .ods (經 LibreOffice)
        Dim lCmd As String = common.sCommand
        ' The printer name and the opd switch are set only around closeLink(2) and then put back,
        ' so later tests do not save extra .pdf or .ods files.
        sysPrint.defPrinter = "Microsoft Print to PDF"
        common.sCommand = lCmd & " opd=1"
        lXls.closeLink(2)
        sysPrint.defPrinter = ""
        common.sCommand = lCmd
        ' A PDF file begins with the bytes "%PDF".
        Assert.Equal("%PDF", File.ReadAllText(Path.ChangeExtension(lFile, ".pdf")).Substring(0, 4))
        ' An .ods file is a zip archive, and its sheet text is stored in content.xml.
        Using lOds As New Compression.ZipArchive(File.OpenRead(Path.ChangeExtension(lFile, ".ods"))), lXml As New StreamReader(lOds.GetEntry("content.xml").Open)
            Assert.Contains("香蕉", lXml.ReadToEnd)
        End Using
        Dim lBook As ISheet = ReadBook(lFile).GetSheet("報表")
        Assert.Equal("六月", lBook.GetRow(0).GetCell(1).StringCellValue)
        Assert.Equal(1, lBook.NumMergedRegions)
        Assert.Equal("香蕉", lBook.GetRow(3).GetCell(0).StringCellValue)
        Assert.Equal(7.0, lBook.GetRow(3).GetCell(1).NumericCellValue)
    End Sub

    <Fact>
    Public Sub GridMenuExcelWritesHeadersRowsAndWidths()
        WorkDir()
        Dim lBefore As String() = Temps(".xlsx")
        Dim lForm As New stdForm
        Dim lGrid As DataGridView = Grid()
        lForm.Controls.Add(lGrid)
        ' The toolbar export works on the shared curGrid, not on whatever control the form holds.
        DataGridView.curGrid = lGrid
        lForm.ToolStripXls.PerformClick()
        Dim lSheet As ISheet = ReadBook(Made(lBefore, ".xlsx")).GetSheetAt(0)
        Assert.Equal("品名", lSheet.GetRow(0).GetCell(0).StringCellValue)
        Assert.Equal("芭樂", lSheet.GetRow(3).GetCell(0).StringCellValue)
        Assert.Equal(30.0, lSheet.GetRow(3).GetCell(1).NumericCellValue)
        Assert.Equal(15 * 256, lSheet.GetColumnWidth(0))
    End Sub

    <Fact>
    Public Sub GridPrintFillsTheType99TemplateThroughExcelAndSpire()
        Login()
        WorkDir()
        SeedTemplate(99, "11")
        SeedTemplate(99, "0")
        Dim lForm As New stdForm
        Dim lGrid As DataGridView = Grid()
        lForm.Controls.Add(lGrid)
        ' 輸出種類 11: Excel (std17 範本 99/11), 標頭在第 2 列
        lGrid.Print(lForm, 11, "水果", "公斤")
        ' printFileName holds the path of the last output. Template 99/11 keeps its title in row
        ' 0, the headers go in row 1, and the data fills rows 2 to 4.
        Dim lSheet As ISheet = ReadBook(lGrid.printFileName).GetSheet("報表")
        Assert.Equal("月報", lSheet.GetRow(0).GetCell(0).StringCellValue)
        Assert.Equal("數量", lSheet.GetRow(1).GetCell(1).StringCellValue)
        Assert.Equal("芭樂", lSheet.GetRow(4).GetCell(0).StringCellValue)
        Assert.Equal(30.0, lSheet.GetRow(4).GetCell(1).NumericCellValue)
        ' 輸出種類 0: Spire (範本 99/0), 標頭在第 3 列
        lGrid.PrintExcel(0, "水果", "公斤")
        lSheet = ReadBook(lGrid.printFileName).GetSheet("報表")
        ' For type 0 everything moves down one row: headers in row 2 and the first fruit in row 3.
        Assert.Equal("品名", lSheet.GetRow(2).GetCell(0).StringCellValue)
        Assert.Equal(12.0, lSheet.GetRow(3).GetCell(1).NumericCellValue)
    End Sub

    ' 表格列印的輸出對話視窗 (prtcsv=1): CSV 鈕寫出表格的 CSV; ODS 鈕之後, 呼叫端的 Excel 輸出另存 .ods
    <Fact>
    Public Sub OutputDialogCsvWritesTheGridAndOdsAddsOdsToExcelOutput()
        Login()
        WorkDir()
        SeedTemplate(99, "11")
        Dim lCmd As String = common.sCommand
        ' prtcsv=1 makes Print show the output dialog. The original command is kept in lCmd so it
        ' can be restored at the end.
        common.sCommand = lCmd & " prtcsv=1"
        common.sshowMsg = 0
        Dim lForm As New stdForm
        Dim lGrid As DataGridView = Grid()
        lForm.Controls.Add(lGrid)
        Dim lBefore As String() = Temps(".csv")
        ' 對話視窗顯示後不再顯示訊息 (開啟 CSV 檔)
        For Each lButton As String In {"cmdcsv_Click", "cmdODS_Click"}
            ' The handler is registered before Print opens the dialog. It sets sshowMsg back to 1,
            ' then presses the named button through the button's private handler.
            DialogTests.WhenShown(Of sysPrint)(Sub(lPrt)
                                                   common.sshowMsg = 1
                                                   DialogTests.Click(lPrt, lButton)
                                               End Sub)
            lGrid.Print(lForm, 0, "水果", "公斤")
            common.sshowMsg = 0
            ' The dialog's CSV quotes every field, writes one line per row with the header first,
            ' and is read as Big5.
            If lButton = "cmdcsv_Click" Then Assert.Equal({"""品名"",""數量""", """蘋果"",""12""", """香蕉"",""7""", """芭樂"",""30"""}, File.ReadAllLines(Made(lBefore, ".csv"), Text.Encoding.GetEncoding("Big5")))
        Next
        common.sCommand = lCmd
        comExcel.xlsSpireMk = 0
        Dim lXls As New comExcel, lFile As String = ""
        ' Reopening and saving a template after the ODS button was pressed shows that the button's
        ' effect reaches later Excel output too.
        lXls.read(99, "", "11", lFile)
        lXls.open(lFile)
        lXls.closeLink(2)
        ' 不留給其他測試 (ODS 標記時 Excel 輸出刪除原檔)
        sysPrint.genODSMk = 0
        Using lOds As New Compression.ZipArchive(File.OpenRead(Path.ChangeExtension(lFile, ".ods"))), lXml As New StreamReader(lOds.GetEntry("content.xml").Open)
            Assert.Contains("月報", lXml.ReadToEnd)
        End Using
    End Sub

    <Fact>
    Public Sub GridSavedAsCsv()
        Dim lDir As String = WorkDir()
        Dim lFile As String = Grid().saveCSV("水果", lDir)
        ' saveCSV has its own layout. It adds a leading quoted blank column and a trailing comma,
        ' and quotes the headers but not the data cells.
        Assert.Equal({""" "",""品名"",""數量"",", """"",蘋果,12,", """"",香蕉,7,", """"",芭樂,30,"}, File.ReadAllLines(lFile))
    End Sub

    <Fact>
    Public Sub ExcelFileToCsvThroughSpireAndExcel()
        Dim lDir As String = WorkDir()
        Dim lBook As New HSSFWorkbook
        Dim lSheet As ISheet = lBook.CreateSheet("水果")
        lSheet.CreateRow(0).CreateCell(0).SetCellValue("品名")
        lSheet.GetRow(0).CreateCell(1).SetCellValue("數量")
        lSheet.CreateRow(1).CreateCell(0).SetCellValue("蘋果,紅")
        lSheet.GetRow(1).CreateCell(1).SetCellValue(12)
        Dim lFile As String = Path.Combine(lDir, "fruit.xls")
        Using lStream As New FileStream(lFile, FileMode.Create)
            lBook.Write(lStream)
        End Using
        ' 逗號換成 $s$, 一列一行
        Assert.Equal({"品名,數量", "蘋果$s$紅,12"}, File.ReadAllLines(common.excelToCsvSP(1, lFile)))
        Assert.Equal({"品名,數量", "蘋果$s$紅,12"}, File.ReadAllLines(common.excelToCsvXls(1, lFile)))
    End Sub

    Private Shared Sub Click(lForm As Object, lName As String)
        ' The private event handler is called by name through reflection, with the form as sender.
        ' A misspelt name leaves GetMethod with Nothing, and Invoke then fails the test.
        lForm.GetType.GetMethod(lName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lForm, {lForm, EventArgs.Empty})
    End Sub

    ' Excel 範本維護: 開啟唯一符合的範本, 在 Excel 中修改後存回, 新增版本, 刪除該版本
    <Fact>
    Public Sub TemplateMaintenanceStoresEditsAndVersions()
        Login()
        WorkDir()
        ' All type-5 rows are removed so the query grids show only the rows this test creates.
        LoginTests.Query("delete from std17 where types=5")
        SeedTemplate(5, "A01")
        Dim lDlg As New sdcomExcel
        ' xlsMain returns the fileid of the single matching template and leaves it open in
        ' apExcel.
        Assert.Equal("A01", lDlg.xlsMain(5, "", "A01", Nothing))
        ' The COM indices count from 1, so Cells(2, 1) is NPOI row 1, cell 0, which is what the
        ' later read-back checks.
        lDlg.apExcel.ActiveWorkbook.Sheets(1).Cells(2, 1).Value = "改過"
        lDlg.cname.Text = "Mary's"
        Click(lDlg, "cmdExe_Click")
        Assert.Equal("Mary's", lDlg.dataGrid1.Rows(0).Cells("vcname").Value)
        ' Trim ignores any padding the cname column returns.
        Assert.Equal("Mary's", CStr(LoginTests.Query("select cname from std17 where types=5 and fileid='A01'")).Trim())
        Dim lFile As String = ""
        Assert.Equal(-1, New comExcel().read(5, "", "A01", lFile))
        Assert.Equal("改過", ReadBook(lFile).GetSheet("報表").GetRow(1).GetCell(0).StringCellValue)

        Click(lDlg, "cmdQuery_Click")
        lDlg.dataGrid1.Rows(0).Selected = True
        ' Adding a version of the selected row stores a copy under the fileid with "@1" added.
        Click(lDlg, "cmdAdd2_Click")
        Assert.Equal(1, CInt(LoginTests.Query("select count(*) from std17 where types=5 and fileid='A01@1'")))

        ' 不帶代號查詢: 顯示最新版本 A01@1
        lDlg.ffileid.Text = ""
        Click(lDlg, "cmdQuery_Click")
        Assert.Equal("A01@1", lDlg.dataGrid1.Rows(0).Cells("vfileid").Value)
        lDlg.dataGrid1.Rows(0).Selected = True
        ' The delete only takes effect when cmdExe_Click is pressed afterwards.
        Click(lDlg, "CmdDel_Click")
        Click(lDlg, "cmdExe_Click")
        Assert.Equal(0, CInt(LoginTests.Query("select count(*) from std17 where types=5 and fileid='A01@1'")))
    End Sub

    <Fact>
    Public Sub ExcelFilesMergedAndTextWrittenAsExcel()
        Login()
        Dim lDir As String = WorkDir()
        For Each lName As String In {"甲", "乙"}
            Dim lBook As New HSSFWorkbook
            lBook.CreateSheet(lName).CreateRow(0).CreateCell(0).SetCellValue(lName & "表")
            Using lStream As New FileStream(Path.Combine(lDir, lName & ".xls"), FileMode.Create)
                lBook.Write(lStream)
            End Using
        Next
        comExcel.xlsSpireMk = 0
        ' With an empty target the merged book is named after the first source plus "合併", in the
        ' same folder. Each source sheet keeps its name.
        Assert.Equal(-1, New comExcel().mergeXls("", Path.Combine(lDir, "甲.xls") & ";" & Path.Combine(lDir, "乙.xls")))
        Dim lMerged As IWorkbook = ReadBook(Path.Combine(lDir, "甲合併.xls"))
        Assert.Equal("乙表", lMerged.GetSheet("乙").GetRow(0).GetCell(0).StringCellValue)
        ' 無法開啟的來源: 合併不報成功
        File.WriteAllText(Path.Combine(lDir, "丙.xls"), "not a workbook")
        ' Both the NPOI path (xlsSpireMk 0) and the Spire path (xlsSpireMk 1) must return 0 when a
        ' source is not a workbook.
        Assert.Equal(0, New comExcel().mergeXls(Path.Combine(lDir, "丙合併.xls"), Path.Combine(lDir, "甲.xls") & ";" & Path.Combine(lDir, "丙.xls")))
        comExcel.xlsSpireMk = 1
        Assert.Equal(-1, New comExcel().mergeXls(Path.Combine(lDir, "乙合併.xls"), Path.Combine(lDir, "甲.xls") & ";" & Path.Combine(lDir, "乙.xls")))
        Assert.Equal(0, New comExcel().mergeXls(Path.Combine(lDir, "丁合併.xls"), Path.Combine(lDir, "甲.xls") & ";" & Path.Combine(lDir, "丙.xls")))
        comExcel.xlsSpireMk = 0

        ' The first two text lines become title rows 0 and 1. The comma-separated header goes to
        ' row 2, and "香蕉,7" ends up in row 4 as the number 7.
        Dim lFile As String = comExcel.writeExcel(0, 1, "表.xlsx", "水果統計" & vbCrLf & "單位：公斤" & vbCrLf & "品名,數量" & vbCrLf & "蘋果,12" & vbCrLf & "香蕉,7", "", lDir & "/")
        Dim lSheet As ISheet = ReadBook(lFile).GetSheetAt(0)
        Assert.Equal("數量", lSheet.GetRow(2).GetCell(1).StringCellValue)
        Assert.Equal(7.0, lSheet.GetRow(4).GetCell(1).NumericCellValue)
    End Sub

    ' Spire 存檔時經 Excel 置中 (gDefXlsCenter), 之後 closeLink(99) 結束那個 Excel 仍完成
    <Fact>
    Public Sub SpireSaveCentredThroughExcelThenClosed()
        Login()
        WorkDir()
        comExcel.xlsSpireMk = 1
        Dim lXls As New comExcel With {.gDefXlsCenter = 1}
        lXls.open(3, "c" & common.getRandom(9), "")
        Dim lSheet As String = lXls.getSheetName("")
        lXls.setCell(1, lSheet, 1, 1, "置中", "")
        ' 公式中 fixed 為文字 (其後無右括號): 存檔時照常算出
        lXls.apExcel2.Worksheets(0).Range("B1").Formula = "=""fixed (1,2 ""&A1"
        lXls.xlsShow(0)
        Dim lFile As String = lXls.apExcelFile
        ' closeLink(99) must also end the Excel instance that was used for centring, leaving
        ' apExcel as Nothing.
        lXls.closeLink(99)
        comExcel.xlsSpireMk = -1
        Assert.Null(lXls.apExcel)
        Dim lBook As ISheet = ReadBook(lFile).GetSheetAt(0)
        ' HorizontallyCenter is the print setting that gDefXlsCenter = 1 asks for.
        Assert.True(lBook.HorizontallyCenter)
        Assert.Equal("置中", lBook.GetRow(0).GetCell(0).StringCellValue)
        Assert.Equal("fixed (1,2 置中", lBook.GetRow(0).GetCell(1).StringCellValue)
    End Sub
End Class
