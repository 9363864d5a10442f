Imports System.Data.SqlClient
Imports System.Reflection
Imports garvavan.ap

' 主目錄: 系統目錄 (std01), 我的最愛 (stl25), 程式庫 (stv01) 的程式啟動, 未讀訊息
Public Class MenuTests
    Const Menu As String = "10|sys|統計資料庫系統|||||||1||||!70|m2|資料查詢|||||||2||||!10|q|資料查詢|||||||0||||!80|sd9000t|查詢作業一|||||||0||||!80|sd2000q|查詢作業二|||||||0||||!10|r|報表作業|||||||0||||!"

    Private Shared Sub Seed(lUser As String, Optional lMenu As String = Menu)
        LoginTests.Query("delete from std10 where userid='" & lUser & "'; delete from stl25 where userid='" & lUser & "'; delete from std01 where funid='m9'; delete from stv01 where pgmid='sd9000t'")
        LoginTests.Query("insert into std10 (userid,username,pwd,adnm,orgid,email,status,startfunid,lmtdate,errcnt,lastlogindt,lastlogintime,lastip,cerkey,wrktext) values " &
              "('" & lUser & "',N'測試','" & common.getQxeEncode(20, "Pwd#2026") & "','','A01','" & lUser & "@mail.test',0,'m9',0,0,0,0,'','','')")
        LoginTests.Query("insert into std01 (funid,content) values ('m9',N'{33SSP" & Format(lMenu.Length, "000") & lMenu & "')")
    End Sub

    Friend Shared Sub Click(lMenu As garvavanMenu, lIdx As Integer)
        Dim lCmd As Object = lMenu.mainFlow.Controls("maincmd" & lIdx)
        GetType(garvavanMenu).GetMethod("mainCmd1_MouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lMenu, {lCmd, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, 0, 0, 0)})
    End Sub

    ' 程式庫 (stv01) 存入 tests/storeprog 的 sd9000t, 啟動時寫入 lMark
    Private Shared Sub Store(lMark As String)
        Using lConn As New SqlConnection(LoginTests.Conn), lComm As New SqlCommand("insert into stv01 (pgmid,ver,content1) values ('sd9000t','2',@c)", lConn)
            lComm.Parameters.Add("@c", SqlDbType.Image).Value = File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../storeprog/bin/Debug/sd9000t.exe"))
            lConn.Open()
            lComm.ExecuteNonQuery()
        End Using
        File.Delete(lMark)
    End Sub

    Private Shared Function Started(lMark As String) As String
        For i = 1 To 50
            If File.Exists(lMark) Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Return File.ReadAllText(lMark)
    End Function

    Private Shared Sub Invoke(lMenu As garvavanMenu, lName As String, Optional lCurIdx As Integer = 0)
        If lCurIdx > 0 Then lMenu.gCurIdx = lCurIdx
        GetType(garvavanMenu).GetMethod(lName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lMenu, {lMenu, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub SystemMenuAndFavouritesAreKeptPerUser()
        Seed("m1")
        Dim lMenu As garvavanMenu = LoginTests.TryLogin("m1", "Pwd#2026").loginMenu
        Assert.True(lMenu.Visible)
        Assert.Equal("資料查詢", lMenu.mainFlow.Controls("maincmd2").Text)
        Click(lMenu, 2)
        Assert.Equal("查詢作業一", lMenu.mainFlow.Controls("maincmd16").Text)
        Assert.Equal("查詢作業二", lMenu.mainFlow.Controls("maincmd17").Text)
        Invoke(lMenu, "insFacor_Click", 17)
        Invoke(lMenu, "insFacor_Click", 16)
        Invoke(lMenu, "cmdEnd_Click")
        Assert.Equal("", common.sUserid)
        Assert.Contains("FAV", CStr(LoginTests.Query("select content1 from stl25 where userid='m1' and funid='menu'")))

        lMenu = LoginTests.TryLogin("m1", "Pwd#2026").loginMenu
        Assert.Equal("查詢作業二", lMenu.mainFlow.Controls("maincmd16").Text)
        Assert.Equal("查詢作業一", lMenu.mainFlow.Controls("maincmd17").Text)
        ' 第二次儲存以主鍵 (sp_helpindex) 更新原有的設定列
        Invoke(lMenu, "delFavor_Click", 16)
        Invoke(lMenu, "cmdEnd_Click")
        Assert.Equal(1, CInt(LoginTests.Query("select count(*) from stl25 where userid='m1' and funid='menu'")))
        Dim lSaved As String = CStr(LoginTests.Query("select content1 from stl25 where userid='m1' and funid='menu'"))
        Assert.DoesNotContain("sd2000q", lSaved)
        Assert.Contains("sd9000t", lSaved)
    End Sub

    <Fact>
    Public Sub UnreadCountShowsAndProgramIsFetchedFromTheStoreAndStarted()
        Seed("m2")
        Dim lMark As String = Path.Combine(Path.GetTempPath(), "sd9000t.txt")
        Store(lMark)
        LoginTests.Query("delete from stn11 where recmail='m2'; insert into stn11 (senddt,sendtime,sendseq,sendkind,sendmark,sendid,recmail,subject,retdt) values (" & common.getNowDate() & ",235959,7,1,1,'m1','m2',N'通知',0)")
        Dim lMenu As garvavanMenu = LoginTests.TryLogin("m2", "Pwd#2026").loginMenu
        Assert.Contains("未讀訊息 1 筆", lMenu.sendMsg.Text)
        Click(lMenu, 2)
        Click(lMenu, 16)
        Assert.Contains("sd9000t.exe ifile=", Started(lMark))
        ' 其他類別的項目 (如 30) 以其程式代號及參數啟動
        Seed("m2", Replace(Menu, "80|sd9000t|", "30|" & Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../storeprog/bin/Debug/sd9000t.exe")) & "|"))
        File.Delete(lMark)
        lMenu = LoginTests.TryLogin("m2", "Pwd#2026").loginMenu
        Click(lMenu, 2)
        Click(lMenu, 16)
        Assert.Contains("sd9000t.exe ifile=", Started(lMark))
    End Sub

    <Fact>
    Public Sub SubMenuShowsItsLastEntry()
        Seed("m3", Replace(Menu, "10|r|報表作業|||||||0||||!", ""))
        Dim lMenu As garvavanMenu = LoginTests.TryLogin("m3", "Pwd#2026").loginMenu
        Click(lMenu, 2)
        Assert.Equal("查詢作業二", lMenu.mainFlow.Controls("maincmd17").Text)
        ' 超過 31 項的子目錄: 顯示前 31 項, 目錄仍可使用
        Dim lLong As String = Replace(Menu, "10|r|報表作業|||||||0||||!", "")
        For i = 1 To 32
            lLong &= "80|p" & i & "|項目" & i & "|||||||0||||!"
        Next
        Seed("m3", lLong)
        lMenu = LoginTests.TryLogin("m3", "Pwd#2026").loginMenu
        Click(lMenu, 2)
        Assert.True(lMenu.mainFlow.Enabled)
        Assert.Equal("項目29", lMenu.mainFlow.Controls("maincmd46").Text)
    End Sub

    <Fact>
    Public Sub FavouriteKeepsTheEntrysParameters()
        Seed("m4", Replace(Menu, "sd2000q", "sd2000q job=chart"))
        Dim lMenu As garvavanMenu = LoginTests.TryLogin("m4", "Pwd#2026").loginMenu
        Click(lMenu, 2)
        Invoke(lMenu, "insFacor_Click", 16)
        Invoke(lMenu, "insFacor_Click", 17)
        Invoke(lMenu, "cmdEnd_Click")
        lMenu = LoginTests.TryLogin("m4", "Pwd#2026").loginMenu
        ' 移除前面的最愛, 後面的最愛移前仍帶自己的參數
        Invoke(lMenu, "delFavor_Click", 16)
        Invoke(lMenu, "cmdEnd_Click")
        lMenu = LoginTests.TryLogin("m4", "Pwd#2026").loginMenu
        Assert.Equal("sd2000q", lMenu.pForm.curPgmid(16).pgmid)
        Assert.EndsWith(" job=chart", lMenu.pForm.curPgmid(16).parm)
    End Sub

    ' 雙擊使用者名稱: 輸入程式代號及參數, 如目錄 80 類別自程式庫取得後執行; 未輸入則不執行, 也無訊息
    <Fact>
    Public Sub RunByIdStartsTheStoredProgram()
        Seed("m5")
        Dim lMark As String = Path.Combine(Path.GetTempPath(), "sd9000t.txt")
        Store(lMark)
        Dim lMenu As garvavanMenu = LoginTests.TryLogin("m5", "Pwd#2026").loginMenu
        For Each lAnswer In {"", "sd9000t job=info"}
            DialogTests.WhenShown(Of System.Windows.Forms.Form)(Sub(lBox)
                                                                   lBox.Controls.OfType(Of System.Windows.Forms.TextBox).First.Text = lAnswer
                                                                   lBox.AcceptButton.PerformClick()
                                                               End Sub, True)
            Assert.Equal("", LoginTests.Boxes(Sub() Invoke(lMenu, "username_DoubleClick")))
        Next
        Assert.Contains("sd9000t.exe ifile=", Started(lMark))
    End Sub
End Class
