' Shared helpers for WinForms DataGridView cover several jobs: saving and reapplying column
' layouts, styling columns and cells, gathering selected row indices into a selRowCls cursor, and
' copying grids with optional transposition. The central pair is getGridFormat and
' setGridDeFormat, with setArrayDeFormat as a reader that fills a 2-D string array instead.
' getGridFormat flattens rows into text where " }" ends a cell, " !" ends a row and an optional
' key is followed by "$$"; the readers split on those marks and undo the escapes through deEscape.
' The lIdx argument picks the layout: below 99 a key column plus data from column 9 on, otherwise
' all columns from 0. Option Compare Text makes string comparisons here case-insensitive.
Option Compare Text
Imports System.Windows.Forms

Public Class comGrid
    ''' <summary>
    ''' Cursor over grid row indices: row holds the indices, maxRow says how many are valid and
    ''' curRow is the position. getIndex yields -1 once curRow reaches maxRow or the array end.
    ''' </summary>
    Public Class selRowCls
        Public row() As Integer
        Public curRow As Integer = 0
        Public maxRow As Integer = 0
        Public Function getIndex() As Integer
            If curRow < maxRow AndAlso row.Length > curRow Then
                Return row(curRow)
            End If
            Return -1
        End Function
        ''' <summary>
        ''' Steps back one; at the start it stays at 0 and returns 0, otherwise it returns -1, so 0
        ''' signals that the cursor could not move.
        ''' </summary>
        Public Function movePrevious() As Integer
            curRow -= 1
            If curRow < 0 Then
                curRow = 0
                Return 0
            End If
            Return -1
        End Function
        ''' <summary>
        ''' Steps forward, clamping at the last valid entry. With maxRow 3 and curRow 2, curRow
        ''' becomes 3, is set back to 2, and 0 is returned.
        ''' </summary>
        Public Function moveNext() As Integer
            curRow += 1
            If curRow >= maxRow Then
                curRow = maxRow - 1
                Return 0
            End If
            Return -1
        End Function
    End Class
    ''' <summary>
    ''' One column's saved layout; frozen, readmk and visible hold -1 for True and 0 for False, as
    ''' gridgetTable writes them.
    ''' </summary>
    Public Class gridAttrItemCls
        Public fldid As String
        Public head As String
        Public width As Integer
        Public frozen As Integer
        Public readmk As Integer
        Public visible As Integer
        Public cellStyle As DataGridViewCellStyle
    End Class
    ''' <summary>
    ''' Pairs a saved column layout with a DataTable whose columns carry the grid column names.
    ''' </summary>
    Public Class gridAttrCls
        Public tableid As String
        Public table As DataTable
        Public attr() As gridAttrItemCls
    End Class
    ''' <summary>
    ''' Snapshots each column's name, header, width, flags and default style, and adds a same-named
    ''' column to a new DataTable. It then removes every column from the grid; gridSetAttr reapplies
    ''' such a layout.
    ''' </summary>
    Public Shared Function gridgetTable(ByRef lGridView As DataGridView, ByVal lTableId As String) As gridAttrCls
        Dim lattr As New gridAttrCls
        Dim lColumn As DataGridViewColumn
        Dim i As Integer
        Dim xnumber As Integer
        xnumber = lGridView.Columns.Count
        ' ReDim bounds are inclusive, so attr gets Columns.Count + 1 slots and the last one stays
        ' Nothing.
        ReDim lattr.attr(xnumber)
        lattr.tableid = lTableId
        lattr.table = New DataTable(lTableId)
        For i = 0 To xnumber - 1
            lColumn = lGridView.Columns(i)
            lattr.attr(i) = New gridAttrItemCls
            lattr.attr(i).fldid = lColumn.Name
            lattr.attr(i).head = lColumn.HeaderText
            lattr.attr(i).width = lColumn.Width
            ' IIf maps True to -1, matching VB's numeric value of True.
            lattr.attr(i).frozen = IIf(lColumn.Frozen, -1, 0)
            lattr.attr(i).readmk = IIf(lColumn.ReadOnly, -1, 0)
            lattr.attr(i).visible = IIf(lColumn.Visible, -1, 0)
            lattr.attr(i).cellStyle = lColumn.DefaultCellStyle
            lattr.table.Columns.Add(lColumn.Name)
            lColumn = Nothing
        Next i
        ' Clearing has to follow the loop, because the loop reads Columns(i).
        lGridView.Columns.Clear()
        Return lattr
    End Function
    ''' <summary>
    ''' Applies attr(i) to column i for each column the grid has at that moment, so attr needs at
    ''' least that many entries; any nonzero flag counts as True. The DataTable is bound only after
    ''' the layout is applied.
    ''' </summary>
    Public Shared Sub gridSetAttr(ByRef lGridView As DataGridView, ByVal lattr As gridAttrCls)
        Dim lColumn As DataGridViewColumn
        Dim i As Integer
        For i = 0 To lGridView.Columns.Count - 1
            lColumn = lGridView.Columns(i)
            lColumn.Name = lattr.attr(i).fldid
            lColumn.HeaderText = lattr.attr(i).head
            lColumn.Width = lattr.attr(i).width
            lColumn.Frozen = IIf(lattr.attr(i).frozen = 0, False, True)
            lColumn.ReadOnly = IIf(lattr.attr(i).readmk = 0, False, True)
            lColumn.Visible = IIf(lattr.attr(i).visible = 0, False, True)
            lColumn.DefaultCellStyle = lattr.attr(i).cellStyle
        Next i
        lGridView.DataSource = lattr.table
    End Sub
    ''' <summary>
    ''' The Integer flags convert implicitly to the Boolean properties, so any nonzero value means
    ''' True.
    ''' </summary>
    Public Shared Sub gridSetColumn(ByRef lGridView As DataGridView, ByVal lcolidx As Integer, ByVal lHead As String, ByVal lWidth As Integer, ByVal lForzen As Integer, ByVal lreadOnly As Integer, ByVal lVisible As Integer)
        Dim lColumn As DataGridViewColumn
        lColumn = lGridView.Columns(lcolidx)
        lColumn.HeaderText = lHead
        lColumn.ReadOnly = lreadOnly
        lColumn.Width = lWidth
        lColumn.Frozen = lForzen
        lColumn.Visible = lVisible
    End Sub
    ''' <summary>
    ''' Sets the base properties first, then edits the column's default style. An align of 1 gives
    ''' TopRight, 2 gives TopCenter, and any other value keeps the current alignment; both colors
    ''' are always overwritten.
    ''' </summary>
    Public Shared Sub gridSetColumn(ByRef lGridView As DataGridView, ByVal lcolidx As Integer, ByVal lHead As String, ByVal lWidth As Integer, ByVal lForzen As Integer, ByVal lreadOnly As Integer, ByVal lVisible As Integer, ByVal lAlign As Integer, ByVal lForeColor As System.Drawing.Color, ByVal lBackColor As System.Drawing.Color)
        gridSetColumn(lGridView, lcolidx, lHead, lWidth, lForzen, lreadOnly, lVisible)
        Dim lStyle As DataGridViewCellStyle

        lStyle = lGridView.Columns(lcolidx).DefaultCellStyle
        If lAlign = 1 Then
            lStyle.Alignment = DataGridViewContentAlignment.TopRight
        ElseIf lAlign = 2 Then
            lStyle.Alignment = DataGridViewContentAlignment.TopCenter
        End If
        lStyle.ForeColor = lForeColor
        lStyle.BackColor = lBackColor
        lGridView.Columns(lcolidx).DefaultCellStyle = lStyle
    End Sub
    ''' <summary>
    ''' An lKind of 1 or less sets the cell's text color, anything above 1 its background; the cell
    ''' is found by row index and column name.
    ''' </summary>
    Public Shared Sub gridSetColor(ByRef lGridView As DataGridView, ByVal lKind As Integer, ByVal lRowIdx As Integer, ByVal lcolName As String, ByVal lColor As Color)
        If lKind <= 1 Then
            lGridView.Rows.Item(lRowIdx).Cells.Item(lcolName).Style.ForeColor = lColor
        Else
            lGridView.Rows.Item(lRowIdx).Cells.Item(lcolName).Style.BackColor = lColor
        End If
    End Sub
    ''' <summary>
    ''' Replaces the combo column's items with whatever array comCode.genCodeAry returns for lMode.
    ''' </summary>
    Public Shared Sub setGridCombo(ByVal lMode As Integer, ByVal lObj As DataGridViewComboBoxColumn)
        lObj.Items.Clear()
        lObj.Items.AddRange(comCode.genCodeAry(lMode))
    End Sub
    ''' <summary>
    ''' Wraps one row index as a single-entry cursor; the array has two slots, but maxRow 1 limits
    ''' getIndex to the first.
    ''' </summary>
    Public Shared Function gridGetSelect(ByVal lcurRow As Integer) As selRowCls
        Dim rowSel As New selRowCls
        ReDim rowSel.row(1)
        rowSel.row(0) = lcurRow
        rowSel.maxRow = 1
        Return rowSel
    End Function
    ''' <summary>
    ''' Returns 0 when there is no current row, which callers cannot tell apart from the first row;
    ''' On Error Resume Next suppresses runtime errors here.
    ''' </summary>
    Public Shared Function gridgetCurRow(ByVal lGridView As DataGridView) As Integer
        On Error Resume Next
        If lGridView.CurrentRow Is Nothing Then
            Return 0
        End If
        Return lGridView.CurrentRow.Index
    End Function
    ''' <summary>
    ''' Builds a cursor over every row index from 0 to RowCount-1, and RowCount includes the new-row
    ''' placeholder when AllowUserToAddRows is on. On an empty grid maxRow stays 0, so getIndex
    ''' returns -1 at once.
    ''' </summary>
    Public Shared Function gridGetSelectAll(ByVal lGridView As DataGridView) As selRowCls
        Dim rowSel As New selRowCls
        Dim i As Integer
        ReDim rowSel.row(lGridView.RowCount)
        ' Commits any cell still being edited before the rows are read.
        lGridView.EndEdit()
        If lGridView.RowCount > 0 Then
            For i = 0 To lGridView.RowCount - 1
                rowSel.row(i) = i
            Next i
            rowSel.maxRow = lGridView.RowCount
        End If
        Return rowSel
    End Function
    Public Shared Sub gridSetSelectAll(ByVal lGridView As DataGridView)
        Dim i As Integer

        For i = 0 To lGridView.RowCount - 1
            lGridView.Rows(i).Selected = True
        Next i
    End Sub
    ''' <summary>
    ''' Returns the distinct row indices of the selection, sorted. It uses whole selected rows when
    ''' there are any, otherwise the rows of the selected cells. With nothing selected, both
    ''' branches leave an empty array and maxRow 0.
    ''' </summary>
    Public Shared Function gridGetSelect(ByVal lGridView As DataGridView) As selRowCls
        Dim rowSel As New selRowCls
        Dim i As Integer
        Dim lStr As String
        Dim efs As Integer
        lGridView.EndEdit()
        If lGridView.SelectedRows.Count > 0 Then
            rowSel.maxRow = lGridView.SelectedRows.Count
            ReDim rowSel.row(rowSel.maxRow - 1)
            For i = 0 To rowSel.maxRow - 1
                rowSel.row(i) = lGridView.SelectedRows.Item(i).Index
            Next i
        Else
            ' Sized for one row per selected cell, then trimmed to efs after the loop.
            ReDim rowSel.row(lGridView.SelectedCells.Count - 1)
            ' lStr records the rows already seen as ",4,7,"; searching for ",n," with both commas
            ' keeps row 3 from matching inside 13. For example, cells in rows 4, 7 and 4 give efs
            ' 2 and row = {4, 7}.
            lStr = ","
            efs = 0
            For i = 0 To lGridView.SelectedCells.Count - 1
                If InStr(lStr, "," & Format(lGridView.SelectedCells.Item(i).RowIndex, "") & ",") = 0 Then
                    lStr = lStr + Format(lGridView.SelectedCells.Item(i).RowIndex, "") & ","
                    rowSel.row(efs) = lGridView.SelectedCells.Item(i).RowIndex
                    efs = efs + 1
                End If
            Next i
            rowSel.maxRow = efs
            ReDim Preserve rowSel.row(efs - 1)
        End If
        ' Selection order follows the user's clicks, so sorting restores ascending row order.
        Array.Sort(rowSel.row)
        Return rowSel
    End Function
    Public Shared Sub gridClear(ByRef lGridView As DataGridView)
        lGridView.Rows.Clear()
    End Sub


    ''' <summary>
    ''' Undoes the escapes getGridFormat writes: #q@ back to !, #p@ to }, #m@ to $$ and #b@ to |.
    ''' </summary>
    Private Shared Function deEscape(ByVal lStr As String) As String
        Return lStr.Replace("#q@", "!").Replace("#p@", "}").Replace("#m@", "$$").Replace("#b@", "|")
    End Function

    ''' <summary>
    ''' Pads the list with empty strings until index is a valid position in it.
    ''' </summary>
    Private Shared Sub EnsureListSize(list As List(Of String), index As Integer)
        While list.Count <= index
            list.Add(String.Empty)
        End While
    End Sub

    ''' <summary>
    ''' Parses getGridFormat text into a 2-D array instead of a grid. Below 99, each row starts with
    ''' 10 empty cells and the width is at least 33; otherwise rows start empty and the width is at
    ''' least 11. The array is (rows+1) by (widest row+1) because VB bounds are inclusive, and empty
    ''' input gives a 1 by 1 array.
    ''' </summary>
    Public Shared Function setArrayDeFormat(ByVal lIdx As Integer, ByVal lStr As String) As String(,)
        If String.IsNullOrEmpty(lStr) Then Return New String(0, 0) {}

        Dim rowList As New List(Of String())()
        Dim currentRowCells As New List(Of String)()
        Dim sb As New System.Text.StringBuilder(256)
        Dim preFill As Integer = If(lIdx < 99, 10, 0)
        Dim minWidth As Integer = If(lIdx < 99, 32, 10)
        For i As Integer = 0 To preFill - 1
            currentRowCells.Add("")
        Next

        Dim len As Integer = lStr.Length
        Dim maxFoundCols As Integer = minWidth

        For k As Integer = 0 To len - 1
            Dim c As Char = lStr(k)
            ' Example with lIdx 5 and "K$$a|b!": "K" lands in cell 5 at the $$, "a" and "b" are
            ' appended as cells 10 and 11 after the ten pre-filled ones, and "!" closes a 12-cell
            ' row. The result is a 2 by 33 array.
            Select Case c
                Case "$"c
                    ' Only a double $ ends the key; a lone $ stays in the text. The key goes to
                    ' index lIdx itself, padding the row if it is shorter, and k skips the second
                    ' $.
                    If k + 1 < len AndAlso lStr(k + 1) = "$"c Then
                        Dim cellValue As String = deEscape(sb.ToString().TrimEnd())
                        While currentRowCells.Count <= lIdx
                            currentRowCells.Add("")
                        End While
                        currentRowCells(lIdx) = cellValue
                        sb.Clear()
                        k += 1
                    Else
                        sb.Append(c)
                    End If

                ' Either cell mark closes the cell, and TrimEnd drops the space that getGridFormat
                ' writes before each mark.
                Case "|"c, "}"c
                    currentRowCells.Add(deEscape(sb.ToString().TrimEnd()))
                    sb.Clear()

                ' At a row end, the pending text becomes the last cell, so "a } !" yields "a" plus
                ' one empty cell. The row is then stored, the widest count is tracked and a fresh,
                ' pre-filled row begins.
                Case "!"c
                    currentRowCells.Add(deEscape(sb.ToString().TrimEnd()))
                    rowList.Add(currentRowCells.ToArray())
                    If currentRowCells.Count > maxFoundCols Then maxFoundCols = currentRowCells.Count
                    currentRowCells.Clear()
                    For z As Integer = 0 To preFill - 1
                        currentRowCells.Add("")
                    Next
                    sb.Clear()

                Case Else
                    sb.Append(c)
            End Select
        Next

        ' Text after the last ! still forms a row when it holds any cell or pending characters; a
        ' string that ends in ! adds nothing here.
        If currentRowCells.Count > preFill OrElse sb.Length > 0 Then
            currentRowCells.Add(deEscape(sb.ToString().TrimEnd()))
            rowList.Add(currentRowCells.ToArray())
            If currentRowCells.Count > maxFoundCols Then maxFoundCols = currentRowCells.Count
        End If

        Dim finalRowCount As Integer = rowList.Count
        ' Cells that no row reaches stay Nothing rather than empty strings.
        Dim res(finalRowCount, maxFoundCols) As String
        For r As Integer = 0 To finalRowCount - 1
            Dim rowData As String() = rowList(r)
            For c As Integer = 0 To rowData.Length - 1
                If c <= maxFoundCols Then
                    res(r, c) = rowData(c)
                End If
            Next
        Next

        Return res
    End Function
    ''' <summary>
    ''' Loads getGridFormat text into an unbound grid; empty text only clears the rows, ignoring any
    ''' errors. Otherwise every row is parsed into dataCache first, then the grid is sized once and
    ''' the values are written through setCell between readBegin and readEnd. readEnd runs in
    ''' Finally even when parsing fails, and errors are only written to the console.
    ''' </summary>
    Public Shared Sub setGridDeFormat(ByVal lIdx As Integer, ByVal lGrid As DataGridView, ByVal lStr As String)
        If String.IsNullOrEmpty(lStr) Then
            Try
                lGrid.Rows.Clear()
            Catch ex As Exception
            End Try
            Try
                If lGrid.RowCount > 0 Then
                    lGrid.RowCount = 0
                End If
            Catch ex As Exception
            End Try
            Return
        End If

        ' destColIndex keeps the caller's lIdx, because lIdx itself is shifted below.
        Dim destColIndex As Integer = lIdx
        Dim defaultGap As Integer = 0

        lGrid.readBegin()
        Try
            Dim colCount = lGrid.ColumnCount
            Dim isCombo = New Integer(colCount) {}
            For i As Integer = 0 To colCount - 1
                If TypeOf lGrid.Columns(i) Is DataGridViewComboBoxColumn Then
                    isCombo(i) = 1
                End If
            Next

            ' Below 99, data starts at column 9, the grid gets at least 33 columns and lIdx
            ' becomes 0-based, matching getGridFormat. From 99 up there is no gap, and lIdx is
            ' used unchanged.
            If lIdx < 99 Then
                defaultGap = 9
                If lGrid.ColumnCount < 33 Then
                    lGrid.ColumnCount = 33
                End If
                lIdx -= 1
            ElseIf lIdx < 999 Then
                defaultGap = 0
            End If

            ' Trailing row marks are trimmed so the split leaves no empty final row: "K$$a }b } !"
            ' becomes the single row "K$$a }b } ".
            Dim rowsString = lStr.TrimEnd("!"c).Split("!"c)
            Dim rowCount = rowsString.Length
            ' dataCache is sized before any parsing: 150 columns beyond the grid's count, at least
            ' 200 in all. Its last column is reserved for a key when lIdx is negative.
            Dim maxCol = Math.Max(lGrid.ColumnCount + 150, 200)
            Dim dataCache = New String(rowCount - 1, maxCol - 1) {}

            For i = 0 To rowCount - 1
                Dim rowString = rowsString(i)

                If String.IsNullOrEmpty(rowString) Then
                    Continue For
                End If

                Dim targetStr = rowString

                ' Text before the first $$ is the key and goes to column lIdx; when the caller
                ' passed 0 (now -1), it is parked in the spare last column. Only the text right
                ' after the first $$ is kept as cell data.
                If rowString.Contains("$$") Then
                    Dim parts = rowString.Split(New String() {"$$"}, StringSplitOptions.None)
                    Dim exgValue = deEscape(parts(0))
                    If lIdx >= 0 Then
                        dataCache(i, lIdx) = exgValue
                    Else
                        dataCache(i, maxCol - 1) = exgValue
                    End If
                    If parts.Length > 1 Then
                        targetStr = parts(1)
                    Else
                        targetStr = ""
                    End If
                End If

                ' Cells fill from defaultGap onward. With a gap of 9, "a }b } " puts "a" at 9, "b"
                ' at 10 and an empty string at 11, and the grid widens whenever a cell lands past
                ' its last column.
                Dim cells = targetStr.Split("|"c, "}"c)
                Dim currentCol = defaultGap

                For k = 0 To cells.Length - 1
                    Dim val = cells(k).TrimEnd()
                    ' Same unescaping as deEscape, skipped when the text has no #.
                    If val.Contains("#") Then
                        val = val.Replace("#q@", "!").Replace("#p@", "}").Replace("#m@", "$$").Replace("#b@", "|")
                    End If
                    dataCache(i, currentCol) = val
                    If currentCol >= lGrid.ColumnCount Then
                        lGrid.ColumnCount = currentCol + 1
                    End If
                    currentCol += 1
                Next
            Next

            ' 允許新增列的表格: 新增列不佔資料列
            lGrid.RowCount = rowCount + If(lGrid.AllowUserToAddRows, 1, 0)

            ' Every grid column is written for every row, with Nothing turned into an empty
            ' string, so earlier values are always overwritten.
            For r = 0 To rowCount - 1
                For c = 0 To lGrid.ColumnCount - 1
                    Dim v = If(dataCache(r, c), "")
                    lGrid.setCell(r, c, v)
                Next
                ' Only when the caller passed 0 in the below-99 layout: the parked key is written
                ' to column 0.
                If destColIndex = 0 AndAlso lIdx < 0 Then
                    Dim v0 = If(dataCache(r, maxCol - 1), "")
                    lGrid.setCell(r, destColIndex, v0)
                End If
            Next
        Catch ex As Exception
            Console.WriteLine("Parsing Error: " & ex.Message)
        Finally
            lGrid.readEnd()
        End Try
    End Sub

    ''' <summary>
    ''' Serialises the data rows to text. Below 99, only rows whose column 9 has text are written,
    ''' each as the key from column lIdx, then "$$", then columns 9 up to the last non-empty one.
    ''' From 99 up, each row is columns 0 up to the last non-empty one, with no key. Each cell is
    ''' followed by " }" and each row by " !".
    ''' </summary>
    Public Shared Function getGridFormat(ByVal lIdx As Integer, lGrid As DataGridView) As String
        Dim rStr1 As New System.Text.StringBuilder(lGrid.RowCount * 100 + 512)
        Dim rStr2 As New System.Text.StringBuilder(512)
        Dim v As String
        Dim zz As Integer
        Dim fIdx As Integer
        Dim i As Integer
        Dim vbi As Integer
        Dim maxRow As Integer
        maxRow = lGrid.RowCount - 1

        Dim k As Integer
        Dim isCombo() As Integer
        ' isCombo marks check box columns as 1 and combo columns as 2; only 1 changes how a value
        ' is written.
        ReDim isCombo(lGrid.ColumnCount + 1)
        Dim row As DataGridViewRow

        ' Below 99, lIdx is a 1-based key column and becomes 0-based here; it is never less than
        ' 0.
        If lIdx < 99 Then lIdx -= 1
        If lIdx < 0 Then lIdx = 0
        ' After a runtime error, a message box shows the description and Resume Next continues
        ' with the statement after the failing one.
        On Error GoTo err
        k = lGrid.ColumnCount - 1
        For i = 0 To k
            Dim col As DataGridViewColumn = lGrid.Columns(i)
            Dim cellType As Type = col.CellType
            If GetType(System.Windows.Forms.DataGridViewCheckBoxCell).IsAssignableFrom(cellType) Then
                isCombo(i) = 1
            ElseIf GetType(System.Windows.Forms.DataGridViewComboBoxCell).IsAssignableFrom(cellType) Then
                isCombo(i) = 2
            End If
        Next

        ' The placeholder for adding rows is the last row, so it is left out.
        If lGrid.AllowUserToAddRows Then
            maxRow = lGrid.RowCount - 2
        End If
        rStr1.Clear()
        For vbi = 0 To maxRow
            row = lGrid.Rows(vbi)
            If lIdx < 99 Then
                If lGrid.ColumnCount > 9 Then
                    If Len(row.Cells(9).Value) > 0 Then
                        v = RTrim(row.Cells(lIdx).Value)
                        ' Escapes the separators: "!" ends a row, "}" or "|" ends a cell and "$$"
                        ' ends the key, so "a!b" is stored as "a#q@b". setGridDeFormat turns these
                        ' back.
                        v = v.Replace("!", "#q@").Replace("}", "#p@").Replace("$$", "#m@").Replace("|", "#b@")
                        rStr1.Append(v).Append("$$")
                        fIdx = 0
                        rStr2.Clear()
                        ' Scanning from the last column down, fIdx turns -1 at the first non-empty
                        ' cell; after that every cell is kept, even an empty one, so only trailing
                        ' empties are dropped. For example, columns 9 to 12 holding "a", "", "b",
                        ' "" give "a } }b }".
                        For zz = k To 9 Step -1
                            ' DBNull cells are replaced with "" in the grid itself before they are
                            ' read.
                            If IsDBNull(row.Cells(zz).Value) Then row.Cells(zz).Value = ""
                            If fIdx = -1 OrElse Len(RTrim(row.Cells(zz).Value)) > 0 Then
                                ' A check box value is written as -1 when it is numerically
                                ' nonzero or the text TRUE, and as 0 otherwise.
                                If isCombo(zz) = 1 Then
                                    If Val(row.Cells(zz).Value) <> 0 Then
                                        v = "-1"
                                    Else
                                        Select Case UCase(Trim(row.Cells(zz).Value))
                                            Case "TRUE"
                                                v = "-1"
                                            Case Else
                                                v = "0"
                                        End Select
                                    End If
                                Else
                                    v = RTrim(row.Cells(zz).Value)
                                    v = v.Replace("!", "#q@").Replace("}", "#p@").Replace("$$", "#m@").Replace("|", "#b@")
                                End If
                                rStr2.Insert(0, v & " }")
                                fIdx = -1

                            End If
                        Next zz
                        rStr1.Append(rStr2).Append(" !")
                    End If
                End If
            Else
                fIdx = 0
                rStr2.Clear()
                ' Same backward scan as above, over all columns down to 0.
                For zz = k To 0 Step -1
                    If IsDBNull(row.Cells(zz).Value) Then row.Cells(zz).Value = ""
                    If fIdx = -1 OrElse Len(RTrim(row.Cells(zz).Value)) > 0 Then
                        If isCombo(zz) = 1 Then
                            If Val(row.Cells(zz).Value) <> 0 Then
                                v = "-1"
                            Else
                                Select Case UCase(Trim(row.Cells(zz).Value))
                                    Case "TRUE"
                                        v = "-1"
                                    Case Else
                                        v = "0"
                                End Select
                            End If
                        Else
                            v = RTrim(row.Cells(zz).Value)
                            v = v.Replace("!", "#q@").Replace("}", "#p@").Replace("$$", "#m@").Replace("|", "#b@")
                        End If
                        rStr2.Insert(0, v & " }")
                        fIdx = -1
                    End If
                Next zz
                rStr1.Append(rStr2).Append(" !")
            End If
            row = Nothing
        Next vbi
        Return rStr1.ToString()

' Reached only through On Error, since the Return above ends the normal path.
err:
        MsgBox(Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' Copies cell values only, cell by cell. The new-row flag is copied before the counts are set,
    ''' and RowCount includes the placeholder row when that flag is on.
    ''' </summary>
    Public Shared Sub copyGrid(ByRef lSouGrid As DataGridView, ByRef lDestGrid As DataGridView)
        Dim i, j As Integer
        lDestGrid.readBegin()
        lDestGrid.AllowUserToAddRows = lSouGrid.AllowUserToAddRows
        lDestGrid.RowCount = lSouGrid.RowCount
        lDestGrid.ColumnCount = lSouGrid.ColumnCount
        For i = 0 To lSouGrid.RowCount - 1
            For j = 0 To lSouGrid.ColumnCount - 1
                lDestGrid.Rows(i).Cells(j).Value = lSouGrid.Rows(i).Cells(j).Value
            Next j
        Next i
        lDestGrid.readEnd()
    End Sub

    ''' <summary>
    ''' Copies either the whole grid (lKind 0) or the selected cells into lDestGrid; a nonzero
    ''' lRotat swaps rows and columns. A selection is widened to every pair of its distinct rows and
    ''' columns, so cells (1,2) and (3,5) give rows {1,3} by columns {2,5}, including (1,5) and
    ''' (3,2).
    ''' </summary>
    Public Shared Sub copySelGrid(ByVal lKind As Integer, ByVal lRotat As Integer, ByRef lSouGrid As DataGridView, ByRef lDestGrid As DataGridView)
        Dim i, j As Integer
        Dim rowArray() As Integer
        Dim colArray() As Integer
        Dim destRowCount As Integer
        Dim destColCount As Integer
        lDestGrid.AllowUserToAddRows = lSouGrid.AllowUserToAddRows
        If lKind = 0 Then
            destRowCount = lSouGrid.RowCount
            destColCount = lSouGrid.ColumnCount
            ' One spare slot; both arrays are trimmed to the counts actually used after the
            ' branch.
            ReDim rowArray(destRowCount)
            ReDim colArray(destColCount)
            For i = 0 To destRowCount - 1
                rowArray(i) = i
            Next i

            For i = 0 To destColCount - 1
                colArray(i) = i
            Next i

        Else
            destRowCount = 0
            destColCount = 0
            Dim col1 As Collection
            Dim col2 As Collection
            col1 = New Collection
            col2 = New Collection
            ReDim rowArray(lSouGrid.RowCount)
            ReDim colArray(lSouGrid.ColumnCount)
            ' Collections keyed by the index text keep each row and each column only once.
            For i = 0 To lSouGrid.SelectedCells.Count - 1
                If Not col1.Contains(lSouGrid.SelectedCells.Item(i).RowIndex) Then
                    col1.Add(lSouGrid.SelectedCells.Item(i).RowIndex, CStr(lSouGrid.SelectedCells.Item(i).RowIndex))
                    rowArray(destRowCount) = lSouGrid.SelectedCells.Item(i).RowIndex
                    destRowCount = destRowCount + 1
                End If
                If Not col2.Contains(lSouGrid.SelectedCells.Item(i).ColumnIndex) Then
                    col2.Add(lSouGrid.SelectedCells.Item(i).ColumnIndex, CStr(lSouGrid.SelectedCells.Item(i).ColumnIndex))
                    colArray(destColCount) = lSouGrid.SelectedCells.Item(i).ColumnIndex
                    destColCount = destColCount + 1
                End If
            Next i
        End If
        ReDim Preserve rowArray(destRowCount - 1)
        ReDim Preserve colArray(destColCount - 1)
        ' Sorting restores grid order, since selection order follows the user.
        Array.Sort(rowArray)
        Array.Sort(colArray)
        lDestGrid.readBegin()
        If lRotat = 0 Then
            lDestGrid.RowCount = destRowCount
            lDestGrid.ColumnCount = destColCount
            For i = 0 To destRowCount - 1
                Dim lDestRow As DataGridViewRow
                lDestRow = lDestGrid.Rows(i)
                ' Each header is taken from the source header when it has text, else from the
                ' value at the first copied column (for rows) or the first copied row (for
                ' columns).
                If Len(lSouGrid.Rows(rowArray(i)).HeaderCell.Value) > 0 Then
                    lDestRow.HeaderCell.Value = lSouGrid.Rows(rowArray(i)).HeaderCell.Value
                Else
                    lDestRow.HeaderCell.Value = lSouGrid.Rows(rowArray(i)).Cells(colArray(0)).Value
                End If
                For j = 0 To destColCount - 1
                    lDestRow.Cells(j).Value = lSouGrid.Rows(rowArray(i)).Cells(colArray(j)).Value
                Next j
                lDestRow = Nothing
            Next i
            For j = 0 To destColCount - 1
                If Len(lSouGrid.Columns(colArray(j)).HeaderCell.Value) > 0 Then
                    lDestGrid.Columns(j).HeaderCell.Value = lSouGrid.Columns(colArray(j)).HeaderCell.Value
                Else
                    lDestGrid.Columns(j).HeaderCell.Value = lSouGrid.Rows(rowArray(0)).Cells(colArray(j)).Value
                End If
            Next j
        Else
            ' Rotated: source columns become destination rows, and source rows become destination
            ' columns.
            lDestGrid.RowCount = destColCount
            lDestGrid.ColumnCount = destRowCount
            For i = 0 To destRowCount - 1
                If Len(lSouGrid.Rows(rowArray(i)).HeaderCell.Value) > 0 Then
                    lDestGrid.Columns(i).HeaderCell.Value = lSouGrid.Rows(rowArray(i)).HeaderCell.Value
                Else
                    lDestGrid.Columns(i).HeaderCell.Value = lSouGrid.Rows(rowArray(i)).Cells(colArray(0)).Value
                End If
                For j = 0 To destColCount - 1
                    lDestGrid.Rows(j).Cells(i).Value = lSouGrid.Rows(rowArray(i)).Cells(colArray(j)).Value
                Next j
            Next i
            For j = 0 To destColCount - 1
                If Len(lSouGrid.Columns(colArray(j)).HeaderCell.Value) > 0 Then
                    lDestGrid.Rows(j).HeaderCell.Value = lSouGrid.Columns(colArray(j)).HeaderCell.Value
                Else
                    lDestGrid.Rows(j).HeaderCell.Value = lSouGrid.Rows(rowArray(0)).Cells(colArray(j)).Value
                End If
            Next j
        End If
        lDestGrid.readEnd()
    End Sub

End Class
