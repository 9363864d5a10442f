<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sdMailList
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

    '注意:  以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.searchOrg = New garvavan.com.textBox
        Me.searchOrgCmd = New garvavan.com.Button
        Me.label1 = New garvavan.com.Label
        Me.Label10 = New garvavan.com.Label
        Me.selOrg = New garvavan.com.TreeView
        Me.Label4 = New garvavan.com.Label
        Me.Label3 = New garvavan.com.Label
        Me.treeOrg = New garvavan.com.TreeView
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmdRtn = New garvavan.com.Button
        Me.cmdExit = New garvavan.com.Button
        Me.selAllorg = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'searchOrg
        '
        Me.searchOrg.Location = New System.Drawing.Point(71, 12)
        Me.searchOrg.Name = "searchOrg"
        Me.searchOrg.Size = New System.Drawing.Size(133, 22)
        Me.searchOrg.TabIndex = 12
        '
        'searchOrgCmd
        '
        Me.searchOrgCmd.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.searchOrgCmd.Location = New System.Drawing.Point(210, 12)
        Me.searchOrgCmd.Name = "searchOrgCmd"
        Me.searchOrgCmd.Size = New System.Drawing.Size(42, 22)
        Me.searchOrgCmd.TabIndex = 11
        Me.searchOrgCmd.Text = "搜尋"
        Me.searchOrgCmd.UseVisualStyleBackColor = False
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.label1.Location = New System.Drawing.Point(12, 17)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(53, 12)
        Me.label1.TabIndex = 10
        Me.label1.Text = "機關名稱"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label10.Location = New System.Drawing.Point(351, 440)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(149, 12)
        Me.Label10.TabIndex = 23
        Me.Label10.Text = "連續點選二次可刪除該名稱"
        '
        'selOrg
        '
        Me.selOrg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.selOrg.BackColor = System.Drawing.Color.Honeydew
        Me.selOrg.Location = New System.Drawing.Point(322, 64)
        Me.selOrg.Name = "selOrg"
        Me.selOrg.Size = New System.Drawing.Size(263, 362)
        Me.selOrg.TabIndex = 22
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label4.Location = New System.Drawing.Point(322, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(263, 18)
        Me.Label4.TabIndex = 20
        Me.Label4.Text = "已選取之機關名稱"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Location = New System.Drawing.Point(12, 43)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(275, 18)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "請點選機關名稱"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'treeOrg
        '
        Me.treeOrg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeOrg.BackColor = System.Drawing.Color.Honeydew
        Me.treeOrg.LineColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.treeOrg.Location = New System.Drawing.Point(12, 64)
        Me.treeOrg.Name = "treeOrg"
        Me.treeOrg.Size = New System.Drawing.Size(275, 401)
        Me.treeOrg.TabIndex = 18
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label5.Location = New System.Drawing.Point(283, 203)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(42, 27)
        Me.Label5.TabIndex = 21
        Me.Label5.Text = ">>"
        '
        'cmdRtn
        '
        Me.cmdRtn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRtn.Location = New System.Drawing.Point(461, 9)
        Me.cmdRtn.Name = "cmdRtn"
        Me.cmdRtn.Size = New System.Drawing.Size(53, 24)
        Me.cmdRtn.TabIndex = 25
        Me.cmdRtn.Text = "傳回"
        Me.cmdRtn.UseVisualStyleBackColor = False
        '
        'cmdExit
        '
        Me.cmdExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdExit.Location = New System.Drawing.Point(520, 9)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(52, 24)
        Me.cmdExit.TabIndex = 24
        Me.cmdExit.Text = "取消"
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'selAllorg
        '
        Me.selAllorg.AutoSize = True
        Me.selAllorg.Location = New System.Drawing.Point(288, 16)
        Me.selAllorg.Name = "selAllorg"
        Me.selAllorg.Size = New System.Drawing.Size(96, 16)
        Me.selAllorg.TabIndex = 26
        Me.selAllorg.Text = "顯示所有機關"
        Me.selAllorg.UseVisualStyleBackColor = True
        '
        'sdMailList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Azure
        Me.ClientSize = New System.Drawing.Size(597, 477)
        Me.Controls.Add(Me.selAllorg)
        Me.Controls.Add(Me.cmdRtn)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.selOrg)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.treeOrg)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.searchOrg)
        Me.Controls.Add(Me.searchOrgCmd)
        Me.Controls.Add(Me.label1)
        Me.Name = "sdMailList"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "各單位電子郵件清單"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents searchOrg As garvavan.com.textBox
    Friend WithEvents searchOrgCmd As garvavan.com.Button
    Friend WithEvents label1 As garvavan.com.Label
    Friend WithEvents Label10 As garvavan.com.Label
    Friend WithEvents selOrg As garvavan.com.TreeView
    Friend WithEvents Label4 As garvavan.com.Label
    Friend WithEvents Label3 As garvavan.com.Label
    Friend WithEvents treeOrg As garvavan.com.TreeView
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmdRtn As garvavan.com.Button
    Friend WithEvents cmdExit As garvavan.com.Button
    Friend WithEvents selAllorg As System.Windows.Forms.CheckBox

End Class
