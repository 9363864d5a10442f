' Serves as the common base window for program screens. Load registers the form in
' common.firstForm and common.curForm and counts open forms in comDB.SPgmEndMark, and Disposed
' lowers that count again; the keep-alive thread stops once the count falls to zero. pgmInit reads
' command assignments to set captions, the user label and the help and end buttons, shows the
' form, and may start the keep-alive thread; the Show call in it raises Load if the form has not
' loaded yet. frmTimer ticks advance the progress bar, recheck the date, poll the logon table and
' enforce the idle timeout, while setMessage drives the status text, cursor and progress state.
' The form also snapshots and restores control values through defVal, forwards grid toolbar clicks
' to DataGridView.curGrid, and exports that grid to a spreadsheet.
Option Compare Text
Imports System.ComponentModel

Public Class stdForm
    ''' <summary>
    ''' Counts timer ticks; the logon check runs when the count Mod 10 = 1, and the count wraps back
    ''' to 1 after 80000.
    ''' </summary>
    Public fCurTimeSeq As Integer = 0
    ''' <summary>
    ''' While progressMark &gt; 0, every timer tick adds progressPlus to the bar, capped at 100;
    ''' ProgressStart turns it on, and ProgressSet at 100 or setMessage modes 0, 3 and 5 turn it
    ''' off.
    ''' </summary>
    Public progressMark As Integer = 0, progressPlus As Integer = 0
    Public curStatus As Integer = 0
    Public curProVal As Integer = 0
    ''' <summary>
    ''' Start time stored as an HHmm integer by setMessage mode 8, for example 09:30 becomes 930,
    ''' and shown as "09:30" through Format "00:00".
    ''' </summary>
    Public procStartHM As Integer
    ''' <summary>
    ''' Tick count set by setMessage mode 8; while it is nonzero, mode 2 messages show the time
    ''' elapsed since it.
    ''' </summary>
    Public ProcStartTick As Long
    Public ProcEndTick As Long
    ''' <summary>
    ''' Set to 1 by pgmInit after the captions and buttons are configured.
    ''' </summary>
    Public curFormLoad As Integer = 0
    ''' <summary>
    ''' Reset to 0 before each file dialog and set to -1 only by the FileOk handler, so openFile and
    ''' getMultiFile return -1 on accept and 0 on cancel.
    ''' </summary>
    Public fileRtnMark As Integer = 0
    Public fileRtnName As String = ""
    ''' <summary>
    ''' Holds captured control values in traversal order; defValCnt is the shared cursor for
    ''' capture, restore and clear, so all three walks must visit controls in the same order.
    ''' </summary>
    Public defVal() As String
    Public defValCnt As Integer = 0
    ''' <summary>
    ''' A nonzero value leaves grids out of capture, restore and clear.
    ''' </summary>
    Public defGridMark As Integer = 0
    Public helpMsg As String = ""
    ''' <summary>
    ''' Before the caption is trimmed, the progress bar starts auto-advancing by 5 per tick and a
    ''' busy message is shown. Example of the trim: a caption "Menu&gt;&gt;Query [x]" gives gPgmNm
    ''' "Query " (the text after the first "&gt;&gt;", cut before the first "[").
    ''' </summary>
    Public Overridable Sub stdform_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' With On Error Resume Next, any failing step in this handler is skipped silently and the
        ' rest still runs.
        On Error Resume Next
        If IsNothing(common.firstForm) Then
            common.firstForm = Me
        End If
        common.curForm = Me
        setMessage(8, "應用程式啟動中, 請稍候")
        ProgressStart(5)
        If Len(common.gPgmNm) = 0 Then common.gPgmNm = Me.Text
        ' The error label is widened to Width - 450 only when the form is wider than 920.
        If Me.Width - 500 > 420 Then
            errMsg.Size = New Size(Me.Width - 450, 18)
        End If
        If common.getCmdAssignInt("SUR") > 0 Then showhelp.Text = "Help"
        ' The integer date is laid out by the custom numeric pattern, where "/" is a literal; for
        ' example 1130215 becomes "113/02/15".
        curTime.Text = Format(common.getNowDate(), "000/00/00") + Format(Now, " (HH:mm)")
        common.gPgmNm = Me.Text
        If InStr(common.gPgmNm, ">>", CompareMethod.Text) > 0 Then common.gPgmNm = Mid(common.gPgmNm, InStr(common.gPgmNm, ">>", CompareMethod.Text) + 2)
        If InStr(common.gPgmNm, "[", CompareMethod.Text) > 0 Then common.gPgmNm = Mid(common.gPgmNm, 1, InStr(common.gPgmNm, "[", CompareMethod.Text) - 1)
        ' While no form is counted yet, this form stays hidden; pgmInit makes it visible once the
        ' count is exactly 1.
        If comDB.SPgmEndMark <= 0 Then Visible = False
        comDB.SPgmEndMark += 1
        setMessage(2, "")
    End Sub
    Private Sub stdForm_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        ' Lowering this count is what lets keepSession end its loop once no counted forms remain.
        comDB.SPgmEndMark = comDB.SPgmEndMark - 1
    End Sub
    ''' <summary>
    ''' Ctrl+Alt+C calls comDB.dataBaseClear(1). Ctrl with the keypad plus or minus key scales every
    ''' control by 1.1 or 1/1.1. All other keys only increase the shared key-press counter.
    ''' </summary>
    Public Sub stdForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.Alt AndAlso e.Control AndAlso e.KeyCode = Keys.C Then
            comDB.dataBaseClear(1)
            Exit Sub
        End If
        If e.Control Then
            If e.KeyCode = Keys.Add OrElse e.KeyCode = Keys.Subtract Then
                Dim tRate As Double = 1
                If e.Control AndAlso e.KeyCode = Keys.Add Then
                    tRate = 1.1
                ElseIf e.Control AndAlso e.KeyCode = Keys.Subtract Then
                    tRate = 1 / 1.1
                End If
                If tRate = 1 Then Exit Sub
                ' Zoom steps compound; for example 1.0 becomes 1.1 and then 1.21 after two
                ' Ctrl+plus presses.
                gCurFormSize = gCurFormSize * tRate
                ' Only the top-level controls are walked here; setObjSize recurses into the
                ' children itself.
                For Each tObj In Me.Controls
                    setObjSize(Me, tObj, tRate)
                Next
                Exit Sub
            End If
        End If
        comForm.sKeyPressCnt = comForm.sKeyPressCnt + 1
    End Sub
    ''' <summary>
    ''' Scales Left and the font size by lRate through late binding, and scales Width too unless the
    ''' control is anchored Right. Top and Height are left as they are. The font size is truncated
    ''' to one decimal, for example 9 * 1.1 = 9.9 and 9 / 1.1 = 8.18 giving 8.1. Controls that lack
    ''' one of these members are passed over because of On Error Resume Next.
    ''' </summary>
    Public Sub setObjSize(ByVal lParObj As Object, ByVal lCurObj As Object, ByVal lRate As Double)
        On Error Resume Next
        Dim tFontSize As Single = Int(lCurObj.font.size * lRate * 10) / 10
        Dim tFontName As String = lCurObj.font.name
        lCurObj.left = lCurObj.left * lRate
        ' Value 8 is AnchorStyles.Right; the anchor already stretches right-anchored controls as
        ' the layout changes, so their width is not scaled here.
        If (lCurObj.Anchor And 8) = 0 Then lCurObj.width = lCurObj.width * lRate
        lCurObj.font = New System.Drawing.Font(tFontName, tFontSize)
        For Each tSubObj In lCurObj.Controls()
            setObjSize(lCurObj, tSubObj, lRate)
        Next
    End Sub
    ''' <summary>
    ''' Only the first call's id is kept in common.gPgmId. The command assignments are decoded and
    ''' the id-range flags are set before sysInit and subInit run, so those routines see them.
    ''' </summary>
    Public Sub pgmInit(ByVal lPgmId As String)
        On Error Resume Next
        Dim tPgmNm As String = ""
        If Len(common.gPgmId) = 0 Then common.gPgmId = lPgmId
        common.getDecodeCmd()
        mainFormMK = 1
        ' Under Option Compare Text, these string ranges match ids that sort between the bounds,
        ' for example "sd4000a" or "sdn12".
        Select Case LCase(common.gPgmId)
            Case "sd4000" To "sd4000zzz" '水土保持法
                common.gPgmPreMk = 1
            Case "sdn" To "sdnzzz"
                If Val(common.getCmdAssign(common.SQueryNm)) = 0 Then common.sCommand += common.SQueryMark
        End Select
        If Len(common.getCmdAssign("pgmnm")) > 0 Then common.gPgmNm = common.getCmdAssign("pgmnm")
        common.sysInit()
        subCom.subInit()
        If Len(common.getCmdAssign("chguid")) > 0 Then common.gchgUserid = common.getCmdAssign("chguid")
        If Len(common.getCmdAssign("pgmnm")) > 0 Then
            ' Keeps any bracketed suffix of the current caption, so "Old [x]" with pgmnm "New"
            ' becomes "New [x]".
            If InStr(Me.Text, "[", CompareMethod.Text) > 0 Then tPgmNm = Mid(Me.Text, InStr(Me.Text, "[", CompareMethod.Text))
            Me.Text = common.getCmdAssign("pgmnm") + tPgmNm
            common.gPgmNm = common.getCmdAssign("pgmnm")
        End If
        If Len(common.getCmdAssign("pgmsub")) > 0 Then
            Me.Text = Me.Text + common.getCmdAssign("pgmsub")
            common.gPgmNm = common.gPgmNm + common.getCmdAssign("pgmsub")
        End If

        username.Text = common.sUserName
        ' Unit mode 12 adds the organisation name looked up through comCode; other modes add a
        ' unit label only when the first connection string contains the given fragment.
        Select Case (common.sUnitMode)
            Case 12
                '機關名稱
                If Len(common.sUserOrg) > 0 Then username.Text = username.Text & " (" & comCode.getCodeName(12, 24, common.sUserOrg) & ")"
            Case Else
                If InStr(comDB.DBSet(1).connect, "192.168.1.", CompareMethod.Text) > 0 Then
                    Select Case (common.sUnitMode)
                        Case 1
                            username.Text = username.Text & " (unit01)"
                        Case 2
                            username.Text = username.Text & " (unit02)"
                        Case 3
                            username.Text = username.Text & " (unit03)"
                        Case 5
                            username.Text = username.Text & " (unit05)"
                        Case 6
                            username.Text = username.Text & " (unit06)"
                        Case 7
                            username.Text = username.Text & " (unit07)"
                        Case 8
                            username.Text = username.Text & " (unit08)"
                        Case 9
                            username.Text = username.Text & " (unit09)"
                        Case 10
                            username.Text = username.Text & " (unit10)"
                        Case 11
                            username.Text = username.Text & " (unit11)"
                        Case 12
                            username.Text = username.Text & " (unit12)"
                        Case 13
                            username.Text = username.Text & " (unit13)"
                        Case 14
                            username.Text = username.Text & " (unit14)"
                        Case 15
                            username.Text = username.Text & " (unit15)"
                        Case Else
                            ' Modes without a fixed label show their number, because Format with
                            ' an empty pattern gives the general form.
                            username.Text = username.Text & " (" & Format(common.sUnitMode, "") & ")"
                    End Select
                End If
        End Select
        ' Any positive help value hides and disables the showhelp link, and helpnm may rename it;
        ' the Select below then decides which buttons appear.
        If Val(common.getCmdAssign("help")) > 0 Then
            showhelp.Visible = False
            showhelp.Enabled = False
            If Len(common.getCmdAssign("helpnm")) > 0 Then showhelp.Text = common.getCmdAssign("helpnm")
        End If
        ' Value 1 shows only helpBtn, and 2 also shows endBtn; 0 and any other value leave both
        ' buttons as the designer set them.
        Select Case Val(common.getCmdAssign("help"))
            Case 0 '不顯示
            Case 1 '顯示操作說明
                helpBtn.Visible = True
                helpBtn.Enabled = True
            Case 2 '顯示操作說明及關閉功能
                helpBtn.Visible = True
                helpBtn.Enabled = True
                endBtn.Visible = True
                endBtn.Enabled = True
        End Select
        curFormLoad = 1
        ' Setting TopMost for a moment and then clearing it brings the window to the front without
        ' keeping it above other windows.
        If Val(common.getCmdAssign("auto")) = 0 AndAlso common.sshowMsg = 0 Then
            Me.TopMost = True
            Me.Show()
            Me.Focus()
            setDoevent()
            If Val(common.getCmdAssign("WSTAT")) > 0 Then
                Me.WindowState = FormWindowState.Maximized
            End If
            Me.Activate()
            Me.TopMost = False
        End If
        ' Starts the keep-alive thread only when the main connection uses mode 3. It runs as a
        ' background thread, so it does not keep the process alive.
        If comDB.DBSet(1).mode = 3 Then
            Dim keepLogon As Threading.Thread = New Threading.Thread(New Threading.ThreadStart(AddressOf keepSession))
            With keepLogon
                .IsBackground = True
                .Priority = Threading.ThreadPriority.Lowest
                .Start()
            End With
        End If
        ' This pairs with Load hiding the form while the count was zero.
        If comDB.SPgmEndMark = 1 Then
            Me.Visible = True
        End If
        ' Mode 3 fills the bar to 100, stops auto-advance and records the end tick.
        setMessage(3, "")
        common.setTimeTick(0)
    End Sub
    ''' <summary>
    ''' After an initial setSleep(60), each round sends a "?sys=809" query to every DBSet(1..5) in
    ''' mode 3, skipping sets whose connect string equals set 1's. The wait between rounds is 250
    ''' calls of setSleep(3), with SPgmEndMark checked after each one, so the thread ends soon after
    ''' the last counted form is disposed. The thread also ends if no set needed a query.
    ''' </summary>
    Public Sub keepSession()
        comDB.setSleep(60)
        Do While (True)
            Dim i As Integer
            Dim keepCnt As Integer = 0
            For i = 1 To 5
                If comDB.DBSet(i).mode = 3 Then
                    If i = 1 OrElse comDB.DBSet(1).connect <> comDB.DBSet(i).connect Then
                        comDB.webQuery(comDB.DBSet(i).connect & "?sys=809")
                        keepCnt = keepCnt + 1
                    End If
                End If
            Next
            If keepCnt = 0 Then Exit Do
            For i = 1 To 250
                comDB.setSleep(3)
                If comDB.SPgmEndMark <= 0 Then Exit Do
            Next
        Loop
    End Sub
    ''' <summary>
    ''' Only kind 0 has an effect: it hides and disables the help and end buttons.
    ''' </summary>
    Public Sub helpMark(ByVal lKind As Integer)
        If lKind = 0 Then
            helpBtn.Visible = False
            helpBtn.Enabled = False
            endBtn.Visible = False
            endBtn.Enabled = False
        End If
    End Sub
    Public Overridable Sub frmTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles frmTimer.Tick
        ' This line runs before On Error GoTo, so an error here is not caught by L0.
        If common.sDate > 0 Then curTime.Text = Format(common.sDate, "000/00/00") & Format(Now, " (HH:mm)")
        On Error GoTo L0
        '處理進度
        If progressMark > 0 Then
            If curProgress.Value + progressPlus < 100 Then
                curProgress.Value = curProgress.Value + progressPlus
            Else
                curProgress.Value = 100
            End If
        End If
        fCurTimeSeq += 1
        ' mainFormMK is set only by pgmInit, so forms that never call pgmInit skip the date and
        ' logon checks.
        If mainFormMK > 0 AndAlso comDB.dbOpen(1) > 0 Then
            '檢查日期
            If common.sClientDate <> common.getNowDate() Then
                common.sServerDate = 0
                common.sComputerName = ""
                comDB.getServerDateTime()
                common.getComputerName()
            End If
            ' On ticks 1, 11, 21 and so on, "sd" programs with a logout mark look for their own
            ' open log row: same user, program, date and login time, with outtimes=0. Quotes in
            ' the values are doubled for the SQL literal. If no row is found, the program ends.
            If common.sLogOutMk > 0 AndAlso Len(common.sUserid) > 0 AndAlso fCurTimeSeq Mod 10 = 1 AndAlso LCase(Mid(common.gPgmId, 1, 2)) = "sd" Then
                Dim tWhere As String = "select pgmid from " & common.sLogFile & " where userid=N'" & Replace(common.sUserid, "'", "''") & "' and pgmid='" & Replace(common.gPgmId, "'", "''") & "' "
                tWhere = tWhere & " and indates=" & Format(common.sDate, "0") & " and  outtimes=0 "
                tWhere = tWhere & " and intimes=" & Format(common.sLoginTime, "0")
                If comDB.tableOpen(1, 71, tWhere, "") = 0 Then
                    ' The timer is stopped before the modal message box, because the box keeps
                    ' pumping messages and could otherwise let further ticks repeat the shutdown.
                    frmTimer.Enabled = False
                    Dim tRtn As Integer = MsgBox("主目錄功能已登出，本系統將自動結束" & " (" & common.gPgmNm & ")")
                    common.sysPgmEnd()
                End If
            End If
        End If
        ' Wrapping to 1 keeps the Mod 10 = 1 cadence, so the tick right after the wrap still runs
        ' the logon check.
        If fCurTimeSeq > 80000 Then fCurTimeSeq = 1
        ' gIdleOut is compared against Now.Ticks, so it is measured in 100-ns ticks; zero or a
        ' negative value turns off the idle timeout.
        If common.gIdleOut <= 0 Then Exit Sub '閒置時間
        If common.sKeyLastTicks = 0 Then common.sKeyLastTicks = Now.Ticks()
        ' The KeyPress and MouseClick handlers refresh sKeyLastTicks, which keeps the form inside
        ' this window.
        If common.sKeyLastTicks + common.gIdleOut >= Now.Ticks() Then Exit Sub

        ' sKeyLastShow is kept in common, so only one idle prompt is raised at a time. OK counts
        ' only if it is clicked within 3 * tickBaseS ticks after the idle deadline; a later OK
        ' ends the program just as Cancel does.
        If common.sKeyLastShow = 0 Then
            common.sKeyLastShow = 1
            Dim tRtn As MsgBoxResult = MsgBox("超過一定時間沒有操作，系統已暫停運作，請於3分鐘內點選 [確定] 紐以繼續處理，否則系統將會自動結束功能" & " (" & Me.Text & ")", MsgBoxStyle.OkCancel)
            Dim tOk As Integer
            If tRtn = vbOK Then
                If common.sKeyLastTicks + common.gIdleOut + 3 * comDB.tickBaseS > Now.Ticks() Then
                    common.sKeyLastTicks = Now.Ticks()
                    common.sKeyLastShow = 0
                    tOk = 1
                End If
            End If
            ' tOk starts at 0 and is set only on an OK that arrives in time.
            If tOk <> 0 Then Exit Sub
            MsgBox("已取消或3分鐘內沒有點選 [確定] 紐，功能將結束，若要使用請再重新執行本功能")
            common.sysPgmEnd()
        ElseIf common.sKeyLastTicks + common.gIdleOut + 3 * comDB.tickBaseS < Now.Ticks() Then
            common.writeLog("超過一定時間沒有操作，系統自動結束功能")
            common.sysPgmEnd()
        End If
        Exit Sub
' This handler catches errors from the statements after On Error GoTo and shows the error
' description.
L0:     MsgBox("frmTimer:" & Err.Description)
    End Sub
    Public Overridable Sub ProgressStart(ByVal lPlus As Integer)
        progressMark = 1
        progressPlus = lPlus
        curProgress.Value = 0
    End Sub
    ''' <summary>
    ''' Values of 100 or more are stored as 100 and stop the per-tick auto-advance.
    ''' </summary>
    Public Overridable Sub ProgressSet(ByVal lVal As Integer)
        If lVal >= 100 Then
            progressMark = 0
            lVal = 100
        End If
        curProgress.Value = lVal
    End Sub
    Public Overridable Sub sendmsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sendmsg.Click
        subCom.showMessage()
        If common.gMessageReadCount > 0 Then
            sendmsg.Text = "訊息(" + Format(common.gMessageReadCount, "0") + ")"
        Else
            sendmsg.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' A negative lMode leaves the status text and curStatus unchanged; the error text and the
    ''' progress bar are reset in every case.
    ''' </summary>
    Public Overridable Sub CmdProcess(ByVal lTab As Integer, ByVal lMode As Integer, ByVal lStatusMark As String)
        If lMode >= 0 Then
            If Len(lStatusMark) > 0 Then statusMsg.Text = lStatusMark
            curStatus = lMode
        End If
        errMsg.Text = ""
        curProgress.Value = 0
    End Sub
    Public Function getCurValue() As Integer
        Return curProgress.Value
    End Function
    ''' <summary>
    ''' Forwards to the four-argument overload with both tags set to 0.
    ''' </summary>
    Public Sub setProgress(ByVal lcur As Integer, ByVal lMax As Integer, ByVal lMaxVal As Integer)
        setProgress(lcur, lMax, 0, 0)
    End Sub
    ''' <summary>
    ''' Clamps lCur to 0..100 and writes to the bar only when the value changes; errors are ignored
    ''' through L0.
    ''' </summary>
    Public Sub setProgress(ByVal lCur As Integer)
        On Error GoTo L0
        If Not IsNothing(curProgress) Then
            If lCur >= 100 Then lCur = 100
            If lCur < 0 Then lCur = 0
            If curProgress.Value <> lCur Then curProgress.Value = lCur
        End If
        Exit Sub
L0:
    End Sub
    ''' <summary>
    ''' Throttled update. It acts only on the last item, when lMax &lt; 10, or on items 1, 11, 21
    ''' and so on, and even then at most once per 10,000,000 ticks (one second), except on the last
    ''' item. Example: with lMax 500, item 41 qualifies and item 42 does not; 41/500 gives 8.2,
    ''' which is converted to the integer bar value.
    ''' </summary>
    Public Sub setProgress(ByVal lcur As Integer, ByVal lMax As Integer, ByVal lMinTag As Integer, ByVal lModeTag As Integer)
        If IsNothing(curProgress) Then Exit Sub
        On Error Resume Next
        If lcur >= lMax OrElse lMax < 10 OrElse lcur Mod 10 = 1 Then
            If curProTime + 10000000 < Now.Ticks OrElse lcur >= lMax Then
                curProTime = Now.Ticks
                If lcur <= lMax Then
                    curProgress.Value = Format((lcur / lMax) * 100, "")
                Else
                    curProgress.Value = 100
                End If
                setDoevent()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Forwards with 100 as the third argument, which reaches the throttled four-argument overload
    ''' through the three-argument one.
    ''' </summary>
    Public Sub setProgress(ByVal lcur As Integer, ByVal lMax As Integer)
        setProgress(lcur, lMax, 100)
    End Sub
    Public Sub setProgressGrid(ByVal lcur As Integer, ByVal lMax As Integer)
        setProgress(lcur, lMax, 20, 100)
    End Sub
    ''' <summary>
    ''' Records the current row in the grid's gProcRow. Rows below 30 show "msg(n/max)". At exactly
    ''' row 30 the message is cleared, the grid is enabled, layout resumes and the cursor goes back
    ''' to default.
    ''' </summary>
    Public Sub setProgressGrid(ByVal lcur As Integer, ByVal lMax As Integer, ByVal lGrid As DataGridView, ByVal lMsg As String)
        setProgress(lcur, lMax, 20, 100)
        lGrid.gProcRow = lcur
        If lcur < 30 Then
            setMessage(2, lMsg + "(" + Format(lcur, "") + "/" + Format(lMax, "#,##0") + ")")
        ElseIf lcur = 30 Then
            setMessage(2, "")
            lGrid.Enabled = True
            Me.ResumeLayout()
            Me.UseWaitCursor = False
            Me.Cursor = Cursors.Default
            setDoevent()
        End If
    End Sub
    ''' <summary>
    ''' Offsets both numbers by lPlus, so with lPlus 20, item 0 of 100 shows 20/120, about 17%. The
    ''' message shows the raw counts plus common.gPrintMsg.
    ''' </summary>
    Public Sub setProgressPlus(ByVal lcur As Integer, ByVal lMax As Integer, ByVal lPlus As Integer)
        setProgress(lcur + lPlus, lMax + lPlus, 100)
        setMessage(2, "資料處理中，請稍候 (" + Format(lcur, "") + "/" + Format(lMax, "") + ")" + common.gPrintMsg)
    End Sub
    ''' <summary>
    ''' A positive lPlusCurVal, clamped to 0..100, sets the bar directly, but only while the form is
    ''' visible and the bar is not already at 100.
    ''' </summary>
    Public Sub setMessage(ByVal lMode As Integer, ByVal lMsg As String, ByVal lPlusCurVal As Integer)
        Dim tVal As Integer
        If lPlusCurVal > 0 And Visible Then
            On Error Resume Next
            tVal = lPlusCurVal
            If tVal >= 100 Then tVal = 100
            If tVal < 0 Then tVal = 0
            If curProgress.Value < 100 Then curProgress.Value = tVal
        End If
        setMessage(lMode, lMsg)
    End Sub
    ''' <summary>
    ''' Sets the per-tick step only for a visible form, then applies curVal as in the three-argument
    ''' overload.
    ''' </summary>
    Public Sub setMessage(ByVal lMode As Integer, ByVal lMsg As String, ByVal lPlus As Integer, ByVal curVal As Integer)
        If Visible Then progressPlus = lPlus
        setMessage(lMode, lMsg, curVal)
    End Sub
    Public Sub setMessage(ByVal lMode As Integer)
        setMessage(lMode, "")
    End Sub
    ''' <summary>
    ''' Modes: 0 resets to idle (an empty message also clears timing and progress), 1 shows the busy
    ''' cursor, 2 is progress text, 3 marks completion, 5 and 9 report an error through sysStdMsg (5
    ''' also fills the bar), and 8 starts timing. When common.sshowMsg &gt; 0, modes 5 and 9 are
    ''' only logged and other text goes to curTime.
    ''' </summary>
    Public Sub setMessage(ByVal lMode As Integer, ByVal lMsg As String)
        On Error Resume Next
        If common.sshowMsg = 0 Then
            If Me.Visible Then
                errMsg.Text = lMsg
                Select Case lMode
                    Case 0
                        Me.UseWaitCursor = False
                        If Len(lMsg) = 0 Then
                            ProcStartTick = 0
                            ProcEndTick = 0
                            procStartHM = 0
                            curProgress.Value = 0
                            progressMark = 0
                            Me.Activate()
                            Me.Focus()
                        End If
                        Me.Cursor = Cursors.Default
                        Application.UseWaitCursor = False
                        Me.UseWaitCursor = False
                    Case 3
                        Me.UseWaitCursor = False
                        curProgress.Value = 100
                        progressMark = 0
                        curProVal = 0
                        ProcEndTick = Now.Ticks()
                    Case 1
                        Me.UseWaitCursor = True
                    Case 8
                        curProgress.Value = 0
                        Me.UseWaitCursor = True
                        curProVal = 0
                        ProcStartTick = Now.Ticks()
                        ProcEndTick = 0
                        procStartHM = Format(Now, "HHmm")
                    Case 9
                        Me.UseWaitCursor = False
                        ProcEndTick = Now.Ticks()
                        common.sysStdMsg("E", lMsg)
                        ProcStartTick = 0
                        ProcEndTick = 0
                        procStartHM = 0
                        errMsg.Text = ""
                        Me.Activate()
                    Case 5
                        Me.UseWaitCursor = False
                        errMsg.Text = lMsg
                        curProgress.Value = 100
                        progressMark = 0
                        ProcEndTick = Now.Ticks()
                        common.sysStdMsg("E", lMsg)
                        ProcStartTick = 0
                        ProcEndTick = 0
                        procStartHM = 0
                        Me.Activate()
                End Select
                ' Mode 2 refreshes at most once per 50,000,000 ticks (5 seconds); every other mode
                ' refreshes at once and pushes the next mode 2 refresh back by that amount.
                If lMode <> 2 OrElse curMsgTime < Now.Ticks Then
                    If Me.UseWaitCursor Then
                        Me.Cursor = Cursors.WaitCursor
                    Else
                        Me.Cursor = Cursors.Default
                    End If
                    curMsgTime = Now.Ticks + 50000000
                    ' Example: a start at 09:30 and a message 75 seconds later show "MM/dd
                    ' (09:30>00:01:15)".
                    If ProcStartTick > 0 AndAlso lMode = 2 Then
                        Dim ss As TimeSpan = New TimeSpan(Now.Ticks() - ProcStartTick)
                        curTime.Text = Format(Now, "MM/dd") & " (" & Format(procStartHM, "00:00") & ">" & Format(ss.Hours, "00") & ":" & Format(ss.Minutes, "00") & ":" & Format(ss.Seconds, "00") & ")"
                    End If
                    ' setDoevent only sleeps, so DoEvents is called as well to repaint the label
                    ' and cursor during long work.
                    setDoevent()
                    My.Application.DoEvents()
                End If
            ElseIf lMode = 0 Then
                If Len(lMsg) = 0 Then
                    ProcStartTick = 0
                    ProcEndTick = 0
                    procStartHM = 0
                    curProgress.Value = 0
                    progressMark = 0
                End If
            End If
        Else
            If lMode = 9 OrElse lMode = 5 Then
                common.writeLog(lMsg)
            ElseIf curMsgTime < Now.Ticks Then
                curMsgTime = Now.Ticks + comDB.tickBaseS
                curTime.Text = lMsg
            End If
        End If
        If common.sshowMsg > 0 Then Me.ShowInTaskbar = False
        ' In unit mode 2, button captions are rewritten through setButton once per form; changeMk
        ' keeps that from happening again.
        If changeMk = 0 AndAlso common.sUnitMode = 2 Then
            changeMk = 1
            Call setButton(Me)
        End If
    End Sub
    Private changeMk As Integer = 0
    ''' <summary>
    ''' Walks the controls recursively, rewriting known button captions. A clear button is widened
    ''' to 85, and buttons to its right in the same container move right by the width gained; for
    ''' example, a 60-wide button at Left 300 becomes 85 wide, and a button at Left 380 moves to
    ''' 405. cLeft and cWidth are local to each recursion level.
    ''' </summary>
    Public Shared Sub setButton(ByVal lObj)
        Dim cLeft As Integer, cWidth As Integer
        For Each lChildObj In lObj.Controls()
            If TypeOf (lChildObj) Is System.Windows.Forms.Button Then
                ' Once reached, this On Error Resume Next stays in effect for the rest of the
                ' call, the shifting loop included.
                On Error Resume Next
                Select Case (lChildObj.text)
                    Case "設值", "SET"
                        lChildObj.Text = "複製"
                    Case "清空", "清值"
                        lChildObj.Text = "取消複製"
                        cLeft = lChildObj.left
                        cWidth = 85 - lChildObj.Width
                        lChildObj.Width = 85
                    Case "報表", "輸出", "列印"
                        lChildObj.Text = "匯出"
                End Select
            Else
                Call setButton(lChildObj)
            End If
        Next lChildObj
        If cWidth > 0 Then
            For Each lChildObj In lObj.Controls()
                If TypeOf (lChildObj) Is System.Windows.Forms.Button And lChildObj.left > cLeft Then
                    With lChildObj
                        .left = .left + cWidth
                    End With
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Opens a folder picker starting at lFile. On OK it returns -1 and writes the folder to lFile
    ''' and fileRtnName; otherwise it returns 0 and lFile is left unchanged.
    ''' </summary>
    Public Function openFilePath(ByRef lFile As String, ByVal lTitle As String, ByVal lFilter As String) As Integer
        On Error Resume Next
        FolderBrowserDialog1.SelectedPath = lFile
        FolderBrowserDialog1.RootFolder = Environment.SpecialFolder.MyComputer
        Dim tRtn As DialogResult = FolderBrowserDialog1.ShowDialog()
        If tRtn = Windows.Forms.DialogResult.OK Then
            lFile = FolderBrowserDialog1.SelectedPath
            fileRtnName = FolderBrowserDialog1.SelectedPath
            Return (-1)
        End If
        Return (0)
    End Function
    ''' <summary>
    ''' lExist is converted to Boolean, so any nonzero value requires the file to exist. lFile
    ''' receives the dialog's FileName whether or not the user accepted, so callers must test the
    ''' return value.
    ''' </summary>
    Public Function openFile(ByRef lFile As String, ByVal lTitle As String, ByVal lFilter As String, ByVal lExist As Integer) As Integer
        On Error Resume Next
        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.CheckFileExists = lExist
        fileRtnMark = 0
        If Len(lFile) > 0 Then
            OpenFileDialog1.FileName = lFile
            OpenFileDialog1.InitialDirectory = common.getPath(lFile)
        End If
        If Len(lFilter) > 0 Then OpenFileDialog1.Filter = lFilter
        If Len(lTitle) > 0 Then OpenFileDialog1.Title = lTitle
        OpenFileDialog1.ShowDialog()

        lFile = OpenFileDialog1.FileName
        ' Requiring an existing file is turned back on so the next dialog starts with that
        ' setting.
        OpenFileDialog1.CheckFileExists = 1
        Return fileRtnMark
    End Function
    ''' <summary>
    ''' -1 converts to True, so this overload accepts only existing files.
    ''' </summary>
    Public Function openFile(ByRef lFile As String, ByVal lTitle As String, ByVal lFilter As String) As Integer
        Return openFile(lFile, lTitle, lFilter, -1)
    End Function
    ''' <summary>
    ''' Enables multiselect and replaces lfileList with every chosen name. openFile turns
    ''' multiselect back off on its next call.
    ''' </summary>
    Public Function getMultiFile(ByRef lfileList() As String, ByVal lFile As String, ByVal lTitle As String, ByVal lFilter As String) As Integer
        OpenFileDialog1.Multiselect = True
        fileRtnMark = 0
        If Len(lFile) > 0 Then
            OpenFileDialog1.FileName = lFile
            OpenFileDialog1.InitialDirectory = common.getPath(lFile)
        End If
        If Len(lFilter) > 0 Then OpenFileDialog1.Filter = lFilter
        If Len(lTitle) > 0 Then OpenFileDialog1.Title = lTitle
        OpenFileDialog1.ShowDialog()
        lfileList = OpenFileDialog1.FileNames
        Return fileRtnMark
    End Function
    Public Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        fileRtnName = OpenFileDialog1.FileName
        fileRtnMark = -1
    End Sub
    ''' <summary>
    ''' Sets the shared break flag to "Y"; getBreak reports -1 while the flag is "Y" or "E", and 0
    ''' otherwise.
    ''' </summary>
    Public Shared Sub setBreak()
        common.sIntFlag = "Y"
        setDoevent()
    End Sub
    ''' <summary>
    ''' Calls setBreak, so the flag is "Y" during its 1 ms sleep, and only then clears the flag to
    ''' empty.
    ''' </summary>
    Public Shared Sub clearBreak()
        setBreak()
        common.sIntFlag = ""
    End Sub
    Public Shared Function sysBreak() As Integer
        Return getBreak()
    End Function
    Public Shared Function getBreak() As Integer
        If common.sIntFlag = "Y" OrElse common.sIntFlag = "E" Then
            Return -1
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Sleeps 1 ms only when common.sDoMark = 0; it does not pump window messages.
    ''' </summary>
    Public Shared Sub setDoevent()
        If common.sDoMark = 0 Then Threading.Thread.Sleep(1)
    End Sub
    Public Shared Sub sysDoevent()
        setDoevent()
    End Sub
    Public Overridable Sub sysInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sysInfo.Click
        Dim tHelpForm As helpForm = New helpForm
        Me.UseWaitCursor = False
        tHelpForm.helpMsg = helpMsg
        errMsg.Text = ""
        tHelpForm.ShowDialog()
        tHelpForm.Dispose()
    End Sub
    Public Overridable Sub apMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles apMsg.Click
        apMsgShow()
    End Sub
    ''' <summary>
    ''' sLoginDate is reassigned from tDate after setDateFormat runs. The login time is shown
    ''' through "00:00:00", so for example 93015 becomes "09:30:15".
    ''' </summary>
    Public Overridable Sub apMsgShow()
        Dim Msg As String = "登入時間:"
        Dim tDate As String = CStr(common.sLoginDate)
        Dim tDateStr As String = common.setDateFormat(tDate)
        common.sLoginDate = CInt(tDate)
        MsgBox(Msg & tDateStr & " " & Format(common.sLoginTime, "00:00:00"))
    End Sub
    Public Sub setApMsg(ByVal lTitle As String)
        apMsg.Text = lTitle
        apMsg.Enabled = True
        apMsg.Visible = True
    End Sub
    Public Overridable Sub userMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles userMsg.Click
        subCom.showMessage()
    End Sub
    ''' <summary>
    ''' Kind 0, or an empty buffer, starts a new capture of 101 slots at index 0. Direct children
    ''' are read, and controls whose type name contains "panel" or "groupbox" are opened one level
    ''' deeper; controls nested further down are not visited.
    ''' </summary>
    Public Sub setDefObj(ByVal lKind As Integer, ByVal lParObj As Object)
        If lKind = 0 OrElse defValCnt = 0 Then
            ReDim defVal(100)
            defValCnt = 0
        End If
        For Each lChildObj In lParObj.Controls
            If InStr(lChildObj.GetType.ToString, "panel", CompareMethod.Text) > 0 OrElse InStr(lChildObj.GetType.ToString, "groupbox", CompareMethod.Text) > 0 Then
                For Each lChildObj2 In lChildObj.Controls
                    setDefObj(lChildObj2)
                Next
            Else
                setDefObj(lChildObj)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Saves text for combo, text, numBox and dateBox types, check state through common.getCheck,
    ''' and grid format through comGrid.getGridFormat(99). Only a matched control moves the cursor,
    ''' and the buffer grows by 50 when it is full.
    ''' </summary>
    Public Sub setDefObj(ByVal lObj As Object)
        Dim lObjType As String = lObj.GetType.ToString()
        Dim tFind As Integer = 0
        If InStr(lObjType, "ComboBox", CompareMethod.Text) > 0 _
            OrElse InStr(lObjType, "text", CompareMethod.Text) > 0 _
            OrElse InStr(lObjType, "numBox", CompareMethod.Text) > 0 _
            OrElse InStr(lObjType, "dateBox", CompareMethod.Text) > 0 Then
            defVal(defValCnt) = lObj.text
            tFind = 1
        ElseIf InStr(lObjType, "checkBox", CompareMethod.Text) > 0 Then
            defVal(defValCnt) = common.getCheck(lObj)
            tFind = 1
        ElseIf InStr(lObjType, "DataGrid", CompareMethod.Text) > 0 AndAlso defGridMark = 0 Then
            defVal(defValCnt) = comGrid.getGridFormat(99, lObj)
            tFind = 1
        End If
        If tFind = 1 Then
            defValCnt += 1
            If defValCnt >= defVal.Length Then ReDim Preserve defVal(defValCnt + 50)
        End If
    End Sub
    ''' <summary>
    ''' Captures the defaults first if none are held yet. Kind 0 rewinds the cursor so the restore
    ''' starts at slot 0; other kinds continue from the current cursor.
    ''' </summary>
    Public Sub initDefObj(ByVal lKind As Integer, ByVal lParObj As Object)
        If defValCnt = 0 Then setDefObj(0, lParObj)
        If lKind = 0 Then defValCnt = 0
        For Each lChildObj In lParObj.Controls
            If InStr(lChildObj.GetType.ToString, "panel", CompareMethod.Text) > 0 OrElse InStr(lChildObj.GetType.ToString, "groupbox", CompareMethod.Text) > 0 Then
                For Each lChildObj2 In lChildObj.Controls
                    initDefObj(lChildObj2)
                Next
            Else
                initDefObj(lChildObj)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes the saved slot back into each matched control, in the same order as capture. A grid
    ''' is reformatted only when its saved entry is non-empty, and the type name is left in
    ''' common.gString.
    ''' </summary>
    Public Sub initDefObj(ByVal lObj As Object)
        Dim lObjType As String = lObj.GetType.ToString()
        common.gString = lObjType
        Dim tFind As Integer = 0
        If InStr(lObjType, "ComboBox", CompareMethod.Text) > 0 _
            OrElse InStr(lObjType, "textBox", CompareMethod.Text) > 0 _
            OrElse InStr(lObjType, "numBox", CompareMethod.Text) > 0 _
            OrElse InStr(lObjType, "RichTextBox", CompareMethod.Text) > 0 _
            OrElse InStr(lObjType, "dateBox", CompareMethod.Text) > 0 Then
            lObj.text = defVal(defValCnt)
            tFind = 1
        ElseIf InStr(lObjType, "checkBox", CompareMethod.Text) > 0 Then
            common.setCheck(lObj, defVal(defValCnt))
            tFind = 1
        ElseIf InStr(lObjType, "DataGrid", CompareMethod.Text) > 0 AndAlso defGridMark = 0 Then
            If Len(defVal(defValCnt)) > 0 Then comGrid.setGridDeFormat(99, lObj, defVal(defValCnt))
            tFind = 1
        End If
        If tFind = 1 Then
            defValCnt += 1
            If defValCnt >= defVal.Length Then ReDim Preserve defVal(defValCnt + 50)
        End If
    End Sub
    ''' <summary>
    ''' Leaves the controls untouched and blanks the saved default slots instead, so a later
    ''' initDefObj with kind 0 restores empty values.
    ''' </summary>
    Public Sub clearDefObj(ByVal lKind As Integer, ByVal lParObj As Object)
        If defValCnt = 0 Then setDefObj(lKind, lParObj)
        If lKind = 0 Then defValCnt = 0
        For Each lChildObj In lParObj.Controls
            If InStr(lChildObj.GetType.ToString, "panel", CompareMethod.Text) > 0 OrElse InStr(lChildObj.GetType.ToString, "groupbox", CompareMethod.Text) > 0 Then
                For Each lChildObj2 In lChildObj.Controls
                    clearDefObj(lChildObj2)
                Next
            Else
                clearDefObj(lChildObj)
            End If
        Next
    End Sub
    Public Sub clearDefObj(ByVal lObj As Object)
        Dim lObjType As String = lObj.ToString
        Dim tFind As Integer = 0
        If InStr(lObjType, "ComboBox", CompareMethod.Text) > 0 _
            OrElse InStr(lObjType, "textBox", CompareMethod.Text) > 0 _
            OrElse InStr(lObjType, "numBox", CompareMethod.Text) > 0 _
            OrElse InStr(lObjType, "dateBox", CompareMethod.Text) > 0 _
            OrElse InStr(lObjType, "RichTextBox", CompareMethod.Text) > 0 Then
            tFind = 1
        ElseIf InStr(lObjType, "checkBox", CompareMethod.Text) > 0 Then
            tFind = 1
        ElseIf InStr(lObjType, "DataGrid", CompareMethod.Text) > 0 AndAlso defGridMark = 0 Then
            tFind = 1
        End If
        If tFind = 1 Then
            defVal(defValCnt) = ""
            defValCnt += 1
        End If
    End Sub
    ''' <summary>
    ''' Empties controls directly rather than going through defVal, using the same one-level descent
    ''' into panels and group boxes.
    ''' </summary>
    Public Sub clearObject(ByVal lKind As Integer, ByVal lParObj As Object)
        For Each lChildObj In lParObj.Controls
            If InStr(lChildObj.GetType.ToString, "panel", CompareMethod.Text) > 0 OrElse InStr(lChildObj.GetType.ToString, "groupbox", CompareMethod.Text) > 0 Then
                For Each lChildObj2 In lChildObj.Controls
                    clearObject(lChildObj2)
                Next
            Else
                clearObject(lChildObj)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Text types receive "" and check boxes receive "0"; dateBox and grid controls are left as
    ''' they are.
    ''' </summary>
    Public Sub clearObject(ByVal lObj As Object)
        Dim lObjType As String = lObj.GetType.ToString()
        If InStr(lObjType, "ComboBox", CompareMethod.Text) > 0 _
            OrElse InStr(lObjType, "textBox", CompareMethod.Text) > 0 _
            OrElse InStr(lObjType, "numBox", CompareMethod.Text) > 0 _
            OrElse InStr(lObjType, "RichTextBox", CompareMethod.Text) > 0 Then
            lObj.text = ""
        ElseIf InStr(lObjType, "checkBox", CompareMethod.Text) > 0 Then
            common.setCheck(lObj, "0")
        End If
    End Sub
    Public Overridable Sub showhelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles showhelp.Click
        showHelpProc()
    End Sub
    ''' <summary>
    ''' Strips ".exe" from the program id and lowercases it, downloads "&lt;id&gt;.docx", and falls
    ''' back to "&lt;id&gt;.doc" when Dir does not find the first file. The file found is opened
    ''' with common.apShell, and the link is marked as visited.
    ''' </summary>
    Public Sub showHelpProc()
        On Error Resume Next
        Dim tPgmId As String = LCase(common.getReplace(common.gPgmId, ".exe", ""))
        Dim tfile As String
        tfile = common.downLoadFile(tPgmId & ".docx")
        If Len(Dir(tfile)) = 0 Then
            tfile = common.downLoadFile(tPgmId & ".doc")
        End If
        If Len(Dir(tfile)) > 0 Then
            common.apShell(tfile)
            If showhelp.Visible = True Then showhelp.LinkVisited = True
        Else
            MsgBox("本功能找不到說明檔")
        End If
    End Sub
    Public Overridable Sub SubhelpBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles helpBtn.Click
        showHelpProc()
    End Sub
    Public Overridable Sub endBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles endBtn.Click
        common.sysPgmEnd()
    End Sub
    ''' <summary>
    ''' Does nothing when common.sshowMsg &gt; 0. Kinds 0 and 1 show the form modelessly; any other
    ''' kind shows it modally, hiding it first because ShowDialog refuses a form that is already
    ''' visible.
    ''' </summary>
    Public Shared Sub ShowMe(ByVal lObj As Object, ByVal lKind As Integer)
        On Error Resume Next
        If common.sshowMsg > 0 Then Exit Sub
        Select Case lKind
            Case 0, 1
                lObj.show()
                lObj.Activate()
                lObj.Focus()
            Case Else
                lObj.Activate()
                lObj.Focus()
                If lObj.visible Then lObj.hide()
                lObj.ShowDialog()
        End Select
    End Sub
    ''' <summary>
    ''' Shows the full status text in a box, since the label may be too narrow to display all of it.
    ''' </summary>
    Private Sub errMsg_Click(sender As Object, e As EventArgs) Handles errMsg.Click
        Dim tRtn As Integer = MsgBox(errMsg.Text)
    End Sub
    ''' <summary>
    ''' The grid toolbar handlers forward a key code to the current grid's dataGridKeyDown, passing
    ''' 0 or, for the "M" variants, -1 as the second argument. The ?. operator skips the call when
    ''' no grid is current.
    ''' </summary>
    Private Sub toolGridInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolGridInsert.Click
        DataGridView.curGrid?.dataGridKeyDown(Keys.Insert, 0, 0)
    End Sub
    Private Sub toolGridInsertM_Click(sender As Object, e As EventArgs) Handles toolGridInsertM.Click
        DataGridView.curGrid?.dataGridKeyDown(Keys.Insert, -1, 0)
    End Sub
    Private Sub toolGridDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolGridDelete.Click
        DataGridView.curGrid?.dataGridKeyDown(Keys.Delete, 0, 0)
    End Sub
    Private Sub toolGridDeleteM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolGridDeleteM.Click
        DataGridView.curGrid?.dataGridKeyDown(Keys.Delete, -1, 0)
    End Sub
    Private Sub toolGridUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolGridUp.Click
        DataGridView.curGrid?.dataGridKeyDown(Keys.Up, 0, 0)
    End Sub
    Private Sub toolGridUpM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolGridUpM.Click
        DataGridView.curGrid?.dataGridKeyDown(Keys.Up, -1, 0)
    End Sub
    Private Sub toolGridDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolGridDown.Click
        DataGridView.curGrid?.dataGridKeyDown(Keys.Down, 0, 0)
    End Sub
    Private Sub toolGridDownM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolGridDownM.Click
        DataGridView.curGrid?.dataGridKeyDown(Keys.Down, -1, 0)
    End Sub

    Private Sub ToolGridFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolGridFind.Click, ToolStripSearch.Click
        DataGridView.curGrid?.dataGridKeyDown(Keys.F, -1, 0)
    End Sub
    Private Sub toolGridReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolGridReplace.Click, ToolStripReplace.Click
        DataGridView.curGrid?.dataGridKeyDown(Keys.H, -1, 0)
    End Sub
    Private Sub ToolGridCompute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolGridCompute.Click, ToolCopyCompute2.Click
        DataGridView.curGrid?.dataGridKeyDown(Keys.S, -1, 0)
    End Sub
    ''' <summary>
    ''' Copy and paste send Ctrl+C and Ctrl+V to whichever control has focus, not specifically to
    ''' the grid.
    ''' </summary>
    Private Sub toolGridCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolGridCopy.Click, ToolStripCopy.Click
        System.Windows.Forms.SendKeys.Send("^c")
    End Sub
    Private Sub toolGridPast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolGridPast.Click, ToolStripPast.Click
        System.Windows.Forms.SendKeys.Send("^v")
    End Sub
    ''' <summary>
    ''' Copies the visible cells of the current grid to the clipboard, separated by tabs with one
    ''' line per row and no header row; empty values add nothing between the tabs.
    ''' </summary>
    Private Sub toolGridCopyall_Click(sender As Object, e As EventArgs) Handles ToolStripCopyAll.Click
        Dim tIRow As Integer, tICol As Integer, lCol As Integer
        Dim sb As New System.Text.StringBuilder()
        If IsNothing(DataGridView.curGrid) Then
            setMessage(9, "請先點選該表格後再處理相關功能")
            Exit Sub
        End If
        For tIRow = 0 To DataGridView.curGrid.RowCount - 1
            lCol = 0
            For tICol = 0 To DataGridView.curGrid.ColumnCount - 1
                If DataGridView.curGrid.Rows(tIRow).Cells(tICol).Visible Then
                    lCol = lCol + 1
                    If lCol > 1 Then sb.Append(vbTab)
                    sb.Append(DataGridView.curGrid.Rows(tIRow).Cells(tICol).Value)
                End If
            Next
            sb.AppendLine()
        Next
        System.Windows.Forms.Clipboard.SetText(sb.ToString())
        errMsg.Text = "複製完成"
    End Sub
    ''' <summary>
    ''' Exports the current grid to a new xlsx file with a random six-character name. The global
    ''' format and Spire flags are switched for the export and restored afterwards. Row and column
    ''' headers are included when they are visible, line breaks inside cells become "$cr$", and the
    ''' rows are pasted in blocks.
    ''' </summary>
    Private Sub ToolStripXls_Click(sender As Object, e As EventArgs) Handles ToolStripXls.Click
        Dim tgridObj As DataGridView = DataGridView.curGrid
        Dim tIRow As Integer, tICol As Integer
        Dim sb As New System.Text.StringBuilder()
        Dim tObject As String = ""
        Dim xlsObj As New comExcel
        If IsNothing(DataGridView.curGrid) Then
            setMessage(9, "請先點選該表格後再處理相關功能")
            Exit Sub
        End If
        Dim tOptVal As Integer = comExcel.defXlsVer
        Dim tOptVal2 As Integer = comExcel.xlsSpireMk
        comExcel.defXlsVer = 3 '寫入程式內容用xlsx
        comExcel.xlsSpireMk = 1
        Dim xlsFile As String = common.getRandom(6) + ".xlsx"
        xlsObj.open(3, xlsFile, xlsFile)
        tObject = xlsObj.getSheetName(tObject)

        ' tR1 is the sheet row where the next paste block starts, and tR2 is the next free row,
        ' starting at 2 when the header row takes row 1.
        Dim tR1 As Integer = 1, tR2 As Integer = If(tgridObj.ColumnHeadersVisible, 2, 1), tC1 As Integer = 1, tC2 As Integer = 0
        ' A visible row-header column takes the first sheet column with width 10, and a leading
        ' tab in the header line keeps the column headers aligned above their data.
        If tgridObj.RowHeadersVisible Then
            tC2 = tC2 + 1
            If tgridObj.ColumnHeadersVisible Then
                xlsObj.setColumnWidth(1, tObject, tC2, 10)
                sb.Append(vbTab)
            End If
        End If
        For tICol = 0 To DataGridView.curGrid.ColumnCount - 1
            If tgridObj.Columns(tICol).Visible Then
                tC2 = tC2 + 1
                ' The sheet column width is the grid column width in pixels divided by 8, so a
                ' 160-pixel column becomes width 20.
                xlsObj.setColumnWidth(1, tObject, tC2, tgridObj.Columns(tICol).Width / 8)
                If tgridObj.ColumnHeadersVisible Then
                    Dim tString As String = Replace(tgridObj.Columns(tICol).HeaderCell.Value, Chr(13) + Chr(10), "$cr$")
                    tString = Replace(tString, Chr(13), "$cr$")
                    tString = Replace(tString, Chr(10), "$cr$")
                    sb.Append(tString).Append(vbTab)
                End If
            End If
        Next
        ' Rows end in CR LF, not AppendLine (LF alone under Mono): pastData splits rows at CR.
        If tgridObj.ColumnHeadersVisible Then
            sb.Append(vbCrLf)
        End If
        For tIRow = 0 To DataGridView.curGrid.RowCount - 1
            If tgridObj.Rows(tIRow).Visible Then
                tR2 = tR2 + 1
                If tgridObj.RowHeadersVisible Then
                    sb.Append(tgridObj.Rows(tIRow).HeaderCell.Value).Append(vbTab)
                End If
                For tICol = 0 To DataGridView.curGrid.ColumnCount - 1
                    If tgridObj.Rows(tIRow).Cells(tICol).Visible Then
                        Dim tString As String = Replace(tgridObj.Rows(tIRow).Cells(tICol).Value, Chr(13) + Chr(10), "$cr$")
                        tString = Replace(tString, Chr(13), "$cr$")
                        tString = Replace(tString, Chr(10), "$cr$")
                        sb.Append(tString).Append(vbTab)
                    End If
                Next
                sb.Append(vbCrLf)
                ' Once the buffer passes 30000 characters it is pasted at tR1 and the next block
                ' starts at tR2. Example: with headers, a first block of 100 rows fills rows 1 to
                ' 101, so the next block starts at row 102.
                If sb.Length > 30000 Then
                    xlsObj.pastData(2, tObject, Format(tC1, ""), Format(tR1, ""), sb.ToString())
                    tR1 = tR2
                    sb.Clear()
                End If
            End If
        Next
        ' The last partial block is pasted before the workbook is shown, and may be empty.
        xlsObj.pastData(2, tObject, Format(tC1, ""), Format(tR1, ""), sb.ToString())
        xlsObj.xlsShow(1)
        comExcel.defXlsVer = tOptVal
        comExcel.xlsSpireMk = tOptVal2
    End Sub
    Private Sub issueMsg_Click(sender As Object, e As EventArgs) Handles issueMsg.Click
        common.runAP(0, "sdm200m")
    End Sub
    ''' <summary>
    ''' Showing the form at opacity 0 and hiding it again raises Load and creates the window without
    ''' a visible flash; opacity is then set back to 1.
    ''' </summary>
    Public Sub showInit(ByVal lForm As Object)
        On Error Resume Next
        If Not IsNothing(lForm) And common.sshowMsg = 0 Then
            lForm.Opacity = 0
            lForm.show()
            lForm.hide()
            lForm.Opacity = 1
        End If
    End Sub
    Private Sub stdForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If common.sshowMsg = 0 Then
            Me.Focus()
            Me.Activate()
        End If
    End Sub
    ''' <summary>
    ''' Adds the Top of the control and of every ancestor up to the top-level form, whose own Top is
    ''' included; getRealLeft does the same for Left.
    ''' </summary>
    Public Shared Function getRealTop(ByVal lObj) As Integer
        Dim tTop As Integer = lObj.Top
        Dim tobj = lObj.parent
        Do While Not IsNothing(tobj)
            tTop = tTop + tobj.top
            tobj = tobj.parent
        Loop
        Return tTop
    End Function
    Public Shared Function getRealLeft(ByVal lObj) As Integer
        Dim tLeft As Integer = lObj.left
        Dim tobj = lObj.parent
        Do While Not IsNothing(tobj)
            tLeft = tLeft + tobj.left
            tobj = tobj.parent
        Loop
        Return tLeft
    End Function
    ''' <summary>
    ''' Key presses and mouse clicks on the form refresh the idle timestamp that frmTimer checks.
    ''' </summary>
    Private Sub stdForm_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If common.gIdleOut > 0 Then common.sKeyLastTicks = Now.Ticks
    End Sub

    Private Sub stdForm_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        If common.gIdleOut > 0 Then common.sKeyLastTicks = Now.Ticks
    End Sub

    ''' <summary>
    ''' The zoom factor multiplied on each Ctrl+plus or Ctrl+minus press.
    ''' </summary>
    Public gCurFormSize As Double
    ''' <summary>
    ''' Set to 1 by pgmInit; frmTimer runs its date and logon checks only when this is nonzero.
    ''' </summary>
    Private mainFormMK As Integer = 0
    ''' <summary>
    ''' Used by setMessage to space out refreshes.
    ''' </summary>
    Private curMsgTime As Long
    ''' <summary>
    ''' Used by setProgress to space out refreshes.
    ''' </summary>
    Private curProTime As Long

    ''' <summary>
    ''' Each click toggles common.webNSpMark between "&amp;nsp=1" and empty, and a message box
    ''' reports which state was set.
    ''' </summary>
    Private Sub username_Click(sender As Object, e As EventArgs) Handles username.Click
        If Len(common.webNSpMark) = 0 Then
            common.webNSpMark = "&nsp=1"
            MsgBox("設定")
        Else
            common.webNSpMark = ""
            MsgBox("清除")
        End If
    End Sub
End Class
