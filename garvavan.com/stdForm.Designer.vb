<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class stdForm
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
    '請勿使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(stdForm))
        Me.StatusLine = New System.Windows.Forms.StatusStrip()
        Me.statusMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.curProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.errMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.showhelp = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.issueMsg = New System.Windows.Forms.ToolStripMenuItem()
        Me.userMsg = New System.Windows.Forms.ToolStripMenuItem()
        Me.apMsg = New System.Windows.Forms.ToolStripMenuItem()
        Me.sysInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.username = New System.Windows.Forms.ToolStripStatusLabel()
        Me.curTime = New System.Windows.Forms.ToolStripStatusLabel()
        Me.sendmsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.frmTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.contentToolGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.toolGridCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolGridPast = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolGridFind = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolGridReplace = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolGridCompute = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolGridInsert = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolGridInsertM = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolGridDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolGridDeleteM = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolGridUp = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolGridUpM = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolGridDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolGridDownM = New System.Windows.Forms.ToolStripMenuItem()
        Me.contentToolGrid2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripXls = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripCopyAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripPast = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSearch = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripReplace = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolCopyCompute2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.endBtn = New Button()
        Me.helpBtn = New Button()
        Me.StatusLine.SuspendLayout()
        Me.contentToolGrid.SuspendLayout()
        Me.contentToolGrid2.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusLine
        '
        Me.StatusLine.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusMsg, Me.curProgress, Me.errMsg, Me.showhelp, Me.ToolStripDropDownButton1, Me.username, Me.curTime, Me.sendmsg, Me.ToolStripStatusLabel1})
        Me.StatusLine.Location = New System.Drawing.Point(0, 510)
        Me.StatusLine.Name = "StatusLine"
        Me.StatusLine.Size = New System.Drawing.Size(792, 23)
        Me.StatusLine.TabIndex = 0
        Me.StatusLine.Text = "StatusStrip1"
        '
        'statusMsg
        '
        Me.statusMsg.AutoToolTip = True
        Me.statusMsg.BackColor = System.Drawing.Color.Transparent
        Me.statusMsg.Font = New System.Drawing.Font("標楷體", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.statusMsg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.statusMsg.Name = "statusMsg"
        Me.statusMsg.Size = New System.Drawing.Size(79, 18)
        Me.statusMsg.Text = "        "
        '
        'curProgress
        '
        Me.curProgress.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.curProgress.ForeColor = System.Drawing.SystemColors.MenuHighlight
        Me.curProgress.Name = "curProgress"
        Me.curProgress.Size = New System.Drawing.Size(120, 17)
        Me.curProgress.ToolTipText = "處理進度"
        Me.curProgress.Value = 13
        '
        'errMsg
        '
        Me.errMsg.AutoSize = False
        Me.errMsg.BackColor = System.Drawing.Color.WhiteSmoke
        Me.errMsg.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.errMsg.ForeColor = System.Drawing.Color.Red
        Me.errMsg.Name = "errMsg"
        Me.errMsg.Size = New System.Drawing.Size(390, 18)
        Me.errMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.errMsg.ToolTipText = "處理訊息"
        '
        'showhelp
        '
        Me.showhelp.AutoToolTip = True
        Me.showhelp.BackColor = System.Drawing.Color.Azure
        Me.showhelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.showhelp.Font = New System.Drawing.Font("微軟正黑體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.showhelp.ForeColor = System.Drawing.Color.Black
        Me.showhelp.Image = CType(resources.GetObject("showhelp.Image"), System.Drawing.Image)
        Me.showhelp.IsLink = True
        Me.showhelp.LinkColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.showhelp.Name = "showhelp"
        Me.showhelp.Size = New System.Drawing.Size(16, 18)
        Me.showhelp.ToolTipText = "顯示本功能之操作說明"
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.issueMsg, Me.userMsg, Me.apMsg, Me.sysInfo})
        Me.ToolStripDropDownButton1.Image = CType(resources.GetObject("ToolStripDropDownButton1.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(29, 21)
        Me.ToolStripDropDownButton1.Text = "ToolStripDropDownButton1"
        '
        'issueMsg
        '
        Me.issueMsg.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.issueMsg.ForeColor = System.Drawing.Color.Blue
        Me.issueMsg.Name = "issueMsg"
        Me.issueMsg.Size = New System.Drawing.Size(180, 24)
        Me.issueMsg.Text = "資訊交流區"
        '
        'userMsg
        '
        Me.userMsg.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.userMsg.ForeColor = System.Drawing.Color.Navy
        Me.userMsg.Name = "userMsg"
        Me.userMsg.Size = New System.Drawing.Size(180, 24)
        Me.userMsg.Text = "系統郵件訊息"
        '
        'apMsg
        '
        Me.apMsg.Enabled = False
        Me.apMsg.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.apMsg.ForeColor = System.Drawing.Color.Navy
        Me.apMsg.Name = "apMsg"
        Me.apMsg.Size = New System.Drawing.Size(180, 24)
        Me.apMsg.Text = "應用程式資訊"
        Me.apMsg.Visible = False
        '
        'sysInfo
        '
        Me.sysInfo.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.sysInfo.ForeColor = System.Drawing.Color.Navy
        Me.sysInfo.Name = "sysInfo"
        Me.sysInfo.Size = New System.Drawing.Size(180, 24)
        Me.sysInfo.Text = "系統資訊及版本"
        '
        'username
        '
        Me.username.AutoToolTip = True
        Me.username.BackColor = System.Drawing.Color.Transparent
        Me.username.Font = New System.Drawing.Font("微軟正黑體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.username.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.username.Name = "username"
        Me.username.Size = New System.Drawing.Size(0, 18)
        Me.username.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.username.ToolTipText = "機關名稱及使用者代號"
        '
        'curTime
        '
        Me.curTime.AutoSize = False
        Me.curTime.AutoToolTip = True
        Me.curTime.BackColor = System.Drawing.Color.Transparent
        Me.curTime.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.curTime.ForeColor = System.Drawing.Color.Black
        Me.curTime.Name = "curTime"
        Me.curTime.Size = New System.Drawing.Size(90, 18)
        Me.curTime.Text = "           "
        Me.curTime.ToolTipText = "日期"
        '
        'sendmsg
        '
        Me.sendmsg.AutoToolTip = True
        Me.sendmsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.sendmsg.ForeColor = System.Drawing.Color.Blue
        Me.sendmsg.Name = "sendmsg"
        Me.sendmsg.Size = New System.Drawing.Size(0, 18)
        Me.sendmsg.ToolTipText = "傳送訊息"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(61, 18)
        Me.ToolStripStatusLabel1.Text = "                  "
        '
        'frmTimer
        '
        Me.frmTimer.Interval = 3000
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'contentToolGrid
        '
        Me.contentToolGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolGridCopy, Me.toolGridPast, Me.ToolGridFind, Me.toolGridReplace, Me.ToolGridCompute, Me.toolGridInsert, Me.toolGridInsertM, Me.toolGridDelete, Me.toolGridDeleteM, Me.toolGridUp, Me.toolGridUpM, Me.toolGridDown, Me.toolGridDownM})
        Me.contentToolGrid.Name = "ContextMenuStrip1"
        Me.contentToolGrid.Size = New System.Drawing.Size(123, 290)
        '
        'toolGridCopy
        '
        Me.toolGridCopy.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.toolGridCopy.Name = "toolGridCopy"
        Me.toolGridCopy.Size = New System.Drawing.Size(122, 22)
        Me.toolGridCopy.Text = "複製"
        '
        'toolGridPast
        '
        Me.toolGridPast.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.toolGridPast.Name = "toolGridPast"
        Me.toolGridPast.Size = New System.Drawing.Size(122, 22)
        Me.toolGridPast.Text = "貼上"
        '
        'ToolGridFind
        '
        Me.ToolGridFind.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ToolGridFind.Name = "ToolGridFind"
        Me.ToolGridFind.Size = New System.Drawing.Size(122, 22)
        Me.ToolGridFind.Text = "尋找"
        '
        'toolGridReplace
        '
        Me.toolGridReplace.BackColor = System.Drawing.SystemColors.ControlLight
        Me.toolGridReplace.Name = "toolGridReplace"
        Me.toolGridReplace.Size = New System.Drawing.Size(122, 22)
        Me.toolGridReplace.Text = "取代"
        '
        'ToolGridCompute
        '
        Me.ToolGridCompute.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ToolGridCompute.Name = "ToolGridCompute"
        Me.ToolGridCompute.Size = New System.Drawing.Size(122, 22)
        Me.ToolGridCompute.Text = "計算"
        '
        'toolGridInsert
        '
        Me.toolGridInsert.BackColor = System.Drawing.SystemColors.Menu
        Me.toolGridInsert.Name = "toolGridInsert"
        Me.toolGridInsert.Size = New System.Drawing.Size(122, 22)
        Me.toolGridInsert.Text = "新增一列"
        '
        'toolGridInsertM
        '
        Me.toolGridInsertM.BackColor = System.Drawing.SystemColors.Menu
        Me.toolGridInsertM.Name = "toolGridInsertM"
        Me.toolGridInsertM.Size = New System.Drawing.Size(122, 22)
        Me.toolGridInsertM.Text = "新增多列"
        '
        'toolGridDelete
        '
        Me.toolGridDelete.BackColor = System.Drawing.SystemColors.Menu
        Me.toolGridDelete.Name = "toolGridDelete"
        Me.toolGridDelete.Size = New System.Drawing.Size(122, 22)
        Me.toolGridDelete.Text = "刪除一列"
        '
        'toolGridDeleteM
        '
        Me.toolGridDeleteM.BackColor = System.Drawing.SystemColors.Menu
        Me.toolGridDeleteM.Name = "toolGridDeleteM"
        Me.toolGridDeleteM.Size = New System.Drawing.Size(122, 22)
        Me.toolGridDeleteM.Text = "刪除多列"
        '
        'toolGridUp
        '
        Me.toolGridUp.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.toolGridUp.Name = "toolGridUp"
        Me.toolGridUp.Size = New System.Drawing.Size(122, 22)
        Me.toolGridUp.Text = "上移一列"
        '
        'toolGridUpM
        '
        Me.toolGridUpM.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.toolGridUpM.Name = "toolGridUpM"
        Me.toolGridUpM.Size = New System.Drawing.Size(122, 22)
        Me.toolGridUpM.Text = "上移多列"
        '
        'toolGridDown
        '
        Me.toolGridDown.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.toolGridDown.Name = "toolGridDown"
        Me.toolGridDown.Size = New System.Drawing.Size(122, 22)
        Me.toolGridDown.Text = "下移一列"
        '
        'toolGridDownM
        '
        Me.toolGridDownM.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.toolGridDownM.Name = "toolGridDownM"
        Me.toolGridDownM.Size = New System.Drawing.Size(122, 22)
        Me.toolGridDownM.Text = "下移多列"
        '
        'contentToolGrid2
        '
        Me.contentToolGrid2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripXls, Me.ToolStripCopy, Me.ToolStripCopyAll, Me.ToolStripPast, Me.ToolStripSearch, Me.ToolStripReplace, Me.ToolCopyCompute2})
        Me.contentToolGrid2.Name = "ContextMenuStrip1"
        Me.contentToolGrid2.Size = New System.Drawing.Size(123, 158)
        '
        'ToolStripXls
        '
        Me.ToolStripXls.Name = "ToolStripXls"
        Me.ToolStripXls.Size = New System.Drawing.Size(122, 22)
        Me.ToolStripXls.Text = "輸出"
        '
        'ToolStripCopy
        '
        Me.ToolStripCopy.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ToolStripCopy.Name = "ToolStripCopy"
        Me.ToolStripCopy.Size = New System.Drawing.Size(122, 22)
        Me.ToolStripCopy.Text = "複製"
        '
        'ToolStripCopyAll
        '
        Me.ToolStripCopyAll.Name = "ToolStripCopyAll"
        Me.ToolStripCopyAll.Size = New System.Drawing.Size(122, 22)
        Me.ToolStripCopyAll.Text = "全部複製"
        '
        'ToolStripPast
        '
        Me.ToolStripPast.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ToolStripPast.Name = "ToolStripPast"
        Me.ToolStripPast.Size = New System.Drawing.Size(122, 22)
        Me.ToolStripPast.Text = "貼上"
        '
        'ToolStripSearch
        '
        Me.ToolStripSearch.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSearch.Name = "ToolStripSearch"
        Me.ToolStripSearch.Size = New System.Drawing.Size(122, 22)
        Me.ToolStripSearch.Text = "尋找"
        '
        'ToolStripReplace
        '
        Me.ToolStripReplace.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripReplace.Name = "ToolStripReplace"
        Me.ToolStripReplace.Size = New System.Drawing.Size(122, 22)
        Me.ToolStripReplace.Text = "取代"
        '
        'ToolCopyCompute2
        '
        Me.ToolCopyCompute2.Name = "ToolCopyCompute2"
        Me.ToolCopyCompute2.Size = New System.Drawing.Size(122, 22)
        Me.ToolCopyCompute2.Text = "計算"
        '
        'endBtn
        '
        Me.endBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.endBtn.BackColor = System.Drawing.Color.WhiteSmoke
        Me.endBtn.Enabled = False
        Me.endBtn.FlatAppearance.BorderSize = 0
        Me.endBtn.Font = New System.Drawing.Font("細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.endBtn.ForeColor = System.Drawing.Color.Black
        Me.endBtn.Image = My.Resources.Resources.cnl011
        Me.endBtn.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.endBtn.Location = New System.Drawing.Point(726, 9)
        Me.endBtn.Name = "endBtn"
        Me.endBtn.Size = New System.Drawing.Size(54, 25)
        Me.endBtn.TabIndex = 2
        Me.endBtn.TabStop = False
        Me.endBtn.Text = "結束"
        Me.endBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.endBtn, "結束本應用程式")
        Me.endBtn.UseVisualStyleBackColor = False
        Me.endBtn.Visible = False
        '
        'helpBtn
        '
        Me.helpBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.helpBtn.BackColor = System.Drawing.Color.WhiteSmoke
        Me.helpBtn.Enabled = False
        Me.helpBtn.FlatAppearance.BorderSize = 0
        Me.helpBtn.Font = New System.Drawing.Font("細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.helpBtn.ForeColor = System.Drawing.Color.Black
        Me.helpBtn.Image = My.Resources.Resources.question1
        Me.helpBtn.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.helpBtn.Location = New System.Drawing.Point(641, 9)
        Me.helpBtn.Name = "helpBtn"
        Me.helpBtn.Size = New System.Drawing.Size(79, 25)
        Me.helpBtn.TabIndex = 1
        Me.helpBtn.TabStop = False
        Me.helpBtn.Text = "操作說明"
        Me.helpBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.helpBtn, "顯示本功能之操作說明")
        Me.helpBtn.UseVisualStyleBackColor = False
        Me.helpBtn.Visible = False
        '
        'stdForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 533)
        Me.Controls.Add(Me.endBtn)
        Me.Controls.Add(Me.StatusLine)
        Me.Controls.Add(Me.helpBtn)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.KeyPreview = True
        Me.Name = "stdForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "共通程式畫面"
        Me.TransparencyKey = System.Drawing.Color.LightSteelBlue
        Me.StatusLine.ResumeLayout(False)
        Me.StatusLine.PerformLayout()
        Me.contentToolGrid.ResumeLayout(False)
        Me.contentToolGrid2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents curProgress As System.Windows.Forms.ToolStripProgressBar
    Public WithEvents statusMsg As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents errMsg As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents curTime As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents username As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents sendmsg As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents frmTimer As System.Windows.Forms.Timer
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Public WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Public WithEvents StatusLine As System.Windows.Forms.StatusStrip
    Public WithEvents sysInfo As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents apMsg As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents userMsg As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents showhelp As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents helpBtn As Button
    Public WithEvents endBtn As Button
    Public WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Public WithEvents contentToolGrid As System.Windows.Forms.ContextMenuStrip
    Public WithEvents toolGridInsert As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents toolGridDelete As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents toolGridDeleteM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolGridInsertM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolGridFind As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents toolGridReplace As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents toolGridUp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents toolGridUpM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents toolGridDown As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents toolGridDownM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolGridCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolGridPast As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents contentToolGrid2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripPast As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSearch As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripReplace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolGridCompute As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolCopyCompute2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents issueMsg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripCopyAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripXls As System.Windows.Forms.ToolStripMenuItem
End Class
