<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sdContent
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.parNumPost = New System.Windows.Forms.Label()
        Me.setMark3 = New System.Windows.Forms.Label()
        Me.parNumPrv = New System.Windows.Forms.Label()
        Me.setMark2 = New System.Windows.Forms.Label()
        Me.appendSeq = New System.Windows.Forms.Label()
        Me.parDown = New System.Windows.Forms.Label()
        Me.setMark1 = New System.Windows.Forms.Label()
        Me.parUp = New System.Windows.Forms.Label()
        Me.parSeq = New System.Windows.Forms.ComboBox()
        Me.parKind = New System.Windows.Forms.ComboBox()
        Me.symbol14 = New System.Windows.Forms.Label()
        Me.symbol11 = New System.Windows.Forms.Label()
        Me.symbol6 = New System.Windows.Forms.Label()
        Me.symbol9 = New System.Windows.Forms.Label()
        Me.symbol10 = New System.Windows.Forms.Label()
        Me.symbol13 = New System.Windows.Forms.Label()
        Me.symbol12 = New System.Windows.Forms.Label()
        Me.symbol8 = New System.Windows.Forms.Label()
        Me.symbol7 = New System.Windows.Forms.Label()
        Me.symbol5 = New System.Windows.Forms.Label()
        Me.symbol3 = New System.Windows.Forms.Label()
        Me.symbol2 = New System.Windows.Forms.Label()
        Me.symbol4 = New System.Windows.Forms.Label()
        Me.symbol1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnSize3 = New System.Windows.Forms.Button()
        Me.btnSize2 = New System.Windows.Forms.Button()
        Me.btnSize1 = New System.Windows.Forms.Button()
        Me.cmdReNum = New System.Windows.Forms.Button()
        Me.btnReFmt = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.cmdRtn = New System.Windows.Forms.Button()
        Me.content1 = New System.Windows.Forms.RichTextBox()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.parNumPost)
        Me.Panel1.Controls.Add(Me.setMark3)
        Me.Panel1.Controls.Add(Me.parNumPrv)
        Me.Panel1.Controls.Add(Me.setMark2)
        Me.Panel1.Controls.Add(Me.appendSeq)
        Me.Panel1.Controls.Add(Me.parDown)
        Me.Panel1.Controls.Add(Me.setMark1)
        Me.Panel1.Controls.Add(Me.parUp)
        Me.Panel1.Controls.Add(Me.parSeq)
        Me.Panel1.Controls.Add(Me.parKind)
        Me.Panel1.Controls.Add(Me.symbol14)
        Me.Panel1.Controls.Add(Me.symbol11)
        Me.Panel1.Controls.Add(Me.symbol6)
        Me.Panel1.Controls.Add(Me.symbol9)
        Me.Panel1.Controls.Add(Me.symbol10)
        Me.Panel1.Controls.Add(Me.symbol13)
        Me.Panel1.Controls.Add(Me.symbol12)
        Me.Panel1.Controls.Add(Me.symbol8)
        Me.Panel1.Controls.Add(Me.symbol7)
        Me.Panel1.Controls.Add(Me.symbol5)
        Me.Panel1.Controls.Add(Me.symbol3)
        Me.Panel1.Controls.Add(Me.symbol2)
        Me.Panel1.Controls.Add(Me.symbol4)
        Me.Panel1.Controls.Add(Me.symbol1)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Enabled = False
        Me.Panel1.Location = New System.Drawing.Point(0, 553)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(765, 34)
        Me.Panel1.TabIndex = 21
        Me.Panel1.Visible = False
        '
        'parNumPost
        '
        Me.parNumPost.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.parNumPost.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.parNumPost.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.parNumPost.Font = New System.Drawing.Font("標楷體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.parNumPost.ForeColor = System.Drawing.Color.Red
        Me.parNumPost.Location = New System.Drawing.Point(178, 3)
        Me.parNumPost.Name = "parNumPost"
        Me.parNumPost.Size = New System.Drawing.Size(19, 18)
        Me.parNumPost.TabIndex = 27
        Me.parNumPost.Tag = "　"
        Me.parNumPost.Text = "↑"
        Me.parNumPost.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.parNumPost, "編號增號")
        '
        'setMark3
        '
        Me.setMark3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setMark3.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.setMark3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.setMark3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.setMark3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.setMark3.Location = New System.Drawing.Point(342, 3)
        Me.setMark3.Name = "setMark3"
        Me.setMark3.Size = New System.Drawing.Size(33, 18)
        Me.setMark3.TabIndex = 24
        Me.setMark3.Text = "框線"
        Me.setMark3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.setMark3, "設定選取範圍畫框線")
        '
        'parNumPrv
        '
        Me.parNumPrv.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.parNumPrv.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.parNumPrv.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.parNumPrv.Font = New System.Drawing.Font("標楷體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.parNumPrv.ForeColor = System.Drawing.Color.Red
        Me.parNumPrv.Location = New System.Drawing.Point(156, 3)
        Me.parNumPrv.Name = "parNumPrv"
        Me.parNumPrv.Size = New System.Drawing.Size(19, 18)
        Me.parNumPrv.TabIndex = 26
        Me.parNumPrv.Tag = "　"
        Me.parNumPrv.Text = "↓"
        Me.parNumPrv.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.parNumPrv, "編號減號")
        '
        'setMark2
        '
        Me.setMark2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setMark2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.setMark2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.setMark2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.setMark2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.setMark2.Location = New System.Drawing.Point(308, 3)
        Me.setMark2.Name = "setMark2"
        Me.setMark2.Size = New System.Drawing.Size(33, 18)
        Me.setMark2.TabIndex = 23
        Me.setMark2.Text = "重點"
        Me.setMark2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.setMark2, "設定選取範圍為重點")
        '
        'appendSeq
        '
        Me.appendSeq.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.appendSeq.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.appendSeq.ForeColor = System.Drawing.Color.Red
        Me.appendSeq.Location = New System.Drawing.Point(124, 3)
        Me.appendSeq.Name = "appendSeq"
        Me.appendSeq.Size = New System.Drawing.Size(22, 19)
        Me.appendSeq.TabIndex = 25
        Me.appendSeq.Text = "號"
        Me.appendSeq.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.appendSeq, "插入目前編號")
        '
        'parDown
        '
        Me.parDown.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.parDown.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.parDown.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.parDown.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.parDown.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.parDown.Location = New System.Drawing.Point(237, 3)
        Me.parDown.Name = "parDown"
        Me.parDown.Size = New System.Drawing.Size(26, 18)
        Me.parDown.TabIndex = 21
        Me.parDown.Tag = "　"
        Me.parDown.Text = ">|"
        Me.parDown.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.parDown, "增加縮排")
        '
        'setMark1
        '
        Me.setMark1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setMark1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.setMark1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.setMark1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.setMark1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.setMark1.Location = New System.Drawing.Point(273, 3)
        Me.setMark1.Name = "setMark1"
        Me.setMark1.Size = New System.Drawing.Size(33, 18)
        Me.setMark1.TabIndex = 22
        Me.setMark1.Text = "註記"
        Me.setMark1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.setMark1, "設定選取範圍為註記")
        '
        'parUp
        '
        Me.parUp.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.parUp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.parUp.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.parUp.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.parUp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.parUp.Location = New System.Drawing.Point(208, 3)
        Me.parUp.Name = "parUp"
        Me.parUp.Size = New System.Drawing.Size(26, 18)
        Me.parUp.TabIndex = 20
        Me.parUp.Tag = "　"
        Me.parUp.Text = "|<"
        Me.parUp.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.parUp, "減少縮排")
        '
        'parSeq
        '
        Me.parSeq.FormattingEnabled = True
        Me.parSeq.Location = New System.Drawing.Point(55, 2)
        Me.parSeq.Name = "parSeq"
        Me.parSeq.Size = New System.Drawing.Size(66, 20)
        Me.parSeq.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.parSeq, "目前段落編號")
        '
        'parKind
        '
        Me.parKind.FormattingEnabled = True
        Me.parKind.Items.AddRange(New Object() {"", "第1層", "第2層", "第3層", "第4層", "第5層", "第6層", "第7層", "第8層"})
        Me.parKind.Location = New System.Drawing.Point(0, 2)
        Me.parKind.Name = "parKind"
        Me.parKind.Size = New System.Drawing.Size(56, 20)
        Me.parKind.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.parKind, "目前段落層級")
        '
        'symbol14
        '
        Me.symbol14.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.symbol14.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.symbol14.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.symbol14.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.symbol14.ForeColor = System.Drawing.Color.Red
        Me.symbol14.Location = New System.Drawing.Point(684, 3)
        Me.symbol14.Name = "symbol14"
        Me.symbol14.Size = New System.Drawing.Size(19, 18)
        Me.symbol14.TabIndex = 15
        Me.symbol14.Tag = "　"
        Me.symbol14.Text = "　"
        Me.symbol14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'symbol11
        '
        Me.symbol11.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.symbol11.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.symbol11.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.symbol11.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.symbol11.ForeColor = System.Drawing.Color.Red
        Me.symbol11.Location = New System.Drawing.Point(624, 3)
        Me.symbol11.Name = "symbol11"
        Me.symbol11.Size = New System.Drawing.Size(19, 18)
        Me.symbol11.TabIndex = 12
        Me.symbol11.Tag = "（）"
        Me.symbol11.Text = "（）"
        Me.symbol11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'symbol6
        '
        Me.symbol6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.symbol6.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.symbol6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.symbol6.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.symbol6.ForeColor = System.Drawing.Color.Red
        Me.symbol6.Location = New System.Drawing.Point(524, 3)
        Me.symbol6.Name = "symbol6"
        Me.symbol6.Size = New System.Drawing.Size(19, 18)
        Me.symbol6.TabIndex = 6
        Me.symbol6.Tag = "："
        Me.symbol6.Text = "："
        Me.symbol6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'symbol9
        '
        Me.symbol9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.symbol9.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.symbol9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.symbol9.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.symbol9.ForeColor = System.Drawing.Color.Red
        Me.symbol9.Location = New System.Drawing.Point(584, 3)
        Me.symbol9.Name = "symbol9"
        Me.symbol9.Size = New System.Drawing.Size(19, 18)
        Me.symbol9.TabIndex = 9
        Me.symbol9.Tag = "『』"
        Me.symbol9.Text = "『』"
        Me.symbol9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'symbol10
        '
        Me.symbol10.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.symbol10.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.symbol10.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.symbol10.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.symbol10.ForeColor = System.Drawing.Color.Red
        Me.symbol10.Location = New System.Drawing.Point(604, 3)
        Me.symbol10.Name = "symbol10"
        Me.symbol10.Size = New System.Drawing.Size(19, 18)
        Me.symbol10.TabIndex = 10
        Me.symbol10.Tag = "「」"
        Me.symbol10.Text = "「」"
        Me.symbol10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'symbol13
        '
        Me.symbol13.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.symbol13.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.symbol13.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.symbol13.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.symbol13.ForeColor = System.Drawing.Color.Red
        Me.symbol13.Location = New System.Drawing.Point(664, 3)
        Me.symbol13.Name = "symbol13"
        Me.symbol13.Size = New System.Drawing.Size(19, 18)
        Me.symbol13.TabIndex = 14
        Me.symbol13.Tag = "「」"
        Me.symbol13.Text = "「」"
        Me.symbol13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'symbol12
        '
        Me.symbol12.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.symbol12.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.symbol12.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.symbol12.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.symbol12.ForeColor = System.Drawing.Color.Red
        Me.symbol12.Location = New System.Drawing.Point(644, 3)
        Me.symbol12.Name = "symbol12"
        Me.symbol12.Size = New System.Drawing.Size(19, 18)
        Me.symbol12.TabIndex = 13
        Me.symbol12.Tag = "〔 〕"
        Me.symbol12.Text = "〔 〕"
        Me.symbol12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'symbol8
        '
        Me.symbol8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.symbol8.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.symbol8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.symbol8.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.symbol8.ForeColor = System.Drawing.Color.Red
        Me.symbol8.Location = New System.Drawing.Point(564, 3)
        Me.symbol8.Name = "symbol8"
        Me.symbol8.Size = New System.Drawing.Size(19, 18)
        Me.symbol8.TabIndex = 8
        Me.symbol8.Tag = "「」"
        Me.symbol8.Text = "「」"
        Me.symbol8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'symbol7
        '
        Me.symbol7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.symbol7.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.symbol7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.symbol7.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.symbol7.ForeColor = System.Drawing.Color.Red
        Me.symbol7.Location = New System.Drawing.Point(544, 3)
        Me.symbol7.Name = "symbol7"
        Me.symbol7.Size = New System.Drawing.Size(19, 18)
        Me.symbol7.TabIndex = 7
        Me.symbol7.Tag = "‘ ’"
        Me.symbol7.Text = "‘ ’"
        Me.symbol7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'symbol5
        '
        Me.symbol5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.symbol5.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.symbol5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.symbol5.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.symbol5.ForeColor = System.Drawing.Color.Red
        Me.symbol5.Location = New System.Drawing.Point(504, 3)
        Me.symbol5.Name = "symbol5"
        Me.symbol5.Size = New System.Drawing.Size(19, 18)
        Me.symbol5.TabIndex = 5
        Me.symbol5.Tag = "？"
        Me.symbol5.Text = "？"
        Me.symbol5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'symbol3
        '
        Me.symbol3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.symbol3.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.symbol3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.symbol3.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.symbol3.ForeColor = System.Drawing.Color.Red
        Me.symbol3.Location = New System.Drawing.Point(463, 3)
        Me.symbol3.Name = "symbol3"
        Me.symbol3.Size = New System.Drawing.Size(19, 18)
        Me.symbol3.TabIndex = 3
        Me.symbol3.Tag = "；"
        Me.symbol3.Text = "；"
        Me.symbol3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'symbol2
        '
        Me.symbol2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.symbol2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.symbol2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.symbol2.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.symbol2.ForeColor = System.Drawing.Color.Red
        Me.symbol2.Location = New System.Drawing.Point(443, 3)
        Me.symbol2.Name = "symbol2"
        Me.symbol2.Size = New System.Drawing.Size(19, 18)
        Me.symbol2.TabIndex = 2
        Me.symbol2.Tag = "、"
        Me.symbol2.Text = "、"
        Me.symbol2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'symbol4
        '
        Me.symbol4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.symbol4.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.symbol4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.symbol4.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.symbol4.ForeColor = System.Drawing.Color.Red
        Me.symbol4.Location = New System.Drawing.Point(483, 3)
        Me.symbol4.Name = "symbol4"
        Me.symbol4.Size = New System.Drawing.Size(19, 18)
        Me.symbol4.TabIndex = 4
        Me.symbol4.Tag = "。"
        Me.symbol4.Text = "。"
        Me.symbol4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'symbol1
        '
        Me.symbol1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.symbol1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.symbol1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.symbol1.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.symbol1.ForeColor = System.Drawing.Color.Red
        Me.symbol1.Location = New System.Drawing.Point(423, 3)
        Me.symbol1.Name = "symbol1"
        Me.symbol1.Size = New System.Drawing.Size(19, 18)
        Me.symbol1.TabIndex = 1
        Me.symbol1.Tag = "，"
        Me.symbol1.Text = "，"
        Me.symbol1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(388, 3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 19)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "符號"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnSize3)
        Me.GroupBox1.Controls.Add(Me.btnSize2)
        Me.GroupBox1.Controls.Add(Me.btnSize1)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(4, -3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(76, 34)
        Me.GroupBox1.TabIndex = 54
        Me.GroupBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox1, "設定內容字體大小")
        '
        'btnSize3
        '
        Me.btnSize3.BackColor = System.Drawing.Color.LavenderBlush
        Me.btnSize3.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.btnSize3.Location = New System.Drawing.Point(50, 8)
        Me.btnSize3.Name = "btnSize3"
        Me.btnSize3.Size = New System.Drawing.Size(22, 22)
        Me.btnSize3.TabIndex = 30
        Me.btnSize3.Text = "大"
        Me.btnSize3.UseVisualStyleBackColor = False
        '
        'btnSize2
        '
        Me.btnSize2.BackColor = System.Drawing.Color.LavenderBlush
        Me.btnSize2.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.btnSize2.Location = New System.Drawing.Point(28, 8)
        Me.btnSize2.Name = "btnSize2"
        Me.btnSize2.Size = New System.Drawing.Size(22, 22)
        Me.btnSize2.TabIndex = 29
        Me.btnSize2.Text = "中"
        Me.btnSize2.UseVisualStyleBackColor = False
        '
        'btnSize1
        '
        Me.btnSize1.BackColor = System.Drawing.Color.LavenderBlush
        Me.btnSize1.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.btnSize1.Location = New System.Drawing.Point(6, 8)
        Me.btnSize1.Name = "btnSize1"
        Me.btnSize1.Size = New System.Drawing.Size(22, 22)
        Me.btnSize1.TabIndex = 28
        Me.btnSize1.Text = "小"
        Me.btnSize1.UseVisualStyleBackColor = False
        '
        'cmdReNum
        '
        Me.cmdReNum.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdReNum.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdReNum.Enabled = False
        Me.cmdReNum.Location = New System.Drawing.Point(564, 4)
        Me.cmdReNum.Name = "cmdReNum"
        Me.cmdReNum.Size = New System.Drawing.Size(42, 23)
        Me.cmdReNum.TabIndex = 28
        Me.cmdReNum.Text = "重編"
        Me.ToolTip1.SetToolTip(Me.cmdReNum, "重新依段落編排編號")
        Me.cmdReNum.UseVisualStyleBackColor = False
        Me.cmdReNum.Visible = False
        '
        'btnReFmt
        '
        Me.btnReFmt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReFmt.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnReFmt.Enabled = False
        Me.btnReFmt.Location = New System.Drawing.Point(608, 4)
        Me.btnReFmt.Name = "btnReFmt"
        Me.btnReFmt.Size = New System.Drawing.Size(42, 23)
        Me.btnReFmt.TabIndex = 22
        Me.btnReFmt.Text = "重整"
        Me.ToolTip1.SetToolTip(Me.btnReFmt, "重新編排縮排版面")
        Me.btnReFmt.UseVisualStyleBackColor = False
        Me.btnReFmt.Visible = False
        '
        'cmdExit
        '
        Me.cmdExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdExit.Location = New System.Drawing.Point(708, 4)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(52, 24)
        Me.cmdExit.TabIndex = 3
        Me.cmdExit.Text = "取消"
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'cmdRtn
        '
        Me.cmdRtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRtn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRtn.Location = New System.Drawing.Point(654, 4)
        Me.cmdRtn.Name = "cmdRtn"
        Me.cmdRtn.Size = New System.Drawing.Size(53, 24)
        Me.cmdRtn.TabIndex = 2
        Me.cmdRtn.Text = "傳回"
        Me.cmdRtn.UseVisualStyleBackColor = False
        '
        'content1
        '
        Me.content1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.content1.BackColor = System.Drawing.Color.White
        Me.content1.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.content1.ForeColor = System.Drawing.Color.Black
        Me.content1.Location = New System.Drawing.Point(2, 33)
        Me.content1.Name = "content1"
        Me.content1.Size = New System.Drawing.Size(763, 518)
        Me.content1.TabIndex = 0
        Me.content1.Text = ""
        Me.content1.WordWrap = False
        '
        'sdContent
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Azure
        Me.ClientSize = New System.Drawing.Size(767, 579)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdReNum)
        Me.Controls.Add(Me.btnReFmt)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdRtn)
        Me.Controls.Add(Me.content1)
        Me.Name = "sdContent"
        Me.ShowInTaskbar = False
        Me.Text = "內容編輯處理[sdContent]"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdRtn As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents symbol1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents symbol4 As System.Windows.Forms.Label
    Friend WithEvents symbol11 As System.Windows.Forms.Label
    Friend WithEvents symbol6 As System.Windows.Forms.Label
    Friend WithEvents symbol9 As System.Windows.Forms.Label
    Friend WithEvents symbol10 As System.Windows.Forms.Label
    Friend WithEvents symbol13 As System.Windows.Forms.Label
    Friend WithEvents symbol12 As System.Windows.Forms.Label
    Friend WithEvents symbol8 As System.Windows.Forms.Label
    Friend WithEvents symbol7 As System.Windows.Forms.Label
    Friend WithEvents symbol5 As System.Windows.Forms.Label
    Friend WithEvents symbol3 As System.Windows.Forms.Label
    Friend WithEvents symbol2 As System.Windows.Forms.Label
    Friend WithEvents parKind As System.Windows.Forms.ComboBox
    Friend WithEvents symbol14 As System.Windows.Forms.Label
    Friend WithEvents parSeq As System.Windows.Forms.ComboBox
    Friend WithEvents parDown As System.Windows.Forms.Label
    Friend WithEvents parUp As System.Windows.Forms.Label
    Friend WithEvents setMark3 As System.Windows.Forms.Label
    Friend WithEvents setMark2 As System.Windows.Forms.Label
    Friend WithEvents setMark1 As System.Windows.Forms.Label
    Friend WithEvents appendSeq As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnReFmt As System.Windows.Forms.Button
    Friend WithEvents parNumPost As System.Windows.Forms.Label
    Friend WithEvents parNumPrv As System.Windows.Forms.Label
    Friend WithEvents cmdReNum As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSize3 As System.Windows.Forms.Button
    Friend WithEvents btnSize2 As System.Windows.Forms.Button
    Friend WithEvents btnSize1 As System.Windows.Forms.Button
    Public WithEvents content1 As System.Windows.Forms.RichTextBox
End Class
