''' <summary>
''' 程式登入視窗 (common.sysInit): 輸入使用者代號及密碼, 驗證通過時 sLoginMark = 1。
''' </summary>
Public Class syslogin
    Inherits System.Windows.Forms.Form
    Friend WithEvents userid As New textBox With {.Location = New Point(90, 12), .Width = 180}
    Friend WithEvents qxe As New textBox With {.Location = New Point(90, 42), .Width = 180, .UseSystemPasswordChar = True}
    Friend WithEvents fpgmid As New textBox With {.Location = New Point(90, 72), .Width = 180, .ReadOnly = True}
    Friend WithEvents errMsg As New Label With {.Location = New Point(12, 102), .Size = New Size(260, 20), .ForeColor = Color.Red}
    Friend WithEvents cmdOk As New Button With {.Text = "登入", .Location = New Point(90, 128)}
    Friend WithEvents cmdExit As New Button With {.Text = "離開", .Location = New Point(180, 128)}

    ''' <summary>
    ''' AcceptButton and CancelButton make Enter run cmdOk_Click and Esc run cmdExit_Click.
    ''' </summary>
    Public Sub New()
        Me.Text = "系統登入"
        Me.ClientSize = New Size(290, 165)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.AcceptButton = cmdOk
        Me.CancelButton = cmdExit
        Me.Controls.AddRange({New Label With {.Text = "使用者", .Location = New Point(12, 15), .AutoSize = True},
                              New Label With {.Text = "密碼", .Location = New Point(12, 45), .AutoSize = True},
                              New Label With {.Text = "程式", .Location = New Point(12, 75), .AutoSize = True},
                              userid, qxe, fpgmid, errMsg, cmdOk, cmdExit})
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        Dim lDt As DataTable
        errMsg.Text = ""
        ' Only a row whose status is 0 can match; the trimmed user id goes in as parameter @p0,
        ' while the table name comes from gd10.
        lDt = comDB.tableOpenParm(1, "select * from " & gd10 & " where userid=@p0 and status=0", Trim(userid.Text))
        ' OrElse stops before Rows(0) is read when nothing matched; a result of 0 from getCheckQxe
        ' means the password is rejected, and & "" turns a null column into an empty string before
        ' Trim.
        If lDt.Rows.Count = 0 OrElse getCheckQxe(1, Trim(userid.Text), Trim(lDt.Rows(0)("pwd") & ""), qxe.Text, Trim(lDt.Rows(0)("adnm") & "")) = 0 Then
            errMsg.Text = "使用者代號或密碼錯誤"
            qxe.Text = ""
            Exit Sub
        End If
        ' The session values all come from the first matching row.
        sUserid = Trim(userid.Text)
        sorgUserid = sUserid
        sUserName = Trim(lDt.Rows(0)("username") & "")
        sUserOrg = Trim(lDt.Rows(0)("orgid") & "")
        sUserMail = Trim(lDt.Rows(0)("email") & "")
        sLoginMark = 1
        qxe.Text = ""
        ' The form is hidden rather than closed, so the object stays usable; callers learn the
        ' outcome from sLoginMark.
        Me.Hide()
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        ' Leaving sets no global, so sLoginMark keeps whatever value it had.
        Me.Hide()
    End Sub
End Class
