Option Compare Text

''' <summary>
''' Form for reading and writing internal messages. Each message is a row in stn11, and its
''' attachments are rows in stn12 that share its senddt, sendtime and sendseq. The tree picks a
''' mailbox type, the grid lists the matching rows, and the fields below show the selected row,
''' which the buttons save, send, publish, reply to or delete.
''' </summary>
Public Class garvavanMessage
    ''' <summary>
    ''' Row shown in the editor. It is either a row loaded through table slot 2 by fileToForm or a
    ''' blank row from newForm, and formToFile writes the field values back into it.
    ''' </summary>
    Dim curData As DataRow          '資料列
    ''' <summary>
    ''' Scratch row, created fresh from table slot 6 for each stn12 attachment inserted by
    ''' formToFile.
    ''' </summary>
    Dim curData2 As DataRow         '附件資料
    ''' <summary>
    ''' SQL where-fragment that identifies the current message. It comes from the grid's key cell or
    ''' is built from senddt, sendtime and sendseq for a new row, and it is pasted into the select,
    ''' update and delete statements.
    ''' </summary>
    Dim curKey As String            '查詢條件
    Dim curVal() As String          '輸入值
    ''' <summary>
    ''' Mailbox type taken from the tree node. 10–19 lists sendkind 1 rows addressed to the user,
    ''' 20–29 lists sendkind 1 rows to or from the user, 80–89 lists sendkind 8 rows, and anything
    ''' else lists the user's sendkind 9 rows. cmdAdd sets it to 90.
    ''' </summary>
    Dim curType As Integer          '子程式類別
    Dim curExist As Integer         '資料是否存在:0.不存在,1.存在
    Dim selMail As sdMailList
    ''' <summary>
    ''' Set to 1 when the publish button is shown; changeStatus then lets this user edit and delete
    ''' sendkind 8 rows.
    ''' </summary>
    Dim secMk As Integer = 0
    Dim intFlag As Integer = 0
    ''' <summary>
    ''' Attachment count. subFile and subText are used from index 1 to subMax, and index 0 is left
    ''' empty.
    ''' </summary>
    Public subMax As Integer        '附加檔案數
    Public subList As String        '附加檔案清單
    ''' <summary>
    ''' Base64 content of each attachment, indexed in the same way as subFile.
    ''' </summary>
    Public subText() As String      '附件內容
    ''' <summary>
    ''' Local file path of each attachment. These files are written by fileToForm or chosen through
    ''' attachForm.
    ''' </summary>
    Public subFile() As String      '附件檔案    
    Public attachForm As sdAttach
    ''' <summary>
    ''' Decides whether Exit ends the program (0) or only hides the form (1, set by setFocus).
    ''' </summary>
    Public CallMark As Integer = 0 '0:Menu執行, 1: not Menu執行
    ''' <summary>
    ''' SQL " in (...) " list of the user's id and mail addresses, built at load and appended after
    ''' a column name in readMailBox.
    ''' </summary>
    Public gMailWhere As String = ""
    Public Overridable Sub garvavanMessage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MyBase.stdform_Load(sender, e)
        statusMsg.AutoSize = True
        userMsg.Visible = False
        userMsg.Enabled = False
        setMessage(0)
        attachForm = New sdAttach
        selMail = New sdMailList
        mailGrid.setHeadAttr(1)
        cmdIsu.Enabled = False
        cmdIsu.Visible = False
        ' Or evaluates both operands, so getCmdAssignInt is called even when sSysMark is 9.
        If sSysMark = 9 Or getCmdAssignInt("ISUMK") > 0 Then
            cmdIsu.Visible = True
            secMk = 1
        End If
        username.Text = sUserName

        gMailWhere = ""
        ' Each non-empty identity adds a leading comma and a quoted value; for example, id u1 and
        ' mail a@b give ",'u1','a@b'", and Mid(...,2) drops the first comma.
        If Len(sUserid) > 0 Then gMailWhere += ",'" & sUserid & "'"
        If Len(sUserMail) > 0 Then gMailWhere += ",'" & sUserMail & "'"
        If Len(sOrgMail) > 0 Then gMailWhere += ",'" & sOrgMail & "'"
        If Len(gMailWhere) > 0 Then
            gMailWhere = " in (" & Mid(gMailWhere, 2) & ") "
        Else
            ' With no identities, a one-item literal list is used instead, so the generated IN
            ' clause still parses.
            gMailWhere = " in ('qzqzxqzq999') "
        End If


    End Sub

    '結束
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        ' When opened from the menu this ends the program. Otherwise the timer is stopped so the
        ' hidden form stops polling readMailBox, and the form is hidden so setFocus can show it
        ' again.
        If CallMark = 0 Then
            setMessage(1, "應用程式結束中, 請稍候")
            Call sysPgmEnd()
        Else
            frmTimer.Enabled = False
            Me.Hide()
        End If
    End Sub
    '選取郵件類別
    Private Sub mailTree_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles mailTree.AfterSelect
        Dim lType As Integer
        ' Characters from the fifth onward are read as the type number; for example, a node named
        ' "node12" yields 12, and a non-numeric tail yields 0.
        lType = Val(Mid(e.Node.Name, 5))
        statusMsg.Text = e.Node.Text
        ' Turning on the timer starts periodic refreshes of the selected mailbox.
        frmTimer.Enabled = True
        Call readMailBox(lType)
    End Sub
    '點選郵件
    Private Sub mailGrid_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles mailGrid.CellClick
        ' A header click gives RowIndex -1, which fileToForm rejects without changing the form.
        Call fileToForm(e.RowIndex)
    End Sub
    '收件帳號
    Private Sub recnm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles recnm.Click
        ' The recipient picker opens only while subject is enabled, and its return value replaces
        ' the recipient text.
        If subject.Enabled = True Then
            recnm.Text = selMail.selectMail(recnm.Text)
        End If
    End Sub
    '暫存
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' Kind 0 saves the row as it is and skips the input checks.
        Call formToFile(0)
    End Sub
    '傳送
    Private Sub CmdExe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdExe.Click
        ' Kind 1 sends the message to the listed recipients, or, in mailbox types below 30, stores
        ' the reply on the current row.
        Call formToFile(1)
    End Sub
    Private Sub cmdIsu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIsu.Click
        Dim butMK As MsgBoxResult
        butMK = MsgBox("是否確定公布該則訊息?", vbYesNo)
        If butMK <> vbYes Then Exit Sub
        ' Kind 8 stores the message with sendkind 8, which readMailBox lists under types 80–89.
        Call formToFile(8)
        Exit Sub
    End Sub
    '刪除
    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        Call deleteData()
    End Sub
    '新增郵件
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Call newForm()
        statusMsg.Text = "新增郵件"
        CmdExe.Text = "傳送"
        CmdExe.Enabled = True
        cmdSave.Enabled = True
        ' Type 90 falls into the Case Else branches of readMailBox and changeStatus, so the row is
        ' treated as the user's own editable message.
        curType = 90
        Call changeStatus(1)
    End Sub
    ''' <summary>
    ''' Used when another form opens this one; CallMark 1 makes Exit hide the form instead of ending
    ''' the program.
    ''' </summary>
    Public Sub setFocus()
        CallMark = 1
        Me.Show()
        Me.Focus()
    End Sub
    ''' <summary>
    ''' Rebuilds the grid for mailbox type lType. It turns the date range and keyword into a stn11
    ''' query, fills one grid row per record, shows the first row, and records the read time in the
    ''' log table.
    ''' </summary>
    Public Sub readMailBox(ByVal lType As Integer)
        Dim dataSql As String
        Dim recTable As DataTable, recData As DataRow
        Dim curDate As Long
        Dim j As Integer = 0
        Dim maxData As Integer = 0, dataCnt As Integer = 0
        Dim dateCode As Integer

        dateCode = Val(dateRange.Text)
        curType = lType
        keyWord.Tag = keyWord.Text
        setMessage(8, "資料讀取中, 請稍候")
        ProgressStart(5)

        ' The dateRange choice becomes a day offset: 1 or less gives 0, 2 gives -7, 3 gives -31, 4
        ' gives -92 and 5 gives -366. Any other value gives +1, which turns the date filter off,
        ' since the filter is added only when j is 0 or less.
        Select Case dateCode
            Case Is <= 1
                j = 0
            Case 2
                j = -7
            Case 3
                j = -31
            Case 4
                j = -92
            Case 5
                j = -366
            Case Else
                j = 1
        End Select

        ' For example, choice 3 gives j = -31, and getDateAdd moves sDate by that offset to give
        ' the earliest senddt shown.
        curDate = comDate.getDateAdd(sDate, j)
        curType = lType
        Call changeStatus(2)

        dataSql = "select * from stn11 where "

        ' Button states for the listing: types 0–29 allow no save or send, and all other types
        ' allow save and send.
        Select Case curType
            Case 0 To 29
                cmdDel.Enabled = False
                cmdSave.Enabled = False
                CmdExe.Enabled = False
            Case Else
                cmdDel.Enabled = False
                cmdSave.Enabled = True
                CmdExe.Enabled = True
        End Select
        cmdBatch.Enabled = False
        ' Each type range picks the sendkind and matches the user's identities through gMailWhere;
        ' types 80–89 show every sendkind 8 row with no user filter.
        Select Case curType
            Case 10 To 19
                dataSql &= "sendkind=1 and  recmail " & gMailWhere
            Case 20 To 29
                dataSql &= "sendkind=1 and (recmail " & gMailWhere & " or sendid " & gMailWhere & " ) "
            Case 80 To 89
                dataSql &= "sendkind=8 "
            Case Else
                dataSql &= "sendkind=9 and (sendmail " & gMailWhere & " or sendid " & gMailWhere & " ) "
        End Select

        ' Only types up to 89 get the date filter and the replied filters. Types 10, 11, 20 and 21
        ' show unreplied rows (retdt=0), and types 12 and 22 show replied ones.
        If curType <= 89 Then
            If j <= 0 Then
                dataSql = dataSql & " and senddt >=" & Format(curDate, "0")
            End If
            Select Case curType
                Case 10, 11, 20, 21
                    dataSql &= " and retdt=0 "
                Case 12, 22
                    dataSql &= " and retdt>0 "
            End Select
            Select Case curType
                Case 11
                    ' Batch reply is offered only in mailbox type 11.
                    cmdBatch.Enabled = True
            End Select
        End If

        ' The keyword is compared through parameter @p0, which is passed wrapped in % so it
        ' matches anywhere in subject, message text or sender name. keyWord.Tag keeps the text
        ' searched, so keyWord_LostFocus can tell when it has changed.
        If Len(keyWord.Tag) > 0 Then dataSql &= " and (subject like @p0 or msgtext like @p0 or sendnm like @p0) "
        dataSql &= " order by senddt desc, sendtime desc, sendseq desc "
        maxData = 0

        Call gridClear(mailGrid)

        recTable = tableOpenParm(1, dataSql, "%" & keyWord.Tag & "%")
        If recTable.Rows.Count <> 0 Then
            mailGrid.readBegin()
            maxData = recTable.Rows.Count
            mailGrid.RowCount = maxData
            dataCnt = 0
            For Each recData In recTable.Rows
                ' If the grid's row count no longer matches the result, for example because a
                ' nested refresh cleared it, the loop stops without readEnd, without loading a row
                ' and without writing the read log.
                If recTable.Rows.Count <> mailGrid.RowCount Then
                    Exit Sub
                End If
                With mailGrid.Rows(dataCnt)
                    .Height = 28
                    ' Date and time are joined by sRtnMark and formatted by setDateFormat and
                    ' setTimeFormat.
                    .Cells("vsenddttime").Value = setDateFormat(recData("senddt")) & sRtnMark & setTimeFormat(recData("sendtime"))
                    .Cells("vsendnm").Value = Trim(recData("sendnm"))
                    If Len(Trim(recData("sendmail"))) > 0 Then
                        .Cells("vsendnm").Value &= sRtnMark & "(" & Trim(recData("sendmail")) & ")"
                    End If
                    ' Received and sent lists (types up to 29) also show the recipient's mail
                    ' address in parentheses.
                    If curType <= 29 Then
                        .Cells("vrecnm").Value = Trim(recData("recnm")) & sRtnMark & "(" & Trim(recData("recmail")) & ")"
                    Else
                        .Cells("vrecnm").Value = Trim(recData("recnm"))
                    End If
                    .Cells("vsubject").Value = Trim(recData("subject"))
                    If recData("retdt") > 0 Then
                        .Cells("vretdttime").Value = setDateFormat(recData("retdt")) & " " & setTimeFormat(recData("rettime"))
                    End If
                    .Cells("vattachcnt").Value = setFormat(recData("attachcnt"), "0")
                    .Cells("vrettext").Value = Trim(recData("rettext"))
                    If recData("sendmark") > 0 Then
                        .Cells("vsendmk").Value = "已傳送"
                    End If
                    ' The hidden key cell keeps the row's where-fragment from getKeyWhere;
                    ' fileToForm and cmdBatch_Click use it to address this row.
                    .Cells("key").Value = getKeyWhere(0, "stn11", recData)
                End With
                dataCnt += 1
                setProgressGrid(dataCnt, maxData)
            Next
            mailGrid.readEnd()
            ' The first row is shown when any were found; an empty result resets the editor
            ' through newForm.
            Call fileToform(0)
        Else
            Call newForm()
        End If

        intFlag = 0

        Dim ServerDateTime As Integer
        ' The read moment is kept in common, the read count is reset, a msglog row for sorgUserid
        ' is created in sLogFile if none exists, and updateLog then stamps it with that date and
        ' time.
        ServerDateTime = getServerDateTime()
        common.gMessageReadDate = common.sDate
        common.gMessageReadTime = ServerDateTime
        common.gMessageReadCount = 0
        If tableOpenParm(1, "select userid from " & sLogFile & " where userid=@p0 and pgmid='msglog'", sorgUserid & "").Rows.Count = 0 Then executeParm(1, "insert into " & sLogFile & " (userid,pgmid,indates,intimes,outtimes) values (@p0,'msglog',0,0,0)", sorgUserid & "")
        common.updateLog(2, "msglog", common.gMessageReadDate, common.gMessageReadTime, common.gMessageReadTime)

        setMessage(3)
    End Sub
    ''' <summary>
    ''' Loads grid row lRowIdx into the editor together with its attachments. It returns -1 on
    ''' success and 0 when the index is negative, the key is blank or the row is gone.
    ''' </summary>
    Private Function fileToForm(ByVal lRowIdx As Integer) As Integer
        Dim selTable As String, recData As DataRow
        Dim recTable As DataTable
        Dim filName As String

        If lRowIdx < 0 Then
            fileToForm = 0
            Exit Function
        End If

        Call initForm(1)
        Call changeStatus(0)

        curExist = 1
        curKey = mailGrid.Rows(lRowIdx).Cells("key").Value

        If Len(Trim(curKey)) = 0 Then
            setMessage(9, "該筆資料不可處理, 請重新點選!")
            fileToForm = 0
            Exit Function
        End If

        selTable = "select *  From  stn11 where " & curKey

        ' Table slot 2 now holds the message row; formToFile and deleteData later insert, update
        ' or delete through this same slot.
        Call tableOpen(1, 2, selTable, "stn11")
        If tableGetSource(2).Rows.Count = 0 Then
            setMessage(9, "資料不存在, 請重新查詢! (" & curKey & ")")
            fileToForm = 0
            Exit Function
        End If

        setMessage(1, "資料讀取中, 請稍候")

        curData = tableGetSource(2).Rows(0)

        senddt.Text = setDateFormat(curData("senddt"))
        sendtime.Text = setTimeFormat(curData("sendtime"))
        sendid.Text = Trim(curData("sendid"))
        If curData("retdt") > 0 Then
            retdt.Text = setDateFormat(curData("retdt"))
            rettime.Text = setTimeFormat(curData("rettime"))
            retid.Text = Trim(curData("retid"))
        Else
            retdt.Text = ""
            rettime.Text = ""
            retid.Text = ""
        End If
        sendnm.Text = Trim(curData("sendnm"))
        recnm.Text = Trim(curData("recnm"))
        If curType <= 29 Then
            recnm.Text &= "(" & Trim(curData("recmail")) & ")"
        End If
        subject.Text = Trim(curData("subject"))
        msgText.Text = Trim(curData("msgtext"))
        rettext.Text = Trim(curData("rettext"))
        ' Clearing Modified lets frmTimer1_Tick refresh again, since it skips refreshes while any
        ' of these fields is modified.
        subject.Modified = False : msgText.Modified = False : rettext.Modified = False

        curExist = 1

        selTable = "select *  From  stn12 where " & curKey & " order by attachseq"
        attachFile.Text = ""
        Call tableOpen(1, 5, selTable, "stn12")
        recTable = tableGetSource(5)
        subMax = recTable.Rows.Count
        subList = ""
        ' Arrays get subMax+1 slots because the loop fills indices 1 to subMax; subMax is then
        ' reset and counted up again.
        ReDim subFile(subMax)
        ReDim subText(subMax)
        subMax = 0
        For Each recData In recTable.Rows
            subMax += 1
            ' Only the stored file name is kept; the base64 content is written to that name in the
            ' work path, and subFile records where it went.
            filName = System.IO.Path.GetFileName(Trim(recData("filname")))
            ' Names are joined with a leading "、", and the first separator is dropped at the end.
            subList &= "、" & filName
            filName = getWorkPath() & filName
            subText(subMax) = recData("content")
            Call base64ToFile(1, subText(subMax), filName)
            subFile(subMax) = filName
        Next
        If subMax > 0 Then
            attachFile.Text = Mid(subList, 2)
        End If

        setMessage(3)

        Return -1
    End Function
    '資料檢查
    Private Function formToFile(ByVal lKind As Integer) As Integer
        Dim j As Integer
        Dim recMail(100) As String
        Dim recName(100) As String
        Dim seqNO(100) As Integer
        Dim maxRecData As Integer = 0
        Dim upData As String
        Dim recText As String
        Dim recMailList As String, recNmList As String
        Dim destPv As Integer, destNext As Integer
        Dim ServerDateTime As Long
        Dim curDate As Long
        Dim msgFile As String

        ' checktData returns -1 or 0, so Not gives False or True as expected.
        If Not checktData(lKind) Then
            Return 0
        End If


        recMailList = "" : recNmList = ""
        ServerDateTime = getServerDateTime()
        curDate = sDate

        setMessage(1, "資料儲存中, 請稍候")

        ' Direct path: saving, publishing, or any action in types below 30, which records a reply
        ' on the received row.
        If lKind = 0 Or lKind = 8 Or curType < 30 Then
            curData("recnm") = Trim(recnm.Text)
            curData("subject") = Trim(subject.Text)
            curData("msgtext") = Trim(msgText.Text)
            curData("rettext") = Trim(rettext.Text)
            curData("attachcnt") = subMax
            If curType < 30 Then
                curData("retdt") = sDate
                curData("rettime") = ServerDateTime
                curData("retid") = sUserid
            End If
            ' A new row gets sendkind 8 when published or 9 when saved, plus a key made from
            ' today's date, the server time and a random sequence.
            If curExist = 0 Then
                If lKind = 8 Then
                    curData("sendkind") = 8
                Else
                    curData("sendkind") = 9
                End If
                curData("sendid") = sUserid
                curData("sendmail") = sUserMail
                curData("sendnm") = sUserName
                senddt.Text = setDateFormat(sDate)
                sendtime.Text = setTimeFormat(ServerDateTime)
                seqNO(0) = getRandomInt()
                curData("senddt") = sDate
                curData("sendtime") = ServerDateTime
                curData("sendseq") = seqNO(0)
                ' The key has the form "senddt=D and sendtime=T and sendseq=S" and is reused later
                ' for the stn12 rows.
                curKey = "  senddt=" & Format(curData("senddt"), "0")
                curKey &= " and sendtime=" & Format(curData("sendtime"), "0")
                curKey &= " and sendseq=" & Format(curData("sendseq"), "0")

                If Not tableInsert(2, curData) Then
                    formToFile = 0
                    Exit Function
                End If
                curExist = 1
            Else
                ' For an existing row, its own key values are copied so that the stn12 rows below
                ' are written under the same key.
                curDate = curData("senddt")
                ServerDateTime = curData("sendtime")
                seqNO(0) = curData("sendseq")
                If Not tableUpdate(2, curData, curKey) Then
                    setMessage(9, "更新郵件錯誤! (" & ErrStr & ")")
                    formToFile = 0
                    Exit Function
                End If
            End If
            ' Skips the recipient fan-out and goes straight to rewriting the attachments.
            GoTo hSkip
        End If


        ' A trailing "、" closes the last entry. For example, "Amy(a@x)、Bob(b@x)" yields names Amy
        ' and Bob and mails a@x and b@x; entries without "(" are skipped.
        recText = Trim(recnm.Text) & "、"
        maxRecData = 0

        destPv = 1 : destNext = 1
        ' The 0=1 condition returns no rows, so slot 2 is left empty but with stn11's columns,
        ' ready for NewRow.
        Call tableOpen(1, 2, "select * from stn11 where sendkind=9 and sendmail='" & sUserid & "' and 0=1 ", "stn11")

        Do While InStr(destPv, recText, "、", CompareMethod.Text) > 0
            destNext = InStr(destPv, recText, "、", CompareMethod.Text)
            If destNext <= 0 Then Exit Do
            recName(maxRecData) = Mid(recText, destPv, destNext - destPv)
            destPv = destNext + 1
            If Len(recName(maxRecData)) > 0 Then
                If InStr(recName(maxRecData), "(", CompareMethod.Text) > 0 Then
                    recMail(maxRecData) = Trim(Mid(recName(maxRecData), InStr(recName(maxRecData), "(", CompareMethod.Text) + 1))
                    recName(maxRecData) = Mid(recName(maxRecData), 1, InStr(recName(maxRecData), "(", CompareMethod.Text) - 1)
                    ' The last character of the text after "(" is dropped, on the assumption that
                    ' it is the closing ")".
                    recMail(maxRecData) = Trim(Mid(recMail(maxRecData), 1, Len(recMail(maxRecData)) - 1))
                    recMailList &= recMail(maxRecData) & ";"
                    recNmList &= recName(maxRecData) & ";"
                    maxRecData += 1
                End If
            End If
        Loop
        ' One sendkind 1 row per recipient, all sharing the send date and time but each with its
        ' own getRandom(9) sequence; the first failed insert stops the whole operation.
        For j = 0 To maxRecData - 1
            seqNO(j) = getRandom(9)
            curData = tableGetSource(2).NewRow
            curData("sendkind") = 1
            curData("sendmark") = 1
            curData("senddt") = sDate
            curData("sendtime") = ServerDateTime
            curData("sendseq") = seqNO(j)
            curData("sendid") = sUserid
            curData("sendmail") = sUserMail
            curData("sendnm") = sUserName
            curData("recmail") = recMail(j)
            curData("recnm") = recName(j)
            curData("subject") = Trim(subject.Text)
            curData("msgtext") = Trim(msgText.Text)
            curData("attachcnt") = subMax
            curData("rettext") = ""
            curData("retid") = ""
            curData("retdt") = 0
            curData("rettime") = 0
            If Not tableInsert(2, curData) Then
                setMessage(9, "新增郵件錯誤  ! (" & ErrStr & ")")
                formToFile = 0
                Exit Function
            End If
        Next
        Call sendMail(sUserMail, sUserName, recMailList, recNmList, Trim(subject.Text), Trim(msgText.Text), subMax, subFile)

        ' When the message existed before sending, that row is removed after the per-recipient
        ' copies are inserted.
        If curExist > 0 Then
            Call tableDelete(2, curKey)
        End If
        '若有附件則新增stn12

hSkip:
        ' Attachment rows under the old key are removed before new ones are written, on both
        ' paths.
        If curExist > 0 Then
            upData = "delete from stn12 where " & curKey
            Call executeSQL(1, upData)
        End If

        If subMax > 0 Then
            Call tableOpen(1, 6, "select *  From  stn12 where senddt=0 and sendtime=0 and 0= 1", "stn12")
            For j = 1 To subMax
                curData2 = tableGetSource(6).NewRow()
                ' On the send path, curData is the last recipient row inserted, while the key
                ' values below (seqNO(0)) belong to the first recipient, so the attachments are
                ' stored under the first recipient's key.
                curData2("sendkind") = curData("sendkind")
                curData2("senddt") = curDate
                curData2("sendtime") = ServerDateTime
                curData2("sendseq") = seqNO(0)
                curData2("attachseq") = j
                ' Dir returns the bare name only if the file exists, and an empty string
                ' otherwise.
                curData2("filname") = Dir(subFile(j))
                ' Content is re-read from disk only for files that exist; otherwise the base64
                ' already in subText is kept.
                If Len(subFile(j)) > 0 And Len(Dir(subFile(j))) > 0 Then
                    subText(j) = fileToBase64(subFile(j))
                End If
                curData2("content") = subText(j)
                Call tableInsert(6, curData2)
            Next
            Call executeSQLCommit()

            msgFile = " senddt=" & Format(curDate, "0") & " and sendtime=" & Format(ServerDateTime, "0")
            msgFile &= " and sendseq=" & Format(seqNO(0), "0")

            ' For sends, the first recipient's attachment rows are copied once for each further
            ' recipient by changing only sendseq.
            If lKind > 0 And curType > 30 Then
                For j = 1 To maxRecData - 1
                    upData = "insert into stn12 (sendkind,senddt,sendtime,sendseq,attachseq,filname,content) "
                    upData &= " select sendkind,senddt,sendtime," & Format(seqNO(j), "0")
                    upData &= ",attachseq,filname,content from stn12 "
                    upData &= " where " & msgFile
                    Call executeSQL(1, upData)
                Next

                If curExist > 0 Then
                    upData = "delete from stn12 where " & curKey
                    Call executeSQL(1, upData)
                End If

            End If
        End If
        Call executeSQLCommit()

        ' A newly composed message leaves a blank form; every other case reloads the current
        ' mailbox.
        If lKind > 0 And curType > 30 And curExist = 0 Then

            Call newForm()
        Else
            Call readMailBox(curType)
        End If
        setMessage(3)
        Return -1
    End Function
    '資料檢查
    Public Function checktData(ByVal lKind As Integer) As Integer
        If lKind = 0 Then Return -1
        If Len(recnm.Text) = 0 And lKind <> 8 Then
            Call sysSetFocus(recnm, "收件帳號必須輸入!")
            Return 0
        End If

        If Len(subject.Text) = 0 Then
            Call sysSetFocus(subject, "主旨必須輸入!")
            Return 0
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Deletes the current stn11 row and its stn12 attachments after confirmation. A new, unsaved
    ''' row (curExist 0) is ignored, and the attachments are removed only when the message delete
    ''' succeeds.
    ''' </summary>
    Public Sub deleteData()
        If curExist <= 0 Then
            Exit Sub
        End If

        If getConfirmHead("是否確定刪除資料?") = 0 Then
            Exit Sub
        End If
        setMessage(1, "刪除資料中, 請稍候!")

        If tableDelete(2, curKey) Then
            Call executeSQL(1, "delete from stn12 where " & curKey)
            Call executeSQLCommit()
            Call readMailBox(curType)
        End If
    End Sub
    '新增資料處理
    Public Sub newForm()
        ' Any error in the steps below is skipped, and the next step still runs.
        On Error Resume Next
        Dim ServerDateTime As Long
        ServerDateTime = getServerDateTime()

        senddt.Text = setDateFormat(sDate)
        sendtime.Text = setTimeFormat(ServerDateTime)
        sendnm.Text = sUserName
        If Len(sUserMail) > 0 Then sendnm.Text &= "(" & sUserMail & ")"
        sendid.Text = sUserid
        recnm.Text = ""
        subject.Text = ""
        msgText.Text = ""
        rettext.Text = ""
        subject.Modified = False : msgText.Modified = False : rettext.Modified = False
        retdt.Text = ""
        rettime.Text = ""
        attachFile.Text = ""
        subMax = 0
        ' Attachment arrays are reset to two slots, and subMax is 0.
        ReDim subFile(1)
        ReDim subText(1)
        If sshowMsg = 0 Then
            subject.Focus()
        End If

        ' Slot 2 gets an empty stn11 result only if it is not already open, so NewRow has a
        ' schema; curExist 0 makes the next save an insert.
        If Not tableExists(2) Then
            Call tableOpen(1, 2, "select * from stn11 where sendkind=9 and sendmail='" & sUserid & "' and 0=1 ", "stn11")
        End If
        curData = tableGetSource(2).NewRow

        curExist = 0
    End Sub
    '修改狀態
    Public Sub changeStatus(ByVal lKind As Integer)

        CmdExe.Text = "回復"
        cmdIsu.Enabled = False
        If lKind = 1 Then
            cmdDel.Enabled = False
            cmdSave.Enabled = True
            CmdExe.Enabled = True
            sendnm.Enabled = True
            rettext.ReadOnly = True
            subject.ReadOnly = False
            msgText.ReadOnly = False
            CmdExe.Text = "傳送"
            If cmdIsu.Visible = True Then
                cmdIsu.Enabled = True
            End If
        ElseIf lKind = 2 Then
            cmdDel.Enabled = False
            cmdSave.Enabled = False
            CmdExe.Enabled = False
            sendnm.Enabled = False
            rettext.ReadOnly = True
            subject.ReadOnly = True
            msgText.ReadOnly = True
        Else
            CmdExe.Text = "回復"
            Select Case curType
                ' Received mail (0–19): only the reply text is editable, and CmdExe performs the
                ' reply.
                Case 0 To 19 '回復
                    cmdDel.Enabled = False
                    cmdSave.Enabled = False
                    CmdExe.Enabled = True
                    sendnm.Enabled = False
                    rettext.ReadOnly = False
                    subject.ReadOnly = True
                    msgText.ReadOnly = True
                Case 20 To 29
                    cmdDel.Enabled = False
                    cmdSave.Enabled = False
                    CmdExe.Enabled = False
                    sendnm.Enabled = False
                    rettext.ReadOnly = True
                    subject.ReadOnly = True
                    msgText.ReadOnly = True
                Case 80 To 89
                    cmdDel.Enabled = False
                    cmdSave.Enabled = False
                    CmdExe.Enabled = False
                    sendnm.Enabled = False
                    rettext.ReadOnly = True
                    subject.ReadOnly = True
                    msgText.ReadOnly = True
                    ' Users who may publish can edit, delete and republish sendkind 8 rows.
                    If secMk = 1 Then
                        cmdDel.Enabled = True
                        cmdSave.Enabled = False
                        CmdExe.Enabled = False
                        sendnm.Enabled = False
                        cmdIsu.Enabled = True
                        rettext.ReadOnly = True
                        subject.ReadOnly = False
                        msgText.ReadOnly = False
                    End If
                ' The user's own sendkind 9 rows are fully editable and can be sent or deleted.
                Case Else
                    cmdDel.Enabled = True
                    cmdSave.Enabled = True
                    CmdExe.Enabled = True
                    sendnm.Enabled = True
                    rettext.ReadOnly = True
                    subject.ReadOnly = False
                    msgText.ReadOnly = False
                    CmdExe.Text = "傳送"
            End Select

        End If

    End Sub
    '選取附件檔案
    Private Sub attachFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles attachFile.Click
        Dim selNum As Integer
        Dim j As Integer
        ' A negative result from the picker leaves the current attachments unchanged.
        selNum = attachForm.attachShow(0, subFile)
        If selNum >= 0 Then
            subMax = selNum
            subList = ""
            ' Preserve keeps the base64 already loaded for slots that remain; names are then
            ' rebuilt through Dir, so a file that no longer exists shows as an empty name.
            ReDim Preserve subText(subMax)
            For j = 1 To subMax
                subList &= "、" & Dir(subFile(j))
            Next
            If Len(subList) > 0 Then
                subList = Mid(subList, 2)
            End If
            attachFile.Text = subList
        End If
    End Sub

    Private Sub frmTimer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles frmTimer.Tick
        ' Skips the refresh while any text field has unsaved edits, so the timer does not
        ' overwrite the user's typing.
        If subject.Modified Or msgText.Modified Or rettext.Modified Then Exit Sub
        Call readMailBox(curType)
    End Sub
    Private Sub cmdFresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFresh.Click
        Call readMailBox(curType)
    End Sub

    ''' <summary>
    ''' Marks every selected grid row as replied, using today's date, the server time and the user
    ''' id, then commits and reloads the mailbox.
    ''' </summary>
    Private Sub cmdBatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBatch.Click
        Dim selRows As selRowCls
        selRows = gridGetSelect(mailGrid)
        If selRows.maxRow <= 0 Then
            setMessage(9, "請選取要回復之郵件")
            Exit Sub
        End If
        setMessage(8, "郵件資料更新中,  請稍候!")
        Dim strKey As String, j As Integer
        Dim selSql As String
        Dim ServerDateTime As Long, curDate As Long

        ServerDateTime = getServerDateTime()
        curDate = sDate
        For j = 0 To selRows.maxRow - 1
            ' selRows.row(j) holds grid indices for j from 0 to maxRow-1, and each row's key cell
            ' supplies the where-fragment.
            strKey = mailGrid.Rows(selRows.row(j)).Cells("key").Value
            selSql = "update stn11 set retdt=" & Format(sDate, "0")
            selSql &= ",rettime=" & Format(ServerDateTime, "0")
            selSql &= ",retid='" & sUserid & "' "
            selSql &= " where " & strKey
            Call executeSQL(selSql)
        Next
        Call executeSQLCommit()
        Call readMailBox(curType)
        setMessage(5, "郵件資料更新完成!")
    End Sub

    Private Sub keyWord_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles keyWord.LostFocus
        ' Tag holds the keyword last searched, so the list is reloaded only when the text has
        ' changed.
        If keyWord.Text = keyWord.Tag Then Exit Sub
        Call readMailBox(curType)
    End Sub

    Private Sub keyWord_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles keyWord.KeyDown
        ' Enter always reloads, even if the keyword is unchanged.
        If e.KeyCode = Keys.Enter Then
            Call readMailBox(curType)
        End If
    End Sub
End Class
