<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sdAttach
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
        Me.treeAttach = New TreeView
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.delBtn = New System.Windows.Forms.Button
        Me.addBtn = New System.Windows.Forms.Button
        Me.cmdRtn = New System.Windows.Forms.Button
        Me.cmdExit = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'treeAttach
        '
        Me.treeAttach.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeAttach.Location = New System.Drawing.Point(12, 49)
        Me.treeAttach.Name = "treeAttach"
        Me.treeAttach.Size = New System.Drawing.Size(342, 243)
        Me.treeAttach.TabIndex = 0
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'delBtn
        '
        Me.delBtn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.delBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.delBtn.ForeColor = System.Drawing.Color.Red
        Me.delBtn.Location = New System.Drawing.Point(99, 19)
        Me.delBtn.Name = "delBtn"
        Me.delBtn.Size = New System.Drawing.Size(82, 24)
        Me.delBtn.TabIndex = 21
        Me.delBtn.Text = "刪除檔案"
        Me.delBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.delBtn.UseVisualStyleBackColor = False
        '
        'addBtn
        '
        Me.addBtn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.addBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.addBtn.ForeColor = System.Drawing.Color.Blue
        Me.addBtn.Location = New System.Drawing.Point(12, 19)
        Me.addBtn.Name = "addBtn"
        Me.addBtn.Size = New System.Drawing.Size(81, 24)
        Me.addBtn.TabIndex = 20
        Me.addBtn.Text = "選取檔案"
        Me.addBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.addBtn.UseVisualStyleBackColor = False
        '
        'cmdRtn
        '
        Me.cmdRtn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdRtn.Location = New System.Drawing.Point(185, 19)
        Me.cmdRtn.Name = "cmdRtn"
        Me.cmdRtn.Size = New System.Drawing.Size(53, 24)
        Me.cmdRtn.TabIndex = 19
        Me.cmdRtn.Text = "傳回"
        Me.cmdRtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdRtn.UseVisualStyleBackColor = False
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdExit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdExit.Location = New System.Drawing.Point(244, 19)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(62, 24)
        Me.cmdExit.TabIndex = 18
        Me.cmdExit.Text = "取消"
        Me.cmdExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'sdAttach
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LemonChiffon
        Me.ClientSize = New System.Drawing.Size(366, 304)
        Me.Controls.Add(Me.delBtn)
        Me.Controls.Add(Me.addBtn)
        Me.Controls.Add(Me.cmdRtn)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.treeAttach)
        Me.Name = "sdAttach"
        Me.ShowInTaskbar = False
        Me.Text = "附件檔選取處理[SDAttach]"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents treeAttach As TreeView
    Friend WithEvents cmdRtn As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents addBtn As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents delBtn As System.Windows.Forms.Button
End Class
