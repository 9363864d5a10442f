Partial Public Class sd17000
    Inherits stdForm

    Public WithEvents ftype As ComboBox
    Public WithEvents ffunid As textBox
    Friend WithEvents Label2 As Label
    Public WithEvents Label1 As Label
    Public WithEvents cmdExe As Button
    Public WithEvents fymt As ComboBox
    Friend WithEvents Label9 As Label
    Public WithEvents fymf As ComboBox
    Friend WithEvents Label8 As Label
    Public WithEvents cmdExit As Button
    Public WithEvents ffldid As textBox
    Public WithEvents Label3 As Label
    Public WithEvents procMsg As Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ftype = New ComboBox
        Me.ffunid = New textBox
        Me.Label2 = New Label
        Me.Label1 = New Label
        Me.cmdExe = New Button
        Me.fymt = New ComboBox
        Me.Label9 = New Label
        Me.fymf = New ComboBox
        Me.Label8 = New Label
        Me.cmdExit = New Button
        Me.ffldid = New textBox
        Me.Label3 = New Label
        Me.procMsg = New Label
        Me.Label17 = New Label
        Me.fclsid = New ComboBox
        Me.fBase = New checkBox
        Me.updValid = New checkBox
        Me.SkipPage = New checkBox
        Me.advChk = New checkBox
        Me.fYearUpdate = New checkBox
        Me.ftransLabel = New Label
        Me.fDisk = New checkBox
        Me.FAdvChk = New RadioButton
        Me.FDetail = New checkBox
        Me.fUpdate = New checkBox
        Me.fKeyIn = New checkBox
        Me.FMinMk = New checkBox
        Me.SkipYear = New checkBox
        Me.fDiskClear = New checkBox
        Me.FYearProc = New RadioButton
        Me.fChk = New RadioButton
        Me.fTransChk = New RadioButton
        Me.fTrans = New RadioButton
        Me.fbaseLabel = New Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'frmTimer
        '
        Me.frmTimer.Enabled = True
        '
        'helpBtn
        '
        Me.helpBtn.FlatAppearance.BorderSize = 0
        Me.helpBtn.Location = New System.Drawing.Point(779, 9)
        Me.helpBtn.UseWaitCursor = True
        '
        'endBtn
        '
        Me.endBtn.FlatAppearance.BorderSize = 0
        Me.endBtn.Location = New System.Drawing.Point(864, 9)
        Me.endBtn.UseWaitCursor = True
        '
        'ftype
        '
        Me.ftype.FormattingEnabled = True
        Me.ftype.Location = New System.Drawing.Point(80, 82)
        Me.ftype.Name = "ftype"
        Me.ftype.Size = New System.Drawing.Size(168, 20)
        Me.ftype.TabIndex = 2
        '
        'ffunid
        '
        Me.ffunid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ffunid.Location = New System.Drawing.Point(80, 108)
        Me.ffunid.Name = "ffunid"
        Me.ffunid.Size = New System.Drawing.Size(592, 22)
        Me.ffunid.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.ffunid, "可輸入100,200-300來搜尋功能代號為100或200~300之資料")
        '
        'Label2
        '
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(17, 110)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 20)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "功能代號"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(14, 83)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label1.Size = New System.Drawing.Size(59, 20)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "刊物別"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdExe
        '
        Me.cmdExe.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdExe.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdExe.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdExe.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdExe.Image = My.Resources.Resources.DISKS04
        Me.cmdExe.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdExe.Location = New System.Drawing.Point(9, 7)
        Me.cmdExe.Name = "cmdExe"
        Me.cmdExe.Size = New System.Drawing.Size(60, 24)
        Me.cmdExe.TabIndex = 12
        Me.cmdExe.Text = "執行"
        Me.cmdExe.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdExe.UseVisualStyleBackColor = False
        '
        'fymt
        '
        Me.fymt.FormattingEnabled = True
        Me.fymt.Location = New System.Drawing.Point(179, 56)
        Me.fymt.Name = "fymt"
        Me.fymt.Size = New System.Drawing.Size(69, 20)
        Me.fymt.TabIndex = 1
        '
        'Label9
        '
        Me.Label9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label9.Location = New System.Drawing.Point(155, 59)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(22, 18)
        Me.Label9.TabIndex = 31
        Me.Label9.Text = "至"
        '
        'fymf
        '
        Me.fymf.FormattingEnabled = True
        Me.fymf.IntegralHeight = False
        Me.fymf.Location = New System.Drawing.Point(80, 56)
        Me.fymf.Name = "fymf"
        Me.fymf.Size = New System.Drawing.Size(69, 20)
        Me.fymf.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label8.Location = New System.Drawing.Point(27, 56)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(48, 20)
        Me.Label8.TabIndex = 29
        Me.Label8.Text = "統計期"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdExit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdExit.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdExit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdExit.Image = My.Resources.Resources.cnl021
        Me.cmdExit.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdExit.Location = New System.Drawing.Point(72, 7)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(60, 24)
        Me.cmdExit.TabIndex = 13
        Me.cmdExit.Text = "結束"
        Me.cmdExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'ffldid
        '
        Me.ffldid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ffldid.Location = New System.Drawing.Point(80, 136)
        Me.ffldid.Name = "ffldid"
        Me.ffldid.Size = New System.Drawing.Size(592, 22)
        Me.ffldid.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.ffldid, "可輸入100,200-300來搜尋統計項目為100或200~300之資料")
        '
        'Label3
        '
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(17, 137)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 20)
        Me.Label3.TabIndex = 35
        Me.Label3.Text = "統計項目"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'procMsg
        '
        Me.procMsg.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.procMsg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.procMsg.Location = New System.Drawing.Point(482, 388)
        Me.procMsg.Name = "procMsg"
        Me.procMsg.Size = New System.Drawing.Size(226, 20)
        Me.procMsg.TabIndex = 55
        Me.procMsg.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label17
        '
        Me.Label17.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label17.Location = New System.Drawing.Point(272, 82)
        Me.Label17.Name = "Label17"
        Me.Label17.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label17.Size = New System.Drawing.Size(45, 20)
        Me.Label17.TabIndex = 113
        Me.Label17.Text = "業務別"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fclsid
        '
        Me.fclsid.FormattingEnabled = True
        Me.fclsid.Location = New System.Drawing.Point(321, 82)
        Me.fclsid.Name = "fclsid"
        Me.fclsid.Size = New System.Drawing.Size(168, 20)
        Me.fclsid.TabIndex = 114
        '
        'fBase
        '
        Me.fBase.AutoSize = True
        Me.fBase.Checked = True
        Me.fBase.CheckState = System.Windows.Forms.CheckState.Checked
        Me.fBase.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fBase.ForeColor = System.Drawing.Color.Maroon
        Me.fBase.Location = New System.Drawing.Point(129, 12)
        Me.fBase.Name = "fBase"
        Me.fBase.Size = New System.Drawing.Size(60, 16)
        Me.fBase.TabIndex = 6
        Me.fBase.Text = "資料庫"
        Me.ToolTip1.SetToolTip(Me.fBase, "來源為統計資料庫資料。")
        Me.fBase.UseVisualStyleBackColor = True
        '
        'updValid
        '
        Me.updValid.AutoSize = True
        Me.updValid.Enabled = False
        Me.updValid.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.updValid.ForeColor = System.Drawing.Color.Blue
        Me.updValid.Location = New System.Drawing.Point(353, 43)
        Me.updValid.Name = "updValid"
        Me.updValid.Size = New System.Drawing.Size(72, 16)
        Me.updValid.TabIndex = 12
        Me.updValid.Text = "更新效期"
        Me.updValid.UseVisualStyleBackColor = True
        Me.updValid.Visible = False
        '
        'SkipPage
        '
        Me.SkipPage.AutoSize = True
        Me.SkipPage.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.SkipPage.ForeColor = System.Drawing.Color.Blue
        Me.SkipPage.Location = New System.Drawing.Point(353, 74)
        Me.SkipPage.Name = "SkipPage"
        Me.SkipPage.Size = New System.Drawing.Size(96, 16)
        Me.SkipPage.TabIndex = 17
        Me.SkipPage.Text = "依統計項跳頁"
        Me.SkipPage.UseVisualStyleBackColor = True
        '
        'advChk
        '
        Me.advChk.AutoSize = True
        Me.advChk.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.advChk.ForeColor = System.Drawing.Color.Blue
        Me.advChk.Location = New System.Drawing.Point(156, 96)
        Me.advChk.Name = "advChk"
        Me.advChk.Size = New System.Drawing.Size(72, 16)
        Me.advChk.TabIndex = 19
        Me.advChk.Text = "進階檢核"
        Me.ToolTip1.SetToolTip(Me.advChk, "一般複分類檢核及進階檢核")
        Me.advChk.UseVisualStyleBackColor = True
        '
        'fYearUpdate
        '
        Me.fYearUpdate.AutoSize = True
        Me.fYearUpdate.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fYearUpdate.ForeColor = System.Drawing.Color.Blue
        Me.fYearUpdate.Location = New System.Drawing.Point(246, 43)
        Me.fYearUpdate.Name = "fYearUpdate"
        Me.fYearUpdate.Size = New System.Drawing.Size(84, 16)
        Me.fYearUpdate.TabIndex = 14
        Me.fYearUpdate.Text = "強制年累計"
        Me.fYearUpdate.UseVisualStyleBackColor = True
        '
        'ftransLabel
        '
        Me.ftransLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ftransLabel.Location = New System.Drawing.Point(3, 38)
        Me.ftransLabel.Name = "ftransLabel"
        Me.ftransLabel.Size = New System.Drawing.Size(59, 20)
        Me.ftransLabel.TabIndex = 42
        Me.ftransLabel.Text = "處理類別"
        Me.ftransLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'fDisk
        '
        Me.fDisk.AutoSize = True
        Me.fDisk.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fDisk.ForeColor = System.Drawing.Color.Maroon
        Me.fDisk.Location = New System.Drawing.Point(207, 12)
        Me.fDisk.Name = "fDisk"
        Me.fDisk.Size = New System.Drawing.Size(48, 16)
        Me.fDisk.TabIndex = 7
        Me.fDisk.Text = "媒體"
        Me.ToolTip1.SetToolTip(Me.fDisk, "來源為統計暫存檔資料。")
        Me.fDisk.UseVisualStyleBackColor = True
        '
        'FAdvChk
        '
        Me.FAdvChk.AutoSize = True
        Me.FAdvChk.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.FAdvChk.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.FAdvChk.Location = New System.Drawing.Point(66, 142)
        Me.FAdvChk.Name = "FAdvChk"
        Me.FAdvChk.Size = New System.Drawing.Size(75, 16)
        Me.FAdvChk.TabIndex = 56
        Me.FAdvChk.Text = "進階檢核"
        Me.ToolTip1.SetToolTip(Me.FAdvChk, "只處理進階檢核")
        Me.FAdvChk.UseVisualStyleBackColor = True
        '
        'FDetail
        '
        Me.FDetail.AutoSize = True
        Me.FDetail.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.FDetail.ForeColor = System.Drawing.Color.Blue
        Me.FDetail.Location = New System.Drawing.Point(156, 74)
        Me.FDetail.Name = "FDetail"
        Me.FDetail.Size = New System.Drawing.Size(84, 16)
        Me.FDetail.TabIndex = 15
        Me.FDetail.Text = "印明細資料"
        Me.FDetail.UseVisualStyleBackColor = True
        '
        'fUpdate
        '
        Me.fUpdate.AutoSize = True
        Me.fUpdate.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fUpdate.ForeColor = System.Drawing.Color.Blue
        Me.fUpdate.Location = New System.Drawing.Point(156, 43)
        Me.fUpdate.Name = "fUpdate"
        Me.fUpdate.Size = New System.Drawing.Size(72, 16)
        Me.fUpdate.TabIndex = 13
        Me.fUpdate.Text = "強制累計"
        Me.fUpdate.UseVisualStyleBackColor = True
        '
        'fKeyIn
        '
        Me.fKeyIn.AutoSize = True
        Me.fKeyIn.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fKeyIn.ForeColor = System.Drawing.Color.Maroon
        Me.fKeyIn.Location = New System.Drawing.Point(66, 12)
        Me.fKeyIn.Name = "fKeyIn"
        Me.fKeyIn.Size = New System.Drawing.Size(48, 16)
        Me.fKeyIn.TabIndex = 5
        Me.fKeyIn.Text = "建檔"
        Me.ToolTip1.SetToolTip(Me.fKeyIn, "來源為由統計資料維護資料。")
        Me.fKeyIn.UseVisualStyleBackColor = True
        '
        'FMinMk
        '
        Me.FMinMk.AutoSize = True
        Me.FMinMk.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.FMinMk.ForeColor = System.Drawing.Color.Blue
        Me.FMinMk.Location = New System.Drawing.Point(455, 74)
        Me.FMinMk.Name = "FMinMk"
        Me.FMinMk.Size = New System.Drawing.Size(108, 16)
        Me.FMinMk.TabIndex = 18
        Me.FMinMk.Text = "不以較大值為主"
        Me.FMinMk.UseVisualStyleBackColor = True
        '
        'SkipYear
        '
        Me.SkipYear.AutoSize = True
        Me.SkipYear.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.SkipYear.ForeColor = System.Drawing.Color.Blue
        Me.SkipYear.Location = New System.Drawing.Point(246, 74)
        Me.SkipYear.Name = "SkipYear"
        Me.SkipYear.Size = New System.Drawing.Size(96, 16)
        Me.SkipYear.TabIndex = 16
        Me.SkipYear.Text = "依統計年跳頁"
        Me.SkipYear.UseVisualStyleBackColor = True
        '
        'fDiskClear
        '
        Me.fDiskClear.AutoSize = True
        Me.fDiskClear.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fDiskClear.ForeColor = System.Drawing.Color.Maroon
        Me.fDiskClear.Location = New System.Drawing.Point(279, 13)
        Me.fDiskClear.Name = "fDiskClear"
        Me.fDiskClear.Size = New System.Drawing.Size(104, 16)
        Me.fDiskClear.TabIndex = 8
        Me.fDiskClear.Text = "媒體(清資料庫)"
        Me.ToolTip1.SetToolTip(Me.fDiskClear, "來源為統計暫存檔資料，轉入資料庫時先刪除。")
        Me.fDiskClear.UseVisualStyleBackColor = True
        '
        'FYearProc
        '
        Me.FYearProc.AutoSize = True
        Me.FYearProc.Enabled = False
        Me.FYearProc.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.FYearProc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.FYearProc.Location = New System.Drawing.Point(65, 164)
        Me.FYearProc.Name = "FYearProc"
        Me.FYearProc.Size = New System.Drawing.Size(88, 16)
        Me.FYearProc.TabIndex = 115
        Me.FYearProc.Text = "年資料累計"
        Me.ToolTip1.SetToolTip(Me.FYearProc, "只處理年資料之彙總組裡")
        Me.FYearProc.UseVisualStyleBackColor = True
        Me.FYearProc.Visible = False
        '
        'fChk
        '
        Me.fChk.AutoSize = True
        Me.fChk.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fChk.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.fChk.Location = New System.Drawing.Point(64, 74)
        Me.fChk.Name = "fChk"
        Me.fChk.Size = New System.Drawing.Size(75, 16)
        Me.fChk.TabIndex = 10
        Me.fChk.Text = "檢核報表"
        Me.ToolTip1.SetToolTip(Me.fChk, "一般複分類檢核")
        Me.fChk.UseVisualStyleBackColor = True
        '
        'fTransChk
        '
        Me.fTransChk.AutoSize = True
        Me.fTransChk.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fTransChk.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.fTransChk.Location = New System.Drawing.Point(66, 118)
        Me.fTransChk.Name = "fTransChk"
        Me.fTransChk.Size = New System.Drawing.Size(114, 16)
        Me.fTransChk.TabIndex = 11
        Me.fTransChk.Text = "檢核正確後轉檔"
        Me.ToolTip1.SetToolTip(Me.fTransChk, "檢核正確後轉檔")
        Me.fTransChk.UseVisualStyleBackColor = True
        '
        'fTrans
        '
        Me.fTrans.AutoSize = True
        Me.fTrans.Checked = True
        Me.fTrans.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fTrans.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.fTrans.Location = New System.Drawing.Point(65, 42)
        Me.fTrans.Name = "fTrans"
        Me.fTrans.Size = New System.Drawing.Size(49, 16)
        Me.fTrans.TabIndex = 9
        Me.fTrans.TabStop = True
        Me.fTrans.Text = "轉檔"
        Me.fTrans.UseVisualStyleBackColor = True
        '
        'fbaseLabel
        '
        Me.fbaseLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.fbaseLabel.Location = New System.Drawing.Point(3, 9)
        Me.fbaseLabel.Name = "fbaseLabel"
        Me.fbaseLabel.Size = New System.Drawing.Size(59, 20)
        Me.fbaseLabel.TabIndex = 37
        Me.fbaseLabel.Text = "處理性質"
        Me.fbaseLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.fbaseLabel)
        Me.Panel1.Controls.Add(Me.fTrans)
        Me.Panel1.Controls.Add(Me.fTransChk)
        Me.Panel1.Controls.Add(Me.fChk)
        Me.Panel1.Controls.Add(Me.FYearProc)
        Me.Panel1.Controls.Add(Me.fDiskClear)
        Me.Panel1.Controls.Add(Me.SkipYear)
        Me.Panel1.Controls.Add(Me.FMinMk)
        Me.Panel1.Controls.Add(Me.fKeyIn)
        Me.Panel1.Controls.Add(Me.fUpdate)
        Me.Panel1.Controls.Add(Me.FDetail)
        Me.Panel1.Controls.Add(Me.FAdvChk)
        Me.Panel1.Controls.Add(Me.fDisk)
        Me.Panel1.Controls.Add(Me.ftransLabel)
        Me.Panel1.Controls.Add(Me.fYearUpdate)
        Me.Panel1.Controls.Add(Me.advChk)
        Me.Panel1.Controls.Add(Me.SkipPage)
        Me.Panel1.Controls.Add(Me.updValid)
        Me.Panel1.Controls.Add(Me.fBase)
        Me.Panel1.Location = New System.Drawing.Point(29, 164)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(643, 185)
        Me.Panel1.TabIndex = 116
        '
        'sd17000
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.MintCream
        Me.ClientSize = New System.Drawing.Size(708, 438)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.fclsid)
        Me.Controls.Add(Me.procMsg)
        Me.Controls.Add(Me.ffldid)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.fymt)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.fymf)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.ftype)
        Me.Controls.Add(Me.ffunid)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdExe)
        Me.Controls.Add(Me.Panel1)
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Name = "sd17000"
        Me.ShowInTaskbar = False
        Me.Text = "統計項目檢核/轉檔作業[sd17000]"
        Me.UseWaitCursor = True
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.cmdExe, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.ffunid, 0)
        Me.Controls.SetChildIndex(Me.ftype, 0)
        Me.Controls.SetChildIndex(Me.Label8, 0)
        Me.Controls.SetChildIndex(Me.fymf, 0)
        Me.Controls.SetChildIndex(Me.Label9, 0)
        Me.Controls.SetChildIndex(Me.fymt, 0)
        Me.Controls.SetChildIndex(Me.cmdExit, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.ffldid, 0)
        Me.Controls.SetChildIndex(Me.procMsg, 0)
        Me.Controls.SetChildIndex(Me.fclsid, 0)
        Me.Controls.SetChildIndex(Me.Label17, 0)
        Me.Controls.SetChildIndex(Me.helpBtn, 0)
        Me.Controls.SetChildIndex(Me.endBtn, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label17 As Label
    Friend WithEvents fclsid As ComboBox
    Public WithEvents fBase As checkBox
    Public WithEvents updValid As checkBox
    Public WithEvents SkipPage As checkBox
    Public WithEvents advChk As checkBox
    Public WithEvents fYearUpdate As checkBox
    Friend WithEvents ftransLabel As Label
    Public WithEvents fDisk As checkBox
    Public WithEvents FAdvChk As RadioButton
    Public WithEvents FDetail As checkBox
    Public WithEvents fUpdate As checkBox
    Public WithEvents fKeyIn As checkBox
    Public WithEvents FMinMk As checkBox
    Public WithEvents SkipYear As checkBox
    Public WithEvents fDiskClear As checkBox
    Public WithEvents FYearProc As RadioButton
    Public WithEvents fChk As RadioButton
    Public WithEvents fTransChk As RadioButton
    Public WithEvents fTrans As RadioButton
    Public WithEvents fbaseLabel As Label
    Public WithEvents Panel1 As System.Windows.Forms.Panel
End Class
