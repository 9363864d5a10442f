Imports System.Reflection
Imports NPOI.SS.UserModel

' Excel 輸出: 表格轉 Excel, 報表範本 (std17), CSV, Excel 轉 CSV
Public Class ExcelTests
    ' 測試用的工作資料夾, 並設為目前資料夾
    Private Shared Function WorkDir() As String
        Dim lDir As String = Path.Combine(Path.GetTempPath(), "xls" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(lDir)
        ChDir(lDir)
        common.sshowMsg = 1
        Return lDir
    End Function

    Private Shared Function Grid() As DataGridView
        Dim lGrid As New DataGridView With {.RowHeadersVisible = False}
        lGrid.Columns.Add("item", "品名")
        lGrid.Columns.Add("qty", "數量")
        lGrid.Columns(0).Width = 120
        lGrid.Rows.Add("蘋果", "12")
        lGrid.Rows.Add("香蕉", "7")
        lGrid.Rows.Add("芭樂", "30")
        Return lGrid
    End Function

    ' 程式以 getRandom(6) (工作資料夾下的 gTmpFile 加序號) 命名的輸出檔中, lBefore 之後新產生的一個
    Private Shared Function Made(lBefore As String(), lExt As String) As String
        Return Temps(lExt).Except(lBefore).Single
    End Function

    Private Shared Function Temps(lExt As String) As String()
        common.getRandom(6)
        Dim lName As String = common.gTmpFile.Substring(common.gTmpFile.LastIndexOfAny({"\"c, "/"c}) + 1)
        Return Directory.GetFiles(Path.GetTempPath(), lName & "*" & lExt)
    End Function

    Friend Shared Function ReadBook(lFile As String) As IWorkbook
        Using lStream As New FileStream(lFile, FileMode.Open, FileAccess.Read)
            Return WorkbookFactory.Create(lStream)
        End Using
    End Function

    <Fact>
    Public Sub GridMenuExcelWritesHeadersRowsAndWidths()
        WorkDir()
        Dim lBefore As String() = Temps(".xlsx")
        Dim lForm As New stdForm
        Dim lGrid As DataGridView = Grid()
        lForm.Controls.Add(lGrid)
        DataGridView.curGrid = lGrid
        lForm.ToolStripXls.PerformClick()
        Dim lSheet As ISheet = ReadBook(Made(lBefore, ".xlsx")).GetSheetAt(0)
        Assert.Equal("品名", lSheet.GetRow(0).GetCell(0).StringCellValue)
        Assert.Equal("芭樂", lSheet.GetRow(3).GetCell(0).StringCellValue)
        Assert.Equal(30.0, lSheet.GetRow(3).GetCell(1).NumericCellValue)
        Assert.Equal(15 * 256, lSheet.GetColumnWidth(0))
    End Sub
End Class
