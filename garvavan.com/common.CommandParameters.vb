Option Compare Text

Imports System.Text

Partial Public Class common
    ''' <summary>
    ''' Reads the program's launch parameters into shared settings. getDecodeCmd builds sCommand
    ''' once, from the command line, extra text, the clipboard or a parameter file. It then rewrites
    ''' escape tokens and walks the text as key=value pairs, handing each pair to sysDecodeAssign,
    ''' which stores the value in the matching shared field. getCmdItem and its wrappers look up
    ''' single keys later, in sCommand or any other string, so launch values are visible to them
    ''' only after getDecodeCmd has run. getXssItem filters a value through the gSQLWaf matcher that
    ''' InitWAF builds and then through a character whitelist.
    ''' </summary>
    Public Shared sShowSqlMark As Integer  '顯示sql 語法
    ''' <summary>
    ''' Filled in getDecodeCmd from VLD: a value from 1 to 30 is replaced by sDateYY minus that
    ''' value, and any other value is kept as given.
    ''' </summary>
    Public Shared sFldVld As Integer       '欄位有效年份 95-->101,102-->101,200-->109,0-->不檢查
    ''' <summary>
    ''' Copied from sFldVld right after getDecodeCmd finishes the VLD handling.
    ''' </summary>
    Public Shared sFldVldPrv As Integer '最大檢查年頭
    Public Shared sComputerIP As String
    Public Shared gSrl As Integer
    Public Shared gRemote As String
    ''' <summary>
    ''' Set to 1 once getDecodeCmd has assembled sCommand. While it is above zero, later calls to
    ''' getDecodeCmd return at once, so the parameters are parsed only once per process.
    ''' </summary>
    Public Shared sCommandMark As Integer
    ''' <summary>
    ''' gTimeOut is TIMEOUT minutes times 60. gRetryOut is RETRY divided by 10, with 3 used when the
    ''' result is below 1. gIdleOut is IDLE times comDB.tickBaseS.
    ''' </summary>
    Public Shared gTimeOut As Integer, gRetryOut As Single, gIdleOut As Long
    Public Shared gLogMode As Integer
    ''' <summary>
    ''' Reset to Now.Ticks whenever IDLE is assigned, so the idle period counts from that moment.
    ''' </summary>
    Public Shared sKeyLastTicks As Long
    Public Shared gLoginMk As Integer
    Public Shared gLoginNew As Integer
    Public Shared gAutoKey As String
    Public Shared sWebPath As String
    Public Shared sPDFPath As String
    Public Shared sDateYY As Integer
    Public Shared sDspErr As Integer
    ''' <summary>
    ''' Appended after the command line when sCommand is first built; the clipboard and
    ''' parameter-file paths replace sCommand without it.
    ''' </summary>
    Public Shared sCommandPlus As String
    ''' <summary>
    ''' Permission arrays indexed by sPgmLvl. They must be allocated, and sPgmLvl must be in range,
    ''' before AREX, ARIN, ARUP, ARDP or ARDE are parsed; otherwise the assignment fails and is
    ''' skipped under On Error Resume Next.
    ''' </summary>
    Public Shared sASTExe() As Integer, sASTDsp() As Integer, sASTIns() As Integer, sASTUpd() As Integer, sASTDel() As Integer
    Public Shared gIType As String, gIRptId As String
    Public Shared sPgmLvl As Integer
    Public Shared sPasWrd As String
    Public Shared sDefUserid As String, sDefPassWord As String
    ''' <summary>
    ''' setDefFont writes indexes 1 to 6, so the array must be dimensioned to at least 6 before it
    ''' is called.
    ''' </summary>
    Public Shared sFontName() As String
    ''' <summary>
    ''' Stores one parsed value in the shared field chosen by the upper-cased key. The value is
    ''' trimmed first, and an empty value changes nothing. Keys matching no Case are ignored, so a
    ''' pair without "=" (empty key) has no effect. On Error Resume Next makes any failing statement
    ''' get skipped instead of raised.
    ''' </summary>
    Public Shared Sub sysDecodeAssign(lWord As String, lOrgStr As Object)
        Dim lStr As String

        On Error Resume Next
        lStr = Trim(lOrgStr)
        If Len(lStr) = 0 Then Exit Sub
        setTimeTick(0)

        lWord = UCase(lWord)
        Select Case lWord
            Case "PGMID"
                gPgmId = lStr                   '程式代號
            Case "UID"
                sUserid = lStr                  '使用者代號
                ' The user id is cut at the first space, then comma, then equals sign, then
                ' apostrophe; for "abc,d=e" the comma cut already leaves "abc".
                If InStr(sUserid, " ") > 0 Then
                    sUserid = Mid(sUserid, 1, InStr(sUserid, " ") - 1)
                End If
                If InStr(sUserid, ",") > 0 Then
                    sUserid = Mid(sUserid, 1, InStr(sUserid, ",") - 1)
                End If
                If InStr(sUserid, "=") > 0 Then
                    sUserid = Mid(sUserid, 1, InStr(sUserid, "=") - 1)
                End If
                If InStr(sUserid, "'") > 0 Then
                    sUserid = Mid(sUserid, 1, InStr(sUserid, "'") - 1)
                End If
                ' The shortened id is also passed through comDB.getSqlInjection before it is kept.
                sUserid = comDB.getSqlInjection(sUserid)
                ' sorgUserid takes the first UID only while OUID has not already filled it.
                If Len(sorgUserid) = 0 Then
                    sorgUserid = sUserid
                End If
            Case "OUID"
                sorgUserid = lStr                  '使用者代號
            Case "DUID"
                sDefUserid = lStr    '原使用者代號
            Case "UNM"
                sUserName = lStr                 '使用者名稱
            Case "PWD"
                setTimeTick(0)
                ' The password is kept only in the form returned by getQxeEncode with mode 2, not
                ' as given.
                sPasWrd = getQxeEncode(2, lStr)               '使用者密碼
            Case "DPWD"
                setTimeTick(0)
                sDefPassWord = getQxeEncode(2, lStr)     '原使用者密碼
            Case "CERKEY"
                comDB.gCerKey = lStr                 '憑證密碼
            Case "WRK"
                sWorkPath = lStr                  '工作目錄
                ' Forces a trailing backslash so file names can be appended directly; "c:\work"
                ' becomes "c:\work\", while "c:\work\" stays as it is.
                If Mid(sWorkPath, Len(sWorkPath)) <> "\" Then sWorkPath = sWorkPath & "\"
            Case "WEBPATH"
                sWebPath = lStr                  '網頁目錄
                If Mid(sWebPath, Len(sWebPath)) <> "\" Then sWebPath = sWebPath & "\"
            Case "PDFPATH"
                sPDFPath = lStr
                If Mid(sPDFPath, Len(sPDFPath)) <> "\" Then sPDFPath = sPDFPath & "\"
            Case "XFORMULA"
                comExcel.gxlsFormula = Val(lStr)
            Case "ODSF"
                comExcel.gOdsFormula = Val(lStr)
            Case "AREX"
                ' The value goes into the slot for whatever level sPgmLvl holds at the moment this
                ' key is parsed.
                sASTExe(sPgmLvl) = Val(lStr)            '使用者執行權限
            Case "ARIN"
                sASTIns(sPgmLvl) = Val(lStr)            '使用者新增權限
            Case "ARUP"
                sASTUpd(sPgmLvl) = Val(lStr)            '使用者修改權限
            Case "ARDP"
                sASTDsp(sPgmLvl) = Val(lStr)            '使用者查詢權限
            Case "ARDE"
                sASTDel(sPgmLvl) = Val(lStr)
            Case "UORG"
                sUserOrg = lStr                  '使用者單位
            Case "RMT"
                gRemote = lStr                 '使用者連線位址
            Case "TYP"   '報表
                gIType = Trim(lStr)   '報表種類代號
            Case "SRL"
                gSrl = Val(lStr)          '序號
            Case "RPT"   '報表
                gIRptId = Trim(lStr)   '報表
            Case "SSQL"
                sShowSqlMark = Val(lStr)
                ' Any positive SSQL selects log mode 3, and zero or non-numeric text selects 0;
                ' whichever of SSQL and LOGMOODE appears later in sCommand decides gLogMode.
                gLogMode = IIf(sShowSqlMark > 0, 3, 0)
            Case "ERR"
                sDspErr = Val(lStr)
            Case "TIMEOUT"
                ' A zero or negative TIMEOUT keeps the previous timeout; TIMEOUT=5 stores 300 and
                ' also sets sshowMsg to 1.
                If Val(lStr) > 0 Then
                    gTimeOut = Val(lStr) * 60   '分鐘
                    sshowMsg = 1
                End If
            Case "RETRY"
                ' RETRY=25 gives 2.5; a result below 1, including text that is not a number, is
                ' replaced by 3.
                gRetryOut = Val(lStr) / 10   '0.1秒
                If (gRetryOut < 1) Then gRetryOut = 3
            Case "IDLE"
                gIdleOut = Val(lStr) * comDB.tickBaseS
                sKeyLastTicks = Now.Ticks
            Case "LOGMOODE"
                gLogMode = Val(lStr)  '0:一般 1:log2 AUSERLOG 2:AUSERLOG,DATALOG 3:AUSERLOG,DATALOG,SQLLOG 
            Case "SQLLEN"   '分段
                comDB.DBSqlBatchLen = Val(lStr)
        End Select
    End Sub
    ''' <summary>
    ''' Builds both keyword matchers at most once per process, because gDBWAFCnt is set before
    ''' building and checked on entry. The gSQLWaf list depends on gPgmId, so gPgmId must be known
    ''' before the first call. The three named programs get the same list as the others minus the
    ''' "Webshell" entry.
    ''' </summary>
    Public Shared Sub InitWAF()
        If comDB.gDBWAFCnt = 0 Then   '載入保護
            comDB.gDBWAFCnt = 1
            comDB.gDBWaf.Build({"set", "cmd", "and", "nics", "rO0A", "wget", "curl", "drop", "join", "from", "into", "when", "char", "type", "href", "link", "alter", "where", "union", "group", "order", "sleep", "style", "sheet", "shell", "select", "insert", "update", "delete", "schema", "system", "syswow", "trunca", "script", "benchmark", "PHNjcmlwdA", "convert", "string", "having", "object", "value", "content"})
            Select Case gPgmId
                Case "sd3600m", "sd3500m", "sd8c00t"
                    comDB.gSQLWaf.Build({"powershell", "cmdshell", "cmd.exe", "reconfigure", "tcpclient", "sockets", "tasklist", "taskkill", "sam.save", "sp_configure", "syswow64", "execSync", "nslookup", "ethtool", "netsh", "win.ini"})
                Case Else
                    comDB.gSQLWaf.Build({"powershell", "cmdshell", "cmd.exe", "reconfigure", "tcpclient", "sockets", "tasklist", "Webshell", "taskkill", "sam.save", "sp_configure", "syswow64", "execSync", "nslookup", "ethtool", "netsh", "win.ini"})
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Assembles sCommand and parses it into shared fields. The body runs only while sCommandMark
    ''' is zero. lp collects one letter per step reached; the L1 handler shows it with the error
    ''' text and then resumes at the following statement, so a failing step does not stop the parse.
    ''' </summary>
    Public Shared Sub getDecodeCmd()
        Dim lFoundMark As Integer, lCnt As Integer
        Dim lCmd As String, lStartMark As Integer, lEndMark As String, lInd As Integer, lI As Integer
        Dim lWord As String, lStr As String
        
        Dim lp As String = "A"

        If (sCommandMark > 0) Then Exit Sub '已處理完畢
        If sDate = 0 Then sDate = getNowDate()
        setTimeTick(0)
        On Error GoTo L1
        lp = lp & "B"
        ' Reseeds the Visual Basic random generator before any later code draws from it.
        Randomize()  '隨機數重設
        If (sCommandMark = 0) Then   'AI判斷
            '拆解sCommand 以 「 」進入
            lCmd = " " & Command()
            Dim lProgPath As String = LCase(Application.ExecutablePath)
            lp = lp & "c"
            ' The procCheck thread starts only when a program id is already known; it is a
            ' lowest-priority background thread, so it never keeps the process alive.
            If Len(gPgmId) > 0 Then
                Dim td As New Threading.Thread(AddressOf procCheck)
                With td
                    .IsBackground = True
                    .Priority = Threading.ThreadPriority.Lowest
                    .Start()
                End With
            End If
            lp = lp & "d"
            setTimeTick(0)
            ' When the command line is empty and the executable path contains a decoded marker,
            ' the sCommand value already present is used as the parameter source.
            If Len(Trim(lCmd)) = 0 AndAlso lProgPath.IndexOf(getQxeEncode(2, "~|522A35dP501zXes0J5Eg72YRzsrw==")) > 0 Then
                lCmd = lCmd & " " & sCommand
            End If
            sCommand = " " & lCmd & " " & sCommandPlus
            sCommandMark = 1
            lp = lp & "e"

            ' CLP above zero takes the real parameters from the clipboard. The first five
            ' characters give a length ll, and ll characters from position 6 are appended to the
            ' bare command line. For "00012" followed by 12 characters, those 12 are used; any
            ' text after them is written back to the clipboard for the next reader, otherwise the
            ' clipboard is cleared.
            If Val(getCmdItem("CLP", sCommand)) > 0 Then  'CLT=20250218102323 
                Dim lText As String = Clipboard.GetText
                Dim ll As Integer = Val(Mid(lText, 1, 5))
                sCommand = " " & lCmd
                If ll > 0 AndAlso Len(lText) > 6 Then
                    sCommand = sCommand & Mid(lText, 6, ll)
                End If
                If Len(lText) > ll + 5 Then  '還有資訊
                    lText = Mid(lText, ll + 6)
                    Clipboard.SetText(lText, TextDataFormat.Text)
                Else '不剩時 清離
                    Clipboard.Clear()
                End If
            End If

            ' When ifile names a file, its text becomes the parameter source and the file is
            ' deleted straight after it is read.
            lStr = getCmdItem("ifile", sCommand)
            lp = lp & "f"
            If Len(lStr) > 0 Then '參數來自檔案 並 不被關閉 視窗顯示 仍可以在參數檔加入 b=1
                Dim lSCommand As String = comIO.readFileText(lStr)
                comIO.killFile(lStr)
                ' If the version file in the work path holds a number above 20250505, the file
                ' text must start with a digit; otherwise a mail is queued with the text and the
                ' process exits.
                If Val(comIO.readFileText(getWorkPath() & "garvavanRunM.exe.ver")) > 20250505 Then  '檢查是否已加密
                    Select Case Mid(lSCommand, 1, 1)
                        Case "0" To "9"

                        Case Else
                            comMail.insertMail(0, "support@vendor.example", "參數未加密", gPgmId & ">" & lSCommand & ">" & sComputerIP, "")
                            Environment.Exit(0)
                    End Select
                End If
                setTimeTick(0)
                ' A leading digit marks encoded text. The first two characters give a count n, and
                ' decoding starts at position n+3, so "03xyzABC" decodes from "ABC". If the "~|"
                ' decode does not start with a space, the same text is decoded again with the "~#"
                ' prefix.
                Select Case Mid(lSCommand, 1, 1)
                    Case "0" To "9"
                        Dim lCommand As String = Mid(lSCommand, Val(Mid(lSCommand, 1, 2)) + 3)
                        lSCommand = getQxeEncode(2, "~|" & lCommand)
                        Select Case Mid(lSCommand, 1, 1)
                            Case " "
                            Case Else
                                lSCommand = getQxeEncode(2, "~#" & lCommand)
                        End Select
                        gLoginNew = 1
                    Case Else
                        lSCommand = getQxeEncode(2, lSCommand)
                End Select

                ' gLoginNew stays 1 only when the parameter file name contains the current month
                ' and day followed by "pg1.log".
                If InStr(1, lStr, Format(Now, "MMdd") & "pg1.log") = 0 Then gLoginNew = 0
                ' The decoded file text replaces the command line entirely, behind an ifiler=1
                ' marker.
                sCommand = " ifiler=1  " & lSCommand
            Else
                setTimeTick(0)
                ' Without a parameter file, the command line must give a positive value for one of
                ' the names in a decoded list, or the executable path must contain an entry of a
                ' second decoded list. Otherwise a randomly named log records the command line and
                ' the process exits.
                Dim lArr() As String = Split(getQxeEncode(2, "~|68B93E1ap1iXZ+b3Jt/K/TO+2WLxtfwhDKxPZOZUFtZuE9JoHxVU6GE85ca2xSzkxMB23i/UDyjnI6FnGq+dAsjiTIdJA=="), ";")
                Dim lok As Int32
                For lI = 0 To lArr.Length - 1
                    If Len(lArr(lI)) > 0 AndAlso Val(getCmdItem(Trim(lArr(lI)), lCmd)) > 0 Then lok = 1 : Exit For
                Next
                lp = lp & "g"
                If lok = 0 Then
                    setTimeTick(0)
                    lArr = Split(getQxeEncode(2, "~|41311Dck33GGQo4fadp6Ubf+lzo7GBf5gPWdsLdg+EDYaQSZq4jyuMcWBRRrqke3zzyIJqTuGqjY3ZdlOzbe9v/4+5RcB7C/N7hngNlsWTQ+JiFBph7Irv9KB1D+vP8P33Y4BpabRlQS3Y5YA1sDpR5wiVCd4aZO+K/tYugT6VPVRRv/lw2fI2VAaD9CPILbsoOgU"), ";")
                    For lI = 0 To lArr.Length - 1
                        If Len(lArr(lI)) > 0 AndAlso InStr(1, lProgPath, lArr(lI)) > 0 Then lok = 1 : Exit For
                    Next
                End If
                If lok = 0 Then
                    comIO.writeFileText(getRandom(7) & ".log", "參數錯誤" & lCmd)
                    Environment.Exit(0)
                End If
                lp = lp & "q"
            End If
        End If

        lp = lp & "g"
        ' Order matters here. "#eq#" is replaced before the bare "#eq" (which becomes "=1"), and
        ' "##" becomes "%" before the "%" rules run. So "##0" turns into "%0" and then "#0".
        Dim os As New Text.StringBuilder(sCommand)    '替換
        os.Replace("#eq#", "=")
        os.Replace("#plus#", "+")
        os.Replace("#and#", "&")
        os.Replace("#gt#", "<")
        os.Replace("#lt#", ">")
        os.Replace("#dq#", """")
        os.Replace("#sq#", "'")
        os.Replace("##", "%")
        os.Replace("@0", "#40")
        os.Replace("%#", "###")
        os.Replace("%0", "#0")
        os.Replace("%,%", "##,##")
        os.Replace("%,", "##,")
        os.Replace(",%", ",##")
        os.Replace("#eq", "=1")
        os.Replace("&quot;", """")
        os.Replace("$25$", "%")
        os.Replace("&amp;", "&")
        os.Replace("&lt;", "<")
        os.Replace("&gt;", ">")
        sCommand = os.ToString

        ' SMSG replaces sshowMsg only when positive, so a TIMEOUT setting is kept when SMSG is
        ' absent.
        If getCmdAssignInt("SMSG") > 0 Then sshowMsg = getCmdAssignInt("SMSG")
        ' AUTO, AUTOGEN, JLOG or bat marks an unattended run and reads autokey. An unattended run,
        ' or SYS, sets gLoginMk so login is skipped.
        If getCmdAssignInt("AUTO") > 0 OrElse getCmdAssignInt("AUTOGEN") > 0 OrElse getCmdAssignInt("JLOG") > 0 OrElse getCmdAssignInt("bat") > 0 Then gAutoMark = 1 : gAutoKey = getCmdAssign("autokey")
        If gAutoMark > 0 OrElse getCmdAssignInt("SYS") > 0 Then gLoginMk = 1  '系統程式 不登入
        lp = lp & "h"
        gShellPre = " crmk="

        ' VLD from 1 to 30 counts years back from sDateYY, which is filled from the current year
        ' minus 1911 if still zero. With sDateYY 110 and VLD=5, sFldVld becomes 105; 0 and values
        ' above 30 are kept.
        sFldVld = getCmdAssignInt("VLD")
        Select Case sFldVld  '0-->不檢查
            Case 1 To 30
                If sDateYY = 0 Then sDateYY = Format(Now, "yyyy") - 1911
                sFldVld = sDateYY - sFldVld  '95 --< 94 可
        End Select
        sFldVldPrv = sFldVld
        lp = lp & "w"
        ' Walks sCommand one character at a time. Text before "=" becomes the key, text up to the
        ' next space becomes the value, and each finished pair goes to sysDecodeAssign. A value
        ' wrapped in quotes, apostrophes, pipes, braces or brackets keeps its spaces but loses the
        ' wrappers; " UID=ab RPT={x y}" gives UID "ab" and RPT "x y".
        lFoundMark = 0 : lCmd = "" : lStr = "" : lEndMark = ""
        For lInd = 1 To Len(sCommand)
            Select Case Mid(sCommand, lInd, 1)
                Case " "
                    If Len(lStr) > 0 Then
                        sysDecodeAssign(lCmd, lStr)
                        lStr = "" : lCmd = ""
                    End If
                Case """", "'", "{", "[", "|"
                    Select Case Mid(sCommand, lInd, 1)
                        Case """", "'", "|"
                            lEndMark = Mid(sCommand, lInd, 1)
                        Case "{"
                            lEndMark = "}"
                        Case "["
                            lEndMark = "]"
                    End Select

                    For lCnt = lInd + 1 To Len(sCommand)
                        If Mid(sCommand, lCnt, 1) = lEndMark Then lInd = lCnt : Exit For
                        lStr = lStr & Mid(sCommand, lCnt, 1)
                    Next
                Case "="
                    lCmd = lStr : lStr = ""
                Case Else
                    lStr = lStr & Mid(sCommand, lInd, 1)
            End Select
        Next
        ' Flushes the last pair when sCommand does not end with a space.
        If Len(lStr) > 0 Then sysDecodeAssign(lCmd, lStr)
        Exit Sub
L1:
        MsgBox("decodecmd:" & lp & ":" & Err.Description)
        Resume Next
    End Sub
    Public Shared Function getCmdAssignInt(lCode As String) As Integer
        getCmdAssignInt = Val(getCmdItem(lCode, sCommand))
    End Function
    Public Shared Function getCmdAssign(lCode As String) As String
        getCmdAssign = getCmdItem(lCode, sCommand)
    End Function
    Public Shared Function getDecodeCmdAssign(lCode As String) As String
        getDecodeCmdAssign = getCmdItem(lCode, sCommand)
    End Function
    Public Shared Function getDecodeCmdAssignInt(lCode As String) As Integer
        getDecodeCmdAssignInt = Val(getCmdItem(lCode, sCommand))
    End Function
    Public Shared Function getDecodeCmdExist(lCode As String) As Integer
        getDecodeCmdExist = getDecodeCmdExist(lCode, sCommand)
    End Function
    ''' <summary>
    ''' Returns -1 when " code=" appears anywhere in lCmd, ignoring case, and 0 otherwise. Unlike
    ''' getCmdItem, it reports keys whose value is empty and does not try the "#"-prefixed form.
    ''' </summary>
    Public Shared Function getDecodeCmdExist(lCode As String, lCmd As String) As Integer
        If InStr(1, " " & lCmd, " " & lCode & "=", 1) > 0 Then
            getDecodeCmdExist = -1
        Else : getDecodeCmdExist = 0
        End If
    End Function
    ''' <summary>
    ''' Numeric text is returned unchanged. Other text becomes empty if gSQLWaf matches its
    ''' lower-cased form, and is otherwise reduced to digits, letters, and @ # $ ! . _ -. Under
    ''' Option Compare Text the letter range test ignores case, so "Ab c;d" becomes "Abcd".
    ''' </summary>
    Public Shared Function getXssItem(lSou As String) As String
        If IsNumeric(lSou) Then
            getXssItem = lSou
        Else
            Dim lOs As New System.Text.StringBuilder()
            Dim lChar As String, lI As Integer, lLen As Integer
            lLen = Len(lSou)
            If Len(comDB.gSQLWaf.match(lSou.ToLowerInvariant)) > 0 Then
                writeLog("gSQLWaf  Err: " & lSou)
                getXssItem = ""
                Exit Function
            End If
            For lI = 1 To lLen  '輸入驗證避免交叉型指令碼攻擊wscript  @0 " OOL
                lChar = Mid(lSou, lI, 1)
                If lChar >= "0" AndAlso lChar <= "9" OrElse (lChar >= "a" AndAlso lChar <= "z") OrElse lChar = "@" OrElse lChar = "#" OrElse lChar = "$" OrElse lChar = "!" OrElse lChar = "." OrElse lChar = "_" OrElse lChar = "-" Then
                    lOs.Append(Mid(lSou, lI, 1))
                End If
            Next
            getXssItem = lOs.ToString
        End If
    End Function
    Public Shared Function getCmdXssItem(lCode As String, lCmd As String) As String
        getCmdXssItem = getXssItem(getCmdItem(lCode, lCmd))
    End Function
    Public Shared Function getDecodeCmdXssItem(lCode As String, lCmd As String) As String
        getDecodeCmdXssItem = getXssItem(getCmdItem(lCode, lCmd))
    End Function
    Public Shared Function getDecodeCmdItem(lCode As String, lCmd As String) As String
        getDecodeCmdItem = getCmdItem(lCode, lCmd)
    End Function
    Public Shared Function getCmdItemInt(lCode As String, lCmd As String) As Integer
        getCmdItemInt = Val(getCmdItem(lCode, lCmd))
    End Function
    ''' <summary>
    ''' Finds the last " key=" in lCmd, or " #key=" when that is absent, ignoring case, and returns
    ''' the trimmed value after it. A dotted key such as "a.UID" is looked up as "UID". Blank lCmd,
    ''' a missing key or any exception gives an empty string.
    ''' </summary>
    Public Shared Function getCmdItem(lCode As String, lCmd As String) As String
        If String.IsNullOrWhiteSpace(lCmd) Then Return ""
        Try
            '在字串前面加一個半型空白
            Dim tmpStr As String = " " & lCmd
            '如果有換行字元，則換行字元取代成" "
            '如果有Windows換行字元，則Windows換行字元換成$cr$
            If tmpStr.Contains(vbCr) OrElse tmpStr.Contains(vbLf) Then
                ' CRLF and LF become "$cr$ " and a lone CR becomes a space. Multi-line values then
                ' contain no line breaks during the search, and are restored as CRLF at the end.
                tmpStr = tmpStr.Replace(vbCrLf, "$cr$ ").Replace(vbCr, " ").Replace(vbLf, "$cr$ ")
            End If

            '查資料
            Dim ss As String = lCode
            Dim ln As Integer = ss.IndexOf(".")
            If ln >= 0 Then
                ss = ss.Substring(ln + 1)
            End If
            Dim dCode As String = " " & ss & "="
            ' Searching from the end means a key given twice yields its later value, matching
            ' getDecodeCmd where the later assignment overwrites the earlier one.
            Dim ind As Integer = InStrRev(tmpStr, dCode, , 1)
            If (ind = 0) Then
                dCode = " #" & ss & "="
                ind = InStrRev(tmpStr, dCode, , 1)
            End If

            '查不到，回傳空白字串
            If (ind <= 0) Then
                getCmdItem = ""
                Exit Function
            End If

            '依照正常資料抓資料
            Dim startInd As Integer = ind + dCode.Length
            ' A value starting with a quote, apostrophe or pipe ends at the next identical
            ' character, and one starting with { or [ ends at its closer. Any other value ends at
            ' the next space or the end of the text.
            Dim cc As String = Mid(tmpStr, startInd, 1)
            Dim searchC As String = " "
            Dim plusStartI As Integer = 0
            Select Case cc
                Case """", "'", "|"
                    searchC = cc
                    plusStartI = 1
                Case "{"
                    searchC = "}"
                    plusStartI = 1
                Case "["
                    searchC = "]"
                    plusStartI = 1
            End Select
            Dim targetStr As String = Mid(tmpStr, startInd + plusStartI)
            Dim ss1 As Integer = targetStr.IndexOf(searchC)
            If (ss1 >= 0) Then
                '如果starIndex跟搜尋字元的結束字元不同，表示找到前面有開頭項目，則繼續找後面
                If plusStartI > 0 AndAlso cc <> searchC Then
                    Dim ss2 As Integer = targetStr.IndexOf(cc)
                    If ss2 >= 0 AndAlso ss2 < ss1 Then ss1 = targetStr.IndexOf(searchC, ss1 + 1)
                End If
                ' When no closer is found, the value runs to the end of the text.
                If ss1 >= 0 Then targetStr = targetStr.Substring(0, ss1)
            End If

            '如果有$cr$，則$cr$換成Windows換行字元
            If targetStr.Contains("$cr$") Then targetStr = targetStr.Replace("$cr$ ", vbCrLf).Replace("$cr$", vbCrLf)

            getCmdItem = targetStr.Trim()
        Catch ex As Exception
            getCmdItem = ""
        End Try
    End Function
    ''' <summary>
    ''' Fills font slots 1 to 6 with fixed names and takes the defaults from slots 1 and 5. CFT, EFT
    ''' and NFT in sCommand then override the Chinese, English and number fonts, so getDecodeCmd
    ''' must run first for those to apply.
    ''' </summary>
    Public Shared Sub setDefFont()
        sFontName(1) = "標楷體"
        sFontName(2) = "@標楷體"
        sFontName(3) = "新細明體"
        sFontName(4) = "@新明體"
        sFontName(5) = "Times New Roman"
        sFontName(6) = "@Times New Roman"
        sDefFontName = sFontName(1)
        sDefEngFont = sFontName(5)
        sDefNumFont = sFontName(5)

        Dim lStr As String = getCmdAssign("CFT")
        If Len(lStr) > 0 Then sDefFontName = Trim(lStr)
        lStr = getCmdAssign("EFT")
        If Len(lStr) > 0 Then sDefEngFont = Trim(lStr)
        lStr = getCmdAssign("NFT")
        If Len(lStr) > 0 Then sDefNumFont = Trim(lStr)
    End Sub
    ''' <summary>
    ''' Returns the trimmed text before the first hyphen; "A01 - Name" gives "A01", and null or
    ''' empty gives an empty string.
    ''' </summary>
    Public Shared Function getCodeText(lStr As String) As String
        If String.IsNullOrEmpty(lStr) Then Return ""
        If lStr.IndexOf("-") >= 0 Then lStr = Mid(lStr, 1, InStr(lStr, "-") - 1)
        Return Trim(lStr)
    End Function

End Class
