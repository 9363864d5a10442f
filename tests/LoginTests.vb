Imports System.Data.SqlClient
Imports System.Reflection
Imports garvavan.ap

' 登入: 使用者 (std10) 驗證及登入紀錄, 經由 SQL Server 替代伺服器 (tests/run.sh 啟動)
Public Class LoginTests
    ' tests/run.sh 啟動替代伺服器的埠 (SQLSTUB_PORT, 預設 14330)
    Friend Shared ReadOnly Port As String = If(Environment.GetEnvironmentVariable("SQLSTUB_PORT"), "14330")
    ''' <summary>
    ''' Every Query call opens its own connection with this string. Several statements joined by ';'
    ''' therefore run as one batch.
    ''' </summary>
    Friend Shared ReadOnly Conn As String = "Data Source=127.0.0.1," & Port & ";Initial Catalog=garvavan;User ID=sa;Password=garvavan;Encrypt=false"

    ''' <summary>
    ''' ExecuteScalar returns only the first column of the first row. Callers that run deletes or
    ''' inserts ignore the result.
    ''' </summary>
    Friend Shared Function Query(lSql As String) As Object
        Using lConn As New SqlConnection(Conn), lComm As New SqlCommand(lSql, lConn)
            lConn.Open()
            Return lComm.ExecuteScalar()
        End Using
    End Function

    ' 訊息框: 執行 lAction, 期間出現的訊息框記下內容後關閉
    Friend Shared Function Boxes(lAction As Action) As String
        Dim lShown As String = ""
        ' This is a Windows Forms timer, so ticks run on the UI thread while lAction is still
        ' running. They can only fire when code inside lAction pumps messages, for example a modal
        ' message box. That is how the boxes get read and closed without a user.
        Dim lTimer As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler lTimer.Tick, Sub()
                                    ' ToArray takes a snapshot of OpenForms, because closing a box
                                    ' inside the loop changes the collection.
                                    For Each lBox As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToArray
                                        If lBox.GetType.Name.Contains("MessageBox") Then
                                            ' The box text comes by reflection from a non-public
                                            ' field named msgbox_text on the box's runtime type.
                                            ' Each box adds one line ending in vbLf, so several
                                            ' boxes build up in one string.
                                            lShown &= CStr(lBox.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(lBox)) & vbLf
                                            lBox.Close()
                                        End If
                                    Next
                                End Sub
        lTimer.Start()
        lAction()
        lTimer.Stop()
        Return lShown
    End Function

    ''' <summary>
    ''' Holds the box texts from the most recent LoginAgain call. Each call overwrites it.
    ''' </summary>
    Friend Shared LastBoxes As String

    ' lSameDir: 再次啟動於上次的目錄 (garvavan.log 留著); lShortcut: 勾選建立桌面捷徑
    Friend Shared Function TryLogin(lUser As String, lPwd As String, Optional lCaptcha As String = Nothing, Optional lSameDir As Boolean = False, Optional lShortcut As Boolean = False) As valsaNor
        ' With lSameDir the current directory is reused, so the garvavan.log left by the previous
        ' login is read again. Otherwise a fresh temp directory starts with no log.
        Dim lDir As String = If(lSameDir, CurDir(), Path.Combine(Path.GetTempPath(), "login" & Guid.NewGuid.ToString("N")))
        Directory.CreateDirectory(lDir)
        ' The statislist.xml in the test output still carries the default port 14330. It is
        ' rewritten to Port so the form connects to the running stub.
        File.WriteAllText(Path.Combine(lDir, "statislist.xml"), File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "statislist.xml")).Replace("14330", Port))
        ChDir(lDir)
        common.sshowMsg = 0
        Dim lForm As New valsaNor
        ' The Load handler is called directly instead of showing the form. It fills sysList and
        ' userid from the files in the current directory.
        lForm.valsaNor_Load(lForm, EventArgs.Empty)
        lForm.addShurt.Checked = lShortcut
        lForm.userid.Text = lUser
        Return LoginAgain(lForm, lPwd, lCaptcha)
    End Function

    ' 同一登入畫面再輸入密碼登入
    Friend Shared Function LoginAgain(lForm As valsaNor, lPwd As String, Optional lCaptcha As String = Nothing) As valsaNor
        lForm.qxe.Text = lPwd
        ' When no captcha is given, verid is filled from the form's private gCurVerId, so the
        ' captcha check passes. A given value such as "00000" forces a mismatch.
        lForm.verid.Text = If(lCaptcha, GetType(valsaNor).GetField("gCurVerId", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(lForm))
        ' loginProc is private, so it is invoked by reflection. It runs inside Boxes, so every box
        ' it raises is recorded into LastBoxes and closed.
        LastBoxes = Boxes(Sub() GetType(valsaNor).GetMethod("loginProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lForm, Nothing))
        ' 登入畫面的訊息計時器會重設資料庫連線 (setDB), 不在這些測試之內
        lForm.Timer1.Enabled = False
        Return lForm
    End Function

    ''' <summary>
    ''' Trace for user u1: a wrong captcha logs nothing; a wrong password shows the user's name and
    ''' starts the count file at "00001"; the right password sets lastlogindt; an allowip that only
    ''' partly matches the address refuses the login; the absent user u2 leaves no stl06 rows.
    ''' </summary>
    <Fact>
    Public Sub LoginWritesUserAndLogRowsAndRefusesWrongPassword()
        ' u2 is deleted but never inserted, so the last login below tries a user that does not
        ' exist.
        Query("delete from std10 where userid in ('u1','u2'); delete from stl06 where userid in ('u1','u2')")
        ' The pwd column holds common.getQxeEncode(20, …) of the same text that the later logins
        ' type.
        Query("insert into std10 (userid,username,pwd,pwdtip,adnm,orgid,email,status,startfunid,lmtdate,errcnt,lastlogindt,lastlogintime,lastip,cerkey,wrktext) values " &
              "('u1',N'王小明','" & common.getQxeEncode(20, "Secret#2026") & "',N'生日','','A01','u1@mail.test',0,'',0,0,0,0,'','','')")
        ' 驗證碼錯誤: 不登入, 換新的驗證碼
        Dim lForm As valsaNor = TryLogin("u1", "Secret#2026", "00000")
        ' After a wrong captcha the form holds a new value in gCurVerId, and std10 is left
        ' untouched.
        Assert.NotEqual("00000", CStr(GetType(valsaNor).GetField("gCurVerId", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(lForm)))
        Assert.Equal(0, CInt(Query("select lastlogindt from std10 where userid='u1'")))
        TryLogin("u1", "wrong-one")
        Assert.Contains("(王小明)", LastBoxes)
        ' The count file sits in the work path and is named login + sUnitMode + userid + ".wrk".
        ' After one wrong password its text starts with "00001".
        Assert.StartsWith("00001", File.ReadAllText(common.getWorkPath() & "login" & Format(common.sUnitMode, "") & "u1.wrk"))
        Assert.Equal(0, CInt(Query("select lastlogindt from std10 where userid='u1'")))
        Assert.Equal(0, CInt(Query("select count(*) from stl06 where userid='u1'")))

        TryLogin("u1", "Secret#2026")
        ' A successful login sets lastlogindt to common.sDate, resets errcnt to 0 and writes stl06
        ' rows whose pgmid contains "login".
        Assert.Equal(common.sDate, CInt(Query("select lastlogindt from std10 where userid='u1'")))
        Assert.Equal(0, CInt(Query("select errcnt from std10 where userid='u1'")))
        Assert.True(CInt(Query("select count(*) from stl06 where userid='u1' and pgmid like '%login%'")) > 0)

        ' 允許的 IP 須整個相符 (或以點結尾的前段): 只含於本機位址中者 (去掉首字) 不許登入
        Query("update std10 set allowip='" & Mid(common.sComputerIP, 2) & "',lastlogindt=0 where userid='u1'")
        TryLogin("u1", "Secret#2026")
        Assert.Equal(0, CInt(Query("select lastlogindt from std10 where userid='u1'")))

        TryLogin("u2", "whatever")
        Assert.Equal(0, CInt(Query("select count(*) from stl06 where userid='u2'")))
    End Sub

    ''' <summary>
    ''' Delete-then-insert gives every run the same row: errcnt 0, lastlogindt 0 and password
    ''' Secret#2026.
    ''' </summary>
    Private Shared Sub AddUser(lUser As String)
        Query("delete from std10 where userid='" & lUser & "'")
        Query("insert into std10 (userid,username,pwd,pwdtip,adnm,orgid,email,status,startfunid,lmtdate,errcnt,lastlogindt,lastlogintime,lastip,cerkey,wrktext) values " &
              "('" & lUser & "',N'使用者" & lUser & "','" & common.getQxeEncode(20, "Secret#2026") & "','','','A01','',0,'',0,0,0,0,'','','')")
    End Sub

    ' 預設 pwdtime=3: 連續第三次密碼錯誤 errcnt 加一, 之後正確密碼也鎖定到等待時間 (pwdwait) 過後
    <Fact>
    Public Sub ThirdWrongPasswordLocksTheAccountUntilTheWait()
        AddUser("u4")
        ' All three wrong tries go through one form. After the third, errcnt is 1, not 3.
        Dim lForm As valsaNor = TryLogin("u4", "wrong-1")
        LoginAgain(lForm, "wrong-2")
        LoginAgain(lForm, "wrong-3")
        Assert.Equal(1, CInt(Query("select errcnt from std10 where userid='u4'")))
        LoginAgain(lForm, "Secret#2026")
        Assert.Contains("該帳號暫時鎖定中", LastBoxes)
        Assert.Equal(1, CInt(Query("select errcnt from std10 where userid='u4'")))
        ' 等待時間已過: 計數檔的時間改為現在之前
        Dim lWrk As String = common.getWorkPath() & "login" & Format(common.sUnitMode, "") & "u4.wrk"
        ' The first five characters, the count, are kept. The rest becomes Now.Ticks - 1, one tick
        ' in the past, so the next login finds the wait over.
        File.WriteAllText(lWrk, Left(File.ReadAllText(lWrk), 5) & Format(Now.Ticks - 1, ""))
        LoginAgain(lForm, "Secret#2026")
        Assert.Equal(0, CInt(Query("select errcnt from std10 where userid='u4'")))
    End Sub

    ' 三位使用者先後登入, 下次啟動列出三位, 最後一位在前, 再登入者只列一次 (代號相含者不算重複); 勾選時桌面有系統名稱的捷徑
    <Fact>
    Public Sub LastUsersListKeepsEveryUserLastFirst()
        ' u5 is a prefix of both u51 and u52. The logins run u51, u5, u52, u5, so the expected
        ' list is u5, u52, u51: three entries with u5 once, at the front.
        AddUser("u51") : AddUser("u52") : AddUser("u5")
        Dim lForm As valsaNor = TryLogin("u51", "Secret#2026", lShortcut:=True)
        ' The shortcut file is named after the selected system text with ".LNK". It is deleted
        ' after the check so it does not stay on the desktop.
        Dim lLnk As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), lForm.sysList.Text & ".LNK")
        Assert.Contains("TargetPath=" & System.Windows.Forms.Application.ExecutablePath, File.ReadAllText(lLnk))
        File.Delete(lLnk)
        ' lSameDir keeps the directory of the first login, so all four logins write to the same
        ' garvavan.log.
        TryLogin("u5", "Secret#2026", lSameDir:=True)
        TryLogin("u52", "Secret#2026", lSameDir:=True)
        TryLogin("u5", "Secret#2026", lSameDir:=True)
        lForm = New valsaNor
        lForm.valsaNor_Load(lForm, EventArgs.Empty)
        Assert.Equal(3, lForm.userid.Items.Count)
        ' Only the prefix up to "-" is checked, because each item holds more text after the user
        ' id.
        Assert.StartsWith("u5-", lForm.userid.Items(0))
        Assert.StartsWith("u52-", lForm.userid.Items(1))
    End Sub

    <Fact>
    Public Sub PasswordTipShowsTheUsersTip()
        ' The form is never loaded. Only userid is set before the tip handler runs, so the tip
        ' comes from the std10 row for u3.
        Query("delete from std10 where userid='u3'")
        Query("insert into std10 (userid,username,pwd,pwdtip,adnm,status) values ('u3',N'李四','x',N'小狗的名字','',0)")
        Dim lForm As New valsaNor
        lForm.userid.Text = "u3"
        Dim lShown As String = Boxes(Sub() GetType(valsaNor).GetMethod("cmdToolTip_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lForm, {lForm, EventArgs.Empty}))
        Assert.Contains("小狗的名字", lShown)
    End Sub
End Class
