<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sysPrint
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sysPrint))
        Me.Label15 = New System.Windows.Forms.Label
        Me.PrtSetup = New System.Windows.Forms.PageSetupDialog
        Me.PrintDoc = New System.Drawing.Printing.PrintDocument
        Me.PrtPreview = New garvavan.com.sysPrint.CustomPrintPreviewDialog
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog
        Me.Label4 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.rvwPage = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdODS = New Button
        Me.cmdXls = New Button
        Me.cmdCsv = New Button
        Me.moveAdjuest = New Button
        Me.outPathLabel = New Button
        Me.outPath = New garvavan.com.textBox
        Me.cmdJpg = New Button
        Me.printCmd = New Button
        Me.cmdPrview = New Button
        Me.cmdPrtSetup = New Button
        Me.cmdPrint = New Button
        Me.pageList = New garvavan.com.textBox
        Me.Basegraph = New System.Windows.Forms.Panel
        Me.YLine = New Label
        Me.XLine = New Label
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.defPaperName = New garvavan.com.ComboBox
        Me.defPrinterName = New garvavan.com.ComboBox
        Me.fgSizeRt = New garvavan.com.ComboBox
        Me.cmdCancel = New Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.alignTop = New garvavan.com.textBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.alignLeft = New garvavan.com.textBox
        CType(Me.rvwPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Basegraph.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label15.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label15.Location = New System.Drawing.Point(5, 126)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(75, 22)
        Me.Label15.TabIndex = 45
        Me.Label15.Text = "頁碼範圍"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PrtSetup
        '
        Me.PrtSetup.Document = Me.PrintDoc
        Me.PrtSetup.ShowNetwork = False
        '
        'PrtPreview
        '
        Me.PrtPreview.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrtPreview.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrtPreview.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PrtPreview.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrtPreview.Document = Me.PrintDoc
        Me.PrtPreview.Enabled = True
        Me.PrtPreview.Icon = CType(resources.GetObject("PrtPreview.Icon"), System.Drawing.Icon)
        Me.PrtPreview.Name = "PrintPreviewDialog1"
        Me.PrtPreview.Visible = False
        '
        'PrintDialog1
        '
        Me.PrintDialog1.Document = Me.PrintDoc
        Me.PrintDialog1.UseEXDialog = True
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(361, 54)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(91, 22)
        Me.Label4.TabIndex = 67
        Me.Label4.Text = "縮放比率" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rvwPage
        '
        Me.rvwPage.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.rvwPage.Location = New System.Drawing.Point(293, 124)
        Me.rvwPage.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
        Me.rvwPage.Name = "rvwPage"
        Me.rvwPage.Size = New System.Drawing.Size(41, 27)
        Me.rvwPage.TabIndex = 6
        Me.rvwPage.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip1.SetToolTip(Me.rvwPage, "預覽列印只顯示前幾頁，若有變更頁碼範圍則不限")
        Me.rvwPage.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(214, 126)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 22)
        Me.Label1.TabIndex = 73
        Me.Label1.Text = "預覽頁碼"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.Label1, "設定預覽之最多頁數")
        '
        'cmdODS
        '
        Me.cmdODS.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdODS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdODS.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdODS.Image = My.Resources.Resources.save
        Me.cmdODS.Location = New System.Drawing.Point(158, 170)
        Me.cmdODS.Name = "cmdODS"
        Me.cmdODS.Size = New System.Drawing.Size(68, 30)
        Me.cmdODS.TabIndex = 225
        Me.cmdODS.Text = "ODS"
        Me.cmdODS.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdODS, "產生ODS檔案")
        Me.cmdODS.UseVisualStyleBackColor = False
        '
        'cmdXls
        '
        Me.cmdXls.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdXls.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdXls.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdXls.Image = CType(resources.GetObject("cmdXls.Image"), System.Drawing.Image)
        Me.cmdXls.Location = New System.Drawing.Point(93, 170)
        Me.cmdXls.Name = "cmdXls"
        Me.cmdXls.Size = New System.Drawing.Size(68, 30)
        Me.cmdXls.TabIndex = 224
        Me.cmdXls.Text = "XLS"
        Me.cmdXls.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdXls, "產生XLS檔案")
        Me.cmdXls.UseVisualStyleBackColor = False
        '
        'cmdCsv
        '
        Me.cmdCsv.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdCsv.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdCsv.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdCsv.Image = CType(resources.GetObject("cmdCsv.Image"), System.Drawing.Image)
        Me.cmdCsv.Location = New System.Drawing.Point(226, 170)
        Me.cmdCsv.Name = "cmdCsv"
        Me.cmdCsv.Size = New System.Drawing.Size(68, 30)
        Me.cmdCsv.TabIndex = 223
        Me.cmdCsv.Text = "CSV"
        Me.cmdCsv.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdCsv, "產生CSV檔案")
        Me.cmdCsv.UseVisualStyleBackColor = False
        '
        'moveAdjuest
        '
        Me.moveAdjuest.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.moveAdjuest.Cursor = System.Windows.Forms.Cursors.Hand
        Me.moveAdjuest.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.moveAdjuest.Location = New System.Drawing.Point(429, 179)
        Me.moveAdjuest.Name = "moveAdjuest"
        Me.moveAdjuest.Size = New System.Drawing.Size(48, 26)
        Me.moveAdjuest.TabIndex = 202
        Me.moveAdjuest.Text = "對齊"
        Me.moveAdjuest.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.moveAdjuest, "將清單所有物件之位置與第一組相同")
        Me.moveAdjuest.UseVisualStyleBackColor = False
        '
        'outPathLabel
        '
        Me.outPathLabel.BackColor = System.Drawing.Color.Moccasin
        Me.outPathLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.outPathLabel.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.outPathLabel.Image = CType(resources.GetObject("outPathLabel.Image"), System.Drawing.Image)
        Me.outPathLabel.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.outPathLabel.Location = New System.Drawing.Point(6, 86)
        Me.outPathLabel.Name = "outPathLabel"
        Me.outPathLabel.Size = New System.Drawing.Size(133, 28)
        Me.outPathLabel.TabIndex = 221
        Me.outPathLabel.Text = "工作檔目錄"
        Me.outPathLabel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.outPathLabel, "點選可選取工作檔目錄")
        Me.outPathLabel.UseVisualStyleBackColor = False
        '
        'outPath
        '
        Me.outPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.outPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.outPath.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.outPath.Location = New System.Drawing.Point(140, 86)
        Me.outPath.Name = "outPath"
        Me.outPath.Size = New System.Drawing.Size(376, 27)
        Me.outPath.TabIndex = 3
        '
        'cmdJpg
        '
        Me.cmdJpg.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdJpg.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdJpg.Font = New System.Drawing.Font("微軟正黑體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdJpg.Image = My.Resources.Resources.DISKS04
        Me.cmdJpg.Location = New System.Drawing.Point(357, 170)
        Me.cmdJpg.Name = "cmdJpg"
        Me.cmdJpg.Size = New System.Drawing.Size(75, 30)
        Me.cmdJpg.TabIndex = 10
        Me.cmdJpg.Text = "電子檔"
        Me.cmdJpg.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdJpg, "產生JPG圖檔")
        Me.cmdJpg.UseVisualStyleBackColor = False
        '
        'printCmd
        '
        Me.printCmd.BackColor = System.Drawing.Color.Moccasin
        Me.printCmd.Cursor = System.Windows.Forms.Cursors.Hand
        Me.printCmd.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.printCmd.Image = My.Resources.Resources.prt02
        Me.printCmd.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.printCmd.Location = New System.Drawing.Point(6, 12)
        Me.printCmd.Name = "printCmd"
        Me.printCmd.Size = New System.Drawing.Size(133, 28)
        Me.printCmd.TabIndex = 75
        Me.printCmd.Text = "選取印表機"
        Me.printCmd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.printCmd, "選取印表機")
        Me.printCmd.UseVisualStyleBackColor = False
        '
        'cmdPrview
        '
        Me.cmdPrview.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdPrview.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdPrview.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPrview.Image = My.Resources.Resources.BINOCULR
        Me.cmdPrview.Location = New System.Drawing.Point(27, 170)
        Me.cmdPrview.Name = "cmdPrview"
        Me.cmdPrview.Size = New System.Drawing.Size(68, 30)
        Me.cmdPrview.TabIndex = 8
        Me.cmdPrview.Text = "預覽"
        Me.cmdPrview.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdPrview, "由畫面顯示輸出報表，但預覽頁數超過預覽預設頁碼數之資料不會顯示")
        Me.cmdPrview.UseVisualStyleBackColor = False
        '
        'cmdPrtSetup
        '
        Me.cmdPrtSetup.BackColor = System.Drawing.Color.Moccasin
        Me.cmdPrtSetup.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdPrtSetup.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPrtSetup.Image = My.Resources.Resources.upd
        Me.cmdPrtSetup.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdPrtSetup.Location = New System.Drawing.Point(6, 49)
        Me.cmdPrtSetup.Name = "cmdPrtSetup"
        Me.cmdPrtSetup.Size = New System.Drawing.Size(133, 28)
        Me.cmdPrtSetup.TabIndex = 56
        Me.cmdPrtSetup.Text = "頁面屬性"
        Me.cmdPrtSetup.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdPrtSetup, "改變印表機列印之相關屬性")
        Me.cmdPrtSetup.UseVisualStyleBackColor = False
        '
        'cmdPrint
        '
        Me.cmdPrint.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdPrint.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdPrint.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPrint.Image = My.Resources.Resources.printer
        Me.cmdPrint.Location = New System.Drawing.Point(293, 170)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(68, 30)
        Me.cmdPrint.TabIndex = 7
        Me.cmdPrint.Text = "列印"
        Me.cmdPrint.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdPrint, "由預設印表機輸出報表")
        Me.cmdPrint.UseVisualStyleBackColor = False
        '
        'pageList
        '
        Me.pageList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pageList.Cursor = System.Windows.Forms.Cursors.Default
        Me.pageList.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.pageList.Location = New System.Drawing.Point(86, 124)
        Me.pageList.Name = "pageList"
        Me.pageList.Size = New System.Drawing.Size(140, 27)
        Me.pageList.TabIndex = 229
        Me.ToolTip1.SetToolTip(Me.pageList, "ex:1,3,5-8")
        '
        'Basegraph
        '
        Me.Basegraph.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Basegraph.BackColor = System.Drawing.Color.White
        Me.Basegraph.Controls.Add(Me.YLine)
        Me.Basegraph.Controls.Add(Me.XLine)
        Me.Basegraph.Controls.Add(Me.moveAdjuest)
        Me.Basegraph.Enabled = False
        Me.Basegraph.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Basegraph.Location = New System.Drawing.Point(478, 206)
        Me.Basegraph.Name = "Basegraph"
        Me.Basegraph.Size = New System.Drawing.Size(49, 25)
        Me.Basegraph.TabIndex = 222
        Me.Basegraph.Visible = False
        '
        'YLine
        '
        Me.YLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.YLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YLine.Location = New System.Drawing.Point(-534, 0)
        Me.YLine.Name = "YLine"
        Me.YLine.Size = New System.Drawing.Size(1, 22)
        Me.YLine.TabIndex = 204
        '
        'XLine
        '
        Me.XLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.XLine.Location = New System.Drawing.Point(1, -268)
        Me.XLine.Name = "XLine"
        Me.XLine.Size = New System.Drawing.Size(44, 1)
        Me.XLine.TabIndex = 203
        '
        'defPaperName
        '
        Me.defPaperName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.defPaperName.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.defPaperName.FormattingEnabled = True
        Me.defPaperName.Location = New System.Drawing.Point(140, 50)
        Me.defPaperName.Name = "defPaperName"
        Me.defPaperName.Size = New System.Drawing.Size(220, 27)
        Me.defPaperName.TabIndex = 1
        '
        'defPrinterName
        '
        Me.defPrinterName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.defPrinterName.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.defPrinterName.FormattingEnabled = True
        Me.defPrinterName.Location = New System.Drawing.Point(140, 13)
        Me.defPrinterName.Name = "defPrinterName"
        Me.defPrinterName.Size = New System.Drawing.Size(374, 27)
        Me.defPrinterName.TabIndex = 0
        '
        'fgSizeRt
        '
        Me.fgSizeRt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fgSizeRt.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fgSizeRt.FormattingEnabled = True
        Me.fgSizeRt.Location = New System.Drawing.Point(456, 51)
        Me.fgSizeRt.Name = "fgSizeRt"
        Me.fgSizeRt.Size = New System.Drawing.Size(60, 27)
        Me.fgSizeRt.TabIndex = 2
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdCancel.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdCancel.Image = My.Resources.Resources.cnl021
        Me.cmdCancel.Location = New System.Drawing.Point(431, 170)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(68, 30)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "關閉"
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(340, 126)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 22)
        Me.Label2.TabIndex = 226
        Me.Label2.Text = "邊界-上"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'alignTop
        '
        Me.alignTop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.alignTop.Cursor = System.Windows.Forms.Cursors.Default
        Me.alignTop.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.alignTop.Location = New System.Drawing.Point(415, 124)
        Me.alignTop.Name = "alignTop"
        Me.alignTop.Size = New System.Drawing.Size(39, 27)
        Me.alignTop.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(460, 126)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(18, 22)
        Me.Label5.TabIndex = 228
        Me.Label5.Text = "左"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'alignLeft
        '
        Me.alignLeft.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.alignLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.alignLeft.Font = New System.Drawing.Font("微軟正黑體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.alignLeft.Location = New System.Drawing.Point(477, 123)
        Me.alignLeft.Name = "alignLeft"
        Me.alignLeft.Size = New System.Drawing.Size(39, 27)
        Me.alignLeft.TabIndex = 8
        '
        'sysPrint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FloralWhite
        Me.ClientSize = New System.Drawing.Size(526, 222)
        Me.ControlBox = False
        Me.Controls.Add(Me.pageList)
        Me.Controls.Add(Me.alignLeft)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.alignTop)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdODS)
        Me.Controls.Add(Me.cmdXls)
        Me.Controls.Add(Me.cmdCsv)
        Me.Controls.Add(Me.Basegraph)
        Me.Controls.Add(Me.outPathLabel)
        Me.Controls.Add(Me.outPath)
        Me.Controls.Add(Me.defPaperName)
        Me.Controls.Add(Me.defPrinterName)
        Me.Controls.Add(Me.cmdJpg)
        Me.Controls.Add(Me.printCmd)
        Me.Controls.Add(Me.rvwPage)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.fgSizeRt)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdPrview)
        Me.Controls.Add(Me.cmdPrtSetup)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.Label15)
        Me.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Name = "sysPrint"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "報表輸出設定"
        CType(Me.rvwPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Basegraph.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Public WithEvents PrtSetup As System.Windows.Forms.PageSetupDialog
    Public WithEvents PrintDoc As System.Drawing.Printing.PrintDocument
    Public WithEvents PrtPreview As CustomPrintPreviewDialog
    Friend WithEvents cmdPrtSetup As Button
    Friend WithEvents cmdPrint As Button
    Friend WithEvents cmdPrview As Button
    Friend WithEvents cmdCancel As Button
    Public WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents fgSizeRt As ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents rvwPage As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents printCmd As Button
    Friend WithEvents cmdJpg As Button
    Friend WithEvents outPathLabel As Button
    Friend WithEvents Basegraph As System.Windows.Forms.Panel
    Friend WithEvents YLine As Label
    Friend WithEvents XLine As Label
    Friend WithEvents moveAdjuest As Button
    Private WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents cmdCsv As Button
    Friend WithEvents cmdXls As Button
    Friend WithEvents cmdODS As Button
    Public WithEvents defPrinterName As ComboBox
    Public WithEvents defPaperName As ComboBox
    Public WithEvents outPath As textBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents alignTop As textBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents alignLeft As textBox
    Public WithEvents pageList As textBox
End Class
