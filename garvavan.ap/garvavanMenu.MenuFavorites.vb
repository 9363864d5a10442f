' Builds and maintains a per-user favorites menu on a form of up to 46 buttons named maincmd1 to
' maincmd46, using the login form's shared gPgmList as the item store. setLoginForm adds a
' favorites header slot after the original items and reads the user's stl25 row. In that row, FAV
' records become new items through addPgmItem and DEF records edit original items. displayMenu
' then fills buttons 16 onward with the entries that follow a menu header. The click handlers
' launch programs or open submenus, and the edit handlers change names, colors, order or
' favorites, each raising updMenuMk. cmdEnd_Click writes the changes back as FAV and DEF records
' when updMenuMk is above zero, then clears the session. Option Compare Text makes every string
' comparison here case-insensitive, including record marks and idNo matches.
Option Compare Text

Imports garvavan.com.common
Imports garvavan.com.comDB
Imports garvavan.com.comText
Imports garvavan.com.subCom

Partial Public Class garvavanMenu
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must run before any other handler, because it sets pForm, gOrgStart and gSlfStart and adds
    ''' the favorites header slot, and every later handler indexes gPgmList and curPgmid through
    ''' these.
    ''' </summary>
    Public Sub setLoginForm(ByVal lForm As valsaNor, ByVal lMsg As String)
        Dim lx As Integer
        Dim lCnt As Integer = 0
        Dim lcc As Integer = 0
        '
        Dim lsql As String
        Dim ltext As String = ""
        Dim lText2 As String = ""
        Dim lMark As String = ""
        Dim lDr As DataRow
        '
        Dim ltype As Integer
        Dim lPgmid As String
        Dim lPgmnm As String
        Dim lIDNo As String
        Dim lFcolor As Long
        Dim lBcolor As Long
        Dim lStart As Integer
        '
        Dim lParmMark As String
        Dim lParmText As String
        Dim lIdx As Integer

        '產生我的最愛選單
        pForm = lForm
        ' Level 0 holds the common parameter string, and displayMenu builds level 1 by appending a
        ' header's parm to it with a space.
        menuLvl = 0

        menuPrvIdx(0) = 1
        menuPrvIdx(1) = 1
        parmCom(0) = pForm.gComParm

        subSys.Width = mainFlow.Width - 25

        ' Buttons 2 to 46 are all hidden first, so only the entries refilled below become visible;
        ' button 1 is never hidden here.
        For lx = 2 To 46
            gMainSub += 1
            mainFlow.Controls("maincmd" & Format(lx, "0")).Visible = False
            mainFlow.Controls("maincmd" & Format(lx, "0")).Enabled = False
        Next

        gMainSub = 1
        gCurMenu = 1

        With pForm
            ' Button 1 is made a type 70 entry with start 0, so clicking it goes through the
            ' submenu branch as displayMenu(0), which is the favorites list.
            If .curPgmid(1) Is Nothing Then .curPgmid(1) = New valsaNor.pgmParmCls
            .curPgmid(1).type = 70
            .curPgmid(1).pgmnm = "我的最愛"
            .curPgmid(1).oPgmNm = .curPgmid(1).pgmnm
            .curPgmid(1).start = 0
        End With


        ' Worked example: with 120 original items, gOrgStart is 120, gSlfStart is 121 and gTotCnt
        ' becomes 121. Favorites added later are read back from gSlfStart + 1 to gTotCnt in
        ' cmdEnd_Click.
        gOrgStart = pForm.gTotCnt    '原代理使用的流水號數
        gSlfStart = pForm.gTotCnt + 1    '第一個代表最之號之流水號

        With pForm
            If gSlfStart = pForm.gTotCnt + 1 Then
                .gTotCnt += 1
            End If
            ' gMenuIdx(0) points at the favorites header, which is how displayMenu(0) finds the
            ' favorites.
            .gMenuIdx(0) = gSlfStart

            .gPgmList(0) = New valsaNor.pgmParmCls
            With .gPgmList(0)
                .start = 0
                .pgmnm = "我的最愛"
                .oPgmNm = .pgmnm
            End With

            .gPgmList(gSlfStart) = New valsaNor.pgmParmCls
            With .gPgmList(gSlfStart)
                .type = 70
                .start = 0
                .pgmnm = "我的最愛"
                .oPgmNm = .pgmnm
            End With
            ' The idx on button 1's entry ties it to the header slot, and the color handlers write
            ' through idx into gPgmList.
            .curPgmid(1).idx = gSlfStart

            '讀取我的最愛
            lsql = "select * from stl25 where userid='" & Replace(sUserid, "'", "''") & "' and funid='menu'"
            ' When the user has no stored row, nothing is loaded: favorites stay empty and
            ' original items keep their default names and colors.
            If tableOpen(1, 5, lsql, "stl25") Then
                lDr = tableGetSource(5).Rows(0)
                memoStart(1, lDr, "content1")
                ltype = 0
                lPgmid = ""
                lPgmnm = ""
                lIDNo = ""
                lFcolor = 0
                lBcolor = 0
                lStart = 0

                Do While True
                    ' Each pass reads one record mark and puts its body in ltext. The loop ends at
                    ' an END mark or an empty mark, which is what the empty memoWrite in
                    ' cmdEnd_Click produces.
                    lMark = memoGetMark(1, ltext)

                    If lMark = "END" Or lMark = "" Then
                        Exit Do
                    ElseIf lMark = "FAV" Then
                        'FAV指先前以加入為最愛項目, 此資料以直接直接變更GPGMLIST內容
                        ltype = 0
                        ' Resetting every field means a FAV record that lacks a key gets zero or
                        ' empty for it, not the previous record's value.
                        lPgmid = ""
                        lPgmnm = ""
                        lIDNo = ""
                        lFcolor = 0
                        lBcolor = 0
                        lStart = 0

                        ' Channel 2 parses the record body as key and value pairs while channel 1
                        ' keeps its place in the outer record list. Keys not named here are
                        ' skipped.
                        memoTextStart(2, ltext)
                        Do While True
                            lParmMark = memoGetMark(2, lParmText)
                            If lParmMark = "TYPE" Then
                                ' Val yields 0 for text that is not numeric, so a malformed TYPE,
                                ' START or color becomes 0.
                                ltype = Val(lParmText)
                            ElseIf lParmMark = "PGMID" Then
                                lPgmid = Trim(lParmText)
                            ElseIf lParmMark = "PGMNM" Then
                                lPgmnm = Trim(lParmText)
                            ElseIf lParmMark = "IDNO" Then
                                lIDNo = Trim(lParmText)
                            ElseIf lParmMark = "START" Then
                                lStart = Val(lParmText)

                            ElseIf lParmMark = "BCOL" Then
                                lBcolor = Val(lParmText)

                            ElseIf lParmMark = "FCOL" Then
                                lFcolor = Val(lParmText)
                            ElseIf lParmMark = "END" Or lParmMark = "" Then
                                Exit Do
                            End If
                        Loop
                        '
                        pForm.addPgmItem(ltype, lPgmid, lPgmnm, lStart, lIDNo, lBcolor, lFcolor)
                    ElseIf lMark = "DEF" Then
                        ' A DEF record edits an original item found by IDNO. Because lIdx restarts
                        ' at 0, any PGMNM, BCOL or FCOL key that comes before IDNO is dropped,
                        ' which is why cmdEnd_Click writes IDNO first.
                        lIdx = 0
                        memoTextStart(2, ltext)

                        Do While True
                            lParmMark = memoGetMark(2, lParmText)
                            If lParmMark = "IDNO" Then
                                lIDNo = Trim(lParmText)

                                lIdx = 0
                                If Len(lIDNo) > 0 Then
                                    ' Only slots 1 to gOrgStart are searched, so DEF never touches
                                    ' favorites. If several slots share the idNo, the last match
                                    ' wins.
                                    For lx = 1 To gOrgStart
                                        If lIDNo = pForm.gPgmList(lx).idNo Then
                                            lIdx = lx
                                        End If
                                    Next
                                End If
                            ElseIf lParmMark = "PGMNM" Then
                                If lIdx > 0 Then pForm.gPgmList(lIdx).pgmnm = Trim(lParmText)
                            ElseIf lParmMark = "BCOL" Then
                                If lIdx > 0 Then pForm.gPgmList(lIdx).BColor = Val(lParmText)
                            ElseIf lParmMark = "FCOL" Then
                                If lIdx > 0 Then pForm.gPgmList(lIdx).FColor = Val(lParmText)
                            ElseIf lParmMark = "END" Or lParmMark = "" Then
                                Exit Do
                            End If
                        Loop
                    End If
                Loop
            End If
            gMainSub = 1

            ' Lists the entries after slot 1 onto buttons 2 onward, stopping at the first entry
            ' whose type is 20 or less, or is 90. For example, types 30, 40, 10 in slots 2 to 4
            ' fill buttons 2 and 3 only.
            For lx = 2 To .gTotCnt
                Select Case .gPgmList(lx).type
                    Case Is <= 20, 90
                        Exit For
                End Select

                gMainSub += 1

                mainFlow.Controls("maincmd" & Format(gMainSub, "0")).Text = .gPgmList(lx).pgmnm
                mainFlow.Controls("maincmd" & Format(gMainSub, "0")).Visible = True
                mainFlow.Controls("maincmd" & Format(gMainSub, "0")).Enabled = True
                mainFlow.Controls("maincmd" & Format(gMainSub, "0")).BackColor = Color.FromArgb(.gPgmList(lx).BColor)
                mainFlow.Controls("maincmd" & Format(gMainSub, "0")).ForeColor = Color.FromArgb(.gPgmList(lx).FColor)
                ' curPgmid is keyed by button number, and the click, hover and edit handlers look
                ' items up through it.
                .curPgmid(gMainSub) = .gPgmList(lx)
            Next

            Me.Show()

            ' Example: gOrgStart 120 with no favorites leaves gTotCnt at 121, so 121 >= 121 and
            ' the menu at gMenuIdx(1) is shown. With three favorites gTotCnt is 124, so the
            ' favorites list is shown.
            If (gOrgStart + 1) >= .gTotCnt Then
                Call displayMenu(1)
                gCurMenu = 1
            Else
                Call displayMenu(0)
            End If
            ' The unread-count prefix comes first; Timer1 later replaces the whole text, which
            ' drops lMsg.
            sendMsg.Text = readMessage() & lMsg
            gotacMark = pForm.gotacMark
        End With

        Timer1.Enabled = True
    End Sub

    ''' <summary> 狀態列訊息: 未讀訊息筆數 </summary>
    Private Function readMessage() As String
        ' readMessageCnt refreshes gMessageReadCount. A count of 3 gives "未讀訊息 3 筆  ", and zero
        ' gives an empty status.
        com.subCom.readMessageCnt()
        If gMessageReadCount > 0 Then Return "未讀訊息 " & Format(gMessageReadCount, "0") & " 筆  "
        Return ""
    End Function

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        sendMsg.Text = readMessage()
    End Sub

    Private Sub garvavanMenu_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps the same 25-pixel margin that setLoginForm sets, so the header label follows the
        ' flow panel's width.
        subSys.Width = mainFlow.Width - 25
    End Sub

    ''' <summary>
    ''' lStart indexes gMenuIdx, not gPgmList. The entries after that header go onto buttons 16 to
    ''' 46, so at most 31 are shown.
    ''' </summary>
    Private Sub displayMenu(ByVal lStart As Integer)
        Dim lx As Integer
        Dim lIdx As Integer
        Dim lCnt As Integer = 0

        Dim lPrvTot As Integer = menuTot
        Dim lType As Integer


        ' The panel is disabled during the rebuild so clicks cannot reach buttons whose curPgmid
        ' entry is being replaced.
        mainFlow.Enabled = False
        menuLvl = 1
        menuCnt(menuLvl) = 0

        With pForm
            lCnt = 15

            lIdx = .gMenuIdx(lStart)


            ' When the header is the last slot, nothing is listed, lCnt stays 15 and every
            ' previously shown item button is hidden below.
            If lIdx < .gTotCnt Then
                lType = .gPgmList(lIdx).type    '0:功能選項, 1:主系統之子系統
                menuPrvIdx(menuLvl) = lStart
                ' Example: common parm "A" and header parm "B" give "A B" at level 1.
                parmCom(menuLvl) = parmCom(menuLvl - 1) & " " & .gPgmList(lIdx).parm
                subSys.Text = .gPgmList(lIdx).pgmnm

                ' Example: header at 121 and gTotCnt 124 put slots 122 to 124 on buttons 16 to 18.
                For lx = lIdx + 1 To .gTotCnt
                    Select Case .gPgmList(lx).type
                        Case Is <= 20, 90
                            Exit For
                    End Select
                    If lCnt >= 46 Then Exit For
                    lCnt += 1
                    .curPgmid(lCnt) = .gPgmList(lx)
                    mainFlow.Controls("maincmd" & Format(lCnt, "0")).Text = .gPgmList(lx).pgmnm
                    mainFlow.Controls("maincmd" & Format(lCnt, "0")).Visible = True
                    mainFlow.Controls("maincmd" & Format(lCnt, "0")).Enabled = True
                    mainFlow.Controls("maincmd" & Format(lCnt, "0")).BackColor = Color.FromArgb(.gPgmList(lx).BColor)
                    mainFlow.Controls("maincmd" & Format(lCnt, "0")).ForeColor = Color.FromArgb(.gPgmList(lx).FColor)
                Next
            End If
        End With
        menuTot = lCnt
        ' Hides the buttons left over from a longer previous list. For example, 20 before and 17
        ' now hides 18 to 20. The loop stops at the first button already hidden.
        If menuTot < lPrvTot Then
            For lx = menuTot + 1 To lPrvTot
                If mainFlow.Controls("maincmd" & Format(lx, "0")).Visible Then
                    mainFlow.Controls("maincmd" & Format(lx, "0")).Visible = False
                    mainFlow.Controls("maincmd" & Format(lx, "0")).Enabled = False
                Else
                    Exit For
                End If
            Next
        End If


        mainFlow.Enabled = True
        Refresh()
    End Sub

    Private Sub cmdEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnd.Click
        Dim lx As Integer
        Dim lDr As DataRow
        Dim lsql As String
        Dim lExist As Integer = 0
        Dim lstr As String
        Dim lWhere As String = ""
        '
        Dim lParm As valsaNor.pgmParmCls

        ' Nothing is written unless an edit handler raised updMenuMk during this session.
        If updMenuMk > 0 Then
            '更新使用者桌面
            sendMsg.Text = "更新使用者環境中,請稍候"
            lsql = "select * from stl25 where userid='" & Replace(sUserid, "'", "''") & "' and funid='menu'"
            If tableOpen(1, 5, lsql, "stl25") Then
                lExist = 1
                lDr = tableGetSource(5).Rows(0)
                ' For an existing row, the key condition is taken before content1 is rewritten.
                ' Otherwise a new row is created from the same table source 5.
                lWhere = getKeyWhere(0, "stl25", lDr)
            Else
                lDr = tableGetSource(5).NewRow
            End If
            ' content1 is rebuilt completely, so any record not written below is lost from
            ' storage.
            memoWriteStart(1, lDr, "content1")
            '列出最愛項目
            With pForm

                ' Each favorite becomes one FAV record with the keys setLoginForm reads. Colors
                ' are written only when they differ from the original oBColor or oFColor values.
                For lx = gSlfStart + 1 To .gTotCnt
                    lParm = .gPgmList(lx)
                    lstr = setStrFormat("TYPE", Format(lParm.type, ""))
                    ' Mid skips the common parameter plus one separator. For example, gComParm
                    ' "ABC" and parm "ABC X=1" give Mid from position 5, which is "X=1".
                    lstr = lstr & setStrFormat("PGMID", lParm.pgmid & Mid(lParm.parm, Len(.gComParm) + 2))    '程式代號及參數 (parm 前為 gComParm)
                    lstr = lstr & setStrFormat("PGMNM", lParm.pgmnm)
                    lstr = lstr & setStrFormat("START", Format(lParm.start, ""))
                    lstr = lstr & setStrFormat("IDNO", lParm.idNo)
                    If lParm.oBColor <> lParm.BColor Then
                        lstr = lstr & setStrFormat("BCOL", Format(lParm.BColor, ""))
                    End If
                    If lParm.oFColor <> lParm.FColor Then
                        lstr = lstr & setStrFormat("FCOL", Format(lParm.FColor, ""))
                    End If
                    memoWrite(1, "FAV", lstr)
                    lParm = Nothing
                Next

                '變更原系統項目設定
                For lx = 1 To gOrgStart
                    ' A DEF record is produced only for an original item whose name or color
                    ' differs from its original. Unchanged items write nothing.
                    lstr = ""
                    lParm = .gPgmList(lx)
                    If lParm.oPgmNm <> lParm.pgmnm Then
                        lstr = lstr & setStrFormat("PGMNM", lParm.pgmnm)
                    End If
                    If lParm.oBColor <> lParm.BColor Then
                        lstr = lstr & setStrFormat("BCOL", Format(lParm.BColor, ""))
                    End If
                    If lParm.oFColor <> lParm.FColor Then
                        lstr = lstr & setStrFormat("FCOL", Format(lParm.FColor, ""))
                    End If
                    If Len(lstr) > 0 Then
                        ' IDNO must come first because the DEF reader drops keys that arrive
                        ' before it.
                        lstr = setStrFormat("IDNO", lParm.idNo) & lstr
                        memoWrite(1, "DEF", lstr)
                    End If
                    lParm = Nothing
                Next

            End With

            ' The empty mark ends the record list for the reader loop in setLoginForm.
            memoWrite(1, "", "")
            '
            lDr("userid") = sUserid
            lDr("funid") = "menu"
            lDr("trsdate") = sDate
            lDr("trstime") = Format(Now, "HHmmss")

            ' lExist records whether the select found a row, so the save is an insert or an update
            ' on the key found earlier.
            If lExist = 0 Then
                tableInsert(5, lDr)
            Else
                tableUpdate(5, lDr, lWhere)
            End If
            sendMsg.Text = "更新使用者環境完成"
        End If

        '回(登入)主程式
        Hide()
        ' Control returns to the login form with its error text cleared. The session values below
        ' are reset so the next user starts fresh.
        pForm.errMsg.Text = ""
        pForm.Show()
        '
        sUserMail = ""
        ' 訊息中心屬登出者: 下一位登入者重新開啟及讀取未讀筆數
        clearMessage()
        ' Resetting the read date makes the next login re-read message counts.
        gMessageReadDate = 0
        sUserid = ""
    End Sub

    Private Sub username_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles username.DoubleClick
        Dim lstr As String
        ' Lets a program id with parameters be typed directly, bypassing the menu, and runs it
        ' through the same download and launch path as type 80.
        lstr = InputBox("請輸入程式代號及相關參數")
        '如目錄 80 類別: 程式由程式庫 (stv01) 下載至工作目錄後執行, 未輸入則不執行
        If Len(Trim(lstr)) > 0 Then apShell(0, downLoadFile(pForm.curDb.subfile, lstr))
    End Sub

    Private Sub sendMsg_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sendMsg.DoubleClick
        showMessage()
    End Sub

    Private Sub sendMsg_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles sendMsg.MouseEnter
        If Len(sendMsg.Text) > 0 Then
            ' sRtnMark separates the current status text from the hint line.
            ToolTip1.SetToolTip(sendMsg, sendMsg.Text & sRtnMark & "<< DB-Click 可開啟系統郵件及訊息作業功能, 以查詢更多系統資訊>>")
        Else
            ToolTip1.SetToolTip(sendMsg, "DB-Click 可開啟系統郵件及訊息作業功能, 以查詢更多系統資訊")
        End If
    End Sub

    Private Sub mainCmd1_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
        mainCmd1.MouseClick, mainCmd2.MouseClick, mainCmd3.MouseClick, mainCmd4.MouseClick, mainCmd5.MouseClick, mainCmd6.MouseClick, mainCmd7.MouseClick, mainCmd8.MouseClick, _
    mainCmd9.MouseClick, mainCmd10.MouseClick, mainCmd11.MouseClick, mainCmd12.MouseClick, mainCmd13.MouseClick, mainCmd14.MouseClick, mainCmd15.MouseClick, mainCmd16.MouseClick, mainCmd17.MouseClick, mainCmd18.MouseClick, mainCmd19.MouseClick, _
    mainCmd38.MouseClick, mainCmd39.MouseClick, mainCmd40.MouseClick, mainCmd41.MouseClick, mainCmd42.MouseClick, mainCmd43.MouseClick, _
    mainCmd20.MouseClick, mainCmd21.MouseClick, mainCmd22.MouseClick, mainCmd23.MouseClick, mainCmd24.MouseClick, mainCmd25.MouseClick, mainCmd26.MouseClick, mainCmd27.MouseClick, mainCmd28.MouseClick, mainCmd29.MouseClick, mainCmd30.MouseClick, mainCmd31.MouseClick, mainCmd32.MouseClick, mainCmd33.MouseClick, mainCmd34.MouseClick, mainCmd35.MouseClick, mainCmd36.MouseClick, mainCmd37.MouseClick, _
    mainCmd44.MouseClick, mainCmd45.MouseClick, mainCmd46.MouseClick

        Dim lIdx As Integer
        Dim lCurPgmid As String = ""
        '
        Dim lPgmParm As valsaNor.pgmParmCls

        ' Mid from position 8 skips the seven letters of "mainCmd", so mainCmd17 gives index 17,
        ' which is used to look up curPgmid.
        If Not sender.enabled Then Return
        gCurIdx = Val(Mid(sender.Name, 8))

        ' The button is disabled and the wait cursor is shown during the launch, so repeated
        ' clicks do not start it twice.
        sender.enabled = False
        UseWaitCursor = True
        lPgmParm = pForm.curPgmid(gCurIdx)
        lIdx = lPgmParm.type
        ' The type chooses the action: 0 does nothing; 80 to 84 download first, with 80 to 82
        ' passing parm and 83 or 84 passing none; 85 runs pgmid directly; 70 opens a submenu; any
        ' other type runs pgmid with parm.
        Select Case lIdx
            Case 0
            Case 80 To 84
                sendMsg.Text = lPgmParm.pgmnm & "版本檢核中, 請稍後!!!"
                lCurPgmid = downLoadFile(pForm.curDb.subfile, lPgmParm.pgmid)
                sendMsg.Text = lPgmParm.pgmnm & "程式啟動中, 請稍後!!!"
                Select Case lIdx
                    Case 80 To 82
                        apShell(0, lCurPgmid & " " & lPgmParm.parm)
                    Case 83, 84  '83:訊息模組, 84:maillist
                        apShell(lCurPgmid)
                End Select
                sendMsg.Text = lPgmParm.pgmnm & " 已啟動"
            Case 85
                apShell(lPgmParm.pgmid)

            Case 70
                ' gCurMenu 1 or less means the favorites list is open, so remove, rename and move
                ' are offered. In any other menu, only add to favorites is offered.
                gCurMenu = gCurIdx
                Call displayMenu(lPgmParm.start)
                Select Case gCurMenu
                    Case Is <= 1
                        insFavor.Enabled = False
                        insFavor.Visible = False
                        delFavor.Enabled = True
                        delFavor.Visible = True
                        chgPgmNm.Enabled = True
                        chgPgmNm.Visible = True
                        goPrv.Enabled = True
                        goPrv.Visible = True
                        goNext.Enabled = True
                        goNext.Visible = True
                    Case Else
                        insFavor.Enabled = True
                        insFavor.Visible = True
                        delFavor.Enabled = False
                        delFavor.Visible = False
                        chgPgmNm.Enabled = False
                        chgPgmNm.Visible = False
                        goPrv.Enabled = False
                        goPrv.Visible = False
                        goNext.Enabled = False
                        goNext.Visible = False
                End Select
            Case Else
                ' On this branch the program id and its parameters go to the launcher.
                apShell(0, lPgmParm.pgmid & " " & lPgmParm.parm)
        End Select

        sender.enabled = True
        lPgmParm = Nothing
        ' A short pause comes before the button is re-enabled and focused.
        setSleep(1)
        sender.enabled = True
        sender.focus()
        UseWaitCursor = False
        sendMsg.Text = ""
    End Sub


    Private Sub mainCmd01_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        mainCmd1.MouseHover, mainCmd2.MouseHover, mainCmd3.MouseHover, mainCmd4.MouseHover, mainCmd5.MouseHover, mainCmd6.MouseHover, mainCmd7.MouseHover, mainCmd8.MouseHover, _
    mainCmd9.MouseHover, mainCmd10.MouseHover, mainCmd11.MouseHover, mainCmd12.MouseHover, mainCmd13.MouseHover, mainCmd14.MouseHover, mainCmd15.MouseHover, mainCmd16.MouseHover, mainCmd17.MouseHover, mainCmd18.MouseHover, mainCmd19.MouseHover, _
    mainCmd38.MouseHover, mainCmd39.MouseHover, mainCmd40.MouseHover, mainCmd41.MouseHover, mainCmd42.MouseHover, mainCmd43.MouseHover, _
    mainCmd20.MouseHover, mainCmd21.MouseHover, mainCmd22.MouseHover, mainCmd23.MouseHover, mainCmd24.MouseHover, mainCmd25.MouseHover, mainCmd26.MouseHover, mainCmd27.MouseHover, mainCmd28.MouseHover, mainCmd29.MouseHover, mainCmd30.MouseHover, mainCmd31.MouseHover, mainCmd32.MouseHover, mainCmd33.MouseHover, mainCmd34.MouseHover, mainCmd35.MouseHover, mainCmd36.MouseHover, mainCmd37.MouseHover, _
    mainCmd44.MouseHover, mainCmd45.MouseHover, mainCmd46.MouseHover

        Dim lPgmParm As valsaNor.pgmParmCls

        ' Hovering also sets gCurIdx, so the add, remove, rename, color and move commands act on
        ' the button last hovered or clicked.
        gCurIdx = Val(Mid(sender.Name, 8))
        ' The program id and parm are shown only while gotacMark, copied from the login form, is
        ' positive.
        If gotacMark > 0 Then
            lPgmParm = pForm.curPgmid(gCurIdx)
            errMsg.Text = lPgmParm.pgmid & " " & lPgmParm.parm
            lPgmParm = Nothing
        End If
    End Sub

    Private Sub insFacor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles insFavor.Click
        Dim lx As Integer
        Dim lPgmid As valsaNor.pgmParmCls

        ' Button 1 is excluded. The scan from gSlfStart to gTotCnt skips adding an item whose idNo
        ' is already a favorite.
        If gCurIdx > 1 Then
            With pForm
                For lx = gSlfStart To .gTotCnt
                    If .gPgmList(lx).idNo = .curPgmid(gCurIdx).idNo Then
                        Exit Sub
                    End If
                Next

                lPgmid = .curPgmid(gCurIdx)
                ' The parameter is stripped of the common prefix in the same way cmdEnd_Click
                ' does, so addPgmItem receives the same form that the FAV reader passes it.
                pForm.addPgmItem(lPgmid.type, lPgmid.pgmid & Mid(lPgmid.parm, Len(.gComParm) + 2), lPgmid.pgmnm, lPgmid.start, lPgmid.idNo, lPgmid.BColor, lPgmid.FColor)
                lPgmid = Nothing
                updMenuMk += 1
                sendMsg.Text = .curPgmid(gCurIdx).pgmnm & " 已加入我的最愛"
            End With

        End If
    End Sub

    Private Sub delFavor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles delFavor.Click
        Dim lx As Integer
        Dim ly As Integer

        ' Only buttons 16 and up hold menu items. The matching favorite is removed by copying each
        ' later slot's fields one place down and reducing gTotCnt by one; the favorites list is
        ' then redrawn.
        If gCurIdx > 15 Then
            With pForm
                For lx = gSlfStart To .gTotCnt
                    If .gPgmList(lx).idNo = .curPgmid(gCurIdx).idNo Then
                        For ly = lx + 1 To .gTotCnt
                            .gPgmList(ly - 1).type = .gPgmList(ly).type
                            .gPgmList(ly - 1).pgmid = .gPgmList(ly).pgmid
                            .gPgmList(ly - 1).parm = .gPgmList(ly).parm
                            .gPgmList(ly - 1).start = .gPgmList(ly).start
                            .gPgmList(ly - 1).pgmnm = .gPgmList(ly).pgmnm
                            .gPgmList(ly - 1).idNo = .gPgmList(ly).idNo
                            .gPgmList(ly - 1).BColor = .gPgmList(ly).BColor
                            .gPgmList(ly - 1).FColor = .gPgmList(ly).FColor
                            .gPgmList(ly - 1).oBColor = .gPgmList(ly).oBColor
                            .gPgmList(ly - 1).oFColor = .gPgmList(ly).oFColor
                            .gPgmList(ly - 1).oPgmNm = .gPgmList(ly).oPgmNm
                        Next
                        .gTotCnt -= 1
                        displayMenu(0)
                        Exit For
                    End If
                Next
                updMenuMk += 1
                sendMsg.Text = "已移除我的最愛"
            End With
        End If
    End Sub

    Private Sub chgBColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chgBColor.Click
        With pForm
            ' The dialog opens on the current color. The result is stored on the button's entry
            ' and in gPgmList at that entry's idx, and is painted at once.
            ColorDialog1.Color = Color.FromArgb(.curPgmid(gCurIdx).BColor)
            ColorDialog1.ShowDialog()
            .curPgmid(gCurIdx).BColor = ColorDialog1.Color.ToArgb
            .gPgmList(.curPgmid(gCurIdx).idx).BColor = ColorDialog1.Color.ToArgb
            mainFlow.Controls("maincmd" & Format(gCurIdx, "0")).BackColor = ColorDialog1.Color
            updMenuMk += 1
        End With
    End Sub


    Private Sub chgFColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chgFColor.Click
        With pForm
            ' Same flow as the background color, applied to the text color.
            ColorDialog1.Color = Color.FromArgb(.curPgmid(gCurIdx).FColor)
            ColorDialog1.ShowDialog()
            .curPgmid(gCurIdx).FColor = ColorDialog1.Color.ToArgb
            .gPgmList(.curPgmid(gCurIdx).idx).FColor = ColorDialog1.Color.ToArgb
            mainFlow.Controls("maincmd" & Format(gCurIdx, "0")).ForeColor = ColorDialog1.Color
            updMenuMk += 1
        End With
    End Sub

    Private Sub chgPgmNm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chgPgmNm.Click
        Dim lstr As String
        If gCurIdx > 15 Then
            With pForm
                lstr = .curPgmid(gCurIdx).pgmnm
                ' An empty result, which an InputBox also returns on cancel, leaves the name
                ' unchanged.
                lstr = InputBox("請輸入自訂功能名稱", lstr, lstr)
                If Len(lstr) > 0 Then
                    .curPgmid(gCurIdx).pgmnm = lstr
                    mainFlow.Controls("maincmd" & Format(gCurIdx, "0")).Text = lstr
                    updMenuMk += 1
                End If
            End With
        End If
    End Sub

    Private Sub restoreCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles restoreCmd.Click
        Dim lx As Integer
        Dim ln As Integer = 1

        With pForm
            ' Every slot, original and favorite, gets its original name and colors back.
            ' cmdEnd_Click then writes no DEF records and no FAV color keys for these items.
            For lx = 1 To .gTotCnt
                .gPgmList(lx).pgmnm = .gPgmList(lx).oPgmNm
                .gPgmList(lx).FColor = .gPgmList(lx).oFColor
                .gPgmList(lx).BColor = .gPgmList(lx).oBColor
            Next

            ' The buttons are repainted over the same range as setLoginForm's first layout,
            ' starting at button 2.
            For lx = 2 To .gTotCnt
                Select Case .gPgmList(lx).type
                    Case Is <= 20, 90
                        Exit For
                End Select

                ln += 1

                mainFlow.Controls("maincmd" & Format(ln, "0")).Text = .gPgmList(lx).pgmnm
                mainFlow.Controls("maincmd" & Format(ln, "0")).BackColor = Color.FromArgb(.gPgmList(lx).BColor)
                mainFlow.Controls("maincmd" & Format(ln, "0")).ForeColor = Color.FromArgb(.gPgmList(lx).FColor)
                .curPgmid(ln) = .gPgmList(lx)
            Next
        End With
        updMenuMk += 1
    End Sub

    Private Sub goNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles goNext.Click
        ' Moves only among item buttons 16 and up; moveNext also refuses to move past menuTot.
        If gCurIdx > 15 Then moveNext(gCurIdx, 1)
    End Sub

    Private Sub goPrv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles goPrv.Click
        If gCurIdx > 15 Then moveNext(gCurIdx, -1)
    End Sub

    Public Sub moveNext(ByVal lIdx As Integer, ByVal lStep As Integer)
        Dim nIdx As Integer
        Dim tempPgmid As New valsaNor.pgmParmCls
        Dim ltempIdx As Integer

        nIdx = lIdx + lStep
        ' Example: index 16 with step -1 gives 15, so nothing moves; index menuTot with step +1
        ' also stops.
        If nIdx > menuTot Or nIdx <= 15 Then Return
        With pForm
            ' The two button entries are swapped, then their idx values are swapped back, so each
            ' list slot keeps its number but now holds the other item. Writing both into gPgmList
            ' makes the saved FAV order follow the new order.
            tempPgmid = .curPgmid(lIdx)
            .curPgmid(lIdx) = .curPgmid(nIdx)
            .curPgmid(nIdx) = tempPgmid
            ltempIdx = .curPgmid(lIdx).idx
            .curPgmid(lIdx).idx = .curPgmid(nIdx).idx
            .curPgmid(nIdx).idx = ltempIdx
            '
            .gPgmList(.curPgmid(lIdx).idx) = .curPgmid(lIdx)
            .gPgmList(.curPgmid(nIdx).idx) = .curPgmid(nIdx)
            mainFlow.Controls("maincmd" & Format(lIdx, "0")).Text = .curPgmid(lIdx).pgmnm
            mainFlow.Controls("maincmd" & Format(lIdx, "0")).BackColor = Color.FromArgb(.curPgmid(lIdx).BColor)
            mainFlow.Controls("maincmd" & Format(lIdx, "0")).ForeColor = Color.FromArgb(.curPgmid(lIdx).FColor)
            mainFlow.Controls("maincmd" & Format(nIdx, "0")).Text = .curPgmid(nIdx).pgmnm
            mainFlow.Controls("maincmd" & Format(nIdx, "0")).BackColor = Color.FromArgb(.curPgmid(nIdx).BColor)
            mainFlow.Controls("maincmd" & Format(nIdx, "0")).ForeColor = Color.FromArgb(.curPgmid(nIdx).FColor)
        End With
    End Sub

    Private Sub helpMsg1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles helpMsg1.Click
        ' Opens the same message function as double-clicking the status text.
        showMessage()
    End Sub

End Class
