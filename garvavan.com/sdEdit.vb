''' <summary>
''' Modal editor for one string: editText loads it into content1, formats it through sdContent and
''' shows the form, returning the edited text only if cmdRtn closed it and otherwise the input
''' unchanged. Both buttons use Hide rather than Close, so the form can be reused.
''' </summary>
Public Class sdEdit
    Dim rtnMark As Integer = 0
    Dim gPlus As Integer = 0
    Dim gComSql As sdContent
    Function editText(lKind As Integer, ByRef lSou As String) As String
        On Error Resume Next
        ' Reset on every call so a confirm from an earlier session cannot leak into this one; if
        ' the dialog is skipped, the flag stays 0 and lSou is returned.
        rtnMark = 0
        Select Case lKind

        End Select
        If gComSql Is Nothing Then gComSql = New sdContent
        If String.IsNullOrEmpty(lSou) = True Then lSou = ""
        content1.Text = lSou
        gComSql.formatContent(2, content1)
        If sshowMsg = 0 Then Me.ShowDialog()
        If rtnMark = 1 Then
            editText = content1.Text
        Else
            editText = lSou
        End If
    End Function
    Private Sub cmdRtn_Click(sender As Object, e As EventArgs) Handles cmdRtn.Click
        rtnMark = 1
        Me.Hide()
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        rtnMark = 0
        Me.Hide()
    End Sub

    Private Sub btnReFmt_Click(sender As Object, e As EventArgs) Handles btnReFmt.Click
        gComSql.formatContent(2, content1)
    End Sub

    Private Sub lineMk_CheckedChanged(sender As Object, e As EventArgs) Handles lineMk.CheckedChanged
        content1.WordWrap = lineMk.Checked
    End Sub
End Class
