<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sdcomExcel
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    'UserForm 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    'Windows Form 設計工具所需的
    Private components As System.ComponentModel.IContainer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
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
    Friend WithEvents fwrkid As ComboBox
    Friend WithEvents Label7 As Label
    Friend WithEvents fclsid As ComboBox
    Friend WithEvents Label17 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents ver As ComboBox
    Friend WithEvents Label9 As Label
    Friend WithEvents wrkid As ComboBox
    Friend WithEvents Label10 As Label
    Friend WithEvents clsid As ComboBox
    Friend WithEvents Label11 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents verKind As checkBox
    Friend WithEvents cmdRtn As Button
    Friend WithEvents cmdRtn2 As Button
    Public WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label8 As Label
    Friend WithEvents cmdAdd2 As Button
    Public WithEvents cname As textBox
    Public WithEvents fileid As textBox
    Public WithEvents xlsFilePath As textBox
    Public WithEvents types As ComboBox
    Public WithEvents cmdCopyXls As Button
    Public WithEvents cmdCopy As Button
    Public WithEvents cmdCopy2 As Button
    Public WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Public WithEvents ftype As ComboBox
    Friend WithEvents vfileid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcname As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vclsid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vwrkid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vtrsdt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vtrstime As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vdescs As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vfiletype As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents key As System.Windows.Forms.DataGridViewTextBoxColumn

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sdcomExcel))
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCopy = New Button()
        Me.cmdCopyXls = New Button()
        Me.cmdAdd2 = New Button()
        Me.cmdRtn = New Button()
        Me.errmsg = New Label()
        Me.TabControl1 = New TabControl()
        Me.TabQuery = New TabPage()
        Me.Label8 = New Label()
        Me.verKind = New checkBox()
        Me.fwrkid = New ComboBox()
        Me.Label7 = New Label()
        Me.fclsid = New ComboBox()
        Me.Label17 = New Label()
        Me.ftype = New ComboBox()
        Me.Label6 = New Label()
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
        Me.vclsid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vwrkid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vtrsdt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vtrstime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vdescs = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vfiletype = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.key = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmdExit = New Button()
        Me.TabData = New TabPage()
        Me.cmdCopy2 = New Button()
        Me.cmdRtn2 = New Button()
        Me.ver = New ComboBox()
        Me.Label9 = New Label()
        Me.wrkid = New ComboBox()
        Me.Label10 = New Label()
        Me.clsid = New ComboBox()
        Me.Label11 = New Label()
        Me.types = New ComboBox()
        Me.Label12 = New Label()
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
        Me.cmdXls = New Button()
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
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'OpenFileDialog2
        '
        Me.OpenFileDialog2.FileName = "OpenFileDialog1"
        '
        'cmdCopy
        '
        Me.cmdCopy.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.cmdCopy.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdCopy.Image = My.Resources.xls011
        Me.cmdCopy.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdCopy.Location = New System.Drawing.Point(398, 4)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(83, 24)
        Me.cmdCopy.TabIndex = 150
        Me.cmdCopy.Text = "匯入XLS"
        Me.cmdCopy.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdCopy, "由外部Excel匯入新的功能代號")
        Me.cmdCopy.UseVisualStyleBackColor = False
        '
        'cmdCopyXls
        '
        Me.cmdCopyXls.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.cmdCopyXls.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdCopyXls.Image = My.Resources.xls011
        Me.cmdCopyXls.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdCopyXls.Location = New System.Drawing.Point(313, 4)
        Me.cmdCopyXls.Name = "cmdCopyXls"
        Me.cmdCopyXls.Size = New System.Drawing.Size(84, 24)
        Me.cmdCopyXls.TabIndex = 151
        Me.cmdCopyXls.Text = "複製XLS"
        Me.cmdCopyXls.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdCopyXls, "複製選取功能代號產生新的功能代號")
        Me.cmdCopyXls.UseVisualStyleBackColor = False
        '
        'cmdAdd2
        '
        Me.cmdAdd2.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.cmdAdd2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdAdd2.Image = My.Resources.copy01
        Me.cmdAdd2.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdAdd2.Location = New System.Drawing.Point(484, 4)
        Me.cmdAdd2.Name = "cmdAdd2"
        Me.cmdAdd2.Size = New System.Drawing.Size(86, 24)
        Me.cmdAdd2.TabIndex = 150
        Me.cmdAdd2.Text = "新增版本"
        Me.cmdAdd2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdAdd2, "新增選取功能代號產生新的版本")
        Me.cmdAdd2.UseVisualStyleBackColor = False
        '
        'cmdRtn
        '
        Me.cmdRtn.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.cmdRtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdRtn.Image = My.Resources.trs
        Me.cmdRtn.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdRtn.Location = New System.Drawing.Point(252, 4)
        Me.cmdRtn.Name = "cmdRtn"
        Me.cmdRtn.Size = New System.Drawing.Size(60, 24)
        Me.cmdRtn.TabIndex = 148
        Me.cmdRtn.Text = "傳回"
        Me.cmdRtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdRtn, "傳回選取功能代號")
        Me.cmdRtn.UseVisualStyleBackColor = False
        '
        'errmsg
        '
        Me.errmsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.errmsg.ForeColor = System.Drawing.Color.Red
        Me.errmsg.Location = New System.Drawing.Point(-2, 434)
        Me.errmsg.Name = "errmsg"
        Me.errmsg.Size = New System.Drawing.Size(723, 21)
        Me.errmsg.TabIndex = 45
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabQuery)
        Me.TabControl1.Controls.Add(Me.TabData)
        Me.TabControl1.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(1, -1)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.ShowToolTips = True
        Me.TabControl1.Size = New System.Drawing.Size(746, 432)
        Me.TabControl1.TabIndex = 44
        '
        'TabQuery
        '
        Me.TabQuery.AutoScroll = True
        Me.TabQuery.BackColor = System.Drawing.Color.Honeydew
        Me.TabQuery.Controls.Add(Me.cmdCopy)
        Me.TabQuery.Controls.Add(Me.cmdCopyXls)
        Me.TabQuery.Controls.Add(Me.cmdAdd2)
        Me.TabQuery.Controls.Add(Me.Label8)
        Me.TabQuery.Controls.Add(Me.cmdRtn)
        Me.TabQuery.Controls.Add(Me.verKind)
        Me.TabQuery.Controls.Add(Me.fwrkid)
        Me.TabQuery.Controls.Add(Me.Label7)
        Me.TabQuery.Controls.Add(Me.fclsid)
        Me.TabQuery.Controls.Add(Me.Label17)
        Me.TabQuery.Controls.Add(Me.ftype)
        Me.TabQuery.Controls.Add(Me.Label6)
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
        Me.TabQuery.Size = New System.Drawing.Size(738, 405)
        Me.TabQuery.TabIndex = 0
        Me.TabQuery.Text = "查詢及表列"
        Me.TabQuery.ToolTipText = "收文及確認作業"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(684, 4)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(44, 20)
        Me.Label8.TabIndex = 149
        '
        'verKind
        '
        Me.verKind.AutoSize = True
        Me.verKind.Checked = True
        Me.verKind.CheckState = System.Windows.Forms.CheckState.Checked
        Me.verKind.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.verKind.ForeColor = System.Drawing.Color.Blue
        Me.verKind.Location = New System.Drawing.Point(428, 64)
        Me.verKind.Name = "verKind"
        Me.verKind.Size = New System.Drawing.Size(104, 17)
        Me.verKind.TabIndex = 143
        Me.verKind.Text = "顯示最新版本"
        Me.verKind.UseVisualStyleBackColor = True
        '
        'fwrkid
        '
        Me.fwrkid.FormattingEnabled = True
        Me.fwrkid.Location = New System.Drawing.Point(268, 61)
        Me.fwrkid.Name = "fwrkid"
        Me.fwrkid.Size = New System.Drawing.Size(114, 21)
        Me.fwrkid.TabIndex = 54
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(220, 65)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label7.Size = New System.Drawing.Size(46, 20)
        Me.Label7.TabIndex = 53
        Me.Label7.Text = "承辦別"
        '
        'fclsid
        '
        Me.fclsid.FormattingEnabled = True
        Me.fclsid.Location = New System.Drawing.Point(61, 62)
        Me.fclsid.Name = "fclsid"
        Me.fclsid.Size = New System.Drawing.Size(139, 21)
        Me.fclsid.TabIndex = 52
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(6, 64)
        Me.Label17.Name = "Label17"
        Me.Label17.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label17.Size = New System.Drawing.Size(50, 20)
        Me.Label17.TabIndex = 51
        Me.Label17.Text = "業務別"
        '
        'ftype
        '
        Me.ftype.FormattingEnabled = True
        Me.ftype.Location = New System.Drawing.Point(61, 35)
        Me.ftype.Name = "ftype"
        Me.ftype.Size = New System.Drawing.Size(139, 21)
        Me.ftype.TabIndex = 50
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(4, 38)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label6.Size = New System.Drawing.Size(53, 20)
        Me.Label6.TabIndex = 49
        Me.Label6.Text = "刊物別"
        '
        'CmdDel
        '
        Me.CmdDel.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.CmdDel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmdDel.Image = My.Resources.del
        Me.CmdDel.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CmdDel.Location = New System.Drawing.Point(191, 4)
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
        Me.cmdUpd.Location = New System.Drawing.Point(130, 4)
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
        Me.cmdAdd.Location = New System.Drawing.Point(68, 4)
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
        Me.cmdQuery.Location = New System.Drawing.Point(8, 4)
        Me.cmdQuery.Name = "cmdQuery"
        Me.cmdQuery.Size = New System.Drawing.Size(60, 24)
        Me.cmdQuery.TabIndex = 45
        Me.cmdQuery.Text = "查詢"
        Me.cmdQuery.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdQuery.UseVisualStyleBackColor = False
        '
        'fcname
        '
        Me.fcname.Location = New System.Drawing.Point(428, 33)
        Me.fcname.Name = "fcname"
        Me.fcname.Size = New System.Drawing.Size(289, 23)
        Me.fcname.TabIndex = 41
        '
        'fcnamelabel
        '
        Me.fcnamelabel.Location = New System.Drawing.Point(389, 38)
        Me.fcnamelabel.Name = "fcnamelabel"
        Me.fcnamelabel.Size = New System.Drawing.Size(44, 20)
        Me.fcnamelabel.TabIndex = 42
        Me.fcnamelabel.Text = "名稱"
        '
        'ffileid
        '
        Me.ffileid.Location = New System.Drawing.Point(268, 34)
        Me.ffileid.Name = "ffileid"
        Me.ffileid.Size = New System.Drawing.Size(114, 23)
        Me.ffileid.TabIndex = 39
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(205, 38)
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
        Me.dataGrid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dataGrid1.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dataGrid1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGrid1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.vfileid, Me.vcname, Me.vclsid, Me.vwrkid, Me.vtrsdt, Me.vtrstime, Me.vdescs, Me.vfiletype, Me.key})
        Me.dataGrid1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.dataGrid1.Location = New System.Drawing.Point(7, 91)
        Me.dataGrid1.Name = "dataGrid1"
        Me.dataGrid1.ReadOnly = True
        Me.dataGrid1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders
        Me.dataGrid1.RowTemplate.Height = 24
        Me.dataGrid1.Size = New System.Drawing.Size(725, 308)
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
        Me.vfileid.Width = 120
        '
        'vcname
        '
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.vcname.DefaultCellStyle = DataGridViewCellStyle3
        Me.vcname.HeaderText = "名稱"
        Me.vcname.Name = "vcname"
        Me.vcname.ReadOnly = True
        Me.vcname.Width = 320
        '
        'vclsid
        '
        Me.vclsid.HeaderText = "業務別"
        Me.vclsid.Name = "vclsid"
        Me.vclsid.ReadOnly = True
        '
        'vwrkid
        '
        Me.vwrkid.HeaderText = "承辦別"
        Me.vwrkid.Name = "vwrkid"
        Me.vwrkid.ReadOnly = True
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
        'vdescs
        '
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.vdescs.DefaultCellStyle = DataGridViewCellStyle4
        Me.vdescs.HeaderText = "說明"
        Me.vdescs.Name = "vdescs"
        Me.vdescs.ReadOnly = True
        Me.vdescs.Width = 200
        '
        'vfiletype
        '
        Me.vfiletype.HeaderText = "型態"
        Me.vfiletype.Name = "vfiletype"
        Me.vfiletype.ReadOnly = True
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
        Me.cmdExit.Location = New System.Drawing.Point(572, 4)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(60, 24)
        Me.cmdExit.TabIndex = 4
        Me.cmdExit.Text = "結束"
        Me.cmdExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'TabData
        '
        Me.TabData.BackColor = System.Drawing.Color.AliceBlue
        Me.TabData.Controls.Add(Me.cmdCopy2)
        Me.TabData.Controls.Add(Me.cmdRtn2)
        Me.TabData.Controls.Add(Me.ver)
        Me.TabData.Controls.Add(Me.Label9)
        Me.TabData.Controls.Add(Me.wrkid)
        Me.TabData.Controls.Add(Me.Label10)
        Me.TabData.Controls.Add(Me.clsid)
        Me.TabData.Controls.Add(Me.Label11)
        Me.TabData.Controls.Add(Me.types)
        Me.TabData.Controls.Add(Me.Label12)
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
        Me.TabData.Controls.Add(Me.cmdXls)
        Me.TabData.Controls.Add(Me.cmdPrv)
        Me.TabData.Controls.Add(Me.CmdCls)
        Me.TabData.Controls.Add(Me.CmdSet)
        Me.TabData.Controls.Add(Me.CmdPrvTab)
        Me.TabData.Controls.Add(Me.cmdExe)
        Me.TabData.ForeColor = System.Drawing.Color.FromArgb(0, 0, 192)
        Me.TabData.Location = New System.Drawing.Point(4, 23)
        Me.TabData.Name = "TabData"
        Me.TabData.Padding = New System.Windows.Forms.Padding(3)
        Me.TabData.Size = New System.Drawing.Size(738, 405)
        Me.TabData.TabIndex = 1
        Me.TabData.Text = "詳細資料"
        Me.TabData.ToolTipText = "增修詳細資料內容"
        '
        'cmdCopy2
        '
        Me.cmdCopy2.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.cmdCopy2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdCopy2.Image = My.Resources.xls011
        Me.cmdCopy2.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdCopy2.Location = New System.Drawing.Point(215, 4)
        Me.cmdCopy2.Name = "cmdCopy2"
        Me.cmdCopy2.Size = New System.Drawing.Size(90, 24)
        Me.cmdCopy2.TabIndex = 151
        Me.cmdCopy2.Text = "重新匯入本功能之Excel內容"
        Me.cmdCopy2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdCopy2.UseVisualStyleBackColor = False
        '
        'cmdRtn2
        '
        Me.cmdRtn2.BackColor = System.Drawing.Color.FromArgb(255, 192, 192)
        Me.cmdRtn2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdRtn2.Image = My.Resources.trs
        Me.cmdRtn2.Location = New System.Drawing.Point(151, 4)
        Me.cmdRtn2.Name = "cmdRtn2"
        Me.cmdRtn2.Size = New System.Drawing.Size(63, 24)
        Me.cmdRtn2.TabIndex = 149
        Me.cmdRtn2.Text = "傳回"
        Me.cmdRtn2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdRtn2.UseVisualStyleBackColor = False
        '
        'ver
        '
        Me.ver.FormattingEnabled = True
        Me.ver.Location = New System.Drawing.Point(537, 41)
        Me.ver.Name = "ver"
        Me.ver.Size = New System.Drawing.Size(127, 21)
        Me.ver.TabIndex = 105
        '
        'Label9
        '
        Me.Label9.ForeColor = System.Drawing.Color.FromArgb(192, 0, 0)
        Me.Label9.Location = New System.Drawing.Point(482, 44)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label9.Size = New System.Drawing.Size(50, 20)
        Me.Label9.TabIndex = 104
        Me.Label9.Text = "版本別"
        '
        'wrkid
        '
        Me.wrkid.FormattingEnabled = True
        Me.wrkid.Location = New System.Drawing.Point(322, 71)
        Me.wrkid.Name = "wrkid"
        Me.wrkid.Size = New System.Drawing.Size(132, 21)
        Me.wrkid.TabIndex = 103
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(274, 75)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label10.Size = New System.Drawing.Size(46, 20)
        Me.Label10.TabIndex = 102
        Me.Label10.Text = "承辦別"
        '
        'clsid
        '
        Me.clsid.FormattingEnabled = True
        Me.clsid.Location = New System.Drawing.Point(322, 44)
        Me.clsid.Name = "clsid"
        Me.clsid.Size = New System.Drawing.Size(132, 21)
        Me.clsid.TabIndex = 101
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(267, 46)
        Me.Label11.Name = "Label11"
        Me.Label11.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label11.Size = New System.Drawing.Size(50, 20)
        Me.Label11.TabIndex = 100
        Me.Label11.Text = "業務別"
        '
        'types
        '
        Me.types.FormattingEnabled = True
        Me.types.Location = New System.Drawing.Point(66, 44)
        Me.types.Name = "types"
        Me.types.Size = New System.Drawing.Size(181, 21)
        Me.types.TabIndex = 99
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(10, 47)
        Me.Label12.Name = "Label12"
        Me.Label12.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label12.Size = New System.Drawing.Size(53, 20)
        Me.Label12.TabIndex = 98
        Me.Label12.Text = "刊物別"
        '
        'xlsFilePath
        '
        Me.xlsFilePath.Enabled = False
        Me.xlsFilePath.Location = New System.Drawing.Point(64, 170)
        Me.xlsFilePath.Name = "xlsFilePath"
        Me.xlsFilePath.Size = New System.Drawing.Size(652, 23)
        Me.xlsFilePath.TabIndex = 95
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(5, 173)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(62, 20)
        Me.Label5.TabIndex = 96
        Me.Label5.Text = "檔案位置"
        '
        'trsTime
        '
        Me.trsTime.Enabled = False
        Me.trsTime.Location = New System.Drawing.Point(142, 199)
        Me.trsTime.Name = "trsTime"
        Me.trsTime.Size = New System.Drawing.Size(72, 23)
        Me.trsTime.TabIndex = 94
        '
        'trsdt
        '
        Me.trsdt.Enabled = False
        Me.trsdt.Location = New System.Drawing.Point(64, 199)
        Me.trsdt.Name = "trsdt"
        Me.trsdt.Size = New System.Drawing.Size(72, 23)
        Me.trsdt.TabIndex = 92
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(5, 202)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(62, 20)
        Me.Label4.TabIndex = 93
        Me.Label4.Text = "異動日期"
        '
        'cname
        '
        Me.cname.Location = New System.Drawing.Point(65, 99)
        Me.cname.Name = "cname"
        Me.cname.Size = New System.Drawing.Size(651, 23)
        Me.cname.TabIndex = 90
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(14, 102)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 20)
        Me.Label1.TabIndex = 91
        Me.Label1.Text = "名稱"
        '
        'fileid
        '
        Me.fileid.Location = New System.Drawing.Point(66, 71)
        Me.fileid.Name = "fileid"
        Me.fileid.Size = New System.Drawing.Size(132, 23)
        Me.fileid.TabIndex = 88
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 74)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(62, 20)
        Me.Label3.TabIndex = 89
        Me.Label3.Text = "功能代號"
        '
        'descs
        '
        Me.descs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.descs.ForeColor = System.Drawing.Color.Navy
        Me.descs.Location = New System.Drawing.Point(64, 128)
        Me.descs.Name = "descs"
        Me.descs.Size = New System.Drawing.Size(652, 37)
        Me.descs.TabIndex = 84
        Me.descs.Text = ""
        '
        'LabelRemark
        '
        Me.LabelRemark.Location = New System.Drawing.Point(12, 132)
        Me.LabelRemark.Name = "LabelRemark"
        Me.LabelRemark.Size = New System.Drawing.Size(37, 23)
        Me.LabelRemark.TabIndex = 18
        Me.LabelRemark.Text = "說明"
        Me.LabelRemark.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CmdNxt
        '
        Me.CmdNxt.BackColor = System.Drawing.Color.FromArgb(192, 255, 255)
        Me.CmdNxt.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmdNxt.ForeColor = System.Drawing.Color.FromArgb(0, 0, 192)
        Me.CmdNxt.Image = My.Resources.dn02
        Me.CmdNxt.Location = New System.Drawing.Point(382, 4)
        Me.CmdNxt.Name = "CmdNxt"
        Me.CmdNxt.Size = New System.Drawing.Size(74, 24)
        Me.CmdNxt.TabIndex = 15
        Me.CmdNxt.Text = "下一筆"
        Me.CmdNxt.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CmdNxt.UseVisualStyleBackColor = False
        '
        'cmdXls
        '
        Me.cmdXls.BackColor = System.Drawing.Color.FromArgb(255, 192, 192)
        Me.cmdXls.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdXls.Image = My.Resources.xls011
        Me.cmdXls.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdXls.Location = New System.Drawing.Point(67, 4)
        Me.cmdXls.Name = "cmdXls"
        Me.cmdXls.Size = New System.Drawing.Size(84, 24)
        Me.cmdXls.TabIndex = 97
        Me.cmdXls.Text = "開啟XLS"
        Me.cmdXls.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdXls.UseVisualStyleBackColor = False
        '
        'cmdPrv
        '
        Me.cmdPrv.BackColor = System.Drawing.Color.FromArgb(192, 255, 255)
        Me.cmdPrv.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdPrv.ForeColor = System.Drawing.Color.FromArgb(0, 0, 192)
        Me.cmdPrv.Image = My.Resources.up02
        Me.cmdPrv.Location = New System.Drawing.Point(306, 4)
        Me.cmdPrv.Name = "cmdPrv"
        Me.cmdPrv.Size = New System.Drawing.Size(75, 24)
        Me.cmdPrv.TabIndex = 14
        Me.cmdPrv.Text = "前一筆"
        Me.cmdPrv.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdPrv.UseVisualStyleBackColor = False
        '
        'CmdCls
        '
        Me.CmdCls.BackColor = System.Drawing.Color.FromArgb(192, 255, 255)
        Me.CmdCls.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmdCls.Image = My.Resources.init01
        Me.CmdCls.Location = New System.Drawing.Point(518, 4)
        Me.CmdCls.Name = "CmdCls"
        Me.CmdCls.Size = New System.Drawing.Size(58, 24)
        Me.CmdCls.TabIndex = 17
        Me.CmdCls.Text = "清空"
        Me.CmdCls.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CmdCls.UseVisualStyleBackColor = False
        '
        'CmdSet
        '
        Me.CmdSet.BackColor = System.Drawing.Color.FromArgb(192, 255, 255)
        Me.CmdSet.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmdSet.Image = My.Resources.copy01
        Me.CmdSet.Location = New System.Drawing.Point(458, 4)
        Me.CmdSet.Name = "CmdSet"
        Me.CmdSet.Size = New System.Drawing.Size(60, 24)
        Me.CmdSet.TabIndex = 16
        Me.CmdSet.Text = "設值"
        Me.CmdSet.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CmdSet.UseVisualStyleBackColor = False
        '
        'CmdPrvTab
        '
        Me.CmdPrvTab.BackColor = System.Drawing.Color.FromArgb(192, 255, 192)
        Me.CmdPrvTab.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmdPrvTab.Image = My.Resources.cnl021
        Me.CmdPrvTab.Location = New System.Drawing.Point(578, 4)
        Me.CmdPrvTab.Name = "CmdPrvTab"
        Me.CmdPrvTab.Size = New System.Drawing.Size(71, 24)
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
        Me.cmdExe.Location = New System.Drawing.Point(3, 4)
        Me.cmdExe.Name = "cmdExe"
        Me.cmdExe.Size = New System.Drawing.Size(62, 24)
        Me.cmdExe.TabIndex = 13
        Me.cmdExe.Text = "儲存"
        Me.cmdExe.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdExe.UseVisualStyleBackColor = False
        '
        'sdcomExcel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(745, 453)
        Me.Controls.Add(Me.errmsg)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "sdcomExcel"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "統計Excel範本定義維護[SdComExcel]"
        Me.TabControl1.ResumeLayout(False)
        Me.TabQuery.ResumeLayout(False)
        Me.TabQuery.PerformLayout()
        CType(Me.dataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabData.ResumeLayout(False)
        Me.TabData.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
