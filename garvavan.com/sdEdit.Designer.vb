<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sdEdit
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnReFmt = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.cmdRtn = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.content1 = New System.Windows.Forms.RichTextBox()
        Me.lineMk = New checkBox()
        Me.SuspendLayout()
        '
        'btnReFmt
        '
        Me.btnReFmt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReFmt.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.btnReFmt.Location = New System.Drawing.Point(609, 3)
        Me.btnReFmt.Name = "btnReFmt"
        Me.btnReFmt.Size = New System.Drawing.Size(42, 23)
        Me.btnReFmt.TabIndex = 57
        Me.btnReFmt.Text = "重整"
        Me.ToolTip1.SetToolTip(Me.btnReFmt, "重新編排縮排版面")
        Me.btnReFmt.UseVisualStyleBackColor = False
        '
        'cmdExit
        '
        Me.cmdExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdExit.Location = New System.Drawing.Point(697, 3)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(42, 23)
        Me.cmdExit.TabIndex = 3
        Me.cmdExit.Text = "取消"
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'cmdRtn
        '
        Me.cmdRtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRtn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdRtn.Location = New System.Drawing.Point(653, 3)
        Me.cmdRtn.Name = "cmdRtn"
        Me.cmdRtn.Size = New System.Drawing.Size(42, 23)
        Me.cmdRtn.TabIndex = 2
        Me.cmdRtn.Text = "傳回"
        Me.cmdRtn.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label2.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Blue
        Me.Label2.Location = New System.Drawing.Point(1, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(21, 429)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "內容"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'content1
        '
        Me.content1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.content1.BackColor = System.Drawing.Color.White
        Me.content1.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.content1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.content1.Location = New System.Drawing.Point(23, 32)
        Me.content1.Name = "content1"
        Me.content1.Size = New System.Drawing.Size(723, 429)
        Me.content1.TabIndex = 0
        Me.content1.Text = ""
        '
        'lineMk
        '
        Me.lineMk.AutoSize = True
        Me.lineMk.Checked = True
        Me.lineMk.CheckState = System.Windows.Forms.CheckState.Checked
        Me.lineMk.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lineMk.Location = New System.Drawing.Point(400, 7)
        Me.lineMk.Name = "lineMk"
        Me.lineMk.Size = New System.Drawing.Size(72, 16)
        Me.lineMk.TabIndex = 80
        Me.lineMk.Text = "自動換行"
        Me.lineMk.UseVisualStyleBackColor = True
        '
        'sdEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Cornsilk
        Me.ClientSize = New System.Drawing.Size(747, 463)
        Me.Controls.Add(Me.lineMk)
        Me.Controls.Add(Me.btnReFmt)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdRtn)
        Me.Controls.Add(Me.content1)
        Me.Controls.Add(Me.Label2)
        Me.Name = "sdEdit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "內容編輯處理[sdEdit]"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents content1 As System.Windows.Forms.RichTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdRtn As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnReFmt As System.Windows.Forms.Button
    Friend WithEvents lineMk As checkBox
End Class
