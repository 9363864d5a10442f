' Stand-in for Excel's interop written for this project, not Microsoft's assembly: ranges of cells over NPOI.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>A block of cells (1-based, inclusive). Kind 1 is a Rows collection, 2 a Columns collection.</summary>
    Public Class Range
        Friend ReadOnly Ws As Worksheet
        Friend ReadOnly R1 As Integer, C1 As Integer, R2 As Integer, C2 As Integer
        Friend ReadOnly Kind As Integer

        Friend Sub New(ws As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, Optional kind As Integer = 0)
            Me.Ws = ws
            If r2 < r1 Then Dim t As Integer = r1 : r1 = r2 : r2 = t
            If c2 < c1 Then Dim t As Integer = c1 : c1 = c2 : c2 = t
            If r1 < 1 OrElse c1 < 1 OrElse r2 > ws.MaxRow OrElse c2 > ws.MaxCol Then Throw New COMException("Excel stand-in: range outside the sheet.")
            Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2
            Me.Kind = kind
        End Sub

        Friend ReadOnly Property Sh As ISheet
            Get
                Return Ws.Sheet
            End Get
        End Property

        Friend ReadOnly Property Wb As IWorkbook
            Get
                Return Ws.WB.Book
            End Get
        End Property

        Friend ReadOnly Property RowCount As Integer
            Get
                Return R2 - R1 + 1
            End Get
        End Property

        Friend ReadOnly Property ColCount As Integer
            Get
                Return C2 - C1 + 1
            End Get
        End Property

        Friend ReadOnly Property IsWholeRows As Boolean
            Get
                Return C1 = 1 AndAlso C2 >= Ws.MaxCol
            End Get
        End Property

        Friend ReadOnly Property IsWholeCols As Boolean
            Get
                Return R1 = 1 AndAlso R2 >= Ws.MaxRow
            End Get
        End Property

        Friend Function CellAt(r As Integer, c As Integer, create As Boolean) As ICell
            Return XlFile.GetCell(Sh, r - 1, c - 1, create)
        End Function

        ''' <summary>Runs act on every cell; on very large ranges, or when create is False, only on cells that exist.</summary>
        Friend Sub EachCell(create As Boolean, act As Action(Of ICell))
            ' Excel writes every cell of the range; here a range of more than 100000 cells, set
            ' through Value, Formula or a format, changes only cells that already exist, so cells
            ' never created stay unchanged.
            If create AndAlso CLng(RowCount) * ColCount <= 100000 Then
                For r As Integer = R1 To R2
                    For c As Integer = C1 To C2
                        act(CellAt(r, c, True))
                    Next
                Next
                Return
            End If
            For r As Integer = R1 To Math.Min(R2, Sh.LastRowNum + 1)
                Dim row As IRow = Sh.GetRow(r - 1)
                If row Is Nothing Then Continue For
                For Each cell As ICell In New List(Of ICell)(row.Cells)
                    If cell.ColumnIndex + 1 >= C1 AndAlso cell.ColumnIndex + 1 <= C2 Then act(cell)
                Next
            Next
        End Sub

        Friend Shared Function Overlaps(a As CellRangeAddress, b As CellRangeAddress) As Boolean
            Return a.FirstRow <= b.LastRow AndAlso b.FirstRow <= a.LastRow AndAlso a.FirstColumn <= b.LastColumn AndAlso b.FirstColumn <= a.LastColumn
        End Function

        Friend Function Contains(r As Integer, c As Integer) As Boolean
            Return r >= R1 AndAlso r <= R2 AndAlso c >= C1 AndAlso c <= C2
        End Function

        '------------------------------------------------------------ addressing

        Private Shared Function ColNum(s As String) As Integer
            Dim n As Integer = 0
            For Each ch As Char In s.ToUpperInvariant()
                n = n * 26 + (AscW(ch) - 64)
            Next
            Return n
        End Function

        ''' <summary>"A1", "A1:B2", "$A$1", "3:5", "B:D", "'Sheet'!A1", relative to this range's first cell.</summary>
        Private Function ParseRef(addr As String) As Range
            Dim s As String = addr
            Dim bang As Integer = s.LastIndexOf("!"c)
            If bang >= 0 Then s = s.Substring(bang + 1)
            s = s.Replace("$", "").Replace(" ", "")
            Dim parts As String() = s.Split(":"c)
            If parts.Length > 2 Then Throw New COMException("Excel stand-in: bad address " & addr)
            Dim rr(1) As Integer, cc(1) As Integer
            For i As Integer = 0 To parts.Length - 1
                ' Only A1-style references are read; Excel also resolves defined names, which here
                ' fail as bad addresses unless they happen to look like a column of at most three
                ' letters.
                Dim m As Match = Regex.Match(parts(i), "^([A-Za-z]{0,3})(\d*)$")
                If parts(i).Length = 0 OrElse Not m.Success Then Throw New COMException("Excel stand-in: bad address " & addr)
                cc(i) = If(m.Groups(1).Value.Length > 0, ColNum(m.Groups(1).Value), 0)
                rr(i) = If(m.Groups(2).Value.Length > 0, Integer.Parse(m.Groups(2).Value), 0)
            Next
            If parts.Length = 1 Then rr(1) = rr(0) : cc(1) = cc(0)
            If cc(0) = 0 AndAlso cc(1) = 0 Then
                Return New Range(Ws, R1 + rr(0) - 1, C1, R1 + rr(1) - 1, C2, 1)
            ElseIf rr(0) = 0 AndAlso rr(1) = 0 Then
                Return New Range(Ws, R1, C1 + cc(0) - 1, R2, C1 + cc(1) - 1, 2)
            ElseIf rr(0) = 0 OrElse rr(1) = 0 OrElse cc(0) = 0 OrElse cc(1) = 0 Then
                Throw New COMException("Excel stand-in: bad address " & addr)
            End If
            Return New Range(Ws, R1 + rr(0) - 1, C1 + cc(0) - 1, R1 + rr(1) - 1, C1 + cc(1) - 1)
        End Function

        Public ReadOnly Property Application As Application
            Get
                Return Ws.WB.App
            End Get
        End Property

        Public ReadOnly Property Worksheet As Worksheet
            Get
                Return Ws
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return Ws
            End Get
        End Property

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

        ''' <summary>Cells, or rows of a Rows collection, or columns of a Columns collection.</summary>
        Public ReadOnly Property Count As Integer
            Get
                If Kind = 1 Then Return RowCount
                If Kind = 2 Then Return ColCount
                Return CInt(Math.Min(CLng(RowCount) * ColCount, Integer.MaxValue))
            End Get
        End Property

        ''' <summary>Cells(row, column) relative to this range; Cells(n) counts along rows; Cells() is the range.</summary>
        Public ReadOnly Property Cells(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Range
            Get
                If Not Workbooks.Given(RowIndex) Then Return New Range(Ws, R1, C1, R2, C2)
                If Not Workbooks.Given(ColumnIndex) Then
                    Dim n As Integer = CInt(RowIndex) - 1
                    Dim r As Integer = R1 + n \ ColCount, c As Integer = C1 + n Mod ColCount
                    Return New Range(Ws, r, c, r, c)
                End If
                Dim col As Integer = If(TypeOf ColumnIndex Is String AndAlso Not IsNumeric(ColumnIndex), ColNum(CStr(ColumnIndex)), CInt(ColumnIndex))
                Dim rr As Integer = R1 + CInt(RowIndex) - 1, cc As Integer = C1 + col - 1
                Return New Range(Ws, rr, cc, rr, cc)
            End Get
        End Property

        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Range
            Get
                Return Cells(RowIndex, ColumnIndex)
            End Get
        End Property

        ''' <summary>An address ("A1:B2") or the block spanning two ranges.</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim a As Range = If(TryCast(Cell1, Range), ParseRef(CStr(Cell1)))
                If Not Workbooks.Given(Cell2) Then Return a
                Dim b As Range = If(TryCast(Cell2, Range), ParseRef(CStr(Cell2)))
                Return New Range(Ws, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2), If(a.Kind = b.Kind, a.Kind, 0))
            End Get
        End Property

        ''' <summary>Rows(n), Rows("3:5") relative to this range; Rows() is this range as rows.</summary>
        Public ReadOnly Property Rows(Optional RowIndex As Object = Nothing) As Range
            Get
                If Not Workbooks.Given(RowIndex) Then Return New Range(Ws, R1, C1, R2, C2, 1)
                If TypeOf RowIndex Is String Then
                    Dim g As Range = ParseRef(CStr(RowIndex))
                    Return New Range(Ws, g.R1, g.C1, g.R2, g.C2, 1)
                End If
                Dim r As Integer = R1 + CInt(RowIndex) - 1
                Return New Range(Ws, r, C1, r, C2, 1)
            End Get
        End Property

        Public ReadOnly Property Columns(Optional ColumnIndex As Object = Nothing) As Range
            Get
                If Not Workbooks.Given(ColumnIndex) Then Return New Range(Ws, R1, C1, R2, C2, 2)
                If TypeOf ColumnIndex Is String AndAlso Not IsNumeric(ColumnIndex) Then
                    Dim g As Range = ParseRef(CStr(ColumnIndex))
                    Return New Range(Ws, g.R1, g.C1, g.R2, g.C2, 2)
                End If
                Dim c As Integer = C1 + CInt(ColumnIndex) - 1
                Return New Range(Ws, R1, c, R2, c, 2)
            End Get
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(Ws, R1, 1, R2, Ws.MaxCol, 1)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Ws, 1, C1, Ws.MaxRow, C2, 2)
            End Get
        End Property

        '------------------------------------------------------------ values

        ''' <summary>One cell: Double, String, Boolean, Date or Nothing. Several: a 1-based 2-D array.
        ''' Setting text works as typing does (numbers become numbers, "=" a formula).</summary>
        Public Property Value As Object
            Get
                If R1 = R2 AndAlso C1 = C2 Then Return XlFile.CellValue(Ws, CellAt(R1, C1, False))
                ' Excel returns an array the full size of the range; here rows below the sheet's
                ' last row are cut off, and a whole-row range keeps only used columns. For A1:B10
                ' on a sheet whose last row is 5 (LastRowNum 4), rEnd is Min(10, Max(1, 5)) = 5
                ' and the array is 5 by 2.
                Dim rEnd As Integer = Math.Min(R2, Math.Max(R1, Sh.LastRowNum + 1))
                Dim cEnd As Integer = C2
                If IsWholeRows Then cEnd = Math.Max(C1, Ws.UsedRange.C2)
                Dim arr As Array = Array.CreateInstance(GetType(Object), {rEnd - R1 + 1, cEnd - C1 + 1}, {1, 1})
                For r As Integer = R1 To rEnd
                    For c As Integer = C1 To cEnd
                        arr.SetValue(XlFile.CellValue(Ws, CellAt(r, c, False)), r - R1 + 1, c - C1 + 1)
                    Next
                Next
                Return arr
            End Get
            Set(value As Object)
                Dim a As Array = TryCast(value, Array)
                If a Is Nothing Then
                    EachCell(True, Sub(cell) XlFile.SetValue(cell, value))
                ElseIf a.Rank = 2 Then
                    ' Cells beyond the array stay as they were; Excel fills them with #N/A.
                    For i As Integer = 0 To Math.Min(a.GetLength(0), RowCount) - 1
                        For j As Integer = 0 To Math.Min(a.GetLength(1), ColCount) - 1
                            XlFile.SetValue(CellAt(R1 + i, C1 + j, True), a.GetValue(a.GetLowerBound(0) + i, a.GetLowerBound(1) + j))
                        Next
                    Next
                Else
                    ' A one-dimensional array fills only the first row here; Excel writes it into
                    ' every row of the range.
                    For j As Integer = 0 To Math.Min(a.Length, ColCount) - 1
                        XlFile.SetValue(CellAt(R1, C1 + j, True), a.GetValue(a.GetLowerBound(0) + j))
                    Next
                End If
            End Set
        End Property

        Public ReadOnly Property Text As String
            Get
                Return XlFile.CellText(Ws, CellAt(R1, C1, False))
            End Get
        End Property

        Public Property Formula As Object
            Get
                Dim cell As ICell = CellAt(R1, C1, False)
                If cell IsNot Nothing AndAlso cell.CellType = CellType.Formula Then Return "=" & cell.CellFormula
                Dim v As Object = XlFile.CellValue(Ws, cell)
                Return If(v Is Nothing, "", v.ToString())
            End Get
            Set(value As Object)
                ' Every cell gets the same text, with no shift of relative references; Excel
                ' adjusts them for each cell, as if the formula were filled from the first one.
                EachCell(True, Sub(cell) XlFile.SetTyped(cell, CStr(value)))
            End Set
        End Property

        ''' <summary>R1C1 formulas are turned into A1 form for each cell.</summary>
        Public Property FormulaR1C1 As Object
            Get
                ' Excel gives the formula in R1C1 notation; here it comes back in A1 form, as
                ' Formula does.
                Return Formula
            End Get
            Set(value As Object)
                Dim s As String = CStr(value)
                EachCell(True, Sub(cell)
                                   If s.StartsWith("=") AndAlso s.Length > 1 Then
                                       cell.SetCellFormula(XlFile.R1C1ToA1(s.Substring(1), cell.RowIndex + 1, cell.ColumnIndex + 1))
                                   Else
                                       XlFile.SetTyped(cell, s)
                                   End If
                               End Sub)
            End Set
        End Property

        '------------------------------------------------------------ format

        Private Function FirstStyle() As ICellStyle
            Dim cell As ICell = CellAt(R1, C1, False)
            Return If(cell IsNot Nothing, cell.CellStyle, Wb.GetCellStyleAt(0))
        End Function

        Public Property NumberFormat As Object
            Get
                Return FirstStyle().GetDataFormatString()
            End Get
            Set(value As Object)
                Dim f As String = CStr(value)
                Dim book As IWorkbook = Wb
                EachCell(True, Sub(cell) XlStyle.Modify(book, cell, "fmt=" & f, Sub(st) st.DataFormat = book.CreateDataFormat().GetFormat(f)))
            End Set
        End Property

        Public Property NumberFormatLocal As Object
            Get
                ' Excel's NumberFormatLocal uses the user's language for format codes; here it is
                ' the same string as NumberFormat in both directions.
                Return NumberFormat
            End Get
            Set(value As Object)
                NumberFormat = value
            End Set
        End Property

        Private Shared ReadOnly AlignCodes As Integer() = {1, -4131, -4108, -4152, 5, -4130, 7, -4117}
        Private Shared ReadOnly AlignNpoi As NPOI.SS.UserModel.HorizontalAlignment() = {NPOI.SS.UserModel.HorizontalAlignment.General, NPOI.SS.UserModel.HorizontalAlignment.Left, NPOI.SS.UserModel.HorizontalAlignment.Center, NPOI.SS.UserModel.HorizontalAlignment.Right,
                                                                       NPOI.SS.UserModel.HorizontalAlignment.Fill, NPOI.SS.UserModel.HorizontalAlignment.Justify, NPOI.SS.UserModel.HorizontalAlignment.CenterSelection, NPOI.SS.UserModel.HorizontalAlignment.Distributed}

        ''' <summary>Excel codes: -4131 left, -4108 center, -4152 right, 1 general.</summary>
        Public Property HorizontalAlignment As Object
            Get
                Dim i As Integer = Array.IndexOf(AlignNpoi, FirstStyle().Alignment)
                Return If(i >= 0, AlignCodes(i), 1)
            End Get
            Set(value As Object)
                Dim i As Integer = Array.IndexOf(AlignCodes, CInt(value))
                If i < 0 Then Throw New COMException("Excel stand-in: unknown alignment " & CStr(value))
                Dim a As NPOI.SS.UserModel.HorizontalAlignment = AlignNpoi(i)
                Dim book As IWorkbook = Wb
                EachCell(True, Sub(cell) XlStyle.Modify(book, cell, "align=" & CInt(a), Sub(st) st.Alignment = a))
            End Set
        End Property

        Public Property ShrinkToFit As Object
            Get
                Return FirstStyle().ShrinkToFit
            End Get
            Set(value As Object)
                Dim b As Boolean = CBool(value)
                Dim book As IWorkbook = Wb
                EachCell(True, Sub(cell) XlStyle.Modify(book, cell, "shrink=" & b, Sub(st) st.ShrinkToFit = b))
            End Set
        End Property

        Public Property MergeCells As Object
            Get
                ' Excel returns Null for a range that is only partly merged; here the answer comes
                ' from the first cell alone.
                For i As Integer = 0 To Sh.NumMergedRegions - 1
                    If Sh.GetMergedRegion(i).IsInRange(R1 - 1, C1 - 1) Then Return True
                Next
                Return False
            End Get
            Set(value As Object)
                Dim me0 As New CellRangeAddress(R1 - 1, R2 - 1, C1 - 1, C2 - 1)
                For i As Integer = Sh.NumMergedRegions - 1 To 0 Step -1
                    If Overlaps(Sh.GetMergedRegion(i), me0) Then Sh.RemoveMergedRegion(i)
                Next
                If CBool(value) AndAlso (R2 > R1 OrElse C2 > C1) Then Sh.AddMergedRegion(me0)
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        '------------------------------------------------------------ rows and columns

        Public Property RowHeight As Object
            Get
                Dim row As IRow = Sh.GetRow(R1 - 1)
                Return CDbl(If(row IsNot Nothing, row.HeightInPoints, Sh.DefaultRowHeightInPoints))
            End Get
            Set(value As Object)
                Dim h As Single = CSng(value)
                Dim rEnd As Integer = If(IsWholeCols, Sh.LastRowNum + 1, R2)
                For r As Integer = R1 To rEnd
                    Dim row As IRow = If(Sh.GetRow(r - 1), Sh.CreateRow(r - 1))
                    row.HeightInPoints = h
                Next
            End Set
        End Property

        Public Property ColumnWidth As Object
            Get
                Return Sh.GetColumnWidth(C1 - 1) / 256.0
            End Get
            Set(value As Object)
                Dim w As Integer = CInt(Math.Min(255, CDbl(value)) * 256)
                If IsWholeRows Then
                    Sh.DefaultColumnWidth = CInt(CDbl(value))
                    Return
                End If
                For c As Integer = C1 To C2
                    Sh.SetColumnWidth(c - 1, w)
                Next
            End Set
        End Property

        ''' <summary>Points; 0 for hidden rows.</summary>
        Public ReadOnly Property Height As Double
            Get
                Dim h As Double = 0
                ' At most 10001 rows are summed; Excel totals the whole range.
                For r As Integer = R1 To Math.Min(R2, R1 + 10000)
                    Dim row As IRow = Sh.GetRow(r - 1)
                    If row Is Nothing Then
                        h += Sh.DefaultRowHeightInPoints
                    ElseIf Not row.ZeroHeight Then
                        h += row.HeightInPoints
                    End If
                Next
                Return h
            End Get
        End Property

        ''' <summary>Points; 0 for hidden columns.</summary>
        Public ReadOnly Property Width As Double
            Get
                Dim w As Double = 0
                ' At most 1001 columns are summed; Excel totals the whole range.
                For c As Integer = C1 To Math.Min(C2, C1 + 1000)
                    If Not Sh.IsColumnHidden(c - 1) Then w += Sh.GetColumnWidthInPixels(c - 1) * 0.75
                Next
                Return w
            End Get
        End Property

        Public Property Hidden As Object
            Get
                If Kind = 2 OrElse IsWholeCols Then Return Sh.IsColumnHidden(C1 - 1)
                Dim row As IRow = Sh.GetRow(R1 - 1)
                Return row IsNot Nothing AndAlso row.ZeroHeight
            End Get
            Set(value As Object)
                Dim b As Boolean = CBool(value)
                If Kind = 2 OrElse IsWholeCols Then
                    For c As Integer = C1 To C2
                        Sh.SetColumnHidden(c - 1, b)
                    Next
                Else
                    For r As Integer = R1 To R2
                        Dim row As IRow = If(Sh.GetRow(r - 1), Sh.CreateRow(r - 1))
                        row.ZeroHeight = b
                    Next
                End If
            End Set
        End Property

        ''' <summary>Rows get the default (automatic) height back; columns are sized to their text.</summary>
        Public Function AutoFit() As Object
            If Kind = 2 OrElse IsWholeCols Then
                ' At most 256 columns are sized, and a column that cannot be measured keeps its
                ' width; Excel fits every column of the range.
                For c As Integer = C1 To Math.Min(C2, C1 + 255)
                    Try
                        Sh.AutoSizeColumn(c - 1)
                    Catch
                    End Try
                Next
            Else
                For r As Integer = R1 To Math.Min(R2, Sh.LastRowNum + 1)
                    Dim row As IRow = Sh.GetRow(r - 1)
                    If row IsNot Nothing Then row.Height = -1
                Next
            End If
            Return True
        End Function

        ''' <summary>Turns on the filter buttons over the used columns, from this range's first row down.</summary>
        Public Function AutoFilter(Optional Field As Object = Nothing, Optional Criteria1 As Object = Nothing, Optional [Operator] As Object = Nothing,
                                   Optional Criteria2 As Object = Nothing, Optional VisibleDropDown As Object = Nothing) As Object
            ' Field, Criteria1, Operator, Criteria2 and VisibleDropDown are ignored, so no rows
            ' are hidden; Excel filters by them, and a call with no arguments turns an existing
            ' filter off rather than on.
            Dim used As Range = Ws.UsedRange
            Dim c1x As Integer = If(IsWholeRows, used.C1, C1), c2x As Integer = If(IsWholeRows, used.C2, C2)
            Sh.SetAutoFilter(New CellRangeAddress(R1 - 1, Math.Max(R1, used.R2) - 1, c1x - 1, c2x - 1))
            Return True
        End Function

        '------------------------------------------------------------ comments

        Public ReadOnly Property Comment As Comment
            Get
                Dim cell As ICell = CellAt(R1, C1, False)
                If cell Is Nothing OrElse cell.CellComment Is Nothing Then Return Nothing
                Return New Comment(cell.CellComment, Wb)
            End Get
        End Property

        ''' <summary>Adds a note to the first cell; an error if it has one already.</summary>
        Public Function AddComment(Optional Text As Object = Nothing) As Comment
            Dim cell As ICell = CellAt(R1, C1, True)
            If cell.CellComment IsNot Nothing Then Throw New COMException("Excel stand-in: the cell already has a comment.")
            Dim d As IDrawing = If(Sh.DrawingPatriarch, Sh.CreateDrawingPatriarch())
            Dim anchor As IClientAnchor = Wb.GetCreationHelper().CreateClientAnchor()
            anchor.Col1 = C1 : anchor.Col2 = C1 + 3 : anchor.Row1 = R1 - 1 : anchor.Row2 = R1 + 3
            Dim cm As IComment = d.CreateCellComment(anchor)
            cm.Visible = False
            cm.String = Wb.GetCreationHelper().CreateRichTextString(If(Workbooks.Given(Text), CStr(Text), ""))
            cell.CellComment = cm
            Return New Comment(cm, Wb)
        End Function

        '------------------------------------------------------------ selection, find, replace

        Public Sub [Select]()
            Ws.Activate()
            Ws.Sel = Me
            Ws.Cur = New Range(Ws, R1, C1, R1, C1)
        End Sub

        Public Sub Activate()
            Ws.Activate()
            If Ws.Sel Is Nothing OrElse Not Ws.Sel.Contains(R1, C1) Then Ws.Sel = Me
            Ws.Cur = New Range(Ws, R1, C1, R1, C1)
        End Sub

        Private Shared Function SearchText(cell As ICell, ws As Worksheet) As String
            Select Case cell.CellType
                Case CellType.String : Return cell.StringCellValue
                Case CellType.Formula : Return "=" & cell.CellFormula
                Case CellType.Blank : Return ""
                Case Else : Return XlFile.CellText(ws, cell)
            End Select
        End Function

        ''' <summary>The first cell whose text holds What (LookAt 1: is What), searching by rows after the first cell.</summary>
        Public Function Find(What As Object, Optional After As Object = Nothing, Optional LookIn As Object = Nothing, Optional LookAt As Object = Nothing,
                             Optional SearchOrder As Object = Nothing, Optional SearchDirection As Object = Nothing, Optional MatchCase As Object = Nothing,
                             Optional MatchByte As Object = Nothing, Optional SearchFormat As Object = Nothing) As Range
            ' After and SearchDirection are ignored: the search always starts after this range's
            ' first cell. LookIn is ignored too, with formulas searched as their text. Excel also
            ' remembers LookAt, LookIn, SearchOrder and MatchCase from the previous search when
            ' they are left out, while here each call falls back to part, case-insensitive
            ' matching.
            Dim w As String = CStr(What)
            Dim whole As Boolean = Workbooks.Given(LookAt) AndAlso CInt(LookAt) = 1
            Dim cmp As StringComparison = If(Workbooks.Given(MatchCase) AndAlso CBool(MatchCase), StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            Dim hits As New List(Of ICell)
            EachCell(False, Sub(cell)
                                If hits.Count >= 2 Then Return
                                Dim t As String = SearchText(cell, Ws)
                                If If(whole, String.Equals(t, w, cmp), t.IndexOf(w, cmp) >= 0) Then hits.Add(cell)
                            End Sub)
            If hits.Count = 0 Then Return Nothing
            Dim h As ICell = hits(0)
            If hits.Count > 1 AndAlso h.RowIndex + 1 = R1 AndAlso h.ColumnIndex + 1 = C1 Then h = hits(1)
            Return New Range(Ws, h.RowIndex + 1, h.ColumnIndex + 1, h.RowIndex + 1, h.ColumnIndex + 1)
        End Function

        ''' <summary>Replaces What in text and formulas (LookAt 2, the default: anywhere in the cell). The new
        ''' text is stored as typed text is. ReplaceFormat True also applies Application.ReplaceFormat.</summary>
        Public Function Replace(What As Object, Replacement As Object, Optional LookAt As Object = Nothing, Optional SearchOrder As Object = Nothing,
                                Optional MatchCase As Object = Nothing, Optional MatchByte As Object = Nothing, Optional SearchFormat As Object = Nothing,
                                Optional ReplaceFormat As Object = Nothing) As Boolean
            Dim w As String = CStr(What), rep As String = If(Replacement Is Nothing, "", CStr(Replacement))
            If w.Length = 0 Then Return True
            ' Left-out LookAt and MatchCase fall back to part and case-insensitive matching on
            ' each call; Excel reuses the settings of the last Find or Replace.
            Dim whole As Boolean = Workbooks.Given(LookAt) AndAlso CInt(LookAt) = 1
            Dim mc As Boolean = Workbooks.Given(MatchCase) AndAlso CBool(MatchCase)
            Dim fmt As Font = If(Workbooks.Given(ReplaceFormat) AndAlso CBool(ReplaceFormat), CType(CType(Ws.WB.App.ReplaceFormat, CellFormat).Font, Font), Nothing)
            Dim rx As New Regex(Regex.Escape(w), If(mc, RegexOptions.None, RegexOptions.IgnoreCase))
            Dim book As IWorkbook = Wb
            EachCell(False, Sub(cell)
                                Dim isF As Boolean = cell.CellType = CellType.Formula
                                If Not isF AndAlso cell.CellType <> CellType.String Then Return
                                Dim t As String = If(isF, "=" & cell.CellFormula, cell.StringCellValue)
                                Dim n As String
                                If whole Then
                                    If Not String.Equals(t, w, If(mc, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)) Then Return
                                    n = rep
                                Else
                                    If Not rx.IsMatch(t) Then Return
                                    n = rx.Replace(t, rep.Replace("$", "$$"))
                                End If
                                If isF AndAlso n.StartsWith("=") Then
                                    Try
                                        cell.SetCellFormula(n.Substring(1))
                                    Catch
                                        cell.SetCellValue(n)
                                    End Try
                                Else
                                    XlFile.SetTyped(cell, n)
                                End If
                                If fmt IsNot Nothing Then fmt.ApplyTo(book, cell)
                            End Sub)
            Return True
        End Function

        '------------------------------------------------------------ copy, insert, delete

        ''' <summary>With Destination, pastes there; without, puts the range aside for Paste/Insert.</summary>
        Public Function Copy(Optional Destination As Object = Nothing) As Object
            If Workbooks.Given(Destination) Then
                PasteFrom(Me, CType(Destination, Range))
            Else
                Ws.WB.App.Clip = Me
            End If
            Return True
        End Function

        Public Function PasteSpecial(Optional Paste As XlPasteType = XlPasteType.xlPasteAll, Optional Operation As XlPasteSpecialOperation = XlPasteSpecialOperation.xlPasteSpecialOperationNone,
                                     Optional SkipBlanks As Object = Nothing, Optional Transpose As Object = Nothing) As Object
            ' Paste, Operation, SkipBlanks and Transpose are ignored, so Excel's paste of values
            ' only or a transposed paste is done here as a plain paste of the clip.
            If Ws.WB.App.Clip IsNot Nothing Then PasteFrom(Ws.WB.App.Clip, Me)
            Return True
        End Function

        ''' <summary>Copies src onto dst: whole rows row by row (repeated when dst is a multiple), else cell by cell.</summary>
        Friend Shared Sub PasteFrom(src As Range, dst As Range)
            Dim map As Dictionary(Of Short, ICellStyle) = If(src.Ws.WB Is dst.Ws.WB, Nothing, New Dictionary(Of Short, ICellStyle))
            Dim m As Integer = src.RowCount
            Dim n As Integer = If(dst.RowCount > m AndAlso dst.RowCount Mod m = 0, dst.RowCount, m)
            If src.Kind = 1 OrElse src.IsWholeRows Then
                For i As Integer = 0 To n - 1
                    XlFile.CopyRow(src.Sh, src.R1 - 1 + (i Mod m), dst.Sh, dst.R1 - 1 + i, map)
                Next
                Return
            End If
            For i As Integer = 0 To n - 1
                For j As Integer = 0 To src.ColCount - 1
                    Dim sc As ICell = src.CellAt(src.R1 + (i Mod m), src.C1 + j, False)
                    Dim dc As ICell = dst.CellAt(dst.R1 + i, dst.C1 + j, True)
                    XlFile.CopyCell(sc, dc, src.Wb, dst.Wb, map, dst.R1 + i - (src.R1 + (i Mod m)))
                Next
            Next
        End Sub

        ''' <summary>Inserts as many rows as this range has, moving the rows below down. With rows put aside by
        ''' Copy, the new rows are copies of them; otherwise they are blank, formatted like the row above.</summary>
        Public Function Insert(Optional Shift As Object = Nothing, Optional CopyOrigin As Object = Nothing) As Object
            ' Shift is ignored and whole rows always move down, even for a range of a few cells;
            ' Excel moves only the cells under the range, down or to the right.
            Dim n As Integer = RowCount
            Dim last As Integer = Sh.LastRowNum
            If R1 - 1 <= last AndAlso Sh.PhysicalNumberOfRows > 0 Then Sh.ShiftRows(R1 - 1, last, n, True, False)
            Dim app As Application = Ws.WB.App
            Dim clip As Range = app.Clip
            If clip IsNot Nothing Then
                If clip.Ws Is Ws AndAlso clip.R1 >= R1 Then
                    clip = New Range(Ws, clip.R1 + n, clip.C1, clip.R2 + n, clip.C2, clip.Kind)
                    app.Clip = clip
                End If
                PasteFrom(clip, New Range(Ws, R1, C1, R2, C2, Kind))
            ElseIf R1 > 1 Then
                Dim above As IRow = Sh.GetRow(R1 - 2)
                If above IsNot Nothing Then
                    For r As Integer = R1 To R2
                        Dim row As IRow = Sh.CreateRow(r - 1)
                        row.Height = above.Height
                        For Each c As ICell In above.Cells
                            row.CreateCell(c.ColumnIndex).CellStyle = c.CellStyle
                        Next
                    Next
                End If
            End If
            Return True
        End Function

        ''' <summary>Removes this range's rows, moving the rows below up.</summary>
        Public Function Delete(Optional Shift As Object = Nothing) As Object
            ' Shift is ignored and whole rows are removed, even for a range of a few cells; Excel
            ' removes only those cells and moves the rest up or to the left.
            Dim n As Integer = RowCount
            Dim last As Integer = Sh.LastRowNum
            For r As Integer = R1 To Math.Min(R2, last + 1)
                Dim row As IRow = Sh.GetRow(r - 1)
                If row IsNot Nothing Then Sh.RemoveRow(row)
            Next
            Dim gone As New CellRangeAddress(R1 - 1, R2 - 1, 0, Ws.MaxCol - 1)
            For i As Integer = Sh.NumMergedRegions - 1 To 0 Step -1
                If Overlaps(Sh.GetMergedRegion(i), gone) Then Sh.RemoveMergedRegion(i)
            Next
            If R2 <= last Then Sh.ShiftRows(R2, last, -n, True, False)
            Return True
        End Function
    End Class

    ''' <summary>The font of a range's cells; detached (no range) it only holds values, as ReplaceFormat.Font does.</summary>
    Public Class Font
        Private ReadOnly _rg As Range
        Private ReadOnly _vals As New Dictionary(Of String, Object)

        Friend Sub New(rg As Range)
            _rg = rg
        End Sub

        Friend Sub Reset()
            _vals.Clear()
        End Sub

        Private Function Cur() As IFont
            Dim cell As ICell = _rg.CellAt(_rg.R1, _rg.C1, False)
            Dim st As ICellStyle = If(cell IsNot Nothing, cell.CellStyle, _rg.Wb.GetCellStyleAt(0))
            Return st.GetFont(_rg.Wb)
        End Function

        Private Function GetV(key As String, f As Func(Of IFont, Object)) As Object
            If _rg Is Nothing Then Return If(_vals.ContainsKey(key), _vals(key), Nothing)
            Return f(Cur())
        End Function

        Private Sub SetV(key As String, v As Object)
            If _rg Is Nothing Then
                _vals(key) = v
                Return
            End If
            Dim book As IWorkbook = _rg.Wb
            Dim change As Action(Of IFont) = Change1(key, v, book)
            _rg.EachCell(True, Sub(cell) XlStyle.ModifyFont(book, cell, key & "=" & CStr(v), change))
        End Sub

        Private Shared Function Change1(key As String, v As Object, book As IWorkbook) As Action(Of IFont)
            Select Case key
                Case "Name" : Return Sub(f) f.FontName = CStr(v)
                Case "Size" : Return Sub(f) f.FontHeightInPoints = CDbl(v)
                Case "Bold" : Return Sub(f) f.IsBold = CBool(v)
                Case "Italic" : Return Sub(f) f.IsItalic = CBool(v)
                Case "Color" : Return Sub(f) XlStyle.FontColor(book, f, CInt(v))
                Case "Underline"
                    Dim u As FontUnderlineType = FontUnderlineType.None
                    If TypeOf v Is Boolean Then
                        If CBool(v) Then u = FontUnderlineType.Single
                    ElseIf CInt(v) = 2 Then
                        u = FontUnderlineType.Single
                    ElseIf CInt(v) = -4119 Then
                        u = FontUnderlineType.Double
                    End If
                    Return Sub(f) f.Underline = u
                Case Else ' FontStyle, such as "Bold Italic" or "粗體"
                    Dim s As String = CStr(v)
                    Dim b As Boolean = s.IndexOf("bold", StringComparison.OrdinalIgnoreCase) >= 0 OrElse s.Contains("粗")
                    Dim i As Boolean = s.IndexOf("italic", StringComparison.OrdinalIgnoreCase) >= 0 OrElse s.Contains("斜")
                    Return Sub(f)
                               f.IsBold = b
                               f.IsItalic = i
                           End Sub
            End Select
        End Function

        ''' <summary>Gives a cell every value this detached font holds.</summary>
        Friend Sub ApplyTo(book As IWorkbook, cell As ICell)
            For Each kv As KeyValuePair(Of String, Object) In _vals
                XlStyle.ModifyFont(book, cell, kv.Key & "=" & CStr(kv.Value), Change1(kv.Key, kv.Value, book))
            Next
        End Sub

        Public Property Name As Object
            Get
                Return GetV("Name", Function(f) f.FontName)
            End Get
            Set(value As Object)
                SetV("Name", value)
            End Set
        End Property

        Public Property Size As Object
            Get
                Return GetV("Size", Function(f) f.FontHeightInPoints)
            End Get
            Set(value As Object)
                SetV("Size", value)
            End Set
        End Property

        Public Property Bold As Object
            Get
                Return GetV("Bold", Function(f) f.IsBold)
            End Get
            Set(value As Object)
                SetV("Bold", CBool(value))
            End Set
        End Property

        Public Property Italic As Object
            Get
                Return GetV("Italic", Function(f) f.IsItalic)
            End Get
            Set(value As Object)
                SetV("Italic", CBool(value))
            End Set
        End Property

        ''' <summary>True/False or Excel's codes: 2 single, -4119 double, -4142 none.</summary>
        Public Property Underline As Object
            Get
                Return GetV("Underline", Function(f) If(f.Underline = FontUnderlineType.None, -4142, If(f.Underline = FontUnderlineType.Double, -4119, 2)))
            End Get
            Set(value As Object)
                SetV("Underline", value)
            End Set
        End Property

        ''' <summary>Excel colour &amp;HBBGGRR. Reading gives 0 (automatic) for fonts set elsewhere.</summary>
        Public Property Color As Object
            Get
                Return GetV("Color", Function(f) 0)
            End Get
            Set(value As Object)
                SetV("Color", CInt(value))
            End Set
        End Property

        Public Property FontStyle As Object
            Get
                Return GetV("FontStyle", Function(f) If(f.IsBold, If(f.IsItalic, "Bold Italic", "Bold"), If(f.IsItalic, "Italic", "Regular")))
            End Get
            Set(value As Object)
                SetV("FontStyle", CStr(value))
            End Set
        End Property
    End Class

    ''' <summary>A range's fill.</summary>
    Public Class Interior
        Private ReadOnly _rg As Range
        Friend Sub New(rg As Range)
            _rg = rg
        End Sub

        ''' <summary>Excel colour &amp;HBBGGRR; written as a solid fill. Reading gives 16777215 (white).</summary>
        Public Property Color As Object
            Get
                Return 16777215
            End Get
            Set(value As Object)
                Dim v As Integer = CInt(value)
                Dim book As IWorkbook = _rg.Wb
                _rg.EachCell(True, Sub(cell) XlStyle.Modify(book, cell, "fill=" & v, Sub(st) XlStyle.FillColor(book, st, v)))
            End Set
        End Property
    End Class

    ''' <summary>A cell note. Excel's Text method has a parameter named Text, which Visual Basic cannot
    ''' declare, so Text(Text:=...) is answered as a dynamic call.</summary>
    Public Class Comment
        Inherits System.Dynamic.DynamicObject
        Private ReadOnly _c As IComment
        Private ReadOnly _wb As IWorkbook
        Friend Sub New(c As IComment, wb As IWorkbook)
            _c = c
            _wb = wb
        End Sub

        Public Property Visible As Boolean
            Get
                Return _c.Visible
            End Get
            Set(value As Boolean)
                _c.Visible = value
            End Set
        End Property

        ''' <summary>Text([Text], [Start], [Overwrite]): sets the note's text when Text is given; returns the text.</summary>
        Public Overrides Function TryInvokeMember(binder As System.Dynamic.InvokeMemberBinder, args() As Object, ByRef result As Object) As Boolean
            If Not String.Equals(binder.Name, "Text", StringComparison.OrdinalIgnoreCase) Then Return False
            Dim names As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = binder.CallInfo.ArgumentNames
            Dim firstNamed As Integer = args.Length - names.Count
            Dim t As Object = Nothing
            For i As Integer = 0 To args.Length - 1
                If (i = 0 AndAlso i < firstNamed) OrElse (i >= firstNamed AndAlso String.Equals(names(i - firstNamed), "Text", StringComparison.OrdinalIgnoreCase)) Then t = args(i)
            Next
            ' Start and Overwrite are not read: a given Text replaces the whole note, where Excel
            ' inserts it at Start when Overwrite is False.
            If Workbooks.Given(t) Then _c.String = _wb.GetCreationHelper().CreateRichTextString(CStr(t))
            result = If(_c.String Is Nothing, "", _c.String.String)
            Return True
        End Function
    End Class

End Namespace
