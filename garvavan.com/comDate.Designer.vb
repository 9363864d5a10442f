<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class comDate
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dateCancel = New System.Windows.Forms.Label()
        Me.curDate = New System.Windows.Forms.Label()
        Me.clearDate = New System.Windows.Forms.Label()
        Me.setToday = New System.Windows.Forms.Label()
        Me.dateGrid1 = New DataGridView()
        Me.vmon = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vWeek7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vWeek1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vWeek2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vWeek3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vWeek4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vWeek5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vWeek6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label1 = New Label()
        Me.Label2 = New Label()
        Me.nextYear = New System.Windows.Forms.Label()
        Me.curYear = New System.Windows.Forms.Label()
        Me.prvYear = New System.Windows.Forms.Label()
        CType(Me.dateGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dateCancel
        '
        Me.dateCancel.AutoSize = True
        Me.dateCancel.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dateCancel.ForeColor = System.Drawing.Color.Purple
        Me.dateCancel.Location = New System.Drawing.Point(188, 1)
        Me.dateCancel.Name = "dateCancel"
        Me.dateCancel.Size = New System.Drawing.Size(33, 15)
        Me.dateCancel.TabIndex = 16
        Me.dateCancel.Text = "取消"
        '
        'curDate
        '
        Me.curDate.AutoSize = True
        Me.curDate.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.curDate.ForeColor = System.Drawing.Color.Blue
        Me.curDate.Location = New System.Drawing.Point(7, 4)
        Me.curDate.Name = "curDate"
        Me.curDate.Size = New System.Drawing.Size(129, 12)
        Me.curDate.TabIndex = 15
        Me.curDate.Text = "101年4月25日 星期三"
        '
        'clearDate
        '
        Me.clearDate.AutoSize = True
        Me.clearDate.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.clearDate.ForeColor = System.Drawing.Color.Fuchsia
        Me.clearDate.Location = New System.Drawing.Point(152, 1)
        Me.clearDate.Name = "clearDate"
        Me.clearDate.Size = New System.Drawing.Size(33, 15)
        Me.clearDate.TabIndex = 14
        Me.clearDate.Text = "清空"
        '
        'setToday
        '
        Me.setToday.AutoSize = True
        Me.setToday.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.setToday.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.setToday.Location = New System.Drawing.Point(188, 23)
        Me.setToday.Name = "setToday"
        Me.setToday.Size = New System.Drawing.Size(33, 15)
        Me.setToday.TabIndex = 13
        Me.setToday.Text = "今日"
        '
        'dateGrid1
        '
        Me.dateGrid1.AllowUserToAddRows = False
        Me.dateGrid1.AllowUserToDeleteRows = False
        Me.dateGrid1.AllowUserToOrderColumns = True
        Me.dateGrid1.AllowUserToResizeColumns = False
        Me.dateGrid1.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.dateGrid1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dateGrid1.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dateGrid1.BackgroundColor = System.Drawing.SystemColors.Info
        Me.dateGrid1.ColumnHeadersHeight = 20
        Me.dateGrid1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dateGrid1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.vmon, Me.vWeek7, Me.vWeek1, Me.vWeek2, Me.vWeek3, Me.vWeek4, Me.vWeek5, Me.vWeek6})
        Me.dateGrid1.Location = New System.Drawing.Point(5, 43)
        Me.dateGrid1.Name = "dateGrid1"
        Me.dateGrid1.RowHeadersVisible = False
        Me.dateGrid1.RowTemplate.Height = 24
        Me.dateGrid1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dateGrid1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dateGrid1.Size = New System.Drawing.Size(216, 152)
        Me.dateGrid1.TabIndex = 12
        '
        'vmon
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.vmon.DefaultCellStyle = DataGridViewCellStyle2
        Me.vmon.HeaderText = "月份"
        Me.vmon.Name = "vmon"
        Me.vmon.ReadOnly = True
        Me.vmon.Width = 40
        '
        'vWeek7
        '
        Me.vWeek7.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.Ivory
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.vWeek7.DefaultCellStyle = DataGridViewCellStyle3
        Me.vWeek7.HeaderText = "日"
        Me.vWeek7.Name = "vWeek7"
        Me.vWeek7.ReadOnly = True
        Me.vWeek7.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.vWeek7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.vWeek7.Width = 23
        '
        'vWeek1
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.Ivory
        Me.vWeek1.DefaultCellStyle = DataGridViewCellStyle4
        Me.vWeek1.HeaderText = "一"
        Me.vWeek1.Name = "vWeek1"
        Me.vWeek1.ReadOnly = True
        Me.vWeek1.Width = 23
        '
        'vWeek2
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.Ivory
        Me.vWeek2.DefaultCellStyle = DataGridViewCellStyle5
        Me.vWeek2.HeaderText = "二"
        Me.vWeek2.Name = "vWeek2"
        Me.vWeek2.ReadOnly = True
        Me.vWeek2.Width = 23
        '
        'vWeek3
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.Ivory
        Me.vWeek3.DefaultCellStyle = DataGridViewCellStyle6
        Me.vWeek3.HeaderText = "三"
        Me.vWeek3.Name = "vWeek3"
        Me.vWeek3.ReadOnly = True
        Me.vWeek3.Width = 23
        '
        'vWeek4
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.Ivory
        Me.vWeek4.DefaultCellStyle = DataGridViewCellStyle7
        Me.vWeek4.HeaderText = "四"
        Me.vWeek4.Name = "vWeek4"
        Me.vWeek4.ReadOnly = True
        Me.vWeek4.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.vWeek4.Width = 23
        '
        'vWeek5
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.Ivory
        Me.vWeek5.DefaultCellStyle = DataGridViewCellStyle8
        Me.vWeek5.HeaderText = "五"
        Me.vWeek5.Name = "vWeek5"
        Me.vWeek5.ReadOnly = True
        Me.vWeek5.Width = 23
        '
        'vWeek6
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle9.BackColor = System.Drawing.Color.Ivory
        Me.vWeek6.DefaultCellStyle = DataGridViewCellStyle9
        Me.vWeek6.FillWeight = 50.0!
        Me.vWeek6.HeaderText = "六"
        Me.vWeek6.MinimumWidth = 10
        Me.vWeek6.Name = "vWeek6"
        Me.vWeek6.ReadOnly = True
        Me.vWeek6.Width = 23
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(112, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(21, 15)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = ">>"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(45, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(21, 15)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "<<"
        '
        'nextYear
        '
        Me.nextYear.AutoSize = True
        Me.nextYear.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.nextYear.ForeColor = System.Drawing.Color.CornflowerBlue
        Me.nextYear.Location = New System.Drawing.Point(138, 26)
        Me.nextYear.Name = "nextYear"
        Me.nextYear.Size = New System.Drawing.Size(35, 11)
        Me.nextYear.TabIndex = 2
        Me.nextYear.Text = "102年"
        '
        'curYear
        '
        Me.curYear.AutoSize = True
        Me.curYear.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.curYear.ForeColor = System.Drawing.Color.Blue
        Me.curYear.Location = New System.Drawing.Point(69, 24)
        Me.curYear.Name = "curYear"
        Me.curYear.Size = New System.Drawing.Size(42, 13)
        Me.curYear.TabIndex = 1
        Me.curYear.Text = "101年"
        '
        'prvYear
        '
        Me.prvYear.AutoSize = True
        Me.prvYear.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.prvYear.ForeColor = System.Drawing.Color.CornflowerBlue
        Me.prvYear.Location = New System.Drawing.Point(7, 26)
        Me.prvYear.Name = "prvYear"
        Me.prvYear.Size = New System.Drawing.Size(35, 11)
        Me.prvYear.TabIndex = 0
        Me.prvYear.Text = "100年"
        '
        'comDate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Honeydew
        Me.ClientSize = New System.Drawing.Size(228, 209)
        Me.ControlBox = False
        Me.Controls.Add(Me.dateCancel)
        Me.Controls.Add(Me.curDate)
        Me.Controls.Add(Me.clearDate)
        Me.Controls.Add(Me.setToday)
        Me.Controls.Add(Me.dateGrid1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.nextYear)
        Me.Controls.Add(Me.curYear)
        Me.Controls.Add(Me.prvYear)
        Me.Name = "comDate"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "日曆"
        CType(Me.dateGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents prvYear As System.Windows.Forms.Label
    Friend WithEvents curYear As System.Windows.Forms.Label
    Friend WithEvents nextYear As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents dateGrid1 As DataGridView
    Friend WithEvents setToday As System.Windows.Forms.Label
    Friend WithEvents clearDate As System.Windows.Forms.Label
    Friend WithEvents curDate As System.Windows.Forms.Label
    Friend WithEvents dateCancel As System.Windows.Forms.Label
    Friend WithEvents vmon As DataGridViewTextBoxColumn
    Friend WithEvents vWeek7 As DataGridViewTextBoxColumn
    Friend WithEvents vWeek1 As DataGridViewTextBoxColumn
    Friend WithEvents vWeek2 As DataGridViewTextBoxColumn
    Friend WithEvents vWeek3 As DataGridViewTextBoxColumn
    Friend WithEvents vWeek4 As DataGridViewTextBoxColumn
    Friend WithEvents vWeek5 As DataGridViewTextBoxColumn
    Friend WithEvents vWeek6 As DataGridViewTextBoxColumn
End Class
