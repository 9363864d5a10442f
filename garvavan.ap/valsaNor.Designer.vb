Partial Class valsaNor
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(valsaNor))
        Me.userid = New System.Windows.Forms.ComboBox()
        Me.qxe = New System.Windows.Forms.TextBox()
        Me.btnLogin = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.sysList = New System.Windows.Forms.ComboBox()
        Me.PageSetupDialog1 = New System.Windows.Forms.PageSetupDialog()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.bntClear = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdToolTip = New System.Windows.Forms.Button()
        Me.addShurt = New System.Windows.Forms.CheckBox()
        Me.verImg = New System.Windows.Forms.Panel()
        Me.cmdForget = New System.Windows.Forms.Button()
        Me.cmdexit2 = New System.Windows.Forms.Button()
        Me.cmdForget2 = New System.Windows.Forms.Button()
        Me.cmdForget3 = New System.Windows.Forms.Button()
        Me.cmdFact = New System.Windows.Forms.Button()
        Me.updVer = New System.Windows.Forms.Button()
        Me.backt = New System.Windows.Forms.Label()
        Me.backR = New System.Windows.Forms.Label()
        Me.backM = New System.Windows.Forms.Label()
        Me.backF = New System.Windows.Forms.Label()
        Me.verid = New System.Windows.Forms.TextBox()
        Me.forPanel = New System.Windows.Forms.Panel()
        Me.userid2 = New System.Windows.Forms.TextBox()
        Me.verid2 = New System.Windows.Forms.TextBox()
        Me.email = New System.Windows.Forms.TextBox()
        Me.basePanel = New System.Windows.Forms.Panel()
        Me.factNum = New System.Windows.Forms.TextBox()
        Me.userLabel = New garvavan.com.Label()
        Me.verLabel = New garvavan.com.Label()
        Me.mailLabel = New garvavan.com.Label()
        Me.funGrid = New garvavan.com.DataGridView()
        Me.v2type = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.v2funid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.v2funname = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.v2funkey = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.v2fontsize = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.v2fontname = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.v2fontitalic = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.v2fontbold = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.v2fontcolor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.v2start = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.v2funcnt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.v2width = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.v2height = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.v2Idno = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.issueMsg = New garvavan.com.Label()
        Me.errMsg = New garvavan.com.Label()
        Me.helpmsg = New garvavan.com.Label()
        Me.factLabel = New garvavan.com.Label()
        Me.loginpwdMk = New garvavan.com.Label()
        Me.sysLable = New garvavan.com.Label()
        Me.Label1 = New garvavan.com.Label()
        Me.qxeLabel = New garvavan.com.Label()
        Me.Label2 = New garvavan.com.Label()
        Me.forPanel.SuspendLayout()
        Me.basePanel.SuspendLayout()
        CType(Me.funGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'userid
        '
        Me.userid.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.userid.FormattingEnabled = True
        Me.userid.Location = New System.Drawing.Point(80, 45)
        Me.userid.Name = "userid"
        Me.userid.Size = New System.Drawing.Size(191, 21)
        Me.userid.Sorted = False
        Me.userid.TabIndex = 1
        '
        'qxe
        '
        Me.qxe.BackColor = System.Drawing.Color.White
        Me.qxe.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.qxe.Location = New System.Drawing.Point(80, 74)
        Me.qxe.MaxLength = 64
        Me.qxe.Name = "qxe"
        Me.qxe.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.qxe.Size = New System.Drawing.Size(189, 23)
        Me.qxe.TabIndex = 2
        '
        'btnLogin
        '
        Me.btnLogin.BackColor = System.Drawing.Color.NavajoWhite
        Me.btnLogin.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed
        Me.btnLogin.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnLogin.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnLogin.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.btnLogin.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnLogin.Location = New System.Drawing.Point(116, 170)
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.Size = New System.Drawing.Size(52, 29)
        Me.btnLogin.TabIndex = 4
        Me.btnLogin.Text = "登入"
        Me.ToolTip1.SetToolTip(Me.btnLogin, "點選後檢核帳號正確後進入系統")
        Me.btnLogin.UseVisualStyleBackColor = False
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.Color.NavajoWhite
        Me.btnExit.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed
        Me.btnExit.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnExit.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnExit.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.btnExit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnExit.Location = New System.Drawing.Point(173, 170)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(81, 29)
        Me.btnExit.TabIndex = 5
        Me.btnExit.Text = "結束系統"
        Me.ToolTip1.SetToolTip(Me.btnExit, "結束本系統")
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'sysList
        '
        Me.sysList.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.sysList.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.sysList.FormattingEnabled = True
        Me.sysList.Location = New System.Drawing.Point(80, 16)
        Me.sysList.Name = "sysList"
        Me.sysList.Size = New System.Drawing.Size(191, 21)
        Me.sysList.TabIndex = 0
        '
        'Timer1
        '
        Me.Timer1.Interval = 180000
        '
        'bntClear
        '
        Me.bntClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bntClear.BackColor = System.Drawing.Color.Transparent
        Me.bntClear.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.bntClear.ForeColor = System.Drawing.Color.White
        Me.bntClear.Location = New System.Drawing.Point(492, 33)
        Me.bntClear.Name = "bntClear"
        Me.bntClear.Size = New System.Drawing.Size(71, 20)
        Me.bntClear.TabIndex = 73
        Me.bntClear.Text = "清除暫存檔"
        Me.ToolTip1.SetToolTip(Me.bntClear, "清除暫存區之工作檔，清除後可強制功能重新下載")
        Me.bntClear.UseVisualStyleBackColor = False
        Me.bntClear.Visible = False
        '
        'cmdToolTip
        '
        Me.cmdToolTip.BackColor = System.Drawing.Color.White
        Me.cmdToolTip.Enabled = False
        Me.cmdToolTip.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdToolTip.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdToolTip.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdToolTip.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdToolTip.Location = New System.Drawing.Point(303, 71)
        Me.cmdToolTip.Name = "cmdToolTip"
        Me.cmdToolTip.Size = New System.Drawing.Size(35, 25)
        Me.cmdToolTip.TabIndex = 7
        Me.cmdToolTip.Text = "提示"
        Me.ToolTip1.SetToolTip(Me.cmdToolTip, "點選會提示建立密碼時之提示內容")
        Me.cmdToolTip.UseVisualStyleBackColor = False
        Me.cmdToolTip.Visible = False
        '
        'addShurt
        '
        Me.addShurt.AutoSize = True
        Me.addShurt.BackColor = System.Drawing.Color.Transparent
        Me.addShurt.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.addShurt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.addShurt.Location = New System.Drawing.Point(284, 17)
        Me.addShurt.Name = "addShurt"
        Me.addShurt.Size = New System.Drawing.Size(93, 16)
        Me.addShurt.TabIndex = 84
        Me.addShurt.Text = "建立桌面捷徑"
        Me.ToolTip1.SetToolTip(Me.addShurt, "系統登入時同時產生桌面捷徑")
        Me.addShurt.UseVisualStyleBackColor = False
        '
        'verImg
        '
        Me.verImg.BackColor = System.Drawing.Color.White
        Me.verImg.Location = New System.Drawing.Point(173, 94)
        Me.verImg.Name = "verImg"
        Me.verImg.Size = New System.Drawing.Size(99, 36)
        Me.verImg.TabIndex = 87
        Me.ToolTip1.SetToolTip(Me.verImg, "點選可重新產生驗證碼")
        '
        'cmdForget
        '
        Me.cmdForget.BackColor = System.Drawing.Color.White
        Me.cmdForget.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdForget.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdForget.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdForget.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdForget.Location = New System.Drawing.Point(280, 44)
        Me.cmdForget.Name = "cmdForget"
        Me.cmdForget.Size = New System.Drawing.Size(58, 25)
        Me.cmdForget.TabIndex = 6
        Me.cmdForget.Text = "忘記密碼"
        Me.ToolTip1.SetToolTip(Me.cmdForget, "點選忘記密碼。系統會自動郵寄網址到你原先設定的信箱，點選該網址即可自行重設密碼")
        Me.cmdForget.UseVisualStyleBackColor = False
        '
        'cmdexit2
        '
        Me.cmdexit2.BackColor = System.Drawing.Color.NavajoWhite
        Me.cmdexit2.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed
        Me.cmdexit2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdexit2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdexit2.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdexit2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdexit2.Location = New System.Drawing.Point(189, 122)
        Me.cmdexit2.Name = "cmdexit2"
        Me.cmdexit2.Size = New System.Drawing.Size(57, 29)
        Me.cmdexit2.TabIndex = 7
        Me.cmdexit2.Text = "取消"
        Me.ToolTip1.SetToolTip(Me.cmdexit2, "回到系統登入畫面")
        Me.cmdexit2.UseVisualStyleBackColor = False
        '
        'cmdForget2
        '
        Me.cmdForget2.BackColor = System.Drawing.Color.NavajoWhite
        Me.cmdForget2.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed
        Me.cmdForget2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdForget2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdForget2.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdForget2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdForget2.Location = New System.Drawing.Point(130, 122)
        Me.cmdForget2.Name = "cmdForget2"
        Me.cmdForget2.Size = New System.Drawing.Size(54, 29)
        Me.cmdForget2.TabIndex = 6
        Me.cmdForget2.Text = "確定"
        Me.ToolTip1.SetToolTip(Me.cmdForget2, "傳送忘記密碼通知")
        Me.cmdForget2.UseVisualStyleBackColor = False
        '
        'cmdForget3
        '
        Me.cmdForget3.BackColor = System.Drawing.Color.NavajoWhite
        Me.cmdForget3.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed
        Me.cmdForget3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdForget3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdForget3.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdForget3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdForget3.Location = New System.Drawing.Point(130, 122)
        Me.cmdForget3.Name = "cmdForget3"
        Me.cmdForget3.Size = New System.Drawing.Size(54, 29)
        Me.cmdForget3.TabIndex = 11
        Me.cmdForget3.Text = "認證"
        Me.ToolTip1.SetToolTip(Me.cmdForget3, "傳送忘記密碼通知")
        Me.cmdForget3.UseVisualStyleBackColor = False
        '
        'cmdFact
        '
        Me.cmdFact.BackColor = System.Drawing.Color.MistyRose
        Me.cmdFact.FlatAppearance.BorderColor = System.Drawing.Color.DarkRed
        Me.cmdFact.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdFact.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdFact.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdFact.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdFact.Location = New System.Drawing.Point(173, 136)
        Me.cmdFact.Name = "cmdFact"
        Me.cmdFact.Size = New System.Drawing.Size(96, 25)
        Me.cmdFact.TabIndex = 95
        Me.cmdFact.Text = "郵寄通行碼"
        Me.ToolTip1.SetToolTip(Me.cmdFact, "取得通行碼後，系統會郵寄通行碼到你的信箱")
        Me.cmdFact.UseVisualStyleBackColor = False
        '
        'updVer
        '
        Me.updVer.BackColor = System.Drawing.Color.White
        Me.updVer.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.updVer.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.updVer.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.updVer.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.updVer.Location = New System.Drawing.Point(284, 104)
        Me.updVer.Name = "updVer"
        Me.updVer.Size = New System.Drawing.Size(58, 25)
        Me.updVer.TabIndex = 96
        Me.updVer.Text = "版本更新"
        Me.ToolTip1.SetToolTip(Me.updVer, "更新本功能新版本")
        Me.updVer.UseVisualStyleBackColor = False
        '
        'backt
        '
        Me.backt.AutoSize = True
        Me.backt.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.backt.Enabled = False
        Me.backt.ForeColor = System.Drawing.Color.Navy
        Me.backt.Location = New System.Drawing.Point(31, 266)
        Me.backt.Name = "backt"
        Me.backt.Size = New System.Drawing.Size(30, 12)
        Me.backt.TabIndex = 82
        Me.backt.Text = "backt"
        Me.backt.Visible = False
        '
        'backR
        '
        Me.backR.AutoSize = True
        Me.backR.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.backR.Enabled = False
        Me.backR.ForeColor = System.Drawing.Color.Navy
        Me.backR.Location = New System.Drawing.Point(31, 248)
        Me.backR.Name = "backR"
        Me.backR.Size = New System.Drawing.Size(31, 12)
        Me.backR.TabIndex = 81
        Me.backR.Text = "backr"
        Me.backR.Visible = False
        '
        'backM
        '
        Me.backM.AutoSize = True
        Me.backM.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.backM.Enabled = False
        Me.backM.ForeColor = System.Drawing.Color.Navy
        Me.backM.Location = New System.Drawing.Point(33, 236)
        Me.backM.Name = "backM"
        Me.backM.Size = New System.Drawing.Size(36, 12)
        Me.backM.TabIndex = 80
        Me.backM.Text = "backm"
        Me.backM.Visible = False
        '
        'backF
        '
        Me.backF.AutoSize = True
        Me.backF.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.backF.Enabled = False
        Me.backF.ForeColor = System.Drawing.Color.Navy
        Me.backF.Location = New System.Drawing.Point(31, 224)
        Me.backF.Name = "backF"
        Me.backF.Size = New System.Drawing.Size(31, 12)
        Me.backF.TabIndex = 79
        Me.backF.Text = "backf"
        Me.backF.Visible = False
        '
        'verid
        '
        Me.verid.BackColor = System.Drawing.Color.White
        Me.verid.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.verid.Location = New System.Drawing.Point(80, 104)
        Me.verid.MaxLength = 64
        Me.verid.Name = "verid"
        Me.verid.Size = New System.Drawing.Size(87, 23)
        Me.verid.TabIndex = 3
        '
        'forPanel
        '
        Me.forPanel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.forPanel.BackColor = System.Drawing.Color.Transparent
        Me.forPanel.Controls.Add(Me.cmdForget3)
        Me.forPanel.Controls.Add(Me.userid2)
        Me.forPanel.Controls.Add(Me.cmdexit2)
        Me.forPanel.Controls.Add(Me.cmdForget2)
        Me.forPanel.Controls.Add(Me.userLabel)
        Me.forPanel.Controls.Add(Me.verLabel)
        Me.forPanel.Controls.Add(Me.verid2)
        Me.forPanel.Controls.Add(Me.email)
        Me.forPanel.Controls.Add(Me.mailLabel)
        Me.forPanel.Enabled = False
        Me.forPanel.Location = New System.Drawing.Point(242, 120)
        Me.forPanel.Name = "forPanel"
        Me.forPanel.Size = New System.Drawing.Size(380, 181)
        Me.forPanel.TabIndex = 90
        Me.forPanel.Visible = False
        '
        'userid2
        '
        Me.userid2.BackColor = System.Drawing.Color.White
        Me.userid2.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.userid2.Location = New System.Drawing.Point(111, 32)
        Me.userid2.MaxLength = 64
        Me.userid2.Name = "userid2"
        Me.userid2.Size = New System.Drawing.Size(206, 23)
        Me.userid2.TabIndex = 8
        '
        'verid2
        '
        Me.verid2.BackColor = System.Drawing.Color.White
        Me.verid2.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.verid2.Location = New System.Drawing.Point(111, 32)
        Me.verid2.MaxLength = 64
        Me.verid2.Name = "verid2"
        Me.verid2.Size = New System.Drawing.Size(206, 23)
        Me.verid2.TabIndex = 9
        '
        'email
        '
        Me.email.BackColor = System.Drawing.Color.White
        Me.email.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.email.Location = New System.Drawing.Point(111, 60)
        Me.email.MaxLength = 64
        Me.email.Name = "email"
        Me.email.Size = New System.Drawing.Size(206, 23)
        Me.email.TabIndex = 2
        '
        'basePanel
        '
        Me.basePanel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.basePanel.BackColor = System.Drawing.Color.Transparent
        Me.basePanel.Controls.Add(Me.updVer)
        Me.basePanel.Controls.Add(Me.cmdFact)
        Me.basePanel.Controls.Add(Me.factNum)
        Me.basePanel.Controls.Add(Me.factLabel)
        Me.basePanel.Controls.Add(Me.loginpwdMk)
        Me.basePanel.Controls.Add(Me.qxe)
        Me.basePanel.Controls.Add(Me.addShurt)
        Me.basePanel.Controls.Add(Me.cmdForget)
        Me.basePanel.Controls.Add(Me.sysLable)
        Me.basePanel.Controls.Add(Me.verImg)
        Me.basePanel.Controls.Add(Me.Label1)
        Me.basePanel.Controls.Add(Me.verid)
        Me.basePanel.Controls.Add(Me.qxeLabel)
        Me.basePanel.Controls.Add(Me.Label2)
        Me.basePanel.Controls.Add(Me.userid)
        Me.basePanel.Controls.Add(Me.cmdToolTip)
        Me.basePanel.Controls.Add(Me.btnLogin)
        Me.basePanel.Controls.Add(Me.btnExit)
        Me.basePanel.Controls.Add(Me.sysList)
        Me.basePanel.Location = New System.Drawing.Point(104, 116)
        Me.basePanel.Name = "basePanel"
        Me.basePanel.Size = New System.Drawing.Size(380, 239)
        Me.basePanel.TabIndex = 91
        '
        'factNum
        '
        Me.factNum.BackColor = System.Drawing.Color.White
        Me.factNum.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.factNum.Location = New System.Drawing.Point(80, 135)
        Me.factNum.MaxLength = 64
        Me.factNum.Name = "factNum"
        Me.factNum.Size = New System.Drawing.Size(87, 23)
        Me.factNum.TabIndex = 93
        '
        'userLabel
        '
        Me.userLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.userLabel.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.userLabel.ForeColor = System.Drawing.Color.Navy
        Me.userLabel.Location = New System.Drawing.Point(44, 31)
        Me.userLabel.Name = "userLabel"
        Me.userLabel.Size = New System.Drawing.Size(66, 24)
        Me.userLabel.TabIndex = 5
        Me.userLabel.Text = "帳號"
        Me.userLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'verLabel
        '
        Me.verLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.verLabel.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.verLabel.ForeColor = System.Drawing.Color.Navy
        Me.verLabel.Location = New System.Drawing.Point(44, 31)
        Me.verLabel.Name = "verLabel"
        Me.verLabel.Size = New System.Drawing.Size(66, 24)
        Me.verLabel.TabIndex = 10
        Me.verLabel.Text = "認證碼"
        Me.verLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'mailLabel
        '
        Me.mailLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mailLabel.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.mailLabel.ForeColor = System.Drawing.Color.Navy
        Me.mailLabel.Location = New System.Drawing.Point(44, 60)
        Me.mailLabel.Name = "mailLabel"
        Me.mailLabel.Size = New System.Drawing.Size(66, 24)
        Me.mailLabel.TabIndex = 3
        Me.mailLabel.Text = "信箱"
        Me.mailLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'funGrid
        '
        Me.funGrid.AllowUserToOrderColumns = True
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.funGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.funGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.funGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.funGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.v2type, Me.v2funid, Me.v2funname, Me.v2funkey, Me.v2fontsize, Me.v2fontname, Me.v2fontitalic, Me.v2fontbold, Me.v2fontcolor, Me.v2start, Me.v2funcnt, Me.v2width, Me.v2height, Me.v2Idno})
        Me.funGrid.Enabled = False
        Me.funGrid.Location = New System.Drawing.Point(3, 334)
        Me.funGrid.Name = "funGrid"
        Me.funGrid.RowHeadersWidth = 25
        Me.funGrid.RowTemplate.Height = 24
        Me.funGrid.Size = New System.Drawing.Size(95, 56)
        Me.funGrid.TabIndex = 74
        Me.funGrid.Visible = False
        '
        'v2type
        '
        Me.v2type.DisplayStyleForCurrentCellOnly = True
        Me.v2type.HeaderText = "類型"
        Me.v2type.Items.AddRange(New Object() {"11-單行目錄", "12-雙行目錄", "70-目錄程式", "80-程式", "81-圖表程式", "82-外部程式", "83-Word 檔案", "84-Excel 檔案", "85-URL", "86-程式(不會下載但含參數)", "88-Java程式", "90-結束"})
        Me.v2type.Name = "v2type"
        Me.v2type.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'v2funid
        '
        Me.v2funid.HeaderText = "功能代號及參數"
        Me.v2funid.Name = "v2funid"
        Me.v2funid.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.v2funid.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.v2funid.Width = 300
        '
        'v2funname
        '
        Me.v2funname.HeaderText = "功能名稱"
        Me.v2funname.Name = "v2funname"
        Me.v2funname.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.v2funname.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.v2funname.Width = 300
        '
        'v2funkey
        '
        Me.v2funkey.HeaderText = "功能鍵"
        Me.v2funkey.Name = "v2funkey"
        '
        'v2fontsize
        '
        Me.v2fontsize.HeaderText = "字體"
        Me.v2fontsize.Name = "v2fontsize"
        '
        'v2fontname
        '
        Me.v2fontname.HeaderText = "字型"
        Me.v2fontname.Name = "v2fontname"
        '
        'v2fontitalic
        '
        Me.v2fontitalic.HeaderText = "斜體"
        Me.v2fontitalic.Name = "v2fontitalic"
        '
        'v2fontbold
        '
        Me.v2fontbold.HeaderText = "粗體"
        Me.v2fontbold.Name = "v2fontbold"
        '
        'v2fontcolor
        '
        Me.v2fontcolor.HeaderText = "顏色"
        Me.v2fontcolor.Name = "v2fontcolor"
        '
        'v2start
        '
        Me.v2start.HeaderText = "起始位置"
        Me.v2start.Name = "v2start"
        '
        'v2funcnt
        '
        Me.v2funcnt.HeaderText = "功能數"
        Me.v2funcnt.Name = "v2funcnt"
        '
        'v2width
        '
        Me.v2width.HeaderText = "v2width"
        Me.v2width.Name = "v2width"
        '
        'v2height
        '
        Me.v2height.HeaderText = "v2height"
        Me.v2height.Name = "v2height"
        '
        'v2Idno
        '
        Me.v2Idno.HeaderText = "識別碼"
        Me.v2Idno.Name = "v2Idno"
        '
        'issueMsg
        '
        Me.issueMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.issueMsg.BackColor = System.Drawing.Color.Transparent
        Me.issueMsg.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.issueMsg.ForeColor = System.Drawing.Color.Red
        Me.issueMsg.Location = New System.Drawing.Point(32, 85)
        Me.issueMsg.Name = "issueMsg"
        Me.issueMsg.Size = New System.Drawing.Size(500, 32)
        Me.issueMsg.TabIndex = 72
        Me.issueMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'errMsg
        '
        Me.errMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.errMsg.BackColor = System.Drawing.Color.Transparent
        Me.errMsg.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.errMsg.ForeColor = System.Drawing.Color.Red
        Me.errMsg.Location = New System.Drawing.Point(0, 374)
        Me.errMsg.Name = "errMsg"
        Me.errMsg.Size = New System.Drawing.Size(563, 17)
        Me.errMsg.TabIndex = 7
        Me.errMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'helpmsg
        '
        Me.helpmsg.BackColor = System.Drawing.Color.Transparent
        Me.helpmsg.Dock = System.Windows.Forms.DockStyle.Top
        Me.helpmsg.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.helpmsg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.helpmsg.Location = New System.Drawing.Point(0, 0)
        Me.helpmsg.Name = "helpmsg"
        Me.helpmsg.Size = New System.Drawing.Size(563, 15)
        Me.helpmsg.TabIndex = 6
        Me.helpmsg.Text = "系統版本2.1.0  服務專線: (02)5550-0100"
        Me.helpmsg.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'factLabel
        '
        Me.factLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.factLabel.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.factLabel.ForeColor = System.Drawing.Color.Navy
        Me.factLabel.Location = New System.Drawing.Point(13, 135)
        Me.factLabel.Name = "factLabel"
        Me.factLabel.Size = New System.Drawing.Size(66, 24)
        Me.factLabel.TabIndex = 94
        Me.factLabel.Text = "通行碼"
        Me.factLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'loginpwdMk
        '
        Me.loginpwdMk.BackColor = System.Drawing.Color.Transparent
        Me.loginpwdMk.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.loginpwdMk.ForeColor = System.Drawing.Color.Navy
        Me.loginpwdMk.Image = CType(resources.GetObject("loginpwdMk.Image"), System.Drawing.Image)
        Me.loginpwdMk.Location = New System.Drawing.Point(244, 76)
        Me.loginpwdMk.Name = "loginpwdMk"
        Me.loginpwdMk.Size = New System.Drawing.Size(21, 18)
        Me.loginpwdMk.TabIndex = 92
        Me.loginpwdMk.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.loginpwdMk.Visible = False
        '
        'sysLable
        '
        Me.sysLable.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.sysLable.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.sysLable.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.sysLable.Location = New System.Drawing.Point(13, 16)
        Me.sysLable.Name = "sysLable"
        Me.sysLable.Size = New System.Drawing.Size(66, 24)
        Me.sysLable.TabIndex = 8
        Me.sysLable.Text = "系統別"
        Me.sysLable.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label1.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Navy
        Me.Label1.Location = New System.Drawing.Point(13, 45)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(66, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "帳號"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'qxeLabel
        '
        Me.qxeLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.qxeLabel.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.qxeLabel.ForeColor = System.Drawing.Color.Navy
        Me.qxeLabel.Location = New System.Drawing.Point(13, 74)
        Me.qxeLabel.Name = "qxeLabel"
        Me.qxeLabel.Size = New System.Drawing.Size(66, 24)
        Me.qxeLabel.TabIndex = 1
        Me.qxeLabel.Text = "密碼"
        Me.qxeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label2.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Navy
        Me.Label2.Location = New System.Drawing.Point(13, 104)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 24)
        Me.Label2.TabIndex = 86
        Me.Label2.Text = "驗證碼"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'valsaNor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ClientSize = New System.Drawing.Size(563, 391)
        Me.ControlBox = False
        Me.Controls.Add(Me.backt)
        Me.Controls.Add(Me.backR)
        Me.Controls.Add(Me.backM)
        Me.Controls.Add(Me.backF)
        Me.Controls.Add(Me.funGrid)
        Me.Controls.Add(Me.issueMsg)
        Me.Controls.Add(Me.bntClear)
        Me.Controls.Add(Me.errMsg)
        Me.Controls.Add(Me.helpmsg)
        Me.Controls.Add(Me.basePanel)
        Me.Controls.Add(Me.forPanel)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "valsaNor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "統計資料庫系統主目錄"
        Me.forPanel.ResumeLayout(False)
        Me.forPanel.PerformLayout()
        Me.basePanel.ResumeLayout(False)
        Me.basePanel.PerformLayout()
        CType(Me.funGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
