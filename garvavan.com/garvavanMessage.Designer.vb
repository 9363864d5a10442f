<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class garvavanMessage
    Inherits garvavan.com.stdForm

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
    '可以使用 Windows Form 設考工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("系統公告")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("收件未回復")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("收件已回復")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("收件紀錄", New System.Windows.Forms.TreeNode() {TreeNode2, TreeNode3})
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("寄件未回復")
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("寄件已回復")
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("寄件紀錄", New System.Windows.Forms.TreeNode() {TreeNode5, TreeNode6})
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("草稿匣")
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.mailTree = New Global.garvavan.com.TreeView()
        Me.mailGrid = New Global.garvavan.com.DataGridView()
        Me.vsenddttime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vsendnm = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vrecnm = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vsubject = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vretdttime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vattachCnt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vrettext = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vsendmk = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.key = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmdIsu = New Global.garvavan.com.Button()
        Me.cmdDel = New Global.garvavan.com.Button()
        Me.CmdExe = New Global.garvavan.com.Button()
        Me.attachFile = New Global.garvavan.com.textBox()
        Me.Label12 = New Global.garvavan.com.Label()
        Me.Label11 = New Global.garvavan.com.Label()
        Me.rettext = New Global.garvavan.com.textBox()
        Me.sendid = New Global.garvavan.com.textBox()
        Me.Label10 = New Global.garvavan.com.Label()
        Me.retid = New Global.garvavan.com.textBox()
        Me.Label9 = New Global.garvavan.com.Label()
        Me.msgText = New Global.garvavan.com.textBox()
        Me.Label8 = New Global.garvavan.com.Label()
        Me.subject = New Global.garvavan.com.textBox()
        Me.Label7 = New Global.garvavan.com.Label()
        Me.rettime = New Global.garvavan.com.textBox()
        Me.Label5 = New Global.garvavan.com.Label()
        Me.retdt = New Global.garvavan.com.textBox()
        Me.Label6 = New Global.garvavan.com.Label()
        Me.cmdSave = New Global.garvavan.com.Button()
        Me.recnm = New Global.garvavan.com.textBox()
        Me.Label3 = New Global.garvavan.com.Label()
        Me.sendnm = New Global.garvavan.com.textBox()
        Me.Label2 = New Global.garvavan.com.Label()
        Me.sendtime = New Global.garvavan.com.textBox()
        Me.Label1 = New Global.garvavan.com.Label()
        Me.senddt = New Global.garvavan.com.dateBox()
        Me.Label4 = New Global.garvavan.com.Label()
        Me.cmdAdd = New Global.garvavan.com.Button()
        Me.cmdExit = New Global.garvavan.com.Button()
        Me.dateRange = New System.Windows.Forms.ComboBox()
        Me.cmdFresh = New Global.garvavan.com.Button()
        Me.cmdBatch = New Global.garvavan.com.Button()
        Me.keyWord = New Global.garvavan.com.textBox()
        CType(Me.mailGrid,System.ComponentModel.ISupportInitialize).BeginInit
        Me.Panel1.SuspendLayout
        Me.SuspendLayout
        '
        'frmTimer
        '
        Me.frmTimer.Enabled = true
        Me.frmTimer.Interval = 600000
        '
        'helpBtn
        '
        Me.helpBtn.FlatAppearance.BorderSize = 0
        Me.helpBtn.Location = New System.Drawing.Point(656, 9)
        Me.helpBtn.UseWaitCursor = true
        '
        'endBtn
        '
        Me.endBtn.FlatAppearance.BorderSize = 0
        Me.endBtn.Location = New System.Drawing.Point(741, 9)
        Me.endBtn.UseWaitCursor = true
        '
        'mailTree
        '
        Me.mailTree.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.mailTree.BackColor = System.Drawing.Color.Ivory
        Me.mailTree.ForeColor = System.Drawing.Color.Navy
        Me.mailTree.Location = New System.Drawing.Point(1, 96)
        Me.mailTree.Name = "mailTree"
        TreeNode1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(192,Byte),Integer))
        TreeNode1.Name = "mail80"
        TreeNode1.Text = "系統公告"
        TreeNode2.Name = "mail11"
        TreeNode2.Text = "收件未回復"
        TreeNode3.Name = "mail12"
        TreeNode3.Text = "收件已回復"
        TreeNode4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(192,Byte),Integer))
        TreeNode4.Name = "mail10"
        TreeNode4.NodeFont = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        TreeNode4.Text = "收件紀錄"
        TreeNode5.Name = "mail21"
        TreeNode5.Text = "寄件未回復"
        TreeNode6.Name = "mail22"
        TreeNode6.Text = "寄件已回復"
        TreeNode7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(192,Byte),Integer))
        TreeNode7.Name = "mail20"
        TreeNode7.NodeFont = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        TreeNode7.Text = "寄件紀錄"
        TreeNode8.ForeColor = System.Drawing.Color.Maroon
        TreeNode8.Name = "mail90"
        TreeNode8.NodeFont = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        TreeNode8.Text = "草稿匣"
        Me.mailTree.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode4, TreeNode7, TreeNode8})
        Me.mailTree.Size = New System.Drawing.Size(116, 200)
        Me.mailTree.TabIndex = 1
        '
        'mailGrid
        '
        Me.mailGrid.AllowUserToAddRows = false
        Me.mailGrid.AllowUserToDeleteRows = false
        Me.mailGrid.AllowUserToOrderColumns = true
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.mailGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.mailGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.mailGrid.BackgroundColor = System.Drawing.Color.Ivory
        Me.mailGrid.ColumnHeadersHeight = 20
        Me.mailGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.vsenddttime, Me.vsendnm, Me.vrecnm, Me.vsubject, Me.vretdttime, Me.vattachCnt, Me.vrettext, Me.vsendmk, Me.key})
        Me.mailGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.mailGrid.Location = New System.Drawing.Point(122, 2)
        Me.mailGrid.Name = "mailGrid"
        Me.mailGrid.ReadOnly = true
        Me.mailGrid.RowHeadersWidth = 50
        Me.mailGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.mailGrid.RowTemplate.Height = 24
        Me.mailGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.mailGrid.Size = New System.Drawing.Size(681, 294)
        Me.mailGrid.TabIndex = 12
        '
        'vsenddttime
        '
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.vsenddttime.DefaultCellStyle = DataGridViewCellStyle2
        Me.vsenddttime.HeaderText = "傳送時間"
        Me.vsenddttime.Name = "vsenddttime"
        Me.vsenddttime.ReadOnly = true
        Me.vsenddttime.Width = 80
        '
        'vsendnm
        '
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.vsendnm.DefaultCellStyle = DataGridViewCellStyle3
        Me.vsendnm.HeaderText = "傳送名稱"
        Me.vsendnm.Name = "vsendnm"
        Me.vsendnm.ReadOnly = true
        Me.vsendnm.Width = 120
        '
        'vrecnm
        '
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.vrecnm.DefaultCellStyle = DataGridViewCellStyle4
        Me.vrecnm.HeaderText = "收接名稱"
        Me.vrecnm.Name = "vrecnm"
        Me.vrecnm.ReadOnly = true
        Me.vrecnm.Width = 120
        '
        'vsubject
        '
        Me.vsubject.HeaderText = "主旨"
        Me.vsubject.Name = "vsubject"
        Me.vsubject.ReadOnly = true
        Me.vsubject.Width = 200
        '
        'vretdttime
        '
        Me.vretdttime.HeaderText = "回復時間"
        Me.vretdttime.Name = "vretdttime"
        Me.vretdttime.ReadOnly = true
        Me.vretdttime.Width = 80
        '
        'vattachCnt
        '
        Me.vattachCnt.HeaderText = "附件數"
        Me.vattachCnt.Name = "vattachCnt"
        Me.vattachCnt.ReadOnly = true
        Me.vattachCnt.Width = 75
        '
        'vrettext
        '
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.vrettext.DefaultCellStyle = DataGridViewCellStyle5
        Me.vrettext.HeaderText = "回復內容"
        Me.vrettext.Name = "vrettext"
        Me.vrettext.ReadOnly = true
        Me.vrettext.Width = 200
        '
        'vsendmk
        '
        Me.vsendmk.HeaderText = "傳送註記"
        Me.vsendmk.Name = "vsendmk"
        Me.vsendmk.ReadOnly = true
        Me.vsendmk.Width = 60
        '
        'key
        '
        Me.key.HeaderText = "鍵值"
        Me.key.Name = "key"
        Me.key.ReadOnly = true
        Me.key.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.key.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.key.Visible = false
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.Azure
        Me.Panel1.Controls.Add(Me.cmdIsu)
        Me.Panel1.Controls.Add(Me.cmdDel)
        Me.Panel1.Controls.Add(Me.CmdExe)
        Me.Panel1.Controls.Add(Me.attachFile)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.rettext)
        Me.Panel1.Controls.Add(Me.sendid)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.retid)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.msgText)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.subject)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.rettime)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.retdt)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.cmdSave)
        Me.Panel1.Controls.Add(Me.recnm)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.sendnm)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.sendtime)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.senddt)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Location = New System.Drawing.Point(0, 302)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(806, 255)
        Me.Panel1.TabIndex = 13
        '
        'cmdIsu
        '
        Me.cmdIsu.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(192,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.cmdIsu.ForeColor = System.Drawing.Color.Blue
        Me.cmdIsu.Location = New System.Drawing.Point(8, 29)
        Me.cmdIsu.Name = "cmdIsu"
        Me.cmdIsu.Size = New System.Drawing.Size(45, 20)
        Me.cmdIsu.TabIndex = 43
        Me.cmdIsu.Text = "公告"
        Me.ToolTip1.SetToolTip(Me.cmdIsu, "公告訊息不需定義接收帳戶就可讓所有用戶看到該則訊息")
        Me.cmdIsu.UseVisualStyleBackColor = false
        '
        'cmdDel
        '
        Me.cmdDel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.cmdDel.ForeColor = System.Drawing.Color.Blue
        Me.cmdDel.Location = New System.Drawing.Point(101, 6)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(45, 20)
        Me.cmdDel.TabIndex = 42
        Me.cmdDel.Text = "刪除"
        Me.cmdDel.UseVisualStyleBackColor = false
        '
        'CmdExe
        '
        Me.CmdExe.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.CmdExe.ForeColor = System.Drawing.Color.Blue
        Me.CmdExe.Location = New System.Drawing.Point(7, 6)
        Me.CmdExe.Name = "CmdExe"
        Me.CmdExe.Size = New System.Drawing.Size(45, 20)
        Me.CmdExe.TabIndex = 41
        Me.CmdExe.Text = "傳送"
        Me.CmdExe.UseVisualStyleBackColor = false
        '
        'attachFile
        '
        Me.attachFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.attachFile.BackColor = System.Drawing.Color.Linen
        Me.attachFile.Location = New System.Drawing.Point(216, 229)
        Me.attachFile.MaxLength = 35535
        Me.attachFile.Multiline = true
        Me.attachFile.Name = "attachFile"
        Me.attachFile.ReadOnly = true
        Me.attachFile.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.attachFile.Size = New System.Drawing.Size(587, 25)
        Me.attachFile.TabIndex = 38
        Me.ToolTip1.SetToolTip(Me.attachFile, "點選可選取檔案")
        '
        'Label12
        '
        Me.Label12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.Label12.Location = New System.Drawing.Point(182, 229)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(33, 20)
        Me.Label12.TabIndex = 37
        Me.Label12.Text = "附件"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.Label11.ForeColor = System.Drawing.Color.Maroon
        Me.Label11.Location = New System.Drawing.Point(184, 194)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(30, 33)
        Me.Label11.TabIndex = 35
        Me.Label11.Text = "回復內容"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rettext
        '
        Me.rettext.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.rettext.ForeColor = System.Drawing.Color.Maroon
        Me.rettext.Location = New System.Drawing.Point(216, 194)
        Me.rettext.MaxLength = 35535
        Me.rettext.Multiline = true
        Me.rettext.Name = "rettext"
        Me.rettext.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.rettext.Size = New System.Drawing.Size(587, 33)
        Me.rettext.TabIndex = 36
        '
        'sendid
        '
        Me.sendid.BackColor = System.Drawing.Color.Ivory
        Me.sendid.Location = New System.Drawing.Point(74, 118)
        Me.sendid.MaxLength = 60
        Me.sendid.Name = "sendid"
        Me.sendid.ReadOnly = true
        Me.sendid.Size = New System.Drawing.Size(88, 22)
        Me.sendid.TabIndex = 33
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(6, 118)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(62, 20)
        Me.Label10.TabIndex = 34
        Me.Label10.Text = "傳送者"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'retid
        '
        Me.retid.BackColor = System.Drawing.Color.Ivory
        Me.retid.Location = New System.Drawing.Point(74, 204)
        Me.retid.MaxLength = 60
        Me.retid.Name = "retid"
        Me.retid.ReadOnly = true
        Me.retid.Size = New System.Drawing.Size(88, 22)
        Me.retid.TabIndex = 31
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.Label9.Location = New System.Drawing.Point(6, 204)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(62, 20)
        Me.Label9.TabIndex = 32
        Me.Label9.Text = "回復者"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'msgText
        '
        Me.msgText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.msgText.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.msgText.Location = New System.Drawing.Point(217, 76)
        Me.msgText.MaxLength = 35535
        Me.msgText.Multiline = true
        Me.msgText.Name = "msgText"
        Me.msgText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.msgText.Size = New System.Drawing.Size(586, 117)
        Me.msgText.TabIndex = 30
        '
        'Label8
        '
        Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.Label8.Location = New System.Drawing.Point(182, 75)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(32, 20)
        Me.Label8.TabIndex = 29
        Me.Label8.Text = "內容"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'subject
        '
        Me.subject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.subject.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.subject.Location = New System.Drawing.Point(217, 34)
        Me.subject.MaxLength = 35535
        Me.subject.Multiline = true
        Me.subject.Name = "subject"
        Me.subject.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.subject.Size = New System.Drawing.Size(586, 41)
        Me.subject.TabIndex = 26
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.Label7.Location = New System.Drawing.Point(182, 38)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(31, 36)
        Me.Label7.TabIndex = 27
        Me.Label7.Text = "主旨"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rettime
        '
        Me.rettime.BackColor = System.Drawing.Color.Ivory
        Me.rettime.Location = New System.Drawing.Point(74, 175)
        Me.rettime.MaxLength = 60
        Me.rettime.Name = "rettime"
        Me.rettime.ReadOnly = true
        Me.rettime.Size = New System.Drawing.Size(88, 22)
        Me.rettime.TabIndex = 24
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.Label5.Location = New System.Drawing.Point(6, 175)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(62, 20)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "回復時間"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'retdt
        '
        Me.retdt.BackColor = System.Drawing.Color.Ivory
        Me.retdt.Location = New System.Drawing.Point(74, 147)
        Me.retdt.MaxLength = 60
        Me.retdt.Name = "retdt"
        Me.retdt.ReadOnly = true
        Me.retdt.Size = New System.Drawing.Size(88, 22)
        Me.retdt.TabIndex = 22
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.Label6.Location = New System.Drawing.Point(6, 147)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(62, 20)
        Me.Label6.TabIndex = 23
        Me.Label6.Text = "回復日期"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.cmdSave.ForeColor = System.Drawing.Color.Maroon
        Me.cmdSave.Location = New System.Drawing.Point(54, 6)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(45, 20)
        Me.cmdSave.TabIndex = 21
        Me.cmdSave.Text = "暫存"
        Me.cmdSave.UseVisualStyleBackColor = false
        '
        'recnm
        '
        Me.recnm.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.recnm.BackColor = System.Drawing.Color.Azure
        Me.recnm.Location = New System.Drawing.Point(415, 2)
        Me.recnm.MaxLength = 35535
        Me.recnm.Multiline = true
        Me.recnm.Name = "recnm"
        Me.recnm.ReadOnly = true
        Me.recnm.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.recnm.Size = New System.Drawing.Size(388, 30)
        Me.recnm.TabIndex = 19
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.Label3.Location = New System.Drawing.Point(380, 2)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(37, 31)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "接收帳號"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'sendnm
        '
        Me.sendnm.BackColor = System.Drawing.Color.AliceBlue
        Me.sendnm.Location = New System.Drawing.Point(218, 2)
        Me.sendnm.MaxLength = 35535
        Me.sendnm.Multiline = true
        Me.sendnm.Name = "sendnm"
        Me.sendnm.ReadOnly = true
        Me.sendnm.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.sendnm.Size = New System.Drawing.Size(156, 30)
        Me.sendnm.TabIndex = 17
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(180, 2)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 30)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "傳送帳號"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'sendtime
        '
        Me.sendtime.BackColor = System.Drawing.Color.Ivory
        Me.sendtime.Location = New System.Drawing.Point(74, 90)
        Me.sendtime.MaxLength = 60
        Me.sendtime.Name = "sendtime"
        Me.sendtime.ReadOnly = true
        Me.sendtime.Size = New System.Drawing.Size(88, 22)
        Me.sendtime.TabIndex = 15
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(6, 91)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 20)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "傳送時間"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'senddt
        '
        Me.senddt.BackColor = System.Drawing.Color.Ivory
        Me.senddt.format = ""
        Me.senddt.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.senddt.isNumeric = 1
        Me.senddt.Location = New System.Drawing.Point(74, 62)
        Me.senddt.MaxLength = 60
        Me.senddt.Name = "senddt"
        Me.senddt.ReadOnly = true
        Me.senddt.replace = 0
        Me.senddt.Size = New System.Drawing.Size(88, 22)
        Me.senddt.TabIndex = 13
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(6, 63)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(62, 20)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "傳送日期"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.cmdAdd.ForeColor = System.Drawing.Color.Blue
        Me.cmdAdd.Location = New System.Drawing.Point(0, 29)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(61, 19)
        Me.cmdAdd.TabIndex = 42
        Me.cmdAdd.Text = "新增郵件"
        Me.cmdAdd.UseVisualStyleBackColor = false
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.cmdExit.ForeColor = System.Drawing.Color.Maroon
        Me.cmdExit.Location = New System.Drawing.Point(61, 2)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(60, 24)
        Me.cmdExit.TabIndex = 43
        Me.cmdExit.Text = "結束"
        Me.cmdExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdExit.UseVisualStyleBackColor = false
        '
        'dateRange
        '
        Me.dateRange.FormattingEnabled = true
        Me.dateRange.Items.AddRange(New Object() {"1-本日", "2-最近7天", "3-最近1個月", "4-最近3個月", "5-最近1年", "9-全部"})
        Me.dateRange.Location = New System.Drawing.Point(3, 52)
        Me.dateRange.Name = "dateRange"
        Me.dateRange.Size = New System.Drawing.Size(114, 20)
        Me.dateRange.TabIndex = 44
        Me.dateRange.Text = "1-本日"
        '
        'cmdFresh
        '
        Me.cmdFresh.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.cmdFresh.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdFresh.Font = New System.Drawing.Font("新細明體", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.cmdFresh.ForeColor = System.Drawing.Color.Blue
        Me.cmdFresh.Location = New System.Drawing.Point(1, 2)
        Me.cmdFresh.Name = "cmdFresh"
        Me.cmdFresh.Size = New System.Drawing.Size(60, 24)
        Me.cmdFresh.TabIndex = 45
        Me.cmdFresh.Text = "重整"
        Me.cmdFresh.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdFresh.UseVisualStyleBackColor = false
        '
        'cmdBatch
        '
        Me.cmdBatch.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.cmdBatch.ForeColor = System.Drawing.Color.Blue
        Me.cmdBatch.Location = New System.Drawing.Point(60, 29)
        Me.cmdBatch.Name = "cmdBatch"
        Me.cmdBatch.Size = New System.Drawing.Size(61, 19)
        Me.cmdBatch.TabIndex = 46
        Me.cmdBatch.Text = "整批回復"
        Me.cmdBatch.UseVisualStyleBackColor = false
        '
        'keyWord
        '
        Me.keyWord.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.keyWord.Location = New System.Drawing.Point(2, 73)
        Me.keyWord.MaxLength = 35535
        Me.keyWord.Name = "keyWord"
        Me.keyWord.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.keyWord.Size = New System.Drawing.Size(115, 22)
        Me.keyWord.TabIndex = 47
        Me.ToolTip1.SetToolTip(Me.keyWord, "搜尋郵件關鍵字")
        '
        'garvavanMessage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 12!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Honeydew
        Me.ClientSize = New System.Drawing.Size(807, 579)
        Me.ControlBox = false
        Me.Controls.Add(Me.keyWord)
        Me.Controls.Add(Me.cmdFresh)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdBatch)
        Me.Controls.Add(Me.dateRange)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.mailGrid)
        Me.Controls.Add(Me.mailTree)
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.Name = "garvavanMessage"
        Me.ShowInTaskbar = false
        Me.Text = "郵件紀錄處理功能[message]"
        Me.UseWaitCursor = true
        Me.Controls.SetChildIndex(Me.helpBtn, 0)
        Me.Controls.SetChildIndex(Me.endBtn, 0)
        Me.Controls.SetChildIndex(Me.mailTree, 0)
        Me.Controls.SetChildIndex(Me.mailGrid, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.cmdAdd, 0)
        Me.Controls.SetChildIndex(Me.dateRange, 0)
        Me.Controls.SetChildIndex(Me.cmdBatch, 0)
        Me.Controls.SetChildIndex(Me.cmdExit, 0)
        Me.Controls.SetChildIndex(Me.cmdFresh, 0)
        Me.Controls.SetChildIndex(Me.keyWord, 0)
        CType(Me.mailGrid,System.ComponentModel.ISupportInitialize).EndInit
        Me.Panel1.ResumeLayout(false)
        Me.Panel1.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Public WithEvents mailTree As garvavan.com.TreeView
    Friend WithEvents mailGrid As garvavan.com.DataGridView
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rettime As garvavan.com.textBox
    Friend WithEvents Label5 As garvavan.com.Label
    Friend WithEvents retdt As garvavan.com.textBox
    Friend WithEvents Label6 As garvavan.com.Label
    Public WithEvents cmdSave As garvavan.com.Button
    Friend WithEvents recnm As garvavan.com.textBox
    Friend WithEvents Label3 As garvavan.com.Label
    Friend WithEvents sendnm As garvavan.com.textBox
    Friend WithEvents Label2 As garvavan.com.Label
    Friend WithEvents sendtime As garvavan.com.textBox
    Friend WithEvents Label1 As garvavan.com.Label
    Friend WithEvents senddt As garvavan.com.dateBox
    Friend WithEvents Label4 As garvavan.com.Label
    Friend WithEvents Label12 As garvavan.com.Label
    Friend WithEvents Label11 As garvavan.com.Label
    Friend WithEvents rettext As garvavan.com.textBox
    Friend WithEvents sendid As garvavan.com.textBox
    Friend WithEvents Label10 As garvavan.com.Label
    Friend WithEvents retid As garvavan.com.textBox
    Friend WithEvents Label9 As garvavan.com.Label
    Friend WithEvents msgText As garvavan.com.textBox
    Friend WithEvents Label8 As garvavan.com.Label
    Friend WithEvents subject As garvavan.com.textBox
    Friend WithEvents Label7 As garvavan.com.Label
    Friend WithEvents attachFile As garvavan.com.textBox
    Public WithEvents CmdExe As garvavan.com.Button
    Public WithEvents cmdDel As garvavan.com.Button
    Public WithEvents cmdAdd As garvavan.com.Button
    Public WithEvents cmdExit As garvavan.com.Button
    Friend WithEvents dateRange As System.Windows.Forms.ComboBox
    Public WithEvents cmdFresh As garvavan.com.Button
    Public WithEvents cmdBatch As garvavan.com.Button
    Public WithEvents cmdIsu As garvavan.com.Button
    Friend WithEvents vsenddttime As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vsendnm As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vrecnm As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vsubject As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vretdttime As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vattachCnt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vrettext As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vsendmk As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents key As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents keyWord As garvavan.com.textBox
End Class
