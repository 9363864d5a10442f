<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sdSelCode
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
        Me.components = New System.ComponentModel.Container()
        Me.cmdRtn = New Button()
        Me.cmdExit = New Button()
        Me.TabControl1 = New TabControl()
        Me.TabOrg = New System.Windows.Forms.TabPage()
        Me.clearorgcmd = New Button()
        Me.Label10 = New Label()
        Me.selOrg = New TreeView()
        Me.Label4 = New Label()
        Me.Label3 = New Label()
        Me.treeOrg = New TreeView()
        Me.searchOrg = New textBox()
        Me.searchOrgCmd = New Button()
        Me.label1 = New Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabJob = New System.Windows.Forms.TabPage()
        Me.clearJobcmd = New Button()
        Me.Label11 = New Label()
        Me.queryJobCmd = New Button()
        Me.jobRange = New textBox()
        Me.selJob = New TreeView()
        Me.Label2 = New Label()
        Me.Label6 = New Label()
        Me.treeJob = New TreeView()
        Me.searchJob = New textBox()
        Me.Label7 = New Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.searchJobCmd = New Button()
        Me.TabPnt = New System.Windows.Forms.TabPage()
        Me.clearpntCmd = New Button()
        Me.addPntCmd = New Button()
        Me.Label9 = New Label()
        Me.selPnt = New TreeView()
        Me.Label12 = New Label()
        Me.Label13 = New Label()
        Me.treePnt = New TreeView()
        Me.searchPnt = New textBox()
        Me.searchPntCmd = New Button()
        Me.Label14 = New Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TabLeg = New System.Windows.Forms.TabPage()
        Me.clearlegCmd = New Button()
        Me.Label16 = New Label()
        Me.selLeg = New TreeView()
        Me.Label17 = New Label()
        Me.Label18 = New Label()
        Me.treeLeg = New TreeView()
        Me.searchLeg = New textBox()
        Me.searchLegCmd = New Button()
        Me.Label19 = New Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.TabOrg.SuspendLayout()
        Me.TabJob.SuspendLayout()
        Me.TabPnt.SuspendLayout()
        Me.TabLeg.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdRtn
        '
        Me.cmdRtn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRtn.Location = New System.Drawing.Point(465, 2)
        Me.cmdRtn.Name = "cmdRtn"
        Me.cmdRtn.Size = New System.Drawing.Size(53, 24)
        Me.cmdRtn.TabIndex = 17
        Me.cmdRtn.Text = "傳回"
        Me.cmdRtn.UseVisualStyleBackColor = False
        '
        'cmdExit
        '
        Me.cmdExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdExit.Location = New System.Drawing.Point(524, 2)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(52, 24)
        Me.cmdExit.TabIndex = 16
        Me.cmdExit.Text = "取消"
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabOrg)
        Me.TabControl1.Controls.Add(Me.TabJob)
        Me.TabControl1.Controls.Add(Me.TabPnt)
        Me.TabControl1.Controls.Add(Me.TabLeg)
        Me.TabControl1.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(2, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(587, 495)
        Me.TabControl1.TabIndex = 0
        '
        'TabOrg
        '
        Me.TabOrg.BackColor = System.Drawing.Color.SeaShell
        Me.TabOrg.Controls.Add(Me.clearorgcmd)
        Me.TabOrg.Controls.Add(Me.Label10)
        Me.TabOrg.Controls.Add(Me.selOrg)
        Me.TabOrg.Controls.Add(Me.Label4)
        Me.TabOrg.Controls.Add(Me.Label3)
        Me.TabOrg.Controls.Add(Me.treeOrg)
        Me.TabOrg.Controls.Add(Me.searchOrg)
        Me.TabOrg.Controls.Add(Me.searchOrgCmd)
        Me.TabOrg.Controls.Add(Me.label1)
        Me.TabOrg.Controls.Add(Me.Label5)
        Me.TabOrg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TabOrg.Location = New System.Drawing.Point(4, 23)
        Me.TabOrg.Name = "TabOrg"
        Me.TabOrg.Padding = New System.Windows.Forms.Padding(3)
        Me.TabOrg.Size = New System.Drawing.Size(579, 468)
        Me.TabOrg.TabIndex = 0
        Me.TabOrg.Text = "機關資料"
        '
        'clearorgcmd
        '
        Me.clearorgcmd.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.clearorgcmd.Location = New System.Drawing.Point(528, 8)
        Me.clearorgcmd.Name = "clearorgcmd"
        Me.clearorgcmd.Size = New System.Drawing.Size(42, 24)
        Me.clearorgcmd.TabIndex = 18
        Me.clearorgcmd.Text = "清除"
        Me.ToolTip1.SetToolTip(Me.clearorgcmd, "清除選取之機關資料")
        Me.clearorgcmd.UseVisualStyleBackColor = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label10.Location = New System.Drawing.Point(318, 432)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(163, 13)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "連續點選二次可刪除該名稱"
        '
        'selOrg
        '
        Me.selOrg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.selOrg.BackColor = System.Drawing.Color.FloralWhite
        Me.selOrg.Location = New System.Drawing.Point(320, 57)
        Me.selOrg.Name = "selOrg"
        Me.selOrg.Size = New System.Drawing.Size(254, 380)
        Me.selOrg.TabIndex = 16
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label4.Location = New System.Drawing.Point(320, 36)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(250, 18)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "已選取之機關名稱"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Location = New System.Drawing.Point(6, 36)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(263, 18)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "請點選機關名稱"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'treeOrg
        '
        Me.treeOrg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeOrg.BackColor = System.Drawing.Color.FloralWhite
        Me.treeOrg.Location = New System.Drawing.Point(6, 57)
        Me.treeOrg.Name = "treeOrg"
        Me.treeOrg.Size = New System.Drawing.Size(263, 406)
        Me.treeOrg.TabIndex = 8
        '
        'searchOrg
        '
        Me.searchOrg.Location = New System.Drawing.Point(77, 9)
        Me.searchOrg.Name = "searchOrg"
        Me.searchOrg.Size = New System.Drawing.Size(133, 23)
        Me.searchOrg.TabIndex = 7
        '
        'searchOrgCmd
        '
        Me.searchOrgCmd.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.searchOrgCmd.Location = New System.Drawing.Point(227, 9)
        Me.searchOrgCmd.Name = "searchOrgCmd"
        Me.searchOrgCmd.Size = New System.Drawing.Size(42, 24)
        Me.searchOrgCmd.TabIndex = 5
        Me.searchOrgCmd.Text = "搜尋"
        Me.searchOrgCmd.UseVisualStyleBackColor = False
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(16, 12)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(59, 13)
        Me.label1.TabIndex = 0
        Me.label1.Text = "機關名稱"
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label5.Location = New System.Drawing.Point(274, 204)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(42, 27)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = ">>"
        '
        'TabJob
        '
        Me.TabJob.BackColor = System.Drawing.Color.SeaShell
        Me.TabJob.Controls.Add(Me.clearJobcmd)
        Me.TabJob.Controls.Add(Me.Label11)
        Me.TabJob.Controls.Add(Me.queryJobCmd)
        Me.TabJob.Controls.Add(Me.jobRange)
        Me.TabJob.Controls.Add(Me.selJob)
        Me.TabJob.Controls.Add(Me.Label2)
        Me.TabJob.Controls.Add(Me.Label6)
        Me.TabJob.Controls.Add(Me.treeJob)
        Me.TabJob.Controls.Add(Me.searchJob)
        Me.TabJob.Controls.Add(Me.Label7)
        Me.TabJob.Controls.Add(Me.Label8)
        Me.TabJob.Controls.Add(Me.searchJobCmd)
        Me.TabJob.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TabJob.Location = New System.Drawing.Point(4, 23)
        Me.TabJob.Name = "TabJob"
        Me.TabJob.Size = New System.Drawing.Size(579, 468)
        Me.TabJob.TabIndex = 2
        Me.TabJob.Text = "業務別"
        '
        'clearJobcmd
        '
        Me.clearJobcmd.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.clearJobcmd.Location = New System.Drawing.Point(528, 6)
        Me.clearJobcmd.Name = "clearJobcmd"
        Me.clearJobcmd.Size = New System.Drawing.Size(42, 24)
        Me.clearJobcmd.TabIndex = 28
        Me.clearJobcmd.Text = "清除"
        Me.ToolTip1.SetToolTip(Me.clearJobcmd, "清除選取之業務別資料")
        Me.clearJobcmd.UseVisualStyleBackColor = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label11.Location = New System.Drawing.Point(348, 429)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(163, 13)
        Me.Label11.TabIndex = 27
        Me.Label11.Text = "連續點選二次可刪除該名稱"
        '
        'queryJobCmd
        '
        Me.queryJobCmd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.queryJobCmd.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.queryJobCmd.Location = New System.Drawing.Point(305, 358)
        Me.queryJobCmd.Name = "queryJobCmd"
        Me.queryJobCmd.Size = New System.Drawing.Size(39, 59)
        Me.queryJobCmd.TabIndex = 26
        Me.queryJobCmd.Text = "業務別重查"
        Me.queryJobCmd.UseVisualStyleBackColor = False
        '
        'jobRange
        '
        Me.jobRange.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.jobRange.BackColor = System.Drawing.Color.AntiqueWhite
        Me.jobRange.Location = New System.Drawing.Point(350, 358)
        Me.jobRange.Multiline = True
        Me.jobRange.Name = "jobRange"
        Me.jobRange.Size = New System.Drawing.Size(219, 59)
        Me.jobRange.TabIndex = 25
        '
        'selJob
        '
        Me.selJob.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.selJob.BackColor = System.Drawing.Color.FloralWhite
        Me.selJob.Location = New System.Drawing.Point(319, 54)
        Me.selJob.Name = "selJob"
        Me.selJob.Size = New System.Drawing.Size(254, 317)
        Me.selJob.TabIndex = 23
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label2.Location = New System.Drawing.Point(319, 33)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(250, 18)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "已選取之業務別名稱"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label6.Location = New System.Drawing.Point(5, 33)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(263, 18)
        Me.Label6.TabIndex = 20
        Me.Label6.Text = "請點選業務別名稱"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'treeJob
        '
        Me.treeJob.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeJob.BackColor = System.Drawing.Color.FloralWhite
        Me.treeJob.Location = New System.Drawing.Point(5, 54)
        Me.treeJob.Name = "treeJob"
        Me.treeJob.Size = New System.Drawing.Size(263, 406)
        Me.treeJob.TabIndex = 19
        '
        'searchJob
        '
        Me.searchJob.Location = New System.Drawing.Point(86, 6)
        Me.searchJob.Name = "searchJob"
        Me.searchJob.Size = New System.Drawing.Size(134, 23)
        Me.searchJob.TabIndex = 18
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(15, 9)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(72, 13)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "業務別名稱"
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label8.Location = New System.Drawing.Point(273, 201)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(42, 27)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = ">>"
        '
        'searchJobCmd
        '
        Me.searchJobCmd.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.searchJobCmd.Location = New System.Drawing.Point(226, 6)
        Me.searchJobCmd.Name = "searchJobCmd"
        Me.searchJobCmd.Size = New System.Drawing.Size(42, 24)
        Me.searchJobCmd.TabIndex = 6
        Me.searchJobCmd.Text = "搜尋"
        Me.searchJobCmd.UseVisualStyleBackColor = False
        '
        'TabPnt
        '
        Me.TabPnt.BackColor = System.Drawing.Color.SeaShell
        Me.TabPnt.Controls.Add(Me.clearpntCmd)
        Me.TabPnt.Controls.Add(Me.addPntCmd)
        Me.TabPnt.Controls.Add(Me.Label9)
        Me.TabPnt.Controls.Add(Me.selPnt)
        Me.TabPnt.Controls.Add(Me.Label12)
        Me.TabPnt.Controls.Add(Me.Label13)
        Me.TabPnt.Controls.Add(Me.treePnt)
        Me.TabPnt.Controls.Add(Me.searchPnt)
        Me.TabPnt.Controls.Add(Me.searchPntCmd)
        Me.TabPnt.Controls.Add(Me.Label14)
        Me.TabPnt.Controls.Add(Me.Label15)
        Me.TabPnt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TabPnt.Location = New System.Drawing.Point(4, 23)
        Me.TabPnt.Name = "TabPnt"
        Me.TabPnt.Size = New System.Drawing.Size(579, 468)
        Me.TabPnt.TabIndex = 3
        Me.TabPnt.Text = "關鍵詞"
        '
        'clearpntCmd
        '
        Me.clearpntCmd.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.clearpntCmd.Location = New System.Drawing.Point(528, 7)
        Me.clearpntCmd.Name = "clearpntCmd"
        Me.clearpntCmd.Size = New System.Drawing.Size(42, 24)
        Me.clearpntCmd.TabIndex = 29
        Me.clearpntCmd.Text = "清除"
        Me.ToolTip1.SetToolTip(Me.clearpntCmd, "清除選取之關鍵詞別資料")
        Me.clearpntCmd.UseVisualStyleBackColor = False
        '
        'addPntCmd
        '
        Me.addPntCmd.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.addPntCmd.Location = New System.Drawing.Point(319, 8)
        Me.addPntCmd.Name = "addPntCmd"
        Me.addPntCmd.Size = New System.Drawing.Size(97, 24)
        Me.addPntCmd.TabIndex = 27
        Me.addPntCmd.Text = "新增關鍵詞"
        Me.addPntCmd.UseVisualStyleBackColor = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label9.Location = New System.Drawing.Point(317, 431)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(163, 13)
        Me.Label9.TabIndex = 26
        Me.Label9.Text = "連續點選二次可刪除該名稱"
        '
        'selPnt
        '
        Me.selPnt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.selPnt.BackColor = System.Drawing.Color.FloralWhite
        Me.selPnt.Location = New System.Drawing.Point(319, 56)
        Me.selPnt.Name = "selPnt"
        Me.selPnt.Size = New System.Drawing.Size(254, 391)
        Me.selPnt.TabIndex = 25
        '
        'Label12
        '
        Me.Label12.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label12.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label12.Location = New System.Drawing.Point(319, 35)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(250, 18)
        Me.Label12.TabIndex = 23
        Me.Label12.Text = "已選取之關鍵詞名稱"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label13
        '
        Me.Label13.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label13.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label13.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label13.Location = New System.Drawing.Point(5, 35)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(263, 18)
        Me.Label13.TabIndex = 22
        Me.Label13.Text = "請點選關鍵詞名稱"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'treePnt
        '
        Me.treePnt.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treePnt.BackColor = System.Drawing.Color.FloralWhite
        Me.treePnt.Location = New System.Drawing.Point(5, 56)
        Me.treePnt.Name = "treePnt"
        Me.treePnt.Size = New System.Drawing.Size(263, 406)
        Me.treePnt.TabIndex = 21
        '
        'searchPnt
        '
        Me.searchPnt.Location = New System.Drawing.Point(62, 8)
        Me.searchPnt.Name = "searchPnt"
        Me.searchPnt.Size = New System.Drawing.Size(133, 23)
        Me.searchPnt.TabIndex = 20
        '
        'searchPntCmd
        '
        Me.searchPntCmd.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.searchPntCmd.Location = New System.Drawing.Point(226, 8)
        Me.searchPntCmd.Name = "searchPntCmd"
        Me.searchPntCmd.Size = New System.Drawing.Size(42, 24)
        Me.searchPntCmd.TabIndex = 19
        Me.searchPntCmd.Text = "搜尋"
        Me.searchPntCmd.UseVisualStyleBackColor = False
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(15, 11)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(46, 13)
        Me.Label14.TabIndex = 18
        Me.Label14.Text = "關鍵詞"
        '
        'Label15
        '
        Me.Label15.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label15.Location = New System.Drawing.Point(273, 203)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(42, 27)
        Me.Label15.TabIndex = 24
        Me.Label15.Text = ">>"
        '
        'TabLeg
        '
        Me.TabLeg.BackColor = System.Drawing.Color.SeaShell
        Me.TabLeg.Controls.Add(Me.clearlegCmd)
        Me.TabLeg.Controls.Add(Me.Label16)
        Me.TabLeg.Controls.Add(Me.selLeg)
        Me.TabLeg.Controls.Add(Me.Label17)
        Me.TabLeg.Controls.Add(Me.Label18)
        Me.TabLeg.Controls.Add(Me.treeLeg)
        Me.TabLeg.Controls.Add(Me.searchLeg)
        Me.TabLeg.Controls.Add(Me.searchLegCmd)
        Me.TabLeg.Controls.Add(Me.Label19)
        Me.TabLeg.Controls.Add(Me.Label20)
        Me.TabLeg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TabLeg.Location = New System.Drawing.Point(4, 23)
        Me.TabLeg.Name = "TabLeg"
        Me.TabLeg.Padding = New System.Windows.Forms.Padding(3)
        Me.TabLeg.Size = New System.Drawing.Size(579, 468)
        Me.TabLeg.TabIndex = 1
        Me.TabLeg.Text = "立法委員"
        '
        'clearlegCmd
        '
        Me.clearlegCmd.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.clearlegCmd.Location = New System.Drawing.Point(531, 7)
        Me.clearlegCmd.Name = "clearlegCmd"
        Me.clearlegCmd.Size = New System.Drawing.Size(42, 24)
        Me.clearlegCmd.TabIndex = 36
        Me.clearlegCmd.Text = "清除"
        Me.ToolTip1.SetToolTip(Me.clearlegCmd, "清除選取之立法委員資料")
        Me.clearlegCmd.UseVisualStyleBackColor = False
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label16.Location = New System.Drawing.Point(317, 431)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(163, 13)
        Me.Label16.TabIndex = 35
        Me.Label16.Text = "連續點選二次可刪除該名稱"
        '
        'selLeg
        '
        Me.selLeg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.selLeg.BackColor = System.Drawing.Color.FloralWhite
        Me.selLeg.Location = New System.Drawing.Point(319, 56)
        Me.selLeg.Name = "selLeg"
        Me.selLeg.Size = New System.Drawing.Size(254, 380)
        Me.selLeg.TabIndex = 34
        '
        'Label17
        '
        Me.Label17.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label17.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label17.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label17.Location = New System.Drawing.Point(319, 35)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(250, 18)
        Me.Label17.TabIndex = 32
        Me.Label17.Text = "已選取之立法委員名稱"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label18
        '
        Me.Label18.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label18.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label18.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label18.Location = New System.Drawing.Point(5, 35)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(263, 18)
        Me.Label18.TabIndex = 31
        Me.Label18.Text = "請點選立法委員名稱"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'treeLeg
        '
        Me.treeLeg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeLeg.BackColor = System.Drawing.Color.FloralWhite
        Me.treeLeg.Location = New System.Drawing.Point(5, 56)
        Me.treeLeg.Name = "treeLeg"
        Me.treeLeg.Size = New System.Drawing.Size(263, 406)
        Me.treeLeg.TabIndex = 30
        '
        'searchLeg
        '
        Me.searchLeg.Location = New System.Drawing.Point(74, 8)
        Me.searchLeg.Name = "searchLeg"
        Me.searchLeg.Size = New System.Drawing.Size(133, 23)
        Me.searchLeg.TabIndex = 29
        '
        'searchLegCmd
        '
        Me.searchLegCmd.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.searchLegCmd.Location = New System.Drawing.Point(226, 8)
        Me.searchLegCmd.Name = "searchLegCmd"
        Me.searchLegCmd.Size = New System.Drawing.Size(42, 24)
        Me.searchLegCmd.TabIndex = 28
        Me.searchLegCmd.Text = "搜尋"
        Me.searchLegCmd.UseVisualStyleBackColor = False
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(15, 11)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(59, 13)
        Me.Label19.TabIndex = 27
        Me.Label19.Text = "立法委員"
        '
        'Label20
        '
        Me.Label20.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("新細明體", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label20.Location = New System.Drawing.Point(273, 203)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(42, 27)
        Me.Label20.TabIndex = 33
        Me.Label20.Text = ">>"
        '
        'ToolTip1
        '
        Me.ToolTip1.ToolTipTitle = "清除選取之機關資料"
        '
        'sdSelCode
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Azure
        Me.ClientSize = New System.Drawing.Size(588, 512)
        Me.Controls.Add(Me.cmdRtn)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "sdSelCode"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "代碼選取作業[sdSelCode]"
        Me.TabControl1.ResumeLayout(False)
        Me.TabOrg.ResumeLayout(False)
        Me.TabOrg.PerformLayout()
        Me.TabJob.ResumeLayout(False)
        Me.TabJob.PerformLayout()
        Me.TabPnt.ResumeLayout(False)
        Me.TabPnt.PerformLayout()
        Me.TabLeg.ResumeLayout(False)
        Me.TabLeg.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabOrg As System.Windows.Forms.TabPage
    Friend WithEvents TabLeg As System.Windows.Forms.TabPage
    Friend WithEvents searchOrgCmd As Button
    Friend WithEvents label1 As Label
    Friend WithEvents TabJob As System.Windows.Forms.TabPage
    Friend WithEvents TabPnt As System.Windows.Forms.TabPage
    Friend WithEvents searchOrg As textBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents treeOrg As TreeView
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents searchJobCmd As Button
    Friend WithEvents selOrg As TreeView
    Friend WithEvents cmdRtn As Button
    Friend WithEvents cmdExit As Button
    Friend WithEvents selJob As TreeView
    Friend WithEvents Label2 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents treeJob As TreeView
    Friend WithEvents searchJob As textBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents jobRange As textBox
    Friend WithEvents queryJobCmd As Button
    Friend WithEvents Label10 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents selPnt As TreeView
    Friend WithEvents Label12 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents treePnt As TreeView
    Friend WithEvents searchPnt As textBox
    Friend WithEvents searchPntCmd As Button
    Friend WithEvents Label14 As Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As Label
    Friend WithEvents selLeg As TreeView
    Friend WithEvents Label17 As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents treeLeg As TreeView
    Friend WithEvents searchLeg As textBox
    Friend WithEvents searchLegCmd As Button
    Friend WithEvents Label19 As Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents addPntCmd As Button
    Friend WithEvents clearorgcmd As Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents clearJobcmd As Button
    Friend WithEvents clearpntCmd As Button
    Friend WithEvents clearlegCmd As Button
End Class
