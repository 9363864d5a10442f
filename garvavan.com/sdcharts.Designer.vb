<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sdcharts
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
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend1 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim DataPoint1 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(8.0R, 6.0R)
        Dim DataPoint2 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(3.0R, 2.0R)
        Dim DataPoint3 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(5.0R, 6.0R)
        Dim Title1 As System.Windows.Forms.DataVisualization.Charting.Title = New System.Windows.Forms.DataVisualization.Charting.Title()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.charNum = New System.Windows.Forms.CheckBox()
        Me.cmdRsv = New Button()
        Me.cmdSave = New Button()
        Me.cmdXls = New Button()
        Me.descs = New garvavan.com.textBox()
        Me.HeadChg = New Button()
        Me.HeadSave = New Button()
        Me.HeadOrg = New Button()
        Me.headIns = New Button()
        Me.defTitle = New garvavan.com.textBox()
        Me.chart3D = New System.Windows.Forms.CheckBox()
        Me.Chart1 = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.Label1 = New Label()
        Me.colorStyle = New ComboBox()
        Me.cmdExit = New Button()
        Me.grphicLabel = New Label()
        Me.grpKind = New ComboBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabGraphic = New System.Windows.Forms.TabPage()
        Me.TabData = New System.Windows.Forms.TabPage()
        Me.Label3 = New Label()
        Me.dataGrid1 = New DataGridView()
        Me.資料 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabSet = New System.Windows.Forms.TabPage()
        Me.changMk = New Garvavan.com.checkBox()
        Me.Label18 = New Label()
        Me.Label2 = New Label()
        Me.ftype = New ComboBox()
        Me.mapHead = New DataGridView()
        Me.vseq = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.orgHead = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chgHead = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabGraphic.SuspendLayout()
        Me.TabData.SuspendLayout()
        CType(Me.dataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabSet.SuspendLayout()
        CType(Me.mapHead, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'charNum
        '
        Me.charNum.AutoSize = True
        Me.charNum.Font = New System.Drawing.Font("微軟正黑體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.charNum.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.charNum.Location = New System.Drawing.Point(497, 3)
        Me.charNum.Name = "charNum"
        Me.charNum.Size = New System.Drawing.Size(50, 20)
        Me.charNum.TabIndex = 148
        Me.charNum.Text = "數值"
        Me.ToolTip1.SetToolTip(Me.charNum, "顯示數值")
        Me.charNum.UseVisualStyleBackColor = True
        '
        'cmdRsv
        '
        Me.cmdRsv.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRsv.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRsv.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdRsv.ForeColor = System.Drawing.Color.Navy
        Me.cmdRsv.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdRsv.Location = New System.Drawing.Point(721, 2)
        Me.cmdRsv.Name = "cmdRsv"
        Me.cmdRsv.Size = New System.Drawing.Size(60, 24)
        Me.cmdRsv.TabIndex = 149
        Me.cmdRsv.Text = "轉置"
        Me.cmdRsv.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdRsv, "將行列資料互換")
        Me.cmdRsv.UseVisualStyleBackColor = False
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdSave.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdSave.ForeColor = System.Drawing.Color.Navy
        Me.cmdSave.Image = My.Resources.Resources.save
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdSave.Location = New System.Drawing.Point(841, 2)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(60, 24)
        Me.cmdSave.TabIndex = 145
        Me.cmdSave.Text = "儲存"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdSave, "儲存圖檔")
        Me.cmdSave.UseVisualStyleBackColor = False
        '
        'cmdXls
        '
        Me.cmdXls.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdXls.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdXls.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdXls.ForeColor = System.Drawing.Color.Navy
        Me.cmdXls.Image = My.Resources.Resources.xls01
        Me.cmdXls.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdXls.Location = New System.Drawing.Point(781, 2)
        Me.cmdXls.Name = "cmdXls"
        Me.cmdXls.Size = New System.Drawing.Size(60, 24)
        Me.cmdXls.TabIndex = 155
        Me.cmdXls.Text = "XLS"
        Me.cmdXls.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.cmdXls, "產生XLS檔")
        Me.cmdXls.UseVisualStyleBackColor = False
        '
        'descs
        '
        Me.descs.Cursor = System.Windows.Forms.Cursors.Default
        Me.descs.Font = New System.Drawing.Font("微軟正黑體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.descs.Location = New System.Drawing.Point(160, 46)
        Me.descs.Name = "descs"
        Me.descs.Size = New System.Drawing.Size(457, 23)
        Me.descs.TabIndex = 218
        Me.ToolTip1.SetToolTip(Me.descs, "輸入運費之查詢範圍。 可以 ' ,-來設定範圍，如 100-500, 5000-5999，表示範圍為100~500 或 5000~5999")
        '
        'HeadChg
        '
        Me.HeadChg.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HeadChg.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.HeadChg.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HeadChg.ForeColor = System.Drawing.Color.Navy
        Me.HeadChg.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.HeadChg.Location = New System.Drawing.Point(84, 6)
        Me.HeadChg.Name = "HeadChg"
        Me.HeadChg.Size = New System.Drawing.Size(70, 24)
        Me.HeadChg.TabIndex = 219
        Me.HeadChg.Text = "改變標題"
        Me.HeadChg.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.HeadChg, "改變標題")
        Me.HeadChg.UseVisualStyleBackColor = False
        '
        'HeadSave
        '
        Me.HeadSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HeadSave.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.HeadSave.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HeadSave.ForeColor = System.Drawing.Color.Navy
        Me.HeadSave.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.HeadSave.Location = New System.Drawing.Point(237, 6)
        Me.HeadSave.Name = "HeadSave"
        Me.HeadSave.Size = New System.Drawing.Size(83, 24)
        Me.HeadSave.TabIndex = 220
        Me.HeadSave.Text = "儲存標題組"
        Me.HeadSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.HeadSave, "儲存標題")
        Me.HeadSave.UseVisualStyleBackColor = False
        '
        'HeadOrg
        '
        Me.HeadOrg.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HeadOrg.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.HeadOrg.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HeadOrg.ForeColor = System.Drawing.Color.Navy
        Me.HeadOrg.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.HeadOrg.Location = New System.Drawing.Point(160, 6)
        Me.HeadOrg.Name = "HeadOrg"
        Me.HeadOrg.Size = New System.Drawing.Size(70, 24)
        Me.HeadOrg.TabIndex = 221
        Me.HeadOrg.Text = "恢復標題"
        Me.HeadOrg.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.HeadOrg, "改變標題")
        Me.HeadOrg.UseVisualStyleBackColor = False
        '
        'headIns
        '
        Me.headIns.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.headIns.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.headIns.Cursor = System.Windows.Forms.Cursors.Hand
        Me.headIns.ForeColor = System.Drawing.Color.Navy
        Me.headIns.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.headIns.Location = New System.Drawing.Point(10, 6)
        Me.headIns.Name = "headIns"
        Me.headIns.Size = New System.Drawing.Size(70, 24)
        Me.headIns.TabIndex = 222
        Me.headIns.Text = "增加標題"
        Me.headIns.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.headIns, "將圖表標題放入本設定中， 以利修改相關標題")
        Me.headIns.UseVisualStyleBackColor = False
        '
        'defTitle
        '
        Me.defTitle.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.defTitle.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.defTitle.Location = New System.Drawing.Point(58, 7)
        Me.defTitle.Name = "defTitle"
        Me.defTitle.Size = New System.Drawing.Size(590, 25)
        Me.defTitle.TabIndex = 222
        '
        'chart3D
        '
        Me.chart3D.AutoSize = True
        Me.chart3D.Font = New System.Drawing.Font("微軟正黑體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.chart3D.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chart3D.Location = New System.Drawing.Point(431, 3)
        Me.chart3D.Name = "chart3D"
        Me.chart3D.Size = New System.Drawing.Size(62, 20)
        Me.chart3D.TabIndex = 144
        Me.chart3D.Text = "立體圖"
        Me.chart3D.UseVisualStyleBackColor = True
        '
        'Chart1
        '
        Me.Chart1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        ChartArea1.AxisX.LineColor = System.Drawing.Color.Navy
        ChartArea1.AxisX.MajorGrid.LineWidth = 0
        ChartArea1.AxisX.TitleFont = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ChartArea1.AxisX2.MajorGrid.LineWidth = 0
        ChartArea1.AxisX2.TitleFont = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ChartArea1.AxisY.LineColor = System.Drawing.Color.Navy
        ChartArea1.AxisY.MajorGrid.LineWidth = 0
        ChartArea1.AxisY.TitleFont = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ChartArea1.AxisY2.MajorGrid.LineWidth = 0
        ChartArea1.AxisY2.TitleFont = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ChartArea1.BorderColor = System.Drawing.Color.Navy
        ChartArea1.Name = "ChartArea1"
        Me.Chart1.ChartAreas.Add(ChartArea1)
        Legend1.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Legend1.IsTextAutoFit = False
        Legend1.Name = "Legend2"
        Me.Chart1.Legends.Add(Legend1)
        Me.Chart1.Location = New System.Drawing.Point(0, 0)
        Me.Chart1.Name = "Chart1"
        Me.Chart1.Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Bright
        Me.Chart1.PaletteCustomColors = New System.Drawing.Color() {System.Drawing.Color.Red, System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.Yellow, System.Drawing.Color.Lime, System.Drawing.Color.Aqua, System.Drawing.Color.Blue, System.Drawing.Color.Fuchsia, System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.Maroon, System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.Olive, System.Drawing.Color.Green, System.Drawing.Color.Teal, System.Drawing.Color.Navy, System.Drawing.Color.Purple, System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))}
        Series1.BackGradientStyle = System.Windows.Forms.DataVisualization.Charting.GradientStyle.DiagonalRight
        Series1.BorderDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.NotSet
        Series1.ChartArea = "ChartArea1"
        Series1.CustomProperties = "DrawingStyle=Cylinder, PieLabelStyle=Outside, PieLineColor=Blue"
        Series1.Font = New System.Drawing.Font("新細明體", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Series1.IsValueShownAsLabel = True
        Series1.IsVisibleInLegend = False
        Series1.IsXValueIndexed = True
        Series1.Legend = "Legend2"
        Series1.Name = "Series1"
        Series1.Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Bright
        DataPoint1.Color = System.Drawing.Color.Blue
        DataPoint2.Color = System.Drawing.Color.Red
        DataPoint3.Color = System.Drawing.Color.Yellow
        Series1.Points.Add(DataPoint1)
        Series1.Points.Add(DataPoint2)
        Series1.Points.Add(DataPoint3)
        Series1.ShadowOffset = 5
        Series1.SmartLabelStyle.AllowOutsidePlotArea = System.Windows.Forms.DataVisualization.Charting.LabelOutsidePlotAreaStyle.Yes
        Me.Chart1.Series.Add(Series1)
        Me.Chart1.Size = New System.Drawing.Size(951, 519)
        Me.Chart1.TabIndex = 150
        Me.Chart1.Text = "Chart1"
        Title1.Alignment = System.Drawing.ContentAlignment.TopCenter
        Title1.Font = New System.Drawing.Font("微軟正黑體", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Title1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Title1.Name = "Title1"
        Title1.Text = "title"
        Me.Chart1.Titles.Add(Title1)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(230, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label1.Size = New System.Drawing.Size(34, 20)
        Me.Label1.TabIndex = 152
        Me.Label1.Text = "色系"
        '
        'colorStyle
        '
        Me.colorStyle.FormattingEnabled = True
        Me.colorStyle.Items.AddRange(New Object() {"0-系統預設  ", "1-鮮豔色彩 ", "2-灰階色彩", "3-Excel 樣式色彩 ", "4-淡色 ", "5-很鮮艷色彩", "6-大地色調，如綠色和褐色 ", "7-半透明色彩 ", "8-藍色和紫色 ", "9-褐色調 ", "10-紅色、橙色和黃色 ", "11-綠色和藍色之間的色彩 ", "12-亮淡色 "})
        Me.colorStyle.Location = New System.Drawing.Point(270, 3)
        Me.colorStyle.Name = "colorStyle"
        Me.colorStyle.Size = New System.Drawing.Size(147, 20)
        Me.colorStyle.TabIndex = 151
        Me.colorStyle.Text = "0-系統預設  "
        '
        'cmdExit
        '
        Me.cmdExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdExit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdExit.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdExit.Location = New System.Drawing.Point(902, 2)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(60, 24)
        Me.cmdExit.TabIndex = 146
        Me.cmdExit.Text = "關閉"
        Me.cmdExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'grphicLabel
        '
        Me.grphicLabel.Location = New System.Drawing.Point(8, 7)
        Me.grphicLabel.Name = "grphicLabel"
        Me.grphicLabel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.grphicLabel.Size = New System.Drawing.Size(34, 20)
        Me.grphicLabel.TabIndex = 140
        Me.grphicLabel.Text = "圖型"
        '
        'grpKind
        '
        Me.grpKind.FormattingEnabled = True
        Me.grpKind.Location = New System.Drawing.Point(47, 3)
        Me.grpKind.Name = "grpKind"
        Me.grpKind.Size = New System.Drawing.Size(179, 20)
        Me.grpKind.TabIndex = 138
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabGraphic)
        Me.TabControl1.Controls.Add(Me.TabData)
        Me.TabControl1.Controls.Add(Me.TabSet)
        Me.TabControl1.Font = New System.Drawing.Font("微軟正黑體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.TabControl1.ItemSize = New System.Drawing.Size(48, 23)
        Me.TabControl1.Location = New System.Drawing.Point(0, 32)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(962, 553)
        Me.TabControl1.TabIndex = 156
        '
        'TabGraphic
        '
        Me.TabGraphic.Controls.Add(Me.Chart1)
        Me.TabGraphic.ForeColor = System.Drawing.Color.Blue
        Me.TabGraphic.Location = New System.Drawing.Point(4, 27)
        Me.TabGraphic.Name = "TabGraphic"
        Me.TabGraphic.Padding = New System.Windows.Forms.Padding(3)
        Me.TabGraphic.Size = New System.Drawing.Size(954, 522)
        Me.TabGraphic.TabIndex = 0
        Me.TabGraphic.Text = "圖形"
        Me.TabGraphic.UseVisualStyleBackColor = True
        '
        'TabData
        '
        Me.TabData.BackColor = System.Drawing.Color.LavenderBlush
        Me.TabData.Controls.Add(Me.defTitle)
        Me.TabData.Controls.Add(Me.Label3)
        Me.TabData.Controls.Add(Me.dataGrid1)
        Me.TabData.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TabData.Location = New System.Drawing.Point(4, 27)
        Me.TabData.Name = "TabData"
        Me.TabData.Padding = New System.Windows.Forms.Padding(3)
        Me.TabData.Size = New System.Drawing.Size(954, 522)
        Me.TabData.TabIndex = 1
        Me.TabData.Text = "資料表"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(10, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 20)
        Me.Label3.TabIndex = 221
        Me.Label3.Text = "表頭"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label3.UseWaitCursor = True
        '
        'dataGrid1
        '
        Me.dataGrid1.AllowUserToAddRows = False
        Me.dataGrid1.AllowUserToDeleteRows = False
        Me.dataGrid1.AllowUserToOrderColumns = True
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.dataGrid1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dataGrid1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dataGrid1.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.dataGrid1.ColumnHeadersHeight = 25
        Me.dataGrid1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.資料})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("微軟正黑體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dataGrid1.DefaultCellStyle = DataGridViewCellStyle2
        Me.dataGrid1.Location = New System.Drawing.Point(3, 43)
        Me.dataGrid1.Name = "dataGrid1"
        Me.dataGrid1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders
        Me.dataGrid1.RowTemplate.Height = 24
        Me.dataGrid1.Size = New System.Drawing.Size(945, 473)
        Me.dataGrid1.TabIndex = 154
        '
        '資料
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.WhiteSmoke
        Me.資料.DefaultCellStyle = DataGridViewCellStyle3
        Me.資料.FillWeight = 10.0!
        Me.資料.HeaderText = "資料"
        Me.資料.Name = "資料"
        '
        'TabSet
        '
        Me.TabSet.BackColor = System.Drawing.Color.FloralWhite
        Me.TabSet.Controls.Add(Me.changMk)
        Me.TabSet.Controls.Add(Me.headIns)
        Me.TabSet.Controls.Add(Me.HeadOrg)
        Me.TabSet.Controls.Add(Me.HeadSave)
        Me.TabSet.Controls.Add(Me.HeadChg)
        Me.TabSet.Controls.Add(Me.descs)
        Me.TabSet.Controls.Add(Me.Label18)
        Me.TabSet.Controls.Add(Me.Label2)
        Me.TabSet.Controls.Add(Me.ftype)
        Me.TabSet.Controls.Add(Me.mapHead)
        Me.TabSet.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TabSet.Location = New System.Drawing.Point(4, 27)
        Me.TabSet.Name = "TabSet"
        Me.TabSet.Size = New System.Drawing.Size(954, 522)
        Me.TabSet.TabIndex = 2
        Me.TabSet.Text = "圖表設定"
        '
        'changMk
        '
        Me.changMk.AutoSize = True
        Me.changMk.Location = New System.Drawing.Point(445, 10)
        Me.changMk.Name = "changMk"
        Me.changMk.Size = New System.Drawing.Size(98, 20)
        Me.changMk.TabIndex = 223
        Me.changMk.Text = "預設改變標題"
        Me.changMk.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("微軟正黑體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label18.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label18.Location = New System.Drawing.Point(117, 49)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(37, 20)
        Me.Label18.TabIndex = 217
        Me.Label18.Text = "說明"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("微軟正黑體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(13, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 20)
        Me.Label2.TabIndex = 216
        Me.Label2.Text = "組別"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ftype
        '
        Me.ftype.Cursor = System.Windows.Forms.Cursors.Default
        Me.ftype.Font = New System.Drawing.Font("微軟正黑體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.ftype.FormattingEnabled = True
        Me.ftype.Items.AddRange(New Object() {"", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.ftype.Location = New System.Drawing.Point(58, 46)
        Me.ftype.Name = "ftype"
        Me.ftype.Size = New System.Drawing.Size(53, 24)
        Me.ftype.TabIndex = 215
        '
        'mapHead
        '
        Me.mapHead.AllowUserToAddRows = False
        Me.mapHead.AllowUserToDeleteRows = False
        Me.mapHead.AllowUserToOrderColumns = True
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.mapHead.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle4
        Me.mapHead.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.mapHead.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.mapHead.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.mapHead.ColumnHeadersHeight = 25
        Me.mapHead.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.vseq, Me.orgHead, Me.chgHead})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("微軟正黑體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.mapHead.DefaultCellStyle = DataGridViewCellStyle5
        Me.mapHead.Location = New System.Drawing.Point(10, 76)
        Me.mapHead.Name = "mapHead"
        Me.mapHead.RowHeadersWidth = 25
        Me.mapHead.RowTemplate.Height = 24
        Me.mapHead.Size = New System.Drawing.Size(607, 423)
        Me.mapHead.TabIndex = 214
        '
        'vseq
        '
        Me.vseq.HeaderText = "順序"
        Me.vseq.Name = "vseq"
        Me.vseq.Width = 60
        '
        'orgHead
        '
        Me.orgHead.HeaderText = "原始標題"
        Me.orgHead.Name = "orgHead"
        Me.orgHead.Width = 250
        '
        'chgHead
        '
        Me.chgHead.HeaderText = "改變標題"
        Me.chgHead.Name = "chgHead"
        Me.chgHead.Width = 250
        '
        'sdcharts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Azure
        Me.ClientSize = New System.Drawing.Size(964, 584)
        Me.Controls.Add(Me.colorStyle)
        Me.Controls.Add(Me.cmdXls)
        Me.Controls.Add(Me.grpKind)
        Me.Controls.Add(Me.cmdRsv)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.grphicLabel)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.chart3D)
        Me.Controls.Add(Me.charNum)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "sdcharts"
        Me.ShowInTaskbar = False
        Me.Text = "統計圖表查詢[sdChart]"
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabGraphic.ResumeLayout(False)
        Me.TabData.ResumeLayout(False)
        Me.TabData.PerformLayout()
        CType(Me.dataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabSet.ResumeLayout(False)
        Me.TabSet.PerformLayout()
        CType(Me.mapHead, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents grphicLabel As Label
    Public WithEvents chart3D As System.Windows.Forms.CheckBox
    Public WithEvents cmdSave As Button
    Public WithEvents cmdExit As Button
    Public WithEvents charNum As System.Windows.Forms.CheckBox
    Public WithEvents cmdRsv As Button
    Public WithEvents Chart1 As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents Label1 As Label
    Friend WithEvents colorStyle As ComboBox
    Friend WithEvents dataGrid1 As DataGridView
    Friend WithEvents 資料 As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents cmdXls As Button
    Public WithEvents grpKind As ComboBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabGraphic As System.Windows.Forms.TabPage
    Friend WithEvents TabData As System.Windows.Forms.TabPage
    Friend WithEvents TabSet As System.Windows.Forms.TabPage
    Friend WithEvents descs As textBox
    Friend WithEvents Label18 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents ftype As ComboBox
    Friend WithEvents mapHead As DataGridView
    Friend WithEvents defTitle As textBox
    Friend WithEvents Label3 As Label
    Public WithEvents headIns As Button
    Public WithEvents HeadOrg As Button
    Public WithEvents HeadSave As Button
    Public WithEvents HeadChg As Button
    Friend WithEvents changMk As checkBox
    Friend WithEvents vseq As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents orgHead As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chgHead As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents FolderBrowserDialog1 As FolderBrowserDialog
End Class
