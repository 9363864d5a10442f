Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

    Public WithEvents TabControl1 As TabControl
    Friend WithEvents TabQuery As TabPage
    Friend WithEvents CmdDel As Button
    Friend WithEvents cmdUpd As Button
    Friend WithEvents cmdAdd As Button
    Friend WithEvents cmdQuery As Button
    Friend WithEvents fcnamelabel As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents dataGrid1 As DataGridView
    Friend WithEvents cmdExit As Button
    Public WithEvents TabData As TabPage
    Friend WithEvents trsTime As textBox
    Friend WithEvents trsdt As textBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents descs As RichTextBox
    Public WithEvents CmdNxt As Button
    Public WithEvents cmdPrv As Button
    Friend WithEvents LabelRemark As Label
    Public WithEvents CmdCls As Button
    Public WithEvents CmdSet As Button
    Public WithEvents CmdPrvTab As Button
    Public WithEvents cmdExe As Button
    Friend WithEvents errmsg As Label
    Friend WithEvents Label5 As Label
    Public WithEvents cmdXls As Button
    Public WithEvents fcname As textBox
    Public WithEvents ffileid As textBox
    Public WithEvents cname As textBox
    Public WithEvents fileid As textBox
    Public WithEvents xlsFilePath As textBox
    Friend WithEvents vfileid As DataGridViewTextBoxColumn
    Friend WithEvents vcname As DataGridViewTextBoxColumn
    Friend WithEvents vtrsdt As DataGridViewTextBoxColumn
    Friend WithEvents vtrstime As DataGridViewTextBoxColumn
    Friend WithEvents vfiletype As DataGridViewTextBoxColumn
    Friend WithEvents vdescs As DataGridViewTextBoxColumn
    Friend WithEvents key As DataGridViewTextBoxColumn

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.errmsg = New Label()
        Me.TabControl1 = New TabControl()
        Me.TabQuery = New TabPage()
        Me.CmdDel = New Button()
        Me.cmdUpd = New Button()
        Me.cmdAdd = New Button()
        Me.cmdQuery = New Button()
        Me.fcname = New textBox()
        Me.fcnamelabel = New Label()
        Me.ffileid = New textBox()
        Me.Label2 = New Label()
        Me.dataGrid1 = New DataGridView()
        Me.vfileid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcname = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vtrsdt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vtrstime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vfiletype = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vdescs = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.key = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmdExit = New Button()
        Me.TabData = New TabPage()
        Me.cmdXls = New Button()
        Me.xlsFilePath = New textBox()
        Me.Label5 = New Label()
        Me.trsTime = New textBox()
        Me.trsdt = New textBox()
        Me.Label4 = New Label()
        Me.cname = New textBox()
        Me.Label1 = New Label()
        Me.fileid = New textBox()
        Me.Label3 = New Label()
        Me.descs = New RichTextBox()
        Me.LabelRemark = New Label()
        Me.CmdNxt = New Button()
        Me.cmdPrv = New Button()
        Me.CmdCls = New Button()
        Me.CmdSet = New Button()
        Me.CmdPrvTab = New Button()
        Me.cmdExe = New Button()
        Me.TabControl1.SuspendLayout()
        Me.TabQuery.SuspendLayout()
        CType(Me.dataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabData.SuspendLayout()
        Me.SuspendLayout()
        '
        'errmsg
        '
        Me.errmsg.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.errmsg.ForeColor = System.Drawing.Color.Red
        Me.errmsg.Location = New System.Drawing.Point(-2, 366)
        Me.errmsg.Name = "errmsg"
        Me.errmsg.Size = New System.Drawing.Size(539, 21)
        Me.errmsg.TabIndex = 45
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TabControl1.Controls.Add(Me.TabQuery)
        Me.TabControl1.Controls.Add(Me.TabData)
        Me.TabControl1.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(1, 1)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.ShowToolTips = True
        Me.TabControl1.Size = New System.Drawing.Size(558, 362)
        Me.TabControl1.TabIndex = 44
        '
        'TabQuery
        '
        Me.TabQuery.AutoScroll = True
        Me.TabQuery.BackColor = System.Drawing.Color.Azure
        Me.TabQuery.Controls.Add(Me.CmdDel)
        Me.TabQuery.Controls.Add(Me.cmdUpd)
        Me.TabQuery.Controls.Add(Me.cmdAdd)
        Me.TabQuery.Controls.Add(Me.cmdQuery)
        Me.TabQuery.Controls.Add(Me.fcname)
        Me.TabQuery.Controls.Add(Me.fcnamelabel)
        Me.TabQuery.Controls.Add(Me.ffileid)
        Me.TabQuery.Controls.Add(Me.Label2)
        Me.TabQuery.Controls.Add(Me.dataGrid1)
        Me.TabQuery.Controls.Add(Me.cmdExit)
        Me.TabQuery.ForeColor = System.Drawing.Color.FromArgb(0, 0, 192)
        Me.TabQuery.Location = New System.Drawing.Point(4, 23)
        Me.TabQuery.Name = "TabQuery"
        Me.TabQuery.Padding = New System.Windows.Forms.Padding(3)
        Me.TabQuery.Size = New System.Drawing.Size(550, 335)
        Me.TabQuery.TabIndex = 0
        Me.TabQuery.Text = "查詢及表列"
        Me.TabQuery.ToolTipText = "收文及確認作業"
        '
        'CmdDel
        '
        Me.CmdDel.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.CmdDel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmdDel.Image = My.Resources.del
        Me.CmdDel.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CmdDel.Location = New System.Drawing.Point(194, 6)
        Me.CmdDel.Name = "CmdDel"
        Me.CmdDel.Size = New System.Drawing.Size(60, 24)
        Me.CmdDel.TabIndex = 48
        Me.CmdDel.Text = "刪除"
        Me.CmdDel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CmdDel.UseVisualStyleBackColor = False
        '
        'cmdUpd
        '
        Me.cmdUpd.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.cmdUpd.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdUpd.Image = My.Resources.upd
        Me.cmdUpd.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdUpd.Location = New System.Drawing.Point(132, 6)
        Me.cmdUpd.Name = "cmdUpd"
        Me.cmdUpd.Size = New System.Drawing.Size(60, 24)
        Me.cmdUpd.TabIndex = 47
        Me.cmdUpd.Text = "修改"
        Me.cmdUpd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdUpd.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.cmdAdd.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdAdd.Image = My.Resources.ins
        Me.cmdAdd.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdAdd.Location = New System.Drawing.Point(70, 6)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(60, 24)
        Me.cmdAdd.TabIndex = 46
        Me.cmdAdd.Text = "新增"
        Me.cmdAdd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdAdd.UseVisualStyleBackColor = False
        '
        'cmdQuery
        '
        Me.cmdQuery.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.cmdQuery.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdQuery.Image = My.Resources.BINOCULR
        Me.cmdQuery.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdQuery.Location = New System.Drawing.Point(7, 6)
        Me.cmdQuery.Name = "cmdQuery"
        Me.cmdQuery.Size = New System.Drawing.Size(60, 24)
        Me.cmdQuery.TabIndex = 45
        Me.cmdQuery.Text = "查詢"
        Me.cmdQuery.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdQuery.UseVisualStyleBackColor = False
        '
        'fcname
        '
        Me.fcname.Location = New System.Drawing.Point(238, 36)
        Me.fcname.Name = "fcname"
        Me.fcname.Size = New System.Drawing.Size(306, 23)
        Me.fcname.TabIndex = 41
        '
        'fcnamelabel
        '
        Me.fcnamelabel.Location = New System.Drawing.Point(199, 41)
        Me.fcnamelabel.Name = "fcnamelabel"
        Me.fcnamelabel.Size = New System.Drawing.Size(44, 20)
        Me.fcnamelabel.TabIndex = 42
        Me.fcnamelabel.Text = "名稱"
        '
        'ffileid
        '
        Me.ffileid.Location = New System.Drawing.Point(79, 36)
        Me.ffileid.Name = "ffileid"
        Me.ffileid.Size = New System.Drawing.Size(114, 23)
        Me.ffileid.TabIndex = 39
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(15, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 20)
        Me.Label2.TabIndex = 40
        Me.Label2.Text = "功能代號"
        '
        'dataGrid1
        '
        Me.dataGrid1.AllowUserToAddRows = False
        Me.dataGrid1.AllowUserToDeleteRows = False
        Me.dataGrid1.AllowUserToOrderColumns = True
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.dataGrid1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dataGrid1.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.dataGrid1.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dataGrid1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGrid1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.vfileid, Me.vcname, Me.vtrsdt, Me.vtrstime, Me.vfiletype, Me.vdescs, Me.key})
        Me.dataGrid1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.dataGrid1.Location = New System.Drawing.Point(3, 62)
        Me.dataGrid1.Name = "dataGrid1"
        Me.dataGrid1.ReadOnly = True
        Me.dataGrid1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders
        Me.dataGrid1.RowTemplate.Height = 24
        Me.dataGrid1.Size = New System.Drawing.Size(541, 267)
        Me.dataGrid1.TabIndex = 37
        '
        'vfileid
        '
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.Ivory
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.FromArgb(192, 0, 0)
        Me.vfileid.DefaultCellStyle = DataGridViewCellStyle2
        Me.vfileid.Frozen = True
        Me.vfileid.HeaderText = "功能代號"
        Me.vfileid.Name = "vfileid"
        Me.vfileid.ReadOnly = True
        '
        'vcname
        '
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True
        Me.vcname.DefaultCellStyle = DataGridViewCellStyle3
        Me.vcname.HeaderText = "名稱"
        Me.vcname.Name = "vcname"
        Me.vcname.ReadOnly = True
        Me.vcname.Width = 200
        '
        'vtrsdt
        '
        Me.vtrsdt.HeaderText = "異動日"
        Me.vtrsdt.Name = "vtrsdt"
        Me.vtrsdt.ReadOnly = True
        Me.vtrsdt.Width = 88
        '
        'vtrstime
        '
        Me.vtrstime.HeaderText = "異動時間"
        Me.vtrstime.Name = "vtrstime"
        Me.vtrstime.ReadOnly = True
        Me.vtrstime.Width = 88
        '
        'vfiletype
        '
        Me.vfiletype.HeaderText = "型態"
        Me.vfiletype.Name = "vfiletype"
        Me.vfiletype.ReadOnly = True
        '
        'vdescs
        '
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.True
        Me.vdescs.DefaultCellStyle = DataGridViewCellStyle4
        Me.vdescs.HeaderText = "說明"
        Me.vdescs.Name = "vdescs"
        Me.vdescs.ReadOnly = True
        Me.vdescs.Width = 200
        '
        'key
        '
        Me.key.HeaderText = "鍵值"
        Me.key.Name = "key"
        Me.key.ReadOnly = True
        Me.key.Visible = False
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.cmdExit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdExit.Image = My.Resources.cnl021
        Me.cmdExit.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdExit.Location = New System.Drawing.Point(260, 6)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(60, 24)
        Me.cmdExit.TabIndex = 4
        Me.cmdExit.Text = "結束"
        Me.cmdExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'TabData
        '
        Me.TabData.BackColor = System.Drawing.Color.Azure
        Me.TabData.Controls.Add(Me.cmdXls)
        Me.TabData.Controls.Add(Me.xlsFilePath)
        Me.TabData.Controls.Add(Me.Label5)
        Me.TabData.Controls.Add(Me.trsTime)
        Me.TabData.Controls.Add(Me.trsdt)
        Me.TabData.Controls.Add(Me.Label4)
        Me.TabData.Controls.Add(Me.cname)
        Me.TabData.Controls.Add(Me.Label1)
        Me.TabData.Controls.Add(Me.fileid)
        Me.TabData.Controls.Add(Me.Label3)
        Me.TabData.Controls.Add(Me.descs)
        Me.TabData.Controls.Add(Me.LabelRemark)
        Me.TabData.Controls.Add(Me.CmdNxt)
        Me.TabData.Controls.Add(Me.cmdPrv)
        Me.TabData.Controls.Add(Me.CmdCls)
        Me.TabData.Controls.Add(Me.CmdSet)
        Me.TabData.Controls.Add(Me.CmdPrvTab)
        Me.TabData.Controls.Add(Me.cmdExe)
        Me.TabData.ForeColor = System.Drawing.Color.FromArgb(0, 0, 192)
        Me.TabData.Location = New System.Drawing.Point(4, 23)
        Me.TabData.Name = "TabData"
        Me.TabData.Padding = New System.Windows.Forms.Padding(3)
        Me.TabData.Size = New System.Drawing.Size(550, 335)
        Me.TabData.TabIndex = 1
        Me.TabData.Text = "詳細資料"
        Me.TabData.ToolTipText = "增修詳細資料內容"
        '
        'cmdXls
        '
        Me.cmdXls.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.cmdXls.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdXls.Image = My.Resources.xls01
        Me.cmdXls.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdXls.Location = New System.Drawing.Point(356, 3)
        Me.cmdXls.Name = "cmdXls"
        Me.cmdXls.Size = New System.Drawing.Size(83, 24)
        Me.cmdXls.TabIndex = 97
        Me.cmdXls.Text = "開啟XLS"
        Me.cmdXls.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdXls.UseVisualStyleBackColor = False
        '
        'xlsFilePath
        '
        Me.xlsFilePath.Enabled = False
        Me.xlsFilePath.Location = New System.Drawing.Point(66, 111)
        Me.xlsFilePath.Name = "xlsFilePath"
        Me.xlsFilePath.Size = New System.Drawing.Size(468, 23)
        Me.xlsFilePath.TabIndex = 95
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(7, 114)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(62, 20)
        Me.Label5.TabIndex = 96
        Me.Label5.Text = "檔案位置"
        '
        'trsTime
        '
        Me.trsTime.Enabled = False
        Me.trsTime.Location = New System.Drawing.Point(144, 140)
        Me.trsTime.Name = "trsTime"
        Me.trsTime.Size = New System.Drawing.Size(72, 23)
        Me.trsTime.TabIndex = 94
        '
        'trsdt
        '
        Me.trsdt.Enabled = False
        Me.trsdt.Location = New System.Drawing.Point(66, 140)
        Me.trsdt.Name = "trsdt"
        Me.trsdt.Size = New System.Drawing.Size(72, 23)
        Me.trsdt.TabIndex = 92
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(7, 143)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(62, 20)
        Me.Label4.TabIndex = 93
        Me.Label4.Text = "異動日期"
        '
        'cname
        '
        Me.cname.Location = New System.Drawing.Point(245, 41)
        Me.cname.Name = "cname"
        Me.cname.Size = New System.Drawing.Size(289, 23)
        Me.cname.TabIndex = 90
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(206, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 20)
        Me.Label1.TabIndex = 91
        Me.Label1.Text = "名稱"
        '
        'fileid
        '
        Me.fileid.Location = New System.Drawing.Point(67, 41)
        Me.fileid.Name = "fileid"
        Me.fileid.Size = New System.Drawing.Size(132, 23)
        Me.fileid.TabIndex = 88
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 44)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(62, 20)
        Me.Label3.TabIndex = 89
        Me.Label3.Text = "功能代號"
        '
        'descs
        '
        Me.descs.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.descs.ForeColor = System.Drawing.Color.Navy
        Me.descs.Location = New System.Drawing.Point(66, 69)
        Me.descs.Name = "descs"
        Me.descs.Size = New System.Drawing.Size(468, 37)
        Me.descs.TabIndex = 84
        Me.descs.Text = ""
        '
        'LabelRemark
        '
        Me.LabelRemark.Location = New System.Drawing.Point(28, 69)
        Me.LabelRemark.Name = "LabelRemark"
        Me.LabelRemark.Size = New System.Drawing.Size(37, 23)
        Me.LabelRemark.TabIndex = 18
        Me.LabelRemark.Text = "說明"
        Me.LabelRemark.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CmdNxt
        '
        Me.CmdNxt.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.CmdNxt.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmdNxt.ForeColor = System.Drawing.Color.FromArgb(0, 0, 192)
        Me.CmdNxt.Image = My.Resources.dn02
        Me.CmdNxt.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CmdNxt.Location = New System.Drawing.Point(146, 3)
        Me.CmdNxt.Name = "CmdNxt"
        Me.CmdNxt.Size = New System.Drawing.Size(81, 24)
        Me.CmdNxt.TabIndex = 15
        Me.CmdNxt.Text = "下一筆"
        Me.CmdNxt.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CmdNxt.UseVisualStyleBackColor = False
        '
        'cmdPrv
        '
        Me.cmdPrv.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.cmdPrv.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdPrv.ForeColor = System.Drawing.Color.FromArgb(0, 0, 192)
        Me.cmdPrv.Image = My.Resources.up02
        Me.cmdPrv.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdPrv.Location = New System.Drawing.Point(67, 3)
        Me.cmdPrv.Name = "cmdPrv"
        Me.cmdPrv.Size = New System.Drawing.Size(77, 24)
        Me.cmdPrv.TabIndex = 14
        Me.cmdPrv.Text = "前一筆"
        Me.cmdPrv.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdPrv.UseVisualStyleBackColor = False
        '
        'CmdCls
        '
        Me.CmdCls.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.CmdCls.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmdCls.Image = My.Resources.init01
        Me.CmdCls.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CmdCls.Location = New System.Drawing.Point(293, 3)
        Me.CmdCls.Name = "CmdCls"
        Me.CmdCls.Size = New System.Drawing.Size(60, 24)
        Me.CmdCls.TabIndex = 17
        Me.CmdCls.Text = "清空"
        Me.CmdCls.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CmdCls.UseVisualStyleBackColor = False
        '
        'CmdSet
        '
        Me.CmdSet.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.CmdSet.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmdSet.Image = My.Resources.copy01
        Me.CmdSet.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CmdSet.Location = New System.Drawing.Point(230, 3)
        Me.CmdSet.Name = "CmdSet"
        Me.CmdSet.Size = New System.Drawing.Size(60, 24)
        Me.CmdSet.TabIndex = 16
        Me.CmdSet.Text = "複製"
        Me.CmdSet.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CmdSet.UseVisualStyleBackColor = False
        '
        'CmdPrvTab
        '
        Me.CmdPrvTab.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.CmdPrvTab.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmdPrvTab.Image = My.Resources.cnl021
        Me.CmdPrvTab.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CmdPrvTab.Location = New System.Drawing.Point(444, 3)
        Me.CmdPrvTab.Name = "CmdPrvTab"
        Me.CmdPrvTab.Size = New System.Drawing.Size(72, 24)
        Me.CmdPrvTab.TabIndex = 18
        Me.CmdPrvTab.Text = "回查詢"
        Me.CmdPrvTab.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CmdPrvTab.UseVisualStyleBackColor = False
        '
        'cmdExe
        '
        Me.cmdExe.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.cmdExe.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdExe.Image = My.Resources.save
        Me.cmdExe.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdExe.Location = New System.Drawing.Point(5, 3)
        Me.cmdExe.Name = "cmdExe"
        Me.cmdExe.Size = New System.Drawing.Size(60, 24)
        Me.cmdExe.TabIndex = 13
        Me.cmdExe.Text = "儲存"
        Me.cmdExe.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdExe.UseVisualStyleBackColor = False
        '
        'comExcel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(561, 385)
        Me.Controls.Add(Me.errmsg)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "comExcel"
        Me.ShowInTaskbar = False
        Me.Text = "Excel範本定義維護[SubComExcel]"
        Me.TabControl1.ResumeLayout(False)
        Me.TabQuery.ResumeLayout(False)
        Me.TabQuery.PerformLayout()
        CType(Me.dataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabData.ResumeLayout(False)
        Me.TabData.PerformLayout()
        Me.ResumeLayout(False)
    End Sub
End Class
