Imports garvavan.ap

' 登入畫面: 系統清單 (statislist.xml) 及使用者清單 (garvavan.log)
Public Class LoginFormTests
    <Fact>
    Public Sub LoadListsSystemsAndLastUser()
        ' Each run gets its own uniquely named temp directory, so the form sees only the two files
        ' written below.
        Dim lDir As String = Path.Combine(Path.GetTempPath(), "login" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(lDir)
        File.WriteAllText(Path.Combine(lDir, "statislist.xml"), "<?xml version=""1.0"" encoding=""utf-8""?><statislist>" &
            "<dbconfig><sys>甲系統</sys><mode>1</mode><con>Data Source=127.0.0.1,14330;Encrypt=false</con><subfile></subfile><uid>sa</uid><pwd>x</pwd></dbconfig>" &
            "<dbconfig><sys>乙系統</sys><mode>1</mode><con>Data Source=127.0.0.1,14330;Encrypt=false</con><subfile>b</subfile><uid>sa</uid><pwd>x</pwd></dbconfig></statislist>")
        ' The log names 乙系統 as the system and bob as the user, with bob appearing twice among the
        ' uid entries. The asserts expect the second system with its subfile "b", and exactly two
        ' users, alice and bob.
        File.WriteAllText(Path.Combine(lDir, "garvavan.log"), " sys=乙系統  uid=bob  uid00=bob  uid01=alice ")
        Dim lOld As String = CurDir()
        ' The form reads statislist.xml and garvavan.log from the current directory. The Finally
        ' block restores the previous directory even when an assert throws.
        ChDir(lDir)
        Try
            Using lForm As New valsaNor
                lForm.valsaNor_Load(lForm, EventArgs.Empty)
                Assert.Equal(2, lForm.sysList.Items.Count)
                Assert.Equal("乙系統", lForm.sysList.Text)
                Assert.Equal("b", lForm.curDb.subfile)
                ' Items are sorted before the comparison, so the test does not depend on the order
                ' in which the form fills the list.
                Assert.Equal({"alice", "bob"}, lForm.userid.Items.Cast(Of Object).Select(Function(x) CStr(x)).OrderBy(Function(x) x).ToArray)
                Assert.Equal("bob", lForm.userid.Text)
            End Using
        Finally
            ChDir(lOld)
        End Try
    End Sub
End Class
