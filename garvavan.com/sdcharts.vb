' Turns a block of numbers taken from a DataGridView into a chart. The chart is drawn in the
' form's Chart1, or, for kinds 100 to 299, written out as an HTML page built from a template.
' setGraphic passes the grid to setGraphicData, which copies the chosen rows and columns into the
' shared arrays gData, gXTitle and gYTitle and into the default heads; setDataGrid then mirrors
' these into dataGrid1, and setGrpahic rebuilds Chart1 with one series per data row. The arrays
' are sized one slot larger than their counts, so loops are bounded by gXMax and gYMax, or by
' Length minus one or two, never by the full Length. setSwap transposes the arrays and flips
' gSwapped, which changeTitle and HeadOrg_Click read to pair each axis with the right default
' heads. A heading map kept in mapHead and stored in table stl03 rewrites titles through
' changeTitle, and Option Compare Text makes the file's string comparisons ignore case.
Option Compare Text

Public Class sdcharts
    ''' <summary>
    ''' Set to -1 when the form loads and to 0 when it is disposed, so it shows whether this form
    ''' instance is live.
    ''' </summary>
    Public ginitMark As Integer = -1

    ''' <summary>
    ''' Rows are series (Y) and columns are categories (X); ReDim leaves one spare row and column,
    ''' so the valid cells are 0 to gYMax-1 by 0 to gXMax-1.
    ''' </summary>
    Public gData(,) As Double
    Public gXTitle() As String
    Public gYTitle() As String
    ''' <summary>
    ''' Heads exactly as copied from the source grid; swaps and renames leave them unchanged, so
    ''' HeadOrg_Click and changeTitle can rebuild titles from them.
    ''' </summary>
    Public gXDefHead() As String
    Public gYDefHead() As String
    Public gXMax As Integer
    Public gYMax As Integer
    Public gTitle As String
    Public gChartArea1 As DataVisualization.Charting.ChartArea
    Public gLegend As DataVisualization.Charting.Legend
    Public gSeries() As DataVisualization.Charting.Series
    ''' <summary>
    ''' Point highlighted by the double-click handler. It is reset to 0 whenever the chart or grid
    ''' is rebuilt, so the restore step points at an existing point; for pie charts gCurY stays 0
    ''' and gCurX is a flat index.
    ''' </summary>
    Dim gCurX As Integer
    Dim gCurY As Integer

    Dim gOrgMax As Integer
    ''' <summary>
    ''' Working lists for headIns_Click and addHead; gchgMax counts the filled entries, not the
    ''' array size.
    ''' </summary>
    Dim gOrgTitle() As String
    Dim gChgTitle() As String
    Dim gchgMax As Integer = 0
    ''' <summary>
    ''' True while the arrays are transposed relative to the default heads.
    ''' </summary>
    Dim gSwapped As Boolean = False

    Dim fileRtnMark As Integer
    ''' <summary>
    ''' Folder path left by openFilePath and read by cmdPrt_Click.
    ''' </summary>
    Dim fileRtnName As String = ""
    ''' <summary>
    ''' With 0, this form clears and recreates chart titles; with any other value, existing titles
    ''' are kept and setTitle only replaces the text of Titles(0).
    ''' </summary>
    Public gTitleKind As Integer = 0
    ''' <summary>
    ''' 5 is GradientStyle.DiagonalRight, the same style the double-click handler restores; 0 (None)
    ''' also removes series shadows in setGrpahic.
    ''' </summary>
    Public gBackGradientStyle As Integer = 5
    ''' <summary>
    ''' Assigned as CustomProperties to every series that setGrpahic builds.
    ''' </summary>
    Public gCustomProperties As String = _
                "PieLineColor=Blue, DrawingStyle=Cylinder, " & _
                "PieLabelStyle=Outside"


    Private Sub sdcharts_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ginitMark = 0
    End Sub
    Private Sub sdcharts_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim jType As Integer

        ' The kind may already be set by setGraphic before the form loads, so its number is read
        ' before setCombo refills the list and is then used to reselect the matching entry; with
        ' no kind, the entry at index 1 is chosen.
        jType = Val(grpKind.Text)
        comCode.setCombo(28, grpKind)
        If jType = 0 Then
            grpKind.Text = grpKind.Items(1)
        Else
            grpKind.Text = comCode.getCombo(1, grpKind, Format(jType, ""))
        End If

        Me.Cursor = Cursors.Arrow
        mapHead.setRowEdit(1)
        mapHead.setHeadAttr(1)
        dataGrid1.setHeadAttr(0)
        dataGrid1.setRowEdit(1)
        ' Restores the change mark and ftype saved by cmdExit_Click; setting ftype fires
        ' ftype_TextChanged, which loads the heading map when the value is positive.
        common.setCheck(changMk, common.getPgmValue(2, "sdcharts", "chg"))
        ftype.Text = common.getPgmValue(2, "sdcharts", "ftype")
        ginitMark = -1
    End Sub

    ''' <summary>
    ''' Wired to cmdSave. Asks for a folder, then saves Chart1 as a PNG named "graph" plus a
    ''' month-day-hour-minute-second-hundredths stamp, placed under common.getWorkPath of that
    ''' folder.
    ''' </summary>
    Private Sub cmdPrt_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        On Error Resume Next
        Dim tName As String
        Dim lFnm As String = ""

        openFilePath(common.getOutPath(), "請選取產生圖形檔路徑", "*.*|*.*")
        If Len(fileRtnName) > 0 Then
            lFnm = fileRtnName
        End If

        tName = common.getWorkPath(lFnm) & "graph" & Format(Now, "MMddHHmmssff") & ".png"
        ' Under On Error Resume Next errors do not throw, so Err is cleared just before SaveImage
        ' and tested right after; this separates a failed save from any earlier error, such as one
        ' raised during the folder dialog.
        Err.Clear()
        Chart1.SaveImage(tName, DataVisualization.Charting.ChartImageFormat.Png)
        If Err.Number <> 0 Then
            common.sysStdMsg("E", "圖形檔儲存失敗! ( " & tName & " )")
            Exit Sub
        End If
        MsgBox("檔案已儲存 ( " & tName & " )")
    End Sub
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Dim tStr As String

        ' Builds " ftype=<n> chg=<mark>", the two keys that sdcharts_Load reads back through
        ' getPgmValue.
        tStr = " ftype=" & common.setFormat(ftype.Text, "0") & _
               " chg=" & Format(common.getCheck(changMk), "")
        common.setPgmValue(2, "sdcharts", tStr)
        ' The form is hidden, not closed, so the arrays, heading map and chart remain for the next
        ' Show.
        Me.Hide()
    End Sub
    Private Sub cmdRsv_Click(sender As Object, e As EventArgs) Handles cmdRsv.Click
        ' 將行列相調
        If Val(grpKind.Text) < 200 Or Val(grpKind.Text) > 299 Then setSwap()
        setDataGrid()
        setGrpahic()
    End Sub
    Private Sub grphicLabel_Click(sender As Object, e As EventArgs) Handles grphicLabel.Click
        setGrpahic()
    End Sub
    Private Sub grpKind_SelectedIndexChanged(sender As Object, e As EventArgs) Handles grpKind.SelectedIndexChanged
        setGrpahic()
    End Sub

    Private Sub colorStyle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles colorStyle.SelectedIndexChanged
        setPalette()
    End Sub

    Private Sub chart3D_CheckedChanged(sender As Object, e As EventArgs) Handles chart3D.CheckedChanged
        gChartArea1.Area3DStyle.Enable3D = chart3D.Checked
    End Sub

    Private Sub charNum_CheckedChanged(sender As Object, e As EventArgs) Handles charNum.CheckedChanged
        ' The Boolean is passed as an Integer (True becomes -1), which converts back to True when
        ' assigned to IsValueShownAsLabel.
        Call setCharNum(Val(grpKind.Text), charNum.Checked)
    End Sub

    Public Sub setCharNum(ByVal lKind As Integer, ByVal lVal As Integer)
        Dim kMax As Integer
        Dim tKind As Integer
        Dim i As Integer, j As Integer

        If lKind = 0 Then lKind = 1
        ' Uses the same kind-to-chart-type lookup as setGrpahic. For type 17 every point lives in
        ' gSeries(0) and kMax is never assigned, so the nested loop only touches that series;
        ' other types toggle one series per data row.
        tKind = comCode.getCodeName(11, 28, Format(lKind, ""), 0, 2)
        If tKind = 17 Then
            For i = 0 To gYMax - 1
                For j = 0 To gXMax - 1
                    gSeries(kMax).IsValueShownAsLabel = lVal
                Next j
            Next i
        Else
            For i = 0 To gYMax - 1
                gSeries(i).IsValueShownAsLabel = lVal
            Next i
        End If
    End Sub
    Public Sub setGrphic( _
                 ByVal lKind As Integer, _
                 ByRef lChart As DataVisualization.Charting.Chart, _
                 ByVal lGrid As DataGridView)
        Dim i As Integer, j As Integer

        ' Takes the whole grid rather than a selection. Unlike setGraphic, it sets gYMax and gXMax
        ' to the counts directly and leaves the default heads untouched, so HeadOrg_Click and
        ' changeTitle keep using the earlier defaults.
        gYMax = lGrid.RowCount
        gXMax = lGrid.ColumnCount
        If gYMax <= 0 Or gXMax <= 0 Then
            common.sysStdMsg("E", "沒有資料無法產生圖形!")
            Exit Sub
        End If

        ReDim gData(gYMax, gXMax)
        ReDim gXTitle(gXMax), gYTitle(gYMax)
        For i = 0 To gYMax - 1
            gYTitle(i) = lGrid.Rows(i).HeaderCell.Value
            ' A missing header becomes a 1-based number; for example, the third row is titled "3".
            If gYTitle(i) Is Nothing Then gYTitle(i) = Format(i + 1, "")
            For j = 0 To gXMax - 1
                gData(i, j) = common.getValue(lGrid.Rows(i).Cells(j).Value)
            Next j
        Next i

        For j = 0 To gXMax - 1
            gXTitle(j) = lGrid.Columns(j).HeaderCell.Value
            If gXTitle(j) Is Nothing Then gXTitle(j) = Format(j + 1, "")
        Next j
        lChart.Palette = DataVisualization.Charting.ChartColorPalette.Excel
        setGrpahic(lKind, lChart)
    End Sub
    ''' <summary>
    ''' Redraws Chart1 for the kind number shown in grpKind.
    ''' </summary>
    Public Sub setGrpahic()
        Dim jType As Integer

        jType = Val(grpKind.Text)
        setGrpahic(jType, Chart1)
    End Sub
    Public Sub setGrpahic(ByVal lKind As Integer, _
                          ByRef lChart As DataVisualization.Charting.Chart)
        Dim i As Integer, j As Integer
        Dim kTempStr As String
        Dim kMax As Integer
        Dim tKind As Integer

        kMax = gYMax
        ' The heading map is applied before the kind is dispatched, so both Chart1 and the HTML
        ' page show the renamed heads.
        If (changMk.Checked) Then changeTitle()
        If lKind = 0 Then lKind = 1
        Select Case lKind
            ' Kinds 100–299 leave Chart1 alone and produce the HTML page instead. For example, 213
            ' passes 13 to genKendo, and getKendoHtml then sets #mode# to 3.
            Case 100 To 299
                genKendo(lKind Mod 100, gTitle, gXTitle, gYTitle, gData)
                Exit Sub
        End Select
        gCurX = 0
        gCurY = 0

        ' Looks up the code assigned to Series.ChartType; as SeriesChartType values, 3 and 4 are
        ' Line and Spline, and 17 and 18 are Pie and Doughnut.
        tKind = comCode.getCodeName(11, 28, Format(lKind, ""), 0, 2)
        ' With no data, a 3 by 8 demo grid is drawn where each value is row*10+column; for
        ' example, row 2, column 5 holds 25, and titles are "0", "1" and so on.
        If gYMax = 0 Then
            gYMax = 3 : gXMax = 8
            ReDim gData(gYMax, gXMax), gXTitle(gXMax), gYTitle(gYMax)
            For i = 0 To gYMax - 1
                gYTitle(i) = Format(Format(i, ""), "")
                For j = 0 To gXMax - 1
                    gData(i, j) = i * 10 + j
                Next j
            Next i
            For j = 0 To gXMax - 1
                gXTitle(j) = Format(Format(j, ""), "")
            Next j
        End If

        If gTitleKind = 0 Then
            ' Count is read once when the loop starts, so calling RemoveAt(0) that many times
            ' empties the collection; the same applies to the next three loops.
            For i = 0 To lChart.Titles.Count - 1
                lChart.Titles.RemoveAt(0)
            Next i
        End If
        For i = 0 To lChart.ChartAreas.Count - 1
            lChart.ChartAreas.RemoveAt(0)
        Next i
        For i = 0 To lChart.Legends.Count - 1
            lChart.Legends.RemoveAt(0)
        Next i
        For i = 0 To lChart.Series.Count - 1
            lChart.Series.RemoveAt(0)
        Next i

        defTitle.Text = gTitle
        setTitle(gTitle, lChart)

        gChartArea1 = New DataVisualization.Charting.ChartArea
        gLegend = New DataVisualization.Charting.Legend
        lChart.ChartAreas.Add(gChartArea1)
        lChart.Legends.Add(gLegend)
        ' Sets the palette on Chart1 whatever lChart is, so palette and header colors follow
        ' colorStyle.
        setPalette()
        gLegend.Enabled = True
        gChartArea1.Area3DStyle.Enable3D = chart3D.Checked
        gChartArea1.AxisX.MajorGrid.LineWidth = 0
        gChartArea1.AxisY.MajorGrid.LineWidth = 0

        ' One series per data row; the spare slot matches the size of gData.
        ReDim gSeries(gYMax)
        For i = 0 To gYMax - 1
            If Len(Trim(gYTitle(i))) = 0 Then gYTitle(i) = Format(i + 1, "")
            gSeries(i) = New DataVisualization.Charting.Series
            With gSeries(i)
                .ChartType = tKind
                .LegendText = gYTitle(i)
                .LegendToolTip = gYTitle(i)
                .IsValueShownAsLabel = charNum.Checked
                .BackGradientStyle = gBackGradientStyle
                .CustomProperties = gCustomProperties
            End With

            Select Case tKind
                ' Line and spline series get thick lines with diamond markers; other types get a
                ' drop shadow instead, which is removed again when the gradient is None.
                Case 3, 4
                    gSeries(i).BorderWidth = 3
                    gSeries(i).MarkerSize = 5
                    gSeries(i).MarkerStyle = DataVisualization.Charting.MarkerStyle.Diamond
                Case Else
                    gSeries(i).ShadowOffset = 5
            End Select
            If gBackGradientStyle = 0 Then gSeries(i).ShadowOffset = 0

            Select Case tKind
                Case 17, 18      ' Pie
                    gSeries(i).BorderWidth = 1
                    If gBackGradientStyle = 0 Then
                        gSeries(i).BackGradientStyle = gBackGradientStyle
                    Else
                        gSeries(i).BackGradientStyle = DataVisualization.Charting.GradientStyle.TopBottom
                    End If
            End Select

            lChart.Series.Add(gSeries(i))
        Next i
        ' Pie and doughnut put every cell into series 0, so the legend of per-row titles is hidden
        ' and labels may spill outside the plot area; other types hide the legend when there is
        ' only one series.
        If tKind = 17 Or tKind = 18 Then
            gLegend.Enabled = False
            gSeries(0).SmartLabelStyle.AllowOutsidePlotArea = DataVisualization.Charting.LabelOutsidePlotAreaStyle.Yes
        Else
            If gYMax <= 1 Then gLegend.Enabled = False
        End If

        Dim kTitle As String
        For i = 0 To gYMax - 1
            For j = 0 To gXMax - 1
                ' Point label: with one row, the X title alone; with one column, the Y title;
                ' otherwise "X/Y", such as "C1/R2".
                If gYMax <= 1 Then
                    kTitle = gXTitle(j)
                Else
                    If gXMax <= 1 Then
                        kTitle = gYTitle(i)
                    Else
                        kTitle = gXTitle(j) & "/" & gYTitle(i)
                    End If
                End If
                If tKind = 17 Or tKind = 18 Then
                    If kTitle Is Nothing Then kTitle = ""
                    ' Flat point index i*gXMax+j; with 4 columns, row 2 column 3 becomes point 11,
                    ' the same mapping dataGrid1_CellDoubleClick uses.
                    lChart.Series(0).Points.AddXY(kTitle, gData(i, j))
                    lChart.Series(0).Points(i * gXMax + j).ToolTip = _
                            kTitle & " : " & Format(gData(i, j), "")
                Else
                    ' Other types add one point per column to the row's own series, so Points(j)
                    ' is the point just added.
                    If gXTitle(j) Is Nothing Then gXTitle(j) = ""
                    lChart.Series(i).Points.AddXY(gXTitle(j), gData(i, j))
                    lChart.Series(i).Points(j).ToolTip = _
                           kTitle & " : " & Format(gData(i, j), "")
                End If
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Copies a block of lGrid into title, data and default-head arrays, choosing the cells by
    ''' lKind. Every result array is sized count+1, so callers derive counts from Length minus one.
    ''' lTitle is passed through unchanged.
    ''' </summary>
    Public Shared Sub setGraphicData( _
                      ByVal lKind As Integer, _
                      ByRef lTitle As String, _
                      ByVal lGrid As DataGridView, _
                      ByRef lXTitle() As String, ByRef lYTitle() As String, ByRef lData(,) As Double, _
                      ByRef lXDefHead() As String, ByRef lYDefHead() As String)
        Dim i As Integer, j As Integer
        Dim kRows(), kColms() As Integer
        Dim kRowCnt As Integer = 0
        Dim kColCnt As Integer = 0
        Dim kRowMax As Integer, kColMax As Integer

        ' Commits any cell still being edited so that its value is read.
        lGrid.EndEdit()

        ' Kind 9 with whole rows selected takes those rows and all columns.
        If lGrid.SelectedRows.Count > 0 And lKind = 9 Then
            ' 有選擇欄位時
            kRowMax = lGrid.SelectedRows.Count
            kColMax = lGrid.ColumnCount
            ReDim kRows(kRowMax), kColms(kColMax)
            For i = 0 To kRowMax - 1
                kRows(i) = lGrid.SelectedRows(i).Index
            Next i
            For i = 0 To kColMax - 1
                kColms(i) = i
            Next i
        ElseIf lKind = 8 Or lKind = 7 Then
            kRowMax = lGrid.RowCount
            kColMax = lGrid.ColumnCount
            Dim kColCnt2 As Integer
            ReDim kRows(kRowMax), kColms(kColMax)
            kColCnt2 = 0
            For j = 0 To kRowMax - 1
                If lGrid.Rows(j).Visible Then
                    If lKind <> 7 OrElse j > 0 Then
                        kRows(kColCnt2) = j
                        kColCnt2 = kColCnt2 + 1
                    End If
                End If
            Next j
            kRowMax = kColCnt2
            kColCnt2 = 0
            For i = 0 To kColMax - 1
                If lGrid.Columns(i).Visible Then
                    kColms(kColCnt2) = i
                    kColCnt2 = kColCnt2 + 1
                End If
            Next i
            kColMax = kColCnt2
        Else

            ' Otherwise, takes the distinct rows and columns of the selected cells, tracked in
            ' comma-delimited lists. Selecting (2,1), (2,3) and (5,1) gives rows 2 and 5 and
            ' columns 1 and 3; the surrounding commas keep "1" from matching inside ",11,".
            Dim tRow As String = ","
            Dim tCol As String = ","
            kRowMax = 0 : kColMax = 0
            ReDim kRows(lGrid.RowCount), kColms(lGrid.ColumnCount)
            For i = 0 To lGrid.SelectedCells.Count - 1
                If InStr(tRow, "," & Format(lGrid.SelectedCells(i).RowIndex, "") & ",", vbTextCompare) = 0 Then
                    tRow = tRow & Format(lGrid.SelectedCells(i).RowIndex, "") & ","
                    kRows(kRowMax) = lGrid.SelectedCells(i).RowIndex
                    kRowMax = kRowMax + 1
                End If
                If InStr(tCol, "," & Format(lGrid.SelectedCells(i).ColumnIndex, "") & ",", vbTextCompare) = 0 Then
                    tCol = tCol & Format(lGrid.SelectedCells(i).ColumnIndex, "") & ","
                    kColms(kColMax) = lGrid.SelectedCells(i).ColumnIndex
                    kColMax = kColMax + 1
                End If
            Next i
        End If
        ' Trims the arrays to the real counts and sorts them, so order follows the grid rather
        ' than the selection order. The block is every chosen row crossed with every chosen
        ' column, so unselected cells inside it are included.
        ReDim Preserve kRows(kRowMax - 1), kColms(kColMax - 1)
        Array.Sort(kRows)
        Array.Sort(kColms)

        Select Case lKind
            Case Is < 10
                ReDim lData(kRowMax, kColMax)
                ReDim lXTitle(kColMax), lYTitle(kRowMax)

                For i = 0 To kRowMax - 1
                    lYTitle(i) = lGrid.Rows(kRows(i)).HeaderCell.Value
                    If InStr(lYTitle(i), "年") > 0 OrElse _
                       InStr(lYTitle(i), "月") > 0 Then kColCnt = kColCnt + 1
                    For j = 0 To kColMax - 1
                        lData(i, j) = common.getValue(lGrid.Rows(kRows(i)).Cells(kColms(j)).Value)
                    Next j
                Next i

                For j = 0 To kColMax - 1
                    If InStr(lXTitle(j), "年") > 0 OrElse _
                       InStr(lXTitle(j), "月") > 0 Then kRowCnt = kRowCnt + 1
                    lXTitle(j) = lGrid.Columns(kColms(j)).HeaderCell.Value
                Next j

            ' Each chosen row becomes one category. Its title is cell 0 plus "/" and the text name
            ' of each of cells 1–5 whose numeric value is positive, and its value is cell 6; all
            ' categories go into a single row with an empty title.
            Case 10             ' 明細資料
                Dim kXtmp As String

                kColMax = kRowMax : kRowMax = 1
                ReDim lData(kRowMax, kColMax)
                ReDim lXTitle(kColMax), lYTitle(kRowMax)

                lYTitle(0) = ""
                With lGrid
                    For i = 0 To kColMax - 1
                        With lGrid.Rows(kRows(i))
                            kXtmp = Trim(.Cells(0).Value)
                            For j = 1 To 5
                                If Val(.Cells(j).Value) > 0 Then
                                    kXtmp = kXtmp & "/" & Trim(common.getTextName(.Cells(j).Value))
                                End If
                            Next j
                            lXTitle(i) = kXtmp
                            lData(0, i) = common.getValue(.Cells(6).Value)
                        End With
                    Next i
                End With
        End Select

        ' Default heads are copies of the titles with the same sizes, kept for HeadOrg_Click and
        ' changeTitle.
        ReDim lXDefHead(kColMax), lYDefHead(kRowMax)

        With lGrid
            For j = 0 To kColMax - 1
                lXDefHead(j) = lXTitle(j)
            Next j
            For i = 0 To kRowMax - 1
                lYDefHead(i) = lYTitle(i)
            Next i
        End With
    End Sub

    ''' <summary>
    ''' Rejects an empty grid, then sets grpKind so that setDataGrid and setGrpahic pick up lGrpKind
    ''' as the kind.
    ''' </summary>
    Public Sub setGraphic( _
                      ByVal lKind As Integer, _
                      ByVal lTitle As String, _
                      ByVal lGrpKind As String, _
                      ByVal lGrid As DataGridView)
        If lGrid.RowCount <= 0 Or lGrid.ColumnCount <= 0 Then
            common.sysStdMsg("E", "沒有資料無法資料繪圖!")
            Exit Sub
        End If

        grpKind.Text = lGrpKind
        call setGraphic(lKind, lTitle, lGrid)
    End Sub
    Public Sub setGraphic( _
                  ByVal lKind As Integer, _
                  ByVal lTitle As String, _
                  ByVal lGrid As DataGridView)
        ' Main entry point: extract, then mirror into dataGrid1, then draw.
        setGraphicData(lKind, _
                  lTitle, lGrid, _
                  gXTitle, gYTitle, gData, _
                  gXDefHead, gYDefHead)
        gSwapped = False
        ' Lengths are one more than the counts; for example, 3 columns give Length 4, so gXMax is
        ' 3.
        gXMax = gXTitle.Length - 1
        gYMax = gYTitle.Length - 1
        gTitle = lTitle
        setDataGrid()
        setGrpahic()
        ' Kinds from 100 up only produce an HTML page, so the form is shown only for chart kinds
        ' below 100.
        If Val(grpKind.Text) < 100 Then Me.Show()
    End Sub
    Public Sub setDataGrid()
        On Error Resume Next
        ' Kinds 200–299 are shown transposed; this swap runs on every call, so a second call swaps
        ' back.
        Select Case Val(grpKind.Text)
            Case 200 To 299
                setSwap()
        End Select

        gCurX = 0 : gCurY = 0
        ' Clearing first drops the old cells. The grid stays disabled while it is filled, and On
        ' Error Resume Next skips any assignment that fails.
        dataGrid1.RowCount = 0 : dataGrid1.ColumnCount = 0
        dataGrid1.Enabled = False
        dataGrid1.RowCount = gYMax
        dataGrid1.ColumnCount = gXMax
        Dim i As Integer, j As Integer, k As Integer
        For i = 0 To gYMax - 1
            dataGrid1.Rows(i).HeaderCell.Value = gYTitle(i)
            ' Style 0 means palette None, where the chart takes PaletteCustomColors; row headers
            ' get the same colors in a cycle, so with 4 custom colors row 5 gets color 1.
            Select Case Val(colorStyle.Text)
                Case 0
                    k = i Mod Chart1.PaletteCustomColors.Length
                    dataGrid1.Rows(i).HeaderCell.Style.BackColor = Chart1.PaletteCustomColors(k)
            End Select
        Next i
        For j = 0 To gXMax - 1
            dataGrid1.Columns(j).HeaderCell.Value = gXTitle(j)
            For i = 0 To gYMax - 1
                dataGrid1.Rows(i).Cells(j).Style.Alignment = _
                  DataGridViewContentAlignment.MiddleRight
                dataGrid1.Rows(i).Cells(j).Value = gData(i, j)
            Next i
        Next j
        dataGrid1.Enabled = True
    End Sub

    ''' <summary>
    ''' Transposes data and titles and flips gSwapped. For example, 2 rows by 3 columns become 3 by
    ''' 2, cell (1,2) moves to (2,1), and row titles become column titles.
    ''' </summary>
    Public Sub setSwap()
        Dim i As Integer, j As Integer
        Dim kTemp(,) As Double
        Dim kTempY(), kTempX() As String
        Dim kDim(2) As Integer
        ReDim kTemp(gXMax, gYMax), kTempY(gYMax), kTempX(gXMax)
        kDim(0) = gXMax : kDim(1) = gYMax
        gSwapped = Not gSwapped
        For i = 0 To gYMax - 1
            kTempY(i) = gYTitle(i)
            For j = 0 To gXMax - 1
                kTemp(j, i) = gData(i, j)
            Next j
        Next i
        For j = 0 To gXMax - 1
            kTempX(j) = gXTitle(j)
        Next j
        gXMax = kDim(1) : gYMax = kDim(0)
        ReDim gData(gYMax, gXMax)
        ReDim gXTitle(gXMax), gYTitle(gYMax)
        For i = 0 To gYMax - 1
            gYTitle(i) = kTempX(i)
            For j = 0 To gXMax - 1
                gData(i, j) = kTemp(i, j)
            Next j
        Next i
        For j = 0 To gXMax - 1
            gXTitle(j) = kTempY(j)
        Next j
    End Sub
    ''' <summary>
    ''' Maps colorStyle 0–12 to a palette; any other value leaves the palette unchanged.
    ''' </summary>
    Public Sub setPalette()
        setPalette(Chart1, Val(colorStyle.Text))
    End Sub
    Public Sub setPalette(ByVal lChart1 As System.Windows.Forms.DataVisualization.Charting.Chart, ByVal lStyle As Integer)
        Select Case lStyle
            Case 0
                lChart1.Palette = DataVisualization.Charting.ChartColorPalette.None
            Case 1
                lChart1.Palette = DataVisualization.Charting.ChartColorPalette.Bright
            Case 2
                lChart1.Palette = DataVisualization.Charting.ChartColorPalette.Grayscale
            Case 3
                lChart1.Palette = DataVisualization.Charting.ChartColorPalette.Excel
            Case 4
                lChart1.Palette = DataVisualization.Charting.ChartColorPalette.Light
            Case 5
                lChart1.Palette = DataVisualization.Charting.ChartColorPalette.Pastel
            Case 6
                lChart1.Palette = DataVisualization.Charting.ChartColorPalette.EarthTones
            Case 7
                lChart1.Palette = DataVisualization.Charting.ChartColorPalette.SemiTransparent
            Case 8
                lChart1.Palette = DataVisualization.Charting.ChartColorPalette.Berry
            Case 9
                lChart1.Palette = DataVisualization.Charting.ChartColorPalette.Chocolate
            Case 10
                lChart1.Palette = DataVisualization.Charting.ChartColorPalette.Fire
            Case 11
                lChart1.Palette = DataVisualization.Charting.ChartColorPalette.SeaGreen
            Case 12
                lChart1.Palette = DataVisualization.Charting.ChartColorPalette.BrightPastel

        End Select
    End Sub

    Private Sub dataGrid1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dataGrid1.CellDoubleClick
        Dim jType As Integer

        If e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
            jType = Val(grpKind.Text)
            If jType = 0 Then jType = 1
            ' 設定原編號值
            Chart1.Series(gCurY).Points(gCurX).IsValueShownAsLabel = charNum.Checked
            gSeries(gCurY).Points(gCurX).BackGradientStyle = DataVisualization.Charting.GradientStyle.DiagonalRight
            gSeries(gCurY).Points(gCurX).Color = Nothing

            Select Case Val(comCode.getCodeName(11, 28, Format(jType, ""), 0, 2))
                Case 17, 18
                    gSeries(gCurY).Points(gCurX).BackGradientStyle = _
                                DataVisualization.Charting.GradientStyle.TopBottom
            End Select

            ' 設定新編號值
            gCurY = e.RowIndex
            gCurX = e.ColumnIndex
            ' A pie cell (r,c) maps to point r*gXMax+c of series 0, the same formula setGrpahic
            ' uses when adding points.
            Select Case Val(comCode.getCodeName(11, 28, Format(jType, ""), 0, 2))
                Case 17, 18
                    gCurX = gCurY * gXMax + gCurX
                    gCurY = 0
            End Select
            ' The new point shows its value, loses its gradient and turns red.
            Chart1.Series(gCurY).Points(gCurX).IsValueShownAsLabel = True
            gSeries(gCurY).Points(gCurX).BackGradientStyle = _
                                DataVisualization.Charting.GradientStyle.None
            gSeries(gCurY).Points(gCurX).Color = Drawing.Color.Red
        End If
    End Sub

    Private Sub cmdXls_Click(sender As Object, e As EventArgs) Handles cmdXls.Click
        dataGrid1.PrintExcel(1, "", "")
    End Sub

    ''' <summary>
    ''' Builds the arrays from lGrid with setGraphicData and writes the HTML page for lGrpKind.
    ''' </summary>
    Public Shared Sub genKendo(ByVal lKind As Integer, _
                       ByVal lGrpKind As Integer, _
                       ByVal lGrid As DataGridView)
        Dim kData(,) As Double
        Dim kXTitle(), kYTitle() As String
        Dim kTitle, kXdef(), kYdef() As String
        Dim kBuf As String

        ' 設定圖形資料陣列
        kTitle = ""
        Call sdcharts.setGraphicData(lKind, kTitle, lGrid, _
                                     kXTitle, kYTitle, kData, _
                                     kXdef, kYdef)
        genKendo(lGrpKind, kTitle, kXtitle, kYtitle, kData)
    End Sub
    ''' <summary>
    ''' Field names match the grpData, grpHead, grpAxis and pieData placeholders that getKendoHtml
    ''' fills.
    ''' </summary>
    Public Class typeCharKendo
        Public grpData As String
        Public grpHead As String
        Public grpAxis As String
        Public pieData As String
    End Class
    Public Shared Sub genKendo(ByVal lGrpKind As Integer, _
                               ByVal lTitle As String, ByVal lXTitle() As String, ByVal lYTitle() As String, ByVal lData(,) As Double)
        Dim kBuf As String
        Dim kFnm As String

        ' Loads the "chartout" template, fills its placeholders, writes it to a random
        ' six-character .htm name and opens it with apShell.
        kBuf = DataGridView.readHtml(10, "chartout")
        kBuf = getKendoHtml(lGrpKind, kBuf, lTitle, lXTitle, lYTitle, lData)

        kFnm = common.getRandom(6) & ".htm"
        comIO.writeFileText(8, kFnm, kBuf, 0)
        If Len(kFnm) > 0 Then common.apShell(kFnm)
    End Sub
    ''' <summary>
    ''' Fills the template's placeholders with JSON-like fragments for a table, a series chart and a
    ''' pie chart. Loops stop at Length-2 because every array carries a spare trailing slot.
    ''' </summary>
    Public Shared Function getKendoHtml(ByVal lGrpKind As Integer, _
                                        ByVal lHtml As String, _
                                        ByVal lTitle As String, _
                                        ByVal lXTitle() As String, _
                                        ByVal lYTitle() As String, _
                                        ByVal lData(,) As Double) As String
        Dim sb As New Text.StringBuilder
        Dim i, j, iCnt As Integer
        Dim yMax, xMax As Integer
        Dim kTitle As String
        Dim kColwidth As Integer = 120
        Dim kSer(5) As String

        ' Both fragments contain #colwidth# and #colwidth2#, which are replaced only after
        ' [gridCol] has been inserted, so the replacement order matters.
        Dim kGrid1 As String = "width:""#colwidth#"",attributes: {""class"": ""numcls""}}"
        Dim kGrid2 As String = "width:""#colwidth2#""}"

        sb.Clear()
        ' First column: field R1 holds the row titles under a blank caption and uses the wider
        ' width.
        sb.Append("[{").Append("field:""R1").Append(""",")
        sb.Append("title:""　　"",").Append(kGrid2).AppendLine()

        For j = 0 To lXTitle.Length - 2
            sb.Append(",{title:""").Append(getHtmlString(3, lXTitle(j))).Append(""",field:""").Append("C" & Format(j, "0")).Append(""",").Append(kGrid1).AppendLine()
        Next j
        sb.Append("]")
        lHtml = common.getReplace(lHtml, "[gridCol]", sb.ToString)

        sb.Clear()
        sb.Append("[ ")
        iCnt = 0
        For i = 0 To lYTitle.Length - 2
            If i > 0 Then sb.Append(",").AppendLine()
            ' Each row becomes {R1:"title",C0:"v",...}, with fields matching the column
            ' definitions above.
            sb.Append("{R1:""").Append(getHtmlString(3, lYTitle(i))).Append("""")
            For j = 0 To lXTitle.Length - 2
                sb.Append(",C" & Format(j, "0") & ":""").Append(common.getValue(lData(i, j))).Append("""")
            Next j
            sb.Append("}").AppendLine()
        Next i
        sb.Append("]")
        lHtml = common.getReplace(lHtml, "[gridData]", sb.ToString)
        lHtml = common.getReplace(lHtml, "#out#", "")

        ' Only the last digit of the kind is used: 13 gives mode 3.
        lHtml = common.getReplace(lHtml, "#mode#", Format(lGrpKind Mod 10, ""))
        lHtml = common.getReplace(lHtml, "#cmp#", "")
        lHtml = common.getReplace(lHtml, "#cyc#", "")
        lHtml = common.getReplace(lHtml, "#colwidth#", Format(kColwidth, ""))
        ' 120 * 1.5 gives a width of 180 for the title column.
        lHtml = common.getReplace(lHtml, "#colwidth2#", Format(kColwidth * 1.5, ""))

        sb.Clear()
        sb.Append("[")
        For j = 0 To lXTitle.Length - 2
            If j > 0 Then sb.Append(",")
            sb.Append("""").Append(getHtmlString(3, lXTitle(j))).Append("""")
        Next j
        sb.Append("]")
        lHtml = common.getReplace(lHtml, "[grpHead]", sb.ToString)
        lHtml = common.getReplace(lHtml, "[grpAxis]", "[{name:""aix1""}]")

        ' One named series per data row, all on axis aix1, with values in column order.
        sb.Clear()
        sb.Append("[ ")
        For i = 0 To lYTitle.Length - 2
            If i > 0 Then sb.Append(",").AppendLine()
            sb.Append("{name:""").Append(getHtmlString(3, lYTitle(i))).Append(""",axis:""aix1"",data:[")
            For j = 0 To lXTitle.Length - 2
                If j > 0 Then sb.Append(",")
                sb.Append(common.getValue(lData(i, j)))
            Next j
            sb.Append("]}")
        Next i
        sb.Append("]")
        lHtml = common.getReplace(lHtml, "[grpData]", sb.ToString)

        ' Pie categories are "Y/X", the reverse of Chart1's "X/Y" labels; an empty Y title leaves
        ' just the X title.
        sb.Clear()
        sb.Append("[{ data: [ ")
        iCnt = 0
        For i = 0 To lYTitle.Length - 2
            For j = 0 To lXTitle.Length - 2
                If iCnt > 0 Then sb.Append(",")
                iCnt = iCnt + 1
                If Len(lYTitle(i)) > 0 Then
                    If Len(lXTitle(j)) > 0 Then
                        kTitle = lYTitle(i) & "/" & lXTitle(j)
                    Else
                        kTitle = lYTitle(i)
                    End If
                Else
                    kTitle = lXTitle(j)
                End If
                sb.Append("{category:""").Append(getHtmlString(3, kTitle)).Append(""",value:").Append(common.getValue(lData(i, j))).Append("}")
            Next j
        Next i
        sb.Append("]}]")
        lHtml = common.getReplace(lHtml, "[pieData]", sb.ToString)
        ' The title is inserted as is, without getHtmlString.
        lHtml = common.getReplace(lHtml, "#title#", lTitle)

        Return lHtml
    End Function

    ''' <summary>
    ''' Applies the typed title when the box loses focus.
    ''' </summary>
    Private Sub defTitle_LostFocus(sender As Object, e As EventArgs) Handles defTitle.LostFocus
        gTitle = defTitle.Text
        setTitle(defTitle.Text)
    End Sub
    ''' <summary>
    ''' Kind 3 prepares text for a JavaScript string. Backslashes are escaped before quotes so that
    ''' the backslash added for a quote is not doubled, so a"b\c becomes a\"b\\c. Unlisted kinds
    ''' return the text unchanged.
    ''' </summary>
    Public Shared Function getHtmlString(ByVal lKind As Integer, ByVal lSou As String) As String
        Dim kStr As String = lSou
        Select Case lKind
            Case 1
                kStr = common.getReplace(kStr, "<br>", "/")
                kStr = common.getReplace(kStr, common.sRtnMark, "")
            Case 2
                kStr = common.getReplace(kStr, common.sRtnMark, "")
            Case 3
                kStr = common.getReplace(kStr, common.sRtnMark, "").Replace("\", "\\").Replace("""", "\""")
        End Select

        Return kStr
    End Function
    Public Sub setTitle(ByVal lTitle As String)
        setTitle(lTitle, Chart1)
    End Sub
    ''' <summary>
    ''' With gTitleKind 0, creates Titles(0) when needed, shows it for a non-blank title, and hides
    ''' and empties it for a blank one; with any other kind, Titles(0) must already exist.
    ''' </summary>
    Public Sub setTitle(ByVal lTitle As String, ByRef lChart As DataVisualization.Charting.Chart)
        If gTitleKind = 0 Then
            If Len(Trim(lTitle)) > 0 Then
                If lChart.Titles.Count <= 0 Then
                    lChart.Titles.Add(lTitle)
                    lChart.Titles(0).Font = New System.Drawing.Font("微軟正黑體", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
                    lChart.Titles(0).ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
                End If
                lChart.Titles(0).Visible = True
                lChart.Titles(0).Text = lTitle
            Else
                If lChart.Titles.Count > 0 Then
                    lChart.Titles(0).Visible = False
                    lChart.Titles(0).Text = ""
                End If
            End If
        Else
            If Len(lTitle) > 0 Then
                lChart.Titles(0).Text = lTitle
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the heading map: keeps rows with an original head, appends every default X and Y
    ''' head not yet listed, then rewrites mapHead with numbered rows and 20 blank rows numbered
    ''' 999.
    ''' </summary>
    Private Sub headIns_Click(sender As Object, e As EventArgs) Handles headIns.Click
        Dim i As Integer, j As Integer, k As Integer

        ' Leaves 20 extra slots for the heads that addHead appends.
        ReDim gOrgTitle(mapHead.RowCount + 20), gChgTitle(mapHead.RowCount + 20)
        gchgMax = 0
        For i = 0 To mapHead.RowCount - 1
            With mapHead.Rows(i)
                If Len(Trim(.Cells("orgHead").Value)) > 0 Then
                    gOrgTitle(gchgMax) = .Cells("orgHead").Value
                    gChgTitle(gchgMax) = .Cells("chgHead").Value
                    gchgMax += 1
                End If
            End With
        Next i

        For i = 0 To gXDefHead.Length - 1
            addHead(gXDefHead(i))
        Next i
        For i = 0 To gYDefHead.Length - 1
            addHead(gYDefHead(i))
        Next i

        mapHead.readBegin()
        mapHead.RowCount = 0
        mapHead.RowCount = gchgMax + 20
        For i = 0 To gchgMax - 1
            With mapHead.Rows(i)
                .Cells("vseq").Value = Format(i + 1, "000")
                .Cells("orgHead").Value = gOrgTitle(i)
                .Cells("chgHead").Value = gChgTitle(i)
            End With
        Next i

        For i = gchgMax To mapHead.RowCount - 1
            mapHead.Rows(i).Cells("vseq").Value = Format(999, "000")
        Next i
        mapHead.readEnd()
        mapHead.autoHead()
    End Sub
    ''' <summary>
    ''' Appends a trimmed head unless it is blank or already listed; the comparison ignores case
    ''' under Option Compare Text. The new entry gets no replacement text. When gchgMax reaches 9,
    ''' 19, 29 and so on, the arrays grow to gchgMax+21 elements.
    ''' </summary>
    Public Sub addHead(ByVal lOrg As String)
        Dim i, j, k, m As Integer
        Dim tStr As String = Trim(lOrg)
        Dim kName(5) As String
        Dim kExist As Integer

        k = 0 : kName(k) = tStr : k = k + 1

        For i = 0 To k - 1
            If Len(kName(i)) > 0 Then
                For j = 0 To gchgMax - 1
                    If kName(i) = gOrgTitle(j) Then
                        kExist = 1 : Exit For
                    End If
                Next j
                If kExist = 0 Then
                    If gchgMax Mod 10 = 9 Then
                        ReDim Preserve gOrgTitle(gchgMax + 20), gChgTitle(gchgMax + 20)
                    End If
                    gOrgTitle(gchgMax) = kName(i) : gchgMax += 1
                End If
            End If
        Next i
    End Sub

    Private Sub HeadOrg_Click(sender As Object, e As EventArgs) Handles HeadOrg.Click
        Dim i, j As Integer
        ' When swapped, the Y defaults label the columns, matching how setSwap moved the titles.
        Dim kXDef() As String = If(gSwapped, gYDefHead, gXDefHead)
        Dim kYDef() As String = If(gSwapped, gXDefHead, gYDefHead)

        ReDim gXTitle(kXDef.Length - 1), gYTitle(kYDef.Length - 1)
        For i = 0 To kXDef.Length - 1
            gXTitle(i) = kXDef(i)
            If i < dataGrid1.ColumnCount Then
                dataGrid1.Columns(i).HeaderCell.Value = gXTitle(i)
            End If
        Next i
        For i = 0 To kYDef.Length - 1
            gYTitle(i) = kYDef(i)
            If i < dataGrid1.RowCount Then
                dataGrid1.Rows(i).HeaderCell.Value = gYTitle(i)
            End If
        Next i
        ' If changMk is checked, setGrpahic reapplies the map, so the original heads show only
        ' while it is unchecked.
        setGrpahic()
    End Sub

    Private Sub HeadChg_Click(sender As Object, e As EventArgs) Handles HeadChg.Click
        changeTitle()
        setGrpahic()
    End Sub

    ''' <summary>
    ''' Loads the heading map saved under ftype from stl03, type 90. With no saved row, mapHead is
    ''' reset to 20 blank rows.
    ''' </summary>
    Public Sub readData()
        Dim i As Integer
        Dim kRow As DataRow
        Dim kMemo As String
        Dim kDataGrid As New DataGridView

        Dim kNext As Integer = 0

        kDataGrid.AllowUserToAddRows = False
        ' Single quotes in the key are doubled so the value stays a literal string in the SQL.
        call comDB.tableOpen(1, 32, "Select *  From  stl03 where " & _
                        "type=90 and fileid='chart" & Replace(common.setFormat(ftype.Text, "0"), "'", "''") & "' ", "stl03")
        If comDB.tableGetSource(32).Rows.Count = 0 Then
            descs.Text = ""
            mapHead.RowCount = 0
            mapHead.RowCount = 20
            Exit Sub
        End If

        kRow = comDB.tableGetSource(32).Rows(0)
        descs.Text = Trim(kRow("descs"))
        call comText.memoStart(3, kRow, "content")
        ' Reads marked sections until "END" or an empty mark; only the DATA section, decoded into
        ' a scratch grid, is used.
        Do
            Select Case comText.memoGetMark(3, kMemo)
                Case "DATA"
                    call comGrid.setGridDeFormat(99, kDataGrid, kMemo)
                Case "END", ""
                    Exit Do
            End Select
        Loop

        mapHead.RowCount = 0
        mapHead.readBegin()
        mapHead.RowCount = kDataGrid.RowCount
        For i = 0 To kDataGrid.RowCount - 1
            With kDataGrid.Rows(i)
                ' Copies only rows with text in column 1 or 2, packing them from the top and
                ' numbering them 001, 002 and so on; the rest get 999.
                If Len(Trim(.Cells(1).Value)) > 0 OrElse Len(Trim(.Cells(2).Value)) > 0 Then
                    mapHead.Rows(kNext).Cells("vseq").Value = Format(kNext + 1, "000")
                    mapHead.Rows(kNext).Cells("orgHead").Value = .Cells(1).Value
                    mapHead.Rows(kNext).Cells("chgHead").Value = .Cells(2).Value
                    kNext += 1
                End If
            End With
        Next i
        For i = kNext To mapHead.RowCount - 1
            mapHead.Rows(i).Cells("vseq").Value = Format(999, "000")
        Next i

        mapHead.readEnd()
        My.Forms.stdForm.setMessage(3, "定義讀取完成")
    End Sub

    ''' <summary>
    ''' Inserts or updates the stl03 row for ftype, storing mapHead as the DATA section of the
    ''' content memo.
    ''' </summary>
    Public Sub saveData()
        Dim nRow As System.Data.DataRow
        Dim tTbl As System.Data.DataTable
        Dim kUpd As Integer
        Dim kKey As String

        kKey = " type=90 and fileid='chart" & Replace(common.setFormat(ftype.Text, "0"), "'", "''") & "'"
        ' -1 means an existing row will be updated; 0 means a new row will be inserted.
        kUpd = -1
        call comDB.tableOpen(1, 32, "Select *  From  stl03 where " & _
                        kKey, "stl03")
        tTbl = comDB.tableGetSource(32)

        With tTbl
            If .Rows.Count = 0 Then
                nRow = .NewRow : kUpd = 0
            Else
                nRow = .Rows(0)
            End If

            nRow("type") = 90
            nRow("fileid") = "chart" & common.setFormat(ftype.Text, "0")
            nRow("descs") = Trim(descs.Text)
            nRow("tdate") = common.sDate
            nRow("ftime") = comDB.getServerDateTime()
            nRow("userid") = common.sUserid
            call comText.memoWriteStart(3, nRow, "content")

            call comText.memoWrite(3, "DATA", comGrid.getGridFormat(99, mapHead))
            ' Ends the memo with an empty mark, which readData's loop treats as the end.
            call comText.memoWrite(3, "", "")

            If kUpd <> 0 Then
                call comDB.tableUpdate(32, nRow, kKey)
            Else
                If comDB.tableInsert(32, nRow) Then
                End If
            End If
        End With
        My.Forms.stdForm.setMessage(3, "定義儲存完成")
    End Sub
    Private Sub HeadSave_Click(sender As Object, e As EventArgs) Handles HeadSave.Click
        saveData()
    End Sub

    ''' <summary>
    ''' Only a positive number loads a map, so 0 or non-numeric text keeps the current one.
    ''' </summary>
    Private Sub ftype_TextChanged(sender As Object, e As EventArgs) Handles ftype.TextChanged
        If Val(ftype.Text) > 0 Then
            readData()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the titles from the default heads, then runs each title through common.getReplace
    ''' for every map row that has both heads, in table order. Each step works on the previous
    ''' result, so earlier rows can feed later ones. Results go to the arrays and to dataGrid1's
    ''' headers, with errors skipped by On Error Resume Next.
    ''' </summary>
    Public Sub changeTitle()
        On Error Resume Next
        Dim i, j As Integer
        Dim kOrgTitle(), kChgTitle() As String
        Dim kXDef(), kYDef() As String
        Dim kMax As Integer

        ReDim kOrgTitle(mapHead.RowCount), kChgTitle(mapHead.RowCount)
        kMax = 0
        For i = 0 To mapHead.RowCount - 1
            With mapHead.Rows(i)
                If Len(Trim(.Cells("orgHead").Value)) > 0 And _
                   Len(Trim(.Cells("chgHead").Value)) > 0 Then
                    kOrgTitle(kMax) = .Cells("orgHead").Value
                    kChgTitle(kMax) = .Cells("chgHead").Value
                    kMax += 1
                End If
            End With
        Next i

        If gSwapped Then
            kXDef = gYDefHead : kYDef = gXDefHead
        Else
            kXDef = gXDefHead : kYDef = gYDefHead
        End If
        For i = 0 To kXDef.Length - 1
            gXTitle(i) = kXDef(i)
            For j = 0 To kMax - 1
                gXTitle(i) = common.getReplace(gXTitle(i), kOrgTitle(j), kChgTitle(j))
            Next j
        Next i
        For i = 0 To kYDef.Length - 1
            gYTitle(i) = kYDef(i)
            For j = 0 To kMax - 1
                gYTitle(i) = common.getReplace(gYTitle(i), kOrgTitle(j), kChgTitle(j))
            Next j
        Next i
        For i = 0 To gXTitle.Length - 1
            dataGrid1.Columns(i).HeaderCell.Value = gXTitle(i)
        Next i
        For i = 0 To gYTitle.Length - 1
            dataGrid1.Rows(i).HeaderCell.Value = gYTitle(i)
        Next i
    End Sub
    ''' <summary>
    ''' Shows a folder dialog starting at lFile and returns the path through lFile and fileRtnName.
    ''' The dialog result is not checked, so whatever SelectedPath holds afterwards is used, and the
    ''' function always returns -1.
    ''' </summary>
    Public Function openFilePath(ByRef lFile As String, _
                    ByVal lTitle As String, _
                    ByVal lFilter As String) As Integer
        On Error Resume Next
        FolderBrowserDialog1.SelectedPath = lFile
        FolderBrowserDialog1.RootFolder = CType(1, Environment.SpecialFolder)
        FolderBrowserDialog1.ShowDialog()
        lFile = FolderBrowserDialog1.SelectedPath
        fileRtnName = FolderBrowserDialog1.SelectedPath
        openFilePath = -1
    End Function

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub
End Class
