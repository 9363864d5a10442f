Imports garvavan.com
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class valsaNor
    Inherits System.Windows.Forms.Form

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Public dbCnt As Integer = 0
    ''' <summary>
    ''' Declared without bounds, so dbList is Nothing until sized; dbCnt starts at 0 to match.
    ''' </summary>
    Public dbList() As dblistCls
    ''' <summary>
    ''' Also Nothing until sized; downCnt starts at 0 alongside it.
    ''' </summary>
    Public downFile() As String
    Public downCnt As Integer = 0
    Public curSys As String   ''当前目录
    Public XmlFile As String = "statislist.xml"
    Public logFile As String = "garvavan.log"      '' 新模式
    Public XmlDef As String = "statislist.xml"
    Public subFile As String = ""
    Public curDb As dblistCls
    Public firstLevel As Integer = 0  '' 一级菜单
    Public gLgMk As Integer
    Public gFirstMk As Integer
    Public ssysList As String = ""
    Public gComParm As String

    Public gPgmList() As pgmParmCls

    ''' <summary>
    ''' VB sizes arrays by upper bound, so this holds 51 entries, indices 0 to 50; every entry
    ''' starts as Nothing.
    ''' </summary>
    Public curPgmid(50) As pgmParmCls
    Public gCurLvl As Integer
    Public gMenuIdx() As Integer
    Public gMenuCnt As Integer

    Public gTotCnt As Integer
    Public startfun As String
    Public userName As String

    Public loginMenu As New garvavanMenu
    Public loginMsg As String

    Public procMark As Integer = 0
    Public gotacMark As Integer = 0
    Public gBatchFile As String = ""

    '' 新密码处理
    Private gQxeMk As Integer = 0
    Private gCurVerId As String
    Private gPwdLen As Integer = 0
    Private gPwdDay As Integer = 0
    Private gPwdLast As Integer = 0
    Private gPwdLock As Integer = 0
    Private gPwdTime As Integer = 0
    Private gPwdWait As Integer = 0
    Private gPwdParm As String = ""
    Private gPwdErrMsg As String
    Private gPwdErrMsg2 As String
    Private gPwdErrLmt As String
    Private gPwdForMsg As String
    Private gPwdMailTitle As String
    Private gPwdMailText As String
    Private gPwdMailText2 As String
    Private gRndNum As String

    Private gIntFlag As Integer
    ''' New qxe 
    Private sQxeTime As Long = 5
    ''' <summary>
    ''' Scaled by comDB.tickBaseS, so the wait is 15 of that unit rather than a raw count of ticks.
    ''' </summary>
    Private sQxeWait As Long = 15 * comDB.tickBaseS             '' 处理等待时间
    Private sQxeLock As Long = 3 '' 达到次数锁定，最小3次
    Private sQxeLmt As Integer = 90

    Private gUserFile As String
    Private gUserText As String
    Private gUserTime As Long
    Private gUserCnt As Integer
    ''' <summary>
    ''' Decoded by a field initializer, so this runs every time the form is constructed, before the
    ''' constructor body and InitializeComponent.
    ''' </summary>
    Private gGotac As String = common.getQxeEncode(2, "~|51136D5xZks1nO695WZdmRZ3hbHQ==")

    Private gLogFile As String
    Private sQxeDef As String = ""                   '密碼驗證碼
    Private gX01 As String = "lgmk"                  '特殊登入參數名稱
    Private QueryMark As Integer = 1                  '使用者資料所在的資料庫連線

    ''' <summary>
    ''' Field initializers have already run here, so loginMenu and gGotac exist before any control
    ''' is created.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components is only set when the designer adds components that need disposing, so it
            ' can be Nothing.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Inside Finally so the base form is still disposed if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
