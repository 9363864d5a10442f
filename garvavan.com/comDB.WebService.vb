' Sends the program's HTTP requests and prepares shared bulk-copy settings. webQuery is the main
' path: it checks the target DB entry, throttles calls within a time window, and builds a POST
' body. That body holds an encoded p0 header, with date, time, lengths and client identity from
' getMip, followed by the encoded parameter strings and byte arrays. It returns the response text
' or a string starting with "#err#='". webQueryData, webQueryText and webQueryPost are plain
' download helpers that record failures in sErrStr. webQueryJsp instead sends its parameters in
' the query string, after getJspConvertSql swaps SQL words for tokens. bcpInit resets the shared
' gBcp* globals before bcpGenFile runs. Option Compare Text makes plain string comparisons in this
' file case-insensitive, for example the connect-string comparison in webQuery.
Option Compare Text
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Text
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Math
Imports System.Text.RegularExpressions
Imports System.Management

Partial Public Class comDB
    '6298(100)(300)配置 遠檔下載
    '====現在處理的Table資料

    '/**** 以下測試用 **********/
    '===記錄目前下載時的index endHisDay(

    '====指定其他的DB
    'mode=0 本機   1:Query Runtime 2:Query WEB 3:Query&WEBExec 

    '改為可下載整個資料集
    Public Shared Function webQueryData(ByVal lUrl As String, ByVal lOutFile As String, ByVal lContentType As String) As Integer
        ' Returns -1 when bytes were written to lOutFile and 0 when the stream was missing or
        ' empty. lKy starts at 0 and is the write position in the unknown-length branch.
        Dim lKy As Integer
        ' On any error, LErr logs the failure and Resume Next carries on with the statement after
        ' the one that failed, so the function keeps running past the fault.
        On Error GoTo LErr
        Dim oReq As HttpWebRequest = WebRequest.Create(lUrl)
        Dim sWhere As String = "A"
        Dim UrlRoot As String
        getSslPolicy()
        oReq.UseDefaultCredentials = True
        oReq.Credentials = CredentialCache.DefaultCredentials
        If oReq.Proxy IsNot Nothing Then
            oReq.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials
        End If

        oReq.Method = "Get"
        oReq.ContentType = lContentType
        oReq.ContentLength = 0
        oReq.Timeout = 60000

        ' Sends the URL's domain as the Referer, and turns off Expect: 100-continue so the request
        ' goes out without a continue handshake.
        UrlRoot = getDomain(lUrl)
        oReq.Referer = UrlRoot
        oReq.ServicePoint.Expect100Continue = False
        oReq.Expect = ""

        sErrStr = ""
        ' sWhere stays "A" until reading finishes and becomes "AC" afterwards, so the log line
        ' shows which stage failed.
        Dim stm = oReq.GetResponse().GetResponseStream
        Dim fileSize As Integer = oReq.GetResponse().ContentLength
        ' When ContentLength is -1 (unknown), this allocates two bytes, and the branch below
        ' replaces the buffer.
        Dim oInData(fileSize + 1) As Byte '使用2K Buffer Check 
        Dim oOneData(1) As Byte
        Dim ret As Integer
        If stm Is Nothing Then Return 0
        ' Without a usable length, the response is read one byte at a time into a 10,000,000-byte
        ' buffer. Once the index reaches the end, the array grows by 100,000 bytes: after
        ' 10,000,000 bytes its upper bound becomes 10,100,000, and fileSize moves to match it.
        If fileSize < 1 Then
            fileSize = 10000000
            ReDim oInData(fileSize)
Again:
            ret = 0
            ret = stm.Read(oOneData, 0, 1)
            oInData(lKy) = oOneData(0)
            If ret > 0 Then
                lKy += 1
                If lKy >= fileSize Then
                    ReDim Preserve oInData(fileSize + 100000)
                    fileSize = lKy + 100000
                End If
                GoTo Again
            End If
            ' From here fileSize holds the count of bytes actually read, not the buffer size.
            fileSize = lKy
        Else '有CONTENT-LENGTH
            ' With a known length, exactly fileSize single-byte reads are made.
            For lKy = 0 To fileSize - 1
                stm.Read(oOneData, 0, 1)
                oInData(lKy) = oOneData(0)
            Next
        End If

        sWhere &= "C"
        ' Trims the buffer to fileSize bytes before writing, so the file never carries the spare
        ' bytes of the growth buffer.
        If fileSize > 0 Then
            ReDim Preserve oInData(fileSize - 1)
            My.Computer.FileSystem.WriteAllBytes(lOutFile, oInData, False)
            stm.Close()
            Return -1
        End If

        ' Reached only when no bytes were read. The response text is saved as UTF-16 to lOutFile
        ' plus ".log" instead of to lOutFile.
        Dim reader As New StreamReader(oReq.GetResponse().GetResponseStream())
        Dim UnicodeText() As Byte
        Dim oEncoding As System.Text.Encoding = New System.Text.UnicodeEncoding
        UnicodeText = oEncoding.GetBytes(reader.ReadToEnd)
        My.Computer.FileSystem.WriteAllBytes(lOutFile + ".log", UnicodeText, False)
        reader.Close()
        Return 0
LErr:
        writeLog("sys:webQueryData 錯誤(" + lOutFile + ") > " & sWhere & ">" & lUrl & "> " & Err.Description)
        sErrStr = Err.Description
        Resume Next
    End Function
    ''' <summary>
    ''' Performs the same GET setup as webQueryData but returns the whole body decoded as UTF-8.
    ''' </summary>
    Public Shared Function webQueryText(ByVal lUrl As String, ByVal lContentType As String) As String
        On Error GoTo LErr
        Dim oReq As HttpWebRequest = WebRequest.Create(lUrl)
        Dim UrlRoot As String
        getSslPolicy()
        oReq.UseDefaultCredentials = True
        oReq.Credentials = CredentialCache.DefaultCredentials
        If oReq.Proxy IsNot Nothing Then
            oReq.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials
        End If

        oReq.Method = "Get"
        oReq.ContentType = lContentType
        oReq.ContentLength = 0
        oReq.Timeout = 60000

        UrlRoot = getDomain(lUrl)
        oReq.Referer = UrlRoot
        oReq.ServicePoint.Expect100Continue = False
        oReq.Expect = ""


        Dim reader As New StreamReader(oReq.GetResponse().GetResponseStream, System.Text.Encoding.UTF8)
        Dim strContent As String = reader.ReadToEnd
        reader.Close()
        Return strContent
' Failures are logged and put in sErrStr, and execution resumes at the next statement rather than
' leaving the function at once.
LErr:
        writeLog("sys:webQueryText 錯誤 > " & lUrl & "> " & Err.Description)
        sErrStr = Err.Description
        Resume Next
    End Function

    Public Shared Function webQueryPost(ByVal lUrl As String, ByVal lData As String, ByVal lContentType As String) As String
        Try
            Dim oReq As HttpWebRequest = WebRequest.Create(lUrl)
            Dim UrlRoot As String
            getSslPolicy()
            oReq.UseDefaultCredentials = True
            oReq.Credentials = CredentialCache.DefaultCredentials
            If oReq.Proxy IsNot Nothing Then
                oReq.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials
            End If
            ' 360000 ms is six minutes, much longer than the 60-second GET helpers.
            oReq.Timeout = 360000 '//6分鐘
            UrlRoot = getDomain(lUrl)
            oReq.Referer = UrlRoot
            ' ContentLength is the UTF-8 byte count, not the character count, so a body of one CJK
            ' character declares 3 bytes.
            Dim oByte() As Byte = System.Text.Encoding.UTF8.GetBytes(lData)
            oReq.Method = "POST"
            oReq.ContentType = lContentType
            oReq.ContentLength = oByte.Length
            oReq.GetRequestStream().Write(oByte, 0, oByte.Length)
            Dim reader As New StreamReader(oReq.GetResponse().GetResponseStream, System.Text.Encoding.UTF8)
            Dim strContent As String = reader.ReadToEnd
            reader.Close()
            Return strContent
        Catch ex As Exception
            writeLog("sys:webQueryPost 錯誤 > " & lUrl & ">" & Err.Description)
            sErrStr = ex.ToString
            Return ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when the DB entry is not mode 3, or when a login-stage query fails the marker
    ''' check below. Returns "#err#='...'" for HTTP failures, and otherwise the response text with
    ''' control characters turned into spaces.
    ''' </summary>
    Public Shared Function webQuery(ByVal lDb As Integer, ByVal lSysid As Integer, ByVal lSouParm() As String, ByVal lSouByte()() As Byte) As String
        '//開始下載 檢查有幾KEY相同
        '== 目的是把下載字串分成每一行 20160222 
        Dim I As Integer
        '//02.使用 Proxy 時使用。
        If DBSet(lDb).mode <> 3 Then Return ""
        ' gPgmId2 is computed once and reused on every later call.
        If Len(gPgmId2) = 0 Then gPgmId2 = getReplaceID(gPgmId)
        Dim lPgmId2 As String = gPgmId2 '//下代號
        Dim TimeGoTo As DateTime = DateTime.Now '== 20160502
        Dim lTimeOut As Integer = DBTimeOut
        '//如果是登入,不要傳送密碼
        Dim sBuf As New StringBuilder(512)
        ' Applies only before login (gLoginMk = 0), for sysid 1, and when p1 is not empty: p1 must
        ' contain sLogFile or one of sPassParm entries 0, 1, 2, 8 or 9.
        If gLoginMk = 0 AndAlso lSysid = 1 AndAlso Len(lSouParm(1)) > 0 Then
            If InStr(lSouParm(1), sLogFile, CompareMethod.Text) = 0 AndAlso
                InStr(lSouParm(1), sPassParm(0), CompareMethod.Text) = 0 AndAlso
                InStr(lSouParm(1), sPassParm(1), CompareMethod.Text) = 0 AndAlso
                InStr(lSouParm(1), sPassParm(2), CompareMethod.Text) = 0 AndAlso
                InStr(lSouParm(1), sPassParm(8), CompareMethod.Text) = 0 AndAlso
                InStr(lSouParm(1), sPassParm(9), CompareMethod.Text) = 0 Then
                Return ""
            End If
            ' String.Contains compares ordinally and is not affected by Option Compare Text.
            ' Together the two checks therefore need at least one marker to appear in exactly the
            ' same case.
            If Not {sLogFile, sPassParm(0), sPassParm(1), sPassParm(2), sPassParm(8), sPassParm(9)}.Any(Function(str) lSouParm(1).Contains(str)) Then
                Return ""
            End If
        End If
        '== 20160219 增加 session 控制
        Dim LiveSpace As Long
        If gXmlMaxSession > 0 Then
            '==重新下載node資料
            If gXmlPrvTick > Now.Ticks Then
                ' While the window that ends at gXmlPrvTick is still open, each call counts
                ' against sOpenSession for this DB.
                sOpenSession(lDb) += 1
                If sOpenSession(lDb) >= gXmlMaxSession Then
                    ' Once the count reaches gXmlMaxSession, the call sleeps for the rest of the
                    ' window. Ticks are 100 ns, so dividing by 10000 gives milliseconds:
                    ' 20,000,000 ticks left becomes a 2000 ms sleep. The count is not reset here,
                    ' so each later call in the same window also sleeps.
                    LiveSpace = gXmlPrvTick - Now.Ticks
                    If LiveSpace > 0 Then
                        Thread.Sleep(LiveSpace / 10000)
                    End If
                End If
            Else
                ' A new window opens tickBase ticks from now, and the per-DB counter starts again
                ' at zero.
                gXmlPrvTick = Now.Ticks + tickBase
                sOpenSession(lDb) = 0
            End If
        End If
        ' This call counter also decides below when KeepAlive is turned off.
        sHMSCounter += 1

        '+++ 做逾時 +++ sys=80 81 不理會逾時
        If lSysid <> 80 AndAlso lSysid <> 81 AndAlso checkSetTimeout(lSouParm(1)) Then
            lTimeOut = 60
        Else
            lTimeOut = getTimeOut(lTimeOut)
        End If

        ' Sysids 60000 to 61000 always get 600 seconds, which overrides both choices above.
        If lSysid >= 60000 AndAlso lSysid <= 61000 Then
            lTimeOut = 600  '== 先設 10分鐘逾時
        End If

        '=== 使用Server時間
        Dim lTime As Integer = If(sServerDate > 0, getServerDateTime(), 99999999)

        ' Only a non-positive result is replaced by the local time as HHmmss, so 09:05:07 gives
        ' 90507. The 99999999 default is kept as it is.
        If lTime <= 0 Then lTime = Format(DateTime.Now, "HHmmss")
        If sDate <= 0 Then sDate = getNowDate()

        InitWAF()
        Dim y As Integer
        Dim strToServer As String = ""
        Dim lSouLen As Integer = 0
        Dim lSouTotLen As Integer = 0
        setTimeTick(0)
        '= DB=&sys=&p1=&p2=
        lSouParm(0) = " dt=" & Format(sDate)
        lSouParm(0) += " tm=" & Format(lTime)
        lSouParm(0) += " qxe=" & getQxeEncode(2, sQxeDef2) & SQueryPlus
        ' SQueryMark is appended only in auto mode, and only when SQueryPlus does not already name
        ' SQueryNm.
        If gAutoMark > 0 AndAlso InStr(1, SQueryPlus, SQueryNm, CompareMethod.Text) = 0 Then
            lSouParm(0) += SQueryMark
        End If
        ' A DB other than 1 uses its own certificate string if it has one, and every other case
        ' uses sServerCer.
        If lDb > 1 AndAlso Len(sServerDBCer(lDb)) > 0 Then
            lSouParm(0) += " scer=" & sServerDBCer(lDb)
        Else
            lSouParm(0) += " scer=" & sServerCer
        End If
        ' When the filter reports a match, p1 becomes its first two characters followed by the
        ' whole of p1 with every space removed. For example, "ab c" becomes "ab" & "abc" =
        ' "ababc".
        If Len(gSQLWaf.match(lSouParm(1))) > 0 Then
            lSouParm(1) = Mid(lSouParm(1), 1, 2) & Replace(lSouParm(1), " ", "")
        End If

        ' Index 0 is skipped in both loops because p0 is the header being built here. Strings are
        ' counted in characters: for p1 = "abc", p2 = "de" and one 10-byte array, ccr2 = 5 and ccr
        ' = 15.
        For I = 1 To lSouParm.Length - 1
            lSouLen += Len(lSouParm(I))
        Next
        lSouTotLen = lSouLen
        For I = 1 To lSouByte.Length - 1
            lSouLen += lSouByte(I).Length
        Next
        '=====以上可能要求 MD5KEY1;
        '=====20180726 先upload 取KEY後再做D/B 2309=Create ByteArray
        If lDb = 1 Then
            ' The mode for DB 1 depends on the server's sXmlVer, and every other DB uses mode 1.
            ' It is set just before the header encode and encodeText calls below, and changed to 2
            ' right after them.
            Select Case sXmlVer
                Case Is < 1150921
                    sQxeMode = 1
                Case Is < 1161015
                    sQxeMode = 9
                Case Else
                    sQxeMode = 10
            End Select
        Else '其他的必須使用UTF8
            sQxeMode = 1
        End If
        Dim lConnect As String = DBSet(lDb).connect
        lConnect &= "?sys=" & Format(lSysid)
        lConnect &= "&ccr=" & Format(lSouLen) & "&ccr2=" & Format(lSouTotLen)
        lConnect &= "&sk=" & Format(lSysid) & webNSpMark
        lConnect &= "&su=" & sUserOrg
        lConnect &= "&post=1"
        lConnect &= "&sdb=" & Format(lDb)
        lConnect &= "&cver=1151104"
        ' The query string carries the sysid, both lengths, the DB index, a small value from the
        ' tick count modulo 99 (0 to 98), and the short getMip form. The long getMip form goes
        ' into the body header instead.
        lConnect &= "&r=" & Format(Now.Ticks Mod 99) & getMip(1, lPgmId2)
        '若未回應段期間
        lConnect &= "&tmo=" & Format(lTimeOut)
        strToServer += "&sf=" & gPgmFunid
        strToServer += "&tmo=" & Format(lTimeOut)
        strToServer += getMip(2, lPgmId2)
        '20211110
        If lDb > 1 AndAlso DBSet(1).connect <> DBSet(lDb).connect Then
            strToServer += "&cdb=1" 'from 通知用
        End If

        ' The lengths are repeated inside the header, so they travel both in the URL and in the
        ' encoded body.
        lSouParm(0) += gDBPCon1 & Format(lSouLen) & gDBPCon2 & Format(lSouTotLen) & strToServer
        '==== Add Memo
        If InStr(lSouParm(0), SQueryNm + "=", CompareMethod.Text) = 0 Then
            lSouParm(0) += SQueryMark
        End If
        ' Every "&" becomes a space before the whole header is encoded, so the header reaches the
        ' server as one value, p0.
        lSouParm(0) = getQxeEncode(21, lSouParm(0).Replace("&", " "))
        sBuf.Clear()
        For I = 0 To lSouParm.Length - 1
            sBuf.Append(" p").Append(Format(I)).Append("='").Append(encodeText(1, lSouParm(I))).Append("'")
        Next
        '===承接上面 20190331 edit
        '==  放過去的直接encode 再字串後傳 encodeReplaceSpace
        '==  回來 直接 decode 
        For I = 1 To lSouByte.Length - 1
            ' Byte arrays are sent as c1, c2 and so on from index 1, and each one is encoded into
            ' text like the p values.
            sBuf.Append(" c").Append(Format(I)).Append("='").Append(encodeText(1, lSouByte(I))).Append("'")
        Next
        ' None of the error returns below resets this, so after a failure sQxeMode stays at 2
        ' until the next call sets it again.
        sQxeMode = 2 '== 盡量前段先Encode再傳上, 要順道內部不Encode使用UTF8


        Dim strRet As String '== 大量下載 
        Dim oReq As HttpWebRequest = WebRequest.Create(lConnect)
        getSslPolicy()
        oReq.UseDefaultCredentials = True
        If oReq.Proxy IsNot Nothing Then
            oReq.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials
        End If
        oReq.Credentials = CredentialCache.DefaultNetworkCredentials
        oReq.ServicePoint.Expect100Continue = False
        oReq.Expect = ""
        If Len(DBSet(lDb).domain) > 0 Then
            oReq.Referer = DBSet(lDb).domain
        End If
        ' In unit mode 2 every request closes its connection. Otherwise every fifth call does,
        ' whenever sHMSCounter is a multiple of 5.
        Select Case sUnitMode
            Case 2
                oReq.KeepAlive = False '== 20200828
            Case Else
                If sHMSCounter Mod 5 = 0 Then oReq.KeepAlive = False
        End Select

        '20171009 增加關閉  ,以使用中的session
        System.Net.ServicePointManager.DefaultConnectionLimit = 100
        '//設置請求標頭
        oReq.UserAgent = "Mozilla/5.0 (Windows NT 10.0; Win64; x64)"
        oReq.Accept = "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8"
        oReq.ProtocolVersion = HttpVersion.Version11
        '== 若分開則會不一致, 20200826, 整串內透過是 parm '2320
        Dim lBuf As String = changeParm(1, sBuf.ToString)
        ' changeParm runs on the whole assembled body at once, and the result is sent as UTF-8
        ' bytes.
        Dim byteRequestBody() As Byte = System.Text.Encoding.UTF8.GetBytes(lBuf)
        ' The request timeout is the chosen seconds plus 5 seconds, so 60 gives 65000 ms.
        oReq.Timeout = lTimeOut * 1000 + 5000
        ' A p1 that names gV01File without ".ver" always gets 60 seconds, whatever timeout was
        ' chosen above.
        If InStr(1, lSouParm(1), gV01File, CompareMethod.Text) > 0 AndAlso InStr(1, lSouParm(1), ".ver", CompareMethod.Text) = 0 Then
            oReq.Timeout = 60000 '60 秒
        End If
        '== 定下回傳陣列
        strRet = ""
        oReq.Method = "POST"
        oReq.ContentType = "application/x-www-form-urlencoded ; charset=utf-8"
        oReq.ContentLength = byteRequestBody.Length
        Try
            Using stream As Stream = oReq.GetRequestStream()
                stream.Write(byteRequestBody, 0, byteRequestBody.Length)
            End Using
            Using res As HttpWebResponse = oReq.GetResponse
                Using sr = New StreamReader(res.GetResponseStream, System.Text.Encoding.UTF8)
                    sBuf.Clear()
                    While sr.EndOfStream = False
                        '每次取出一個字元
                        y = sr.Read
                        ' Characters 0 to 8, 11, 12 and 14 to 31 become spaces, while tab, LF and
                        ' CR (9, 10, 13) are kept.
                        Select Case y
                            Case Is < 0
                            Case Is <= 8
                                y = 32
                            Case 11 To 12
                                y = 32
                            Case 14 To 31
                                y = 32
                        End Select
                        sBuf.Append(ChrW(y))
                    End While
                End Using
            End Using
        Catch ex As WebException ' initial request is rejected or times out...
            ' An error that still has an HTTP response returns its status text as "#err#='...'"
            ' after the handling below.
            If (ex.Response IsNot Nothing) Then
                Dim response = CType(ex.Response, HttpWebResponse)
                Select Case response.StatusCode
                    Case HttpStatusCode.Forbidden, HttpStatusCode.BadRequest, HttpStatusCode.NotFound
                        ' Mail goes out only for the first 403, 400 or 404 while gWebErrCnt stays
                        ' above 1. The connect string is passed through hideParm before it goes
                        ' into the mail body.
                        gWebErrCnt += 1
                        If gWebErrCnt = 1 Then
                            Call comMail.insertMail(0, sSmtpMail, sSmtpName, "notify@mail.example", "", "WebQuery錯誤(40?)" & DBSet(lDb).DBNM, hideParm(DBSet(lDb).connect) & ":" & response.StatusDescription & vbCrLf & lConnect & vbCrLf & "p1:" & lSouParm(1) & vbCrLf & "p2:" & lSouParm(2), "")
                        End If
                    ' A 409 Conflict goes to sysPgmFail with the user id and p1 and sends no mail.
                    Case HttpStatusCode.Conflict
                        Call sysPgmFail(0, response.StatusDescription & vbCrLf & ">>" & sUserid & ":" & lSouParm(1))
                End Select
                Dim sDesc As String = response.StatusDescription
                response.Close()
                Return "#err#='" & sDesc & "'"
            End If
            ' With no response, the timeout case is reported with the configured seconds and the
            ' measured elapsed seconds since the call began. The timeout case is found by the
            ' message containing 逾時 (timeout).
            Dim TimeCurren As DateTime = DateTime.Now '== 20160502
            If InStr(ex.Message, "逾時", CompareMethod.Text) > 0 Then
                Call sysStdMsg("E000", ex.Message & ":" & Format(lTimeOut) & ">" & Format(New TimeSpan(TimeCurren.Ticks - TimeGoTo.Ticks).TotalSeconds) & vbCrLf & hideParm(DBSet(lDb).connect) & vbCrLf & lSouParm(1))
            End If
            Return "#err#='" & ex.ToString & "'"
        End Try
        strRet = sBuf.ToString
        oReq.Abort()
        oReq = Nothing
        '====check有 qxe
        If lSysid = 63 Then
            ' Only sysid 63 responses are passed back through getQxeEncode before they are
            ' returned.
            setTimeTick(0)
            strRet = getQxeEncode(2, strRet)
        End If
        ' Only the success path gets here and puts the mode back to 1.
        sQxeMode = 1
        Return strRet
    End Function

    ''' <summary>
    ''' Builds the client-identity query fragment once and caches it in sCompuerMip and
    ''' sCompuerMip2, so later changes to sUserid or gCerKey do not show until those are cleared.
    ''' </summary>
    Public Shared Function getMip(ByVal lKind As Integer, ByVal lPgmId As String) As String
        Dim FileName As String
        '//＝＝＝＝＝2212下載程式時要先處理IP問題，登入回應sGameip,sGamePort,sGameDB，決定IP下次要連那裹
        If Len(sCompuerMip) = 0 Then
            FileName = Dir(Application.ExecutablePath, FileAttribute.Normal)
            ' GetMacIp runs before sComputerIP2 and sComputerRnd are read into the fragment.
            GetMacIp()
            If FileName.IndexOf(".") > 0 Then
                FileName = Mid(FileName, 1, FileName.IndexOf("."))
            End If
            sCompuerMip = "&mip=" & sComputerIP2 & "&sr=" & sUserid & "&mnm=" & sComputerRnd
            '== 控制v01.txt下錯後直接換過不使用, jar版不用了
            sCompuerMip2 = sCompuerMip & "&sp2=" & getReplace(Dir(Application.ExecutablePath, FileAttribute.Normal), ".exe", "") & "&ck=" & gCerKey
            '== 自動設定 20211026
            If getCmdAssignInt("AUTO") > 0 OrElse getCmdAssignInt("AUTOGEN") > 0 OrElse getCmdAssignInt("JLOG") > 0 OrElse getCmdAssignInt("bat") > 0 Then
                ' Sets auto mode when any of AUTO, AUTOGEN, JLOG or bat is positive. webQuery
                ' checks gAutoMark before it first calls getMip, so a flag set here affects the
                ' header only from the next webQuery call.
                gAutoMark = 1
                sCompuerMip2 &= "&autokey=" & getCmdAssignInt("autokey")
            End If
        End If
        ' Kind 1 or less gives the short fragment, and any higher kind adds &sp2, &ck and possibly
        ' &autokey.
        If lKind <= 1 Then
            getMip = "&sp=" & lPgmId & sCompuerMip
        Else
            getMip = "&sp=" & lPgmId & sCompuerMip2
        End If
    End Function

    ''' <summary>
    ''' Accepts a server certificate only when .NET reports no policy errors at all.
    ''' </summary>
    Public Shared Function ValidateServerCertificate(sender As Object, certificate As X509Certificate, chain As X509Chain, sslPolicyErrors As SslPolicyErrors) As Boolean

        Return sslPolicyErrors = SslPolicyErrors.None
    End Function

    '== Server 是用同樣的編碼方式, 固定先換SQL Keyword
    Public Shared Function getJspConvertSql(ByVal lOrg As String) As String
        ' Replaces SQL keywords and symbols with $-tokens in a fixed order, where each replacement
        ' sees the result of the ones before it. For example, "insert into t values (1)" becomes
        ' "$ins$into t values (1)". " into " then no longer matches, because its leading space is
        ' gone, and " values " gives "$ins$into t$val$(1)".
        Dim toOld As String
        Dim toNew As String
        toOld = "insert "
        toNew = "$ins$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = "update "
        toNew = "$upd$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = "delete "
        toNew = "$del$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = "drop "
        toNew = "$drp$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = "truncate "
        toNew = "$tru$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = "create "
        toNew = "$crt$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = "alter "
        toNew = "$atr$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = "dump "
        toNew = "$dmp$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = " into "
        toNew = "$ito$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = "sysobjects"
        toNew = "$sobj$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = "select "
        toNew = "$sel$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = " where "
        toNew = "$whr$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = " join "
        toNew = "$jin$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = " from "
        toNew = "$frm$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = " table "
        toNew = "$tbl$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = " view "
        toNew = "$viw$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = " and "
        toNew = "$ad$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = " or "
        toNew = "$rr$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = " like "
        toNew = "$lik$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = " order "
        toNew = "$ord$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = " values "
        toNew = "$val$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = " between "
        toNew = "$btw$"
        lOrg = getReplace(lOrg, toOld, toNew)
        ' "having" and "group" have no surrounding spaces, so they are also replaced inside longer
        ' words: "groupid" becomes "$grp$id".
        toOld = "having"
        toNew = "$hav$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = "group"
        toNew = "$grp$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = "set "
        toNew = "$st$"
        lOrg = getReplace(lOrg, toOld, toNew)
        ' The symbols come last, and none of the earlier tokens contain <, > or +, so they are not
        ' rewritten again.
        toOld = "<"
        toNew = "$sml$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = ">"
        toNew = "$big$"
        lOrg = getReplace(lOrg, toOld, toNew)
        toOld = "+"
        toNew = "$p$"
        lOrg = getReplace(lOrg, toOld, toNew)
        Return lOrg
    End Function
    ''' <summary>
    ''' Sends every value in the URL with an empty POST body, and returns the UTF-8 response or
    ''' "#err#='...'" on any exception.
    ''' </summary>
    Public Shared Function webQueryJsp(ByVal lDb As Integer, ByVal lSysid As Integer, ByVal lSouParm() As String, ByVal lSouByte()() As Byte) As String
        Dim strRet As String
        Dim strToServer As String
        Dim strBuf As String

        strBuf = ""
        '///先將資料封裝起來，因為這些資料會根據請求的不同而改變
        strToServer = ""
        Try
            strToServer = DBSet(lDb).connect & "?sys=" & Format(lSysid)

            ' parm1 takes p2 and parm2 takes p1, each after keyword substitution, while parm3 is
            ' only trimmed.
            strToServer += "&parm1=" & getJspConvertSql(lSouParm(2))
            strToServer += "&parm2=" & getJspConvertSql(lSouParm(1))
            strToServer += "&parm3=" & Trim(lSouParm(3))
            strToServer += "&pgmid=" & gPgmId & "&utf=1"
            strToServer += "&dbuserid=" & sUserid
            strToServer += "&post=1&rnd=" & getRandom(2)
            Dim oReq As WebRequest = WebRequest.Create(strToServer)
            getSslPolicy()
            ' strBuf is always empty, so ContentLength is 0 and the request stream gets no bytes.
            Dim byteRequestBody() As Byte = System.Text.Encoding.Default.GetBytes(strBuf)
            oReq.Method = "POST"
            oReq.ContentType = "application/x-www-form-urlencoded"
            oReq.ContentLength = byteRequestBody.Length
            oReq.GetRequestStream().Write(byteRequestBody, 0, byteRequestBody.Length)
            Dim reader As New StreamReader(oReq.GetResponse().GetResponseStream, System.Text.Encoding.UTF8)
            strRet = reader.ReadToEnd()
            reader.Close()
            byteRequestBody = Nothing
            oReq = Nothing
        Catch ex As Exception
            ' Uses the same "#err#='" prefix as webQuery, so one check covers both paths.
            strRet = "#err#='" & ex.ToString & "'"
        End Try
        webQueryJsp = strRet
    End Function

    ''' <summary>
    ''' ErrStr2 is always updated first, even when display and logging are skipped because
    ''' gSPLogMark is set.
    ''' </summary>
    Public Shared Sub showDBMessage(ByRef lMessage As String, ByRef lMsg2 As String)

        ErrStr2 = lMsg2 '//印出為何回傳的SQL指令

        '顯示于提示訊息視窗
        If gSPLogMark <> 0 Then Exit Sub
        ' The message is shown only when both DBshowMsg and sshowMsg are 0.
        If DBshowMsg = 0 Then
            If sshowMsg = 0 Then
                Call sysStdMsg("E", lMessage + ">" + lMsg2)
            Else
                '頻表示最後有誤 停止關機
            End If
        End If
        ' Logging needs DBshowMsg = 0, a non-empty lMsg2 and sshowMsg other than 2, and skips any
        ' text that mentions sp_helpindex.
        If DBshowMsg = 0 AndAlso Len(lMsg2) > 0 Then
            If sshowMsg <> 2 Then
                If InStr(1, lMsg2, "sp_helpindex", CompareMethod.Text) = 0 Then
                    ' gSPLogMark is raised around writeLogItem, so a nested call to showDBMessage
                    ' during logging exits at the check above instead of recursing.
                    gSPLogMark = 1
                    writeLogItem(lMessage + ">" + lMsg2)
                    gSPLogMark = 0
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records which DB the bulk copy targets, then runs the full reset.
    ''' </summary>
    Public Shared Sub bcpInit(ByVal lDB As Integer)
        gBcpDb = lDB
        bcpInit()
    End Sub

    ''' <summary>
    ''' Resets all bulk-copy globals for gBcpDb, where 0 means DB 1. The settings come from the DB's
    ''' connect string and the BCP* command-line assignments.
    ''' </summary>
    Public Shared Sub bcpInit()

        Dim lTmp As String
        If gBcpDb = 0 Then gBcpDb = 1
        lTmp = DBSet(gBcpDb).connect
        ' Semicolons become spaces so getCmdItem can find the "source" and "catalog" items of the
        ' connect string.
        lTmp = getReplace(lTmp, ";", " ")

        gBcpWrite = -1
        gBcpMark = 0 '//不做變更
        gBCPTable = ""
        gBCPLen = 0
        gBcpUniCode = 0
        gBcpUpdateSql = ""

        '''* 1 限定為測項, 正式及處理 big  nchar
        Select Case sUnitMode
            ' gBcpBatchSize is set only in unit mode 1, and any other mode keeps its earlier
            ' value.
            Case 1
                gBcpBatchSize = 1000
        End Select
        If gBcpDb = 0 Then gBcpDb = 1

        gBcpSvrName = Trim(getCmdAssign("BCPSVR"))
        gBcpDBName = Trim(getCmdAssign("BCPDB"))
        gBcpPath = Trim(getCmdAssign("BCPPATH"))
        ' gBCPDup and gBcpBufLen change only when their assignments are given, so otherwise they
        ' keep the values from an earlier call.
        If Len(getCmdAssign("BCPDUP")) > 0 Then gBCPDup = Val(getCmdAssign("BCPDUP"))
        If Val(getCmdAssign("BCPBUF")) > 0 Then gBcpBufLen = Val(getCmdAssign("BCPBUF"))
        ' Adds a trailing backslash so the path can be joined directly with a file name.
        If Len(gBcpPath) > 0 AndAlso rightText(gBcpPath, 1) <> "\" Then gBcpPath += "\"
        '=== 若有指定本機 , .連bak資料庫時  不使用
        If Len(gBcpSvrName) > 0 Then
            ' An explicit BCPSVR always turns the mark on.
            gBcpMark = 1
        Else
            ' Without BCPSVR, the server comes from the connect string. BCPMK can set the mark,
            ' and a mode 3 DB forces it to 1 if it is still 0.
            gBcpSvrName = getCmdItem("source", lTmp)
            '== check server
            If Len(getCmdAssign("BCPMK")) > 0 Then gBcpMark = Val(getCmdAssign("BCPMK"))
            If gBcpMark = 0 AndAlso DBSet(gBcpDb).mode = 3 Then '// 5129 限定使用
                gBcpMark = 1 '//
            End If
        End If

        If Len(gBcpDBName) = 0 Then gBcpDBName = getCmdItem("catalog", lTmp)
        ' Mode 3 DBs use file type 8 with at most 3 blocks. Others use type 1 with 5 blocks when
        ' gBCPDup is positive and 20 when it is not.
        Select Case DBSet(gBcpDb).mode
            Case 3
                gBcpFileType = 8  '//BCP JSON
                gBcpBlockMax = 3
                '*** 
                Select Case sUnitMode
                    Case 1
                        gBcpBlockMax = 3
                End Select
            Case Else
                gBcpFileType = 1
                If gBCPDup > 0 Then
                    gBcpBlockMax = 5
                Else
                    gBcpBlockMax = 20
                End If
        End Select

        ' Counters and buffers start fresh, so anything buffered from an earlier run is dropped.
        gBcpKey = ""
        gBcpPreSql = ""
        gBcpTotCnt = 0
        gBcpBlockCnt = 0
        gBcpErrCnt = 0
        gBcpDelCnt = 0

        gBcpBuf = New StringBuilder()
        gBcpSqlBuf = New StringBuilder()

    End Sub

    '== WEB
    Public Shared Function bcpGenFile(ByVal lTableNm As String,
          ByVal lSouFile As String, ByVal lSql As String) As String
        ' Forwards to the four-argument overload with 91 as its first argument.
        bcpGenFile = bcpGenFile(91, lTableNm, lSouFile, lSql)
    End Function
End Class
