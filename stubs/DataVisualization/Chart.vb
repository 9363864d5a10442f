' Stand-in for the chart control of .NET Framework (System.Windows.Forms.DataVisualization.Charting),
' written for this project because Mono's copy throws NotImplementedException; it is not Microsoft's
' library. It keeps the members that the library's chart dialog (sdcharts) uses and draws with
' System.Drawing: column, bar, line, area, point and pie charts, title, legend, value labels, a 3D
' depth and the named palettes. SaveImage writes the same picture to a file.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Namespace System.Windows.Forms.DataVisualization.Charting
    Public Enum SeriesChartType
        Point
        FastPoint
        Bubble
        Line
        Spline
        StepLine
        FastLine
        Bar
        StackedBar
        StackedBar100
        Column
        StackedColumn
        StackedColumn100
        Area
        SplineArea
        StackedArea
        StackedArea100
        Pie
        Doughnut
    End Enum
    Public Enum ChartColorPalette
        None
        Bright
        Grayscale
        Excel
        Light
        Pastel
        EarthTones
        SemiTransparent
        Berry
        Chocolate
        Fire
        SeaGreen
        BrightPastel
    End Enum
    Public Enum GradientStyle
        None
        LeftRight
        TopBottom
        Center
        DiagonalLeft
        DiagonalRight
        HorizontalCenter
        VerticalCenter
    End Enum
    Public Enum MarkerStyle
        None
        Square
        Circle
        Diamond
        Triangle
        Cross
        Star4
        Star5
        Star6
        Star10
    End Enum
    Public Enum ChartDashStyle
        NotSet
        Dash
        DashDot
        DashDotDot
        Dot
        Solid
    End Enum
    Public Enum LabelOutsidePlotAreaStyle
        [Partial]
        Yes
        No
    End Enum
    Public Enum ChartImageFormat
        Jpeg
        Png
        Bmp
        Tiff
        Gif
        Emf
        EmfDual
        EmfPlus
    End Enum

    ''' <summary> Something drawn by a chart; a change of a drawn property repaints the chart. </summary>
    Public MustInherit Class ChartItem
        Friend Owner As Chart
        Public Property Name As String = ""
        Protected Sub Touch()
            If Owner IsNot Nothing Then Owner.Invalidate()
        End Sub
    End Class

    ''' <summary>
    ''' Unlike the library's named collections, this one has only an integer indexer, with no lookup
    ''' by Name. It also accepts two items with the same Name, which the library refuses with an
    ''' exception.
    ''' </summary>
    Public Class ChartCollection(Of T As ChartItem)
        Inherits Collection(Of T)
        Friend Owner As Chart
        Protected Overridable Function getOwner() As Chart
            Return Owner
        End Function
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            Dim lOwner As Chart = getOwner()
            item.Owner = lOwner
            ' A series added to a chart brings its points along.
            If TypeOf item Is Series Then
                For Each lPoint In CType(CObj(item), Series).Points : lPoint.Owner = lOwner : Next
            End If
            MyBase.InsertItem(index, item)
            If lOwner IsNot Nothing Then lOwner.Invalidate()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            If getOwner() IsNot Nothing Then getOwner().Invalidate()
        End Sub
    End Class

    Public Class TitleCollection
        Inherits ChartCollection(Of Title)
        ''' <summary>
        ''' In this stub only TitleCollection has Add(String); the library also offers it for
        ''' Series, ChartAreas and Legends.
        ''' </summary>
        Public Overloads Function Add(lText As String) As Title
            Dim lTitle As New Title With {.Text = lText}
            Add(lTitle)
            Return lTitle
        End Function
    End Class

    ''' <summary>
    ''' Grid and Axis only hold values. The drawing code never reads them and draws its own grey
    ''' grid lines and navy frame, whereas the library draws axes and grids in these colours, widths
    ''' and fonts.
    ''' </summary>
    Public Class Grid
        Public Property LineWidth As Integer = 1
        Public Property LineColor As Color = Color.Gray
    End Class
    Public Class Axis
        Public Property LineColor As Color = Color.Black
        Public Property TitleFont As Font
        Public Property MajorGrid As New Grid
    End Class
    Public Class ChartArea3DStyle
        Friend Area As ChartArea
        Private gEnable As Boolean
        Public Property Enable3D As Boolean
            Get
                Return gEnable
            End Get
            Set(value As Boolean)
                gEnable = value
                If Area IsNot Nothing AndAlso Area.Owner IsNot Nothing Then Area.Owner.Invalidate()
            End Set
        End Property
    End Class
    Public Class ChartArea
        Inherits ChartItem
        Public Property AxisX As New Axis
        Public Property AxisX2 As New Axis
        Public Property AxisY As New Axis
        Public Property AxisY2 As New Axis
        Public Property BorderColor As Color = Color.Empty
        Public ReadOnly Property Area3DStyle As New ChartArea3DStyle With {.Area = Me}
    End Class

    Public Class Legend
        Inherits ChartItem
        Private gEnabled As Boolean = True
        ''' <summary>
        ''' Font and IsTextAutoFit are not read; legend entries use the chart's Font, unlike the
        ''' library.
        ''' </summary>
        Public Property Font As Font
        Public Property IsTextAutoFit As Boolean = True
        Public Property Enabled As Boolean
            Get
                Return gEnabled
            End Get
            Set(value As Boolean)
                gEnabled = value : Touch()
            End Set
        End Property
    End Class

    Public Class Title
        Inherits ChartItem
        Private gText As String = "", gVisible As Boolean = True
        ''' <summary>
        ''' Alignment is stored but ignored: every title is drawn centred at the top, whereas the
        ''' library honours it.
        ''' </summary>
        Public Property Alignment As ContentAlignment = ContentAlignment.TopCenter
        Public Property Font As Font
        Public Property ForeColor As Color = Color.Black
        Public Property Text As String
            Get
                Return gText
            End Get
            Set(value As String)
                gText = value : Touch()
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return gVisible
            End Get
            Set(value As Boolean)
                gVisible = value : Touch()
            End Set
        End Property
    End Class

    Public Class SmartLabelStyle
        Public Property AllowOutsidePlotArea As LabelOutsidePlotAreaStyle = LabelOutsidePlotAreaStyle.Partial
    End Class

    Public Class DataPoint
        Inherits ChartItem
        Private gColor As Color = Color.Empty, gLabel As Boolean, gGradient As GradientStyle
        Public Property XValue As Double
        Public Property AxisLabel As String = ""
        Public Property YValues As Double() = {0}
        ''' <summary>
        ''' ToolTip is kept but never shown; the library shows it when the mouse rests on the point.
        ''' </summary>
        Public Property ToolTip As String = ""
        Public Sub New()
        End Sub
        Public Sub New(lX As Double, lY As Double)
            XValue = lX : YValues = {lY}
        End Sub
        Public Property Color As Color
            Get
                Return gColor
            End Get
            Set(value As Color)
                gColor = value : Touch()
            End Set
        End Property
        Public Property IsValueShownAsLabel As Boolean
            Get
                Return gLabel
            End Get
            Set(value As Boolean)
                gLabel = value : Touch()
            End Set
        End Property
        Public Property BackGradientStyle As GradientStyle
            Get
                Return gGradient
            End Get
            Set(value As GradientStyle)
                gGradient = value : Touch()
            End Set
        End Property
    End Class

    Public Class DataPointCollection
        Inherits ChartCollection(Of DataPoint)
        Friend Series As Series
        Protected Overrides Function getOwner() As Chart
            Return If(Series Is Nothing, Nothing, Series.Owner)
        End Function
        ''' <summary> A text X value becomes the point's axis label; its X value is the position. </summary>
        Public Function AddXY(lX As Object, ParamArray lY() As Object) As Integer
            Dim lPoint As New DataPoint With {.YValues = lY.Select(Function(v) CDbl(If(IsNumeric(v), v, 0))).ToArray}
            If IsNumeric(lX) Then lPoint.XValue = CDbl(lX) Else lPoint.XValue = Count + 1 : lPoint.AxisLabel = CStr(If(lX, ""))
            lPoint.IsValueShownAsLabel = Series IsNot Nothing AndAlso Series.IsValueShownAsLabel
            Add(lPoint)
            Return Count - 1
        End Function
    End Class

    ''' <summary>
    ''' LegendToolTip, BorderDashStyle, CustomProperties, ChartArea, Legend, Font, IsXValueIndexed,
    ''' Palette, ShadowOffset, MarkerStyle and SmartLabelStyle are stored but never read when
    ''' drawing, so in this stub setting them changes nothing, unlike the library.
    ''' </summary>
    Public Class Series
        Inherits ChartItem
        Private gLabel As Boolean
        Public Property ChartType As SeriesChartType = SeriesChartType.Column
        Public Property LegendText As String = ""
        Public Property LegendToolTip As String = ""
        Public Property BackGradientStyle As GradientStyle
        Public Property BorderDashStyle As ChartDashStyle
        Public Property CustomProperties As String = ""
        Public Property ChartArea As String = ""
        Public Property Legend As String = ""
        Public Property Font As Font
        Public Property IsVisibleInLegend As Boolean = True
        Public Property IsXValueIndexed As Boolean
        Public Property Palette As ChartColorPalette
        Public Property BorderWidth As Integer = 1
        Public Property MarkerSize As Integer = 5
        Public Property MarkerStyle As MarkerStyle
        Public Property ShadowOffset As Integer
        Public Property Color As Color = Color.Empty
        Public ReadOnly Property SmartLabelStyle As New SmartLabelStyle
        Public ReadOnly Property Points As New DataPointCollection With {.Series = Me}
        ''' <summary> Also sets the flag of the points already added. </summary>
        Public Property IsValueShownAsLabel As Boolean
            Get
                Return gLabel
            End Get
            Set(value As Boolean)
                gLabel = value
                For Each lPoint In Points : lPoint.IsValueShownAsLabel = value : Next
                Touch()
            End Set
        End Property
    End Class

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize
        Private gPalette As ChartColorPalette = ChartColorPalette.BrightPastel
        Public ReadOnly Property ChartAreas As New ChartCollection(Of ChartArea) With {.Owner = Me}
        Public ReadOnly Property Legends As New ChartCollection(Of Legend) With {.Owner = Me}
        Public ReadOnly Property Series As New ChartCollection(Of Series) With {.Owner = Me}
        Public ReadOnly Property Titles As New TitleCollection With {.Owner = Me}
        Public Property PaletteCustomColors As Color() = {}

        Public Sub New()
            DoubleBuffered = True
            BackColor = Color.White
            SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub
        Public Property Palette As ChartColorPalette
            Get
                Return gPalette
            End Get
            Set(value As ChartColorPalette)
                gPalette = value : Invalidate()
            End Set
        End Property
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Render(e.Graphics, ClientRectangle)
        End Sub

        ''' <summary> Writes the chart as drawn on screen; a "\" in the path is this system's folder separator. </summary>
        Public Sub SaveImage(lFile As String, lFormat As ChartImageFormat)
            Using lImg As New Bitmap(Math.Max(Width, 100), Math.Max(Height, 100))
                Using lGrp As Graphics = Graphics.FromImage(lImg)
                    lGrp.Clear(BackColor)
                    Render(lGrp, New Rectangle(0, 0, lImg.Width, lImg.Height))
                End Using
                ' Emf, EmfDual and EmfPlus fall back to PNG here, while the library writes a
                ' metafile for them.
                Dim lImgFormat As ImageFormat = ImageFormat.Png
                Select Case lFormat
                    Case ChartImageFormat.Jpeg : lImgFormat = ImageFormat.Jpeg
                    Case ChartImageFormat.Bmp : lImgFormat = ImageFormat.Bmp
                    Case ChartImageFormat.Gif : lImgFormat = ImageFormat.Gif
                    Case ChartImageFormat.Tiff : lImgFormat = ImageFormat.Tiff
                End Select
                lImg.Save(lFile.Replace("\"c, IO.Path.DirectorySeparatorChar), lImgFormat)
            End Using
        End Sub

        ''' <summary> Colours of the palettes, in the order the series (or pie slices) take them. </summary>
        Public Function GetPaletteColors() As Color()
            Select Case gPalette
                Case ChartColorPalette.None : Return If(PaletteCustomColors.Length > 0, PaletteCustomColors, {Color.SteelBlue})
                Case ChartColorPalette.Bright : Return {Color.Green, Color.Blue, Color.Purple, Color.Lime, Color.Fuchsia, Color.Teal, Color.Yellow, Color.Gray, Color.Aqua, Color.Navy, Color.Maroon, Color.Red, Color.Olive, Color.Silver, Color.Tomato, Color.Moccasin}
                Case ChartColorPalette.Grayscale : Return Enumerable.Range(0, 10).Select(Function(i) Color.FromArgb(40 + i * 20, 40 + i * 20, 40 + i * 20)).ToArray
                Case ChartColorPalette.Excel : Return {Color.FromArgb(153, 153, 255), Color.FromArgb(153, 51, 102), Color.FromArgb(255, 255, 204), Color.FromArgb(204, 255, 255), Color.FromArgb(102, 0, 102), Color.FromArgb(255, 128, 128), Color.FromArgb(0, 102, 204), Color.FromArgb(204, 204, 255)}
                Case ChartColorPalette.Light : Return {Color.Lavender, Color.LavenderBlush, Color.PeachPuff, Color.LemonChiffon, Color.MistyRose, Color.Honeydew, Color.AliceBlue, Color.WhiteSmoke, Color.AntiqueWhite, Color.LightCyan}
                Case ChartColorPalette.Pastel : Return {Color.SkyBlue, Color.LimeGreen, Color.MediumOrchid, Color.LightCoral, Color.SteelBlue, Color.YellowGreen, Color.Turquoise, Color.HotPink, Color.Khaki, Color.Tan}
                Case ChartColorPalette.EarthTones : Return {Color.FromArgb(255, 128, 0), Color.DarkGoldenrod, Color.FromArgb(192, 64, 0), Color.OliveDrab, Color.Peru, Color.FromArgb(192, 192, 0), Color.ForestGreen, Color.Chocolate, Color.Olive, Color.LightSeaGreen}
                Case ChartColorPalette.SemiTransparent : Return {Color.FromArgb(150, 255, 0, 0), Color.FromArgb(150, 0, 255, 0), Color.FromArgb(150, 0, 0, 255), Color.FromArgb(150, 255, 255, 0), Color.FromArgb(150, 0, 255, 255), Color.FromArgb(150, 255, 0, 255)}
                Case ChartColorPalette.Berry : Return {Color.BlueViolet, Color.MediumOrchid, Color.RoyalBlue, Color.MediumVioletRed, Color.Blue, Color.BlueViolet, Color.Orchid, Color.MediumSlateBlue, Color.FromArgb(192, 0, 192), Color.MediumBlue}
                Case ChartColorPalette.Chocolate : Return {Color.Sienna, Color.Chocolate, Color.DarkRed, Color.Peru, Color.Brown, Color.SandyBrown, Color.SaddleBrown, Color.FromArgb(192, 64, 0), Color.Firebrick, Color.FromArgb(182, 92, 58)}
                Case ChartColorPalette.Fire : Return {Color.Gold, Color.Red, Color.DeepPink, Color.Crimson, Color.DarkOrange, Color.Magenta, Color.Yellow, Color.OrangeRed, Color.MediumVioletRed, Color.FromArgb(221, 226, 33)}
                Case ChartColorPalette.SeaGreen : Return {Color.SeaGreen, Color.MediumAquamarine, Color.SteelBlue, Color.DarkCyan, Color.CadetBlue, Color.MediumSeaGreen, Color.MediumTurquoise, Color.LightSteelBlue, Color.DarkSeaGreen, Color.SkyBlue}
                Case Else : Return {Color.FromArgb(65, 140, 240), Color.FromArgb(252, 180, 65), Color.FromArgb(224, 64, 10), Color.FromArgb(5, 100, 146), Color.FromArgb(191, 191, 191), Color.FromArgb(26, 59, 105), Color.FromArgb(255, 227, 130), Color.FromArgb(18, 156, 221), Color.FromArgb(202, 107, 75), Color.FromArgb(0, 92, 219)}
            End Select
        End Function

        ''' <summary> Draws title, plot and legend into lBounds. </summary>
        Public Sub Render(lGrp As Graphics, lBounds As Rectangle)
            Dim lColors As Color() = GetPaletteColors()
            Dim lFont As Font = If(Font, SystemFonts.DefaultFont)
            Dim lArea As Rectangle = Rectangle.Inflate(lBounds, -10, -10)
            lGrp.SmoothingMode = SmoothingMode.AntiAlias
            For Each lTitle In Titles
                If lTitle.Visible AndAlso Len(lTitle.Text) > 0 Then
                    Dim lTitleFont As Font = If(lTitle.Font, New Font(lFont.FontFamily, 14, FontStyle.Bold))
                    Dim lSize As SizeF = lGrp.MeasureString(lTitle.Text, lTitleFont)
                    Using lBrush As New SolidBrush(lTitle.ForeColor)
                        lGrp.DrawString(lTitle.Text, lTitleFont, lBrush, lArea.Left + (lArea.Width - lSize.Width) / 2, lArea.Top)
                    End Using
                    lArea = New Rectangle(lArea.Left, lArea.Top + CInt(lSize.Height) + 6, lArea.Width, lArea.Height - CInt(lSize.Height) - 6)
                End If
            Next
            If Series.Count = 0 Then Return
            ' Only the first series' type decides pie mode, and only the first legend and first
            ' chart area are read. The library instead draws each series in the chart area it
            ' names.
            Dim lPie As Boolean = (Series(0).ChartType = SeriesChartType.Pie OrElse Series(0).ChartType = SeriesChartType.Doughnut)
            ' 圖例: 各數列 (圓形圖為各點)
            Dim lLegend As New List(Of KeyValuePair(Of String, Color))
            If Legends.Count > 0 AndAlso Legends(0).Enabled Then
                If lPie Then
                    For i = 0 To Series(0).Points.Count - 1
                        lLegend.Add(New KeyValuePair(Of String, Color)(Series(0).Points(i).AxisLabel, pointColor(Series(0), i, i, lColors)))
                    Next
                Else
                    For i = 0 To Series.Count - 1
                        If Series(i).IsVisibleInLegend Then lLegend.Add(New KeyValuePair(Of String, Color)(If(Len(Series(i).LegendText) > 0, Series(i).LegendText, Series(i).Name), seriesColor(i, lColors)))
                    Next
                End If
            End If
            If lLegend.Count > 0 Then
                Dim lWidth As Integer = CInt(lLegend.Max(Function(l) lGrp.MeasureString(l.Key, lFont).Width)) + 24
                Dim lTop As Integer = lArea.Top + 4
                For Each lItem In lLegend
                    Using lBrush As New SolidBrush(lItem.Value)
                        lGrp.FillRectangle(lBrush, lArea.Right - lWidth, lTop + 2, 12, 10)
                    End Using
                    lGrp.DrawString(lItem.Key, lFont, Brushes.Black, lArea.Right - lWidth + 16, lTop)
                    lTop += lFont.Height + 4
                Next
                lArea.Width -= lWidth + 8
            End If
            Dim l3D As Boolean = ChartAreas.Count > 0 AndAlso ChartAreas(0).Area3DStyle.Enable3D
            If lPie Then
                drawPie(lGrp, lArea, Series(0), lColors, l3D, lFont)
            Else
                drawPlot(lGrp, lArea, lColors, l3D, lFont)
            End If
        End Sub

        Private Function seriesColor(lIdx As Integer, lColors As Color()) As Color
            If Not Series(lIdx).Color.IsEmpty Then Return Series(lIdx).Color
            Return lColors(lIdx Mod lColors.Length)
        End Function
        Private Function pointColor(lSeries As Series, lPoint As Integer, lIdx As Integer, lColors As Color()) As Color
            If Not lSeries.Points(lPoint).Color.IsEmpty Then Return lSeries.Points(lPoint).Color
            Return lColors(lIdx Mod lColors.Length)
        End Function

        Private Sub drawLabel(lGrp As Graphics, lText As String, lFont As Font, lX As Single, lY As Single)
            Dim lSize As SizeF = lGrp.MeasureString(lText, lFont)
            lGrp.DrawString(lText, lFont, Brushes.Black, lX - lSize.Width / 2, lY - lSize.Height)
        End Sub

        Private Sub drawPie(lGrp As Graphics, lArea As Rectangle, lSeries As Series, lColors As Color(), l3D As Boolean, lFont As Font)
            Dim lTotal As Double = lSeries.Points.Sum(Function(p) Math.Max(p.YValues(0), 0))
            Dim lSide As Integer = Math.Max(Math.Min(lArea.Width, lArea.Height) - 40, 20)
            Dim lRect As New Rectangle(lArea.Left + (lArea.Width - lSide) \ 2, lArea.Top + (lArea.Height - lSide) \ 2, lSide, If(l3D, lSide * 2 \ 3, lSide))
            If lTotal <= 0 Then Return
            Dim lStart As Single = -90
            ' 3D: the sides of every slice first, then the tops over them
            If l3D Then
                For i = 0 To lSeries.Points.Count - 1
                    Dim lSweep As Single = CSng(Math.Max(lSeries.Points(i).YValues(0), 0) / lTotal * 360)
                    Using lDark As New SolidBrush(ControlPaint.Dark(pointColor(lSeries, i, i, lColors)))
                        For d = 12 To 1 Step -1
                            lGrp.FillPie(lDark, New Rectangle(lRect.X, lRect.Y + d, lRect.Width, lRect.Height), lStart, lSweep)
                        Next
                    End Using
                    lStart += lSweep
                Next
                lStart = -90
            End If
            For i = 0 To lSeries.Points.Count - 1
                Dim lSweep As Single = CSng(Math.Max(lSeries.Points(i).YValues(0), 0) / lTotal * 360)
                Dim lColor As Color = pointColor(lSeries, i, i, lColors)
                Using lBrush As New SolidBrush(lColor)
                    lGrp.FillPie(lBrush, lRect, lStart, lSweep)
                End Using
                lGrp.DrawPie(Pens.White, lRect, lStart, lSweep)
                If lSeries.Points(i).IsValueShownAsLabel Then
                    Dim lMid As Double = (lStart + lSweep / 2) * Math.PI / 180
                    drawLabel(lGrp, Format(lSeries.Points(i).YValues(0), ""), lFont, CSng(lRect.X + lRect.Width / 2 + Math.Cos(lMid) * lRect.Width * 0.6), CSng(lRect.Y + lRect.Height / 2 + Math.Sin(lMid) * lRect.Height * 0.6 + lFont.Height / 2))
                End If
                lStart += lSweep
            Next
            If lSeries.ChartType = SeriesChartType.Doughnut Then
                Dim lHole As Rectangle = Rectangle.Inflate(lRect, -lRect.Width \ 4, -lRect.Height \ 4)
                Using lBrush As New SolidBrush(BackColor)
                    lGrp.FillEllipse(lBrush, lHole)
                End Using
            End If
        End Sub

        Private Sub drawPlot(lGrp As Graphics, lArea As Rectangle, lColors As Color(), l3D As Boolean, lFont As Font)
            Dim lCount As Integer = Series.Max(Function(s) s.Points.Count)
            If lCount = 0 Then Return
            Dim lHorizontal As Boolean = Series.All(Function(s) s.ChartType >= SeriesChartType.Bar AndAlso s.ChartType <= SeriesChartType.StackedBar100)
            Dim lMax As Double = 0, lMin As Double = 0
            For Each lSeries In Series
                For Each lPoint In lSeries.Points
                    lMax = Math.Max(lMax, lPoint.YValues(0)) : lMin = Math.Min(lMin, lPoint.YValues(0))
                Next
            Next
            If lMax = lMin Then lMax = lMin + 1
            Dim lDepth As Integer = If(l3D, 10, 0)
            Dim lPlot As New Rectangle(lArea.Left + 50, lArea.Top + 10 + lDepth, lArea.Width - 60 - lDepth, lArea.Height - 40 - lDepth)
            If lPlot.Width < 10 OrElse lPlot.Height < 10 Then Return
            ' 數值軸: 5 格
            Dim lLength As Integer = If(lHorizontal, lPlot.Width, lPlot.Height)
            Dim lScale As Func(Of Double, Single) = Function(v) CSng((v - lMin) / (lMax - lMin) * lLength)
            For g = 0 To 5
                Dim lValue As Double = lMin + (lMax - lMin) * g / 5, lPos As Single = lScale(lValue)
                Dim lText As String = Format(lValue, "#,##0.##")
                If lHorizontal Then
                    lGrp.DrawLine(Pens.Gainsboro, lPlot.Left + lPos, lPlot.Top, lPlot.Left + lPos, lPlot.Bottom)
                    drawLabel(lGrp, lText, lFont, lPlot.Left + lPos, lPlot.Bottom + lFont.Height + 2)
                Else
                    lGrp.DrawLine(Pens.Gainsboro, lPlot.Left, lPlot.Bottom - lPos, lPlot.Right, lPlot.Bottom - lPos)
                    lGrp.DrawString(lText, lFont, Brushes.Black, lPlot.Left - lGrp.MeasureString(lText, lFont).Width - 2, lPlot.Bottom - lPos - lFont.Height / 2)
                End If
            Next
            lGrp.DrawRectangle(Pens.Navy, lPlot)
            ' 類別軸: 各點的標籤
            Dim lSlot As Single = CSng(If(lHorizontal, lPlot.Height, lPlot.Width) / lCount)
            Dim lFirst As Series = Series.First(Function(s) s.Points.Count = lCount)
            For j = 0 To lCount - 1
                Dim lText As String = lFirst.Points(j).AxisLabel
                If Len(lText) = 0 Then lText = Format(lFirst.Points(j).XValue, "")
                If lHorizontal Then
                    lGrp.DrawString(lText, lFont, Brushes.Black, lArea.Left, lPlot.Top + lSlot * (j + 0.5F) - lFont.Height / 2)
                Else
                    drawLabel(lGrp, lText, lFont, lPlot.Left + lSlot * (j + 0.5F), lPlot.Bottom + lFont.Height + 2)
                End If
            Next
            ' Stacked and 100% types are counted and drawn as ordinary side-by-side bars or
            ' columns with their raw values. The library stacks them, and scales the 100% types to
            ' a whole.
            Dim lBars As Integer = Series.Where(Function(s) s.ChartType >= SeriesChartType.Bar AndAlso s.ChartType <= SeriesChartType.StackedColumn100).Count
            Dim lBar As Integer = 0
            For i = 0 To Series.Count - 1
                Dim lSeries As Series = Series(i), lColor As Color = seriesColor(i, lColors)
                Dim lPoints As New List(Of PointF)
                For j = 0 To lSeries.Points.Count - 1
                    Dim lPoint As DataPoint = lSeries.Points(j)
                    Dim lPos As Single = lScale(lPoint.YValues(0)), lZero As Single = lScale(0)
                    Select Case lSeries.ChartType
                        Case SeriesChartType.Bar To SeriesChartType.StackedColumn100
                            Dim lWidth As Single = lSlot * 0.8F / Math.Max(lBars, 1)
                            Dim lOffset As Single = lSlot * (j + 0.1F) + lWidth * lBar
                            Dim lRect As RectangleF
                            If lHorizontal Then
                                lRect = New RectangleF(lPlot.Left + Math.Min(lZero, lPos), lPlot.Top + lOffset, Math.Abs(lPos - lZero), lWidth)
                            Else
                                lRect = New RectangleF(lPlot.Left + lOffset, lPlot.Bottom - Math.Max(lZero, lPos), lWidth, Math.Abs(lPos - lZero))
                            End If
                            Dim lFill As Color = pointColor(lSeries, j, i, lColors)
                            If lPoint.Color.IsEmpty Then lFill = lColor
                            If lDepth > 0 Then
                                Using lDark As New SolidBrush(ControlPaint.Dark(lFill))
                                    lGrp.FillPolygon(lDark, {New PointF(lRect.Right, lRect.Top), New PointF(lRect.Right + lDepth, lRect.Top - lDepth), New PointF(lRect.Right + lDepth, lRect.Bottom - lDepth), New PointF(lRect.Right, lRect.Bottom)})
                                    lGrp.FillPolygon(lDark, {New PointF(lRect.Left, lRect.Top), New PointF(lRect.Left + lDepth, lRect.Top - lDepth), New PointF(lRect.Right + lDepth, lRect.Top - lDepth), New PointF(lRect.Right, lRect.Top)})
                                End Using
                            End If
                            If lRect.Width > 0 AndAlso lRect.Height > 0 Then
                                ' Any gradient style other than None gives the same light-to-full
                                ' gradient across the bar, whereas the library draws TopBottom,
                                ' Center, the diagonal styles and the others each differently.
                                Using lBrush As Brush = If(lPoint.BackGradientStyle = GradientStyle.None AndAlso lSeries.BackGradientStyle = GradientStyle.None, New SolidBrush(lFill), CType(New LinearGradientBrush(lRect, ControlPaint.Light(lFill), lFill, If(lHorizontal, LinearGradientMode.Vertical, LinearGradientMode.Horizontal)), Brush))
                                    lGrp.FillRectangle(lBrush, lRect)
                                End Using
                            End If
                            If lPoint.IsValueShownAsLabel Then
                                If lHorizontal Then
                                    lGrp.DrawString(Format(lPoint.YValues(0), ""), lFont, Brushes.Black, lRect.Right + 2 + lDepth, lRect.Top)
                                Else
                                    drawLabel(lGrp, Format(lPoint.YValues(0), ""), lFont, lRect.Left + lRect.Width / 2, lRect.Top - lDepth)
                                End If
                            End If
                        Case Else
                            lPoints.Add(New PointF(lPlot.Left + lSlot * (j + 0.5F), lPlot.Bottom - lPos))
                    End Select
                Next
                If lPoints.Count > 0 Then
                    Select Case lSeries.ChartType
                        ' Stacked area types are filled one over another from the zero line with
                        ' raw values, not stacked as in the library.
                        Case SeriesChartType.Area To SeriesChartType.StackedArea100
                            Dim lPoly As New List(Of PointF)(lPoints)
                            lPoly.Add(New PointF(lPoints.Last.X, lPlot.Bottom - lScale(0))) : lPoly.Add(New PointF(lPoints.First.X, lPlot.Bottom - lScale(0)))
                            Using lBrush As New SolidBrush(Color.FromArgb(180, lColor))
                                lGrp.FillPolygon(lBrush, lPoly.ToArray)
                            End Using
                        ' Bubble gets the same fixed-size marker as a point, where the library
                        ' sizes each bubble from its second Y value.
                        Case SeriesChartType.Point, SeriesChartType.FastPoint, SeriesChartType.Bubble
                        ' Spline and StepLine are joined by straight segments, where the library
                        ' draws a curve and steps.
                        Case Else
                            If lPoints.Count > 1 Then
                                Using lPen As New Pen(lColor, Math.Max(lSeries.BorderWidth, 1))
                                    lGrp.DrawLines(lPen, lPoints.ToArray)
                                End Using
                            End If
                    End Select
                    ' MarkerStyle is ignored: every point of a non-bar series gets a round marker.
                    ' A line series therefore shows markers that the library leaves out while its
                    ' MarkerStyle is None.
                    For j = 0 To lPoints.Count - 1
                        Dim lMark As Single = Math.Max(lSeries.MarkerSize, 4)
                        Using lBrush As New SolidBrush(pointColor(lSeries, j, i, lColors))
                            If lSeries.Points(j).Color.IsEmpty Then lBrush.Color = lColor
                            lGrp.FillEllipse(lBrush, lPoints(j).X - lMark / 2, lPoints(j).Y - lMark / 2, lMark, lMark)
                        End Using
                        If lSeries.Points(j).IsValueShownAsLabel Then drawLabel(lGrp, Format(lSeries.Points(j).YValues(0), ""), lFont, lPoints(j).X, lPoints(j).Y - 3)
                    Next
                End If
                If lSeries.ChartType >= SeriesChartType.Bar AndAlso lSeries.ChartType <= SeriesChartType.StackedColumn100 Then lBar += 1
            Next
        End Sub
    End Class
End Namespace
