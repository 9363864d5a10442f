' Extends the WinForms grid with keyboard editing shortcuts, search and replace, value setters
' that coerce combo and checkbox cells, and report output as text print, CSV, Excel and HTML
' charts. The KeyDown handler passes keys to dataGridKeyDown. That method then routes to paste,
' copy, clear, sum, search, or row and column insert, delete and move, depending on rowMark. Bulk
' loads are bracketed by readBegin and readEnd or readEnd2. These save sizing modes in gDefVal and
' scroll positions in gDefPos, and readBreak refreshes the display between them. External ComboBox
' controls registered with addCombo are kept over the current row by moveComboItem, driven by the
' cell-enter, scroll and visibility events. Option Compare Text makes plain string = comparisons
' in this file ignore letter case.
Option Compare Text
Option Explicit On
Option Strict Off

Public Class DataGridView
    Inherits System.Windows.Forms.DataGridView
    ''' <summary>
    ''' Shared by every instance: GotFocus, MouseClick and DragOver each store the grid that raised
    ''' them, so other code can reach the last active grid.
    ''' </summary>
    Public Shared curGrid As DataGridView
    ''' <summary>
    ''' Row-editing mode read by dataGridKeyDown: 1 lets Insert, Delete, Up and Down act on whole
    ''' rows, and 2 lets Insert and Delete add or remove columns. Any value above 0 also lets Insert
    ''' run when there is no current cell.
    ''' </summary>
    Public rowMark As Integer = 0
    ''' <summary>
    ''' Gates row numbering: autoHead and the LostFocus renumbering run only when this is above 0. A
    ''' positive value also puts the row-header column into Print and PrintExcel output.
    ''' </summary>
    Public rowHead As Integer = 1

    ''' <summary>
    ''' Drag mode: 1 to 9 makes a left mouse-down start a drag of row indexes, 10 gives a Copy
    ''' effect and 11 a Move effect on drag-over. setDropMode turns AllowDrop on for 10 to 99.
    ''' </summary>
    Public dropMark As Integer = 0
    Public prvHeadRow As Integer = 0
    ''' <summary>
    ''' Excel helper; PrintExcel creates it only when Nothing, while PrintExcelSP always replaces it
    ''' with a new instance.
    ''' </summary>
    Public xlsObj As comExcel

    ''' <summary>
    ''' Print creates this on first use when Nothing; defPrintShow always replaces it.
    ''' </summary>
    Public gGridPrt As sysPrint

    ''' <summary>
    ''' Output alignment per column, indexed by column index plus one because slot 0 is the row
    ''' header. 0 means unset, so Print falls back to the column or cell style; 2 is stored for
    ''' right-aligned columns.
    ''' </summary>
    Public gAlign() As Integer
    '------------------------------------------------------------
    ' 報表建立設定
    '------------------------------------------------------------
    Public gCellEdit() As Integer
    ''' <summary>
    ''' Also acts as the "already sized" flag for gCellEdit: once nonzero, setCellInit no longer
    ''' resizes the array, so its length stays at the column count of the first call plus two.
    ''' </summary>
    Public gCellCnt As Integer = 0
    '-------------報表轉出時計數--------
    Public gProcRow As Integer = 0

    Public gGridValue() As Object

    ''' <summary>
    ''' Slot 0 flags that the defaults were captured. Slots 1 to 4 hold the autosize-columns,
    ''' autosize-rows, column-header-height and row-header-width modes that readBegin saves once and
    ''' readEnd or readEnd2 restore.
    ''' </summary>
    Public gDefVal(5) As Integer
    ''' <summary>
    ''' Slots 1 and 2 hold the first displayed row and column saved by readBegin for readEnd and
    ''' readEnd2 to scroll back to.
    ''' </summary>
    Public gDefPos(2) As Integer

    ''' <summary>
    ''' Tick deadline used by readBreak(lRow) so refreshes during a load happen at most once per two
    ''' tickBase intervals.
    ''' </summary>
    Public readTime As Long
    ''' <summary>
    ''' Pointer position of the last MouseClick, in grid client coordinates.
    ''' </summary>
    Public curX, curY As Integer

    ''' <summary>
    ''' Path of the file written by the most recent PrintExcel, PrintExcelSP or PrintSWF call.
    ''' </summary>
    Public printFileName As String
    ''' <summary>
    ''' Chooses between the two PrintInit overloads in Print; 0 uses the overload without the
    ''' leading 0 argument.
    ''' </summary>
    Public gPrintShow As Integer = 0
    '------------------------------------------------------------
    ' grid 座標操作
    '------------------------------------------------------------
    Public gBaseX As Integer = 0
    ''' <summary>
    ''' Offset of the grid inside its parent, added to cell rectangles to place overlay combos.
    ''' Combos therefore line up only when they share the grid's parent container.
    ''' </summary>
    Public gBaseY As Integer = 0
    ''' <summary>
    ''' 0 means gBaseX and gBaseY must be recomputed by setGridPos before combos are moved; Resize
    ''' clears it.
    ''' </summary>
    Public gBaseMk As Integer = 0

    Public gComboMk As Integer = 0
    ''' <summary>
    ''' Row that the overlay combos currently sit on and write back to in setComboItem.
    ''' </summary>
    Public gComboRow As Integer = 0
    ''' <summary>
    ''' Overlay combos registered by addCombo with their grid column and mark. Slots 0 to
    ''' gComboCnt-1 are in use, and each array has 21 slots.
    ''' </summary>
    Public gComboObj(20) As ComboBox
    Public gComboCol(20) As Integer
    Public gComboMark(20) As Integer
    Public gComboCnt As Integer

    ''' <summary>
    ''' Nonzero adds column headers, and for Ctrl+C also row headers, to text copied with Ctrl+C or
    ''' Ctrl+D.
    ''' </summary>
    Public gCopyHeader As Integer

    '----datafiller前一筆的資料
    Public gPrvCol, gPrvRow As Integer
    Public gPrvColor As Color
    ''' <summary>
    ''' 1 between CellBeginEdit and CellEndEdit, so LostFocus does not renumber rows while a cell
    ''' editor is open.
    ''' </summary>
    Private gCurEditMode As Integer
    ''' <summary>
    ''' Tick and row count of the last LostFocus pass, used to skip renumbering when nothing changed
    ''' or too little time has passed.
    ''' </summary>
    Private gCurEditTime As Long
    Private gCurEditRow As Integer
    '----------------------------
    Private gGridWord As String = ""
    Private gGridRepl As String = ""
    ''' <summary>
    ''' Position of the last hit for find-next. Column -1 means the next search starts at the first
    ''' cell of the row.
    ''' </summary>
    Private gGridCurRow, gGridCurCol As Integer


#Region "編輯設定"
    ''' <summary>
    ''' Only values 10 to 99 switch AllowDrop on; other values leave AllowDrop as it was.
    ''' </summary>
    Public Sub setDropMode(ByVal lMark As Integer)
        dropMark = lMark
        Select Case dropMark
            Case 10 To 99
                Me.AllowDrop = True
        End Select
    End Sub
    ''' <summary>
    ''' Turning clipboard copy mode off makes dataGridKeyDown handle Ctrl+C, X and V itself; while
    ''' the mode is on, those keys are left to the base grid. A nonzero mode also sets ImeMode to
    ''' NoControl.
    ''' </summary>
    Public Sub setRowEdit(ByVal lMark As Integer)
        rowMark = lMark
        Me.ClipboardCopyMode = DataGridViewClipboardCopyMode.Disable
        '---lmark <> 0 不可以用中文輸入-----------
        If Not lMark = 0 Then
            Me.ImeMode = ImeMode.NoControl
        End If
    End Sub
    '----------------------------------------------------------------------------
    ' 表頭是否要自動加上行序號
    '   lKind :0.不顯示 1.顯示 2.滑鼠點選排序(唯relect過後才有效)
    '----------------------------------------------------------------------------
    Public Sub setHeadAttr(ByVal lKind As Integer)
        ' 0 hides numbering, 1 numbers rows via autoHead, 2 is described in the header comment.
        ' Clipboard copy mode is disabled here for the same reason as in setRowEdit.
        rowHead = lKind
        Me.ClipboardCopyMode = DataGridViewClipboardCopyMode.Disable
    End Sub


    ''' <summary>
    ''' Any lKind above 0 marks column lCol as editable through the right-click InputBox in
    ''' MouseClick. lCol must be within the array sized by setCellInit.
    ''' </summary>
    Public Sub setCellEdit(ByVal lCol As Integer, ByVal lKind As Integer)
        setCellInit()
        gCellEdit(lCol) = lKind
    End Sub
    ''' <summary>
    ''' Sizes gCellEdit to the current column count plus two on the first call only; gCellCnt
    ''' records that it was done.
    ''' </summary>
    Public Sub setCellInit()
        If gCellCnt = 0 Then
            gCellCnt = Me.ColumnCount
            ReDim gCellEdit(gCellCnt + 1)
        End If
    End Sub
    ''' <summary>
    ''' Returns 0 when the current cell's column is flagged in gCellEdit and -1 when it is not
    ''' flagged, when there are no rows, or when no flags were set. Resume Next skips errors such as
    ''' a missing current cell, leaving both indexes at 0, so column 0's flag decides.
    ''' </summary>
    Public Function getCellEdit() As Integer
        On Error Resume Next
        If Me.RowCount <= 0 Then Return -1
        If gCellEdit Is Nothing Then Return -1
        Dim lRow As Integer = Me.CurrentCell.RowIndex
        Dim lCol As Integer = Me.CurrentCell.ColumnIndex
        If lRow >= 0 Then
            If lCol >= 0 Then
                If gCellEdit(lCol) > 0 Then
                    Return 0
                Else
                    Return -1
                End If
            End If
        End If
        Return 0
    End Function
#End Region

#Region "初始化副程式"

    ''' <summary>
    ''' Records this grid as the shared active grid.
    ''' </summary>
    Private Sub DataGridView_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        curGrid = Me

    End Sub
#Region "combo安排"
    ''' <summary>
    ''' Realigns the overlay combos when the grid becomes visible, since cell rectangles are not
    ''' known while it is hidden.
    ''' </summary>
    Private Sub DataGridView_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If gComboCnt > 0 Then
            If Me.Visible Then
                Call moveComboItem()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Moves the combos only when the row changes; column moves within one row leave them in place.
    ''' </summary>
    Private Sub DataGridView_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellEnter
        If gComboCnt > 0 Then
            If Not e.RowIndex = gComboRow Then
                Call moveComboItem(e.RowIndex)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Every scroll shifts cell rectangles, so combos are realigned; moveComboItem returns at once
    ''' when none are registered.
    ''' </summary>
    Private Sub DataGridView_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Me.Scroll
        Call moveComboItem()
    End Sub
    ''' <summary>
    ''' The grid's own position may have changed, so the cached base offset is invalidated and
    ''' recomputed on the next combo move.
    ''' </summary>
    Private Sub DataGridView_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        gBaseMk = 0
    End Sub
    Public Sub DataGridView_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellLeave
        If gComboCnt > 0 Then
            If Not e.RowIndex = gComboRow Then
                Call moveComboItem(e.RowIndex)
            End If
        End If
    End Sub
#End Region
    ''' <summary>
    ''' A right click on a column flagged by setCellEdit opens an InputBox prefilled with the
    ''' current value. The result goes through setCell, so combo and checkbox coercion applies. It
    ''' acts on CurrentCell; the pointer position is only stored in curX and curY.
    ''' </summary>
    Public Overridable Sub DataGridView_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        curGrid = Me
        curX = e.X
        curY = e.Y
        If Me.RowCount > 0 AndAlso e.Button = MouseButtons.Right Then
            Dim lRow As Integer = Me.CurrentCell.RowIndex
            Dim lCol As Integer = Me.CurrentCell.ColumnIndex
            setCellInit()
            If gCellEdit(lCol) > 0 AndAlso Not Rows(lRow).Cells(lCol).ReadOnly Then
                Dim lData As String = Rows(lRow).Cells(lCol).Value
                ' Cancelling the InputBox returns an empty string, which setCell writes as a blank
                ' value when it differs from the cell.
                lData = InputBox(lData, "請輸入", lData)
                setCell(lRow, lCol, lData)
            End If
        End If
    End Sub
    Private Sub DataGridView_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles Me.CellBeginEdit
        gCurEditMode = 1
    End Sub
    Private Sub DataGridView_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellEndEdit
        gCurEditMode = 0
    End Sub
    ''' <summary>
    ''' Renumbers row headers when focus leaves, if not editing, numbering is on and the grid is
    ''' enabled and visible. If the row count equals the last recorded count, nothing happens. If it
    ''' changed but fewer than two tickBase intervals have passed, only the new count and time are
    ''' recorded.
    ''' </summary>
    Private Sub DataGridView_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        If gCurEditMode = 0 AndAlso rowHead > 0 AndAlso Me.Enabled AndAlso Me.Visible Then
            If gCurEditRow = Me.Rows.Count Then Exit Sub
            If gCurEditTime = 0 OrElse gCurEditTime + comDB.tickBase + comDB.tickBase < Now.Ticks Then
                Call autoHead()
            End If
            gCurEditRow = Me.Rows.Count
            gCurEditTime = Now.Ticks
        End If
    End Sub
    ''' <summary>
    ''' Only the Up and Down row moves return 1, so only those set SuppressKeyPress.
    ''' </summary>
    Public Overridable Sub dataGridMe_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '----按Ctrl+X 要讓程式可以繼續執行 bypast User Input
        If Me.dataGridKeyDown(e.KeyCode, e.Control, e.Alt) = 1 Then
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>
    ''' Public so callers can replay keys. lControl and lAlt arrive as Booleans converted to Integer
    ''' under Option Strict Off (True becomes -1), so only a zero or nonzero test is meaningful.
    ''' Every path returns 0 except the row moves, which return 1.
    ''' </summary>
    Public Function dataGridKeyDown(ByVal lKeyCode As Integer, ByVal lControl As Integer, ByVal lAlt As Integer) As Integer
        Dim lInt, lIntr, lRow, lRow2, lCol, lCol2 As Integer
        Dim lData As String
        ' With a positive rowMark, Insert may run on a grid without a current cell, which lets an
        ' empty grid get its first row.
        If rowMark <= 0 OrElse lKeyCode <> Keys.Insert Then
            If Me.CurrentCell Is Nothing Then Return 0
        End If
        ' Long operations disable the grid to avoid repainting per cell. The Finally block
        ' restores this saved state even when Exit Function or an exception leaves the Try.
        Dim lSaveEnable As Boolean = Me.Enabled
        Try
            Me.SuspendLayout()

            '---當有設定clipboardcopy則不可使用ctrl+x -----
            If Not Me.ClipboardCopyMode = DataGridViewClipboardCopyMode.Disable And (lKeyCode = Keys.X OrElse lKeyCode = Keys.C OrElse lKeyCode = Keys.V) Then Return 0
            ' Start from the current cell. For every key except Ctrl+X, getSelectRange then
            ' replaces these with the selection's top-left corner and fills lRow2 and lCol2 with
            ' its bottom-right.
            Dim lRow0 As Integer = 0
            Dim lCol0 As Integer = 0
            If Me.RowCount > 0 Then
                lRow0 = Me.CurrentCell.RowIndex
                lCol0 = Me.CurrentCell.ColumnIndex
            End If
            ' With Ctrl held, V, X and D go straight to the clipboard code and S, F and H to L0;
            ' without Ctrl those six keys do nothing here. Any other key jumps to L0 unless it is
            ' Ctrl+C with Alt held or with clipboard copy disabled.
            Select Case lKeyCode
                Case Keys.V, Keys.X, Keys.D
                    If lControl = 0 Then GoTo L2
                Case Keys.S, Keys.F, Keys.H
                    If lControl = 0 Then GoTo L2
                    GoTo L0
                Case Else
                    If (lAlt = 0 AndAlso Not Me.ClipboardCopyMode = DataGridViewClipboardCopyMode.Disable) OrElse lControl = 0 OrElse lKeyCode <> Keys.C Then GoTo L0
            End Select
            Try
                ' A failure inside getSelectRange is ignored, leaving lRow0 and lCol0 at the
                ' current cell.
                If Not lKeyCode = Keys.X Then Call Me.getSelectRange(lRow0, lRow2, lCol0, lCol2)
            Catch
            End Try
            '-------ctrl v
            If lKeyCode = Keys.V Then
                ' Line feeds are removed and the text is split on carriage returns, so CRLF
                ' clipboard text becomes one entry per grid row. A trailing newline leaves an
                ' empty last entry that the length check skips.
                lData = Clipboard.GetText
                lData = getReplace(lData, vbLf, "")
                Dim lDatas() As String = lData.Split(vbCr)
                Dim lCol3, lRow3 As Integer
                lRow3 = 0
                lRow = lDatas.Length - 1
                If lRow2 > lRow0 AndAlso lRow2 - lRow0 < lRow Then lRow = lRow2 - lRow0
                ' Past 100 for the last line index, the grid is disabled until the paste ends so
                ' each cell write does not repaint.
                If lRow > 100 Then Me.Enabled = False
                For lInt = 0 To lRow
                    If Len(lDatas(lInt)) > 0 Then
                        Dim lActCol() As String = lDatas(lInt).Split(vbTab)
                        lRow2 = lRow0 + lInt
                        If lRow2 < Me.RowCount Then
                            ' The column span is fixed from the first line and clipped to a
                            ' wider-than-one selection in the same way as rows. Later lines reuse
                            ' it; a shorter line's missing fields raise index errors that the
                            ' per-cell Catch absorbs.
                            If lInt = 0 Then
                                lCol3 = lActCol.Length - 1
                                If lCol2 > lCol0 AndAlso lCol2 - lCol0 < lCol3 Then lCol3 = lCol2 - lCol0
                            End If
                            For lIntr = lRow3 To lCol3
                                lCol2 = lCol0 + lIntr - lRow3
                                If lCol2 < Me.ColumnCount Then
                                    Try
                                        If Rows(lRow2).Cells(lCol2).Visible AndAlso Not Rows(lRow2).Cells(lCol2).ReadOnly Then
                                            ' Hidden and read-only cells are skipped. A literal
                                            ' $cr$ in a field becomes a line feed, and setCell
                                            ' applies combo and checkbox coercion.
                                            setCell(lRow2, lCol2, getReplace(lActCol(lIntr), "$cr$", vbLf))
                                        End If
                                    Catch
                                    End Try
                                End If
                            Next
                        End If
                    End If
                Next
                If Not Me.Enabled = lSaveEnable Then Me.Enabled = lSaveEnable
                Exit Function
            End If
            If lKeyCode <> Keys.C AndAlso lKeyCode <> Keys.D AndAlso lKeyCode <> Keys.X Then GoTo L2

            ' lVal collects the whole clipboard text, and lVal2 builds one line at a time.
            Dim lVal As New System.Text.StringBuilder
            Dim lVal2 As New System.Text.StringBuilder
            Try
                '-------ctrl+c or ctrl+d(連標頭)
                If lKeyCode = Keys.C OrElse lKeyCode = Keys.D Then
                    ' The header line starts with a tab so headers sit over the data fields when
                    ' each data line begins with a row header. For Ctrl+D, line breaks inside
                    ' header texts become a comma and a space.
                    If gCopyHeader <> 0 Then
                        lVal2.Clear()
                        lVal2.Append(ChrW(9))
                        For lIntr = lCol0 To lCol2
                            lVal2.Append(getAppendData2(Columns(lIntr).HeaderCell.Value)).Append(ChrW(9))
                        Next
                        lData = lVal2.ToString
                        ' Drops the final separator that the loop appended after the last header.
                        If Len(lData) > 0 Then lData = Mid(lData, 1, Len(lData) - 1)
                        If lKeyCode = Keys.D Then
                            lData = getReplace(lData, vbNewLine, ", ")
                        End If
                        lVal.Append(lData).Append(vbNewLine)
                    End If
                End If

                For lInt = lRow0 To lRow2
                    lVal2.Clear()
                    ' Ctrl+C with gCopyHeader puts the row header first on each line; Ctrl+D never
                    ' includes it.
                    If lKeyCode = Keys.C AndAlso gCopyHeader <> 0 Then lVal2.Append(getAppendData2(Rows(lInt).HeaderCell.Value)).Append(ChrW(9))
                    For lIntr = lCol0 To lCol2
                        If lKeyCode = Keys.D Then
                            ' Ctrl+D wraps each value in single quotes and separates values with a
                            ' comma and space; Ctrl+C and Ctrl+X separate values with tabs.
                            lVal2.Append("'").Append(getAppendData2(Rows(lInt).Cells(lIntr).Value)).Append("', ")
                        Else
                            lVal2.Append(getAppendData2(Rows(lInt).Cells(lIntr).Value)).Append(ChrW(9))
                        End If
                    Next
                    lData = lVal2.ToString
                    If Len(lData) > 0 Then
                        lData = Mid(lData, 1, Len(lData) - 1)
                    End If
                    lVal.Append(lData)
                    ' Lines are joined with newlines, and no newline follows the last line.
                    If lInt < lRow2 Then
                        lVal.Append(vbNewLine)
                    End If
                Next
                ' When nothing was built, the clipboard keeps its previous contents.
                If Len(lVal.ToString) > 0 Then Clipboard.SetText(lVal.ToString)
            Catch
            End Try
            ' Clears each selected, non-read-only cell. Columns whose cell type name contains
            ' DataGridViewCheckBoxCell get False, and all others get an empty string. Per-cell
            ' errors are ignored, and grids with more than 100 selected cells are disabled during
            ' the loop.
            If lKeyCode = Keys.X Then '---ctrl+x---
                If Me.SelectedCells.Count > 100 Then Me.Enabled = False
                For lInt = 0 To Me.SelectedCells.Count - 1
                    Try
                        With Me.SelectedCells(lInt)
                            If Not Rows(.RowIndex).Cells(.ColumnIndex).ReadOnly Then
                                '-----設定為false OR ""
                                If InStr(1, Columns(.ColumnIndex).CellType.ToString, "DataGridViewCheckBoxCell", vbTextCompare) > 0 Then
                                    Rows(.RowIndex).Cells(.ColumnIndex).Value = False
                                Else
                                    Rows(.RowIndex).Cells(.ColumnIndex).Value = ""
                                End If
                            End If
                        End With
                    Catch
                    End Try
                Next
                If Not Me.Enabled = lSaveEnable Then Me.Enabled = lSaveEnable
                Exit Function
            End If
L0:
            ' Sums the visible selected cells through getValue, but the count includes hidden
            ' selected cells. Example: visible 10 and 20 plus one hidden cell gives total 30,
            ' count 3, average 10.
            If lKeyCode = Keys.S Then
                Dim lAmt As Double = 0
                Dim lCnt As Integer = 0
                For lInt = 0 To Me.SelectedCells.Count - 1
                    lCnt += 1
                    If Me.Rows(Me.SelectedCells(lInt).RowIndex).Cells(Me.SelectedCells(lInt).ColumnIndex).Visible Then
                        lAmt += getValue(Me.Rows(Me.SelectedCells(lInt).RowIndex).Cells(Me.SelectedCells(lInt).ColumnIndex).Value)
                    End If
                Next
                If lCnt > 0 Then MsgBox("合計:" & Format(lAmt, "###,###,###,##0.######") & "  筆數:" & Format(lCnt, "##,##0") & "  平均:" & Format(lAmt / lCnt, "###,###,###,##0.######"))
                Exit Function
            ElseIf lKeyCode = Keys.F Then
                search(1) 'F
            ElseIf lKeyCode = Keys.F3 Then
                search(3) 'F3
            ElseIf lKeyCode = Keys.H Then
                search(2) 'H
            Else
                ' Row mode: only Up, Down, Insert and Delete act here; every other key leaves
                ' without changes.
                If rowMark = 1 Then
                    '----可以自動遞補行，上、下及Del為刪除動作---
                    Select Case lKeyCode
                        Case Keys.Up, Keys.Down, Keys.Insert, Keys.Delete
                        Case Else
                            GoTo L2
                    End Select
                    ' Sorted indexes of the selected rows, filled only for Up, Down and Delete.
                    ' Insert reaches L1 with a zero-filled array.
                    Dim lImg() As Integer
                    ReDim lImg(Me.SelectedRows.Count)
                    If Me.SelectedRows.Count > 0 Then
                        '----所選的行必須為相鄰行---
                        Select Case lKeyCode
                            Case Keys.Up, Keys.Down, Keys.Delete
                            Case Else
                                GoTo L1
                        End Select
                        ' SelectedRows follows selection order, so the indexes are sorted
                        ' ascending. Up then walks top-down and Down bottom-up, so a block moves
                        ' one step as a unit. Example: rows 3 and 4 moving up swap 3 with 2, then
                        ' 4 with 3, leaving the block at 2 and 3.
                        ReDim lImg(Me.SelectedRows.Count - 1)
                        For lInt = Me.SelectedRows.Count - 1 To 0 Step -1
                            lImg(lInt) = Me.SelectedRows.Item(lInt).Index
                        Next
                        Array.Sort(lImg)
                    End If
L1:
                    Select Case lKeyCode
                        ' An empty grid gets one row by setting RowCount. Otherwise one blank row
                        ' goes below the current row, or one per selected row when rows are
                        ' selected.
                        Case Keys.Insert
                            If Me.RowCount <= 0 Then
                                Me.RowCount = 1
                                GoTo L2
                            End If
                            If Me.SelectedRows.Count <= 0 Then
                                Me.Rows.Insert(lRow0 + 1, New Object() {})
                                GoTo L2
                            End If
                            For lInt = 0 To Me.SelectedRows.Count - 1
                                Me.Rows.Insert(lRow0 + 1, New Object() {})
                            Next
                            GoTo L2
                        Case Keys.Delete
                            ' Rows are removed from the highest index down, so the remaining
                            ' sorted indexes still point at the right rows.
                            If Me.SelectedRows.Count > 50 Then Me.Enabled = False
                            For lInt = Me.SelectedRows.Count - 1 To 0 Step -1
                                Me.Rows.RemoveAt(lImg(lInt))
                            Next
                            If Not Me.Enabled = lSaveEnable Then Me.Enabled = lSaveEnable
                            GoTo L2
                        Case Keys.Up
                            ' Moving up stops when the topmost selected row is already row 0.
                            ' After swapping values, the selection is moved up with the data.
                            If Me.SelectedRows.Count <= 0 OrElse lImg(0) <= 0 Then GoTo L2
                            For lInt = 0 To Me.SelectedRows.Count - 1
                                lIntr = lImg(lInt)
                                If lIntr > 0 Then
                                    For lCol = 0 To Me.ColumnCount - 1
                                        lData = Me.Rows(lIntr).Cells(lCol).Value
                                        Me.Rows(lIntr).Cells(lCol).Value = Me.Rows(lIntr - 1).Cells(lCol).Value
                                        Me.Rows(lIntr - 1).Cells(lCol).Value = lData
                                    Next
                                End If
                            Next
                            For lInt = 0 To lImg.Length - 1
                                Me.Rows(lImg(lInt)).Selected = False
                            Next
                            For lInt = 0 To lImg.Length - 1
                                If lImg(lInt) > 0 Then Me.Rows(lImg(lInt) - 1).Selected = True
                            Next
                            ' Returning 1 makes the KeyDown handler suppress the key press after
                            ' the rows are moved.
                            Return 1
                        Case Keys.Down
                            ' Moving down stops when the bottom selected row is already the last
                            ' row; rows are processed bottom-up.
                            If Me.SelectedRows.Count <= 0 OrElse lImg(Me.SelectedRows.Count - 1) >= Me.RowCount - 1 Then GoTo L2
                            For lInt = Me.SelectedRows.Count - 1 To 0 Step -1
                                lIntr = lImg(lInt)
                                If lIntr < Me.RowCount Then
                                    For lCol = 0 To Me.ColumnCount - 1
                                        lData = Me.Rows(lIntr).Cells(lCol).Value
                                        Me.Rows(lIntr).Cells(lCol).Value = Me.Rows(lIntr + 1).Cells(lCol).Value
                                        Me.Rows(lIntr + 1).Cells(lCol).Value = lData
                                    Next
                                End If
                            Next
                            For lInt = 0 To lImg.Length - 1
                                Me.Rows(lImg(lInt)).Selected = False
                            Next
                            For lInt = 0 To lImg.Length - 1
                                If lImg(lInt) < Me.RowCount Then Me.Rows(lImg(lInt) + 1).Selected = True
                            Next
                            Return 1
                    End Select
                ElseIf rowMark = 2 Then
                    ' Column mode: Insert puts a new non-sortable text column at the current
                    ' column's index, shifting it right, and Delete removes the current column.
                    Select Case lKeyCode
                        Case Keys.Insert, Keys.Delete
                            If lKeyCode = Keys.Insert Then
                                Dim lNew As New DataGridViewTextBoxColumn
                                lNew.SortMode = DataGridViewColumnSortMode.NotSortable
                                Me.Columns.Insert(lCol0, lNew)
                            Else
                                If Me.ColumnCount > 0 Then
                                    Me.Columns.RemoveAt(lCol0)
                                End If
                            End If
                    End Select
                End If
            End If
' Every path that does not return earlier ends here and returns 0. The Finally block resumes
' layout and restores the saved Enabled state.
L2:
            GoTo L3
        Catch ex As Exception
            GoTo L3
        Finally
            Me.ResumeLayout()
            If Not Me.Enabled = lSaveEnable Then
                Me.Enabled = lSaveEnable
            End If
        End Try
L3:
        Return 0
    End Function
    ''' <summary>
    ''' Fills its ByRef arguments with the selection's bounding box. Whole selected rows span all
    ''' columns; whole selected columns span all rows; otherwise the box covers every selected cell.
    ''' Example: cells (2,5) and (4,1) give rows 2 to 4 and columns 1 to 5, including unselected
    ''' cells inside. With no selection all four end at 0.
    ''' </summary>
    Public Sub getSelectRange(ByRef lRow As Integer, ByRef lRow2 As Integer, ByRef lCol As Integer, ByRef lCol2 As Integer)
        Dim lInt As Integer
        lRow = -1 : lRow2 = 0 : lCol = -1 : lCol2 = 0
        If Me.SelectedRows.Count > 0 Then
            lCol = 0
            lCol2 = Me.ColumnCount - 1
            For lInt = 0 To Me.SelectedRows.Count - 1
                If lRow < 0 OrElse lRow > Me.Rows(Me.SelectedRows(lInt).Index).Index Then lRow = Me.Rows(Me.SelectedRows(lInt).Index).Index
                If lRow2 < Me.Rows(Me.SelectedRows(lInt).Index).Index Then lRow2 = Me.Rows(Me.SelectedRows(lInt).Index).Index
            Next
        ElseIf Me.SelectedColumns.Count > 0 Then
            lRow = 0
            lRow2 = Me.RowCount - 1
            For lInt = 0 To Me.SelectedColumns.Count - 1
                If lCol < 0 OrElse lCol > Me.Columns(Me.SelectedColumns(lInt).Index).Index Then lCol = Me.Columns(Me.SelectedColumns(lInt).Index).Index
                If lCol2 < Me.Columns(Me.SelectedColumns(lInt).Index).Index Then lCol2 = Me.Columns(Me.SelectedColumns(lInt).Index).Index
            Next
        Else
            Dim lLRow, lLCol As Integer
            For lInt = 0 To Me.SelectedCells.Count - 1
                lLRow = Me.SelectedCells(lInt).RowIndex : lLCol = Me.SelectedCells(lInt).ColumnIndex
                If lRow < 0 OrElse lRow > lLRow Then lRow = lLRow
                If lRow2 < lLRow Then lRow2 = lLRow
                If lCol < 0 OrElse lCol > lLCol Then lCol = lLCol
                If lCol2 < lLCol Then lCol2 = lLCol
            Next
        End If
        If lRow < 0 Then lRow = 0
        If lCol < 0 Then lCol = 0
    End Sub
    ''' <summary>
    ''' Kind 1 highlights matches, kind 2 also replaces them, and any other kind (F3) moves to the
    ''' next match after the last hit. This reads CurrentCell first, so it throws without a current
    ''' cell; dataGridKeyDown's Catch absorbs that.
    ''' </summary>
    Public Sub search(ByVal lKind As Integer)
        Dim lData As String
        Dim lRepl As String
        Dim lInt, lIntr As Integer
        Dim lRow, lCol As Integer
        Dim lCurRow As Integer = Me.CurrentCell.RowIndex

        Select Case lKind
            Case 1, 2 '--F or H
                Dim lFirst As Integer = 0
                Dim lExpired As Integer = 0
                lData = InputBox("請輸入搜尋字串，搜尋字串會搜尋表格內所有符合之字串並將顏色改為紅色", "搜尋字串", gGridWord)
                ' The find-next position is reset before the prompt, so even a cancelled prompt
                ' makes the next F3 start from the top.
                gGridCurRow = 0 : gGridCurCol = -1
                If Len(lData) > 0 Then
                    gGridWord = lData
                    If lKind = 2 Then
                        lRepl = InputBox("請輸入取代字串", "取代字串", gGridRepl)
                        gGridRepl = lRepl
                    End If
                    For lInt = 0 To Me.RowCount - 1
                        With Me.Rows(lInt)
                            For lIntr = 0 To Me.ColumnCount - 1
                                '----g預設字型顏色.-----
                                .Cells(lIntr).Style.ForeColor = Me.DefaultCellStyle.ForeColor
                                lData = .Cells(lIntr).Value
                                If Len(lData) > 0 Then
                                    If InStr(1, lData, gGridWord, vbTextCompare) > 0 Then
                                        If lKind = 2 Then
                                            .Cells(lIntr).Value = getReplace(.Cells(lIntr).Value, gGridWord, lRepl)
                                        End If
                                        .Cells(lIntr).Style.ForeColor = Color.Red
                                        ' The focus target is the first match at or after the
                                        ' current row. Matches before that row each overwrite it
                                        ' until one is found. Example: current row 5 with matches
                                        ' in rows 2, 7 and 9 focuses row 7. With matches only in
                                        ' rows 2 and 3 it focuses row 3.
                                        If lFirst = 0 OrElse lExpired = 0 Then
                                            lRow = lInt : lCol = lIntr
                                        End If
                                        If lInt >= lCurRow AndAlso lExpired = 0 Then
                                            lExpired = 1
                                        End If
                                        lFirst = lFirst + 1
                                    End If
                                End If
                            Next
                        End With
                    Next
                    ' The match count is reported only when something matched; no matches gives no
                    ' message.
                    If lFirst > 0 Then
                        Call setFocus(lRow, lCol)
                        gGridCurRow = lRow : gGridCurCol = lCol
                        MsgBox("搜尋 " & gGridWord & " 共有 " & Format(lFirst, "#,##0") & " 筆資料符合 (顏色改為紅色) ")
                        Exit Sub
                    End If
                End If
            Case Else
                If Len(gGridWord) > 0 Then
                    Dim lFirst As Integer = 0
                    Dim lNowCol As Integer = gGridCurCol
                    lData = gGridWord
                    ' Column -1 means no previous hit, so the search starts on the first cell itself;
                    ' otherwise it starts one column after the last hit.
                    lNowCol = lNowCol + 1
                    ' Scanning stops at the first hit and stores its position for the next F3.
                    ' Reaching the end shows a message and resets to the top, so the following F3
                    ' wraps around.
                    For lInt = gGridCurRow To Me.RowCount - 1
                        With Me.Rows(lInt)
                            For lIntr = lNowCol To Me.ColumnCount - 1
                                lRepl = .Cells(lIntr).Value
                                If Len(lRepl) > 0 Then
                                    If InStr(1, lRepl, lData, vbTextCompare) > 0 Then
                                        Call setFocus(lInt, lIntr)
                                        gGridCurRow = lInt : gGridCurCol = lIntr
                                        lFirst = lFirst + 1
                                        Exit For
                                    End If
                                End If
                            Next
                            ' Only the row where the scan resumes starts past the last hit column;
                            ' every later row starts at column 0.
                            lNowCol = 0
                            If lFirst > 0 Then Exit For
                        End With
                    Next
                    If lFirst = 0 Then
                        MsgBox("往下已沒有資料符合，繼續搜尋會從頭找起")
                        gGridCurRow = 0 : gGridCurCol = -1
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Rows past the end are ignored, while a column past the end grows ColumnCount. Values are
    ''' compared after trimming; under Option Compare Text a change only in letter case or spacing
    ''' counts as unchanged and is not written. Checkbox columns get the string False when Val is 0
    ''' and True otherwise, e.g. "1" gives True and "abc" gives False.
    ''' </summary>
    Public Sub setCell(ByVal lRow As Integer, ByVal lCol As Integer, ByVal lText As String)
        On Error GoTo L0
        If Me.RowCount <= lRow Then Exit Sub
        If Me.ColumnCount <= lCol Then Me.ColumnCount = lCol + 1
        lText = RTrim(lText)
        If Not Trim(Rows(lRow).Cells(lCol).Value) = Trim(lText) Then
            If TypeOf Columns(lCol) Is DataGridViewComboBoxColumn Then
                ' setCellItem takes lText by reference and may replace it with the matching list
                ' item, so the cell receives a value the combo accepts.
                Call setCellItem(Columns(lCol), lText)
            ElseIf GetType(DataGridViewCheckBoxCell).IsAssignableFrom(Columns(lCol).CellType) OrElse TypeOf (Columns(lCol)) Is DataGridViewCheckBoxColumn Then
                If Val(lText) = 0 Then
                    lText = False
                Else
                    lText = True
                End If
            End If
            Rows(lRow).Cells(lCol).Value = lText
        End If
        Exit Sub
L0:
        ' Errors are shown in a message box, and execution resumes with the next statement.
        MsgBox(Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Same coercion by column name, but the values are compared without trimming and the column
    ''' count never grows. An unknown name makes these statements fail silently under Resume Next.
    ''' </summary>
    Public Sub setCell(ByVal lRow As Integer, ByVal lColNm As String, ByVal lText As String)
        If Me.RowCount <= lRow Then Exit Sub
        On Error Resume Next
        lText = RTrim(lText)
        If Not Rows(lRow).Cells(lColNm).Value = lText Then
            If TypeOf Columns(lColNm) Is DataGridViewComboBoxColumn Then
                Call setCellItem(Columns(lColNm), lText)
            ElseIf GetType(DataGridViewCheckBoxCell).IsAssignableFrom(Columns(lColNm).CellType) OrElse TypeOf (Columns(lColNm)) Is DataGridViewCheckBoxColumn Then
                If Val(lText) = 0 Then
                    lText = False
                Else
                    lText = True
                End If
            End If
            Rows(lRow).Cells(lColNm).Value = lText
        End If
    End Sub

    ''' <summary>
    ''' Writes lText to a combo cell and adds it to the list when no item matches. The cell always
    ''' receives the right-trimmed original text, not the matched item. Text that is numeric after
    ''' getText matches by Val; other text matches either side of a dash.
    ''' </summary>
    Public Sub setCellItem(ByVal lRow As Integer, ByVal lCol As Integer, ByVal lText As String)
        If Me.RowCount <= lRow Then Exit Sub
        If Me.ColumnCount <= lCol Then Me.ColumnCount = lCol + 1
        lText = RTrim(lText)
        If Len(lText) = 0 Then Exit Sub
        Dim lColumn As DataGridViewComboBoxColumn = Me.Columns(lCol)
        Dim lInt, lFnd As Integer
        Dim lTextO As String = lText
        Dim lArr() As String
        '---驗證資料是何種資料型態----
        Dim lKind As Integer = 0
        Dim lVal As Integer
        lText = getText(lText)
        If IsNumeric(lText) Then
            lKind = 1
            lVal = Val(lText)
        Else
            lKind = 2
        End If
        ' For "0" this blank value is only kept when nothing matches, because the numeric branch
        ' still looks for an item whose Val is 0.
        If lText = "0" Then lText = ""
        For lInt = 0 To lColumn.Items.Count - 1
            If Len(lColumn.Items.Item(lInt)) > 0 Then
                If lKind <= 1 Then
                    If Val(lColumn.Items.Item(lInt)) = lVal Then
                        lText = lColumn.Items.Item(lInt)
                        lFnd = 1
                        Exit For
                    End If
                Else
                    ' The appended dash gives every item at least two parts. "A-Apple" splits to A
                    ' and Apple, so text A or Apple matches it; "Pear" splits to Pear and an empty
                    ' part.
                    lArr = ((lColumn.Items.Item(lInt)) & "-").split("-")
                    If lArr(0) = lText OrElse lArr(1) = lText Then
                        lText = lColumn.Items.Item(lInt)
                        lFnd = 1
                        Exit For
                    End If
                End If
            End If
        Next
        If lFnd = 0 Then
            lColumn.Items.Add(lTextO)
        End If
        Rows(lRow).Cells(lCol).Value = lTextO
    End Sub
    ''' <summary>
    ''' Rewrites lText to the combo item it matches so setCell stores an accepted value. Text with @
    ''' or :, or text whose getValue is 0, needs an exact match; text with a dash is compared
    ''' through getText; anything else is compared by getValue. If nothing matches, the text is
    ''' added as a new item.
    ''' </summary>
    Public Sub setCellItem(ByVal lObj As DataGridViewComboBoxColumn, ByRef lText As String)
        If String.IsNullOrEmpty(lText) Then Exit Sub
        Dim lVal0 As Double = getValue(lText)
        Dim lInt As Integer
        Dim lComp As Integer = 0
        If InStr(lText, "@", vbTextCompare) > 0 OrElse InStr(lText, ":", vbTextCompare) > 0 OrElse (Len(lText) > 0 AndAlso lVal0 = 0) Then
            lComp = 2 : lText = RTrim(lText)
        ElseIf InStr(lText, "-", vbTextCompare) > 0 Then
            lComp = 1 : lText = getText(lText)
        End If
        ' "0" has a getValue of 0, so it takes the exact-match branch, then becomes blank here and
        ' returns without adding an item.
        If lText = "0" Then lText = "" : Exit Sub
        For lInt = 0 To lObj.Items.Count - 1
            Select Case lComp
                Case 0
                    If getValue(lObj.Items(lInt)) = lVal0 Then lText = lObj.Items(lInt) : Exit Sub
                Case 1
                    If getText(lObj.Items(lInt)) = lText Then lText = lObj.Items(lInt) : Exit Sub
                Case Else
                    If lObj.Items(lInt) = lText Then GoTo L0
            End Select
        Next
        lObj.Items.Add(lText)
L0:
        Exit Sub
    End Sub
    ''' <summary>
    ''' Numbers rows only when numbering is on, row headers are visible and there is at least one
    ''' row.
    ''' </summary>
    Public Sub autoHead()
        If rowHead > 0 AndAlso Me.RowHeadersVisible AndAlso Me.RowCount > 0 Then
            autoHead2()
        End If
    End Sub
    ''' <summary>
    ''' Writes 1 to N into the row headers. The grid is disabled and row-header autosizing switched
    ''' off during the loop so each assignment does not trigger relayout. Both settings are then
    ''' restored from the values saved at entry.
    ''' </summary>
    Public Sub autoHead2()
        Dim lInt As Integer
        Dim lSave As Integer = IIf(Me.Enabled, 1, 0)
        Dim lSave2 As Integer = Me.RowHeadersWidthSizeMode
        Me.SuspendLayout()
        Me.Enabled = False
        Me.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        '---增加rowhead
        For lInt = 0 To Me.RowCount - 1
            Me.Rows(lInt).HeaderCell.Value = Format(lInt + 1, "")
        Next
        Me.RowHeadersWidthSizeMode = lSave2
        Me.ResumeLayout(True)
        Me.Enabled = CBool(lSave)
    End Sub
    ''' <summary>
    ''' Must run before setOutFormat so the array covers every column plus the row-header slot;
    ''' Preserve keeps alignments already set.
    ''' </summary>
    Public Sub setOutFormatInit()
        ReDim Preserve gAlign(ColumnCount + 1)
    End Sub
    Public Sub setOutFormat(ByVal lCol As String, ByVal lFormat As String)
        ' lCol is a column index in text form; slot plus one skips the row-header position. The
        ' alignment code comes from sysPrint.getDefAlignment.
        gAlign(CDbl(lCol) + 1) = sysPrint.getDefAlignment(lFormat)
    End Sub
    ''' <summary>
    ''' Counts above 65530 are capped at 65000, and the cap is written back to the caller. The grid
    ''' rejects a total FillWeight above 65535, and the default weight of 100 per column passes that
    ''' beyond 655 columns. So large grids grow in steps of 100, and each column's weight is set to
    ''' 1. Example: 1000 grows to 100, 200, up to 1000.
    ''' </summary>
    Public Sub setColumnCount(ByRef lCount As Integer)
        If lCount > 65530 Then lCount = 65000
        If lCount > 600 Then
            Dim lInt As Integer
            For lInt = 0 To lCount - 1
                If lInt Mod 100 = 0 Then Me.ColumnCount = lInt + 100
                Me.Columns(lInt).FillWeight = 1
            Next
        End If
        Me.ColumnCount = lCount
    End Sub
#End Region
    Public Function getWidthLen(ByVal lWidth As Integer) As Integer
        ' Converts a pixel width to an approximate character count; the implicit Integer
        ' conversion rounds, so 100 pixels gives 14.7 and then 15.
        Return lWidth / 6.8
    End Function
    '-------------------------------------------------------------------
    Public Sub Print(ByVal lForm As stdForm, ByVal lOutKind As Integer, ByVal lTitle As String, ByVal lUnit As String)
        ' Defaults to portrait (0) and a page width of 115 characters.
        Print(lForm, lOutKind, lTitle, lUnit, 0, 115)
    End Sub
    ''' <summary>
    ''' Routes by output kind: up to 10 goes to text print, 100 to 199 to sdcharts.genKendo, 11 to
    ''' 99 and 200 to 99999 to Excel, and 100000 and up to the HTML outputs. An empty grid produces
    ''' nothing and shows no messages.
    ''' </summary>
    Public Sub Print(ByVal lForm As stdForm, ByVal lOutKind As Integer, ByVal lTitle As String, ByVal lUnit As String, ByVal lPageLandScape As Integer, ByVal lPageWidth As Integer)
        If Me.ColumnCount <= 0 OrElse Me.RowCount <= 0 Then Exit Sub
        lForm.setMessage(8, "報表輸出處理中!")
        Select Case lOutKind
            Case Is <= 10
                Me.Print(lOutKind, lTitle, lUnit, lPageLandScape, lPageWidth)
            Case 100 To 199
                sdcharts.genKendo(8, lOutKind, Me)
            Case Is < 100000
                Me.PrintExcel(lOutKind, lTitle, lUnit)
            Case Else
                Me.PrintSWF(lOutKind, lTitle, lUnit)
        End Select
        lForm.setMessage(3, "報表輸出完成!")
    End Sub

    Public Function Print(ByVal lOutKind As Integer, ByVal lTitle As String, ByVal lUnit As String) As Integer
        Return Print(lOutKind, lTitle, lUnit, 0, 115)
    End Function
    ''' <summary>
    ''' Sets the PrintInit choice and always gives the grid a fresh sysPrint object.
    ''' </summary>
    Public Sub defPrintShow(ByVal lKind As Integer, ByVal lPrt As sysPrint)
        gPrintShow = lKind
        gGridPrt = New sysPrint()
    End Sub
    ''' <summary>
    ''' Builds a column layout for sysPrint. Visible columns are split into page-wide strips;
    ''' lSArrow and lPArrow hold each strip's first and last lWidth index, where index 0 is the row
    ''' header and index i is column i-1. The method then either exports CSV or prints every strip
    ''' over all rows with ruled lines, showing any error and resuming.
    ''' </summary>
    Public Function Print(ByVal lOutKind As Integer, ByVal lTitle As String, ByVal lUnit As String, ByVal lPageLandScape As Integer, ByVal lPageWidth As Integer) As Integer
        Dim lW As Single
        Dim lBegin As Single = 0
        Dim lInt, lIntr, lLine, lPage As Integer
        Dim lHead() As String
        ' Only a source of fill characters: taking its first N characters gives a field of width N
        ' in the sysPrint format line.
        Dim lString As String = "&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&"
        ' Row 0 holds each raw column header, and rows 1 to 10 hold the header lines returned by
        ' comText.
        Dim lArrow(10, ColumnCount + 1) As String
        Dim lWidth(ColumnCount + 1) As Integer
        Dim lOver As Integer = 0
        Dim lVArrow As Integer = 0
        Dim lItem As Integer
        Dim lSArrow(), lPArrow() As Integer
        Dim lRow As Integer = 0
        On Error GoTo L9
        If gGridPrt Is Nothing Then gGridPrt = New sysPrint
        ReDim Preserve gAlign(ColumnCount + 1)
        ReDim lSArrow(10), lPArrow(10), lHead(10)

        ' The row-header column is printed when numbering is on or the header column is wider than
        ' 30 pixels.
        If Me.RowHeadersVisible Then
            If rowHead > 0 OrElse Me.RowHeadersWidth > 30 Then
                lWidth(0) = getWidthLen(Me.RowHeadersWidth)
                lHead(0) &= "'" & Mid(lString, 1, lWidth(0))
            End If
        End If
        For lIntr = 1 To 10
            For lInt = 0 To ColumnCount
                lArrow(lIntr, lInt) = ""
            Next
        Next
        lBegin = lWidth(0)
        For lInt = 0 To Me.ColumnCount - 1
            lWidth(lInt + 1) = getWidthLen(Me.Columns(lInt).Width)

            If Not Me.Columns(lInt).Visible Then lWidth(lInt + 1) = 0
            '--------若是right,center,left時，我們設正常-----
            If Me.gAlign(lInt + 1) = 0 Then
                Select Case Me.Columns(lInt).DefaultCellStyle.Alignment
                    Case DataGridViewContentAlignment.MiddleRight, DataGridViewContentAlignment.TopRight, DataGridViewContentAlignment.BottomRight
                        Me.gAlign(lInt + 1) = 2
                End Select
            End If
            If lWidth(lInt + 1) > 0 Then
                ' A column that would overrun the page starts a new strip unless the strip is
                ' still empty. Each column takes its width plus one separator. Example: page 115
                ' with columns 60 wide: the first ends at 61, the second would reach 121, so strip
                ' 0 covers indexes 0 to 1 and strip 1 starts at index 2.
                If lBegin + lWidth(lInt + 1) > lPageWidth AndAlso lBegin > 0 Then
                    lPArrow(lRow) = lInt
                    lRow = lRow + 1
                    ' The strip arrays start with 11 slots and grow by 10 every tenth strip.
                    If lRow Mod 10 = 0 Then
                        ReDim Preserve lSArrow(lRow + 10), lPArrow(lRow + 10), lHead(lRow + 10)
                    End If
                    lSArrow(lRow) = lInt + 1
                    lBegin = 0
                End If
                lBegin = lBegin + lWidth(lInt + 1) + 1
                lHead(lRow) &= "'" & Mid(lString, 1, lWidth(lInt + 1))
                If Me.ColumnHeadersVisible Then
                    lArrow(0, lInt + 1) = RTrim(Me.Columns(lInt).HeaderText)
                    lVArrow = 0
                    ' The header text and column width go to comText. Each returned line is stored
                    ' in lArrow rows 1 upward, and lOver keeps the highest line count of any
                    ' column.
                    Call comText.textStart(2, lArrow(0, lInt + 1), lWidth(lInt + 1), 0)
                    While comText.textGet(2) <> 0
                        lVArrow = lVArrow + 1
                        lArrow(lVArrow, lInt + 1) = comText.textGetLine(2)
                    End While
                    If lVArrow > lOver Then lOver = lVArrow
                End If
            End If
        Next
        ' The last strip always ends at the last column's lWidth index.
        lPArrow(lRow) = Me.ColumnCount
        Call gGridPrt.setDefSize(9)
        gGridPrt.setPrtFormat(1, "日期：'#00/00/00'^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^'^^^^^^^^^^^^^^^^^^^^'")
        For lPage = 0 To lRow
            ' Format 1 is the page heading; format 2 plus p holds the field widths of strip p.
            gGridPrt.setPrtFormat(2 + lPage, lHead(lPage) & "'")
        Next
        gGridPrt.setItemSize(1, 2, 1, 16)
        If gPrintShow = 0 Then
            gGridPrt.PrintInit(common.gPgmId, lPageLandScape, "A4")
        Else
            gGridPrt.PrintInit(0, common.gPgmId, lPageLandScape, "A4")
        End If
        ' Device 9 ends the method without output.
        If gGridPrt.curDevice = 9 Then Return 0
        ' Device 3 (and the CSV button's device 7) writes the visible rows and columns to a CSV
        ' file with a random name and opens it in place of printing.
        If gGridPrt.curDevice = 3 OrElse gGridPrt.curDevice = sysPrint.prtDevice.Csv Then
            Dim lSW As System.Text.StringBuilder = New System.Text.StringBuilder()
            Dim lFname As String = common.getRandom(6) & ".csv"
            lBegin = lWidth(0)
            If Me.ColumnHeadersVisible Then
                ' A leading empty field stands for the row-header column, followed by the quoted
                ' visible column headers.
                If Me.RowHeadersVisible Then lSW.Append(",")
                For lInt = 0 To Me.ColumnCount - 1
                    If Me.Columns(lInt).Visible Then
                        If lInt > 0 Then lSW.Append(",")
                        lSW.Append(ChrW(34)).Append(Me.Columns(lInt).HeaderText).Append(ChrW(34))
                    End If
                Next
                lSW.Append(vbNewLine)
            End If
            For lInt = 0 To Me.RowCount - 1
                If Me.RowHeadersVisible Then lSW.Append(ChrW(34)).Append(Me.Rows(lInt).HeaderCell.Value).Append(ChrW(34)).Append(",")
                With Me.Rows(lInt)
                    If Me.Rows(lInt).Visible Then
                        For lIntr = 0 To Me.ColumnCount - 1
                            If Me.Columns(lIntr).Visible Then
                                If lIntr > 0 Then lSW.Append(",")
                                lSW.Append(ChrW(34)).Append(.Cells(lIntr).Value).Append(ChrW(34))
                            End If
                        Next
                    End If
                    lSW.Append(vbNewLine)
                End With
            Next
            comIO.writeFileText(lFname, lSW.ToString())
            common.apShell(lFname)
            Return -1
        End If
        '---------------------------------------
        For lPage = 0 To lRow
            ' Line length of the strip: 1, plus each visible width plus 1, plus 1. Widths 10 and
            ' 20 give 34, used for the horizontal rules.
            lBegin = 1
            For lInt = lSArrow(lPage) To lPArrow(lPage)
                If lWidth(lInt) > 0 Then
                    lBegin = lBegin + lWidth(lInt) + 1
                End If
            Next
            lBegin = lBegin + 1
            For lInt = 0 To Me.RowCount - 1
                '------從第一行再印汒頭(break)--------
                With Me.Rows(lInt)
                    If Me.Rows(lInt).Visible Then
                        ' A header block is printed for the first row and whenever sysPrint
                        ' reports a break. Before a later break, vertical lines are drawn at each
                        ' column boundary from the table top lW down to the current line, and the
                        ' page is flushed.
                        If gGridPrt.getBreak(1) <> 0 OrElse lInt = 0 Then
                            If lInt > 0 Then
                                lBegin = 1
                                gGridPrt.printCharVLine(2, lW, gGridPrt.slCnt, Color.Blue, 1, 0)
                                For lIntr = lSArrow(lPage) To lPArrow(lPage)
                                    If lWidth(lIntr) > 0 Then
                                        '---左邊線=過去的第一行(lBegin=1)，lHead大於0才會抓到第一行----
                                        lBegin = lBegin + lWidth(lIntr) + 1
                                        gGridPrt.printCharVLine(lBegin + 1, lW, gGridPrt.slCnt, Color.Blue, 1, 0)
                                    End If
                                Next
                                lBegin = lBegin + 1
                                gGridPrt.print(0, 999)
                            End If
                            gGridPrt.setItem(1, 1, common.sDate)
                            gGridPrt.setItem(1, 2, lTitle)
                            gGridPrt.setItem(1, 3, lUnit)
                            ' With more than one strip the title carries the strip number, e.g.
                            ' the second of three prints as Title(2/3).
                            If lRow > 0 Then gGridPrt.setItem(1, 2, lTitle & "(" & Format(lPage + 1, "") & "/" & Format(lRow + 1, "") & ")")
                            gGridPrt.print(1, 1)
                            gGridPrt.print(0, 1)

                            gGridPrt.printCharLine(2, lBegin, Color.Blue, 1, 1)
                            ' Remembers the line where the table starts, as the top end of the
                            ' vertical column lines.
                            lW = gGridPrt.getLine()
                            ' Header lines are printed with alignment 3. Afterwards each field's
                            ' alignment is set back to its gAlign value, or 1, for the data rows.
                            If lOver > 0 Then
                                For lLine = 1 To lOver
                                    lItem = 0
                                    '----先將所有line內容組合起來在PRINT-String
                                    For lIntr = lSArrow(lPage) To lPArrow(lPage)
                                        If lWidth(lIntr) > 0 Then
                                            lItem = lItem + 1
                                            gGridPrt.GPrt(lPage + 2).varDef(lItem).alignment = 3
                                            gGridPrt.setItem(lPage + 2, lItem, lArrow(lLine, lIntr))
                                        End If
                                    Next
                                    gGridPrt.print(lPage + 2, 1)
                                Next
                                gGridPrt.printCharLine(2, lBegin, Color.Blue, 1, 1)
                                lItem = 0
                                For lIntr = lSArrow(lPage) To lPArrow(lPage)
                                    If lWidth(lIntr) > 0 Then
                                        lItem = lItem + 1
                                        If gAlign(lIntr) > 0 Then
                                            gGridPrt.GPrt(lPage + 2).varDef(lItem).alignment = gAlign(lIntr)
                                        Else
                                            gGridPrt.GPrt(lPage + 2).varDef(lItem).alignment = 1
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        lItem = 0
                        '----先將所有line內容組合起來在PRINT-String
                        For lIntr = lSArrow(lPage) To lPArrow(lPage)
                            If lWidth(lIntr) > 0 Then
                                lItem = lItem + 1
                                ' lWidth index 0 is the row header; index i prints cell i-1.
                                If lIntr = 0 Then
                                    lString = Trim(.HeaderCell.Value)
                                Else
                                    lString = Trim(.Cells(lIntr - 1).Value)
                                    ' With no preset alignment, a right-aligned cell style sets
                                    ' alignment 2 for that field.
                                    If gAlign(lIntr) = 0 Then
                                        Select Case Rows(lInt).Cells(lIntr - 1).Style.Alignment
                                            Case DataGridViewContentAlignment.MiddleRight, DataGridViewContentAlignment.TopRight, DataGridViewContentAlignment.BottomRight
                                                gGridPrt.GPrt(lPage + 2).varDef(lItem).alignment = 2
                                            Case Else
                                                '-----不處理will get 01 =default alignment----
                                        End Select
                                    End If
                                End If
                                ' The cell text and field width go through comText.textGetText
                                ' before being placed in the strip's format.
                                gGridPrt.setItem(lPage + 2, lItem, comText.textGetText(2, lString, lWidth(lIntr)))
                            End If
                        Next
                        gGridPrt.print(lPage + 2, 1)
                        gGridPrt.printCharLine(2, lBegin, Color.Blue, 1, 1)
                    End If
                End With
            Next
            ' Closes the strip with vertical lines from the table top to the current line and
            ' flushes it, so each strip starts on its own output.
            lBegin = 1
            gGridPrt.printCharVLine(2, lW, gGridPrt.slCnt, Color.Blue, 1, 0)
            For lIntr = lSArrow(lPage) To lPArrow(lPage)
                If lWidth(lIntr) > 0 Then
                    lBegin = lBegin + lWidth(lIntr) + 1
                    gGridPrt.printCharVLine(lBegin + 1, lW, gGridPrt.slCnt, Color.Blue, 1, 0)
                End If
            Next
            lBegin = lBegin + 1
            gGridPrt.print(0, 999)
        Next
        '-------------------------------
        gGridPrt.print()
        Return -1
' Errors show a message and resume, so one failing cell does not stop the report.
L9:
        MsgBox(Err.Description)
        Resume Next
    End Function
#Region "excel 報表輸出處理--"
    Public Function PrintExcel(ByVal lOutKind As Integer, ByVal lTitle As String, ByVal lUnit As String) As Integer
        ' Uses 99 as the template kind passed to xlsObj.read.
        Return PrintExcel(lOutKind, 99, lTitle, lUnit)
    End Function
    ''' <summary>
    ''' Exports through a template: it finds the data marker, writes headers and title, pastes
    ''' visible rows as tab-separated blocks, clears the markers, then shows or saves the file.
    ''' Output kind 0, or a positive DODS command value, selects the Spire mode flag. Kind 0 is
    ''' handed entirely to PrintExcelSP, and the shared flag is restored on exit.
    ''' </summary>
    Public Function PrintExcel(ByVal lOutKind As Integer, ByVal lKind As Integer, ByVal lTitle As String, ByVal lUnit As String) As Integer
        Dim lTarFile As String = ""
        Dim lExcelName As String = ""
        Dim lRowCnt As Integer = 0
        Dim lRowCnt2 As Integer = 0
        Dim lOutMark As Integer = 2
        Dim lCnt As Integer
        Dim lRowKey As Integer = 0
        Dim lCol((Me.ColumnCount + 1)) As Integer
        Dim lOutLn As Integer = 0
        Dim lData, lTitle2 As String
        lTitle2 = lTitle
        On Error Resume Next
        If xlsObj Is Nothing Then
            xlsObj = New comExcel
        End If
        Call comExcel.getSpire()
        Dim lSwap As Integer = comExcel.xlsSpireMk
        If lOutKind = 0 Then comExcel.xlsSpireMk = 1 Else comExcel.xlsSpireMk = 0
        If common.getCmdAssignInt("DODS") > 0 Then comExcel.xlsSpireMk = 1
        If lOutKind = 0 Then
            Call Me.PrintExcelSP(lOutKind, lKind, lTitle, lUnit)
            comExcel.xlsSpireMk = lSwap
            Return -1
        End If
        ' Pipe and slash are replaced with underscores and long titles are cut to 100 characters
        ' plus 等. The file name is the work path plus the title plus common.getRandom(9).
        lTitle2 = lTitle2.Replace("|", "_").Replace("/", "_")
        If Len(lTitle2) > 100 Then lTitle2 = Mid(lTitle2, 1, 100) & "等"
        If Len(lTitle2) > 0 Then lTarFile = common.getWorkPath() & lTitle2 & common.getRandom(9)
        '-------------讀excel檔案設定----
        If Not xlsObj.read(lKind, "", Format(lOutKind, ""), lTarFile) Then lOutLn = 1
        xlsObj.open(lTarFile)
        '----101=optn----出去的excel檔案是帶資料的-----
        '--------excel檔案至少要有四行--第一行date,第二行單位 第三行整欄放標頭 第四行之後放資料--
        Select Case lOutKind
            ' Kinds 101 to 1000 write to the second sheet with headers on row 1. Other kinds use
            ' the first sheet with headers on row 2, or row 1 when both title and unit are empty.
            Case 101 To 1000
                lExcelName = xlsObj.getSheetName(2)
                lOutMark = 1
            Case Else
                lExcelName = xlsObj.getSheetName(1)
                lOutMark = 2
                If Len(lTitle) = 0 AndAlso Len(lUnit) = 0 Then lOutMark = 1
        End Select
        ' setBaseCell returns the marker's column in lRowCnt and its row in lRowKey. A #datah#
        ' marker away from A1 sets lOutLn 5, which writes headers but skips widths and bold;
        ' without it the #data# marker is located instead.
        xlsObj.setBaseCell(1, lExcelName, lRowCnt, lRowKey, "#datah#")
        If lRowKey > 1 OrElse lRowCnt > 1 Then
            lOutLn = 5
        Else
            xlsObj.setBaseCell(1, lExcelName, lRowCnt, lRowKey, "#data#")
        End If
        lRowCnt2 = lRowCnt
        ' Output columns start one before the marker's column and advance once per visible column.
        Dim lCol2 As Integer = lRowCnt - 1
        ' A unit longer than 5 characters gets its own row, pushing the header row down one.
        ' Example: default kind with title and a long unit puts headers on row 3.
        If Len(lUnit) > 5 Then
            lOutMark = lOutMark + 1
        End If
        '------第一欄若要有標題，--第一個String前面加chr(1)-----
        If Me.RowHeadersVisible Then
            If rowHead > 0 OrElse Me.RowHeadersWidth > 30 Then
                lCol(0) = getWidthLen(Me.RowHeadersWidth)
                lCol2 += 1
                If lOutLn > 0 AndAlso lOutLn < 5 Then
                    xlsObj.setColumnWidth(1, lExcelName, lCol2, lCol(0) + 2)
                    xlsObj.setCell(1, lExcelName, lCol2, 3, "", Me.Columns(lCnt).HeaderText, "", "", 12, 1, 0, 0, 0)
                End If
            End If
        End If
        For lCnt = 0 To Me.ColumnCount - 1
            lCol(lCnt + 1) = getWidthLen(Me.Columns(lCnt).Width)
            If Not Me.Columns(lCnt).Visible Then lCol(lCnt + 1) = 0
            If lCol(lCnt + 1) > 0 Then
                lCol2 += 1
                If Me.ColumnHeadersVisible Then
                    ' And binds tighter than Or, so headers are written when no marker moved the
                    ' start point, or when lOutLn is above 1.
                    If lRowCnt2 <= 1 AndAlso lRowKey <= 1 OrElse lOutLn > 1 Then
                        xlsObj.setCell(1, lExcelName, lCol2, lOutMark, "'" & Me.Columns(lCnt).HeaderText, "")
                        If lOutLn > 0 AndAlso lOutLn < 5 Then
                            xlsObj.setColumnWidth(1, lExcelName, lCol2, lCol(lCnt + 1) + 1)
                            If comExcel.xlsSpireMk = 0 Then
                                xlsObj.apExcel.Sheets(lExcelName).Cells(lOutMark, lCol2).Font.Bold = True
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' With more than 10 output columns the last column index used for title and unit placement
        ' moves one left.
        If lCol2 > 10 Then lCol2 = lCol2 - 1
        Dim lRowNum As Integer
        ' Without a marker, the title goes in row 1 column 2 (merged when there are at least 3
        ' columns). A long unit is merged into row 2, and a short unit goes in row 1 of the last
        ' column. Data then starts on the row after the headers.
        If lRowCnt <= 1 AndAlso lRowKey <= 1 OrElse lOutLn > 1 Then
            If lOutMark > 1 Then
                If lCol2 >= 3 Then xlsObj.setMerge(1, lExcelName, 2, lCol2 - 1, 1, 1, True)
                xlsObj.setCell(1, lExcelName, 2, 1, Trim(lTitle), "", "", 16, 1, 0, 0, 0)
                If comExcel.xlsSpireMk = 0 Then
                    xlsObj.apExcel.Sheets(lExcelName).Cells(1, 2).Font.Bold = True
                End If
                If Len(lUnit) > 5 Then
                    xlsObj.setMerge(1, lExcelName, 1, lCol2, 2, 2, True)
                    xlsObj.setCell(1, lExcelName, 1, 2, Trim(lUnit), "", "", 10, 0, 0, 0, 0)
                Else
                    xlsObj.setCell(1, lExcelName, lCol2, 1, Trim(lUnit), "")
                End If
            End If
            lRowCnt = 1 : lRowKey = lOutMark + 1
        End If
        ' Template placeholders for date, title and unit are filled wherever they appear on the
        ' sheet.
        xlsObj.replaceCell(1, lExcelName, "#date#", Format(common.sDate, ""))
        xlsObj.replaceCell(1, lExcelName, "#title#", Format(lTitle, ""))
        xlsObj.replaceCell(1, lExcelName, "#unit#", Format(lUnit, ""))
        lRowNum = lRowKey
        Dim lInt, lIntr As Integer
        '<--------------------新增一筆尚未經過8K bytes的資料放入map-table----------------->
        Dim lSb As New System.Text.StringBuilder
        ' Each visible row becomes tab-separated fields ending in a carriage return; hidden rows
        ' and columns are skipped. A row is inserted in the sheet for every visible row. The text
        ' is pasted whenever it grows past xlsObj.sStrWriteBuffer, and lRowKey moves to the next
        ' unwritten row.
        For lInt = 0 To Me.RowCount - 1
            With Me.Rows(lInt)
                lCnt = 0
                If Me.Rows(lInt).Visible Then
                    If lCol(0) > 0 Then
                        lData = common.getAppendData(RTrim(.HeaderCell.Value))
                        lSb.Append(lData).Append(ChrW(9))
                    End If
                    Call xlsObj.insertRow(2, lExcelName, lRowNum)
                    For lIntr = 0 To Me.ColumnCount - 1
                        If lCol(lIntr + 1) > 0 AndAlso Me.Columns(lIntr).Visible Then

                            lCnt = lCnt + 1
                            lData = ""
                            lData = RTrim(.Cells(lIntr).Value)

                            '--如果資料有數子分隔符號-- xx,xxx...-則將數字符號全刪除再寫入 在excel轉回數字型態--
                            lData = common.getAppendData(lData)
                            lSb.Append(lData).Append(ChrW(9))
                        End If
                    Next
                    lRowNum = lRowNum + 1
                    lSb.Append(ChrW(13))
                    If Len(lSb.ToString) > xlsObj.sStrWriteBuffer Then
                        xlsObj.pastData(2, lExcelName, lRowCnt2, lRowKey, lSb.ToString)
                        lRowKey = lRowNum
                        lSb.Clear()
                    End If
                End If
            End With
        Next
        ' The remaining text is pasted, then the row one past the last data row is deleted.
        If Len(lSb.ToString) > 0 Then
            xlsObj.pastData(2, lExcelName, lRowCnt2, lRowKey, lSb.ToString)
            xlsObj.deleteRow(1, lExcelName, lRowNum)
            lRowKey = lRowNum
        End If
        ' Blanks both data markers so they do not appear in the output.
        xlsObj.replaceCell(1, lExcelName, "#data#", "")
        xlsObj.replaceCell(1, lExcelName, "#datah#", "")
        printFileName = lTarFile
        ' In Spire mode the file is shown through xlsShow. Otherwise Excel automation runs the
        ' mrun macro for kinds below 1000, autofits rows for kind 1, selects A1, saves the
        ' workbook and brings Excel forward.
        If comExcel.xlsSpireMk > 0 Then
            xlsObj.xlsShow(1)
        Else
            Select Case lOutKind
                Case Is < 1000
                    xlsObj.run(1, "mrun")
                    xlsObj.apExcel.Application.Sheets(1).Select()
            End Select
            Select Case lOutKind
                Case 1
                    xlsObj.apExcel.Application.Sheets(1).cells.Select()
                    xlsObj.apExcel.Application.Selection.Rows.AutoFit()
            End Select
            xlsObj.apExcel.Application.Sheets(1).Range("A1").Select()
            xlsObj.apExcel.Application.ActiveWorkbook.Save()
            xlsObj.apExcel.Application.Visible = True
            xlsObj.apExcel.Application.show()
        End If
        ' Restores the shared engine flag saved at entry so later exports use the previous
        ' setting.
        comExcel.xlsSpireMk = lSwap
        Return -1
    End Function
    '---------------------------------------
    ' spire prog for excel
    Public Function PrintExcelSP(ByVal lOutKind As Integer, ByVal lKind As Integer, ByVal lTitle As String, ByVal lUnit As String) As Integer
        ' An array of empty formats, so no column gets a number format.
        Dim lFmt((Me.ColumnCount + 1)) As String
        Return PrintExcelSP(lOutKind, lKind, lTitle, lUnit, lFmt)
    End Function
    ''' <summary>
    ''' Always writes through a new comExcel in Spire mode. The title goes in row 1 column 1, and
    ''' the unit in row 1 at column ColumnCount-1. Headers go on row 3 and data from row 4, whatever
    ''' the template marker says. The row-header column is added only when it is wider than 60
    ''' pixels, which shifts data one column right.
    ''' </summary>
    Public Function PrintExcelSP(ByVal lOutKind As Integer, ByVal lKind As Integer, _
                ByVal lTitle As String, ByVal lUnit As String, ByVal lFmt() As String) As Integer
        Dim lTarFile As String = ""
        Dim lExcelName As String = ""
        Dim lInt, lIntr As Integer, lCnt As Integer
        Dim lRowCnt As Integer = 0
        Dim lRowKey As Integer = 0
        Dim lCol((Me.ColumnCount + 1)) As Integer
        Dim lTitle2, lData As String
        Dim lRowNum As Integer
        Dim lG2 As Integer = 0
        Dim lSwap As Integer
        lTitle2 = lTitle
        On Error GoTo L0
        xlsObj = New comExcel
        comExcel.xlsSpireMk = 1
        lTitle2 = lTitle2.Replace("|", "_").Replace("/", "_")
        ' Titles over 100 characters are cut to 80 plus 等.
        If Len(lTitle2) > 100 Then lTitle2 = Mid(lTitle2, 1, 80) & "等" '---檔案要短，使用者才不會離開-----
        If Len(lTitle2) > 0 Then lTarFile = common.getWorkPath() & lTitle2 & common.getRandom(9)
        '-------------讀excel檔案設定----
        If Not xlsObj.read(lKind, "", Format(lOutKind, ""), lTarFile) Then
        End If
        xlsObj.open(lTarFile)
        lExcelName = xlsObj.getSheetName(1)
        xlsObj.setCell(1, lExcelName, 1, 1, lTitle, "", "", 18, 1, 0, 0, 0)
        xlsObj.setCell(1, lExcelName, 1, Me.ColumnCount - 1, lUnit, "", "", 12, 1, 0, 0, 0)
        xlsObj.setRowHeight(1, lExcelName, 1, 30)
        '------第一欄若要有標題，--第一個String前面加chr(1)-----
        xlsObj.setBaseCell(1, lExcelName, lRowCnt, lRowKey, "#datah#")
        If lRowKey > 1 OrElse lRowCnt > 1 Then
            '----------若有#cond欄位---第二行以前是空白-----
        Else
            xlsObj.setBaseCell(1, lExcelName, lRowCnt, lRowKey, "#data#")
        End If
        If Me.RowHeadersVisible Then
            If Me.RowHeadersWidth > 60 Then
                lG2 = 1
                xlsObj.setColumnWidth(1, lExcelName, 1, getWidthLen(Me.RowHeadersWidth))
            End If
        End If
        If lRowCnt <= 0 Then lRowCnt = 1
        Dim lCol2 As Integer = lG2
        For lCnt = 0 To Me.ColumnCount - 1
            lCol(lCnt) = getWidthLen(Me.Columns(lCnt).Width)
            If Me.Columns(lCnt).Visible Then
                lCol2 = lCol2 + 1
                If Me.ColumnHeadersVisible Then
                    xlsObj.setColumnWidth(1, lExcelName, lCol2, lCol(lCnt))
                    xlsObj.setCell(1, lExcelName, lCol2, 3, "", Me.Columns(lCnt).HeaderText, "", "", 12, 1, 0, 0, 0)
                End If
                ' A non-empty format for a column is applied to that output column from row 4
                ' through row RowCount.
                If Len(lFmt(lCnt)) > 0 Then
                    xlsObj.setCellAttr(1, lExcelName, comExcel.getCellName(lCol2, 4) & ":" & comExcel.getCellName(lCol2, Me.RowCount), lFmt(lCnt), "", 0, 0, 0, 0, 0)
                End If
            End If
        Next
        xlsObj.replaceCell(1, lExcelName, "#date#", Format(common.sDate, ""))
        xlsObj.replaceCell(1, lExcelName, "#title#", Format(lTitle, ""))
        xlsObj.replaceCell(1, lExcelName, "#unit#", Format(lUnit, ""))
        lRowKey = 4
        lRowNum = lRowKey
        '<--------------------新增一筆尚未經過8K bytes的資料放入map-table----------------->
        Dim lSb As New System.Text.StringBuilder
        For lInt = 0 To Me.RowCount - 1
            With Me.Rows(lInt)
                lCnt = 0
                If Me.Rows(lInt).Visible Then
                    If lG2 > 0 Then
                        lData = ""
                        lData = RTrim(.HeaderCell.Value)
                        lData = common.getAppendData(lData)
                        lSb.Append(lData).Append(ChrW(9))
                    End If
                    For lIntr = 0 To Me.ColumnCount - 1
                        If lCol(lIntr) > 0 AndAlso Me.Columns(lIntr).Visible Then
                            lCnt = lCnt + 1
                            lData = ""
                            lData = RTrim(.Cells(lIntr).Value)

                            '--如果資料有數子分隔符號-- xx,xxx...-則將數字符號全刪除再寫入 在excel轉回數字型態--
                            lData = common.getAppendData(lData)
                            lSb.Append(lData).Append(ChrW(9))
                        End If
                    Next
                    lRowNum = lRowNum + 1
                    lSb.Append(ChrW(13))
                    If Len(lSb.ToString) > xlsObj.sStrWriteBuffer Then
                        xlsObj.pastData(2, lExcelName, lRowCnt, lRowKey, lSb.ToString)
                        lRowKey = lRowNum
                        lSb.Clear()
                    End If
                End If
            End With
        Next
        If Len(lSb.ToString) > 0 Then
            xlsObj.saveSPFile()
            xlsObj.pastData(2, lExcelName, lRowCnt, lRowKey, lSb.ToString)
            xlsObj.deleteRow(1, lExcelName, lRowNum)
            xlsObj.saveSPFile()
            lRowKey = lRowNum
        End If
        printFileName = lTarFile
        xlsObj.xlsShow(1)
        comExcel.xlsSpireMk = lSwap
        Return -1
' Errors are skipped silently and execution continues with the next statement.
L0:
        Resume Next
    End Function
#End Region
    Public Function saveCSV(ByVal lTitle As String) As String
        ' Writes to common.getOutPath() under a generated name.
        Return saveCSV(lTitle, common.getOutPath())
    End Function
    Public Function saveCSV(ByVal lTitle As String, ByVal lOutPath As String) As String
        Return saveCSV(lTitle, lOutPath, "")
    End Function
    ''' <summary>
    ''' Returns the written path. The name is the title, an underscore, a random part and .csv, or
    ''' lSouFile (with .csv added when it has no dot). An existing lSouFile target is deleted after
    ''' a Yes answer; No switches to a generated name. A backslash is appended to the folder when
    ''' missing.
    ''' </summary>
    Public Function saveCSV(ByVal lTitle As String, ByVal lOutPath As String, ByVal lSouFile As String) As String
        If Len(lOutPath) = 0 Then lOutPath = common.getOutPath()
        If Not Mid(lOutPath, Len(lOutPath), 1) = "\" Then lOutPath = lOutPath & "\"
        Dim lInt, lIntr As Integer
        Dim lWidth((Me.ColumnCount + 1)) As Integer
        '------產生檔案名稱-----
        Dim lTar As String = lOutPath & lTitle & "_" & common.getRandom(9) & ".csv"
        Dim lSb As New System.Text.StringBuilder
        Dim lAns As MsgBoxResult
        '------得到sour--source file---
        If Len(lSouFile) > 0 Then
            lTar = lOutPath & lSouFile
            If InStr(lSouFile, ".", vbTextCompare) = 0 Then lTar &= ".csv"
            '--------若檔案已存在，要問是否要override檔案----
            If Len(Dir(lTar, FileAttribute.Normal)) > 0 Then
                lAns = MsgBox("檔案(" & lTar & ") 已存在，是否確定覆蓋該檔案?", vbYesNo)
                If lAns = MsgBoxResult.Yes Then
                    comIO.killFile(lTar)
                Else
                    MsgBox("產生檔案已取消!")
                    lTar = lOutPath & lTitle & "_" & common.getRandom(9) & ".csv"
                End If
            End If
        End If
        Call comIO.writeFileOpen(3, lTar)

        ' The header line starts with a quoted blank field for the row-header column; every field,
        ' including the last, is followed by a comma.
        lSb.Append(ChrW(34) & " " & ChrW(34) & ",")
        lWidth(0) = 10
        '-------計算每一個欄位寬度---
        For lInt = 0 To Me.ColumnCount - 1
            lWidth(lInt + 1) = getWidthLen(Me.Columns(lInt).Width)
            If Not Me.Columns(lInt).Visible Then lWidth(lInt + 1) = 0
            If lWidth(lInt + 1) > 0 AndAlso Me.ColumnHeadersVisible Then
                lSb.Append(ChrW(34)).Append(Me.Columns(lInt).HeaderText).Append(ChrW(34)).Append(",")
            End If
        Next
        If Len(lSb.ToString) > 0 Then
            comIO.writeFileLine(3, lSb.ToString())
        End If
        '-----------印資料-----
        For lInt = 0 To Me.RowCount - 1
            lSb.Clear()
            With Me.Rows(lInt)
                If Me.Rows(lInt).Visible Then
                    ' Every line writes a row-header value, matching the header line's leading
                    ' field.
                    If lWidth(0) > 0 Then lSb.Append(ChrW(34)).Append(RTrim(.HeaderCell.Value)).Append(ChrW(34)).Append(",")
                    For lIntr = 0 To Me.ColumnCount - 1
                        If lWidth(lIntr + 1) > 0 AndAlso Me.Columns(lIntr).Visible Then
                            ' Only values containing a comma are quoted; other values are written
                            ' as they are, right-trimmed.
                            If InStr(.Cells(lIntr).Value, ",", vbTextCompare) > 0 Then
                                lSb.Append(ChrW(34)).Append(RTrim(.Cells(lIntr).Value)).Append(ChrW(34)).Append(",")
                            Else
                                lSb.Append(RTrim(.Cells(lIntr).Value)).Append(",")
                            End If
                        End If
                    Next
                End If
                ' Each grid row writes one line, so a hidden row leaves an empty line.
                comIO.writeFileLine(3, lSb.ToString())
            End With
        Next
        comIO.writeFileClose(3)

        Return lTar
    End Function
#Region "Html/json 報表輸出處理---"
    Public Function PrintSWF(ByVal lOutKind As Integer, ByVal lTitle As String, ByVal lUnit As String) As Integer
        Return PrintSWF(lOutKind, lTitle, lUnit, Me)
    End Function
    ''' <summary>
    ''' A nonzero lSwap exports a transposed copy: grid columns become rows and row headers become
    ''' column headers, built in a new grid.
    ''' </summary>
    Public Function PrintSWF(ByVal lSwap As Integer, ByVal lOutKind As Integer, ByVal lTitle As String, ByVal lUnit As String) As Integer
        Dim lRtr As Integer
        Select Case lSwap
            Case 0
                lRtr = PrintSWF(lOutKind, lTitle, lUnit, Me)
            Case Else
                Dim lGrid As New DataGridView
                Dim lRow, lCol As Integer
                lGrid.RowCount = Me.ColumnCount : lGrid.ColumnCount = Me.RowCount
                For lRow = 0 To Me.ColumnCount - 1
                    lGrid.Rows(lRow).HeaderCell.Value = Me.Columns(lRow).HeaderCell.Value
                Next
                For lRow = 0 To Me.RowCount - 1
                    lGrid.Columns(lRow).HeaderCell.Value = Me.Rows(lRow).HeaderCell.Value
                    For lCol = 0 To Me.ColumnCount - 1
                        lGrid.Rows(lCol).Cells(lRow).Value = Me.Rows(lRow).Cells(lCol).Value
                    Next
                Next
                lRtr = PrintSWF(lOutKind, lTitle, lUnit, lGrid)
        End Select
        Return lRtr
    End Function
    ''' <summary>
    ''' lOutKind minus 100000 selects the output. Below 600 it builds JavaScript statements
    ''' appending chart XML to lvardata, and 600 to 699 fills an HTML template with a data array.
    ''' Other kinds produce no file and open no browser. Example: 100203 gives kind 203, whose last
    ''' digit 3 is below 5, so a series chart is built.
    ''' </summary>
    Public Function PrintSWF(ByVal lOutKind As Integer, ByVal lTitle As String, ByVal lUnit As String, ByVal lGrid As DataGridView) As Integer
        Dim lInt, lIntr As Integer
        Dim lWork, lData As String
        Dim lKind As Integer
        Dim lOutPath As String = ""
        lKind = lOutKind - 100000
        lData = ""
        lWork = common.sRtnMark & "var lvardata="" "";" & common.sRtnMark
        If lKind < 600 Then
            ' Last digit 0 to 4 builds series and graphs: row headers become x values (h plus the
            ' row number when blank), and each column becomes a graph of getValue numbers. Last
            ' digit 5 to 9 builds a pie with one slice per cell.
            If lKind Mod 10 < 5 Then
                lData = "<chart><series>"
                lWork &= "lvardata+=""" & lData & """;" & common.sRtnMark : lData = ""
                For lInt = 0 To lGrid.RowCount - 1
                    If Len(Trim(lGrid.Rows(lInt).HeaderCell.Value & "")) > 0 Then
                        ' Text is XML-escaped first, then escaped for the JavaScript string
                        ' literal it is appended into.
                        lData &= "<value xid='x" & Format(lInt + 1, "") & "'>" & getScriptText(System.Security.SecurityElement.Escape(Trim(lGrid.Rows(lInt).HeaderCell.Value & ""))) & "</value>"
                    Else
                        lData &= "<value xid='x" & Format(lInt + 1, "") & "'>h" & Format(lInt + 1, "") & "</value>"
                    End If
                    lWork &= "lvardata+=""" & lData & """;" & common.sRtnMark : lData = ""
                Next
                lData &= "</series>"
                lWork &= "lvardata+=""" & lData & """;" & common.sRtnMark : lData = ""
                lData &= "<graphs>"
                For lIntr = 0 To lGrid.ColumnCount - 1
                    lData &= "<graph gid='y" & Format(lIntr + 1, "") & "' title='" & getScriptText(System.Security.SecurityElement.Escape(Trim(lGrid.Columns(lIntr).HeaderText))) & "'>"
                    lWork &= "lvardata+=""" & lData & """;" & common.sRtnMark : lData = ""
                    For lInt = 0 To lGrid.RowCount - 1
                        lData &= "<value xid='x" & Format(lInt + 1, "") & "'>" & getValue(Trim(lGrid.Rows(lInt).Cells(lIntr).Value)) & "</value>"
                        lWork &= "lvardata+=""" & lData & """;" & common.sRtnMark : lData = ""
                    Next
                    lData &= "</graph>"
                    lWork &= "lvardata+=""" & lData & """;" & common.sRtnMark : lData = ""
                Next
                lData &= "</graphs></chart>"
                lWork &= "lvardata+=""" & lData & """;" & common.sRtnMark
            Else
                lData = "<pie>"
                lWork &= "lvardata+=""" & lData & """;" & common.sRtnMark : lData = ""
                '------------------------------------
                For lIntr = 0 To lGrid.ColumnCount - 1
                    lTitle = Trim(lGrid.Columns(lIntr).HeaderText & "")
                    If Len(lTitle) = 0 Then lTitle = "h" & Format(lIntr + 1, "")
                    For lInt = 0 To lGrid.RowCount - 1
                        ' Each slice is titled column/row header, and only the first cell's slice
                        ' gets pull_out.
                        lData &= "<slice title='" & getScriptText(System.Security.SecurityElement.Escape(lTitle & "/" & Trim(lGrid.Rows(lInt).HeaderCell.Value))) & "' "
                        If lInt = 0 AndAlso lIntr = 0 Then lData &= " pull_out='true' "
                        lData &= ">" & Format(getValue(Trim(lGrid.Rows(lInt).Cells(lIntr).Value)), "") & "</slice>"
                        lWork &= "lvardata+=""" & lData & """;" & common.sRtnMark : lData = ""
                    Next
                Next
                '------------------------------------
                lData &= "</pie>"
                lWork &= "lvardata+=""" & lData & """;" & common.sRtnMark
            End If
            lOutPath = writeHtml(lKind, Trim(lTitle), Trim(lUnit), lWork, "lvardata")
        ElseIf lKind < 700 Then
            Dim lWidh As Integer = 0
            lData = ""
            Dim lHtml As String = readHtml(lKind) '-----先讀取固定html-template----
            Dim lVar As String = ""

            lData = common.sRtnMark

            ' Column headers are HTML-encoded into #hN# placeholders and also collected as
            ' ltitle[N] assignments for #deftitle#. A blank header becomes C plus its number.
            For lInt = 0 To lGrid.ColumnCount - 1
                lWork = lGrid.Columns(lInt).HeaderText & ""
                If Len(lWork) = 0 Then lWork = "C" & Format(lInt + 1, "")
                lHtml = getReplace(lHtml, "#h" & Format(lInt, "") & "#", System.Net.WebUtility.HtmlEncode(lWork))
                lVar &= common.sRtnMark & "ltitle[" & Format(lInt, "") & "]=""" & getScriptText(lWork) & """;"
            Next
            ' Each row becomes an object {head:'…',h0:…,h1:…}, with numbers from getValue,
            ' comma-separated between rows. lWidh tracks the longest formatted value for #maxlen#.
            For lInt = 0 To lGrid.RowCount - 1
                lWork = lGrid.Rows(lInt).HeaderCell.Value & ""
                If Len(lWork) = 0 Then lWork = "H" & Format(lInt + 1, "")
                lData &= "{head:'" & getScriptText(lWork) & "'"
                For lIntr = 0 To lGrid.ColumnCount - 1
                    lWork = Format(getValue(Trim(lGrid.Rows(lInt).Cells(lIntr).Value)), "")
                    If Len(lWork) > lWidh Then lWidh = Len(lWork)
                    lData &= ",h" & Format(lIntr, "") & ":" & lWork
                Next
                lData &= "}"
                If lInt < lGrid.RowCount - 1 Then lData &= ","
                lData &= common.sRtnMark
            Next
            lWork = "#rowcnt#"
            Dim lWork2 As String = Format(lGrid.RowCount, "")
            lHtml = getReplace(lHtml, lWork, lWork2)
            lWork2 = "#colcnt#"
            lWork = Format(lGrid.ColumnCount, "")
            lHtml = getReplace(lHtml, lWork2, lWork)
            lWork = "#maxlen#"
            lWork2 = Format(lWidh, "")
            lHtml = getReplace(lHtml, lWork, lWork2)
            lWork2 = "#vardata#"
            lHtml = getReplace(lHtml, lWork2, lData)
            lWork = "#deftitle#"
            lHtml = getReplace(lHtml, lWork, lVar)
            ' Mode 0 makes writeHtml use the finished page as it is instead of loading another
            ' template.
            lOutPath = writeHtml(0, lTitle, lUnit, lHtml, "lvardata")
        End If
        printFileName = lOutPath
        If Len(lOutPath) > 0 Then
            Call common.showBrowser(lOutPath)
        End If
        Return -1
    End Function
    ''' <summary>
    ''' Escapes text for a JavaScript string literal. Backslash goes first so backslashes added
    ''' later are not doubled. &lt; becomes \x3C so data containing &lt;/script&gt; cannot end an
    ''' enclosing script element. Example: a'b becomes a\'b.
    ''' </summary>
    Private Shared Function getScriptText(ByVal lText As String) As String
        Return lText.Replace("\", "\\").Replace("'", "\'").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace("<", "\x3C")
    End Function
    Public Shared Function readHtml(ByVal lMode As Integer) As String
        ' Template id is swf plus the mode, loaded with kind 25.
        Return readHtml(25, "swf" & Format(lMode, "0"))
    End Function
    ''' <summary>
    ''' Loads template text from table std15 where kinds is lKind plus 50 and funid matches, with
    ''' apostrophes doubled for the SQL literal. It reads the marked sections of the first row's
    ''' content1 memo through comText. A missing row shows a message and returns an empty string.
    ''' </summary>
    Public Shared Function readHtml(ByVal lKind As Integer, ByVal lFunid As String) As String
        Dim lData, lSql, lFunId2, lData1 As String
        Dim lKey As Integer
        Dim lDrw As DataRow
        Dim lDir As String = ""
        '--------得到html檔案-----
        lSql = "select * from std15 where kinds=" & common.setFormat(lKind + 50, "0") & "  and funid='" & Replace(lFunid, "'", "''") & "' "
        If Not comDB.tableOpen(1, 32, lSql, "std15") Then
            MsgBox("圖定義檔格式不存在(" & Format(lFunid, "") & ")!")
            Return ""
        End If
        lDrw = comDB.tableGetSource(32).Rows(0)
        Call comText.memoStart(3, lDrw, "content1")
        While True
            lKey = 3
            lFunId2 = comText.memoGetMark(lKey, lData1)
            ' END or an empty mark ends the read. Each TXT section replaces lData, so only the
            ' last one is returned.
            If lFunId2 = "END" OrElse lFunId2 = "" Then
                Return lData
            End If
            If lFunId2 = "TXT" Then
                ' With database mode 3, the connect string up to its last slash is passed to
                ' common.getHtmlHref as the base directory.
                If comDB.DBSet(1).mode = 3 Then
                    lDir = comDB.DBSet(1).connect
                    If InStrRev(lDir, "/", , vbTextCompare) > 0 Then lDir = Mid(lDir, 1, InStrRev(lDir, "/", , vbTextCompare))
                End If
                Dim lInt As Integer = 1
                ' Spaces after </td are removed in three passes, and a run of spaces after </td>
                ' in five.
                While lInt <= 3
                    lData1 = getReplace(lData1, "</td  ", "</td")
                    lData1 = getReplace(lData1, "</td ", "</td")
                    lInt = lInt + 1
                End While
                lInt = 1
                While lInt <= 5
                    lData1 = getReplace(lData1, "</td>          ", "</td>")
                    lInt = lInt + 1
                End While
                lData = common.getHtmlHref(lData1, lDir)
            End If
        End While
        Return lData
    End Function
    ''' <summary>
    ''' Mode 0 treats lVarData as the whole page; other modes load template readHtml(lMode) and
    ''' insert lVarData at #vardata#. Title, unit and blanking placeholders are then filled. The
    ''' quoted "#data#" token, quotes included, becomes the variable name in lData. Returns the
    ''' relative file name written.
    ''' </summary>
    Public Function writeHtml(ByVal lMode As Integer, ByVal lTitle As String, ByVal lUnit As String, ByVal lVarData As String, ByVal lData As String) As String
        On Error Resume Next
        Dim lData1, lData2, lWork As String
        Dim lTar As String
        Dim lInt, lIntr As Integer
        If lMode = 0 Then
            lData2 = lVarData
        Else
            lData2 = readHtml(lMode)
        End If
        lData1 = "#titlenm#" : lWork = Trim(lTitle)
        lData2 = getReplace(lData2, lData1, lWork)
        lWork = "#unitnm#" : lData1 = Trim(lUnit)
        lData2 = getReplace(lData2, lWork, lData1)
        lData1 = "#codnm1#" : lWork = ""
        lData2 = getReplace(lData2, lData1, lWork)
        lWork = "#vardata#" : lData2 = getReplace(lData2, lWork, lVarData)
        lWork = """#data#""" : lData2 = getReplace(lData2, lWork, lData)
        lWork = "#fwdh#" : lData1 = "" : lData2 = getReplace(lData2, lWork, lData1)
        lData1 = "#fght#" : lWork = "" : lData2 = getReplace(lData2, lData1, lWork)
        '-----排除所有web但保留web找到</web>且需排掉已下的字串==-
        While InStr(1, lData2, "<web>", vbTextCompare) > 0
            lInt = InStr(1, lData2, "<web>", vbTextCompare)
            lIntr = InStr(lInt + 1, lData2, "</web>", vbTextCompare)
            If lInt > 0 AndAlso lIntr > 0 Then
                lData2 = Mid(lData2, 1, lInt - 1) & Mid(lData2, lIntr + 6)
            Else
                Exit While
            End If
        End While
        lTar = common.getRandom(6) & ".htm"
        ' An existing file with the same name is deleted first; if none exists, the error is
        ' skipped by Resume Next.
        Kill(lTar)
        If lMode = 0 Then Call comIO.writeFileText(8, lTar, lData2, 0) Else Call comIO.writeFileTextBig5(lTar, lData2)
        Return lTar
    End Function
#End Region
    ''' <summary>
    ''' Serializes row count, column count, each row height and each column width as marked entries.
    ''' setAttrFormat reads them back in that order.
    ''' </summary>
    Public Function getAttrFormat() As String
        Dim lInt As Integer
        Dim lData As String = ""
        lData &= setStrFormat("MR", Me.RowCount)
        lData &= setStrFormat("MC", Me.ColumnCount)
        For lInt = 0 To Me.RowCount - 1
            lData &= setStrFormat("H", Format(Me.Rows(lInt).Height, ""))
        Next
        For lInt = 0 To Me.ColumnCount - 1
            lData &= setStrFormat("W", Format(Me.Columns(lInt).Width, ""))
        Next
        Return lData
    End Function
    ''' <summary>
    ''' MR and MC must come before H and W so the rows and columns exist. H and W entries apply to
    ''' successive rows and columns through their own counters, and reading stops at END or an empty
    ''' mark.
    ''' </summary>
    Public Sub setAttrFormat(ByVal lSou As String)
        Dim lInt, lIntr, lKey As Integer
        Dim lData As String
        Dim lWork As String
        lInt = 0 : lIntr = 0
        Call comText.memoTextStart(3, lSou)
        While True
            lKey = 3
            lWork = comText.memoGetMark(lKey, lData)
            If lWork = "END" OrElse lWork = "" Then
                Return
            End If
            Select Case lWork
                Case "MR"
                    Me.RowCount = Val(lData)
                Case "MC"
                    Me.ColumnCount = Val(lData)
                Case "H"
                    Me.Rows(lInt).Height = Val(lData)
                    lInt = lInt + 1
                Case "W"
                    Me.Columns(lIntr).Width = Val(lData)
                    lIntr = lIntr + 1
            End Select
        End While
    End Sub
    ''' <summary>
    ''' An empty lComboStr adds a text column. Otherwise a combo column starts with an empty item
    ''' followed by each tab-terminated piece, so every item must end with a tab: "A\tB\t" yields
    ''' "", "A", "B".
    ''' </summary>
    Public Sub setGridColumn(ByVal lHeader As String, ByVal lName As String, ByVal lComboStr As String)
        Dim lCol As System.Windows.Forms.DataGridViewColumn
        If Len(lComboStr) = 0 Then
            lCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
            lCol.Name = lName
            lCol.HeaderText = lHeader
            Me.Columns.Add(lCol)
        Else
            Dim lCol2 As System.Windows.Forms.DataGridViewComboBoxColumn
            lCol2 = New System.Windows.Forms.DataGridViewComboBoxColumn()
            With lCol2
                .Name = lName
                Dim lInd1 As Integer
                lInd1 = 1 : .Items.Add("")
                While InStr(lInd1, lComboStr, vbTab, vbTextCompare) > 0
                    .Items.Add(Mid(lComboStr, lInd1, InStr(lInd1, lComboStr, vbTab, vbTextCompare) - lInd1))
                    lInd1 = InStr(lInd1, lComboStr, vbTab, vbTextCompare) + 1
                End While
                .HeaderText = lHeader
            End With
            Me.Columns.Add(lCol2)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the combo's list from the distinct non-empty values in its column, in first-seen
    ''' row order, after a leading empty item. Collection keys ignore letter case, so "abc" and
    ''' "ABC" count as one value.
    ''' </summary>
    Public Sub setItem(ByRef lCombo As DataGridViewComboBoxColumn, ByVal lComboStr As String)
        Dim lInt As Integer
        Dim lName As String = lCombo.Name()
        Dim lCode As String
        Dim lCol As Collection
        lCol = New Collection
        For lInt = 0 To Me.RowCount - 1
            If Len(Me.Rows(lInt).Cells(lName).Value) > 0 Then
                lCode = Me.Rows(lInt).Cells(lName).Value
                If Not lCol.Contains(lCode) Then
                    lCol.Add(lCode, lCode)
                End If
            End If
        Next
        '-----得到不同的code之後，將code放入statement.itementry中---
        With lCombo.Items
            .Clear()
            .Add("")
            For lInt = 1 To lCol.Count
                .Add(lCol(lInt))
            Next
        End With
        Return
    End Sub
    ''' <summary>
    ''' Negative positions are ignored. A row above the first displayed row, or more than 20 rows
    ''' below it, is scrolled to appear second from the top (rows under 3 scroll to the top).
    ''' Example: first row 10 and target 50 scrolls to 49. Columns use a window of 5 the same way,
    ''' and errors are skipped.
    ''' </summary>
    Public Sub setFocus(ByVal lRow As Integer, ByVal lCol As Integer)
        If lRow < 0 OrElse lCol < 0 Then Exit Sub
        On Error Resume Next
        gPrvRow = 0 : gPrvCol = 0
        Dim lInt, lIntr As Integer
        lInt = lRow : lIntr = lCol
        If Me.FirstDisplayedScrollingRowIndex > lRow OrElse Me.FirstDisplayedScrollingRowIndex + 20 < lRow Then
            If lInt < 3 Then lInt = 1
            Me.FirstDisplayedScrollingRowIndex = lInt - 1
        End If
        If Me.FirstDisplayedScrollingColumnIndex > lCol OrElse Me.FirstDisplayedScrollingColumnIndex + 5 < lCol Then
            If lIntr < 3 Then lIntr = 1
            Me.FirstDisplayedScrollingColumnIndex = lIntr - 1
        End If
        Me.CurrentCell = Me.Rows(lRow).Cells(lCol)
    End Sub
    Public Sub setFocus(ByVal lCol As Integer)
        ' Keeps the current row and moves only the column.
        setFocus(Me.CurrentCell.RowIndex, lCol)
    End Sub
    ''' <summary>
    ''' With drop modes 1 to 9, a left press starts a drag carrying the row index under the pointer.
    ''' If that row is part of a multi-row selection, @ and ",index" for every selected row are
    ''' appended. Example: pointer row 4 with rows 4, 2 and 7 selected sends 4@,4,2,7.
    ''' </summary>
    Public Overridable Sub DataGridView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If dropMark > 0 AndAlso dropMark < 10 AndAlso (e.Button And MouseButtons.Left) = MouseButtons.Left Then
            Dim lRow2 As Integer = getRowByPos(1, e.X, e.Y)
            Dim lRow As String = Format(lRow2, "")
            If Me.SelectedRows.Count > 1 Then
                Dim lSb As New System.Text.StringBuilder
                Dim lFind As Integer = 0
                Dim lInt As Integer
                For lInt = 0 To Me.SelectedRows.Count - 1
                    If lRow2 = Me.SelectedRows.Item(lInt).Index Then lFind = 1
                    lSb.Append(",").Append(Me.SelectedRows.Item(lInt).Index)
                Next
                If lFind > 0 Then
                    lRow &= "@" & lSb.ToString
                End If
            End If
            Me.DoDragDrop(lRow, DragDropEffects.Copy)
        End If
    End Sub
    ''' <summary>
    ''' Modes other than 10 and 11 leave the drag effect unchanged.
    ''' </summary>
    Public Overridable Sub DataGridView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver
        curGrid = Me
        Select Case dropMark
            Case 10 '----複製
                e.Effect = DragDropEffects.Copy
            Case 11 '----搬移
                e.Effect = DragDropEffects.Move
        End Select
    End Sub
    '------------取得已排序之drag row值
    Public Shared Function getDragRow(ByVal e As System.Windows.Forms.DragEventArgs) As Integer()
        ' Returns the dragged row indexes sorted ascending. After @ the code skips the following
        ' comma, zero-pads each index to four digits so text sorting matches numeric order, sorts,
        ' then converts back. Example: 4@,4,2,7 gives 2, 4, 7. Without @ the single index is
        ' returned.
        Dim lData As String = e.Data.GetData(GetType(System.String))
        Dim lInt As Integer
        Dim lImage(0) As Integer
        If InStr(lData, "@", vbTextCompare) > 0 Then
            lData = Mid(lData, InStr(lData, "@", vbTextCompare) + 2)
            Dim lSend() As String = Split(lData, ",", , vbTextCompare)
            For lInt = 0 To lSend.Length - 1
                lSend(lInt) = Format(Val(lSend(lInt)), "0000")
            Next
            ReDim Preserve lSend(lSend.Length - 1)
            ReDim lImage(lSend.Length - 1)
            Array.Sort(lSend)
            For lInt = 0 To lSend.Length - 1
                lImage(lInt) = Val(lSend(lInt))
            Next
        Else
            lImage(0) = Val(lData)
        End If
        Return lImage
    End Function
    '-------取得dataGridView row by pos lKind=2.已經是正確位置不用算loaction
    Public Function getRowByPos(ByVal lKind As Integer, ByVal lSX As Integer, ByVal lSY As Integer) As Integer
        ' Kinds 0 and 1 take Y as grid-relative. Other kinds subtract the Top of the grid and of
        ' every ancestor. Scanning starts at the first displayed row, and RowCount is returned
        ' when Y is over no row or the scan reaches a row with no display rectangle.
        Dim lInt As Integer
        Dim lFst As Integer = Me.Rows.GetFirstRow(DataGridViewElementStates.Displayed)
        Dim lRect As Rectangle
        Dim lTop As Single
        Dim lY As Integer
        Dim lPos As Object
        Select Case lKind
            Case 0, 1
                lY = lSY
            Case Else
                lTop = Me.Top
                lPos = Me.Parent
                Do
                    lTop = lTop + lPos.top
                    If lPos.Parent Is Nothing Then Exit Do
                    lPos = lPos.Parent
                Loop
                lY = lSY - lTop
        End Select
        If lFst >= 0 Then
            '----處理控管Ｙ軸--------
            For lInt = lFst To Me.RowCount - 1
                lRect = GetRowDisplayRectangle(lInt, True)
                If lRect.Bottom <= 0 Then Return Me.RowCount
                If lY >= lRect.Top AndAlso lY <= lRect.Bottom Then
                    Return lInt
                End If
            Next
        End If
        Return Me.RowCount
    End Function
    '-------取得dataGridView column by pos lKind=2.已經是正確位置不用算loaction
    Public Function getColByPos(ByVal lKind As Integer, ByVal lSX As Integer, ByVal lSY As Integer) As Integer
        ' Works like getRowByPos along X. A column with no display width is returned as it is
        ' reached, and the first displayed column is returned when X matches nothing.
        Dim lInt As Integer
        Dim lFst As Integer = Me.Columns.GetFirstColumn(DataGridViewElementStates.Displayed).Index
        Dim lRect As Rectangle
        Dim lLeft As Single = 0
        Dim lX As Integer
        Dim lPos As Object
        Select Case lKind
            Case 0, 1
                lX = lSX
            Case Else
                lLeft = Me.Left
                lPos = Me.Parent
                Do
                    lLeft = lLeft + lPos.Left
                    If lPos.Parent Is Nothing Then Exit Do
                    lPos = lPos.Parent
                Loop
                lX = lSX - lLeft
        End Select
        If lFst >= 0 Then
            '----處理控管Ｘ軸--------
            For lInt = lFst To Me.ColumnCount - 1
                lRect = GetColumnDisplayRectangle(lInt, True)
                If lRect.Width <= 0 Then Return lInt
                If lX >= lRect.Left AndAlso lX <= lRect.Right Then
                    Return lInt
                End If
            Next
        End If
        Return lFst
    End Function
#Region "Combo 結合--------"
    ''' <summary>
    ''' Registers a ComboBox to float over column lCol of the current row; the grid offset is cached
    ''' on first use.
    ''' </summary>
    Public Sub addCombo(ByVal lCol As Integer, ByVal lCombo As ComboBox)
        gComboObj(gComboCnt) = lCombo
        gComboCol(gComboCnt) = lCol
        gComboMark(gComboCnt) = -1
        gComboCnt += 1
        If gBaseMk = 0 Then
            Call setGridPos()
        End If
    End Sub
    Public Sub moveComboItem(ByVal lRow As Integer)
        ' A repeat call for the same non-negative row does nothing; a negative row is clamped to
        ' 0.
        If gComboCnt = 0 OrElse (gComboRow = lRow AndAlso lRow >= 0) Then Exit Sub
        If lRow < 0 Then lRow = 0
        gComboRow = lRow
        Call moveComboItem()
    End Sub
    Public Sub moveComboItem()
        If gComboCnt <= 0 Then Exit Sub
        Dim lInt As Integer
        Dim lRowPos As Rectangle
        Dim lShow As Integer = -1
        ' The combo row is clamped to the last row. With no rows, every combo is disabled and
        ' hidden.
        If gComboRow >= Me.RowCount Then gComboRow = Me.RowCount - 1
        If gComboRow < 0 OrElse Me.RowCount <= 0 Then
            For lInt = 0 To gComboCnt - 1
                gComboObj(lInt).Enabled = 0
                gComboObj(lInt).Visible = 0
            Next
            Exit Sub
        End If
        Dim lRow As Integer = gComboRow
        If gBaseMk = 0 Then
            Call setGridPos()
        End If
        For lInt = 0 To gComboCnt - 1
            lRowPos = GetRowDisplayRectangle(lRow, True)
            gComboObj(lInt).Top = gBaseY + lRowPos.Top
            gComboObj(lInt).Height = lRowPos.Height
            lShow = -1
            ' A row whose display rectangle top is 0 or less, such as an undisplayed row, hides
            ' the combo, and read-only cells hide it too. Width is two pixels less than the
            ' column. The integers -1 and 0 convert to True and False.
            If lRowPos.Top <= 0 Then lShow = 0
            lRowPos = GetColumnDisplayRectangle(gComboCol(lInt), True)
            gComboObj(lInt).Left = gBaseX + lRowPos.Left
            gComboObj(lInt).Width = lRowPos.Width - 2
            If Me.Rows(gComboRow).Cells(gComboCol(lInt)).ReadOnly Then lShow = 0
            gComboObj(lInt).Enabled = lShow
            gComboObj(lInt).Visible = lShow
            gComboObj(lInt).Text = Me.Rows(gComboRow).Cells(gComboCol(lInt)).Value
        Next
    End Sub
    ''' <summary>
    ''' Copies each combo's text back into its cell on the current combo row; the copy is skipped
    ''' when that row is out of range.
    ''' </summary>
    Public Sub setComboItem()
        If gComboRow >= 0 AndAlso gComboRow < Me.RowCount Then
            Dim lInt As Integer
            For lInt = 0 To gComboCnt - 1
                Me.Rows(gComboRow).Cells(gComboCol(lInt)).Value = gComboObj(lInt).Text
            Next
        End If
    End Sub
    ''' <summary>
    ''' Saves combo text, then moves to the next column, or to column 0 of the next row after the
    ''' last column. On the last row the target row does not exist, and setFocus resumes past the
    ''' error without moving.
    ''' </summary>
    Public Sub nextCell(ByVal lCol As Integer)
        On Error Resume Next
        setComboItem()
        If lCol + 1 >= Me.ColumnCount Then
            If Me.CurrentCell.RowIndex < Me.RowCount Then
                Call setFocus(Me.CurrentCell.RowIndex + 1, 0)
            End If
        Else
            Call setFocus(lCol + 1)
        End If
    End Sub
    Public Function getRowPos(ByVal lKind As Integer, ByVal lRow As Integer) As Integer
        ' lKind is not read; a row that is not displayed has an empty rectangle and gives 0.
        Return GetRowDisplayRectangle(lRow, True).Bottom
    End Function
    Public Function getColPos(ByVal lKind As Integer, ByVal lCol As Integer) As Integer
        Return GetColumnDisplayRectangle(lCol, True).Left
    End Function
    ''' <summary>
    ''' Caches the grid's Left and Top within its parent and marks the cache valid.
    ''' </summary>
    Public Sub setGridPos()
        gBaseMk = 1
        gBaseX = 0
        gBaseY = 0
        gBaseX += Me.Left : gBaseY += Me.Top
    End Sub
#End Region
    ''' <summary>
    ''' Clearing slot 0 makes the next readBegin capture the sizing modes again.
    ''' </summary>
    Public Sub readClear()
        ReDim gDefVal(5)
        ReDim gDefPos(5)
    End Sub
    ''' <summary>
    ''' Starts a bulk load: sizing modes are captured once, the scroll position is saved, and the
    ''' grid is disabled. Automatic column and row sizing is switched off, header sizing set to
    ''' resizable, scrollbars hidden, layout suspended and a wait cursor shown, so adding rows does
    ''' not trigger resizing.
    ''' </summary>
    Public Sub readBegin()
        On Error Resume Next
        If gDefVal(0) = 0 Then
            gDefVal(1) = Me.AutoSizeColumnsMode
            gDefVal(2) = Me.AutoSizeRowsMode
            gDefVal(3) = Me.ColumnHeadersHeightSizeMode
            gDefVal(4) = Me.RowHeadersWidthSizeMode
            gDefVal(0) = 1
        End If
        gDefPos(1) = Me.FirstDisplayedScrollingRowIndex
        gDefPos(2) = Me.FirstDisplayedScrollingColumnIndex

        Me.Enabled = False
        If Not Me.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None Then Me.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        If Not Me.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None Then Me.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        If Not Me.ColumnHeadersHeightSizeMode = 0 Then Me.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing
        If Not Me.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing Then Me.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.EnableResizing
        Me.ScrollBars = ScrollBars.None
        Me.SuspendLayout()
        Me.Cursor = Cursors.WaitCursor
    End Sub
    ''' <summary>
    ''' Restores the captured modes, numbers the rows and scrolls back only to saved positions above
    ''' 0. Scrollbars are switched off and on around ResumeLayout, and the grid is re-enabled.
    ''' </summary>
    Public Sub readEnd()
        On Error Resume Next
        If Not Me.AutoSizeColumnsMode = gDefVal(1) Then Me.AutoSizeColumnsMode = gDefVal(1)
        If Not Me.AutoSizeRowsMode = gDefVal(2) Then Me.AutoSizeRowsMode = gDefVal(2)
        If Not Me.ColumnHeadersHeightSizeMode = gDefVal(3) Then Me.ColumnHeadersHeightSizeMode = gDefVal(3)
        If Not Me.RowHeadersWidthSizeMode = gDefVal(4) Then Me.RowHeadersWidthSizeMode = gDefVal(4)
        Call autoHead()
        Me.Cursor = Cursors.Arrow
        If gDefPos(1) > 0 Then Me.FirstDisplayedScrollingRowIndex = gDefPos(1)
        If gDefPos(2) > 0 Then Me.FirstDisplayedScrollingColumnIndex = gDefPos(2)
        Me.ScrollBars = ScrollBars.None
        Me.ResumeLayout()
        Me.Enabled = True
        Me.ScrollBars = ScrollBars.Both
    End Sub
    ''' <summary>
    ''' Above 60000 cells (rows times columns), column autosizing other than None, ColumnHeader or
    ''' DisplayedCells is reduced to DisplayedCells. Row autosizing is restored only below 10000
    ''' rows. Example: 2000 rows by 40 columns is 80000, so the limits apply. Scroll positions of 0
    ''' are restored too.
    ''' </summary>
    Public Sub readEnd2()
        On Error Resume Next
        '----如果大於6萬筆則AutoSizeColumnsMode不可以顯示----
        If Rows.Count * Columns.Count > 60000 Then
            Select Case gDefVal(1)
                Case DataGridViewAutoSizeColumnsMode.None, DataGridViewAutoSizeColumnsMode.ColumnHeader, _
                        DataGridViewAutoSizeColumnsMode.DisplayedCells
                    '---------已經設定不處理-----
                Case Else
                    Me.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
            End Select
            '-------如果大於1萬筆autosizerow不可以顯示------
            If Me.RowCount < 10000 Then
                If Not Me.AutoSizeRowsMode = gDefVal(2) Then Me.AutoSizeRowsMode = gDefVal(2)
            End If
        Else
            If Not Me.AutoSizeColumnsMode = gDefVal(1) Then Me.AutoSizeColumnsMode = gDefVal(1)
            If Not Me.AutoSizeRowsMode = gDefVal(2) Then Me.AutoSizeRowsMode = gDefVal(2)
        End If
        If Not Me.ColumnHeadersHeightSizeMode = gDefVal(3) Then Me.ColumnHeadersHeightSizeMode = gDefVal(3)
        If Not Me.RowHeadersWidthSizeMode = gDefVal(4) Then Me.RowHeadersWidthSizeMode = gDefVal(4)
        Call autoHead()
        Me.Enabled = True
        Me.ScrollBars = ScrollBars.Both
        Me.ResumeLayout()
        Me.Cursor = Cursors.Arrow
        If gDefPos(1) >= 0 Then Me.FirstDisplayedScrollingRowIndex = gDefPos(1)
        If gDefPos(2) >= 0 Then Me.FirstDisplayedScrollingColumnIndex = gDefPos(2)
    End Sub
    ''' <summary>
    ''' Meant to be called with the growing row count. It refreshes when the count matches RowCount
    ''' and the deadline has passed, then pushes the deadline two tickBase intervals ahead.
    ''' </summary>
    Public Sub readBreak(ByVal lRow As Integer)
        If Me.RowCount = lRow Then
            If readTime < Now.Ticks Then
                readTime = Now.Ticks + comDB.tickBase + comDB.tickBase
                Me.readBreak()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refreshes when lCurRow reaches lRow. lKind above 0 keeps the grid's Enabled state from
    ''' before the refresh, which is disabled after readBegin; otherwise the grid ends enabled.
    ''' </summary>
    Public Sub readBreak(ByVal lKind As Integer, ByVal lCurRow As Integer, ByVal lRow As Integer)
        If lCurRow = lRow Then
            Dim lMark As Integer = -1
            If lKind > 0 Then
                lMark = IIf(Me.Enabled, 1, 0)
            End If
            Call readBreak2(lMark)
        End If
    End Sub
    '---disabled----
    Public Sub readBreak()
        Call readBreak2(-1)
    End Sub
    ''' <summary>
    ''' Ends the batch so the grid repaints, lets pending UI events run, then starts a new batch.
    ''' Scrollbars are forced on, and the grid is enabled unless lMark is 0.
    ''' </summary>
    Public Sub readBreak2(ByVal lMark As Integer)
        On Error Resume Next
        Call readEnd2()
        stdForm.setDoevent()
        Call readBegin()
        ScrollBars = ScrollBars.Both
        If lMark <> 0 Then Enabled = True Else Enabled = False
    End Sub
    ''' <summary>
    ''' Returns a transposed copy: columns become rows and headers swap. A grid with no rows or
    ''' columns is first given one of each, which also changes this grid.
    ''' </summary>
    Public Function getSwap() As DataGridView
        Dim lRow, lCol As Integer
        Dim lGrid As New DataGridView
        On Error Resume Next
        If ColumnCount <= 0 Then ColumnCount = 1
        If RowCount <= 0 Then RowCount = 1

        lGrid.RowCount = ColumnCount
        lGrid.ColumnCount = RowCount
        For lRow = 0 To ColumnCount - 1
            lGrid.Rows(lRow).HeaderCell.Value = Columns(lRow).HeaderCell.Value
        Next
        For lRow = 0 To RowCount - 1
            lGrid.Columns(lRow).HeaderCell.Value = Rows(lRow).HeaderCell.Value
            For lCol = 0 To ColumnCount - 1
                lGrid.Rows(lCol).Cells(lRow).Value = Rows(lRow).Cells(lCol).Value
            Next
        Next
        Return lGrid
    End Function

    Private Sub DataGridView_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Click, Me.DoubleClick
        ' Any click or double click records the activity time when the idle timeout is enabled.
        If common.gIdleOut > 0 Then common.sKeyLastTicks = Now.Ticks
    End Sub

    ''' <summary>
    ''' Handling DataError, even with an empty body, stops the base grid from showing its default
    ''' error dialog for bad cell values.
    ''' </summary>
    Private Sub DataGridView_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles Me.DataError

    End Sub

    ''' <summary> 複製用: 儲存格值轉字串 (空值為空字串) </summary>
    Private Function getAppendData2(ByVal lValue As Object) As String
        If lValue Is Nothing OrElse IsDBNull(lValue) Then Return ""
        Return CStr(lValue)
    End Function
End Class
