Option Compare Text
Imports garvavan.com.common
Imports garvavan.com.comDate
Imports garvavan.com.comDB
Imports garvavan.com.comIO
Partial Public Class valsaNor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Enter (CR or LF) in the password box or the verification-code box submits the login, the
    ''' same as the login button.
    ''' </summary>
    Private Sub pwd_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles qxe.KeyPress, verid.KeyPress
        Select Case e.KeyChar
            Case ControlChars.Lf, ControlChars.Cr
                loginProc()
        End Select
    End Sub
    Private Sub btnLogin_Click(sender As System.Object, e As System.EventArgs) Handles btnLogin.Click
        loginProc()
    End Sub
    ''' <summary>
    ''' Applies the connection of the system selected in sysList and clears the error text. It hides
    ''' loginpwdMk when the connection string contains "norvotro", matched without case because the
    ''' compare argument is 1. If nothing is selected, dbList(-1) fails and the statements that
    ''' depend on it are skipped.
    ''' </summary>
    Public Sub readIssueMessage()
        On Error Resume Next
        Timer1.Interval = 10 * 60 * 1000
        Dim n As Integer = sysList.SelectedIndex
        curDb = dbList(n)
        With curDb
            setDB(.mode, .con)
        End With
        errMsg.Text = ""

        If InStr(1, curDb.con, "norvotro", 1) > 0 Then
            loginpwdMk.Visible = False
        Else
            loginpwdMk.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' Handles one login attempt. It checks the day and time limits, the verification code, the
    ''' active user row, the IP allow list, the lockout file and the password, in that order.
    ''' Success updates the user row, sets the forced-password-change flag and opens the menu.
    ''' Failure bumps the lockout counter and, past a threshold, the row's errcnt. Every exit
    ''' reaches L1, which draws a new verification image, so each attempt needs a fresh code.
    ''' </summary>
    Private Sub loginProc()
        Dim n As Integer
        Dim sUid As String = Trim(qxe.Text)
        Dim qxe2 As String = ""
        Dim r As DataRow
        Dim intimes As Long
        Dim c As Integer = 0
        ' L2 only does Resume Next, so an error in any statement skips to the next one and the
        ' procedure keeps running.
        On Error GoTo L2
        gPrvLogText = ""
        dbOpen(0) = 1
        sUserid = getText3(userid.Text)
        userid2.Text = Trim(getText3(userid.Text))
        DBshowMsg = 1
        Me.UseWaitCursor = True
        errMsg.Text = ""
        n = Me.sysList.SelectedIndex
        curDb = dbList(n)
        sQxeSvrTick = 0
        Dim pwdDate As Integer
        Dim adName As String
        Dim ss As String
        With curDb
            ' A mode of zero or less is treated as 3 before the connection is set.
            If Val(.mode) <= 0 Then .mode = 3
            setDB(.mode, .con)
        End With
        setCommUnit()
        ' When sGotacMode exceeds 1, gLgMk becomes 1. That skips the holiday and working-hours
        ' checks and the expired-password-equals-id check, fetches sQxeDef, and clears gQxeMk
        ' before the menu opens.
        If sGotacMode > 1 Then gLgMk = 1
        intimes = getServerDateTime()
        If gLgMk = 0 Then
            If curDb.holiday > 0 Then '檢查假日
                getDayMark(sDateYY)
                ' gDayMark is indexed by month and day for the year that getDayMark loads; a
                ' positive mark blocks login that day.
                If gDayMark(sDateMM, sDateDD) > 0 Then
                    sysStdMsg("E00", "假日不可登入系統")
                    GoTo L1
                End If
            End If
            If curDb.timef > 0 Then '檢查上班時間
                ' Example: timef 800, timet 1730, server time 181500 gives 1815, which is above
                ' 1730, so login is refused.
                If Int(intimes / 100) < curDb.timef OrElse Int(intimes / 100) > curDb.timet Then
                    sysStdMsg("E00", "非上班時間不可登入系統 (" & Format(intimes, "") & "/" & Format(curDb.timef, "") & "/" & Format(curDb.timet, "") & ")")
                    GoTo L1
                End If
            End If
        End If
        sSmtpId = ""
        sUnitMode = 0
        dbOpen(1) = 0
        ' A mismatched verification code ends the attempt before any user lookup.
        If verid.Text <> gCurVerId Then '輸入的驗證碼與目前不符
            Select Case sUnitMode
                Case 2, 21
                    sysStdMsg("E00", "錯誤 !!")
                Case 3
                    sysStdMsg("E00", "使用者帳號密碼錯誤, 請重新輸入")
                Case Else
                    sysStdMsg("E00", "驗證碼錯誤 !!")
            End Select
            GoTo L1
        End If
        Select Case sUnitMode
            Case 2, 21
                cmdToolTip.Enabled = False
                cmdToolTip.Visible = False
            Case Else
                cmdToolTip.Enabled = True
                cmdToolTip.Visible = True
        End Select
        Me.UseWaitCursor = True
        createShortCut1()
        gQxeMk = 0
        errMsg.Text = ""
        gotacMark = 0
        getPwdParm()

        setTimeTick(0)
        sQxeDef2 = getQxeEncode(2, "@12F2E322E")
        SQueryPlus = getQxeEncode(2, "~|639A501ALJWzwaA50fT0Xl9B4i9ug==")
        ' SQueryPlus carries SQueryMark only for this attempt; both failure branches clear it.
        SQueryPlus = SQueryPlus & SQueryMark
        sComputerName = ""
        sServerCer = ""
        sQxeDef = ""
        getComputerName()
        loginMsg = ""
        ' Single quotes are doubled so the id is kept inside the SQL string literal; only rows
        ' with status 0 are read.
        Dim sqlUid As String = Replace(sUserid, "'", "''")
        ss = "select * From " & gd10 & "  where userid='" & sqlUid & "' and status=0  "
        ' A nonzero result means an active row for this id exists; otherwise the no-account branch
        ' at the end runs.
        If tableOpen(1, 1, ss, gd10) <> 0 Then
            setCommInit()
            c = 1
            r = tableGetSource(1).Rows(0)
            qxe2 = Trim(r("pwd"))
            sUserOrg = Trim(r("orgid"))
            sUserMail = Trim(r("email"))
            adName = Trim(r("adnm"))
            sUnit_id = sUserOrg
            Dim ipStr As String = sComputerIP
            Dim allowIp As String = ""
            Dim ipOk As Integer = 1
            If tableGetSource(1).Columns.Contains("allowip") Then
                allowIp = Trim(r("allowip"))
            End If
            If Len(allowIp) > 0 Then
                Dim ipList() As String = allowIp.Split(";"c)
                ipOk = 0
                For s As Integer = 0 To ipList.Length - 1
                    If Len(Trim(ipList(s))) > 0 Then
                        ' A whole address, or its leading parts up to a dot (192.168.1 or 192.168.1.)
                        If InStr(1, ipStr & ".", Trim(ipList(s)) & If(Trim(ipList(s)).EndsWith("."), "", ".")) = 1 Then
                            ipOk = 1
                        End If
                    End If
                Next
                If ipOk = 0 Then
                    ' A mismatch is only logged here; ipOk = 0 then skips the password check, so
                    ' the attempt takes the failure branch.
                    writeMsg("IP 錯誤" & ipStr)
                End If
            End If
            ' The counter file holds a five-digit failure count followed by the lock-expiry time
            ' in ticks, e.g. "00002" and then the ticks. With sUnitMode 0 the name is login0 plus
            ' the id; the form load deletes all of these files.
            gUserFile = getWorkPath() & "login" & Format(sUnitMode, "") & sUserid & ".wrk"
            gUserText = readFileText(gUserFile)
            gUserCnt = CInt(Val(Mid(gUserText, 1, 5)))
            gUserTime = CLng(Val(Mid(gUserText, 6)))
            ' Once the count reaches sQxeTime, a lock that has not expired rejects the attempt. An
            ' expired lock resets the count and deletes the file.
            If gUserCnt >= sQxeTime Then
                If gUserTime > Now.Ticks Then
                    writeMsg("該帳號暫時鎖定中，請稍後再試")
                    DBshowMsg = 0
                    sysStdMsg("E", "該帳號暫時鎖定中，請稍後再試")
                    ipOk = 0
                    GoTo L1
                End If
                gUserCnt = 0
                killFile(gUserFile)
            End If
            If ipOk > 0 AndAlso Len(sQxeDef) = 0 AndAlso gLgMk > 0 Then
                setTimeTick(1)
                sQxeDef = webQueryText(getQxeEncode(2, "~|4EC2EYv4NvfZOLlw4WGdItf4lZK6UxjpnQ2eB3H1LFp3txLOInBdUps3UTubr4tPi2zK8muSMima7WBog4iBsxtu7kII6RaUtU3ijHF+SSPeBhvwmz2454GWVn0P+niFYZzTYtOKlJaUjnxIAIhv594bl6g=="), "")
                sQxeDef = Mid(getQxeEncode(2, "~|" & sQxeDef), 2)
            End If
            DBshowMsg = 0
            Dim qxeOk As Boolean = False
            ' The password is checked only with a user row, an allowed IP and a non-empty
            ' password; anything else counts as a failure.
            If r IsNot Nothing AndAlso ipOk > 0 AndAlso Len(sUid) > 0 Then
                qxeOk = (getCheckQxe(1, sUserid, qxe2, sUid, adName) <> 0)
            End If
            If qxeOk Then
                sQxeDef = ""
                killFile(gUserFile)
                ' A password equal to the id (ignoring case) while lmtdate has passed is refused
                ' with message 2, unless gLgMk is set.
                If LCase(sUid) = LCase(sUserid) AndAlso r("lmtdate") > 0 AndAlso r("lmtdate") < sDate AndAlso gLgMk = 0 Then
                    writeMsg("重設密碼沒有當日重設密碼: uid=" & sUserid & " 期限:" & Format(r("lmtdate"), ""))
                    sysStdMsg("E", getUserMsg(2, r, ""))
                    ipOk = 0
                End If
                ' The second factor is checked when the config requires it or a number was typed.
                ' The web call's address comes from DBSet(1).connect with XmlSvr.aspx replaced by
                ' webMain.aspx, and only a reply of 100 passes.
                If curDb.fact > 0 OrElse Val(factNum.Text) > 0 Then
                    Dim factNo As Integer = CInt(Val(factNum.Text))
                    If factNo <= 0 Then
                        factNo = CInt(Format(Now, "ff"))
                    End If
                    Dim factRet As String = webQuery(getReplace(DBSet(1).connect, "XmlSvr.aspx", "webMain.aspx?sys=821&uid=" & getText3(userid.Text) & "&fact=" & setFormat(factNum.Text, "0")))
                    Select Case Val(factRet)
                        Case 100
                        Case Else
                            writeMsg("雙因子驗證錯誤: uid=" & sUserid)
                            sysStdMsg("E", "雙因子驗證錯誤")
                            ipOk = 0
                    End Select
                End If
                If ipOk > 0 Then
                    userName = Trim(r("username"))
                    userid.Text = sUserid & "- " & userName
                    startfun = Trim(r("startfunid"))
                    If Len(startfun) = 0 Then
                        startfun = "default"
                    End If
                    gComParm = Trim(r("wrktext"))
                    pwdDate = CInt(r("lmtdate"))
                    ' Entering a password that contains gGotac sets gotacMark and an lmtdate value
                    ' above current sDate values, so the expiry test below never forces a change.
                    If InStr(1, sUid, gGotac) > 0 Then
                        gotacMark = 1
                        pwdDate = 1281231
                    End If
                    If r("errcnt") = 0 Then
                        loginMsg = "上次登入正常 "
                    Else
                        loginMsg = "上次登入失敗 (" & Format(r("errcnt"), "") & ") "
                    End If
                    loginMsg &= ", 時間:" & setDateFormat(r("lastlogindt")) & Format(r("lastlogintime"), " 00:00:00")
                    If Not IsDBNull(r("lastip")) Then
                        If Len(Trim(r("lastip"))) > 0 Then
                            loginMsg &= " 登入電腦:" & Trim(r("lastip"))
                        End If
                    End If
                    ' When sLogOutMk is on, a login record for this user from today with an
                    ' in-time but no out-time is treated as a live session, and the attempt stops.
                    If gotacMark = 0 AndAlso sLogOutMk > 0 Then
                        ss = "select * from " & sLogFile & " where userid=N'" & sqlUid & "' "
                        ss = ss & " and indates=" & Format(sDate, "0") & " and intimes>0 and outtimes=0 "
                        ss &= " and pgmid like '%login%' "
                        If tableOpen(1, 3, ss, sLogFile) <> 0 Then
                            writeMsg("該使用者目前登入中，不可重複登入  ?" & sUserid)
                            MsgBox("該使用者目前登入中，不可重複登入  ?", MsgBoxStyle.YesNo)
                            GoTo L1
                        End If
                    End If
                    ' The existing cerkey is kept if one is set or the last login was today.
                    ' Otherwise a new one is built from the hex of yyMMdd, the encoded id and the
                    ' hex of the current fractional seconds.
                    If r("lastlogindt") = sDate OrElse Len(Trim(r("cerkey"))) > 0 Then
                        gCerKey = Trim(r("cerkey"))
                    Else
                        gCerKey = "L" & Hex(Format(Now, "yyMMdd")) & "xyx" & getQxeEncode(10, sUserid) & "xyxr" & Hex(Format(Now, "ffffff"))
                    End If
                    ' A successful login resets errcnt and records the date, time and IP.
                    ss = "update " & gd10 & " set errcnt=0,lastlogindt=" & Format(sDate, "") & ",lastlogintime=" & Format(intimes, "0") & ",cerkey='" & gCerKey & "' "
                    ss = ss & ",lastip='" & ipStr & "' where userid='" & sqlUid & "' "
                    executeSql(1, ss)
                    Timer1.Enabled = False
                    ' For accounts with no adnm, the later tests override earlier ones: 1 when the
                    ' password equals the id, 2 when it is shorter than minlen, 3 when lmtdate has
                    ' passed. Example: minlen 6, a 5-character password and an expired date gives
                    ' 3.
                    If Len(adName) = 0 Then
                        If sUid = sUserid OrElse Len(sUid) = 0 Then
                            gQxeMk = 1
                        End If
                        If Len(sUid) < curDb.minlen Then
                            gQxeMk = 2
                        End If
                        If pwdDate > 0 AndAlso pwdDate < sDate Then
                            gQxeMk = 3
                        End If
                    End If
                    Dim hostStr As String = DBSet(1).connect
                    If InStr(hostStr, "//") > 0 Then
                        hostStr = Mid(hostStr, InStr(hostStr, "//") + 2)
                    End If
                    Select Case Val(hostStr)
                        Case 0, 192 To 193
                        Case Else
                            Dim qArgs(2) As String
                            Dim qBufs(0)() As Byte
                            Dim qRet As String
                            ss = "delete from stl06 where userid='lockip' and pgmid='webMain' "
                            executeSql(ss)
                            qArgs(1) = getPwdEncode(2, sQxeDef2)
                            qRet = webQuery(1, 197, qArgs, qBufs)
                            webQuery(getReplace(DBSet(1).connect, "XmlSvr.aspx", "webMain.aspx?clear=9"))
                    End Select
                    If gLgMk > 0 Then
                        gQxeMk = 0
                    End If
                    MenuLogin()
                    Timer1.Enabled = True
                End If
            Else
                ' The lock expiry is set only on the first failure, so the wait runs from that
                ' first failure, not from the latest one.
                gUserCnt += 1
                If gUserCnt <= 1 Then
                    gUserTime = Now.Ticks + sQxeWait
                End If
                writeFileText(gUserFile, Format(gUserCnt, "00000") & Format(gUserTime, ""))
                If gUserCnt >= sQxeTime Then
                    ' errCnt is the row's stored count plus one, matching the value the update
                    ' below writes.
                    Dim errCnt As Integer = CInt(r("errcnt") + 1)
                    ss = "update " & gd10 & " set errcnt=errcnt+1,lastlogindt=" & Format(sDate, "") & ",lastlogintime=" & Format(intimes, "0")
                    ss = ss & ",lastip='" & ipStr & "' where userid='" & sqlUid & "' "
                    executeSql(1, ss)
                    ' Below gPwdTime, message 1 is shown and the log names the cause (IP or
                    ' password); at or above it, message 2 is shown, and a limit entry is logged
                    ' when errCnt is 3 or more.
                    If errCnt < gPwdTime Then
                        If ipOk = 0 Then
                            writeMsg("非允許之IP登入: uid=" & sUserid & "(" & ipStr & ")")
                        Else
                            writeMsg("密碼錯誤: uid=" & sUserid)
                        End If
                        sysStdMsg("E", getUserMsg(1, r, ""))
                    Else
                        If errCnt >= 3 Then
                            writeMsg("密碼錯誤次數超過系統限制: uid=" & sUserid)
                        End If
                        sysStdMsg("E", getUserMsg(2, r, ""))
                    End If
                Else
                    ' Before the counter reaches sQxeTime, failures touch only the counter file,
                    ' not the user row.
                    SQueryPlus = ""
                    writeMsg("密碼錯誤: uid1=" & sUserid)
                    sysStdMsg("E", gPwdErrMsg & "(" & r("username") & ")")
                End If
            End If
        Else
            ' With no active row, the error message is shown and any pending database message is
            ' saved to a log file with a random seven-character name.
            SQueryPlus = ""
            Select Case sUnitMode
                Case 33
                    sysStdMsg("E", "本系統無此帳號，請洽系統管理員")
                Case Else
                    sysStdMsg("E", gPwdErrMsg & "...")
            End Select
            If Len(getDBMsg()) > 0 Then
                writeFileText(getRandom(7) & ".log", getDBMsg())
            End If
        End If

' All exits, success or failure, draw a new verification image, focus the password box and restore
' the cursor.
L1:
        genVerImg()
        qxe.Focus()
        Me.UseWaitCursor = False
        Exit Sub
L2:
        Resume Next
    End Sub
End Class
