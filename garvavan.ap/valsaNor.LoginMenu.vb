Option Compare Text
Imports Microsoft.Win32
Imports garvavan.com
Partial Public Class valsaNor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the login steps in a fixed order: it shows current notices, closes this user's open
    ''' session records for today, saves the user list to logFile and downloads program files. It
    ''' then either sends the user to the password-change program and returns early, or builds the
    ''' menu, passes it to loginMenu and hides this form.
    ''' </summary>
    Public Sub MenuLogin()
        Dim i, Idx, iCnt As Integer
        Dim sParm, rStr, wStr As String
        Dim stTime, endTime As Long
        Dim utime As Long = comDB.getServerDateTime()
        Dim vTimes As Integer = 0
        Dim sPgmId As String
        Dim logMsg As String = ""

        ' With On Error Resume Next, a failing query, download or file copy is skipped and the
        ' login carries on with the next statement.
        On Error Resume Next

        If curDb.showmsg > 0 Then
            wStr = "Select  *  from stl12 where rmk1>' 0' "
            ' Date and time are joined into one number, date*1000000 plus HHmmss, so a date D at
            ' 09:30:05 gives D*1000000+93005. A notice is shown when now falls between
            ' msgdt/msgtime and vlddt/vldtime. Format "0" writes the number without decimals.
            wStr = wStr + " and msgdt*1000000.0+msgtime<=" + Format(sDate * 1000000.0 + Format(Now(), "HHmmss"), "0")
            wStr = wStr + " and vlddt*1000000.0+vldtime>=" + Format(sDate * 1000000.0 + Format(Now(), "HHmmss"), "0")
            wStr = wStr + " and msgkind in (1) "
            wStr = wStr + " order by msgdt desc, msgtime desc"
            logMsg = ""
            If comDB.tableOpen(1, 6, wStr, "stl12") Then
                Dim dt As DataTable = comDB.tableGetSource(6)
                ' Every matching notice goes into a single message box, newest first because of
                ' the ORDER BY. Each line is the formatted msgdt followed by the trimmed rmk1.
                For Each r As DataRow In dt.Rows
                    logMsg = logMsg & setFormat(r!msgdt, "#00/00/00") & " " & Trim(r!rmk1) & vbCrLf
                Next
                If Len(logMsg) > 0 Then MsgBox(logMsg)
                logMsg = ""
            End If
        End If

        sComputerName = "" : getComputerName()
        errMsg.Text = "使用者登入系統中, 請稍後!"
        ' From here on, the SQL, the webQuery call and the list matching use sUserid, not the raw
        ' combo text.
        sUserid = getText3(userid.Text)
        ssysList = sysList.Text
        If Len(sUserid) > 0 Then
            Dim lMsg(2) As String
            Dim oXmlDs(0)() As Byte
            lMsg(1) = " uid=" & sUserid
            webQuery(1, 69, lMsg, oXmlDs)
        End If
        ' Sets outtimes to the current time on every record for this user from today that has a
        ' login time and no logout time yet. Quotes in the id are doubled so they stay inside the
        ' N'' literal.
        wStr = "update " + sLogFile + " set outtimes=" + Format(Now(), "HHmmss")
        wStr = wStr + " where indates=" & Format(sDate, "0") & " and intimes>0 and outtimes=0 "
        wStr = wStr + " and userid=N'" & Replace(sUserid, "'", "''") & "' "
        executeSqlNoMsg(1, wStr)
        ' wStr now starts the text saved to logFile. It holds sys= and uid= entries separated by
        ' sRtnMark.
        wStr = " sys=" & ssysList & " " & sRtnMark
        wStr = wStr & " uid=" & userid.Text & " " & sRtnMark
        '---將目前使用者置於最上面
        Dim tmpStr As String = userid.Text
        ' Moves the current user to the top of the list. The entry is inserted at 0, then the
        ' first later item matching sUserid is removed. Example: [b, a, c] with user a becomes [a,
        ' b, a, c], the a at index 2 is removed, and the result is [a, b, c].
        userid.Items.Insert(0, userid.Text)
        For i = 1 To userid.Items.Count - 1
            If getText3(userid.Items.Item(i)) = sUserid Then
                userid.Items.RemoveAt(i)
                Exit For
            End If
        Next
        ' The text is restored because changing Items can change what the combo box displays.
        userid.Text = tmpStr
        For i = 0 To userid.Items.Count - 1
            ' Items are written as uid00, uid01 and so on, in list order, so the most recent user
            ' comes first.
            wStr &= " uid" & Format(i, "00") & "=" & userid.Items.Item(i) & " " & sRtnMark
        Next
        writeFileTextUTF(logFile, wStr)

        ' rStr is only used for the test below. When the current directory contains neither
        ' "vbnet" nor "release" (case-insensitive), a downloaded file named XmlDef is copied over
        ' XmlFile. A directory ending in \bin\Release\ skips the copy.
        rStr = CurDir() + "\"
        For i = 0 To downCnt - 1
            ' i counts from zero, so the progress text runs from 0/n to (n-1)/n.
            errMsg.Text = "程式版本檢核中, 請稍後! (" + Format(i, "") + "/" + Format(downCnt, "") + ")"
            wStr = downLoadFile(curDb.subfile, downFile(i))
            If InStr(rStr, "vbnet", CompareMethod.Text) = 0 And InStr(rStr, "release", CompareMethod.Text) = 0 Then
                Select Case LCase(downFile(i))
                    Case XmlDef
                        FileCopy(wStr, XmlFile)
                End Select
            End If
        Next
        downLoadFile(curDb.subfile, "garvavanCom")
        ' A nonzero gQxeMk means the password must be changed. Values 1 to 3 show their reason,
        ' and 3 also calls writeMsg. Any positive value downloads and launches sd8300m with
        ' upwd=1, clears qxe and leaves before the menu is built, so this form stays visible.
        If gQxeMk > 0 Then
            wStr = downLoadFile(curDb.subfile, "sd8300m")
            Select Case gQxeMk
                Case 1
                    sysStdMsg("E", "帳號與密碼相同或密碼為空白, 請先修改密碼後再重新登入!")
                Case 2
                    sysStdMsg("E", "預設密碼或密碼長度太小， 請先修改密碼後再重新登入")
                Case 3
                    sysStdMsg("E", "密碼已超過期限， 請先修改密碼後再重新登入")
                    writeMsg(sUserid & "密碼已超過期限")
            End Select
            apShell(0, wStr & " upwd=1 " & SQueryMark)
            qxe.Text = ""
            Exit Sub
        End If

        logMsg = " lmsg='" & loginMsg & "' subf='" & curDb.subfile & "' lst='" & sysList.Text & "' cerkey=" & comDB.gCerKey
        logMsg = logMsg + " rtn=[" & Application.ExecutablePath & " " & sCommand & " ]"
        If gLgMk > 0 Then logMsg = logMsg + " " + gX01 + "=1 "
        If Len(curDb.parm) > 0 Then logMsg = logMsg + " " & curDb.parm
        sLogFirst = 0   '每次登入都寫入登入紀錄 (目錄在同一程式中開啟)
        getUserName()   '使用者名稱, 單位信箱及權限 (目錄在同一程式中, 如 sysInit)
        sorgUserid = sUserid   '原始登入者 (登入紀錄 user_agent, 訊息讀取紀錄 msglog; 如 sysInit)
        ' setLogin runs before loadSysMenu. The finished menu is handed to loginMenu, and this
        ' form is only hidden, not closed.
        setLogin()
        loadSysMenu()
        loginMenu.setLoginForm(Me, loginMsg)
        Me.Hide()
        Return
    End Sub
    ''' <summary>
    ''' Writes the current HHmmss as UTF-8 to a file under the work path's lSub folder, replacing
    ''' any earlier content. Any exception is shown in a message box instead of being raised.
    ''' </summary>
    Public Sub writeMsgFile(lSub As String)
        Dim tFileName As String = getWorkPath() & lSub & "\" & getRandom(1) & "test.log"
        Try
            My.Computer.FileSystem.WriteAllText(tFileName, Format(Now(), "HHmmss"), False, System.Text.Encoding.UTF8)
        Catch ex As System.Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit.Click
        On Error Resume Next
        ' Errors are ignored here, so processEnd still runs if launching gBatchFile fails.
        If Len(gBatchFile) > 0 Then apShell(gBatchFile)
        processEnd()
    End Sub
    ''' <summary>
    ''' 系統目錄: 使用者起始功能 (std01.content 的 SSP 紀錄) 載入 funGrid, 逐列以 addPgmItem 加入 gPgmList。
    ''' </summary>
    Public Sub loadSysMenu()
        ' ReDim without Preserve and the zeroed counters throw away any previous menu, so each
        ' call rebuilds the lists instead of adding to them.
        Dim lDt As DataTable, lStr As String = "", i As Integer
        gTotCnt = 0 : gMenuCnt = 0 : firstLevel = 0
        ReDim gPgmList(5), gMenuIdx(5)
        ' The grid is first set up with empty text. If std01 has no row for startfun or no SSP
        ' mark, that empty state remains.
        comGrid.setGridDeFormat(99, funGrid, "")
        lDt = tableOpenParm(1, "select * from std01 where funid=@p0", startfun)
        If lDt.Rows.Count > 0 Then
            comText.memoStart(2, lDt.Rows(0), "content")
            Do
                ' Reads marks from the content memo in turn. Each SSP mark passes its text to
                ' setGridDeFormat, and the loop stops at "END" or an empty mark.
                Select Case comText.memoGetMark(2, lStr)
                    Case "SSP"
                        comGrid.setGridDeFormat(99, funGrid, lStr)
                    Case "END", ""
                        Exit Do
                End Select
            Loop
        End If
        For i = 0 To funGrid.RowCount - 1
            With funGrid.Rows(i)
                ' Empty or non-numeric cells become "" and Val turns them into 0, so rows without
                ' a positive v2type are skipped. Background colour is passed as 0, so addPgmItem
                ' keeps the colour set by the program type.
                If Val(.Cells("v2type").Value & "") > 0 Then
                    addPgmItem(Val(.Cells("v2type").Value & ""), .Cells("v2funid").Value & "", .Cells("v2funname").Value & "",
                               Val(.Cells("v2start").Value & ""), .Cells("v2Idno").Value & "", 0, Val(.Cells("v2fontcolor").Value & ""))
                End If
            End With
        Next
    End Sub
    Public Sub addPgmItem(ByVal lType As Integer, ByVal lPgmId As String, ByVal lPgmNm As String _
                          , ByVal lPgmStart As Integer, ByVal lIdno As String, ByVal lBColor As Long _
                          , ByVal lFColor As Long)
        ' The count is raised before it is stored, so entries start at index 1 and slot 0 stays
        ' unused. Resizing to gTotCnt+5 keeps a few spare slots; the first item grows the array to
        ' 7 entries.
        gTotCnt += 1
        ReDim Preserve gPgmList(gTotCnt + 5)
        gPgmList(gTotCnt) = New pgmParmCls
        gCurLvl = 0
        With gPgmList(gTotCnt)
            .type = lType
            .pgmid = Trim(lPgmId)
            .start = lPgmStart
            .pgmnm = Trim(lPgmNm)
            .idNo = Trim(lIdno)
            .idx = gTotCnt
            ' The empty check looks at the untrimmed lIdno, so an id of only spaces ends up as "".
            ' The fallback copies the full lPgmId, including any text after a space, because the
            ' split happens further down.
            If Len(lIdno) = 0 Then .idNo = lPgmId
            .oBColor = backF.BackColor.ToArgb
            .oFColor = backF.ForeColor.ToArgb
            .BColor = backF.BackColor.ToArgb
            .FColor = backF.ForeColor.ToArgb
            .oPgmNm = .pgmnm
            Select Case lType
                ' Main-menu items (type below 20) also get a number in gMenuIdx, which maps menu
                ' number 1, 2, ... to their index in gPgmList.
                Case Is < 20                '----主目錄
                    gMenuCnt += 1
                    ReDim Preserve gMenuIdx(gMenuCnt + 5)
                    gMenuIdx(gMenuCnt) = gTotCnt
                Case 70 To 79, 90
                    firstLevel += 1
                Case Else
                    '----顏色設定
                    Dim sPgmx As String
                    ' Splits at the first space. "sd1234m x=1" gives pgmid "sd1234m" and parm "
                    ' x=1", with the leading space kept because Mid starts at the space.
                    If InStr(lPgmId, " ") > 0 Then
                        .pgmid = Mid(lPgmId, 1, InStr(lPgmId, " ") - 1)
                        .parm = Mid(lPgmId, InStr(lPgmId, " "))
                    End If
                    ' The colour comes from the 7th character of pgmid, padded with spaces.
                    ' "sd1234m" picks backM; r or i pick backR; t picks backt. Shorter ids pad to
                    ' a space and keep backF.
                    sPgmx = LCase(Mid(.pgmid & StrDup(8, " "), 7, 1))
                    Select Case sPgmx
                        Case "m"
                            .BColor = backM.BackColor.ToArgb
                            .FColor = backM.ForeColor.ToArgb
                        Case "r", "i"
                            .BColor = backR.BackColor.ToArgb
                            .FColor = backR.ForeColor.ToArgb
                        Case "t"
                            .BColor = backt.BackColor.ToArgb
                            .FColor = backt.ForeColor.ToArgb
                    End Select
                    ' oBColor/oFColor keep the colour chosen by type before the explicit overrides
                    ' below. Only nonzero lBColor/lFColor replace it.
                    .oBColor = .BColor
                    .oFColor = .FColor
                    If lBColor <> 0 Then .BColor = lBColor
                    If lFColor <> 0 Then .FColor = lFColor
                    .parm = gComParm & " " & .parm
            End Select
        End With
    End Sub
    Private Sub sysList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sysList.SelectedIndexChanged
        ' Selection changes do nothing until procMark is positive.
        If procMark > 0 Then setFact() : readIssueMessage()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        readIssueMessage()
    End Sub


    Private Sub bntClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntClear.Click
        Dim tStr As String
        Dim ReturnValue As MsgBoxResult

        bntClear.Visible = True
        ReturnValue = MsgBox("是否確定清除暫存檔, 清除前請已先結束所有應用程式!", MsgBoxStyle.YesNo)
        If ReturnValue = MsgBoxResult.Yes Then
        Else
            Exit Sub
        End If

        On Error Resume Next
        tStr = getWorkPath() & curDb.subfile & "\*.ver*"
        ' Dir is checked first so Kill only runs when the pattern matches something. These lines
        ' clear *.ver*, *.bak* and *.exe* in the subfile folder and ~*.* in the work folder.
        If Len(Dir(tStr)) > 0 Then Kill(tStr)
        tStr = getWorkPath() & curDb.subfile & "\*.bak*"
        If Len(Dir(tStr)) > 0 Then Kill(tStr)
        tStr = getWorkPath() & curDb.subfile & "\*.exe*"
        If Len(Dir(tStr)) > 0 Then Kill(tStr)
        If Len(Dir(getWorkPath() & "~*.*")) > 0 Then Kill(getWorkPath() & "~*.*")
        Me.errMsg.Text = "清除暫存檔處理完成"
    End Sub

    Private Sub sysLable_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles sysLable.MouseClick
        ' Only acts when qxe holds text. The timer is reset with setTimeTick(0), then
        ' getQxeEncode(10, ...) is shown in an InputBox so its text can be selected.
        If Len(qxe.Text) > 0 Then setTimeTick(0) : InputBox("", , getQxeEncode(10, qxe.Text))
        Return
    End Sub

    Private Sub cmdToolTip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdToolTip.Click
        ' Looks up the password tip for the active (status 0) user typed in the box. Quotes in the
        ' id are doubled for the SQL literal.
        Dim wStr As String = "select pwdtip from " & gd10 & " where userid='" & Replace(getText3(getXssItem(userid.Text)), "'", "''") & "' and status=0 "
        Dim pwdtip As String = ""

        If tableOpen(1, 9, wStr, gd10) Then
            Dim dt As DataTable = tableGetSource(9)
            If dt.Columns.Contains("pwdtip") Then
                ' A DBNull tip is shown as an empty hint.
                If Not IsDBNull(dt.Rows(0)!pwdtip) Then pwdtip = Trim(dt.Rows(0)!pwdtip)
                MsgBox("密碼提示 : " & pwdtip)
            End If
        End If

    End Sub

    Public Sub createShortCut1()
        Dim MyShortcut, BtnOk

        On Error Resume Next
        ' Only runs when the box is checked and a system is selected. The box is unchecked, so
        ' each check makes one shortcut.
        If Not addShurt.Checked Or Len(sysList.Text) = 0 Then Exit Sub
        addShurt.Checked = False
        Dim exePath As String = Application.ExecutablePath
        Dim fileCur As String = Dir(Application.ExecutablePath)

        ' Dir on the full path returns just the file name, and removing it leaves the folder with
        ' its trailing backslash for WorkingDirectory.
        Dim curPath As String = getReplace(Application.ExecutablePath, fileCur, "")
        MyShortcut = CreateObject("WScript.Shell") '---建立捷徑

        ' The shortcut is named after the selected system but sets no arguments, so it only starts
        ' this executable.
        BtnOk = MyShortcut.CreateShortCut(Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\" & sysList.Text & ".LNK")
        With BtnOk
            .TargetPath = MyShortcut.ExpandEnvironmentStrings(exePath)
            .WorkingDirectory = curPath
            .Description = sysList.Text
            .WindowStyle = 1
            .IconLocation = MyShortcut.ExpandEnvironmentStrings(exePath & ",0")
            ' WindowStyle 1 opens a normal window, and ",0" uses the executable's first icon.
            .Save()
        End With

    End Sub

    Private Sub helpmsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles helpmsg.Click
        Dim ReturnValue As MsgBoxResult
        ReturnValue = MsgBox("是否確定清除暫存檔, 清除前請先結束所有應用程式!", MsgBoxStyle.YesNo)
        If ReturnValue = MsgBoxResult.Yes Then
        Else
            Exit Sub
        End If

        On Error Resume Next
        ' Deletes a narrower set than bntClear: *.ver*, garvavan*.exe* and sd*.exe* in the subfile
        ' folder. .bak and ~ files are left in place.
        killFile(getWorkPath() & curDb.subfile & "\*.ver*")
        killFile(getWorkPath() & curDb.subfile & "\garvavan*.exe*")
        killFile(getWorkPath() & curDb.subfile & "\sd*.exe*")
        Me.errMsg.Text = "清除暫存檔處理完成"
    End Sub

    ''' <summary>
    ''' Draws a five-digit check code on verImg and keeps it in gCurVerId, clearing verid so the
    ''' user must type the new code. It is called from Paint, so every repaint produces and draws a
    ''' fresh code.
    ''' </summary>
    Public Sub genVerImg()
        On Error Resume Next

        Dim iO As Integer, jO As Integer
        Dim msfontsCnt As Integer
        Dim fontID As String() = New String(20) {}
        Dim idx As Integer, mi As Integer
        Dim myFont As Font
        Dim fontPen As Pen
        fontPen = New Pen(Color.Black, 1.0F)
        Dim fontStyle As FontStyle = New System.Drawing.FontStyle
        Dim brushColor As SolidBrush
        brushColor = New SolidBrush(Color.Red)
        Dim rect As Rectangle = New Rectangle
        Dim stringFormat As StringFormat = New StringFormat(StringFormatFlags.NoClip)
        Dim itemX, itemY As Single
        Dim fontRnd As Single
        Dim fontSize(20) As Long
        Dim fontSizex As Integer
        Dim myCanvas As Graphics = verImg.CreateGraphics
        Dim itemSize As Integer
        Dim charI As Integer

        ' Spreads the five characters over about five sixths of the width. A 120-pixel image gives
        ' sizeI 19, so characters start near x = 0, 19, 38, 57 and 76. sizeJ caps the random
        ' downward shift.
        Dim sizeI As Double = verImg.Width / 6 - 1
        Dim sizeJ As Double = verImg.Height / 8

        verid.Text = ""
        msfontsCnt = 0
        fontID(msfontsCnt) = "細明體"
        msfontsCnt += 1 : fontID(msfontsCnt) = "GungsuhChe"
        msfontsCnt += 1 : fontID(msfontsCnt) = "Algerian"
        msfontsCnt += 1 : fontID(msfontsCnt) = "Gill Sans MT Condensed"
        msfontsCnt += 1 : fontID(msfontsCnt) = "Noto Sans"
        msfontsCnt += 1 : fontID(msfontsCnt) = "Magneto"
        msfontsCnt += 1 : fontID(msfontsCnt) = "Lucida Calligraphy"
        msfontsCnt += 1 : fontID(msfontsCnt) = "Viner Hand ITC"
        ' Eight names end at index 7, so the array is resized to indices 0 to 8. Index 8 stays
        ' Nothing, but Int(Rnd()*8) below never reaches it.
        msfontsCnt += 1
        ReDim Preserve fontID(msfontsCnt)
        gCurVerId = ""

        '--先畫出背景
        myCanvas.Clear(Color.White)
        For iO = 1 To verImg.Width Step 10
            For jO = 1 To verImg.Height Step 10
                itemX = iO + Int(Rnd() * 10)
                itemY = jO + Int(Rnd() * 10)
                ' Background noise is a small pie in each 10-pixel cell. Each colour channel falls
                ' between 190 and 254, so the dots stay lighter than the digits.
                fontPen.Color = Color.FromArgb(190 + Int(Rnd() * 65), 190 + Int(Rnd() * 65), 190 + Int(Rnd() * 65))
                fontPen.Width = 1 + Int(Rnd() * 3)
                fontRnd = 1 + Int(Rnd() * 3)
                myCanvas.DrawPie(fontPen, itemX, itemY, fontRnd, fontRnd, Int(Rnd() * 90), 180 + Int(Rnd() * 360))
            Next jO
        Next iO

        '---畫入驗證碼
        itemX = 0
        stringFormat.Alignment = StringAlignment.Near
        For iO = 1 To 5
            charI = Int(Rnd() * 10) + 48
            ' A 4 is drawn a second time only once, so it appears about 1/100 of the time instead
            ' of 1/10.
            If charI = 52 Then charI = Int(Rnd() * 10) + 48
            gCurVerId = gCurVerId & Chr(charI)
            '--產生一個0~4的亂數
            Select Case Int(Rnd() * 10 + iO) Mod 5
                Case 0
                    brushColor.Color = Color.FromArgb(180 + Int(Rnd() * 55), Int(Rnd() * 55), Int(Rnd() * 55))
                Case 1
                    brushColor.Color = Color.FromArgb(Int(Rnd() * 55), 180 + Int(Rnd() * 55), Int(Rnd() * 55))
                Case 2
                    brushColor.Color = Color.FromArgb(Int(Rnd() * 55), Int(Rnd() * 55), 180 + Int(Rnd() * 55))
                Case 3
                    brushColor.Color = Color.FromArgb(Int(Rnd() * 55), 100 + Int(Rnd() * 55), 190 + Int(Rnd() * 55))
                Case Else
                    brushColor.Color = Color.FromArgb(20 + Int(Rnd() * 55), Int(Rnd() * 55), 160 + Int(Rnd() * 55))
            End Select
            ' The font index is 0 to 7 and the size 16 to 23.
            fontSizex = CInt(Int(Rnd() * msfontsCnt))
            itemSize = 16 + Int(Rnd() * 8)
            itemX = (iO - 1) * sizeI + Int(Rnd() * 2)
            itemY = Int(Rnd() * sizeJ)
            fontStyle = FontStyle.Regular
            ' Adding a style flag at most once to Regular (0) gives the same result as Or.
            If Int(Rnd() * 3) = 1 Then fontStyle += FontStyle.Italic
            If Int(Rnd() * 3) = 1 Then fontStyle += FontStyle.Bold
            ' If a font name is not installed, GDI+ substitutes a default family, so drawing still
            ' goes on.
            myFont = New Font(fontID(fontSizex), itemSize, FontStyle.Regular Or fontStyle)
            rect = New Rectangle(New Point(CInt(itemX), CInt(itemY)), New Size(100, 100))
            ' Each digit is drawn on its own in a 100×100 rectangle without clipping, so it may
            ' overhang its column.
            myCanvas.DrawString(Mid(gCurVerId, iO, 1), myFont, brushColor, rect, stringFormat)
        Next
    End Sub
    Private Sub verImg_MouseClick(sender As Object, e As MouseEventArgs) Handles verImg.MouseClick
        ' Clicking the image gives a new code.
        genVerImg()
    End Sub

    Private Sub verImg_Paint(sender As Object, e As PaintEventArgs) Handles verImg.Paint
        genVerImg()
    End Sub
End Class
