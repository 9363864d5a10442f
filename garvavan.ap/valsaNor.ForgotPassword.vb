Option Compare Text

Imports System.Threading
Imports System.IO

Imports garvavan.com.common
Imports garvavan.com.comIO
Imports garvavan.com.comDB
Imports garvavan.com.comMail

Imports garvavan.com.Label

Partial Public Class valsaNor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Describes one selectable system entry in dbList, chosen by sysList.SelectedIndex. setFact
    ''' and cmdForget2_Click read mode and con for setDB, and updateVer reads subfile and parm.
    ''' holiday, timef and timet keep their defaults of 0, 0 and 2460 unless they are assigned.
    ''' </summary>
    Public Class dblistCls
        Public sysname As String
        ''' <summary>
        ''' setFact replaces a mode of zero or less with 3 before it calls setDB.
        ''' </summary>
        Public mode As Integer
        Public con As String
        Public subfile As String
        Public uid As String
        Public pwd As String
        Public holiday As Integer = 0
        Public timef As Integer = 0
        Public timet As Integer = 2460
        Public parm As String
        ''' <summary>
        ''' In setFact, 0 asks the web server whether to show the fact controls, any positive value
        ''' shows them, and a negative value leaves them hidden.
        ''' </summary>
        Public fact As Integer
        Public minlen As Integer
        ''' <summary>
        ''' In setFact, any value above zero hides and disables cmdForget for this system.
        ''' </summary>
        Public nforpwd As Integer
        Public showmsg As Integer
    End Class

    ''' <summary>
    ''' Tick count after which the emailed verification code is refused. cmdForget2_Click sets it to
    ''' now plus 900 * tickBase when it issues a code, and cmdForget3_Click checks it.
    ''' </summary>
    Private mForCodeExpire As Long = 0
    ''' <summary>
    ''' Counts wrong code entries since the last code was issued. Once it reaches gPwdTime, the code
    ''' is cleared.
    ''' </summary>
    Private mForCodeTries As Integer = 0

    ''' <summary>
    ''' Reads the wrktext of the 'sys0' row in gd10 and pulls keyed values out of it with
    ''' getCmdItem. Only the first returned row is used. Val turns a missing or non-numeric item
    ''' into 0, which the defaults below then replace.
    ''' </summary>
    Public Sub getPwdParm()
        Dim lStr As String = "select wrktext from " & gd10 & " where userid='sys0' "

        If tableOpen(QueryMark, 1, lStr, gd10) Then
            lStr = Trim(tableGetSource(1).Rows(0).Item(0))
            gPwdLen = Val(getCmdItem("pwdlen", lStr))
            gPwdDay = Val(getCmdItem("pwdday", lStr))
            gPwdLast = Val(getCmdItem("pwdlast", lStr))
            gPwdLock = Val(getCmdItem("pwdlock", lStr))
            gPwdTime = Val(getCmdItem("pwdtime", lStr))
            gPwdWait = Val(getCmdItem("pwdwait", lStr))
            gPwdErrMsg = getCmdItem("pwderr", lStr)
            gPwdErrMsg2 = getCmdItem("pwderr2", lStr)
            gPwdErrLmt = getCmdItem("pwdlmt", lStr)
            gPwdForMsg = getCmdItem("pwdfor", lStr)
            gPwdMailTitle = getCmdItem("pwdmttl", lStr)
            gPwdMailText = getCmdItem("pwdmtxt", lStr)
            gPwdMailText2 = getCmdItem("pwdmtxt2", lStr)
        End If

        ' Zero means not configured, so none of these settings can be set to 0. For example, a
        ' wrktext with no pwdtime item gives gPwdTime = 3 allowed tries.
        If gPwdLen = 0 Then gPwdLen = 12
        If gPwdDay = 0 Then gPwdDay = 60
        If gPwdLast = 0 Then gPwdLast = 12
        If gPwdLock = 0 Then gPwdLock = 10
        If gPwdTime = 0 Then gPwdTime = 3
        If gPwdWait = 0 Then gPwdWait = 30
        If Len(gPwdErrMsg) = 0 Then gPwdErrMsg = "使用者帳號密碼錯誤, 請重新輸入."
        If Len(gPwdErrMsg2) = 0 Then gPwdErrMsg2 = "使用者帳號密碼錯誤, 請重新輸入.."
        If Len(gPwdErrLmt) = 0 Then gPwdErrLmt = "使用者帳號密碼錯誤, 請重新輸入..."

        If Len(gPwdForMsg) = 0 Then gPwdForMsg = "密碼重設通知，已傳送至你的 E-Mail信箱。"
        If Len(gPwdMailTitle) = 0 Then gPwdMailTitle = "「統計資料庫系統」密碼重設"

        ' The mail templates hold placeholders such as #uidnm#, #lock#, #URL# and #rnd#, which
        ' getUserMsg fills per user.
        If Len(gPwdMailText) = 0 Then gPwdMailText = "#uidnm# 你好:" & vbCrLf & _
                                                     "「統計資料庫系統」密碼重設通知，請於提出申請後#lock#分鐘內，點擊下方網址，完成密碼重設設定，" & vbCrLf & _
                                                     " <a href='#URL#'>點選忘記密碼</a>  " & vbCrLf & _
                                                     "如果你未提出密碼重設的申請，請忽略並刪除這封郵件。"
        If Len(gPwdMailText2) = 0 Then gPwdMailText2 = "#uidnm# 你好:" & vbCrLf & _
                                                     "「統計資料庫系統」密碼重設通知，請於原忘記密碼之畫面上輸入「驗證碼」以重設密碼 ，" & vbCrLf & _
                                                     " 驗證碼:#rnd# " & vbCrLf & _
                                                     "如果你未提出密碼重設的申請，請忽略並刪除這封郵件。"

        ' The wait is converted to ticks through tickBaseS; with the default 30, sQxeWait is 30 *
        ' tickBaseS. sQxeLock is fixed at 3 whatever gPwdLock is.
        sQxeTime = gPwdTime
        sQxeWait = CLng(gPwdWait * tickBaseS)
        sQxeLock = CLng(3)

        ' In unit mode 21 the error message is always replaced, even when one was configured, by a
        ' text carrying a #TIME# count.
        Select Case sUnitMode
            Case 21
                gPwdErrMsg = "密碼錯誤  #TIME# 次"
        End Select

    End Sub
    ''' <summary>
    ''' Appends a timestamped line to gLogFile and then passes the text to writeLog. Any error in
    ''' either step is ignored.
    ''' </summary>
    Public Sub writeMsg(lText As String)
        On Error Resume Next

        writeFileText(1, gLogFile, Format(Now, "yyyy/MM/dd HH:mm:ss") & lText & vbCrLf, True)
        writeLog(lText)

    End Sub
    ''' <summary>
    ''' Builds a command line carrying the login message, subfile, selected list text, this
    ''' program's own path and command (inside rtn=[...]) and the system's extra parm. It then
    ''' downloads statiscom.exe and statismenu.exe from curDb.subfile, starts statismenu.exe and
    ''' ends this application. curDb must already be set.
    ''' </summary>
    Public Sub updateVer()
        Dim lStr As String = " updver=1  lmsg='" & loginMsg & "' subf='" & curDb.subfile & "' lst='" & sysList.Text & "'  "
        Dim lFile As String

        lStr = lStr & " rtn=[" & Application.ExecutablePath & " " & sCommand & " ]"
        If Len(curDb.parm) > 0 Then lStr = lStr & " " & curDb.parm

        sUserid = getText(Me.userid.Text)


        downLoadFile(curDb.subfile, "statiscom.exe")
        lFile = downLoadFile(curDb.subfile, "statismenu.exe")

        '檢查檔案大小
        If getFileLen(lFile) < 500 Then
            writeFileText(getRandom(7) & ".log", lFile & "  " & lStr & " subfile:" & curDb.subfile)
            MsgBox("無法啟動目錄功能 (" & lFile & ")")
            Exit Sub
        End If

        ' lStr begins with a space, so appending it directly gives a separated argument list. End
        ' terminates the whole process right after the form is hidden.
        apShell(0, lFile & lStr)
        '  執行後關閉 
        Me.Hide()
        End
    End Sub
    ''' <summary>
    ''' Stores the selected dbList entry in curDb, connects through setDB and sets which buttons
    ''' show. sysList must have a valid selection.
    ''' </summary>
    Public Sub setFact()
        Dim lKindMk As Integer = 0

        Dim i As Integer

        i = sysList.SelectedIndex
        curDb = dbList(i)
        With dbList(i)
            If Val(.mode) <= 0 Then .mode = 3
            setDB(.mode, .con)
            If .nforpwd > 0 Then
                cmdForget.Visible = False
                cmdForget.Enabled = False
            End If
        End With

        Call setCommUnit()

        ' Unit mode 3 hides the forgot-password button whatever nforpwd says.
        Select Case sUnitMode
            Case 3
                cmdForget.Enabled = False
                cmdForget.Visible = False
        End Select
        ' With fact 0 and a web connection (mode 3), the server's sys=822 page decides: a numeric
        ' reply above 0 shows the fact controls.
        Select Case curDb.fact
            Case 0
                If DBSet(QueryMark).mode = 3 Then
                    If Val(webQuery(getReplace(DBSet(QueryMark).connect, "XmlSvr.aspx", "webMain.aspx?sys=822"))) > 0 Then
                        lKindMk = -1
                    End If
                End If

            Case Is > 0
                lKindMk = -1
        End Select

        ' lKindMk is -1 or 0, which convert to True and False, so one flag both enables and shows
        ' the three controls.
        factLabel.Enabled = lKindMk
        factNum.Enabled = lKindMk
        cmdFact.Enabled = lKindMk

        factLabel.Visible = lKindMk
        factNum.Visible = lKindMk
        cmdFact.Visible = lKindMk

    End Sub
    Private Sub updVer1_Click(sender As Object, e As EventArgs) Handles updVer.Click
        updateVer()
    End Sub
    ''' <summary>
    ''' A nonzero lMark shows the login panel, and 0 shows the forgot panel at the same position.
    ''' Because Not on an Integer is bitwise, only -1 and 0 give opposite panels: Not 1 is -2, which
    ''' is also True. The forgot panel is always reset to its first step.
    ''' </summary>
    Public Sub setPanel(lMark As Integer)

        basePanel.Visible = lMark
        basePanel.Enabled = lMark

        forPanel.Visible = Not lMark
        forPanel.Enabled = Not lMark

        forPanel.Top = basePanel.Top
        forPanel.Left = basePanel.Left


        Call setPanel2(-1)
    End Sub
    ''' <summary>
    ''' -1 shows the user id and e-mail step; 0 shows the verification code step instead.
    ''' </summary>
    Public Sub setPanel2(lMark As Integer)

        userLabel.Visible = lMark
        userid2.Enabled = lMark
        userid2.Visible = lMark

        mailLabel.Visible = lMark
        email.Enabled = lMark
        email.Visible = lMark
        cmdForget2.Enabled = lMark
        cmdForget2.Visible = lMark

        verLabel.Visible = Not lMark
        verid2.Enabled = Not lMark
        verid2.Visible = Not lMark

        cmdForget3.Enabled = Not lMark
        cmdForget3.Visible = Not lMark


    End Sub

    ''' <summary>
    ''' Carries the login user id into the forgot panel before switching to it.
    ''' </summary>
    Private Sub cmdForget_Click(sender As Object, e As EventArgs) Handles cmdForget.Click
        userid2.Text = Trim(com.common.getText3(userid.Text()))
        Call setPanel(0)
    End Sub

    ''' <summary>
    ''' Returns to the login panel and sets gIntFlag to 1; cmdForget2_Click sets it back to 0 in the
    ''' mail-link modes.
    ''' </summary>
    Private Sub cmdexit2_Click(sender As Object, e As EventArgs) Handles cmdexit2.Click
        Call setPanel(-1)
        gIntFlag = 1
    End Sub

    ''' <summary>
    ''' Switches qxe between '*' masking and Chr(0), which shows plain text, and makes loginpwdMk
    ''' visible so it can toggle too.
    ''' </summary>
    Private Sub qxeLabel_Click(sender As Object, e As EventArgs) Handles qxeLabel.Click
        If qxe.PasswordChar = "" Then
            qxe.PasswordChar = "*"
        Else
            qxe.PasswordChar = Chr(0)
        End If
        loginpwdMk.Visible = True
    End Sub

    Private Sub loginpwdMk_Click(sender As Object, e As EventArgs) Handles loginpwdMk.Click
        If qxe.PasswordChar = "" Then
            qxe.PasswordChar = "*"
        Else
            qxe.PasswordChar = Chr(0)
        End If
    End Sub

    ''' <summary>
    ''' Handles a reset request. It reconnects the selected system, initialises mail, finds the
    ''' active (status=0) user row, checks the e-mail and then resets in the mode chosen below. On
    ''' Error Resume Next makes any failing statement be skipped rather than stop the handler.
    ''' </summary>
    Private Sub cmdForget2_Click(sender As Object, e As EventArgs) Handles cmdForget2.Click
        Dim lStr As String = ""
        Dim lForInd As String = ""
        Dim lUserRow As DataRow

        Dim lRowCursor As Integer = 0

        Dim lForInd2, lSql As String

        Dim lUidStr As String = ""
        Dim lMail As String = ""

        Dim i As Integer

        On Error Resume Next

        dbOpen(0) = QueryMark
        mailOpenMark = 0

        i = sysList.SelectedIndex
        curDb = dbList(i)

        With dbList(i)
            Call setDB(.mode, .con)
        End With

        sSmtpId = ""
        Call setCommUnit()

        sComputerName = ""
        sServerCer = ""
        Call getComputerName()

        Call mailInit()

        sUserid = Trim(com.common.getText3(userid2.Text))
        lSql = "select * From " & gd10 & "  where userid='" & Replace(sUserid, "'", "''") & "' and status=0 "

        loginMsg = ""
        ' A false result means no active user with that id was read.
        If Not tableOpen(QueryMark, 1, lSql, gd10) Then
            MsgBox("請先輸入正確帳號!")
            Exit Sub
        End If

        lUserRow = tableGetSource(1).Rows(0)

        lMail = Trim(email.Text)
        errMsg.Text = ""

        loginMsg = ""

        ' The stored address must be nonblank and contain '@'. The typed address must equal it
        ' after trimming; Option Compare Text makes this comparison ignore case.
        If Len(Trim(lUserRow.Item("email"))) = 0 Or InStr(lUserRow.Item("email"), "@") = 0 Then
            MsgBox("E-Mail錯誤 !")
            Exit Sub
        End If

        If Len(lMail) = 0 Or Trim(lUserRow.Item("email")) <> lMail Then
            MsgBox("帳號或E-Mail錯誤 !")
            Exit Sub
        End If
        Dim lMode As Integer = 0

        ' Mode 1 mails a new password, mode 2 mails a reset link and mode 3 mails a six-digit
        ' code. Unit mode 6 launches sd8300m directly and leaves lMode at 0, so the link below is
        ' built but no mail is sent.
        Select Case sUnitMode
            Case 1, 2
                lMode = 1
            Case 5, 9, 19, 22
                lMode = 3
            Case 6
                apShell(0, downLoadFile(curDb.subfile, "sd8300m") & " upwd=1 gotac=1   first=1 agent=1 uid=" & com.common.getText3(userid2.Text) & SQueryMark)
            Case Else
                lMode = 2
        End Select

        ' A positive "for" command assignment overrides the unit mode; for example, for=3 forces
        ' code mode.
        If Val(getCmdAssign("for")) > 0 Then lMode = Val(getCmdAssign("for"))

        Call setPanel2(-1)

        If lMode = 1 Then
            Select Case MsgBox("請確定是否要重設新密碼, 若按'是' 新密碼將會傳送到你的基本資料之電子信箱中", MsgBoxStyle.YesNo)
                Case MsgBoxResult.Yes
                Case Else
                    Exit Sub
            End Select

            ' Builds a 12-character password. Positions 1, 4, 9 and 12 are upper case, 2, 5, 7 and
            ' 10 are lower case, and the rest are digits. Each character comes from four random
            ' bytes read as a UInt32, taken mod 26 or mod 10; a value of 27 gives 27 mod 26 = 1,
            ' which is "B" or "b".
            Dim j As Integer
            Dim lRng As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
            Dim lBytes(3) As Byte

            For j = 1 To 12
                lRng.GetBytes(lBytes)
                Select Case j
                    Case 1, 4, 9, 12
                        lStr = lStr & Chr(CInt(BitConverter.ToUInt32(lBytes, 0) Mod 26UI) + Asc("A"))
                    Case 2, 5, 7, 10
                        lStr = lStr & Chr(CInt(BitConverter.ToUInt32(lBytes, 0) Mod 26UI) + Asc("a"))
                    Case Else
                        lStr = lStr & Chr(CInt(BitConverter.ToUInt32(lBytes, 0) Mod 10UI) + Asc("0"))
                End Select
            Next

            ' The mail goes out before the database changes. If insertMail returns 0, the stored
            ' password stays as it was.
            If insertMail(0, sysMail, sysMailNm, Trim(lUserRow.Item("email")), Trim(lUserRow.Item("username")), _
                              "統計資料庫系統帳號通知", "新密碼: " & lStr & "  ,請盡速以該密碼登入系統並重設新密碼，以確保資訊安全。(" & Format(Now, "yyyy/MM/dd HH:mm:ss") & ")", "") = 0 _
                       Then Exit Sub

            Call setTimeTick(0)

            ' The new history entry, made of date, time, computer name and the reset note, is put
            ' in front of the old lastpwd text, so the newest entry comes first.
            lForInd = Trim(lUserRow.Item("lastpwd"))
            ' Only the encoded form of the new password is stored.
            lStr = getQxeEncode(20, lStr)

            lForInd = "@" & Format(sDate, "") & " " & Format(Now, "HHmmss") & "##" & sComputerName & " " & "密碼忘記" & "#$" & lForInd

            ' trsdate and trstime record the reset, and lmtdate is set to the day before sDate.
            lSql = "update " & gd10 & " set pwd='" & lStr & "',lastpwd='" & Replace(lForInd, "'", "''") & "',trsdate=" & Format(sDate, "0")
            lSql = lSql & ",trstime=" & Format(Now, "HHmmss") & ",lmtdate=" & Format(sDate - 1, "0")
            lSql = lSql & " where userid='" & Replace(sUserid, "'", "''") & "' "

            ' A negative result means the update failed. By this point the mail with the new
            ' password has already been sent.
            If executeSql(lSql) < 0 Then
                MsgBox("密碼重設失敗，請重新申請。")
                Exit Sub
            End If

            MsgBox(getUserMsg(5, lUserRow, ""))

        Else
            ' The link parameter text carries the user id, today's date, an expiry time of now
            ' plus gPwdLock minutes as HHmm, and the try limit. For example, at 14:55 with
            ' gPwdLock 10 it gives tm=1505. The text is encoded and placed in a sys=311
            ' webMain.aspx URL.
            Dim lUrl As String = DBSet(QueryMark).connect
            Dim lMailFrom As String = sysMail
            Dim lMailFromNm As String = sysMailNm
            Dim lForInd0 As Long

            Call getPwdParm()
            gIntFlag = 0

            lForInd = " uid=" & sUserid & "  dt=" & Format(sDate, "") & "  tm=" & Format(DateAdd(DateInterval.Minute, gPwdLock, Now), "HHmm") & "  forpwd=1 "
            lForInd = lForInd & " pwdtime=" & Format(gPwdTime, "")

            lForInd = encodeText(2, lForInd)

            lUrl = getReplace(lUrl, "xmlSvr.aspx", "webMain.aspx") & "?sys=311&parm=[" & lForInd & "]&knd=2&rdm=" & Format(Now, "fffff")

            ' Unit mode 21 sends the mail from the user's own address and name.
            Select Case sUnitMode
                Case 21
                    lMailFrom = Trim(lUserRow.Item("email"))
                    lMailFromNm = Trim(lUserRow.Item("username"))
            End Select

            Select Case lMode
                ' Link mode confirms only when the mail was accepted, but returns to the login
                ' panel either way.
                Case 2
                    If insertMail(0, lMailFrom, lMailFromNm, Trim(lUserRow.Item("email")), Trim(lUserRow.Item("username")), _
                                  getUserMsg(6, lUserRow, ""), getUserMsg(7, lUserRow, lUrl), "") Then
                        MsgBox(getUserMsg(5, lUserRow, ""))
                    End If

                    Call setPanel(-1)
                    Me.Focus()
                    Exit Sub
                ' Code mode switches to the code-entry step first. The code is zero-padded from a
                ' random UInt32 mod 1000000, so 42 becomes "000042". gRndNum must be set before
                ' template 8 is built, because its #rnd# takes this value. If the mail succeeds
                ' the panel stays on code entry; otherwise it goes back to login.
                Case 3
                    lForInd0 = DateTime.Now.Ticks + (900 * tickBase)
                    Call setPanel2(0)

                    Dim lCodeBytes(3) As Byte
                    System.Security.Cryptography.RandomNumberGenerator.Create().GetBytes(lCodeBytes)
                    gRndNum = Format(BitConverter.ToUInt32(lCodeBytes, 0) Mod 1000000UI, "000000")
                    mForCodeExpire = lForInd0
                    mForCodeTries = 0

                    If insertMail(0, lMailFrom, lMailFromNm, Trim(lUserRow.Item("email")), Trim(lUserRow.Item("username")), _
                    getUserMsg(6, lUserRow, ""), getUserMsg(8, lUserRow, lUrl), "") Then
                        Exit Sub
                    End If

                    Call setPanel(-1)
                    Me.Focus()
                    Exit Sub
            End Select

        End If

    End Sub
    ''' <summary>
    ''' Picks a template by kind: 2 is the limit message, 3 the second error, 5 the reset notice, 6
    ''' the mail title, 7 the link mail and 8 the code mail. Any other kind gives the basic error
    ''' message. With a row, the placeholders are filled; #time# becomes errcnt + 1, so errcnt 2
    ''' shows 3. Any error returns an empty string.
    ''' </summary>
    Public Function getUserMsg(lKind As Integer, lrow As DataRow, lUrl As String) As String
        On Error GoTo L0
        Select Case lKind
            Case 2
                getUserMsg = gPwdErrLmt
            Case 3
                getUserMsg = gPwdErrMsg2
            Case 5
                getUserMsg = gPwdForMsg
            Case 6
                getUserMsg = gPwdMailTitle
            Case 7
                getUserMsg = gPwdMailText
            Case 8
                getUserMsg = gPwdMailText2
            Case Else
                getUserMsg = gPwdErrMsg
        End Select
        If Not IsNothing(lrow) Then
            getUserMsg = getReplace(getUserMsg, "#time#", Format(lrow.Item("errcnt") + 1, ""))
            getUserMsg = getReplace(getUserMsg, "#lock#", Format(gPwdLock, ""))
            getUserMsg = getReplace(getUserMsg, "#wait#", Format(gPwdWait, ""))
            getUserMsg = getReplace(getUserMsg, "#uidnm#", Format(lrow.Item("username"), ""))
            getUserMsg = getReplace(getUserMsg, "#uid#", Format(lrow.Item("userid"), ""))
            getUserMsg = getReplace(getUserMsg, "#url#", lUrl)
            getUserMsg = getReplace(getUserMsg, "#rnd#", gRndNum)
        End If
        Exit Function
L0:
        Return ""
    End Function
    ''' <summary>
    ''' Requires a typed user id. Only on a web connection does it ask the server's sys=820 page to
    ''' send a pass code, and the confirmation shows whatever the reply was.
    ''' </summary>
    Private Sub cmdFact_Click(sender As Object, e As EventArgs) Handles cmdFact.Click

        If Len(userid.Text()) = 0 Then
            MsgBox("請先輸入帳號")
            Exit Sub
        End If

        If DBSet(QueryMark).mode = 3 Then
            webQuery(getReplace(DBSet(QueryMark).connect, "XmlSvr.aspx", "webMain.aspx?sys=820&uid=" & getText3(userid.Text)))

            MsgBox("已傳送通行碼到你的帳號，請於15分鐘內輸入通行碼")
        End If

    End Sub

    Private Sub forPanel_Paint(sender As Object, e As PaintEventArgs) Handles forPanel.Paint

    End Sub

    ''' <summary>
    ''' A code that is empty or past mForCodeExpire is refused. A match clears the code so it works
    ''' only once, returns to the login panel and launches sd8300m for the user. With the default
    ''' gPwdTime of 3, the third wrong entry clears the code, so the next attempt is reported as
    ''' expired.
    ''' </summary>
    Private Sub cmdForget3_Click(sender As Object, e As EventArgs) Handles cmdForget3.Click
        If Len(gRndNum) = 0 Or DateTime.Now.Ticks > mForCodeExpire Then
            gRndNum = ""
            MsgBox("認證碼已失效，請重新申請")
            Exit Sub
        End If
        If gRndNum = Trim(verid2.Text) Then
            gRndNum = ""
            Call setPanel(-1)
            Me.Focus()

            ' Falls back to the login field's user id when the forgot panel's field is empty.
            If Len(userid2.Text) = 0 Then userid2.Text = getText3(userid.Text)
            apShell(0, downLoadFile(curDb.subfile, "sd8300m") & " upwd=1 gotac=1   first=1 agent=1 uid=" & getText3(userid2.Text) & SQueryMark)
        Else
            mForCodeTries = mForCodeTries + 1
            If mForCodeTries >= gPwdTime Then gRndNum = ""
            MsgBox("認證碼輸入錯誤")
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Plain data holder. pgmid, parm, pgmnm, type, start, startcnt and idx start as empty or zero,
    ''' while idNo, the colour fields and oPgmNm start unset.
    ''' </summary>
    Public Class pgmParmCls
        Public pgmid As String = ""
        Public parm As String = ""
        Public pgmnm As String = ""
        Public type As Integer = 0
        Public start As Integer = 0
        Public startcnt As Integer = 0
        Public idNo As String
        Public FColor As Long
        Public BColor As Long
        Public idx As Integer = 0
        Public oFColor As Long
        Public oBColor As Long
        Public oPgmNm As String
    End Class
End Class
