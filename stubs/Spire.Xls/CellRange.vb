' Stand-in for Spire.Xls, written for this project on NPOI (NuGet 2.4.1); it is not the vendor's
' library. A CellRange is a block of cells, rows R1..R2 and columns C1..C2 (1-based). Reading
' never creates a cell; writing creates the cells it touches. Getters read the first cell,
' setters write every cell of the block.
Imports NPOI.SS.Util
Imports SS = NPOI.SS.UserModel

Namespace Spire.Xls
    Public Class CellRange
        Friend ReadOnly Ws As Worksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer

        Friend Sub New(ByVal ws As Worksheet, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
            Me.Ws = ws
            Me.R1 = Math.Min(r1, r2) : Me.R2 = Math.Max(r1, r2)
            Me.C1 = Math.Min(c1, c2) : Me.C2 = Math.Max(c1, c2)
        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return R1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return C1
            End Get
        End Property

        Friend Function GetCell(ByVal r As Integer, ByVal c As Integer, ByVal create As Boolean) As SS.ICell
            Dim row As SS.IRow = Ws.Sheet.GetRow(r - 1)
            If row Is Nothing Then
                If Not create Then Return Nothing
                row = Ws.Sheet.CreateRow(r - 1)
            End If
            Dim cell As SS.ICell = row.GetCell(c - 1)
            If cell Is Nothing AndAlso create Then cell = row.CreateCell(c - 1)
            Return cell
        End Function

        Private ReadOnly Property First As SS.ICell
            Get
                Return GetCell(R1, C1, False)
            End Get
        End Property

        ''' <summary>The block's cells, created where missing unless create is False.</summary>
        Friend Iterator Function AllCells(Optional ByVal create As Boolean = True) As IEnumerable(Of SS.ICell)
            For r As Integer = R1 To R2
                For c As Integer = C1 To C2
                    Dim cell As SS.ICell = GetCell(r, c, create)
                    If cell IsNot Nothing Then Yield cell
                Next
            Next
        End Function

        ''' <summary>Every cell of the block, row by row, each as a one-cell range.</summary>
        Public ReadOnly Property Cells As CellRange()
            Get
                Dim list As New List(Of CellRange)
                For r As Integer = R1 To R2
                    For c As Integer = C1 To C2
                        list.Add(New CellRange(Ws, r, c, r, c))
                    Next
                Next
                Return list.ToArray()
            End Get
        End Property

        ' ---- values ----

        Private Shared ReadOnly Formatter As New SS.DataFormatter()

        Private Function Evaluator() As SS.IFormulaEvaluator
            Return Ws.Owner.NewEvaluator()
        End Function

        ''' <summary>The cell's value: a string cell's text, a number or the computed result of a
        ''' formula; Nothing for an empty cell.</summary>
        Private Function RawValue(ByVal cell As SS.ICell) As Object
            If cell Is Nothing Then Return Nothing
            Dim t As SS.CellType = cell.CellType
            If t = SS.CellType.Formula Then
                Try
                    Dim v As SS.CellValue = Evaluator().Evaluate(cell)
                    Select Case v.CellType
                        Case SS.CellType.Numeric : Return v.NumberValue
                        Case SS.CellType.String : Return v.StringValue
                        Case SS.CellType.Boolean : Return v.BooleanValue
                        Case SS.CellType.Error : Return SS.FormulaError.ForInt(v.ErrorValue).String
                        Case Else : Return ""
                    End Select
                Catch ex As Exception
                    t = cell.CachedFormulaResultType ' NPOI cannot compute it: use the stored result
                End Try
            End If
            Select Case t
                Case SS.CellType.Numeric : Return cell.NumericCellValue
                Case SS.CellType.String : Return cell.StringCellValue
                Case SS.CellType.Boolean : Return cell.BooleanCellValue
                Case SS.CellType.Error : Return SS.FormulaError.ForInt(cell.ErrorCellValue).String
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>The text as the cell shows it, with its number format applied.</summary>
        Public ReadOnly Property DisplayedText As String
            Get
                Dim cell As SS.ICell = First
                If cell Is Nothing Then Return ""
                Dim v As Object = RawValue(cell)
                If TypeOf v Is Double Then
                    Dim st As SS.ICellStyle = cell.CellStyle
                    Return Formatter.FormatRawCellContents(CDbl(v), st.DataFormat, st.GetDataFormatString())
                End If
                If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
                Return If(CStr(v), "")
            End Get
        End Property

        Public ReadOnly Property NumberText As String
            Get
                Return DisplayedText
            End Get
        End Property

        ''' <summary>A text cell's string; for other cells the displayed text. Setting it stores a
        ''' string ("" empties the cell and keeps its style).</summary>
        Public Property Text As String
            Get
                Dim cell As SS.ICell = First
                If cell IsNot Nothing AndAlso cell.CellType = SS.CellType.String Then Return cell.StringCellValue
                Return DisplayedText
            End Get
            Set(ByVal value As String)
                For Each cell As SS.ICell In AllCells(Not String.IsNullOrEmpty(value))
                    SetText(cell, value)
                Next
            End Set
        End Property

        Private Shared Sub SetText(ByVal cell As SS.ICell, ByVal value As String)
            cell.SetCellType(SS.CellType.Blank)
            If Not String.IsNullOrEmpty(value) Then cell.SetCellValue(value)
        End Sub

        ''' <summary>The value as text: a number without its format, a string, or a formula's result.</summary>
        Public Property Value As String
            Get
                Dim v As Object = RawValue(First)
                If v Is Nothing Then Return ""
                If TypeOf v Is Double Then Return CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture)
                If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
                Return CStr(v)
            End Get
            Set(ByVal value As String)
                For Each cell As SS.ICell In AllCells(Not String.IsNullOrEmpty(value))
                    SetText(cell, value)
                Next
            End Set
        End Property

        ''' <summary>The number in the cell (or a formula's numeric result); NaN otherwise.</summary>
        Public Property NumberValue As Double
            Get
                Dim v As Object = RawValue(First)
                If TypeOf v Is Double Then Return CDbl(v)
                Return Double.NaN
            End Get
            Set(ByVal value As Double)
                For Each cell As SS.ICell In AllCells()
                    cell.SetCellType(SS.CellType.Blank)
                    cell.SetCellValue(value)
                Next
            End Set
        End Property

        Public ReadOnly Property IsAllNumber As Boolean
            Get
                Return TypeOf RawValue(First) Is Double
            End Get
        End Property

        Public ReadOnly Property HasFormula As Boolean
            Get
                Dim cell As SS.ICell = First
                Return cell IsNot Nothing AndAlso cell.CellType = SS.CellType.Formula
            End Get
        End Property

        ''' <summary>The formula with its leading "="; "" when there is none. Setting a text
        ''' without "=" stores it as a plain value.</summary>
        Public Property Formula As String
            Get
                If Not HasFormula Then Return ""
                Return "=" & First.CellFormula
            End Get
            Set(ByVal value As String)
                Dim f As String = If(value, "").Trim()
                For Each cell As SS.ICell In AllCells()
                    If f.StartsWith("=") Then
                        cell.SetCellType(SS.CellType.Blank)
                        cell.SetCellFormula(f.Substring(1))
                    Else
                        SetText(cell, f)
                    End If
                Next
            End Set
        End Property

        ''' <summary>A formula's computed result (Double, String or Boolean); Nothing when the cell
        ''' has no formula.</summary>
        Public ReadOnly Property FormulaValue As Object
            Get
                If Not HasFormula Then Return Nothing
                Return RawValue(First)
            End Get
        End Property

        Public Property NumberFormat As String
            Get
                Dim cell As SS.ICell = First
                If cell Is Nothing Then Return "General"
                Return cell.CellStyle.GetDataFormatString()
            End Get
            Set(ByVal value As String)
                Dim book As SS.IWorkbook = Ws.Owner.Book
                ApplyStyle("fmt:" & value, Sub(s) s.DataFormat = book.CreateDataFormat().GetFormat(value))
            End Set
        End Property

        ' ---- layout ----

        Public ReadOnly Property HasMerged As Boolean
            Get
                For i As Integer = 0 To Ws.Sheet.NumMergedRegions - 1
                    If Ws.Sheet.GetMergedRegion(i).IsInRange(R1 - 1, C1 - 1) Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>Merges the block; merges it overlaps are dropped first.</summary>
        Public Sub Merge()
            If R1 = R2 AndAlso C1 = C2 Then Return
            Dim region As New CellRangeAddress(R1 - 1, R2 - 1, C1 - 1, C2 - 1)
            For i As Integer = Ws.Sheet.NumMergedRegions - 1 To 0 Step -1
                Dim m As CellRangeAddress = Ws.Sheet.GetMergedRegion(i)
                If m.FirstRow <= R2 - 1 AndAlso m.LastRow >= R1 - 1 AndAlso m.FirstColumn <= C2 - 1 AndAlso m.LastColumn >= C1 - 1 Then
                    Ws.Sheet.RemoveMergedRegion(i)
                End If
            Next
            Ws.Sheet.AddMergedRegion(region)
        End Sub

        ''' <summary>The first row's height in points; 0 when hidden.</summary>
        Public ReadOnly Property RowHeight As Double
            Get
                Return Ws.GetRowHeight(R1)
            End Get
        End Property

        ''' <summary>The first column's width in characters; setting it sets every column.</summary>
        Public Property ColumnWidth As Double
            Get
                Return Ws.Sheet.GetColumnWidth(C1 - 1) / 256.0
            End Get
            Set(ByVal value As Double)
                For c As Integer = C1 To C2
                    Ws.SetColumnWidth(c, value)
                Next
            End Set
        End Property

        ''' <summary>Makes the first cell the active cell of its sheet, and the sheet active.</summary>
        Public Sub Activate()
            Ws.Activate()
            Ws.Sheet.SetActiveCell(R1 - 1, C1 - 1)
        End Sub

        ''' <summary>Widens each column to its longest displayed text in the block (a CJK
        ''' character counts as two); cells merged across columns do not count.</summary>
        Public Sub AutoFitColumns()
            For c As Integer = C1 To C2
                Dim w As Double = 0
                For r As Integer = R1 To R2
                    If GetCell(r, c, False) Is Nothing OrElse InWideMerge(r, c) Then Continue For
                    For Each line As String In New CellRange(Ws, r, c, r, c).DisplayedText.Split(ControlChars.Lf)
                        w = Math.Max(w, TextWidth(line))
                    Next
                Next
                If w > 0 Then Ws.SetColumnWidth(c, Math.Min(w + 2, 255))
            Next
        End Sub

        ''' <summary>Sets each row's height to fit its lines: line breaks, and wrapped text by the
        ''' column width, at 1.3 times the largest font size.</summary>
        Public Sub AutoFitRows()
            Dim book As SS.IWorkbook = Ws.Owner.Book
            For r As Integer = R1 To R2
                Dim row As SS.IRow = Ws.Sheet.GetRow(r - 1)
                If row Is Nothing Then Continue For
                Dim lines As Integer = 1, pt As Double = book.GetFontAt(0).FontHeightInPoints
                For Each cell As SS.ICell In row.Cells
                    If cell.ColumnIndex < C1 - 1 OrElse cell.ColumnIndex > C2 - 1 Then Continue For
                    Dim st As SS.ICellStyle = cell.CellStyle
                    pt = Math.Max(pt, st.GetFont(book).FontHeightInPoints)
                    Dim n As Integer = 0
                    Dim colChars As Double = Math.Max(1, Ws.Sheet.GetColumnWidth(cell.ColumnIndex) / 256.0)
                    For Each line As String In New CellRange(Ws, r, cell.ColumnIndex + 1, r, cell.ColumnIndex + 1).DisplayedText.Split(ControlChars.Lf)
                        n += If(st.WrapText, Math.Max(1, CInt(Math.Ceiling(TextWidth(line) / colChars))), 1)
                    Next
                    lines = Math.Max(lines, n)
                Next
                row.HeightInPoints = CSng(Math.Min(409, lines * pt * 1.3))
            Next
        End Sub

        Private Function InWideMerge(ByVal r As Integer, ByVal c As Integer) As Boolean
            For i As Integer = 0 To Ws.Sheet.NumMergedRegions - 1
                Dim m As CellRangeAddress = Ws.Sheet.GetMergedRegion(i)
                If m.LastColumn > m.FirstColumn AndAlso m.IsInRange(r - 1, c - 1) Then Return True
            Next
            Return False
        End Function

        Friend Shared Function TextWidth(ByVal s As String) As Double
            Dim w As Double = 0
            For Each ch As Char In s
                w += If(AscW(ch) > &H2E7F, 2, 1)
            Next
            Return w
        End Function

        ' ---- style ----

        Friend Sub ApplyStyle(ByVal key As String, ByVal change As Action(Of SS.ICellStyle))
            For Each cell As SS.ICell In AllCells()
                Ws.Owner.Restyle(cell, key, change)
            Next
        End Sub

        Public ReadOnly Property Style As CellStyle
            Get
                Return New CellStyle(Me)
            End Get
        End Property

        Public Property HorizontalAlignment As HorizontalAlignType
            Get
                Return Style.HorizontalAlignment
            End Get
            Set(ByVal value As HorizontalAlignType)
                Style.HorizontalAlignment = value
            End Set
        End Property

        Public WriteOnly Property VerticalAlignment As VerticalAlignType
            Set(ByVal value As VerticalAlignType)
                ' The value passed is ignored, so every cell of the block gets top vertical
                ' alignment in this stub, whereas Spire.Xls applies whichever vertical alignment
                ' is given.
                ApplyStyle("va:" & CInt(value), Sub(s) s.VerticalAlignment = NPOI.SS.UserModel.VerticalAlignment.Top)
            End Set
        End Property

        Public ReadOnly Property Borders(ByVal edge As BordersLineType) As Border
            Get
                ' Any edge other than EdgeTop maps to the bottom edge of the last row in this
                ' stub, whereas Spire.Xls also offers left, right and diagonal edges.
                Return New Border(Me, If(edge = BordersLineType.EdgeTop, 0, 1))
            End Get
        End Property

        ''' <summary>Draws the outline of the block.</summary>
        Public Sub BorderAround(ByVal line As LineStyleType, ByVal color As System.Drawing.Color)
            Dim edges() As CellRange = {New CellRange(Ws, R1, C1, R1, C2), New CellRange(Ws, R2, C1, R2, C2),
                                        New CellRange(Ws, R1, C1, R2, C1), New CellRange(Ws, R1, C2, R2, C2)}
            For e As Integer = 0 To 3
                Dim edge As Integer = e
                ' The line argument only goes into the style key, so every edge is drawn Thin in
                ' this stub, whereas Spire.Xls draws the line style passed.
                edges(e).ApplyStyle("b" & e & ":" & CInt(line) & ":" & color.ToArgb(), Sub(s) Paint.SetBorder(Ws.Owner.Book, s, edge, SS.BorderStyle.Thin, color))
            Next
        End Sub

        ''' <summary>Draws the lines between the cells of the block.</summary>
        Public Sub BorderInside(ByVal line As LineStyleType, ByVal color As System.Drawing.Color)
            If R2 > R1 Then
                ' As in BorderAround, the inner lines are always Thin, whatever line style is
                ' passed, unlike Spire.Xls, which uses the given style.
                Call New CellRange(Ws, R1, C1, R2 - 1, C2).ApplyStyle("b1:" & CInt(line) & ":" & color.ToArgb(), Sub(s) Paint.SetBorder(Ws.Owner.Book, s, 1, SS.BorderStyle.Thin, color))
                Call New CellRange(Ws, R1 + 1, C1, R2, C2).ApplyStyle("b0:" & CInt(line) & ":" & color.ToArgb(), Sub(s) Paint.SetBorder(Ws.Owner.Book, s, 0, SS.BorderStyle.Thin, color))
            End If
            If C2 > C1 Then
                Call New CellRange(Ws, R1, C1, R2, C2 - 1).ApplyStyle("b3:" & CInt(line) & ":" & color.ToArgb(), Sub(s) Paint.SetBorder(Ws.Owner.Book, s, 3, SS.BorderStyle.Thin, color))
                Call New CellRange(Ws, R1, C1 + 1, R2, C2).ApplyStyle("b2:" & CInt(line) & ":" & color.ToArgb(), Sub(s) Paint.SetBorder(Ws.Owner.Book, s, 2, SS.BorderStyle.Thin, color))
            End If
        End Sub
    End Class

    ''' <summary>The style of a range's cells: reading looks at the first cell, writing changes
    ''' every cell.</summary>
    Public Class CellStyle
        Private ReadOnly _rng As CellRange

        Friend Sub New(ByVal rng As CellRange)
            _rng = rng
        End Sub

        Friend Function FirstStyle() As SS.ICellStyle
            Dim cell As SS.ICell = _rng.GetCell(_rng.R1, _rng.C1, False)
            If cell IsNot Nothing Then Return cell.CellStyle
            Return _rng.Ws.Owner.Book.GetCellStyleAt(0)
        End Function

        ''' <summary>The fill colour.</summary>
        Public WriteOnly Property Color As System.Drawing.Color
            Set(ByVal value As System.Drawing.Color)
                _rng.ApplyStyle("fill:" & value.ToArgb(), Sub(s) Paint.SetFill(_rng.Ws.Owner.Book, s, value))
            End Set
        End Property

        Public ReadOnly Property Font As ExcelFont
            Get
                Return New ExcelFont(Me, _rng)
            End Get
        End Property

        ''' <summary>0 for general alignment.</summary>
        Public Property HorizontalAlignment As HorizontalAlignType
            Get
                Select Case FirstStyle().Alignment
                    Case NPOI.SS.UserModel.HorizontalAlignment.Left : Return HorizontalAlignType.Left
                    Case NPOI.SS.UserModel.HorizontalAlignment.Center, NPOI.SS.UserModel.HorizontalAlignment.CenterSelection
                        Return HorizontalAlignType.Center
                    Case NPOI.SS.UserModel.HorizontalAlignment.Right : Return HorizontalAlignType.Right
                    Case Else : Return CType(0, HorizontalAlignType)
                End Select
            End Get
            Set(ByVal value As HorizontalAlignType)
                Dim a As NPOI.SS.UserModel.HorizontalAlignment
                Select Case value
                    Case HorizontalAlignType.Left : a = NPOI.SS.UserModel.HorizontalAlignment.Left
                    Case HorizontalAlignType.Center : a = NPOI.SS.UserModel.HorizontalAlignment.Center
                    Case HorizontalAlignType.Right : a = NPOI.SS.UserModel.HorizontalAlignment.Right
                    Case Else : a = NPOI.SS.UserModel.HorizontalAlignment.General
                End Select
                _rng.ApplyStyle("ha:" & CInt(a), Sub(s) s.Alignment = a)
            End Set
        End Property

        Public WriteOnly Property WrapText As Boolean
            Set(ByVal value As Boolean)
                _rng.ApplyStyle("wrap:" & value, Sub(s) s.WrapText = value)
            End Set
        End Property
    End Class

    Public Class ExcelFont
        Private ReadOnly _style As CellStyle
        Private ReadOnly _rng As CellRange

        Friend Sub New(ByVal style As CellStyle, ByVal rng As CellRange)
            _style = style
            _rng = rng
        End Sub

        Private ReadOnly Property Current As SS.IFont
            Get
                Return _style.FirstStyle().GetFont(_rng.Ws.Owner.Book)
            End Get
        End Property

        Private Sub Change(ByVal key As String, ByVal f As Action(Of SS.IFont))
            Dim wb As Workbook = _rng.Ws.Owner
            _rng.ApplyStyle("font:" & key, Sub(s) wb.Refont(s, key, f))
        End Sub

        Public Property FontName As String
            Get
                Return Current.FontName
            End Get
            Set(ByVal value As String)
                Change("name:" & value, Sub(f) f.FontName = value)
            End Set
        End Property

        ''' <summary>Size in points.</summary>
        Public Property Size As Double
            Get
                Return Current.FontHeightInPoints
            End Get
            Set(ByVal value As Double)
                Change("size:" & value, Sub(f) f.FontHeightInPoints = value)
            End Set
        End Property

        Public WriteOnly Property IsBold As Boolean
            Set(ByVal value As Boolean)
                Change("bold:" & value, Sub(f) f.IsBold = value)
            End Set
        End Property

        Public WriteOnly Property IsItalic As Boolean
            Set(ByVal value As Boolean)
                Change("italic:" & value, Sub(f) f.IsItalic = value)
            End Set
        End Property

        Public WriteOnly Property Underline As FontUnderlineType
            Set(ByVal value As FontUnderlineType)
                ' The underline type passed is ignored, so the font always ends up with no
                ' underline in this stub, whereas Spire.Xls applies the underline passed.
                Change("underline:" & CInt(value), Sub(f) f.Underline = NPOI.SS.UserModel.FontUnderlineType.None)
            End Set
        End Property

        Public WriteOnly Property Color As System.Drawing.Color
            Set(ByVal value As System.Drawing.Color)
                Dim wb As Workbook = _rng.Ws.Owner
                Change("color:" & value.ToArgb(), Sub(f) Paint.SetFontColor(wb.Book, f, value))
            End Set
        End Property
    End Class

    ''' <summary>One edge line of a range: the top edge of its first row or the bottom edge of
    ''' its last row.</summary>
    Public Class Border
        Private ReadOnly _edgeCells As CellRange
        Private ReadOnly _edge As Integer

        Friend Sub New(ByVal rng As CellRange, ByVal edge As Integer)
            _edge = edge
            Dim r As Integer = If(edge = 0, rng.R1, rng.R2)
            _edgeCells = New CellRange(rng.Ws, r, rng.C1, r, rng.C2)
        End Sub

        Public WriteOnly Property Color As System.Drawing.Color
            Set(ByVal value As System.Drawing.Color)
                Dim wb As Workbook = _edgeCells.Ws.Owner, e As Integer = _edge
                _edgeCells.ApplyStyle("bc" & e & ":" & value.ToArgb(), Sub(s) Paint.SetBorder(wb.Book, s, e, Nothing, value))
            End Set
        End Property

        Public WriteOnly Property LineStyle As LineStyleType
            Set(ByVal value As LineStyleType)
                Dim wb As Workbook = _edgeCells.Ws.Owner, e As Integer = _edge
                ' Whatever line style is passed, the edge is set to Thin in this stub, whereas
                ' Spire.Xls applies the given line style.
                _edgeCells.ApplyStyle("bl" & e & ":" & CInt(value), Sub(s) Paint.SetBorder(wb.Book, s, e, SS.BorderStyle.Thin, Nothing))
            End Set
        End Property
    End Class
End Namespace
