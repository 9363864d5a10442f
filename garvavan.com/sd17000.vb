' Declares the working state of the sd17000 form, a designer-attributed partial class built on
' stdForm. It holds fields for printing and Excel output, compute arrays, field and category
' settings, query ranges, and progress and run flags. The constructor runs InitializeComponent,
' and Dispose releases the components container before passing control to the base form. Fields
' without an initializer take the language defaults, so Integers start at zero and Strings at
' Nothing until other members of the class assign them.
Imports System.Diagnostics.Process
Imports system.IO
Imports System.Text
Imports System.Data
Imports Microsoft.Win32
Imports System.Text.RegularExpressions   '引用命名空間
Imports Microsoft.VisualBasic
Imports System.Management
Imports System.Math

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class sd17000
    Inherits stdForm

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base Dispose still runs even if disposing the components
        ' container throws.
        Try
            ' When disposing is False, the call is coming from finalization, so the managed
            ' components container is skipped and only the base cleanup runs.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base dispose always runs last, after this form's own components have been
            ' released.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '-->分類設定
    Public gCodeMDef(5) As codeDefType

    '--列印
    Dim gPrt As sysPrint
    '--EXCEL
    Dim gXls As comExcel
    Dim gPrtExcel As String                  '-->完成的Excel檔名
    Dim gRptOrgSheet As String          '原始的Sheet頁
    Dim gXlsOutFile As String        '--輸出檔名

    Dim gXlsPast As StringBuilder        '--Excel:Prepare
    Dim gXlsCol As Integer               '--寫入的Col
    Dim gXlsRow As Integer                 '--寫入的Row
    Dim gCurRow As Integer                 '--目前正在處理的資料列
    Dim gOrgXlsRow As Integer
    ''' <summary>
    ''' An upper bound of 10 gives eleven slots, indices 0 through 10.
    ''' </summary>
    Dim gXlsVal(10) As String

    '2020/07/20
    Dim gComAmt() As TypeCompute                  '-->比例的值
    ''' <summary>
    ''' Like gComAmt, this and the two index arrays are declared without bounds, so they are Nothing
    ''' until sized with ReDim, and indexing them before that throws a NullReferenceException.
    ''' </summary>
    Dim gComAdd() As TypeCompute            '-->相加的值
    Dim gComIdx1() As Integer                  '百份比
    Dim gComIdx2() As Integer                  '金額  

    ''' <summary>
    ''' The initializer creates this instance when the form is constructed, before
    ''' InitializeComponent runs in New.
    ''' </summary>
    Dim gComNew As New TypeCompute
    Dim gComCnt1 As Integer                 '百份比組數
    Dim gComCnt2 As Integer             '金額的組數  

    Dim gComWrkI As Integer             'index
    Dim gComWrkJ As Integer             'index
    Dim gComWrkK As Integer             'index 
    Dim gComCur As Integer              '目前要百分比的idx
    Dim gComPos As Integer              '目前為止的金額
    Dim gComBegin As Integer            '尚未計算過的第一筆金額idx
    Dim gComStart As Integer                 '第一筆被比例對象作為分子所在位置
    Dim gComEnd As Integer               '第一筆作為分子的最後一個位置
    Dim gComChk As Integer          '用來控制+idx的變數
    Dim gComChk2 As Integer          '用來控制+idx的變數
    Dim gComMaxCnt As Integer           'gComAmt的最大值 

    Dim gFUpdate As Boolean          '是否執行關閉檔案鎖定
    '-->寫入動態SQL

    '欄位資料
    Dim gprvSetFldid As Integer
    Public gYmStr As String
    Dim gYmStr2 As String
    Dim gStr As String
    Dim gFldCnt As Integer
    Dim gDelCnt As Integer
    Dim gFldPosLen As Integer
    Dim gWChkFld As Integer

    '欄位檔相關

    Dim gWCodeType(5) As Integer    '-->分類設定
    ''' <summary>
    ''' Each of these category arrays has bound 5, so it has six entries, indices 0 through 5,
    ''' matching gCodeMDef(5).
    ''' </summary>
    Dim gWCodeID(5) As Integer      '-->分類設定
    Dim gWCodeCNm(5) As String      '-->分類設定
    Dim gWCodeNm(5) As String      '-->分類設定

    Dim gWAttr As Integer

    Dim gWAutoCompYY As Integer
    Dim gWAutoCompYY2 As Integer
    Dim gWAutoCode As Integer
    Dim gWAutoYear2 As Integer
    Dim gWAutoSqlMk As Integer

    Dim gWFldNm As String
    Dim gWRelOrgFld As String
    ''' <summary>
    ''' A two-dimensional array with bounds 30 and 5 has 31 by 6, or 186, Integer cells.
    ''' </summary>
    Dim gWRelFld(30, 5) As Integer
    Dim gWRelCnt As Integer
    Dim gWValidMMF As Integer
    Dim gWValidYYT As Integer
    Dim gWValidMMT As Integer

    Dim gProcMode As Integer
    '-->登入者:  0-->表登入者   1--> 所有使用者
    Dim gLvl11 As Integer
    '-->正在處理中的帳冊檔相關資料
    Public gWTmpTable As String
    Public gwTmpCreateMk As Integer   '-->是否要動態建立資料結構記號
    Public gTrsDtSql As String = "" 'String
    '-->主迴圈第幾個單位

    Public gYmFld As Integer
    Public gTrsFunId As String

    '--產生檔案相關變數

    Public gGenSqlMark As Integer           '-->是否產生動態Sql
    '--查詢參數
    Public gType As Integer = 0
    Public gFunId As String = "" '-->帳冊類型

    Public gTrsMonMode As Integer         '-->是否一次只抓取一個月資料 0-->不是 其他是

    Dim gTrsCheckMk As Integer          '檢核是否產生相關檢核檔
    Dim gTmpL01Tbl As String

    Dim gSouCnt(5) As Integer           '-->作為來源的計數器
    Dim gChkCnt(5) As Integer           '-->作為檢查SQL的計數器
    Dim gTotCnt As Integer              '-->作為Sql的總數
    Dim gWCurVal As Single              '-->目前的值
    Dim gWCurTag As Single              '-->標準值

    ''' <summary>
    ''' This is declared as two-dimensional but without bounds, so it stays Nothing until a ReDim
    ''' sizes both dimensions.
    ''' </summary>
    Dim gChkAtr As typeChkType(,)

    Dim gCycle As Integer              '-->第幾階段Cycle
    Public gRptSql As String           '-->report時取用的相關資料
    '--查詢參數
    Dim gTmpSql As String

    '--有關庫帳的數量
    Public gInsCnt As Integer
    '--有關查詢的迄日或有無只用迄日查詢到迄日
    Dim gTrsDtF As Integer
    Public gTrsDtT As Integer

    Public gMinusMk As Integer
    Public gPreFmt As String                 '-->若是有前約算則要紀錄原產生檔案的前約格約

    Public gDayMark2 As Integer        '-->查詢若不能跨年時的年度是否為同年的記號day-month
    Public gYMF As Integer
    Public gYMT As Integer
    Public gAvgMark As Integer
    Public gYearMark As Integer      '-->只首字有做過分辨時是否有float的記號
    Dim gProcMarkList As String
    Dim gProcMarkMk As Integer
    Dim gTranYMF As Integer            '-->銷管原始起年月
    Dim gTranYMT As Integer            '-->銷管原始迄年月

    Dim gTranCurRow As Integer         '-->目前seq 列數
    Dim gMinValue2 As Double
    Dim gErrTrsMk As Integer

    Public gDiskClear As Integer = 0            '-->從資料檔中刪除

    ''' <summary>
    ''' With bounds 10 and 1 this has eleven rows of two strings. gChkSsp has the same shape, and
    ''' gLstValCnt and gChkSspCnt count the rows that are in use.
    ''' </summary>
    Dim gLstVal(10, 1) As String
    Dim gChkSsp(10, 1) As String
    Dim gLstValCnt As Integer
    Dim gChkSspCnt As Integer
    Dim gFldList() As typeFldList
    Public gFldListCnt As Integer

    Dim gPointLen As Integer = 0

    Dim gFldTable As DataTable
    Dim gFldRow As DataRow
    ''' <summary>
    ''' This grid is created along with the form, so it is never Nothing unless it is reassigned.
    ''' </summary>
    Dim chkSsp As New DataGridView
    Dim gPrtMark As Integer = 0            '-->是否需要列印
    '--進度條
    Dim gProcPlus As Single

    Public gRunForm As stdForm
    Public gRunFormMk As Integer = 1
    Public gRunMark As Integer = 0
    Public gProc As Integer = 0
    Public gAutoMark As Integer
    Public gProcErrCnt As Integer = 0
    Public gProcPrtStartMk As Integer = 0
    Public gOrgHeight As Double
    Public gOrgWidth As Double
    Public gShowMk As Integer = 0

    Public gSpc17Mk As Integer = 0

    Public gTrsCommand As String
    Public gTrsFldid As String
    Public gTrsYMT As Integer                  '--目前最後查詢到月份

    ''' <summary>
    ''' InitializeComponent has to run first, because the form's designer controls do not exist and
    ''' cannot be used until it has built them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
