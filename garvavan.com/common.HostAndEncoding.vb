Option Compare Text
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text

Partial Public Class common
    Public Shared ErrStr As String = ""                 '最近一次錯誤訊息
    Public Shared sChiLen As Integer = 1                '一個中文字的長度
    Public Shared SFrmt5 As String = "00000"            '5 位數格式
    Public Shared sGenTempDB As Integer                 '暫存資料庫數
    Public Shared sClientDate As Integer                '本機日期 (取得伺服器時間時)
    Public Shared sClientSecnds As Double               '伺服器與本機時間差(秒)
    Public Shared sDateYM, sDateMM, sDateDD As Integer   '系統年月, 月, 日
    Public Shared sKeyLastShow As Integer               '閒置訊息顯示中
    Public Shared sOrgan_Id As String = ""              '機關代號
    Public Shared sPath As String = ""                  '程式目錄
    Public Shared sServerIP As String = ""              '伺服器IP
    Public Shared sShowXls As Integer                   '產生Excel後開啟
    Public Shared sSmtpMail, sSmtpName, sSmtpId As String '系統郵件地址, 名稱, 主機
    Public Shared webNSpMark As String = ""             'web查詢附加參數
    Public Shared gFldBasePlus As Integer               '欄位基底加值
    Public Shared gMessageReadDate, gMessageReadTime, gMessageReadCount As Integer '訊息讀取日期, 時間, 未讀筆數
    Public Shared gPgmPreMk As Integer                  '程式前置處理
    Public Shared gPrintMsg As String = ""              '列印訊息
    Public Shared gString As String = ""                '共用字串
    Public Shared gUserMk As Integer                    '使用者別

    ''' <summary> 系統日期 (民國年 yyyMMdd) </summary>
    Public Shared Function getNowDate() As Integer
        Return (Now.Year - 1911) * 10000 + Now.Month * 100 + Now.Day
    End Function

    ''' <summary> 取得電腦名稱及IP (sComputerName, sComputerIP, sComputerIP2, sComputerIPS, sComputerMacip) </summary>
    Public Shared Function getComputerName() As String
        If Len(sComputerName) > 0 Then Return sComputerName
        sComputerName = Dns.GetHostName()
        sComputerIPS = ""
        sComputerIP = ""
        Try
            For Each lAddr As IPAddress In Dns.GetHostAddresses(sComputerName)
                If lAddr.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                    If Len(sComputerIP) = 0 Then sComputerIP = lAddr.ToString
                    sComputerIPS &= lAddr.ToString & ";"
                End If
            Next
        Catch ex As Exception
        End Try
        If Len(sComputerIP) = 0 Then sComputerIP = "127.0.0.1" : sComputerIPS = sComputerIP & ";"
        sComputerIP2 = sComputerIP
        sComputerMacip = GetMacIp()
        Return sComputerName
    End Function

    ''' <summary> 網路卡實體位址 </summary>
    Public Shared Function GetMacIp() As String
        For Each lNic As NetworkInformation.NetworkInterface In NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            If lNic.OperationalStatus = NetworkInformation.OperationalStatus.Up AndAlso lNic.NetworkInterfaceType <> NetworkInformation.NetworkInterfaceType.Loopback Then
                Return lNic.GetPhysicalAddress.ToString
            End If
        Next
        Return ""
    End Function

    ''' <summary> 檔案所在目錄 (含結尾 \) </summary>
    Public Shared Function getPath(lFile As String) As String
        Return getPath(0, lFile)
    End Function
    Public Shared Function getPath(lKind As Integer, lFile As String) As String
        Dim lPos As Integer = InStrRev(Replace(lFile & "", "/", "\"), "\")
        If lPos = 0 Then Return ""
        Return Mid(lFile, 1, lPos)
    End Function

    ''' <summary> 雜湊 (SHA256, 16 進位) </summary>
    Public Shared Function getEncryptSha(lSou As String) As String
        Using lSha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(lSha.ComputeHash(Encoding.Unicode.GetBytes(lSou & ""))).Replace("-", "")
        End Using
    End Function
    Public Shared Function getEncryptShaPlus(lSou As String) As String
        Using lSha As SHA512 = SHA512.Create()
            Return BitConverter.ToString(lSha.ComputeHash(Encoding.Unicode.GetBytes(lSou & ""))).Replace("-", "")
        End Using
    End Function

    ''' <summary> 預設加密金鑰 </summary>
    Public Shared Sub setEncryptInit()
        If gDefAESKey1 IsNot Nothing Then Exit Sub
        Dim MD5 As New MD5CryptoServiceProvider()
        gDefAESKey1 = MD5.ComputeHash(Encoding.Unicode.GetBytes(sUniqeCode & "garvavan"))
        gDefAESKey2 = MD5.ComputeHash(Encoding.Unicode.GetBytes(sUniqeCode & "garvavanAgarvavan"))
    End Sub

    ''' <summary>
    ''' 編碼: 2 還原設定字串 (隱藏字串原樣傳回, 21 所編 "~#" 開頭者還原), 10/21 加密, 20 密碼儲存格式。
    ''' 21 供程式參數檔 (apShell 的 ifile=): 寫檔時去掉前置 "~#", getDecodeCmd 補回後以 2 還原;
    ''' 由另一程式讀回, 故用固定金鑰 (預設金鑰含各程式不同的 sUniqeCode)。
    ''' </summary>
    Public Shared Function getQxeEncode(lKind As Integer, lSou As String) As String
        Select Case lKind
            Case 20
                Return getEncryptSha(lSou)
            Case 10
                Return getEncrypt(lSou, "")
            Case 21
                Return "~#" & getEncrypt(lSou, "garvavan")
            Case Else
                If Mid(lSou & "", 1, 2) = "~#" Then Return getDecrypt(Mid(lSou, 3), "garvavan")
                Return lSou
        End Select
    End Function
    Public Shared Function getPwdEncode(lKind As Integer, lSou As String) As String
        Return getQxeEncode(lKind, lSou)
    End Function

    ''' <summary>
    ''' 密碼檢查: 輸入密碼與儲存密碼相符傳回 1, 否則 0。有 AD 帳號時以網域驗證。
    ''' </summary>
    Public Shared Function getCheckQxe(lKind As Integer, lUserid As String, lSaved As String, lInput As String, lAdName As String) As Integer
        If Len(lInput) = 0 Then Return 0
        If Len(Trim(lAdName)) > 0 Then
            Try
                Return getCheckAd(lAdName, lInput)
            Catch ex As Exception
                ErrStr = ex.Message
            End Try
            Return 0
        End If
        If Trim(lSaved) = getQxeEncode(20, lInput) Then Return 1
        Return 0
    End Function

    ''' <summary> 網域驗證 (另立方法: 沒有目錄服務元件時, 只有 AD 帳號受影響) </summary>
    Private Shared Function getCheckAd(lAdName As String, lInput As String) As Integer
        Using lCtx As New DirectoryServices.AccountManagement.PrincipalContext(DirectoryServices.AccountManagement.ContextType.Domain)
            If lCtx.ValidateCredentials(lAdName, lInput) Then Return 1
        End Using
        Return 0
    End Function

    ''' <summary> 伺服器序號 (scer=) </summary>
    Public Shared Sub getServerCer(lDb As Integer)
        comDB.sServerDBCer(lDb) = getCmdAssign("scer")
    End Sub

    ''' <summary> 記錄用: 隱藏密碼類參數值 </summary>
    Public Shared Function hideParm(lSou As String) As String
        Return Text.RegularExpressions.Regex.Replace(lSou & "", "((pwd|password|upwd|dpwd|qxe)\s*=\s*)[^ ;&]*", "$1***", Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Function
    Public Shared Function hideParm2(lSou As String) As String
        Return hideParm(lSou)
    End Function

    ''' <summary> 匯出資料: 去除千分位使 Excel 轉為數字, 定位及換行改為空白 </summary>
    Public Shared Function getAppendData(lData As String) As String
        lData = lData & ""
        If InStr(lData, ",") > 0 AndAlso Text.RegularExpressions.Regex.IsMatch(lData, "^-?\d{1,3}(,\d{3})+(\.\d+)?$") Then
            lData = Replace(lData, ",", "")
        End If
        Return Replace(Replace(Replace(lData, vbTab, " "), vbCr, " "), vbLf, " ")
    End Function

    ''' <summary> html 中的相對連結改為 lDir 起始 </summary>
    Public Shared Function getHtmlHref(lHtml As String, lDir As String) As String
        If Len(lDir) = 0 Then Return lHtml
        Return Text.RegularExpressions.Regex.Replace(lHtml, "(href|src)=""(?!http|/|#|mailto:)", "$1=""" & lDir, Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Function

    Public Shared Sub showBrowser(lFile As String)
        apShell(lFile)
    End Sub

    Public Shared Function getCheck(lObj As Object) As String
        Return If(lObj.Checked, "1", "0")
    End Function
    Public Shared Sub setCheck(lObj As Object, lVal As String)
        lObj.Checked = (Val(lVal & "") <> 0)
    End Sub

    ''' <summary> 上一筆/下一筆按鈕 </summary>
    Public Shared Sub setComboxVisible(lCur As Integer, lMax As Integer, lPrv As System.Windows.Forms.Button, lNxt As System.Windows.Forms.Button)
        lPrv.Enabled = (lCur > 1)
        lNxt.Enabled = (lCur < lMax)
    End Sub
End Class
