' Queues and sends the application's e-mail through System.Net.Mail, using settings read from the
' std10 rows whose userid starts with sys. mailInit loads the sender, SMTP host, port, login and a
' line-message token into shared fields. insertMail resolves the recipient and writes a header row
' into stn11 and base64 attachment rows into stn12. It then sends at once through sendMail,
' sendMail2 and sendMail3, or, when DBSet(1).mode is 3, leaves the row unsent for the queue pass.
' The queue pass sendMail(lKind) re-reads unsent rows, rebuilds attachments on disk and marks each
' row 1 or 9, and Option Compare Text makes every InStr and Select Case string test here
' case-insensitive.
Option Compare Text
Imports System.Net.Mail
Public Class comMail
    Public Shared sSmtpPort As Integer                  'SMTP 埠號
    Public Shared sSmtpUid, sSmtpPwd As String          'SMTP 帳號, 密碼
    Public Shared sLineToken As String = ""            'LINE 通知 token
    Public Shared sysMail As String = "sysmail@vendor.example"
    Public Shared sysMailNm As String = "統計資料庫系統"
    Public Shared sysErrCnt As Long = 0
    Public Shared sysErrLog As String = ""
    Public Shared sysErrTime As Integer = 0
    Public Shared sysMail2 As String
    Public Shared sysMailNm2 As String
    Public Shared sysMail3 As String
    Public Shared sysMailNm3 As String
    ''' <summary>
    ''' Schema-only stn11 and stn12 tables that insertMail opens through table slots 76 and 77; new
    ''' header and attachment rows are built from them, and they are reused across calls.
    ''' </summary>
    Public Shared mailTable1 As DataTable
    Public Shared mailTable2 As DataTable
    Public Shared mailRow1 As DataRow
    Public Shared mailRow2 As DataRow
    ''' <summary>
    ''' Sequence number written to sendseq. It is seeded from the clock the first time settings load
    ''' and wrapped back to 0 by insertMail.
    ''' </summary>
    Public Shared mailCnt As Integer
    ''' <summary>
    ''' Becomes 1 once insertMail has opened the cached tables, and drops back to 0 when slot 76 no
    ''' longer holds a live table.
    ''' </summary>
    Public Shared mailOpenMark As Integer = 0 '郵箱開啟訂記
    ''' <summary>
    ''' Set while SendLineMessage queues its own mail, so the nested insertMail call does not send
    ''' another line message and recurse.
    ''' </summary>
    Private Shared lineSending As Boolean = False
    ''' <summary>
    ''' The loading body runs only while sSmtpId is empty, so if the sys0 email holds no '|' part
    ''' the reload repeats on every call.
    ''' </summary>
    Public Shared Sub mailInit()
        Dim sSql As String
        Dim strAryMail() As String

        If Len(sSmtpId) = 0 Then
            ' A missing column or failed read skips that statement and carries on, leaving the
            ' cleared values in place.
            On Error Resume Next

            sSmtpMail = ""
            sSmtpName = ""
            sysMail = ""
            sysMailNm = ""


            sysMail2 = ""
            sysMailNm2 = ""

            sysMail3 = ""
            sysMailNm3 = ""

            sSmtpPort = 0
            sSmtpUid = ""
            sSmtpPwd = ""
            sSql = "select userid,username,email,wrktext from std10 where userid like 'sys%' "

            Dim tb As rtnTableCls = tableOpenTable(1, sSql, "")
            With tb
                Dim dr As DataRow
                For Each dr In tb.table.Rows
                    ' sys0 holds the SMTP settings and the line token; sys1 to sys3 are the three
                    ' system mailbox slots.
                    Select Case Trim(dr("userid"))
                        Case "sys0"
                            sSmtpMail = Trim(dr("email"))
                            sSmtpName = Trim(dr("username"))
                            sLineToken = getCmdItem("line", dr("wrktext"))
                            ' The sys0 email has the form sender|host:port:user:password, with
                            ' port, user and password optional. For example, a@x|smtp.h:587:u:p
                            ' gives sender a@x, host smtp.h, port 587, user u and password p. A
                            ' host without ':' keeps port 0 and no login.
                            If InStr(sSmtpMail, "|") > 0 Then
                                sSmtpId = Trim(Mid(sSmtpMail, InStr(sSmtpMail, "|") + 1))
                                sSmtpMail = Trim(Mid(sSmtpMail, 1, InStr(sSmtpMail, "|") - 1))

                                If InStr(sSmtpId, ":") > 0 Then
                                    strAryMail = Split(sSmtpId, ":")
                                    sSmtpId = Trim(strAryMail(0))
                                    If strAryMail.Length > 1 Then
                                        ' Val gives 0 for non-numeric text; port 0 later means the
                                        ' client's default port without SSL.
                                        sSmtpPort = Val(strAryMail(1))
                                    End If
                                    If strAryMail.Length > 2 Then
                                        sSmtpUid = Trim(strAryMail(2))
                                    End If

                                    If strAryMail.Length > 3 Then
                                        sSmtpPwd = Trim(strAryMail(3))
                                    End If
                                End If
                            End If
                        Case "sys1"
                            sysMail = Trim(dr("email"))
                            sysMailNm = Trim(dr("username"))
                            If sCalrimexMode > 0 Then
                                sysMail = "calrimex@vendor.example"
                            End If
                        Case "sys2"
                            sysMail2 = Trim(dr("email"))
                            sysMailNm2 = Trim(dr("username"))
                            If sCalrimexMode > 0 Then
                                sysMail2 = "calrimex@vendor.example"
                            End If
                        Case "sys3"
                            sysMail3 = Trim(dr("email"))
                            sysMailNm3 = Trim(dr("username"))
                            If sCalrimexMode > 0 Then
                                sysMail3 = "calrimex@vendor.example"
                            End If
                    End Select
                Next
            End With

            ' Blank slots fall back in a chain: sys1 takes the sys0 sender, then sys2 and sys3
            ' take whatever sys1 ended with.
            If Len(sysMail) = 0 Then
                sysMail = sSmtpMail
                sysMailNm = sSmtpName
            End If

            If Len(sysMail2) = 0 Then
                sysMail2 = sysMail
                sysMailNm2 = sysMailNm
            End If

            If Len(sysMail3) = 0 Then
                sysMail3 = sysMail
                sysMailNm3 = sysMailNm
            End If

            ' When sCalrimexMode is above 0, every loaded SMTP value is replaced with fixed ones,
            ' and all three system slots get one fixed address.
            If sCalrimexMode > 0 Then
                sSmtpMail = "sysmail@vendor.example"
                sSmtpName = "統計資料庫系統"
                sSmtpId = "msr.hinet.net"
                sSmtpPort = 587
                sSmtpUid = "<SMTP_USER>"
                sSmtpPwd = "<SMTP_PASSWORD>"

                sysMail = "calrimex@vendor.example"
                sysMail2 = "calrimex@vendor.example"
                sysMail3 = "calrimex@vendor.example"
            End If

            ' Unit mode 17 forces its own sender and host unless the loaded sender already
            ' contains that unit's domain.
            Select Case sUnitMode
                Case 17
                    If InStr(sSmtpMail, "agency-b.example") = 0 Then
                        sSmtpMail = "law@agency-b.example"
                        sSmtpId = "mail.agency-b.example"
                    End If
            End Select

            ' Ticks Mod 1000 seeds the sequence with a value from 0 to 999.
            mailCnt = (Now.Ticks Mod 1000.0)
        End If
        ' Runs on every call, even when the settings were already loaded.
        If mailCnt > 99999 Then
            mailCnt = 1
        End If
    End Sub
    ''' <summary>
    ''' The parameterless form is the queue pass with kind 0.
    ''' </summary>
    Public Shared Function sendMail() As Integer
        Return sendMail(0)
    End Function
    ''' <summary>
    ''' With kind 0 and DBSet(1).mode 3, nothing is read locally: webQuery request 120 goes out with
    ''' the computer name. A positive reply gives -1, otherwise 0.
    ''' </summary>
    Public Shared Function sendMail(lKind As Integer) As Integer
        ' Any error is logged with the step letters gathered in sTrace, then execution resumes at
        ' the statement after the failing one.
        On Error GoTo L1
        Dim mySmtp As New SmtpClient
        Dim rowSet As DataRow
        Dim rowDtl As DataRow
        Dim sSql As String
        Dim mailMsg As MailMessage
        Dim sWhere As String

        Dim mailSet As rtnTableCls
        Dim DtlSet As rtnTableCls
        Dim sTrace As String = "A"

        If lKind = 0 Then
            Dim sFun(2) As String
            Dim rrc(0)() As Byte
            Select Case DBSet(1).mode
                Case 3
                    sFun(1) = getComputerName()
                    If Val(webQuery(1, 120, sFun, rrc)) > 0 Then
                        Return -1
                    Else
                        Return 0
                    End If
            End Select
        End If


        sTrace &= "B"

        mailInit()
        sSql = "select  * from stn11 where sendkind=1 and sendmark=0  "
        ' sDate is handled as a yyyymmdd number, and only rows from the last few days are retried.
        ' On the first of January the bound is day 28 of the previous December (subtract 10000,
        ' add 1100 and 27). On the first of another month it is day 28 of the previous month
        ' (subtract 100, add 27). On any other day it is two days back.
        If (sDate Mod 10000) = 101 Then
            sSql &= " and senddt>=" & Format(sDate - 10000 + 1100 + 27, "")
        ElseIf (sDate Mod 100) = 1 Then
            sSql &= " and senddt>=" & Format(sDate - 100 + 27, "")
        Else
            sSql &= " and senddt>=" & Format(sDate - 2, "")
        End If
        mailSet = tableOpenTable(1, sSql, "stn11")
        sTrace &= "c"
        For Each rowSet In mailSet.table.Rows
            mailMsg = New MailMessage
            ' Rows without '@' in recmail are skipped and keep sendmark 0, so each pass sees them
            ' again while they fall inside the date window.
            If InStr(Trim(rowSet("recmail")), "@") > 0 Then
                sTrace = "A:" & Trim(rowSet("recmail"))
                ' senddt, sendtime and sendseq together pick out this header row and its stn12
                ' attachment rows.
                sWhere = " where senddt=" & Format(rowSet("senddt"), "0")
                sWhere &= " and sendtime=" & Format(rowSet("sendtime"), "0")
                sWhere &= " and sendseq=" & Format(rowSet("sendseq"), "0")

                sSql = "select * from stn12 " & sWhere
                DtlSet = tableOpenTable(1, sSql, "")
                Dim j As Integer = 0
                ' Attachment paths are 1-based to match sendMail3, which reads entries 1 to j. The
                ' array grows by 10 each time j reaches a multiple of 10.
                Dim lAttach(10) As String
                For Each rowDtl In DtlSet.table.Rows
                    If Len(Trim(rowDtl("content"))) > 0 Then
                        j += 1
                        If (j Mod 10) = 0 Then
                            ReDim Preserve lAttach(j + 10)
                        End If
                        ' Each stored base64 content is written back to a file of its stored name
                        ' under the work path before the send.
                        lAttach(j) = getWorkPath() & Trim(rowDtl("filname"))
                        base64ToFile(rowDtl("content"), lAttach(j))
                    End If
                Next
                sTrace &= "B"
                ' sendMail2 returns 0 only when the send threw, so sendmark becomes 1 for sent and
                ' 9 for failed. Either value keeps the row out of later passes, which select
                ' sendmark=0.
                If sendMail2(rowSet("sendmail"), rowSet("sendnm"), rowSet("recmail"), rowSet("recnm"), rowSet("subject"), rowSet("msgtext"), j, lAttach) <> 0 Then
                    sSql = "update stn11 set sendmark=1 " & sWhere
                Else
                    sSql = "update stn11 set sendmark=9 " & sWhere
                End If
                sTrace &= "C"
                executeSqlBatch(sSql)
            End If
        Next

        ' The updates are queued through executeSqlBatch and committed together after the loop.
        executeSqlCommit()

        Return -1
L1:
        writeLog("sendMail:" & sTrace & ">" & Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' These overloads fill defaults: the first sends no attachments, and the next uses the current
    ''' user's mail and name as sender.
    ''' </summary>
    Public Shared Function sendMail(lSendMail As String, lSendNm As String, lRecMail As String, lRecNm As String, lSubject As String, lContent As String) As Integer
        Dim lFile(1) As String
        Return sendMail(lSendMail, lSendNm, lRecMail, lRecNm, lSubject, lContent, 0, lFile)
    End Function
    Public Shared Function sendMail(lRecMail As String, lRecNm As String, lSubject As String, lContent As String, lFileCnt As Integer, lFile() As String) As Integer
        Return sendMail(sUserMail, sUserName, lRecMail, lRecNm, lSubject, lContent, lFileCnt, lFile)
    End Function
    ''' <summary>
    ''' Names given without addresses are turned into addresses by getMailIP, which also rewrites
    ''' the name argument in place. In mode 3 nothing is sent from here; the queue pass sendMail()
    ''' runs instead and hands the work to webQuery.
    ''' </summary>
    Public Shared Function sendMail(lSendMail As String, lSendNm As String, lRecMail As String, lRecNm As String, lSubject As String, lContent As String, lFileCnt As Integer, lFile() As String) As Integer
        Dim lRes As Integer
        If Len(lSendNm) > 0 And Len(lSendMail) = 0 Then
            lSendMail = getMailIP(lSendNm)
        End If
        If Len(lRecNm) > 0 And Len(lRecMail) = 0 Then
            lRecMail = getMailIP(lRecNm)
        End If
        Select Case DBSet(1).mode
            Case 3
                lRes = sendMail()
            Case Else
                lRes = sendMail2(lSendMail, lSendNm, lRecMail, lRecNm, lSubject, lContent, lFileCnt, lFile)
        End Select

        Return lRes
    End Function
    ''' <summary>
    ''' Splits a ';' list whose entries are either an address or Name(address). It returns the
    ''' addresses and writes the names back through the ByRef argument, both ending in ';'. For
    ''' example, 'N(a@x); b@y' returns 'a@x;b@y;' and sets the argument to 'N;b@y;'.
    ''' </summary>
    Public Shared Function getMailIP(ByRef lMail As String) As String
        Dim lStr As String = ""
        Dim lName As String = ""
        Dim lArr() As String
        Dim i As Integer
        lArr = Split(lMail, ";")
        For i = 0 To lArr.Length - 1
            lArr(i) = Trim(lArr(i))
            If Len(lArr(i)) > 0 Then
                If InStr(lArr(i), "(") > 0 Then
                    lStr &= Trim(Replace(Mid(lArr(i), InStr(lArr(i), "(") + 1), ")", "")) & ";"
                    lName &= Trim(Mid(lArr(i), 1, InStr(lArr(i), "(") - 1)) & ";"
                Else
                    lStr &= lArr(i) & ";"
                    lName &= lArr(i) & ";"
                End If

            End If
        Next
        lMail = lName
        Return lStr
    End Function
    ''' <summary>
    ''' Passes every argument straight to sendMail3.
    ''' </summary>
    Public Shared Function sendMail2(lSendMail As String, lSendNm As String, lRecMail As String, lRecNm As String, lSubject As String, lContent As String, lFileCnt As Integer, lFile() As String) As Integer
        Return sendMail3(lSendMail, lSendNm, lRecMail, lRecNm, lSubject, lContent, lFileCnt, lFile)
    End Function
    ''' <summary>
    ''' Tags addresses for sendMail3: kind 1 appends #cc# to each entry and kind 2 appends #bcc#.
    ''' Any other kind, or an empty input, comes back unchanged. For example, kind 1 turns 'a@x;b@y'
    ''' into 'a@x#cc#;b@y#cc#;' and 'a@x' into 'a@x#cc#'.
    ''' </summary>
    Public Shared Function getMailIP(lKind As Integer, lMailIp As String) As String
        Dim lMailTag As String
        If Len(lMailIp) = 0 Then
            Return lMailIp
        End If
        lMailTag = "#cc#"
        Select Case lKind
            Case 1
                lMailTag = "#cc#"
            Case 2
                lMailTag = "#bcc#"
            Case Else
                Return lMailIp
        End Select
        If InStr(lMailIp, ";") > 0 Then
            lMailIp &= ";"
            lMailIp = getReplace(lMailIp, ";", lMailTag & ";")
        Else
            lMailIp &= lMailTag
        End If
        Return lMailIp
    End Function
    ''' <summary>
    ''' Builds and sends one HTML message over SMTP. It returns -1 when no host is loaded, when the
    ''' recipient holds no '@', or after a successful send. It returns 0 after logging an exception.
    ''' </summary>
    Public Shared Function sendMail3(lSendMail As String, lSendNm As String, lRecMail As String, lRecNm As String, lSubject As String, lContent As String, lFileCnt As Integer, lFile() As String) As Integer
        Dim mySmtp As New SmtpClient
        Dim mailMsg As MailMessage
        Dim strMailIp As String
        Dim strMailNm As String
        Dim strMailMnm As String
        Dim istr As Integer

        Dim iWork As Integer = 0
        Dim iWork2 As Integer = 0
        Dim sWork As String = ""
        Dim sWork2 As String = ""

        mailInit()
        If Len(sSmtpId) = 0 Then
            Return -1
        End If

        If (Not iWork2) = 0 Then
            Return -1
        End If

        mailMsg = New MailMessage
        With mailMsg
            If InStr(lRecMail, "@") > 0 Then
                Try

                    .SubjectEncoding = System.Text.Encoding.UTF8
                    .BodyEncoding = System.Text.Encoding.UTF8
                    If sSmtpName = "smtpgw.agency-j.example" Then
                        sSmtpName = "smtp.agency-j.example"

                    End If
                    ' A missing or malformed sender falls back to the loaded SMTP sender. Only the
                    ' first of several ';'-separated senders is used for From.
                    If Len(lSendMail) = 0 OrElse InStr(lSendMail, "@") = 0 Then
                        lSendMail = sSmtpMail
                    End If
                    If Len(lSendNm) = 0 Then
                        lSendNm = sSmtpName
                    End If

                    If InStr(lSendMail, ";") > 0 Then
                        lSendMail = Trim(Mid(lSendMail, 1, InStr(lSendMail, ";") - 1))
                    End If
                    .From = New System.Net.Mail.MailAddress(lSendMail, lSendNm, System.Text.Encoding.UTF8)
                    ' The added ';' lets each pass cut one entry up to the next ';', and the loop
                    ' ends when the address list is used up. Names pair with addresses by
                    ' position; once the names run out, later addresses get an empty display name.
                    lRecMail &= ";"
                    lRecNm &= ";"

                    Do
                        strMailIp = Trim(Mid(lRecMail, 1, InStr(lRecMail, ";") - 1))
                        lRecMail = Trim(Mid(lRecMail, InStr(lRecMail, ";") + 1))

                        If InStr(lRecNm, ";") > 0 Then
                            strMailNm = Trim(Mid(lRecNm, 1, InStr(lRecNm, ";") - 1))
                            lRecNm = Trim(Mid(lRecNm, InStr(lRecNm, ";") + 1))
                        Else
                            strMailNm = lRecNm
                        End If

                        iWork += 1

                        If Len(strMailIp) > 0 Then

                            ' A #bcc# or #cc# tag from getMailIP(kind, …) routes an entry to Bcc
                            ' or CC. The tag is stripped, and an entry left empty is dropped;
                            ' untagged entries go to To.
                            If InStr(1, strMailIp, "#bcc#") > 0 Then
                                strMailMnm = "#bcc#"
                                strMailIp = Trim(getReplace(strMailIp, strMailMnm, ""))
                                If Len(strMailIp) > 0 Then
                                    .Bcc.Add(New System.Net.Mail.MailAddress(strMailIp, strMailNm, System.Text.Encoding.UTF8))
                                End If

                            ElseIf InStr(1, strMailIp, "#cc#") > 0 Then
                                strMailMnm = "#cc#"
                                strMailIp = Trim(getReplace(strMailIp, strMailMnm, ""))
                                If Len(strMailIp) > 0 Then
                                    .CC.Add(New System.Net.Mail.MailAddress(strMailIp, strMailNm, System.Text.Encoding.UTF8))
                                End If
                            Else

                                .To.Add(New System.Net.Mail.MailAddress(strMailIp, strMailNm, System.Text.Encoding.UTF8))
                            End If
                        End If
                    Loop While Len(lRecMail) <> 0

                    Try

                        If InStr(lSendMail, ";") > 0 Then
                            lSendMail = Mid(lSendMail, 1, InStr(lSendMail, ";") - 1)
                        End If
                        lSendMail = Trim(lSendMail)
                        If InStr(lSendMail, "@") > 0 Then
                            ' Replies are directed to the sender address.
                            .ReplyToList.Add(New MailAddress(lSendMail, lSendNm))
                        End If


                        ' Entries 1 to lFileCnt are read and entry 0 is ignored. A path is
                        ' attached only if Dir finds the file.
                        For istr = 1 To lFileCnt

                            If Len(lFile(istr)) > 0 AndAlso Len(Dir(lFile(istr), FileAttribute.Normal)) > 0 Then
                                .Attachments.Add(New Attachment(lFile(istr)))
                            End If

                        Next

                        .Subject = RTrim(lSubject) & sWork
                        ' The body is sent as HTML, so the line-break marker (or LF alone, as Mono's
                        ' text box gives) must become <br> or lines would run together.
                        lContent = getReplace(getReplace(lContent, sRtnMark, "<br>"), vbLf, "<br>")
                        .Body = RTrim(lContent)
                        .IsBodyHtml = True
                        .Priority = MailPriority.Normal

                        Dim mySmtp2 As New SmtpClient

                        ' A configured port also turns on SSL. With port 0 the client keeps its
                        ' default port and an unencrypted connection.
                        If sSmtpPort > 0 Then
                            mySmtp2.Port = sSmtpPort
                            mySmtp2.EnableSsl = True
                        End If
                        ' Order matters: the default credentials (what UseDefaultCredentials = True
                        ' sets; Mono refuses that property) come first, so explicit user and
                        ' password given below replace them.
                        mySmtp2.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials


                        If Len(sSmtpUid) > 0 Then
                            mySmtp2.Credentials = New System.Net.NetworkCredential(sSmtpUid, sSmtpPwd)
                        End If
                        mySmtp2.Host = sSmtpId

                        mySmtp2.Timeout = 30000
                        mySmtp2.Send(mailMsg)
                        mySmtp2.Dispose()
                    Catch ex As Exception
                        ' A failed send is logged and reported as 0. The outer Catch covers
                        ' failures while building the message, such as an address that MailAddress
                        ' rejects.
                        writeLog("電子郵件傳送錯誤1 (" & ex.Message & ")" & sWork2 & ":" & sSmtpName & ":" & lRecMail & ":" & sSmtpId)
                        Return 0
                    End Try
                Catch ex As Exception

                    writeLog("電子郵件傳送錯誤2 (" & ex.Message & ")" & sWork2 & ":" & sSmtpName & ":" & sSmtpId)
                    Return 0

                Finally
                    ' Disposing the message also releases the attachment file streams.
                    mailMsg.Dispose()
                    mySmtp.Dispose()
                End Try

            End If
        End With
        Return -1
    End Function
    ''' <summary>
    ''' Takes the part of lRecId before any ';' and looks it up as an organisation in stc01, then as
    ''' a user in std10; organisation rows sort first. The first row whose address holds '@'
    ''' supplies the address, and the name comes from the last row read. With no rows, the id itself
    ''' is both name and address.
    ''' </summary>
    Public Shared Function insertMail(lSrl As Integer, lRecId As String, lSubject As String, lContent As String, lFile As String) As Integer
        Return insertMail(lSrl, lRecId, lSubject, lContent, lFile, 0)
    End Function
    Public Shared Function insertMail(lSrl As Integer, lRecId As String, lSubject As String, lContent As String, lFile As String, lImpMark As Integer) As Integer

        Dim rowSet As DataRow
        Dim tbSet As DataTable
        Dim sSql As String
        Dim sMail As String
        Dim sNm As String
        Dim sKid As String

        sKid = lRecId
        If InStr(sKid, ";") > 0 Then
            sKid = Mid(sKid, 1, InStr(sKid, ";") - 1)
        End If
        ' Single quotes are doubled because the id goes inside a SQL string literal.
        sKid = Replace(sKid, "'", "''")


        sSql = "select chiname,ipmail,1 srt from stc01 where orgid='" & sKid & "' "
        sSql &= " union select username,email,2 srt from std10 where userid='" & sKid & "' "
        sSql = sSql & " order by srt"
        sNm = lRecId
        sMail = lRecId

        If tableOpen(1, 79, sSql, "") <> 0 Then
            tbSet = tableGetSource(79)
            For Each rowSet In tbSet.Rows
                sNm = Trim(rowSet("chiname"))
                If InStr(rowSet("ipmail"), "@") > 0 Then
                    sMail = Trim(rowSet("ipmail"))
                    Exit For
                End If
            Next
            ' An address field may join several addresses with '|'. lSrl 0 uses all of them as a
            ' ';' list. Otherwise the lSrl-th address (1-based) is taken, or the first if that one
            ' is empty. If lSrl exceeds the count, the field stays as it was.
            If InStr(sMail, "|") > 0 Then
                If lSrl = 0 Then
                    sMail = Replace(sMail, "|", ";")
                Else
                    Dim strMail() As String
                    strMail = Split(sMail, "|")
                    If lSrl <= strMail.Length Then
                        sMail = strMail(lSrl - 1)
                    End If
                    If Len(sMail) = 0 Then
                        sMail = strMail(0)
                    End If
                End If

            End If
        End If


        insertMail = insertMail(lSrl, "", "", sMail, sNm, lSubject, lContent, lFile, lImpMark)
    End Function
    ''' <summary>
    ''' Looks only in std10 by user id and uses its email and username. When the query finds
    ''' nothing, the id itself is used for both.
    ''' </summary>
    Public Shared Function insertMailUid(lSrl As Integer, lRecId As String, lSubject As String, lContent As String, lFile As String, lImpMark As Integer) As Integer

        Dim rowSet As DataRow
        Dim sSql As String
        Dim sUid As String


        sUid = lRecId
        If InStr(sUid, ";") > 0 Then
            sUid = Mid(sUid, 1, InStr(sUid, ";") - 1)
        End If
        sUid = Replace(sUid, "'", "''")

        sSql = "select username,email from std10 where userid='" & sUid & "' "

        If tableOpen(1, 79, sSql, "") <> 0 Then
            rowSet = tableGetSource(79).Rows(0)
            insertMailUid = insertMail(lSrl, "", "", Trim(rowSet("email")), Trim(rowSet("username")), lSubject, lContent, lFile, lImpMark)
        Else
            insertMailUid = insertMail(lSrl, "", "", lRecId, lRecId, lSubject, lContent, lFile, lImpMark)
        End If
    End Function
    Public Shared Function insertMail(lSrl As Integer, lSendMail As String, lSendNm As String, lRecMail As String, lRecNm As String, lSubject As String, lContent As String, lFile As String) As Integer
        Return insertMail(lSrl, lSendMail, lSendNm, lRecMail, lRecNm, lSubject, lContent, lFile, 0)
    End Function
    ''' <summary>
    ''' Resolves the addresses and may send a line message. It then writes the stn11 header and
    ''' stn12 attachment rows and sends at once. It returns -1 on success and also when there is no
    ''' SMTP host or no recipient, and 0 if the header row cannot be inserted.
    ''' </summary>
    Public Shared Function insertMail(lSrl As Integer, lSendMail As String, lSendNm As String, lRecMail As String, lRecNm As String, lSubject As String, lContent As String, lFile As String, ByVal limpMark As Integer) As Integer
        Dim sLineId As String
        Dim sSql As String
        Dim sMailRecIP As String
        Dim sMailSendIP As String
        Dim iSendTime As Integer
        Dim iSendSeq As Integer

        Dim sMailAttach() As String
        Dim iAttachCnt As Integer
        Dim sLastStr As String

        mailInit()

        If Len(lSendNm) > 0 AndAlso Len(lSendMail) = 0 Then
            lSendMail = getMailIP(lSendNm)
        End If
        If Len(lRecNm) > 0 AndAlso Len(lRecMail) = 0 Then
            lRecMail = getMailIP(lRecNm)
        End If

        If Len(lRecMail) > 0 Then
            ' A recipient may end in #line# followed by a line id. The id is split off, and only
            ' the part before the marker is used as the mail address.
            If InStr(1, lRecMail, "#line#") > 0 Then
                sLineId = Trim(Mid(lRecMail, InStr(1, lRecMail, "#line#") + 6))
                lRecMail = Mid(lRecMail, 1, InStr(1, lRecMail, "#line#") - 1)
            End If
        End If


        ' A lineid command assignment takes precedence and fires for every mail. Otherwise the
        ' #line# id is used only for important mails (impmark above 0) when a token is loaded. The
        ' lineSending check keeps SendLineMessage's own mail from triggering another message.
        If Len(getCmdAssign("lineid")) > 0 AndAlso Not lineSending Then
            SendLineMessage(getCmdAssign("lineid"), lSubject)
        ElseIf limpMark > 0 AndAlso Len(sLineToken) > 0 AndAlso Len(sLineId) > 0 Then
            SendLineMessage(sLineId, lSubject)
        End If

        If Len(sSmtpId) = 0 OrElse Len(lRecMail) = 0 Then
            Return -1
        End If
        ' From here, errors are logged with the step letters in sLastStr, and execution resumes at
        ' the next statement.
        On Error GoTo L1
        sLastStr = "A"

        ' When sCalrimexMode is above 0, recipients are redirected to one fixed address unless
        ' they contain one of the allowed marks. Unit mode 6 is exempt.
        If sCalrimexMode > 0 Then

            Select Case sUnitMode
                Case 6

                Case Else
                    If InStr(1, lRecMail, "calrimex") = 0 AndAlso InStr(1, lRecMail, "tester1") = 0 AndAlso InStr(1, lRecMail, "tester2") = 0 AndAlso InStr(1, lRecMail, "tester3") = 0 Then
                        lRecMail = "calrimex@vendor.example"
                    End If

            End Select
        End If

        ' The cached tables are reopened if slot 76 no longer points at a live table.
        If mailOpenMark > 0 Then
            sLastStr &= "@"
            If mailTable1 Is Nothing OrElse TblSet(76).dbidx = 0 Then
                mailOpenMark = 0
            ElseIf DBSet(TblSet(76).dbidx) Is Nothing Then
                mailOpenMark = 0
            ElseIf DBSet(TblSet(76).dbidx).DS.Tables(TblSet(76).tableid) Is Nothing Then
                mailOpenMark = 0
            End If
        End If
        If mailOpenMark = 0 OrElse mailTable1 Is Nothing Then
            sLastStr &= "$"
            mailInit()
            mailOpenMark = 1
            ' The where clause is never true, so these queries return no rows and serve only to
            ' give tables with the stn11 and stn12 columns for NewRow.
            tableOpen(1, 76, "select * from stn11 where sendkind=1 and senddt=0 and 0 =1 ", "stn11")
            tableOpen(1, 77, "select * from stn12 where sendkind=1 and senddt=0 and 0 =1 ", "stn12")

            mailTable1 = tableGetSource(76)
            mailTable2 = tableGetSource(77)

        End If

        mailCnt += 1
        If mailCnt > 10000 Then
            mailCnt = 0
        End If

        ' The last-SQL value is saved here and restored after the inserts and the send.
        sSql = curExecSql

        If Len(lSendNm) = 0 And Len(lSendMail) = 0 Then
            lSendMail = sSmtpMail
            lSendNm = sSmtpName
        End If

        ' getIpAddress reduces a '|' address list to one entry by lSrl. An empty sender falls back
        ' to the current user's address.
        sMailRecIP = getIpAddress(lSrl, lRecMail)
        sMailSendIP = getIpAddress(lSrl, lSendMail)
        iSendTime = getServerDateTime()
        iSendSeq = mailCnt
        ReDim sMailAttach(5)

        mailRow1 = mailTable1.NewRow
        If Len(sMailSendIP) = 0 Then
            sMailSendIP = getIpAddress(lSrl, sUserMail)
        End If
        If Len(lSendNm) = 0 Then
            lSendNm = sUserName
        End If
        If Len(lRecMail) > 0 And Len(lRecNm) = 0 Then
            lRecNm = lRecMail
        End If
        sLastStr &= "b0"
        mailRow1("sendkind") = 1
        ' sendmark 1 marks the row as handled because it is sent just below. In mode 3 it stays 0
        ' so the queue pass picks it up.
        mailRow1("sendmark") = 1
        Select Case DBSet(1).mode
            Case 3
                mailRow1("sendmark") = 0
        End Select


        mailRow1("senddt") = sDate
        mailRow1("sendtime") = iSendTime
        mailRow1("sendseq") = iSendSeq
        mailRow1("impmark") = limpMark
        sLastStr &= "b"
        mailRow1("sendid") = sUserid
        sMailSendIP = Replace(sMailSendIP, "(", "")
        sMailSendIP = Replace(sMailSendIP, ")", "")
        sMailRecIP = Replace(sMailRecIP, "(", "")
        sMailRecIP = Replace(sMailRecIP, ")", "")
        sLastStr &= "b1"
        If InStr(sMailSendIP, ";") > 0 Then
            sMailSendIP = Trim(Mid(sMailSendIP, 1, InStr(sMailSendIP, ";") - 1))
        End If
        ' Values are cut to the column limits: 250 characters for addresses and names, 2000 for
        ' subject and text.
        mailRow1("sendmail") = Mid(sMailSendIP & " ", 1, 250)
        mailRow1("sendnm") = Mid(lSendNm & " ", 1, 250)
        mailRow1("recmail") = Mid(sMailRecIP & " ", 1, 250)
        mailRow1("recnm") = Mid(lRecNm & " ", 1, 250)

        ' Line breaks in the subject become spaces so the subject stays on one line.
        lSubject = getReplace(lSubject, Chr(10), " ")
        lSubject = getReplace(lSubject, Chr(13), " ")


        mailRow1("subject") = Mid(Trim(lSubject) & " ", 1, 2000)
        mailRow1("msgtext") = Mid(Trim(lContent) & " ", 1, 2000)
        mailRow1("rettext") = ""
        mailRow1("retid") = ""
        mailRow1("retdt") = 0
        mailRow1("rettime") = 0

        sLastStr &= "c2"
        ' lFile is a ';' list of paths. Each file found gets the next attachseq (1, 2, …), a stn12
        ' row with its base64 content, and a slot in sMailAttach for the direct send; missing
        ' files are skipped. The array grows by 5 at each multiple of 5.
        iAttachCnt = 0
        If Len(lFile) > 0 Then
            Dim sFind As String
            Dim sFileName As String
            Dim iTmp As Integer

            sFind = lFile & ";"
            Do
                iTmp = InStr(sFind, ";")
                If iTmp > 0 Then
                    sFileName = Mid(sFind, 1, iTmp - 1)
                    sFind = Mid(sFind, iTmp + 1)
                Else
                    sFileName = sFind
                    sFind = ""
                End If
                If Len(sFileName) > 0 And Len(Dir(sFileName, FileAttribute.Normal)) > 0 Then
                    iAttachCnt += 1
                    If (iAttachCnt Mod 5) = 0 Then
                        ReDim Preserve sMailAttach(iAttachCnt + 5)
                    End If
                    sMailAttach(iAttachCnt) = sFileName
                    mailRow2 = mailTable2.NewRow
                    mailRow2("sendkind") = 1
                    mailRow2("senddt") = sDate
                    mailRow2("sendtime") = iSendTime
                    mailRow2("sendseq") = iSendSeq
                    mailRow2("attachseq") = iAttachCnt
                    mailRow2("filname") = Dir(sFileName, FileAttribute.Normal)
                    mailRow2("content") = fileToBase64(sFileName)
                    tableInsert(77, mailRow2)
                End If
            Loop While Len(sFind) > 0
        End If
        sLastStr &= "C"
        mailRow1("attachcnt") = iAttachCnt
        sLastStr &= "d1"
        ' A failed header insert is retried once after setSleep(1) with the next sequence number,
        ' which gives a new senddt/sendtime/sendseq triple. A second failure is logged and returns
        ' 0.
        If Not tableInsert(76, mailRow1) Then
            sLastStr &= "F"

            setSleep(1)
            mailCnt += 1
            sLastStr &= "g"
            mailRow1("sendseq") = mailCnt
            sLastStr &= "h"
            If Not tableInsert(76, mailRow1) Then
                writeLog("新增郵件錯誤1!! (" & ErrStr & ")")
                Return 0
            End If
        End If
        sLastStr &= "E"
        ' mailCnt drops back to 0 at each multiple of 1000.
        If (mailCnt Mod 1000) = 0 Then
            mailCnt = 0
        End If

        ' Mode 3 leaves the queued row to the queue pass; otherwise the same data is sent directly
        ' with the attachment list.
        Select Case DBSet(1).mode
            Case 3
                sendMail()
            Case Else
                sendMail(sMailSendIP, lSendNm, sMailRecIP, lRecNm, Trim(lSubject), Trim(lContent), iAttachCnt, sMailAttach)
        End Select

        curExecSql = sSql

        Return -1
L1:

        writeLog("新增郵件錯誤2!!" & sLastStr & ":" & Err.Description)
        Resume Next

    End Function
    Public Shared Sub mailComplete()

    End Sub
    ''' <summary>
    ''' Picks one address from a '|' list whose entries may start with a numeric code and ':'.
    ''' Scanning from the last entry, the first whose code equals lSrl, equals lSrl rounded down to
    ''' tens, or is 0 (no code) wins; failing that, the first entry is used. For example,
    ''' '10:a@x|20:b@y' gives b@y for lSrl 25 and a@x for lSrl 10. Input without '|' is returned
    ''' unchanged.
    ''' </summary>
    Public Shared Function getIpAddress(lSrl As Integer, lOrgIP As String) As String
        Dim lStr As String
        Dim i As Integer
        Dim sWork As String
        Dim istr() As String
        Dim imode() As Integer
        Dim iTotal As Integer

        If InStr(lOrgIP, "|") = 0 Then
            getIpAddress = lOrgIP
            Exit Function
        End If

        ReDim istr(10)
        ReDim imode(10)
        iTotal = 1
        For i = 1 To Len(lOrgIP)
            lStr = Mid(lOrgIP, i, 1)
            Select Case lStr
                Case ":"
                    imode(iTotal) = Val(sWork)
                    sWork = ""
                Case "|"
                    istr(iTotal) = Trim(sWork)
                    sWork = ""
                    iTotal += 1
                Case Else
                    sWork &= Mid(lOrgIP, i, 1)
            End Select
        Next
        ' A trailing '|' leaves sWork empty, so the empty last slot is dropped from the count.
        If Len(sWork) > 0 Then
            istr(iTotal) = Trim(sWork)
        Else
            iTotal -= 1
        End If
        For i = iTotal To 1 Step -1
            If (lSrl = imode(i)) Or Int(lSrl / 10) * 10 = imode(i) Or imode(i) = 0 Then
                Return istr(i)
            End If
        Next
        Return istr(1)
    End Function

    ''' <summary>
    ''' First queues a mail copy of the message, with lineSending set so insertMail does not call
    ''' back here. It then sets up connection slot 4 and sends webQuery request 63002 with the id
    ''' and text wrapped in '|' as the lineid and message parameters. Errors are skipped, so it
    ''' always returns -1.
    ''' </summary>
    Public Shared Function SendLineMessage(ByVal lLineId As String, ByVal lMessage As String) As Integer
        On Error GoTo L0
        lineSending = True
        insertMail(0, "calrimex@vendor.example", "處理異常", lMessage, "")
        lineSending = False
        If DBSet(4) Is Nothing Then
            With DBSet(4)
                If .connect Then
                End If
            End With
        End If
        setTimeTick(1)
        setDB(4, 3, getQxeEncode(2, "<ENCODED_CONNECTION>"))
        Dim sFun(2) As String
        Dim rrc(0)() As Byte
        sFun(1) = " lineid=|" & lLineId & "| message=|" & lMessage & "| "
        webQuery(4, 63002, sFun, rrc)

        Return -1
L0:
        Resume Next
    End Function
End Class
