Partial Class garvavanMenu
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(garvavanMenu))
        Me.errMsg = New garvavan.com.Label()
        Me.username = New garvavan.com.Label()
        Me.sendMsg = New garvavan.com.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.mainCmd1 = New garvavan.com.Button()
        Me.menuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.restoreCmd = New System.Windows.Forms.ToolStripMenuItem()
        Me.helpMsg1 = New System.Windows.Forms.Label()
        Me.menuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.insFavor = New System.Windows.Forms.ToolStripMenuItem()
        Me.delFavor = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.chgBColor = New System.Windows.Forms.ToolStripMenuItem()
        Me.chgFColor = New System.Windows.Forms.ToolStripMenuItem()
        Me.chgPgmNm = New System.Windows.Forms.ToolStripMenuItem()
        Me.goPrv = New System.Windows.Forms.ToolStripMenuItem()
        Me.goNext = New System.Windows.Forms.ToolStripMenuItem()
        Me.sysList = New garvavan.com.Label()
        Me.helpmsg = New garvavan.com.Label()
        Me.mainFlow = New System.Windows.Forms.FlowLayoutPanel()
        Me.mainCmd2 = New garvavan.com.Button()
        Me.mainCmd3 = New garvavan.com.Button()
        Me.mainCmd4 = New garvavan.com.Button()
        Me.mainCmd5 = New garvavan.com.Button()
        Me.mainCmd6 = New garvavan.com.Button()
        Me.mainCmd7 = New garvavan.com.Button()
        Me.mainCmd8 = New garvavan.com.Button()
        Me.mainCmd9 = New garvavan.com.Button()
        Me.mainCmd10 = New garvavan.com.Button()
        Me.mainCmd11 = New garvavan.com.Button()
        Me.mainCmd12 = New garvavan.com.Button()
        Me.mainCmd13 = New garvavan.com.Button()
        Me.mainCmd14 = New garvavan.com.Button()
        Me.mainCmd15 = New garvavan.com.Button()
        Me.cmdEnd = New garvavan.com.Button()
        Me.subSys = New garvavan.com.Button()
        Me.mainCmd16 = New garvavan.com.Button()
        Me.mainCmd17 = New garvavan.com.Button()
        Me.mainCmd18 = New garvavan.com.Button()
        Me.mainCmd19 = New garvavan.com.Button()
        Me.mainCmd20 = New garvavan.com.Button()
        Me.mainCmd21 = New garvavan.com.Button()
        Me.mainCmd22 = New garvavan.com.Button()
        Me.mainCmd23 = New garvavan.com.Button()
        Me.mainCmd24 = New garvavan.com.Button()
        Me.mainCmd25 = New garvavan.com.Button()
        Me.mainCmd26 = New garvavan.com.Button()
        Me.mainCmd27 = New garvavan.com.Button()
        Me.mainCmd28 = New garvavan.com.Button()
        Me.mainCmd29 = New garvavan.com.Button()
        Me.mainCmd30 = New garvavan.com.Button()
        Me.mainCmd31 = New garvavan.com.Button()
        Me.mainCmd32 = New garvavan.com.Button()
        Me.mainCmd33 = New garvavan.com.Button()
        Me.mainCmd34 = New garvavan.com.Button()
        Me.mainCmd35 = New garvavan.com.Button()
        Me.mainCmd36 = New garvavan.com.Button()
        Me.mainCmd37 = New garvavan.com.Button()
        Me.mainCmd38 = New garvavan.com.Button()
        Me.mainCmd39 = New garvavan.com.Button()
        Me.mainCmd40 = New garvavan.com.Button()
        Me.mainCmd41 = New garvavan.com.Button()
        Me.mainCmd42 = New garvavan.com.Button()
        Me.mainCmd43 = New garvavan.com.Button()
        Me.mainCmd44 = New garvavan.com.Button()
        Me.mainCmd45 = New garvavan.com.Button()
        Me.mainCmd46 = New garvavan.com.Button()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.menuStrip2.SuspendLayout()
        Me.menuStrip1.SuspendLayout()
        Me.mainFlow.SuspendLayout()
        Me.SuspendLayout()
        '
        'errMsg
        '
        Me.errMsg.BackColor = System.Drawing.Color.Transparent
        Me.errMsg.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.errMsg.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.errMsg.ForeColor = System.Drawing.Color.AliceBlue
        Me.errMsg.Location = New System.Drawing.Point(0, 545)
        Me.errMsg.Name = "errMsg"
        Me.errMsg.Size = New System.Drawing.Size(676, 10)
        Me.errMsg.TabIndex = 35
        Me.errMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'username
        '
        Me.username.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.username.BackColor = System.Drawing.Color.Transparent
        Me.username.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.username.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.username.Location = New System.Drawing.Point(569, 0)
        Me.username.Name = "username"
        Me.username.Size = New System.Drawing.Size(107, 14)
        Me.username.TabIndex = 38
        Me.username.Text = "示範科技"
        Me.username.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.username, "EMail:service@vendor.example")
        '
        'sendMsg
        '
        Me.sendMsg.BackColor = System.Drawing.Color.Transparent
        Me.sendMsg.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.sendMsg.ForeColor = System.Drawing.Color.Red
        Me.sendMsg.Location = New System.Drawing.Point(0, 14)
        Me.sendMsg.Name = "sendMsg"
        Me.sendMsg.Size = New System.Drawing.Size(592, 15)
        Me.sendMsg.TabIndex = 39
        Me.sendMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.sendMsg, "DB-Click 本處可開啟系統郵件及訊息作業功能, 以查詢更多系統資訊")
        '
        'Timer1
        '
        Me.Timer1.Interval = 300000
        '
        'mainCmd1
        '
        Me.mainCmd1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.mainCmd1.ContextMenuStrip = Me.menuStrip2
        Me.mainCmd1.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd1.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd1.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd1.Location = New System.Drawing.Point(5, 5)
        Me.mainCmd1.Name = "mainCmd1"
        Me.mainCmd1.Size = New System.Drawing.Size(87, 68)
        Me.mainCmd1.TabIndex = 75
        Me.mainCmd1.Text = "我的最愛"
        Me.ToolTip1.SetToolTip(Me.mainCmd1, "我的最愛可由各功能鍵按右鍵加入我的最愛以組織各使用者常用功能" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) &
        Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.mainCmd1.UseVisualStyleBackColor = False
        '
        'menuStrip2
        '
        Me.menuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.restoreCmd})
        Me.menuStrip2.Name = "menuStrip1"
        Me.menuStrip2.Size = New System.Drawing.Size(135, 26)
        '
        'restoreCmd
        '
        Me.restoreCmd.Name = "restoreCmd"
        Me.restoreCmd.Size = New System.Drawing.Size(134, 22)
        Me.restoreCmd.Text = "回復原設定"
        '
        'helpMsg1
        '
        Me.helpMsg1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.helpMsg1.BackColor = System.Drawing.Color.Transparent
        Me.helpMsg1.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.helpMsg1.ForeColor = System.Drawing.Color.Yellow
        Me.helpMsg1.Location = New System.Drawing.Point(662, 20)
        Me.helpMsg1.Name = "helpMsg1"
        Me.helpMsg1.Size = New System.Drawing.Size(10, 15)
        Me.helpMsg1.TabIndex = 81
        Me.helpMsg1.Text = "?"
        Me.ToolTip1.SetToolTip(Me.helpMsg1, "功能鍵預設依據功能型態顯示不同背景色" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "功能鍵 可按右鍵 " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "1.改變顏色" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) &
        "2.加入我的最愛" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "我的最愛功能鍵 可按右鍵 " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "1.改變顏色" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "2.改變功能名稱" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) &
        "3.移除我的最愛" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "4.改變順序" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "我的最愛 可按右鍵  恢復原設" & _
        "定值(不會移除我的 最愛)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'menuStrip1
        '
        Me.menuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.insFavor, Me.delFavor, Me.ToolStripSeparator1, Me.chgBColor, Me.chgFColor, Me.chgPgmNm, Me.goPrv, Me.goNext})
        Me.menuStrip1.Name = "menuStrip1"
        Me.menuStrip1.Size = New System.Drawing.Size(147, 164)
        '
        'insFavor
        '
        Me.insFavor.ForeColor = System.Drawing.Color.Blue
        Me.insFavor.Name = "insFavor"
        Me.insFavor.Size = New System.Drawing.Size(146, 22)
        Me.insFavor.Text = "加入我的最愛"
        '
        'delFavor
        '
        Me.delFavor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.delFavor.Name = "delFavor"
        Me.delFavor.Size = New System.Drawing.Size(146, 22)
        Me.delFavor.Text = "移除我的最愛"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(143, 6)
        '
        'chgBColor
        '
        Me.chgBColor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chgBColor.Name = "chgBColor"
        Me.chgBColor.Size = New System.Drawing.Size(146, 22)
        Me.chgBColor.Text = "改變背景顏色"
        '
        'chgFColor
        '
        Me.chgFColor.Name = "chgFColor"
        Me.chgFColor.Size = New System.Drawing.Size(146, 22)
        Me.chgFColor.Text = "改變字體顏色"
        '
        'chgPgmNm
        '
        Me.chgPgmNm.Name = "chgPgmNm"
        Me.chgPgmNm.Size = New System.Drawing.Size(146, 22)
        Me.chgPgmNm.Text = "自訂功能名稱"
        '
        'goPrv
        '
        Me.goPrv.Name = "goPrv"
        Me.goPrv.Size = New System.Drawing.Size(146, 22)
        Me.goPrv.Text = "往前移動"
        '
        'goNext
        '
        Me.goNext.Name = "goNext"
        Me.goNext.Size = New System.Drawing.Size(146, 22)
        Me.goNext.Text = "往後移動"
        '
        'sysList
        '
        Me.sysList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sysList.BackColor = System.Drawing.Color.Transparent
        Me.sysList.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.sysList.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.sysList.Location = New System.Drawing.Point(1, 0)
        Me.sysList.Name = "sysList"
        Me.sysList.Size = New System.Drawing.Size(226, 14)
        Me.sysList.TabIndex = 76
        Me.sysList.Text = "統計資料庫系統"
        Me.sysList.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'helpmsg
        '
        Me.helpmsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.helpmsg.BackColor = System.Drawing.Color.Transparent
        Me.helpmsg.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.helpmsg.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.helpmsg.Location = New System.Drawing.Point(220, 0)
        Me.helpmsg.Name = "helpmsg"
        Me.helpmsg.Size = New System.Drawing.Size(242, 14)
        Me.helpmsg.TabIndex = 75
        Me.helpmsg.Text = "系統版本:1.0.0  服務專線: (02)5550-0100"
        Me.helpmsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'mainFlow
        '
        Me.mainFlow.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mainFlow.AutoScroll = True
        Me.mainFlow.BackColor = System.Drawing.Color.Transparent
        Me.mainFlow.Controls.Add(Me.mainCmd1)
        Me.mainFlow.Controls.Add(Me.mainCmd2)
        Me.mainFlow.Controls.Add(Me.mainCmd3)
        Me.mainFlow.Controls.Add(Me.mainCmd4)
        Me.mainFlow.Controls.Add(Me.mainCmd5)
        Me.mainFlow.Controls.Add(Me.mainCmd6)
        Me.mainFlow.Controls.Add(Me.mainCmd7)
        Me.mainFlow.Controls.Add(Me.mainCmd8)
        Me.mainFlow.Controls.Add(Me.mainCmd9)
        Me.mainFlow.Controls.Add(Me.mainCmd10)
        Me.mainFlow.Controls.Add(Me.mainCmd11)
        Me.mainFlow.Controls.Add(Me.mainCmd12)
        Me.mainFlow.Controls.Add(Me.mainCmd13)
        Me.mainFlow.Controls.Add(Me.mainCmd14)
        Me.mainFlow.Controls.Add(Me.mainCmd15)
        Me.mainFlow.Controls.Add(Me.cmdEnd)
        Me.mainFlow.Controls.Add(Me.subSys)
        Me.mainFlow.Controls.Add(Me.mainCmd16)
        Me.mainFlow.Controls.Add(Me.mainCmd17)
        Me.mainFlow.Controls.Add(Me.mainCmd18)
        Me.mainFlow.Controls.Add(Me.mainCmd19)
        Me.mainFlow.Controls.Add(Me.mainCmd20)
        Me.mainFlow.Controls.Add(Me.mainCmd21)
        Me.mainFlow.Controls.Add(Me.mainCmd22)
        Me.mainFlow.Controls.Add(Me.mainCmd23)
        Me.mainFlow.Controls.Add(Me.mainCmd24)
        Me.mainFlow.Controls.Add(Me.mainCmd25)
        Me.mainFlow.Controls.Add(Me.mainCmd26)
        Me.mainFlow.Controls.Add(Me.mainCmd27)
        Me.mainFlow.Controls.Add(Me.mainCmd28)
        Me.mainFlow.Controls.Add(Me.mainCmd29)
        Me.mainFlow.Controls.Add(Me.mainCmd30)
        Me.mainFlow.Controls.Add(Me.mainCmd31)
        Me.mainFlow.Controls.Add(Me.mainCmd32)
        Me.mainFlow.Controls.Add(Me.mainCmd33)
        Me.mainFlow.Controls.Add(Me.mainCmd34)
        Me.mainFlow.Controls.Add(Me.mainCmd35)
        Me.mainFlow.Controls.Add(Me.mainCmd36)
        Me.mainFlow.Controls.Add(Me.mainCmd37)
        Me.mainFlow.Controls.Add(Me.mainCmd38)
        Me.mainFlow.Controls.Add(Me.mainCmd39)
        Me.mainFlow.Controls.Add(Me.mainCmd40)
        Me.mainFlow.Controls.Add(Me.mainCmd41)
        Me.mainFlow.Controls.Add(Me.mainCmd42)
        Me.mainFlow.Controls.Add(Me.mainCmd43)
        Me.mainFlow.Controls.Add(Me.mainCmd44)
        Me.mainFlow.Controls.Add(Me.mainCmd45)
        Me.mainFlow.Controls.Add(Me.mainCmd46)
        Me.mainFlow.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainFlow.Location = New System.Drawing.Point(7, 84)
        Me.mainFlow.Name = "mainFlow"
        Me.mainFlow.Padding = New System.Windows.Forms.Padding(2)
        Me.mainFlow.Size = New System.Drawing.Size(669, 613)
        Me.mainFlow.TabIndex = 77
        '
        'mainCmd2
        '
        Me.mainCmd2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd2.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd2.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd2.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd2.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd2.Location = New System.Drawing.Point(98, 5)
        Me.mainCmd2.Name = "mainCmd2"
        Me.mainCmd2.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd2.TabIndex = 76
        Me.mainCmd2.Text = "功能"
        Me.mainCmd2.UseVisualStyleBackColor = False
        '
        'mainCmd3
        '
        Me.mainCmd3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd3.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd3.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd3.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd3.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd3.Location = New System.Drawing.Point(191, 5)
        Me.mainCmd3.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd3.Name = "mainCmd3"
        Me.mainCmd3.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd3.TabIndex = 77
        Me.mainCmd3.Text = "功能"
        Me.mainCmd3.UseVisualStyleBackColor = False
        '
        'mainCmd4
        '
        Me.mainCmd4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd4.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd4.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd4.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd4.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd4.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd4.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd4.Location = New System.Drawing.Point(283, 5)
        Me.mainCmd4.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd4.Name = "mainCmd4"
        Me.mainCmd4.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd4.TabIndex = 78
        Me.mainCmd4.Text = "功能"
        Me.mainCmd4.UseVisualStyleBackColor = False
        '
        'mainCmd5
        '
        Me.mainCmd5.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd5.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd5.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd5.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd5.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd5.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd5.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd5.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd5.Location = New System.Drawing.Point(375, 5)
        Me.mainCmd5.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd5.Name = "mainCmd5"
        Me.mainCmd5.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd5.TabIndex = 79
        Me.mainCmd5.Text = "功能"
        Me.mainCmd5.UseVisualStyleBackColor = False
        '
        'mainCmd6
        '
        Me.mainCmd6.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd6.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd6.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd6.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd6.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd6.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd6.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd6.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd6.Location = New System.Drawing.Point(467, 5)
        Me.mainCmd6.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd6.Name = "mainCmd6"
        Me.mainCmd6.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd6.TabIndex = 80
        Me.mainCmd6.Text = "功能"
        Me.mainCmd6.UseVisualStyleBackColor = False
        '
        'mainCmd7
        '
        Me.mainCmd7.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd7.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd7.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd7.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd7.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd7.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd7.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd7.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd7.Location = New System.Drawing.Point(559, 5)
        Me.mainCmd7.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd7.Name = "mainCmd7"
        Me.mainCmd7.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd7.TabIndex = 81
        Me.mainCmd7.Text = "功能"
        Me.mainCmd7.UseVisualStyleBackColor = False
        '
        'mainCmd8
        '
        Me.mainCmd8.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd8.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd8.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd8.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd8.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd8.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd8.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd8.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd8.Location = New System.Drawing.Point(4, 78)
        Me.mainCmd8.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd8.Name = "mainCmd8"
        Me.mainCmd8.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd8.TabIndex = 82
        Me.mainCmd8.Text = "功能"
        Me.mainCmd8.UseVisualStyleBackColor = False
        '
        'mainCmd9
        '
        Me.mainCmd9.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd9.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd9.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd9.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd9.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd9.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd9.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd9.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd9.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd9.Location = New System.Drawing.Point(96, 78)
        Me.mainCmd9.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd9.Name = "mainCmd9"
        Me.mainCmd9.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd9.TabIndex = 83
        Me.mainCmd9.Text = "功能"
        Me.mainCmd9.UseVisualStyleBackColor = False
        '
        'mainCmd10
        '
        Me.mainCmd10.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd10.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd10.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd10.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd10.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd10.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd10.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd10.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd10.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd10.Location = New System.Drawing.Point(188, 78)
        Me.mainCmd10.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd10.Name = "mainCmd10"
        Me.mainCmd10.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd10.TabIndex = 84
        Me.mainCmd10.Text = "功能"
        Me.mainCmd10.UseVisualStyleBackColor = False
        '
        'mainCmd11
        '
        Me.mainCmd11.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd11.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd11.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd11.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd11.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd11.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd11.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd11.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd11.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd11.Location = New System.Drawing.Point(280, 78)
        Me.mainCmd11.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd11.Name = "mainCmd11"
        Me.mainCmd11.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd11.TabIndex = 85
        Me.mainCmd11.Text = "功能"
        Me.mainCmd11.UseVisualStyleBackColor = False
        '
        'mainCmd12
        '
        Me.mainCmd12.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd12.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd12.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd12.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd12.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd12.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd12.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd12.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd12.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd12.Location = New System.Drawing.Point(372, 78)
        Me.mainCmd12.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd12.Name = "mainCmd12"
        Me.mainCmd12.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd12.TabIndex = 86
        Me.mainCmd12.Text = "功能"
        Me.mainCmd12.UseVisualStyleBackColor = False
        '
        'mainCmd13
        '
        Me.mainCmd13.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd13.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd13.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd13.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd13.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd13.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd13.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd13.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd13.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd13.Location = New System.Drawing.Point(464, 78)
        Me.mainCmd13.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd13.Name = "mainCmd13"
        Me.mainCmd13.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd13.TabIndex = 87
        Me.mainCmd13.Text = "功能"
        Me.mainCmd13.UseVisualStyleBackColor = False
        '
        'mainCmd14
        '
        Me.mainCmd14.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd14.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd14.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd14.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd14.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd14.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd14.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd14.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd14.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd14.Location = New System.Drawing.Point(556, 78)
        Me.mainCmd14.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd14.Name = "mainCmd14"
        Me.mainCmd14.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd14.TabIndex = 88
        Me.mainCmd14.Text = "功能"
        Me.mainCmd14.UseVisualStyleBackColor = False
        '
        'mainCmd15
        '
        Me.mainCmd15.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd15.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd15.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd15.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd15.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd15.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd15.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd15.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd15.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd15.Location = New System.Drawing.Point(4, 150)
        Me.mainCmd15.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd15.Name = "mainCmd15"
        Me.mainCmd15.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd15.TabIndex = 89
        Me.mainCmd15.Text = "功能"
        Me.mainCmd15.UseVisualStyleBackColor = False
        '
        'cmdEnd
        '
        Me.cmdEnd.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdEnd.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdEnd.ContextMenuStrip = Me.menuStrip1
        Me.cmdEnd.FlatAppearance.BorderSize = 3
        Me.cmdEnd.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdEnd.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdEnd.ForeColor = System.Drawing.Color.Navy
        Me.cmdEnd.Location = New System.Drawing.Point(96, 150)
        Me.cmdEnd.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdEnd.Name = "cmdEnd"
        Me.cmdEnd.Padding = New System.Windows.Forms.Padding(2)
        Me.cmdEnd.Size = New System.Drawing.Size(88, 68)
        Me.cmdEnd.TabIndex = 91
        Me.cmdEnd.Text = "結束系統"
        Me.cmdEnd.UseVisualStyleBackColor = False
        '
        'subSys
        '
        Me.subSys.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.subSys.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainFlow.SetFlowBreak(Me.subSys, True)
        Me.subSys.Font = New System.Drawing.Font("標楷體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.subSys.ForeColor = System.Drawing.Color.Navy
        Me.subSys.Location = New System.Drawing.Point(5, 223)
        Me.subSys.Name = "subSys"
        Me.subSys.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.subSys.Size = New System.Drawing.Size(639, 29)
        Me.subSys.TabIndex = 73
        Me.subSys.Text = "統計資料庫系統"
        Me.subSys.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.subSys.UseVisualStyleBackColor = False
        '
        'mainCmd16
        '
        Me.mainCmd16.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd16.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd16.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd16.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd16.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd16.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd16.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd16.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd16.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd16.Location = New System.Drawing.Point(4, 257)
        Me.mainCmd16.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd16.Name = "mainCmd16"
        Me.mainCmd16.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd16.TabIndex = 90
        Me.mainCmd16.Text = "功能"
        Me.mainCmd16.UseVisualStyleBackColor = False
        '
        'mainCmd17
        '
        Me.mainCmd17.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd17.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd17.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd17.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd17.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd17.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd17.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd17.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd17.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd17.Location = New System.Drawing.Point(96, 257)
        Me.mainCmd17.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd17.Name = "mainCmd17"
        Me.mainCmd17.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd17.TabIndex = 91
        Me.mainCmd17.Text = "功能"
        Me.mainCmd17.UseVisualStyleBackColor = False
        '
        'mainCmd18
        '
        Me.mainCmd18.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd18.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd18.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd18.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd18.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd18.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd18.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd18.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd18.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd18.Location = New System.Drawing.Point(188, 257)
        Me.mainCmd18.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd18.Name = "mainCmd18"
        Me.mainCmd18.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd18.TabIndex = 92
        Me.mainCmd18.Text = "功能"
        Me.mainCmd18.UseVisualStyleBackColor = False
        '
        'mainCmd19
        '
        Me.mainCmd19.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd19.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd19.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd19.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd19.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd19.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd19.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd19.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd19.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd19.Location = New System.Drawing.Point(280, 257)
        Me.mainCmd19.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd19.Name = "mainCmd19"
        Me.mainCmd19.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd19.TabIndex = 93
        Me.mainCmd19.Text = "功能"
        Me.mainCmd19.UseVisualStyleBackColor = False
        '
        'mainCmd20
        '
        Me.mainCmd20.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd20.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd20.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd20.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd20.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd20.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd20.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd20.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd20.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd20.Location = New System.Drawing.Point(372, 257)
        Me.mainCmd20.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd20.Name = "mainCmd20"
        Me.mainCmd20.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd20.TabIndex = 100
        Me.mainCmd20.Text = "功能"
        Me.mainCmd20.UseVisualStyleBackColor = False
        '
        'mainCmd21
        '
        Me.mainCmd21.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd21.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd21.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd21.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd21.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd21.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd21.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd21.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd21.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd21.Location = New System.Drawing.Point(464, 257)
        Me.mainCmd21.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd21.Name = "mainCmd21"
        Me.mainCmd21.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd21.TabIndex = 101
        Me.mainCmd21.Text = "功能"
        Me.mainCmd21.UseVisualStyleBackColor = False
        '
        'mainCmd22
        '
        Me.mainCmd22.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd22.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd22.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd22.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd22.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd22.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd22.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd22.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd22.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd22.Location = New System.Drawing.Point(556, 257)
        Me.mainCmd22.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd22.Name = "mainCmd22"
        Me.mainCmd22.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd22.TabIndex = 102
        Me.mainCmd22.Text = "功能"
        Me.mainCmd22.UseVisualStyleBackColor = False
        '
        'mainCmd23
        '
        Me.mainCmd23.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd23.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd23.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd23.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd23.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd23.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd23.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd23.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd23.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd23.Location = New System.Drawing.Point(4, 329)
        Me.mainCmd23.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd23.Name = "mainCmd23"
        Me.mainCmd23.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd23.TabIndex = 103
        Me.mainCmd23.Text = "功能"
        Me.mainCmd23.UseVisualStyleBackColor = False
        '
        'mainCmd24
        '
        Me.mainCmd24.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd24.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd24.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd24.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd24.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd24.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd24.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd24.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd24.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd24.Location = New System.Drawing.Point(96, 329)
        Me.mainCmd24.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd24.Name = "mainCmd24"
        Me.mainCmd24.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd24.TabIndex = 104
        Me.mainCmd24.Text = "功能"
        Me.mainCmd24.UseVisualStyleBackColor = False
        '
        'mainCmd25
        '
        Me.mainCmd25.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd25.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd25.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd25.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd25.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd25.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd25.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd25.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd25.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd25.Location = New System.Drawing.Point(188, 329)
        Me.mainCmd25.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd25.Name = "mainCmd25"
        Me.mainCmd25.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd25.TabIndex = 105
        Me.mainCmd25.Text = "功能"
        Me.mainCmd25.UseVisualStyleBackColor = False
        '
        'mainCmd26
        '
        Me.mainCmd26.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd26.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd26.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd26.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd26.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd26.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd26.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd26.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd26.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd26.Location = New System.Drawing.Point(280, 329)
        Me.mainCmd26.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd26.Name = "mainCmd26"
        Me.mainCmd26.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd26.TabIndex = 106
        Me.mainCmd26.Text = "功能"
        Me.mainCmd26.UseVisualStyleBackColor = False
        '
        'mainCmd27
        '
        Me.mainCmd27.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd27.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd27.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd27.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd27.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd27.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd27.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd27.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd27.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd27.Location = New System.Drawing.Point(372, 329)
        Me.mainCmd27.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd27.Name = "mainCmd27"
        Me.mainCmd27.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd27.TabIndex = 107
        Me.mainCmd27.Text = "功能"
        Me.mainCmd27.UseVisualStyleBackColor = False
        '
        'mainCmd28
        '
        Me.mainCmd28.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd28.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd28.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd28.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd28.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd28.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd28.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd28.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd28.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd28.Location = New System.Drawing.Point(464, 329)
        Me.mainCmd28.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd28.Name = "mainCmd28"
        Me.mainCmd28.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd28.TabIndex = 108
        Me.mainCmd28.Text = "功能"
        Me.mainCmd28.UseVisualStyleBackColor = False
        '
        'mainCmd29
        '
        Me.mainCmd29.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd29.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd29.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd29.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd29.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd29.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd29.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd29.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd29.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd29.Location = New System.Drawing.Point(556, 329)
        Me.mainCmd29.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd29.Name = "mainCmd29"
        Me.mainCmd29.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd29.TabIndex = 109
        Me.mainCmd29.Text = "功能"
        Me.mainCmd29.UseVisualStyleBackColor = False
        '
        'mainCmd30
        '
        Me.mainCmd30.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd30.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd30.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd30.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd30.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd30.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd30.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd30.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd30.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd30.Location = New System.Drawing.Point(4, 401)
        Me.mainCmd30.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd30.Name = "mainCmd30"
        Me.mainCmd30.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd30.TabIndex = 110
        Me.mainCmd30.Text = "功能"
        Me.mainCmd30.UseVisualStyleBackColor = False
        '
        'mainCmd31
        '
        Me.mainCmd31.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd31.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd31.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd31.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd31.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd31.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd31.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd31.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd31.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd31.Location = New System.Drawing.Point(96, 401)
        Me.mainCmd31.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd31.Name = "mainCmd31"
        Me.mainCmd31.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd31.TabIndex = 111
        Me.mainCmd31.Text = "功能"
        Me.mainCmd31.UseVisualStyleBackColor = False
        '
        'mainCmd32
        '
        Me.mainCmd32.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd32.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd32.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd32.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd32.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd32.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd32.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd32.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd32.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd32.Location = New System.Drawing.Point(188, 401)
        Me.mainCmd32.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd32.Name = "mainCmd32"
        Me.mainCmd32.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd32.TabIndex = 112
        Me.mainCmd32.Text = "功能"
        Me.mainCmd32.UseVisualStyleBackColor = False
        '
        'mainCmd33
        '
        Me.mainCmd33.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd33.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd33.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd33.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd33.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd33.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd33.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd33.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd33.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd33.Location = New System.Drawing.Point(280, 401)
        Me.mainCmd33.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd33.Name = "mainCmd33"
        Me.mainCmd33.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd33.TabIndex = 113
        Me.mainCmd33.Text = "功能"
        Me.mainCmd33.UseVisualStyleBackColor = False
        '
        'mainCmd34
        '
        Me.mainCmd34.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd34.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd34.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd34.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd34.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd34.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd34.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd34.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd34.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd34.Location = New System.Drawing.Point(372, 401)
        Me.mainCmd34.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd34.Name = "mainCmd34"
        Me.mainCmd34.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd34.TabIndex = 114
        Me.mainCmd34.Text = "功能"
        Me.mainCmd34.UseVisualStyleBackColor = False
        '
        'mainCmd35
        '
        Me.mainCmd35.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd35.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd35.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd35.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd35.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd35.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd35.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd35.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd35.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd35.Location = New System.Drawing.Point(464, 401)
        Me.mainCmd35.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd35.Name = "mainCmd35"
        Me.mainCmd35.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd35.TabIndex = 115
        Me.mainCmd35.Text = "功能"
        Me.mainCmd35.UseVisualStyleBackColor = False
        '
        'mainCmd36
        '
        Me.mainCmd36.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd36.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd36.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd36.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd36.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd36.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd36.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd36.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd36.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd36.Location = New System.Drawing.Point(556, 401)
        Me.mainCmd36.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd36.Name = "mainCmd36"
        Me.mainCmd36.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd36.TabIndex = 116
        Me.mainCmd36.Text = "功能"
        Me.mainCmd36.UseVisualStyleBackColor = False
        '
        'mainCmd37
        '
        Me.mainCmd37.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd37.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd37.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd37.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd37.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd37.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd37.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd37.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd37.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd37.Location = New System.Drawing.Point(4, 473)
        Me.mainCmd37.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd37.Name = "mainCmd37"
        Me.mainCmd37.Padding = New System.Windows.Forms.Padding(2)
        Me.mainCmd37.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd37.TabIndex = 117
        Me.mainCmd37.Text = "功能"
        Me.mainCmd37.UseVisualStyleBackColor = False
        '
        'mainCmd38
        '
        Me.mainCmd38.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd38.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd38.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd38.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd38.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd38.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd38.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd38.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd38.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd38.Location = New System.Drawing.Point(96, 473)
        Me.mainCmd38.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd38.Name = "mainCmd38"
        Me.mainCmd38.Padding = New System.Windows.Forms.Padding(2)
        Me.mainCmd38.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd38.TabIndex = 94
        Me.mainCmd38.Text = "功能"
        Me.mainCmd38.UseVisualStyleBackColor = False
        '
        'mainCmd39
        '
        Me.mainCmd39.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd39.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd39.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd39.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd39.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd39.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd39.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd39.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd39.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd39.Location = New System.Drawing.Point(188, 473)
        Me.mainCmd39.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd39.Name = "mainCmd39"
        Me.mainCmd39.Padding = New System.Windows.Forms.Padding(2)
        Me.mainCmd39.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd39.TabIndex = 95
        Me.mainCmd39.Text = "功能"
        Me.mainCmd39.UseVisualStyleBackColor = False
        '
        'mainCmd40
        '
        Me.mainCmd40.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd40.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd40.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd40.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd40.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd40.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd40.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd40.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd40.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd40.Location = New System.Drawing.Point(280, 473)
        Me.mainCmd40.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd40.Name = "mainCmd40"
        Me.mainCmd40.Padding = New System.Windows.Forms.Padding(2)
        Me.mainCmd40.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd40.TabIndex = 96
        Me.mainCmd40.Text = "功能"
        Me.mainCmd40.UseVisualStyleBackColor = False
        '
        'mainCmd41
        '
        Me.mainCmd41.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd41.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd41.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd41.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd41.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd41.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd41.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd41.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd41.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd41.Location = New System.Drawing.Point(372, 473)
        Me.mainCmd41.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd41.Name = "mainCmd41"
        Me.mainCmd41.Padding = New System.Windows.Forms.Padding(2)
        Me.mainCmd41.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd41.TabIndex = 97
        Me.mainCmd41.Text = "功能"
        Me.mainCmd41.UseVisualStyleBackColor = False
        '
        'mainCmd42
        '
        Me.mainCmd42.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd42.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd42.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd42.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd42.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd42.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd42.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd42.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd42.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd42.Location = New System.Drawing.Point(464, 473)
        Me.mainCmd42.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd42.Name = "mainCmd42"
        Me.mainCmd42.Padding = New System.Windows.Forms.Padding(2)
        Me.mainCmd42.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd42.TabIndex = 98
        Me.mainCmd42.Text = "功能"
        Me.mainCmd42.UseVisualStyleBackColor = False
        '
        'mainCmd43
        '
        Me.mainCmd43.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd43.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd43.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd43.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd43.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd43.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainCmd43.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mainCmd43.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd43.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd43.Location = New System.Drawing.Point(556, 473)
        Me.mainCmd43.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd43.Name = "mainCmd43"
        Me.mainCmd43.Padding = New System.Windows.Forms.Padding(2)
        Me.mainCmd43.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd43.TabIndex = 99
        Me.mainCmd43.Text = "功能"
        Me.mainCmd43.UseVisualStyleBackColor = False
        '
        'mainCmd44
        '
        Me.mainCmd44.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd44.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd44.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd44.FlatAppearance.BorderSize = 3
        Me.mainCmd44.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.mainCmd44.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd44.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd44.Location = New System.Drawing.Point(4, 545)
        Me.mainCmd44.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd44.Name = "mainCmd44"
        Me.mainCmd44.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd44.TabIndex = 118
        Me.mainCmd44.Text = "功能"
        Me.mainCmd44.UseVisualStyleBackColor = False
        '
        'mainCmd45
        '
        Me.mainCmd45.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd45.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd45.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd45.FlatAppearance.BorderSize = 3
        Me.mainCmd45.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.mainCmd45.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd45.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd45.Location = New System.Drawing.Point(96, 545)
        Me.mainCmd45.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd45.Name = "mainCmd45"
        Me.mainCmd45.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd45.TabIndex = 119
        Me.mainCmd45.Text = "功能"
        Me.mainCmd45.UseVisualStyleBackColor = False
        '
        'mainCmd46
        '
        Me.mainCmd46.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mainCmd46.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mainCmd46.ContextMenuStrip = Me.menuStrip1
        Me.mainCmd46.FlatAppearance.BorderSize = 3
        Me.mainCmd46.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.mainCmd46.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mainCmd46.ForeColor = System.Drawing.Color.Navy
        Me.mainCmd46.Location = New System.Drawing.Point(188, 545)
        Me.mainCmd46.Margin = New System.Windows.Forms.Padding(2)
        Me.mainCmd46.Name = "mainCmd46"
        Me.mainCmd46.Size = New System.Drawing.Size(88, 68)
        Me.mainCmd46.TabIndex = 120
        Me.mainCmd46.Text = "功能"
        Me.mainCmd46.UseVisualStyleBackColor = False
        '
        'garvavanMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(676, 555)
        Me.ControlBox = False
        Me.Controls.Add(Me.helpMsg1)
        Me.Controls.Add(Me.sysList)
        Me.Controls.Add(Me.helpmsg)
        Me.Controls.Add(Me.mainFlow)
        Me.Controls.Add(Me.sendMsg)
        Me.Controls.Add(Me.username)
        Me.Controls.Add(Me.errMsg)
        Me.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "garvavanMenu"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "統計資料庫系統"
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.menuStrip2.ResumeLayout(False)
        Me.menuStrip1.ResumeLayout(False)
        Me.mainFlow.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
