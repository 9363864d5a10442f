<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sdselFldid
    Inherits stdForm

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
    '請勿使用程式碼編輯器進行修改。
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
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.fclsid = New ComboBox()
        Me.Label17 = New Label()
        Me.ftypes = New ComboBox()
        Me.Label6 = New Label()
        Me.fkind = New ComboBox()
        Me.Label1 = New Label()
        Me.frptid = New ComboBox()
        Me.Label2 = New Label()
        Me.ffldid = New textBox()
        Me.fldLabel = New Label()
        Me.fParseLevel = New checkBox()
        Me.fParseAll = New checkBox()
        Me.fautoParse = New checkBox()
        Me.cmdRel = New Button()
        Me.cmdQuery = New Button()
        Me.cmdExit = New Button()
        Me.cmdReturn = New Button()
        Me.dataGrid1 = New DataGridView()
        Me.vfldtitle = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodenm1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodenm2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodenm3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodenm4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodenm5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vfldnum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vfld8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vchiname = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vfldid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodetype1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodetype2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodetype3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodetype4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodetype5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodeval1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodeval2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodeval3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodeval4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodeval5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vfld21 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vfld22 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vfld23 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vfld24 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vfld25 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vfld26 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vattr = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vautocompyy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vchkfrom = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vchkto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vrelfldid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vdescs = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vfldformat = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodelvl1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodelvl2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodelvl3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodelvl4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodelvl5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodeterm1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodeterm2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodeterm3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodeterm4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vcodeterm5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.recMax = New ComboBox()
        Me.Label4 = New Label()
        Me.chiLevel = New ComboBox()
        Me.Label5 = New Label()
        Me.cmdClear = New Button()
        Me.defCol1 = New Label()
        Me.defCol3 = New Label()
        Me.defCol2 = New Label()
        Me.defCol0 = New Label()
        Me.freQuery = New checkBox()
        Me.validMk = New checkBox()
        Me.fkinds = New ComboBox()
        Me.Label3 = New Label()
        Me.fsortmk = New ComboBox()
        Me.Label7 = New Label()
        CType(Me.dataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frmTimer
        '
        Me.frmTimer.Enabled = True
        '
        'helpBtn
        '
        Me.helpBtn.FlatAppearance.BorderSize = 0
        Me.helpBtn.Location = New System.Drawing.Point(691, 9)
        Me.helpBtn.UseWaitCursor = True
        '
        'endBtn
        '
        Me.endBtn.FlatAppearance.BorderSize = 0
        Me.endBtn.Location = New System.Drawing.Point(776, 9)
        Me.endBtn.UseWaitCursor = True
        '
        'fclsid
        '
        Me.fclsid.FormattingEnabled = True
        Me.fclsid.Location = New System.Drawing.Point(60, 37)
        Me.fclsid.Name = "fclsid"
        Me.fclsid.Size = New System.Drawing.Size(139, 20)
        Me.fclsid.TabIndex = 42
        '
        'Label17
        '
        Me.Label17.ForeColor = System.Drawing.Color.Navy
        Me.Label17.Location = New System.Drawing.Point(17, 41)
        Me.Label17.Name = "Label17"
        Me.Label17.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label17.Size = New System.Drawing.Size(42, 20)
        Me.Label17.TabIndex = 41
        Me.Label17.Text = "業務別"
        '
        'ftypes
        '
        Me.ftypes.FormattingEnabled = True
        Me.ftypes.Location = New System.Drawing.Point(248, 37)
        Me.ftypes.Name = "ftypes"
        Me.ftypes.Size = New System.Drawing.Size(107, 20)
        Me.ftypes.TabIndex = 40
        '
        'Label6
        '
        Me.Label6.ForeColor = System.Drawing.Color.Navy
        Me.Label6.Location = New System.Drawing.Point(207, 38)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label6.Size = New System.Drawing.Size(46, 20)
        Me.Label6.TabIndex = 39
        Me.Label6.Text = "刊物別"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'fkind
        '
        Me.fkind.FormattingEnabled = True
        Me.fkind.Location = New System.Drawing.Point(248, 63)
        Me.fkind.Name = "fkind"
        Me.fkind.Size = New System.Drawing.Size(107, 20)
        Me.fkind.TabIndex = 44
        Me.fkind.Text = "2-統計項目"
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.Color.Navy
        Me.Label1.Location = New System.Drawing.Point(214, 66)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label1.Size = New System.Drawing.Size(32, 20)
        Me.Label1.TabIndex = 43
        Me.Label1.Text = "性質"
        '
        'frptid
        '
        Me.frptid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frptid.FormattingEnabled = True
        Me.frptid.Location = New System.Drawing.Point(431, 36)
        Me.frptid.Name = "frptid"
        Me.frptid.Size = New System.Drawing.Size(252, 20)
        Me.frptid.TabIndex = 46
        Me.ToolTip1.SetToolTip(Me.frptid, "可輸入報表名稱或表號來搜尋統計項目")
        '
        'Label2
        '
        Me.Label2.ForeColor = System.Drawing.Color.Navy
        Me.Label2.Location = New System.Drawing.Point(389, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label2.Size = New System.Drawing.Size(42, 16)
        Me.Label2.TabIndex = 45
        Me.Label2.Text = "表號"
        '
        'ffldid
        '
        Me.ffldid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ffldid.Location = New System.Drawing.Point(431, 60)
        Me.ffldid.Name = "ffldid"
        Me.ffldid.Size = New System.Drawing.Size(252, 22)
        Me.ffldid.TabIndex = 47
        Me.ToolTip1.SetToolTip(Me.ffldid, "可輸入性別,年齡來搜尋統計項名稱")
        '
        'fldLabel
        '
        Me.fldLabel.ForeColor = System.Drawing.Color.Navy
        Me.fldLabel.Location = New System.Drawing.Point(361, 65)
        Me.fldLabel.Name = "fldLabel"
        Me.fldLabel.Size = New System.Drawing.Size(73, 17)
        Me.fldLabel.TabIndex = 48
        Me.fldLabel.Text = "統計項/名稱"
        '
        'fParseLevel
        '
        Me.fParseLevel.AutoSize = True
        Me.fParseLevel.Checked = True
        Me.fParseLevel.CheckState = System.Windows.Forms.CheckState.Checked
        Me.fParseLevel.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fParseLevel.ForeColor = System.Drawing.Color.Maroon
        Me.fParseLevel.Location = New System.Drawing.Point(557, 5)
        Me.fParseLevel.Name = "fParseLevel"
        Me.fParseLevel.Size = New System.Drawing.Size(48, 16)
        Me.fParseLevel.TabIndex = 55
        Me.fParseLevel.Text = "分層"
        Me.fParseLevel.UseVisualStyleBackColor = True
        '
        'fParseAll
        '
        Me.fParseAll.AutoSize = True
        Me.fParseAll.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fParseAll.ForeColor = System.Drawing.Color.Maroon
        Me.fParseAll.Location = New System.Drawing.Point(611, 5)
        Me.fParseAll.Name = "fParseAll"
        Me.fParseAll.Size = New System.Drawing.Size(72, 16)
        Me.fParseAll.TabIndex = 56
        Me.fParseAll.Text = "全部展開"
        Me.fParseAll.UseVisualStyleBackColor = True
        '
        'fautoParse
        '
        Me.fautoParse.AutoSize = True
        Me.fautoParse.Enabled = False
        Me.fautoParse.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fautoParse.ForeColor = System.Drawing.Color.Maroon
        Me.fautoParse.Location = New System.Drawing.Point(389, 5)
        Me.fautoParse.Name = "fautoParse"
        Me.fautoParse.Size = New System.Drawing.Size(72, 16)
        Me.fautoParse.TabIndex = 53
        Me.fautoParse.Text = "同步展開"
        Me.fautoParse.UseVisualStyleBackColor = True
        Me.fautoParse.Visible = False
        '
        'cmdRel
        '
        Me.cmdRel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdRel.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdRel.Location = New System.Drawing.Point(103, 3)
        Me.cmdRel.Name = "cmdRel"
        Me.cmdRel.Size = New System.Drawing.Size(48, 24)
        Me.cmdRel.TabIndex = 56
        Me.cmdRel.Text = "關聯"
        Me.cmdRel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdRel.UseVisualStyleBackColor = False
        '
        'cmdQuery
        '
        Me.cmdQuery.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdQuery.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdQuery.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdQuery.Location = New System.Drawing.Point(6, 3)
        Me.cmdQuery.Name = "cmdQuery"
        Me.cmdQuery.Size = New System.Drawing.Size(48, 24)
        Me.cmdQuery.TabIndex = 54
        Me.cmdQuery.Text = "查詢"
        Me.cmdQuery.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdQuery.UseVisualStyleBackColor = False
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdExit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdExit.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdExit.Location = New System.Drawing.Point(201, 3)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(48, 24)
        Me.cmdExit.TabIndex = 57
        Me.cmdExit.Text = "結束"
        Me.cmdExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'cmdReturn
        '
        Me.cmdReturn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdReturn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdReturn.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdReturn.Location = New System.Drawing.Point(55, 3)
        Me.cmdReturn.Name = "cmdReturn"
        Me.cmdReturn.Size = New System.Drawing.Size(48, 24)
        Me.cmdReturn.TabIndex = 55
        Me.cmdReturn.Text = "傳回"
        Me.cmdReturn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdReturn.UseVisualStyleBackColor = False
        '
        'dataGrid1
        '
        Me.dataGrid1.AllowUserToAddRows = False
        Me.dataGrid1.AllowUserToDeleteRows = False
        Me.dataGrid1.AllowUserToOrderColumns = True
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.dataGrid1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dataGrid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dataGrid1.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dataGrid1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dataGrid1.ColumnHeadersHeight = 20
        Me.dataGrid1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.vfldtitle, Me.vcodenm1, Me.vcodenm2, Me.vcodenm3, Me.vcodenm4, Me.vcodenm5, Me.vfldnum, Me.vfld8, Me.vchiname, Me.vfldid, Me.vcodetype1, Me.vcodetype2, Me.vcodetype3, Me.vcodetype4, Me.vcodetype5, Me.vcodeval1, Me.vcodeval2, Me.vcodeval3, Me.vcodeval4, Me.vcodeval5, Me.vfld21, Me.vfld22, Me.vfld23, Me.vfld24, Me.vfld25, Me.vfld26, Me.vattr, Me.vautocompyy, Me.vchkfrom, Me.vchkto, Me.vrelfldid, Me.vdescs, Me.vfldformat, Me.vcodelvl1, Me.vcodelvl2, Me.vcodelvl3, Me.vcodelvl4, Me.vcodelvl5, Me.vcodeterm1, Me.vcodeterm2, Me.vcodeterm3, Me.vcodeterm4, Me.vcodeterm5})
        Me.dataGrid1.ContextMenuStrip = Me.contentToolGrid
        Me.dataGrid1.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("微軟正黑體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.Navy
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dataGrid1.DefaultCellStyle = DataGridViewCellStyle3
        Me.dataGrid1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.dataGrid1.Location = New System.Drawing.Point(4, 87)
        Me.dataGrid1.Name = "dataGrid1"
        Me.dataGrid1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders
        Me.dataGrid1.RowTemplate.Height = 24
        Me.dataGrid1.Size = New System.Drawing.Size(817, 412)
        Me.dataGrid1.TabIndex = 58
        '
        'vfldtitle
        '
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.Ivory
        Me.vfldtitle.DefaultCellStyle = DataGridViewCellStyle4
        Me.vfldtitle.HeaderText = "項目名稱"
        Me.vfldtitle.Name = "vfldtitle"
        Me.vfldtitle.ReadOnly = True
        Me.vfldtitle.Width = 230
        '
        'vcodenm1
        '
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.Ivory
        Me.vcodenm1.DefaultCellStyle = DataGridViewCellStyle5
        Me.vcodenm1.HeaderText = "複分類1"
        Me.vcodenm1.Name = "vcodenm1"
        Me.vcodenm1.ReadOnly = True
        '
        'vcodenm2
        '
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.Ivory
        Me.vcodenm2.DefaultCellStyle = DataGridViewCellStyle6
        Me.vcodenm2.HeaderText = "複分類2"
        Me.vcodenm2.Name = "vcodenm2"
        Me.vcodenm2.ReadOnly = True
        '
        'vcodenm3
        '
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.Ivory
        Me.vcodenm3.DefaultCellStyle = DataGridViewCellStyle7
        Me.vcodenm3.HeaderText = "複分類3"
        Me.vcodenm3.Name = "vcodenm3"
        Me.vcodenm3.ReadOnly = True
        '
        'vcodenm4
        '
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.Ivory
        Me.vcodenm4.DefaultCellStyle = DataGridViewCellStyle8
        Me.vcodenm4.HeaderText = "複分類4"
        Me.vcodenm4.Name = "vcodenm4"
        Me.vcodenm4.ReadOnly = True
        '
        'vcodenm5
        '
        DataGridViewCellStyle9.BackColor = System.Drawing.Color.Ivory
        Me.vcodenm5.DefaultCellStyle = DataGridViewCellStyle9
        Me.vcodenm5.HeaderText = "複分類5"
        Me.vcodenm5.Name = "vcodenm5"
        Me.vcodenm5.ReadOnly = True
        Me.vcodenm5.Width = 150
        '
        'vfldnum
        '
        DataGridViewCellStyle10.BackColor = System.Drawing.Color.Ivory
        Me.vfldnum.DefaultCellStyle = DataGridViewCellStyle10
        Me.vfldnum.HeaderText = "項目編碼"
        Me.vfldnum.Name = "vfldnum"
        Me.vfldnum.ReadOnly = True
        Me.vfldnum.Visible = False
        Me.vfldnum.Width = 80
        '
        'vfld8
        '
        DataGridViewCellStyle11.BackColor = System.Drawing.Color.Ivory
        Me.vfld8.DefaultCellStyle = DataGridViewCellStyle11
        Me.vfld8.HeaderText = "vfld8"
        Me.vfld8.Name = "vfld8"
        Me.vfld8.ReadOnly = True
        Me.vfld8.Visible = False
        Me.vfld8.Width = 5
        '
        'vchiname
        '
        DataGridViewCellStyle12.BackColor = System.Drawing.Color.Ivory
        Me.vchiname.DefaultCellStyle = DataGridViewCellStyle12
        Me.vchiname.HeaderText = "項目名稱"
        Me.vchiname.Name = "vchiname"
        Me.vchiname.ReadOnly = True
        '
        'vfldid
        '
        Me.vfldid.FillWeight = 80.0!
        Me.vfldid.HeaderText = "項目代碼"
        Me.vfldid.Name = "vfldid"
        Me.vfldid.Width = 80
        '
        'vcodetype1
        '
        Me.vcodetype1.HeaderText = "複分類1"
        Me.vcodetype1.Name = "vcodetype1"
        Me.vcodetype1.ReadOnly = True
        Me.vcodetype1.Width = 80
        '
        'vcodetype2
        '
        Me.vcodetype2.HeaderText = "複分類2"
        Me.vcodetype2.Name = "vcodetype2"
        Me.vcodetype2.Width = 80
        '
        'vcodetype3
        '
        Me.vcodetype3.HeaderText = "複分類3"
        Me.vcodetype3.Name = "vcodetype3"
        Me.vcodetype3.Width = 80
        '
        'vcodetype4
        '
        Me.vcodetype4.HeaderText = "複分類4"
        Me.vcodetype4.Name = "vcodetype4"
        Me.vcodetype4.Width = 80
        '
        'vcodetype5
        '
        Me.vcodetype5.HeaderText = "複分類5"
        Me.vcodetype5.Name = "vcodetype5"
        Me.vcodetype5.Width = 80
        '
        'vcodeval1
        '
        Me.vcodeval1.HeaderText = "代碼1"
        Me.vcodeval1.Name = "vcodeval1"
        Me.vcodeval1.Width = 50
        '
        'vcodeval2
        '
        Me.vcodeval2.HeaderText = "代碼2"
        Me.vcodeval2.Name = "vcodeval2"
        Me.vcodeval2.Width = 50
        '
        'vcodeval3
        '
        Me.vcodeval3.HeaderText = "代碼3"
        Me.vcodeval3.Name = "vcodeval3"
        Me.vcodeval3.Width = 50
        '
        'vcodeval4
        '
        Me.vcodeval4.HeaderText = "代碼4"
        Me.vcodeval4.Name = "vcodeval4"
        Me.vcodeval4.Width = 50
        '
        'vcodeval5
        '
        Me.vcodeval5.HeaderText = "代碼5"
        Me.vcodeval5.Name = "vcodeval5"
        Me.vcodeval5.Width = 50
        '
        'vfld21
        '
        Me.vfld21.HeaderText = "vfld21"
        Me.vfld21.Name = "vfld21"
        Me.vfld21.Width = 5
        '
        'vfld22
        '
        Me.vfld22.HeaderText = "vfld22"
        Me.vfld22.Name = "vfld22"
        Me.vfld22.Visible = False
        Me.vfld22.Width = 5
        '
        'vfld23
        '
        Me.vfld23.HeaderText = "vfld23"
        Me.vfld23.Name = "vfld23"
        Me.vfld23.Visible = False
        Me.vfld23.Width = 5
        '
        'vfld24
        '
        Me.vfld24.HeaderText = "vfld24"
        Me.vfld24.Name = "vfld24"
        Me.vfld24.Visible = False
        Me.vfld24.Width = 5
        '
        'vfld25
        '
        Me.vfld25.HeaderText = "vfld25"
        Me.vfld25.Name = "vfld25"
        Me.vfld25.Visible = False
        Me.vfld25.Width = 5
        '
        'vfld26
        '
        Me.vfld26.HeaderText = "vfld26"
        Me.vfld26.Name = "vfld26"
        Me.vfld26.Visible = False
        Me.vfld26.Width = 5
        '
        'vattr
        '
        Me.vattr.HeaderText = "屬性"
        Me.vattr.Name = "vattr"
        Me.vattr.Width = 5
        '
        'vautocompyy
        '
        Me.vautocompyy.HeaderText = "累計年"
        Me.vautocompyy.Name = "vautocompyy"
        Me.vautocompyy.Width = 5
        '
        'vchkfrom
        '
        Me.vchkfrom.HeaderText = "檢核起值"
        Me.vchkfrom.Name = "vchkfrom"
        Me.vchkfrom.Width = 5
        '
        'vchkto
        '
        Me.vchkto.HeaderText = "檢核迄值"
        Me.vchkto.Name = "vchkto"
        Me.vchkto.Width = 5
        '
        'vrelfldid
        '
        Me.vrelfldid.HeaderText = "關聯資料"
        Me.vrelfldid.Name = "vrelfldid"
        Me.vrelfldid.Width = 5
        '
        'vdescs
        '
        Me.vdescs.HeaderText = "說明"
        Me.vdescs.Name = "vdescs"
        Me.vdescs.Width = 5
        '
        'vfldformat
        '
        Me.vfldformat.HeaderText = "預設格式"
        Me.vfldformat.Name = "vfldformat"
        Me.vfldformat.Width = 5
        '
        'vcodelvl1
        '
        Me.vcodelvl1.HeaderText = "vcodelvl1"
        Me.vcodelvl1.Name = "vcodelvl1"
        '
        'vcodelvl2
        '
        Me.vcodelvl2.HeaderText = "vcodelvl2"
        Me.vcodelvl2.Name = "vcodelvl2"
        '
        'vcodelvl3
        '
        Me.vcodelvl3.HeaderText = "vcodelvl3"
        Me.vcodelvl3.Name = "vcodelvl3"
        '
        'vcodelvl4
        '
        Me.vcodelvl4.HeaderText = "vcodelvl4"
        Me.vcodelvl4.Name = "vcodelvl4"
        '
        'vcodelvl5
        '
        Me.vcodelvl5.HeaderText = "vcodelvl5"
        Me.vcodelvl5.Name = "vcodelvl5"
        '
        'vcodeterm1
        '
        Me.vcodeterm1.HeaderText = "vcodeterm1"
        Me.vcodeterm1.Name = "vcodeterm1"
        Me.vcodeterm1.Visible = False
        '
        'vcodeterm2
        '
        Me.vcodeterm2.HeaderText = "vcodeterm2"
        Me.vcodeterm2.Name = "vcodeterm2"
        Me.vcodeterm2.Visible = False
        '
        'vcodeterm3
        '
        Me.vcodeterm3.HeaderText = "vcodeterm3"
        Me.vcodeterm3.Name = "vcodeterm3"
        '
        'vcodeterm4
        '
        Me.vcodeterm4.HeaderText = "vcodeterm4"
        Me.vcodeterm4.Name = "vcodeterm4"
        Me.vcodeterm4.Visible = False
        '
        'vcodeterm5
        '
        Me.vcodeterm5.HeaderText = "vcodeterm5"
        Me.vcodeterm5.Name = "vcodeterm5"
        Me.vcodeterm5.Visible = False
        '
        'recMax
        '
        Me.recMax.FormattingEnabled = True
        Me.recMax.Items.AddRange(New Object() {"100", "300", "500", "1000", "3000", "5000"})
        Me.recMax.Location = New System.Drawing.Point(766, 1)
        Me.recMax.Name = "recMax"
        Me.recMax.Size = New System.Drawing.Size(55, 20)
        Me.recMax.TabIndex = 60
        Me.recMax.Text = "300"
        Me.ToolTip1.SetToolTip(Me.recMax, "查詢統計資料表列之筆數限制")
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(709, 1)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 18)
        Me.Label4.TabIndex = 59
        Me.Label4.Text = "筆數限制"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chiLevel
        '
        Me.chiLevel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chiLevel.FormattingEnabled = True
        Me.chiLevel.Items.AddRange(New Object() {"0-全部", "1-只含最後", "2-只含複分類"})
        Me.chiLevel.Location = New System.Drawing.Point(747, 38)
        Me.chiLevel.Name = "chiLevel"
        Me.chiLevel.Size = New System.Drawing.Size(74, 20)
        Me.chiLevel.TabIndex = 62
        Me.ToolTip1.SetToolTip(Me.chiLevel, "設定傳回名稱之層數")
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.Location = New System.Drawing.Point(689, 43)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(59, 16)
        Me.Label5.TabIndex = 61
        Me.Label5.Text = "名稱層數"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.ToolTip1.SetToolTip(Me.Label5, "設定傳回名稱之層數")
        '
        'cmdClear
        '
        Me.cmdClear.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdClear.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdClear.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdClear.Location = New System.Drawing.Point(151, 3)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(48, 24)
        Me.cmdClear.TabIndex = 57
        Me.cmdClear.Text = "清值"
        Me.cmdClear.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdClear, "清除條件內容")
        Me.cmdClear.UseVisualStyleBackColor = False
        '
        'defCol1
        '
        Me.defCol1.BackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(218, Byte), Integer))
        Me.defCol1.Enabled = False
        Me.defCol1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(28, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.defCol1.Location = New System.Drawing.Point(308, 9)
        Me.defCol1.Name = "defCol1"
        Me.defCol1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.defCol1.Size = New System.Drawing.Size(34, 20)
        Me.defCol1.TabIndex = 63
        Me.defCol1.Text = "1A"
        Me.defCol1.Visible = False
        '
        'defCol3
        '
        Me.defCol3.BackColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.defCol3.Enabled = False
        Me.defCol3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(12, Byte), Integer))
        Me.defCol3.Location = New System.Drawing.Point(328, 6)
        Me.defCol3.Name = "defCol3"
        Me.defCol3.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.defCol3.Size = New System.Drawing.Size(46, 20)
        Me.defCol3.TabIndex = 64
        Me.defCol3.Text = "1A"
        Me.defCol3.Visible = False
        '
        'defCol2
        '
        Me.defCol2.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(231, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.defCol2.Enabled = False
        Me.defCol2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(118, Byte), Integer), CType(CType(12, Byte), Integer))
        Me.defCol2.Location = New System.Drawing.Point(348, 26)
        Me.defCol2.Name = "defCol2"
        Me.defCol2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.defCol2.Size = New System.Drawing.Size(34, 20)
        Me.defCol2.TabIndex = 65
        Me.defCol2.Text = "1A"
        Me.defCol2.Visible = False
        '
        'defCol0
        '
        Me.defCol0.BackColor = System.Drawing.Color.FromArgb(CType(CType(226, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(208, Byte), Integer))
        Me.defCol0.Enabled = False
        Me.defCol0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(55, Byte), Integer), CType(CType(12, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.defCol0.Location = New System.Drawing.Point(256, 11)
        Me.defCol0.Name = "defCol0"
        Me.defCol0.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.defCol0.Size = New System.Drawing.Size(46, 20)
        Me.defCol0.TabIndex = 66
        Me.defCol0.Text = "1A"
        Me.defCol0.Visible = False
        '
        'freQuery
        '
        Me.freQuery.AutoSize = True
        Me.freQuery.Checked = True
        Me.freQuery.CheckState = System.Windows.Forms.CheckState.Checked
        Me.freQuery.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.freQuery.ForeColor = System.Drawing.Color.Maroon
        Me.freQuery.Location = New System.Drawing.Point(503, 5)
        Me.freQuery.Name = "freQuery"
        Me.freQuery.Size = New System.Drawing.Size(48, 16)
        Me.freQuery.TabIndex = 54
        Me.freQuery.Text = "重查"
        Me.ToolTip1.SetToolTip(Me.freQuery, "顯示時以以來源之項目重新查詢資料")
        Me.freQuery.UseVisualStyleBackColor = True
        '
        'validMk
        '
        Me.validMk.AutoSize = True
        Me.validMk.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.validMk.ForeColor = System.Drawing.Color.Maroon
        Me.validMk.Location = New System.Drawing.Point(437, 5)
        Me.validMk.Name = "validMk"
        Me.validMk.Size = New System.Drawing.Size(60, 16)
        Me.validMk.TabIndex = 67
        Me.validMk.Text = "含效期"
        Me.ToolTip1.SetToolTip(Me.validMk, "名稱含資料效期(取消效期限制)")
        Me.validMk.UseVisualStyleBackColor = True
        '
        'fkinds
        '
        Me.fkinds.FormattingEnabled = True
        Me.fkinds.Location = New System.Drawing.Point(60, 63)
        Me.fkinds.Name = "fkinds"
        Me.fkinds.Size = New System.Drawing.Size(139, 20)
        Me.fkinds.TabIndex = 69
        '
        'Label3
        '
        Me.Label3.ForeColor = System.Drawing.Color.Navy
        Me.Label3.Location = New System.Drawing.Point(6, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label3.Size = New System.Drawing.Size(54, 20)
        Me.Label3.TabIndex = 68
        Me.Label3.Text = "統計類別"
        '
        'fsortmk
        '
        Me.fsortmk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fsortmk.AutoCompleteCustomSource.AddRange(New String() {"0-統計項", "1-業務別", "2-統計類別"})
        Me.fsortmk.FormattingEnabled = True
        Me.fsortmk.Items.AddRange(New Object() {"0-統計項", "1-業務別", "2-統計類別"})
        Me.fsortmk.Location = New System.Drawing.Point(747, 63)
        Me.fsortmk.Name = "fsortmk"
        Me.fsortmk.Size = New System.Drawing.Size(74, 20)
        Me.fsortmk.TabIndex = 71
        Me.ToolTip1.SetToolTip(Me.fsortmk, "設定傳回名稱之層數")
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.Location = New System.Drawing.Point(689, 66)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(59, 16)
        Me.Label7.TabIndex = 70
        Me.Label7.Text = "排序"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.ToolTip1.SetToolTip(Me.Label7, "設定傳回名稱之層數")
        '
        'sdselFldid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Cornsilk
        Me.ClientSize = New System.Drawing.Size(822, 520)
        Me.Controls.Add(Me.fsortmk)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.fkinds)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.fautoParse)
        Me.Controls.Add(Me.validMk)
        Me.Controls.Add(Me.freQuery)
        Me.Controls.Add(Me.defCol0)
        Me.Controls.Add(Me.defCol2)
        Me.Controls.Add(Me.defCol3)
        Me.Controls.Add(Me.defCol1)
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.chiLevel)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.recMax)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.dataGrid1)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdReturn)
        Me.Controls.Add(Me.cmdRel)
        Me.Controls.Add(Me.cmdQuery)
        Me.Controls.Add(Me.fParseAll)
        Me.Controls.Add(Me.fParseLevel)
        Me.Controls.Add(Me.ffldid)
        Me.Controls.Add(Me.fldLabel)
        Me.Controls.Add(Me.frptid)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.fkind)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.fclsid)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.ftypes)
        Me.Controls.Add(Me.Label6)
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Name = "sdselFldid"
        Me.ShowInTaskbar = False
        Me.Text = "統計項目及複分類查詢[sdselFldid]"
        Me.UseWaitCursor = True
        Me.Controls.SetChildIndex(Me.helpBtn, 0)
        Me.Controls.SetChildIndex(Me.endBtn, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.ftypes, 0)
        Me.Controls.SetChildIndex(Me.Label17, 0)
        Me.Controls.SetChildIndex(Me.fclsid, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.fkind, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.frptid, 0)
        Me.Controls.SetChildIndex(Me.fldLabel, 0)
        Me.Controls.SetChildIndex(Me.ffldid, 0)
        Me.Controls.SetChildIndex(Me.fParseLevel, 0)
        Me.Controls.SetChildIndex(Me.fParseAll, 0)
        Me.Controls.SetChildIndex(Me.cmdQuery, 0)
        Me.Controls.SetChildIndex(Me.cmdRel, 0)
        Me.Controls.SetChildIndex(Me.cmdReturn, 0)
        Me.Controls.SetChildIndex(Me.cmdExit, 0)
        Me.Controls.SetChildIndex(Me.dataGrid1, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.recMax, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.chiLevel, 0)
        Me.Controls.SetChildIndex(Me.cmdClear, 0)
        Me.Controls.SetChildIndex(Me.defCol1, 0)
        Me.Controls.SetChildIndex(Me.defCol3, 0)
        Me.Controls.SetChildIndex(Me.defCol2, 0)
        Me.Controls.SetChildIndex(Me.defCol0, 0)
        Me.Controls.SetChildIndex(Me.freQuery, 0)
        Me.Controls.SetChildIndex(Me.validMk, 0)
        Me.Controls.SetChildIndex(Me.fautoParse, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.fkinds, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.fsortmk, 0)
        CType(Me.dataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label17 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents fldLabel As Label
    Friend WithEvents fParseLevel As checkBox
    Friend WithEvents fParseAll As checkBox
    Friend WithEvents fautoParse As checkBox
    Friend WithEvents cmdRel As Button
    Friend WithEvents cmdQuery As Button
    Friend WithEvents cmdExit As Button
    Friend WithEvents cmdReturn As Button
    Friend WithEvents dataGrid1 As DataGridView
    Friend WithEvents recMax As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents chiLevel As ComboBox
    Friend WithEvents Label5 As Label
    Public WithEvents fclsid As ComboBox
    Public WithEvents ftypes As ComboBox
    Public WithEvents fkind As ComboBox
    Public WithEvents frptid As ComboBox
    Public WithEvents ffldid As textBox
    Friend WithEvents cmdClear As Button
    Friend WithEvents defCol1 As Label
    Friend WithEvents defCol3 As Label
    Friend WithEvents defCol2 As Label
    Friend WithEvents defCol0 As Label
    Friend WithEvents freQuery As checkBox
    Friend WithEvents vfldtitle As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodenm1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodenm2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodenm3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodenm4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodenm5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vfldnum As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vfld8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vchiname As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vfldid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodetype1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodetype2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodetype3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodetype4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodetype5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodeval1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodeval2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodeval3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodeval4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodeval5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vfld21 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vfld22 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vfld23 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vfld24 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vfld25 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vfld26 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vattr As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vautocompyy As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vchkfrom As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vchkto As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vrelfldid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vdescs As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vfldformat As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodelvl1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodelvl2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodelvl3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodelvl4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodelvl5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodeterm1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodeterm2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodeterm3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodeterm4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vcodeterm5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents validMk As checkBox
    Public WithEvents fkinds As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents fsortmk As ComboBox
    Friend WithEvents Label7 As Label
End Class
