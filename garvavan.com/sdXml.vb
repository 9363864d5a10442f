''' <summary>
''' Runs electronic certificate checks through native functions declared from gtcec99.dll. Each
''' check fetches the support DLLs, has the library write its reply to a randomly named .msg file,
''' then reads that file back and parses the rtncode, sendtime, cerseq, dtt and MSG items from it.
''' Results go into the shared EC fields, which callers read after the call returns. Both check
''' functions return 1 on failure and 0 otherwise, and neither touches the instance fields.
''' </summary>
Public Class sdXml
    Public cerPin As String
    Public btnMark As Integer = 0
    Public fileMark As Integer = 0

    Public curPath As String
    Public Shared ECMark As Integer = 0
    Public Shared ECMsgFile As String
    Public Shared ECPinid As String
    Public Shared ECErrMsg As String = ""
    Public Shared ECSeq As String
    ''' <summary>
    ''' Numeric dtt item, compared against common.sDate; it stays 0 when dtt is absent, and then the
    ''' expiry checks are skipped.
    ''' </summary>
    Public Shared ECValid As Integer
    ''' <summary>
    ''' The Long results of these calls are never used here; outcomes are read from the message file
    ''' instead.
    ''' </summary>
    Public Declare Ansi Function CerRead Lib "gtcec99.dll" (ByRef msgFile As String) As Long
    Public Declare Ansi Function CerOpen Lib "gtcec99.dll" (ByRef lPinId As String, ByRef msgFile As String) As Long
    Public Declare Ansi Function CerMake Lib "gtcec99.dll" (ByRef inpFile As String, ByRef outFile As String, ByRef resverData As String) As Long
    Public Declare Ansi Function cerVerify Lib "gtcec99.dll" (ByRef inpFile As String, ByRef outFile As String, ByRef otherFile As String) As Long
    Public Declare Ansi Function cerClose Lib "gtcec99.dll" () As Long
    Public Declare Ansi Function readCerFile Lib "gtcec99.dll" (ByRef inpFile As String, ByRef msgFile As String) As Long
    Public Declare Ansi Function readCrlFile Lib "gtcec99.dll" (ByRef inpFile As String, ByRef msgFile As String) As Long

    Public Shared Function checkCer(ByVal lKey As String) As Integer
        Dim rtn As Integer
        Dim tmp As String
        Dim pinid As String
        Dim msgFile As String

        ' A failing native call, such as a DLL that cannot be loaded, does not throw here; it sets
        ' Err, and Err.Number is tested after CerOpen.
        On Error Resume Next
        ECPinid = Trim(lKey)
        ECMark = 0
        ECErrMsg = ""
        ECSeq = ""
        ECValid = 0

        ECMsgFile = common.getRandom(6) & ".msg"
        ' Err is cleared before downDll, so a download error also counts as a failure of the
        ' CerOpen check below.
        Err.Clear()
        downDll()

        '開啟一工作階段
        pinid = Trim(ECPinid)
        msgFile = Trim(ECMsgFile)
        CerOpen(pinid, msgFile)
        If Err.Number > 0 Then
            ECErrMsg = "無法處理簽章, 請確認是否已正確安裝簽章模組? (" & Err.Description & ")"
            Return 1
        End If

        '開啟日誌檔
        tmp = comIO.readFileTextBig(ECMsgFile, " rtncode=999 msg=簽章無法處理,請檢核簽章物件是否已正確安裝")
        ' Val returns 0 for an empty or non-numeric item, so a reply without rtncode is treated as
        ' success. The fallback text carries rtncode=999, which leads to the error branch.
        rtn = Val(common.getDecodeCmdItem("rtncode", tmp))
        If rtn = 0 AndAlso Len(Trim(common.getDecodeCmdItem("sendtime", tmp))) > 0 Then
            ECSeq = Trim(common.getDecodeCmdItem("cerseq", tmp))
        End If

        '判斷是否即將過期
        If rtn = 0 AndAlso Len(Trim(common.getDecodeCmdItem("cerseq", tmp))) > 0 Then
            ECSeq = Trim(common.getDecodeCmdItem("cerseq", tmp))
            ECValid = common.getValue(common.getDecodeCmdItem("dtt", tmp))
            If ECValid > 0 Then
                If ECValid < common.sDate Then
                    ECErrMsg = "電子憑證期限已過期, 請重新申請憑證! "
                    ' The result variable is set rather than returned, so cerClose still runs; the
                    ' function then returns 1.
                    checkCer = 1
                ElseIf comDate.getDateAdd(common.sDate, 7) > ECValid Then
                    MsgBox("電子憑證期限快過期, 請盡速申請新憑證!")
                End If
            End If
            '關閉工作階段
            cerClose()
        ElseIf rtn <> 9000 Then
            ' Code 99 gets the fixed revoked text; any other code uses the library's MSG item. The
            ' code is then appended, for example " (12)".
            ECErrMsg = If(rtn = 99, "該憑證已廢止", common.getDecodeCmdItem("MSG", tmp))
            ECErrMsg = ECErrMsg & "電子認證檢核私密金鑰有問題! " & " (" & Format(rtn) & ")"
            Return 1
        End If

        Return checkCer
    End Function
    ''' <summary>
    ''' Runs before every native call so that gtcec99.dll and the DLLs it loads are in place.
    ''' </summary>
    Public Shared Sub downDll()
        common.downLoadFile("gtcecnet.dll")
        common.downLoadFile("gtcec99.dll")
        common.downLoadFile("BfiveUcs.dll")
        common.downLoadFile("CHTBASICDLL.dll")
        common.downLoadFile("CHTGPKICDLL.dll")
        common.downLoadFile("ChtHiSECURE5_CryptoAPIva.dll")
        common.downLoadFile("ChtHiSECURE5_GPKICardFunction.dll")
        common.downLoadFile("CHTHiSECURE5_NetFuncva.dll")
        common.downLoadFile("CHTHiSECURE5_Parsingva.dll")
        common.downLoadFile("CHTHSMKM15DLL.dll")
        common.downLoadFile("CHTHSMV2DLL.dll")
        common.downLoadFile("CHTMPKCS11.dll")
        common.downLoadFile("CHTPKCS11.dll")
        common.downLoadFile("UCSBFive.dll")
        common.downLoadFile("CRL.dll")
        common.downLoadFile("sr1000b3.dll")
        common.downLoadFile("sr1000s3.dll")
    End Sub

    ''' <summary>
    ''' Same flow as checkCer, but it calls CerRead with only a message file and no pin id.
    ''' </summary>
    Public Shared Function ReadCer() As Integer
        Dim rtn As Integer
        Dim tmp As String
        Dim msgFile As String

        On Error Resume Next
        ECMark = 0
        ECErrMsg = ""
        ECSeq = ""
        ECValid = 0

        ECMsgFile = common.getRandom(6) & ".msg"
        Err.Clear()
        downDll()

        msgFile = Trim(ECMsgFile)
        CerRead(msgFile)
        If Err.Number > 0 Then
            ECErrMsg = "無法處理簽章, 請確認是否已正確安裝簽章模組? (" & Err.Description & ")"
            Return 1
        End If

        '開啟日誌檔
        tmp = comIO.readFileTextBig(ECMsgFile, " rtncode=999 msg=簽章無法處理,請檢核簽章物件是否已正確安裝")
        rtn = Val(common.getDecodeCmdItem("rtncode", tmp))
        If rtn = 0 AndAlso Len(Trim(common.getDecodeCmdItem("sendtime", tmp))) > 0 Then
            ECSeq = Trim(common.getDecodeCmdItem("cerseq", tmp))
        End If

        '判斷是否即將過期
        If rtn = 0 AndAlso Len(Trim(common.getDecodeCmdItem("cerseq", tmp))) > 0 Then
            ECSeq = Trim(common.getDecodeCmdItem("cerseq", tmp))
            ECValid = common.getValue(common.getDecodeCmdItem("dtt", tmp))
            If ECValid > 0 Then
                If ECValid < common.sDate Then
                    ECErrMsg = "電子憑證期限已過期, 請重新申請憑證! "
                    ReadCer = 1
                ElseIf comDate.getDateAdd(common.sDate, 7) > ECValid Then
                    MsgBox("電子憑證期限快過期, 請盡速申請新憑證!")
                End If
            End If
            '關閉工作階段
            cerClose()
        ElseIf rtn <> 9000 Then
            ECErrMsg = If(rtn = 99, "該憑證已廢止", common.getDecodeCmdItem("MSG", tmp))
            ECErrMsg = ECErrMsg & "電子認證檢核私密金鑰有問題! " & " (" & Format(rtn) & ")"
            Return 1
        End If

        Return ReadCer
    End Function

End Class
