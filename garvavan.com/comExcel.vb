' Partial Windows Forms class that holds the settings and working state for spreadsheet output. It
' can reach a spreadsheet through the Excel interop Application in apExcel or through a Spire.Xls
' Workbook in apExcel2. The constructor builds the designer controls, and Dispose releases the
' component container before the base form. Shared fields keep one value for every comExcel
' instance, while instance fields belong to each form and start empty, zero or Nothing until other
' code sets them.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base form is disposed even if releasing the components
        ' throws.
        Try
            ' The container is released only when disposing is True, meaning an explicit Dispose
            ' rather than finalization, and only if it was ever created.
            If disposing AndAlso Not (components Is Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '很重要  千万不能删除用到
#End Region

    ' [General]
    Public Shared gDisableInsertRow As Integer = 0    ' excel禁止插入行(默认不禁止：0)
    ''' <summary>
    ''' Shared fields without an initializer, like this one, start at 0.
    ''' </summary>
    Public Shared defXlsxMk As Integer
    Public defXlsAttr As Integer = 0
    Public apExcel As Microsoft.Office.Interop.Excel.Application
    Public apExcel2 As Spire.Xls.Workbook
    ''' <summary>
    ''' A -1 start value keeps this apart from the 0 that uninitialized Integer fields get.
    ''' </summary>
    Public Shared xlsSpireMk As Integer = -1
    Public Shared xlsFirstMk As Integer = -1
    Public Shared defXlsVer As Integer = 1
    Public Shared defODSSaveMode As Integer = -1
    Public gExcelVer As Integer
    Public Shared defXlsSaveMode As Integer = -1
    Public gDefXlsSub As String
    Public gDefXlsType As Integer
    Public gDefXlsCenter As Integer
    Public gDefXlsMark As Integer
    Public Shared defXlsTextMode As Integer
    Private excelCurMark As String
    Private excelPlusRow As Integer
    Private excelMarkList As String
    Private excelMarkListN As String
    Private excelNumShift As Integer
    Private rowAry As comGrid.selRowCls
    Private curData As DataRow
    Private curKey As String
    ''' <summary>
    ''' VB array bounds are upper indexes, so this holds 21 strings, indexes 0 through 20.
    ''' </summary>
    Private curVal(20) As String
    Private curStatus As Integer
    Public curSheet As String
    Public defType As Integer
    Public defFunid As String
    Public defFileId As String
    Public gXlsDefMark As String
    Public gXlsSouMk As Integer = -1
    Public gXlsLink As String
    Public gXlsLinkMk As Integer
    Public gXlsUnderLine As Integer
    Public gXlsPageKind As Integer
    Public gXlsNumShift As Integer = 0
    Public gXlsAutoFit As Integer = 0
    ''' <summary>
    ''' CStr turns 16000 into the five-character text "16000", so this holds that string and not a
    ''' reserved buffer.
    ''' </summary>
    Public sStrWriteBuffer As String = CStr(16000)
    ''' <summary>
    ''' Arrays declared without bounds stay Nothing until a ReDim sizes them, so they need a check
    ''' before indexing.
    ''' </summary>
    Public gXlsSheetOrg() As String
    Public gXlsSheetNew() As String
    Public gXlsSheetCnt As Integer
    Public gXlsSheetList As String
    Public gxlsPrintTitle As String
    Public Shared gxlsFormula As Integer
    Public Shared gOdsFormula As Integer
    Public apExcelOpen As Integer
    Public apExcelFile As String
    Public apExcelFileP As String
    Public apExcelFile2 As String
    Public xlsMax As Integer = 300000
    Public xlsInsRow As Integer = 0
    Public xlsInsCnt As Integer = 0
    Public gExcelContent As String
    Public xlsFirst As Integer
    Public xlsPageMode1() As Integer
    Public xlsPageMode2() As Integer
    Public xlsPageSheet() As String
    Public xlsPageRight() As String
    Public xlsPageLeft() As String
    Public xlsPageMode() As Integer
    Public xlsPageFirstPage() As Integer
    Public xlsMarkList As String
    Public xlsMarkRow As Integer
    Public xlsMarkCol As Integer
    Public xlsMarkValue As String
    Public rtnMarkValue As String
    Public xlsPageSheetCnt As Integer
    Public xlsFirstNm As String
    Public xlsInsRowMk As Integer = -1
    ''' <summary>
    ''' Holds 21 Long entries, indexes 0 to 20.
    ''' </summary>
    Public gXlsBColor(20) As Long
    Public gXlsBColCnt As Integer
    Public gXlsBorderLine As Integer
    Public gXlsBorderRow As Integer
    Public gXlsBorderColF As Integer
    Public gXlsBorderColT As Integer
    Public gXlsLineList() As String
    Public gXlsLineCnt As Integer
    Public gXlsprintMk As Integer
    Public gXlsRange() As xlsCellType
    Public gXlsRangeCnt As Integer
    Public Shared gCurExcelVer As Integer
    Public gXlsColMax As Integer
    Public gXlsRowMax As Integer
    Public gXlsBuf As System.Text.StringBuilder
    ''' <summary>
    ''' Declared As Object, so member calls on it are late-bound and resolved only at run time.
    ''' </summary>
    Public gBook As Object
    Private gXlsObjCnt As Integer
End Class
