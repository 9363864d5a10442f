Imports System.Reflection
Imports System.Text.RegularExpressions
Imports garvavan.ap

' 郵件: 系統郵件設定 (std10 sys0) 指向 SMTP 替代伺服器 (tests/run.sh 啟動), 訊息中心 (stn11/stn12)
Public Class MailTests
    ''' <summary>
    ''' The port and the .eml directory of the SMTP stub come from the environment, with defaults
    ''' when the variables are unset.
    ''' </summary>
    Friend Shared ReadOnly SinkPort As String = If(Environment.GetEnvironmentVariable("SMTPSINK_PORT"), "15330")
    Friend Shared ReadOnly SinkDir As String = If(Environment.GetEnvironmentVariable("SMTPSINK_DIR"), Path.Combine(Path.GetTempPath(), "mail"))

    ' 系統郵件設定: sys0.email = "地址|主機:埠" (指定埠即用 SSL)
    Friend Shared Sub SeedMailSettings()
        LoginTests.Query("delete from std10 where userid='sys0'; insert into std10 (userid,username,email,status,wrktext) values ('sys0',N'統計資料庫系統','sys@mail.test|localhost:" & SinkPort & "',9,'')")
        common.sSmtpId = ""
    End Sub

    ' 替代伺服器所存寄給 lTo 的郵件 (主旨及內文解碼), 最新者在前
    Friend Shared Function SinkMails(lTo As String) As List(Of String)
        Dim lList As New List(Of String)
        ' The files are sorted by name, descending. Index 0 is the last name in that order.
        For Each lFile In Directory.GetFiles(SinkDir, "*.eml").OrderByDescending(Function(x) x)
            Dim lText As String = File.ReadAllText(lFile)
            ' Only mails whose envelope header names lTo exactly are kept.
            If Not lText.Contains("X-Envelope-To: <" & lTo & ">") Then Continue For
            ' This decodes Q-encoded header words. Each =XX becomes that byte and every other
            ' character becomes its own code, then the bytes are read as UTF-8. For example,
            ' "=41b" gives the bytes 0x41 and 0x62, which read as "Ab".
            lText = Regex.Replace(lText, "=\?utf-8\?Q\?(.*?)\?=", Function(m) Text.Encoding.UTF8.GetString(Regex.Matches(m.Groups(1).Value, "=([0-9A-F]{2})|(.)").Cast(Of Match).Select(Function(x) If(x.Groups(1).Success, Convert.ToByte(x.Groups(1).Value, 16), CByte(AscW(x.Groups(2).Value)))).ToArray))
            lText = Regex.Replace(lText, "=\?utf-8\?B\?(.*?)\?=", Function(m) Text.Encoding.UTF8.GetString(Convert.FromBase64String(m.Groups(1).Value)))
            ' Only the first base64 part is decoded. Its line breaks are removed first, and the
            ' decoded text is appended after the raw mail, so Contains checks can match the body.
            Dim lBody = Regex.Match(lText, "Content-Transfer-Encoding: base64\r\n\r\n([A-Za-z0-9+/=\r\n]+)", RegexOptions.IgnoreCase)
            If lBody.Success Then lText &= Text.Encoding.UTF8.GetString(Convert.FromBase64String(lBody.Groups(1).Value.Replace(vbCrLf, "")))
            lList.Add(lText)
        Next
        Return lList
    End Function

    Private Shared Sub SeedUser(lUser As String, lName As String)
        LoginTests.Query("delete from std10 where userid='" & lUser & "'")
        LoginTests.Query("insert into std10 (userid,username,pwd,adnm,orgid,email,status,startfunid,lmtdate,errcnt,lastlogindt,lastlogintime,lastip,cerkey,wrktext) values " &
              "('" & lUser & "',N'" & lName & "','" & common.getQxeEncode(20, "Pwd#2026") & "','','A01','" & lUser & "@mail.test',0,'',0,0,0,0,'','','')")
    End Sub

    ''' <summary>
    ''' Calls a private handler by reflection with the arguments (form, arg), where arg defaults to
    ''' EventArgs.Empty. The handler must therefore take two parameters.
    ''' </summary>
    Private Shared Sub Invoke(lForm As Object, lName As String, Optional lArg As Object = Nothing)
        lForm.GetType.GetMethod(lName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lForm, {lForm, If(lArg, EventArgs.Empty)})
    End Sub

    ' 執行 lAction, 以第一個按鈕 (是/確定) 關閉其間出現的訊息框, 傳回各訊息
    Private Shared Function Answer(lAction As Action) As List(Of String)
        Dim lShown As New List(Of String)
        Dim lTimer As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler lTimer.Tick, Sub()
                                    For Each lBox As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToArray
                                        If lBox.GetType.Name.Contains("MessageBox") Then
                                            lShown.Add(CStr(lBox.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(lBox)))
                                            ' Instead of closing the box, this clicks the leftmost
                                            ' button, so confirmation prompts go ahead. Each box
                                            ' adds one entry, in the order the boxes appear.
                                            lBox.Controls.OfType(Of System.Windows.Forms.Button).OrderBy(Function(x) x.Left).First.PerformClick()
                                        End If
                                    Next
                                End Sub
        lTimer.Start()
        lAction()
        lTimer.Stop()
        Return lShown
    End Function

    ''' <summary>
    ''' The same form is run three times: a wrong e-mail sends nothing, the address on file sends
    ''' one notice, and for=1 sends a second notice without the text typed in qxe.
    ''' </summary>
    <Fact>
    Public Sub ForgotPasswordMailsTheResetNoticeOnlyToTheAddressOnFile()
        SeedMailSettings()
        SeedUser("fp1", "忘記者")
        LoginTests.Query("delete from stn11 where recmail='fp1@mail.test'")
        Dim lDir As String = Path.Combine(Path.GetTempPath(), "login" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(lDir)
        File.WriteAllText(Path.Combine(lDir, "statislist.xml"), File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "statislist.xml")).Replace("14330", LoginTests.Port))
        ChDir(lDir)
        ' Mail files stay in the sink between runs. The later counts are therefore compared
        ' against lKept, not against zero.
        Dim lKept As Integer = SinkMails("fp1@mail.test").Count
        Using lForm As New valsaNor
            lForm.valsaNor_Load(lForm, EventArgs.Empty)
            Invoke(lForm, "cmdForget_Click")
            lForm.userid2.Text = "fp1"
            lForm.email.Text = "other@mail.test"
            ' With a mismatched e-mail there is exactly one box, no stn11 row and no new mail.
            Assert.Equal({"帳號或E-Mail錯誤 !"}, Answer(Sub() Invoke(lForm, "cmdForget2_Click")))
            Assert.Equal(0, CInt(LoginTests.Query("select count(*) from stn11 where recmail='fp1@mail.test'")))
            Assert.Equal(lKept, SinkMails("fp1@mail.test").Count)

            lForm.email.Text = "fp1@mail.test"
            ' With the matching e-mail there is one box, one stn11 row whose subject contains
            ' 密碼重設, and one more mail in the sink.
            Assert.Equal({"密碼重設通知，已傳送至你的 E-Mail信箱。"}, Answer(Sub() Invoke(lForm, "cmdForget2_Click")))
            Assert.Equal(1, CInt(LoginTests.Query("select count(*) from stn11 where recmail='fp1@mail.test' and subject like N'%密碼重設%'")))
            Assert.Equal(lKept + 1, SinkMails("fp1@mail.test").Count)
            Assert.Contains("點選忘記密碼", SinkMails("fp1@mail.test")(0))
            ' 亂數新密碼 (for=1): 密碼欄留有的文字不入新密碼
            Dim lCmd As String = common.sCommand
            common.sCommand &= " for=1"
            lForm.qxe.Text = "typed#1"
            Answer(Sub() Invoke(lForm, "cmdForget2_Click"))
            common.sCommand = lCmd
            ' lKept + 2, because the second successful request also mails the address.
            Assert.Equal(lKept + 2, SinkMails("fp1@mail.test").Count)
            Assert.DoesNotContain("typed#1", SinkMails("fp1@mail.test")(0))
        End Using
    End Sub

    <Fact>
    Public Sub MessageSentToTwoRecipientsLandsInTheSinkInStn11AndInTheInbox()
        SeedMailSettings()
        SeedUser("ms1", "寄件人") : SeedUser("mr1", "收件甲") : SeedUser("mr2", "收件乙")
        ' Every stn12 row with sendkind 1 is removed, not only this sender's, so the attachment
        ' count below starts from zero.
        LoginTests.Query("delete from stn11 where sendid='ms1'; delete from stn12 where sendkind=1")
        Dim lFile As String = Path.Combine(Path.GetTempPath(), "附件1.txt")
        File.WriteAllText(lFile, "附件內容")

        Dim lMenu As garvavanMenu = LoginTests.TryLogin("ms1", "Pwd#2026").loginMenu
        Invoke(lMenu, "sendMsg_DoubleClick")
        ' sendMsg_DoubleClick leaves the opened message form in subCom.messageForm, which is read
        ' from there.
        Dim lMsg As garvavanMessage = subCom.messageForm
        Invoke(lMsg, "cmdAdd_Click")
        ' Recipients are separated by 、, each with its address in parentheses.
        lMsg.recnm.Text = "收件甲(mr1@mail.test)、收件乙(mr2@mail.test)"
        lMsg.subject.Text = "會議通知"
        lMsg.msgText.Text = "明天開會" & vbLf & "請準時"   ' Mono 的文字框以 LF 分行
        lMsg.subFile = {"", lFile}
        lMsg.subMax = 1
        Invoke(lMsg, "CmdExe_Click")

        ' There is one stn11 row per recipient, and the attachment is stored once per recipient in
        ' stn12, hence 2 and 2.
        Assert.Equal(2, CInt(LoginTests.Query("select count(*) from stn11 where sendid='ms1' and sendkind=1 and subject=N'會議通知' and sendnm=N'寄件人'")))
        Assert.Equal(2, CInt(LoginTests.Query("select count(*) from stn12 where sendkind=1 and filname=N'附件1.txt'")))
        Dim lSent = SinkMails("mr2@mail.test")
        Assert.NotEmpty(lSent)
        Assert.Contains("會議通知", lSent(0))
        ' The mail found for mr2 also carries mr1's envelope line, so one message reaches both
        ' recipients.
        Assert.Contains("X-Envelope-To: <mr1@mail.test>", lSent(0))
        Assert.Contains("附件1.txt", lSent(0))
        ' The LF between the two lines of msgText comes out as <br> in the body.
        Assert.Contains("明天開會<br>請準時", lSent(0))
        ' The sender's box with argument 20 shows two rows, one per recipient row in stn11.
        lMsg.readMailBox(20)
        Assert.Equal(2, lMsg.mailGrid.RowCount)

        Invoke(lMenu, "cmdEnd_Click")
        lMsg.Dispose()
        File.Delete(common.getWorkPath() & "附件1.txt")
        lMenu = LoginTests.TryLogin("mr1", "Pwd#2026").loginMenu
        Invoke(lMenu, "sendMsg_DoubleClick")
        lMsg = subCom.messageForm
        ' For mr1, argument 10 shows one row. The selected row fills subject and attachFile.
        lMsg.readMailBox(10)
        Assert.Equal(1, lMsg.mailGrid.RowCount)
        Assert.Equal("會議通知", lMsg.subject.Text)
        Assert.Equal("附件1.txt", lMsg.attachFile.Text)
        Assert.Equal("附件內容", File.ReadAllText(common.getWorkPath() & "附件1.txt"))
        subCom.messageForm.Dispose()
    End Sub

    <Fact>
    Public Sub DraftIsSavedAndReadBackFromTheDraftBox()
        SeedUser("md1", "草稿者")
        LoginTests.Query("delete from stn11 where sendid='md1'")
        Dim lMenu As garvavanMenu = LoginTests.TryLogin("md1", "Pwd#2026").loginMenu
        Invoke(lMenu, "sendMsg_DoubleClick")
        Using lMsg As garvavanMessage = subCom.messageForm
            Invoke(lMsg, "cmdAdd_Click")
            lMsg.recnm.Text = "收件甲(mr1@mail.test)"
            lMsg.subject.Text = "草稿主旨"
            lMsg.msgText.Text = "尚未完成"
            ' The saved draft is an stn11 row with sendkind 9, which argument 90 lists and loads
            ' back into recnm, subject and msgText.
            Invoke(lMsg, "cmdSave_Click")
            Invoke(lMsg, "cmdAdd_Click")
            lMsg.readMailBox(90)
            Assert.Equal(1, lMsg.mailGrid.RowCount)
            Assert.Equal("收件甲(mr1@mail.test)", lMsg.recnm.Text)
            Assert.Equal("草稿主旨", lMsg.subject.Text)
            Assert.Equal("尚未完成", lMsg.msgText.Text)
            Assert.Equal(9, CInt(LoginTests.Query("select sendkind from stn11 where sendid='md1'")))
            Invoke(lMenu, "cmdEnd_Click")
        End Using
        ' 同一執行中再次登入: 訊息中心重新開啟, 共用資料集 2 已換新
        lMenu = LoginTests.TryLogin("md1", "Pwd#2026").loginMenu
        Invoke(lMenu, "sendMsg_DoubleClick")
        Using lMsg As garvavanMessage = subCom.messageForm
            Invoke(lMsg, "cmdAdd_Click")
            lMsg.subject.Text = "再次登入"
            Invoke(lMsg, "cmdSave_Click")
            Assert.Equal(1, CInt(LoginTests.Query("select count(*) from stn11 where sendid='md1' and sendkind=9 and subject=N'再次登入'")))
            Invoke(lMenu, "cmdEnd_Click")
        End Using
    End Sub

    ' 關鍵字: 主旨, 內容或傳送者名稱含關鍵字之郵件; 空白列出全部
    <Fact>
    Public Sub KeywordNarrowsTheInboxToSubjectTextOrSenderName()
        SeedUser("mk1", "查詢者")
        Dim lMenu As garvavanMenu = LoginTests.TryLogin("mk1", "Pwd#2026").loginMenu
        ' recmail holds the user id 'mk1' rather than an address.
        LoginTests.Query("delete from stn11 where recmail='mk1'")
        ' 預算 appears in the subject of row 1, the text of row 2 and the sender name of row 3. The
        ' expected counts are 3 for 預算, 0 for zzz and 4 for an empty key.
        For Each lRow In {"1|甲|預算會議|下午開會", "2|乙|人事|年度預算", "3|預算室|通知|請回覆", "4|丙|其他|無"}
            Dim lPart() As String = Split(lRow, "|")
            LoginTests.Query("insert into stn11 (senddt,sendtime,sendseq,sendkind,sendmark,sendid,sendmail,sendnm,recmail,recnm,subject,msgtext,attachcnt,rettext,retid,retdt,rettime) values (" &
                             common.sDate & ",1," & lPart(0) & ",1,1,'x','x@mail.test',N'" & lPart(1) & "','mk1',N'查詢者',N'" & lPart(2) & "',N'" & lPart(3) & "',0,'','',0,0)")
        Next
        Invoke(lMenu, "sendMsg_DoubleClick")
        Using lMsg As garvavanMessage = subCom.messageForm
            lMsg.readMailBox(10)
            For Each lKey In {"預算|3", "zzz|0", "|4"}
                lMsg.keyWord.Text = Split(lKey, "|")(0)
                ' The search runs on Enter through keyWord_KeyDown, with the box already holding
                ' the keyword.
                Invoke(lMsg, "keyWord_KeyDown", New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Enter))
                Assert.Equal(CInt(Split(lKey, "|")(1)), lMsg.mailGrid.RowCount)
            Next
            Invoke(lMenu, "cmdEnd_Click")
        End Using
    End Sub

    ' 未讀筆數: 讀取收件後登出, 再收到一封, 下次登入只計這一封
    <Fact>
    Public Sub UnreadCountAfterTheNextLoginHoldsOnlyMailsAfterTheLastReading()
        SeedUser("mu1", "未讀者")
        ' The msglog rows in stl06 are cleared along with mu1's mail, so the unread count depends
        ' only on rows written here.
        LoginTests.Query("delete from stn11 where recmail='mu1'; delete from stl06 where pgmid='msglog'")
        Dim lInsert As String = "insert into stn11 (senddt,sendtime,sendseq,sendkind,sendmark,sendid,sendmail,sendnm,recmail,recnm,subject,msgtext,attachcnt,rettext,retid,retdt,rettime) values ({0},{1},{2},1,1,'x','x@mail.test',N'甲','mu1',N'未讀者',N'通知','',0,'','',0,0)"
        Dim lMenu As garvavanMenu = LoginTests.TryLogin("mu1", "Pwd#2026").loginMenu
        LoginTests.Query(String.Format(lInsert, common.sDate, 1, 11) & "; " & String.Format(lInsert, common.sDate, 2, 12))
        Invoke(lMenu, "sendMsg_DoubleClick")
        Using lMsg As garvavanMessage = subCom.messageForm
            lMsg.readMailBox(10)
            Invoke(lMenu, "cmdEnd_Click")
        End Using
        ' The third mail's sendtime is gMessageReadTime + 1, one more than the stored reading
        ' time, so only it counts as unread at the next login.
        LoginTests.Query(String.Format(lInsert, common.sDate, common.gMessageReadTime + 1, 13))
        lMenu = LoginTests.TryLogin("mu1", "Pwd#2026").loginMenu
        Assert.StartsWith("未讀訊息 1 筆", lMenu.Controls.Find("sendMsg", True)(0).Text)
        Invoke(lMenu, "cmdEnd_Click")
    End Sub

    ' 以滑鼠點選樹狀節點 (按下及放開), 如使用者所為
    Private Shared Sub ClickNode(lNode As System.Windows.Forms.TreeNode)
        ' The point is 5 pixels inside the node's bounds. OnMouseDown and OnMouseUp are protected,
        ' so they are invoked by reflection on the TreeView.
        Dim lAt As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, lNode.Bounds.X + 5, lNode.Bounds.Y + 5, 0)
        For Each lName In {"OnMouseDown", "OnMouseUp"}
            lNode.TreeView.GetType.GetMethod(lName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lNode.TreeView, {lAt})
        Next
    End Sub

    ' 每次開啟選取畫面: 只加入點選的單位, 加在已寫的收件者之後; 已列的單位再點選只列一次; 清除收件者後再點選同一單位亦加入
    <Fact>
    Public Sub PickerAddsExactlyTheClickedUnitsToTheRecipientsAlreadyWrittenOnEveryOpening()
        SeedUser("mp1", "選取者")
        ' X02 has two addresses, so its node X0202 is the second one, b2. X03's third address
        ' carries a "主任:" prefix.
        LoginTests.Query("delete from stc01 where orgid in ('X01','X02','X03'); insert into stc01 (orgid,chiname,ipmail) values ('X01',N'甲單位','a@mail.test'),('X02',N'乙單位','b1@mail.test|b2@mail.test'),('X03',N'丙單位','c1@mail.test|c2@mail.test|主任:c3@mail.test')")
        Dim lMenu As garvavanMenu = LoginTests.TryLogin("mp1", "Pwd#2026").loginMenu
        Invoke(lMenu, "sendMsg_DoubleClick")
        Using lMsg As garvavanMessage = subCom.messageForm
            Invoke(lMsg, "cmdAdd_Click")
            lMsg.recnm.Text = "甲單位(a@mail.test)"
            Dim lListed As New List(Of String), lX03 As String = ""
            ' common.sshowMsg is 0 only for the recnm_Click call. The Finally block puts it back
            ' to 1 even if the call throws.
            Dim lOpen As Action = Sub()
                                      common.sshowMsg = 0
                                      Try
                                          Invoke(lMsg, "recnm_Click")
                                      Finally
                                          common.sshowMsg = 1
                                      End Try
                                  End Sub
            ' Trace: pass 1 starts with 甲 and the click adds 乙(b2). Pass 2 already lists both, and
            ' clicking 乙 again does not repeat it. Before pass 3, lListed holds two entries, so
            ' recnm is cleared and the picker starts empty.
            For Each lExpected In {"甲單位(a@mail.test)、乙單位(b2@mail.test)", "甲單位(a@mail.test)、乙單位(b2@mail.test)", "乙單位(b2@mail.test)"}
                If lListed.Count = 2 Then lMsg.recnm.Text = ""
                ' The callback is registered before lOpen opens the picker. Inside the dialog it
                ' records the selected units and X03's addresses, then clicks X0202 and confirms.
                DialogTests.WhenShown(Of sdMailList)(Sub(lPick)
                                                         lListed.Add(String.Join("、", lPick.selOrg.Nodes.Cast(Of System.Windows.Forms.TreeNode).Select(Function(x) x.Text)))
                                                         lX03 = String.Join("、", lPick.treeOrg.Nodes("X03").Nodes.Cast(Of System.Windows.Forms.TreeNode).Select(Function(x) x.Text))
                                                         lPick.treeOrg.Nodes("X02").Expand()
                                                         ClickNode(lPick.treeOrg.Nodes("X02").Nodes("X0202"))
                                                         Invoke(lPick, "cmdRtn_Click")
                                                     End Sub)
                lOpen()
                Assert.Equal(lExpected, lMsg.recnm.Text)
            Next
            Assert.Equal({"甲單位(a@mail.test)", "甲單位(a@mail.test)、乙單位(b2@mail.test)", ""}, lListed)
            ' 後段帶「稱謂:」的信箱不使前段的信箱漏列
            Assert.Equal("丙單位(c1@mail.test)、丙單位(c2@mail.test)、丙單位(c3@mail.test)", lX03)
            ' 確定之後再開啟 (收件者超過 51 位), 以視窗的關閉結束: 全數列出, 收件者不變
            Dim lMany As String = String.Join("、", Enumerable.Range(1, 52).Select(Function(n) "單位" & n & "(u" & n & "@mail.test)")), lCount As Integer = 0
            lMsg.recnm.Text = lMany
            DialogTests.WhenShown(Of sdMailList)(Sub(lPick)
                                                     lCount = lPick.selOrg.Nodes.Count
                                                     lPick.Close()
                                                 End Sub)
            lOpen()
            Assert.Equal(52, lCount)
            Assert.Equal(lMany, lMsg.recnm.Text)
            Assert.True(lMsg.Enabled)
            Invoke(lMenu, "cmdEnd_Click")
        End Using
    End Sub

    <Fact>
    Public Sub DateBoxTakesTheDayPickedInTheCalendar()
        SeedUser("mc1", "日曆者")
        Dim lMenu As garvavanMenu = LoginTests.TryLogin("mc1", "Pwd#2026").loginMenu
        Invoke(lMenu, "sendMsg_DoubleClick")
        Using lMsg As garvavanMessage = subCom.messageForm
            Dim lPicked As Integer = 0, lUsable As Boolean = False
            DialogTests.WhenShown(Of comDate)(Sub(lCal)
                                                  lUsable = lCal.Enabled
                                                  ' The first column of row 0 with a day above 0 is
                                                  ' the first day shown in the first week row. That
                                                  ' cell is clicked, and senddt must show the same day
                                                  ' through setDateFormat.
                                                  Dim lCol As Integer = Enumerable.Range(1, 7).First(Function(c) comDate.gDateAry(0, c) > 0)
                                                  lPicked = comDate.gDateAry(0, lCol)
                                                  Invoke(lCal, "dateGrid1_CellClick", New System.Windows.Forms.DataGridViewCellEventArgs(lCol, 0))
                                              End Sub)
            common.sshowMsg = 0
            Try
                ' dateBox_MouseClick is invoked on the senddt control itself, with common.sshowMsg
                ' at 0 until the Finally block sets it back to 1.
                Invoke(lMsg.senddt, "dateBox_MouseClick", New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, 5, 5, 0))
            Finally
                common.sshowMsg = 1
            End Try
            Assert.True(lUsable)
            Assert.Equal(common.setDateFormat(lPicked), lMsg.senddt.Text)
            Assert.True(lMsg.Enabled)
            Invoke(lMenu, "cmdEnd_Click")
        End Using
    End Sub
End Class
