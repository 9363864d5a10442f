''' <summary>
''' 系統資訊視窗 (stdForm.sysInfo_Click): 顯示 helpMsg。
''' </summary>
Public Class helpForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set by the caller before the form is shown; an empty default shows a blank box.
    ''' </summary>
    Public helpMsg As String = ""
    Dim msgText As New textBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill}
    Dim cmdExit As New Button With {.Text = "離開", .Dock = DockStyle.Bottom}

    Public Sub New()
        Me.Text = "系統資訊"
        Me.Size = New Size(520, 360)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Controls.Add(msgText)
        Me.Controls.Add(cmdExit)
        AddHandler cmdExit.Click, Sub() Me.Close()
    End Sub

    ''' <summary>
    ''' The text is copied at Shown rather than in New, so a helpMsg assigned after construction
    ''' still appears.
    ''' </summary>
    Private Sub helpForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        msgText.Text = helpMsg
        msgText.SelectionLength = 0
    End Sub
End Class
