<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class moveObj
  Inherits System.Windows.Forms.UserControl

  'UserControl 覆寫 Dispose 以清除元件清單。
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
    Me.mark8 = New System.Windows.Forms.Button()
    Me.mark7 = New System.Windows.Forms.Button()
    Me.mark6 = New System.Windows.Forms.Button()
    Me.mark5 = New System.Windows.Forms.Button()
    Me.mark4 = New System.Windows.Forms.Button()
    Me.mark3 = New System.Windows.Forms.Button()
    Me.mark2 = New System.Windows.Forms.Button()
    Me.Mark1 = New System.Windows.Forms.Button()
    Me.moveText = New garvavan.com.textBox()
    Me.SuspendLayout()
    '
    'mark8
    '
    Me.mark8.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.mark8.BackColor = System.Drawing.Color.Transparent
    Me.mark8.Cursor = System.Windows.Forms.Cursors.SizeNWSE
    Me.mark8.FlatAppearance.BorderColor = System.Drawing.Color.Blue
    Me.mark8.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Red
    Me.mark8.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Red
    Me.mark8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.mark8.Location = New System.Drawing.Point(277, 53)
    Me.mark8.Name = "mark8"
    Me.mark8.Size = New System.Drawing.Size(6, 6)
    Me.mark8.TabIndex = 24
    Me.mark8.UseVisualStyleBackColor = False
    '
    'mark7
    '
    Me.mark7.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.mark7.BackColor = System.Drawing.Color.Transparent
    Me.mark7.Cursor = System.Windows.Forms.Cursors.SizeWE
    Me.mark7.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.mark7.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
    Me.mark7.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
    Me.mark7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.mark7.Location = New System.Drawing.Point(277, 27)
    Me.mark7.Name = "mark7"
    Me.mark7.Size = New System.Drawing.Size(6, 6)
    Me.mark7.TabIndex = 23
    Me.mark7.UseVisualStyleBackColor = False
    '
    'mark6
    '
    Me.mark6.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.mark6.BackColor = System.Drawing.Color.Transparent
    Me.mark6.Cursor = System.Windows.Forms.Cursors.SizeNESW
    Me.mark6.FlatAppearance.BorderColor = System.Drawing.Color.Blue
    Me.mark6.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.mark6.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.mark6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.mark6.Location = New System.Drawing.Point(277, 0)
    Me.mark6.Name = "mark6"
    Me.mark6.Size = New System.Drawing.Size(6, 6)
    Me.mark6.TabIndex = 22
    Me.mark6.UseVisualStyleBackColor = False
    '
    'mark5
    '
    Me.mark5.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.mark5.BackColor = System.Drawing.Color.Transparent
    Me.mark5.Cursor = System.Windows.Forms.Cursors.SizeNS
    Me.mark5.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.mark5.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Red
    Me.mark5.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Red
    Me.mark5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.mark5.Location = New System.Drawing.Point(140, 55)
    Me.mark5.Name = "mark5"
    Me.mark5.Size = New System.Drawing.Size(6, 6)
    Me.mark5.TabIndex = 21
    Me.mark5.UseVisualStyleBackColor = False
    '
    'mark4
    '
    Me.mark4.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.mark4.BackColor = System.Drawing.Color.Transparent
    Me.mark4.Cursor = System.Windows.Forms.Cursors.SizeNS
    Me.mark4.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.mark4.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.mark4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.mark4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.mark4.Location = New System.Drawing.Point(140, 0)
    Me.mark4.Name = "mark4"
    Me.mark4.Size = New System.Drawing.Size(6, 6)
    Me.mark4.TabIndex = 20
    Me.mark4.UseVisualStyleBackColor = False
    '
    'mark3
    '
    Me.mark3.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.mark3.BackColor = System.Drawing.Color.Transparent
    Me.mark3.Cursor = System.Windows.Forms.Cursors.SizeNESW
    Me.mark3.FlatAppearance.BorderColor = System.Drawing.Color.Blue
    Me.mark3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Red
    Me.mark3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Red
    Me.mark3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.mark3.Location = New System.Drawing.Point(1, 55)
    Me.mark3.Name = "mark3"
    Me.mark3.Size = New System.Drawing.Size(6, 6)
    Me.mark3.TabIndex = 19
    Me.mark3.UseVisualStyleBackColor = False
    '
    'mark2
    '
    Me.mark2.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.mark2.BackColor = System.Drawing.Color.Transparent
    Me.mark2.Cursor = System.Windows.Forms.Cursors.SizeWE
    Me.mark2.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.mark2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
    Me.mark2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
    Me.mark2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.mark2.Location = New System.Drawing.Point(0, 28)
    Me.mark2.Name = "mark2"
    Me.mark2.Size = New System.Drawing.Size(6, 6)
    Me.mark2.TabIndex = 18
    Me.mark2.UseVisualStyleBackColor = False
    '
    'Mark1
    '
    Me.Mark1.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.Mark1.BackColor = System.Drawing.Color.Transparent
    Me.Mark1.Cursor = System.Windows.Forms.Cursors.SizeNWSE
    Me.Mark1.FlatAppearance.BorderColor = System.Drawing.Color.Blue
    Me.Mark1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.Mark1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.Mark1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.Mark1.Location = New System.Drawing.Point(0, 0)
    Me.Mark1.Name = "Mark1"
    Me.Mark1.Size = New System.Drawing.Size(6, 6)
    Me.Mark1.TabIndex = 17
    Me.Mark1.UseVisualStyleBackColor = False
    '
    'moveText
    '
    Me.moveText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.moveText.BackColor = System.Drawing.Color.Ivory
    Me.moveText.Enabled = False
    Me.moveText.Location = New System.Drawing.Point(13, 12)
    Me.moveText.Multiline = True
    Me.moveText.Name = "moveText"
    Me.moveText.Size = New System.Drawing.Size(241, 41)
    Me.moveText.TabIndex = 26
    Me.moveText.Visible = False
    '
    'moveObj
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.Color.Honeydew
    Me.Controls.Add(Me.moveText)
    Me.Controls.Add(Me.mark8)
    Me.Controls.Add(Me.mark7)
    Me.Controls.Add(Me.mark6)
    Me.Controls.Add(Me.mark5)
    Me.Controls.Add(Me.mark4)
    Me.Controls.Add(Me.mark3)
    Me.Controls.Add(Me.mark2)
    Me.Controls.Add(Me.Mark1)
    Me.Cursor = System.Windows.Forms.Cursors.SizeAll
    Me.Name = "moveObj"
    Me.Size = New System.Drawing.Size(290, 66)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents mark8 As System.Windows.Forms.Button
  Friend WithEvents mark7 As System.Windows.Forms.Button
  Friend WithEvents mark6 As System.Windows.Forms.Button
  Friend WithEvents mark5 As System.Windows.Forms.Button
  Friend WithEvents mark4 As System.Windows.Forms.Button
  Friend WithEvents mark3 As System.Windows.Forms.Button
  Friend WithEvents mark2 As System.Windows.Forms.Button
  Friend WithEvents Mark1 As System.Windows.Forms.Button
  Friend WithEvents moveText As garvavan.com.textBox

End Class
