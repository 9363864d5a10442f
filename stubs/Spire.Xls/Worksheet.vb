' Stand-in for Spire.Xls, written for this project on NPOI (NuGet 2.4.1); it is not the vendor's
' library. Rows and columns are 1-based here and 0-based in NPOI.
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.Util
Imports NPOI.XSSF.UserModel
Imports SS = NPOI.SS.UserModel

Namespace Spire.Xls
    Public Class Worksheet
        Friend ReadOnly Owner As Workbook
        Friend ReadOnly Sheet As SS.ISheet

        Friend Sub New(ByVal wb As Workbook, ByVal sh As SS.ISheet)
            Owner = wb
            Sheet = sh
        End Sub

        Friend ReadOnly Property Index As Integer
            Get
                Return Owner.Book.GetSheetIndex(Sheet)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal column As Integer) As CellRange
            Get
                Return New CellRange(Me, row, column, row, column)
            End Get
        End Property

        ''' <summary>"B3", "A1:C5", "A:C" or "2:4".</summary>
        Public ReadOnly Property Range(ByVal address As String) As CellRange
            Get
                Dim a As String = address.Replace("$", "").Trim()
                If a.Contains("!") Then a = a.Substring(a.LastIndexOf("!"c) + 1)
                Dim parts() As String = a.Split(":"c)
                Dim p1 As String = parts(0), p2 As String = If(parts.Length > 1, parts(1), parts(0))
                If Char.IsDigit(p1(0)) Then ' whole rows
                    Return New CellRange(Me, CInt(p1), 1, CInt(p2), Math.Max(LastColumn, 1))
                End If
                If Not p1.Any(AddressOf Char.IsDigit) Then ' whole columns
                    Return New CellRange(Me, 1, CellReference.ConvertColStringToIndex(p1) + 1,
                                         Math.Max(LastRow, 1), CellReference.ConvertColStringToIndex(p2) + 1)
                End If
                Dim c1 As New CellReference(p1), c2 As New CellReference(p2)
                Return New CellRange(Me, c1.Row + 1, c1.Col + 1, c2.Row + 1, c2.Col + 1)
            End Get
        End Property

        Public ReadOnly Property Range(ByVal row As Integer, ByVal column As Integer) As CellRange
            Get
                Return New CellRange(Me, row, column, row, column)
            End Get
        End Property

        ''' <summary>The cells that exist on the sheet, row by row.</summary>
        Public ReadOnly Property Cells As CellRange()
            Get
                Dim list As New List(Of CellRange)
                For Each row As SS.IRow In Sheet
                    For Each c As SS.ICell In row.Cells
                        list.Add(New CellRange(Me, c.RowIndex + 1, c.ColumnIndex + 1, c.RowIndex + 1, c.ColumnIndex + 1))
                    Next
                Next
                Return list.ToArray()
            End Get
        End Property

        ''' <summary>Columns 1 to LastColumn, at indexes 0 to LastColumn - 1.</summary>
        Public ReadOnly Property Columns As CellRange()
            Get
                Dim n As Integer = LastColumn, last As Integer = Math.Max(LastRow, 1)
                Dim a(n - 1) As CellRange
                For i As Integer = 0 To n - 1
                    a(i) = New CellRange(Me, 1, i + 1, last, i + 1)
                Next
                Return a
            End Get
        End Property

        Public Property Name As String
            Get
                Return Sheet.SheetName
            End Get
            Set(ByVal value As String)
                Owner.Book.SetSheetName(Index, value)
            End Set
        End Property

        ''' <summary>The last row holding a cell, 1-based; 0 for an empty sheet.</summary>
        Public ReadOnly Property LastRow As Integer
            Get
                For r As Integer = Sheet.LastRowNum To 0 Step -1
                    Dim row As SS.IRow = Sheet.GetRow(r)
                    If row IsNot Nothing AndAlso row.LastCellNum > 0 Then Return r + 1
                Next
                Return 0
            End Get
        End Property

        ''' <summary>The last column holding a cell, 1-based; 0 for an empty sheet.</summary>
        Public ReadOnly Property LastColumn As Integer
            Get
                Dim m As Integer = 0
                For Each row As SS.IRow In Sheet
                    m = Math.Max(m, CInt(row.LastCellNum))
                Next
                Return m
            End Get
        End Property

        Public ReadOnly Property PageSetup As PageSetup
            Get
                Return New PageSetup(Sheet)
            End Get
        End Property

        Public ReadOnly Property HPageBreaks As HPageBreaksCollection
            Get
                Return New HPageBreaksCollection(Sheet)
            End Get
        End Property

        Public ReadOnly Property HyperLinks As HyperLinksCollection
            Get
                Return New HyperLinksCollection(Me)
            End Get
        End Property

        Public ReadOnly Property TextBoxes As TextBoxCollection
            Get
                Return New TextBoxCollection(Me)
            End Get
        End Property

        ''' <summary>Makes this the active and selected sheet (the one formulas are computed on).</summary>
        Public Sub Activate()
            Owner.Book.SetActiveSheet(Index)
            Owner.Book.SetSelectedTab(Index)
        End Sub

        Public Sub [Select]()
            Activate()
        End Sub

        Public Sub Remove()
            Owner.Book.RemoveSheetAt(Index)
        End Sub

        Public Sub MoveWorksheet(ByVal destIndex As Integer)
            Dim i As Integer = Math.Max(0, Math.Min(destIndex, Owner.Book.NumberOfSheets - 1))
            ' NPOI leaves the print titles at the old sheet positions: put them back on their sheets.
            Dim sheets As New List(Of SS.ISheet), titles As New List(Of CellRangeAddress)
            For k As Integer = 0 To Owner.Book.NumberOfSheets - 1
                sheets.Add(Owner.Book.GetSheetAt(k))
                titles.Add(sheets(k).RepeatingRows)
            Next
            Owner.Book.SetSheetOrder(Sheet.SheetName, i)
            For k As Integer = 0 To sheets.Count - 1
                sheets(k).RepeatingRows = titles(k)
            Next
        End Sub

        ''' <summary>Replaces this sheet's cells, merges and layout by those of another sheet,
        ''' which may be in another workbook of either family.</summary>
        Public Sub CopyFrom(ByVal source As Worksheet)
            For r As Integer = Sheet.LastRowNum To 0 Step -1
                Dim row As SS.IRow = Sheet.GetRow(r)
                If row IsNot Nothing Then Sheet.RemoveRow(row)
            Next
            For i As Integer = Sheet.NumMergedRegions - 1 To 0 Step -1
                Sheet.RemoveMergedRegion(i)
            Next
            SheetCopy.Copy(source.Sheet, source.Owner.Book, Sheet, Owner.Book, New Dictionary(Of Short, SS.ICellStyle))
        End Sub

        ''' <summary>Cells whose text (and, with inFormulas, formula) holds the text, or equals
        ''' it with exactMatch; row by row.</summary>
        Public Function FindAllString(ByVal text As String, ByVal inFormulas As Boolean, ByVal exactMatch As Boolean) As CellRange()
            Dim list As New List(Of CellRange)
            For Each row As SS.IRow In Sheet
                For Each c As SS.ICell In row.Cells
                    Dim rng As New CellRange(Me, c.RowIndex + 1, c.ColumnIndex + 1, c.RowIndex + 1, c.ColumnIndex + 1)
                    Dim hit As Boolean = Matches(rng.Text, text, exactMatch)
                    If Not hit AndAlso inFormulas AndAlso c.CellType = SS.CellType.Formula Then hit = Matches(c.CellFormula, text, exactMatch)
                    If hit Then list.Add(rng)
                Next
            Next
            Return list.ToArray()
        End Function

        Private Shared Function Matches(ByVal s As String, ByVal text As String, ByVal exact As Boolean) As Boolean
            If s Is Nothing Then Return False
            Return If(exact, s = text, s.Contains(text))
        End Function

        ''' <summary>Freezes the rows above and the columns left of the cell (row, column).</summary>
        Public Sub FreezePanes(ByVal row As Integer, ByVal column As Integer)
            Sheet.CreateFreezePane(Math.Max(column - 1, 0), Math.Max(row - 1, 0))
        End Sub

        ''' <summary>Height in points; 0 for a hidden row.</summary>
        Public Function GetRowHeight(ByVal row As Integer) As Double
            Dim r As SS.IRow = Sheet.GetRow(row - 1)
            If r Is Nothing Then Return Sheet.DefaultRowHeightInPoints
            If r.ZeroHeight Then Return 0
            Return r.HeightInPoints
        End Function

        Public Sub SetRowHeight(ByVal row As Integer, ByVal height As Double)
            GetOrCreateRow(row - 1).HeightInPoints = CSng(height)
        End Sub

        ''' <summary>Width in characters of the default font.</summary>
        Public Sub SetColumnWidth(ByVal column As Integer, ByVal width As Double)
            Sheet.SetColumnWidth(column - 1, CInt(Math.Max(0, Math.Min(width, 255)) * 256))
        End Sub

        Public Sub HideRow(ByVal row As Integer)
            GetOrCreateRow(row - 1).ZeroHeight = True
        End Sub

        Friend Function GetOrCreateRow(ByVal r0 As Integer) As SS.IRow
            Dim r As SS.IRow = Sheet.GetRow(r0)
            If r Is Nothing Then r = Sheet.CreateRow(r0)
            Return r
        End Function

        ''' <summary>Inserts count empty rows before the row; they take the height and cell styles
        ''' of the row above (FormatDefault) or of the row after them (FormatAsAfter).</summary>
        Public Sub InsertRow(ByVal row As Integer, ByVal count As Integer, ByVal options As InsertOptionsType)
            If count <= 0 Then Return
            Dim r0 As Integer = row - 1
            If r0 <= Sheet.LastRowNum AndAlso Sheet.PhysicalNumberOfRows > 0 Then
                Sheet.ShiftRows(r0, Sheet.LastRowNum, count, True, False)
            End If
            Dim src As SS.IRow = Sheet.GetRow(If(options = InsertOptionsType.FormatAsAfter, r0 + count, r0 - 1))
            If src Is Nothing Then Return
            For i As Integer = 0 To count - 1
                Dim nr As SS.IRow = GetOrCreateRow(r0 + i)
                nr.Height = src.Height
                For Each c As SS.ICell In src.Cells
                    nr.CreateCell(c.ColumnIndex).CellStyle = c.CellStyle
                Next
            Next
        End Sub

        ''' <summary>Removes the row and moves the rows below up by one.</summary>
        Public Sub DeleteRow(ByVal row As Integer)
            Dim r0 As Integer = row - 1
            For i As Integer = Sheet.NumMergedRegions - 1 To 0 Step -1
                Dim m As CellRangeAddress = Sheet.GetMergedRegion(i)
                If m.FirstRow = r0 AndAlso m.LastRow = r0 Then Sheet.RemoveMergedRegion(i)
            Next
            Dim r As SS.IRow = Sheet.GetRow(r0)
            If r IsNot Nothing Then Sheet.RemoveRow(r)
            If r0 < Sheet.LastRowNum Then Sheet.ShiftRows(r0 + 1, Sheet.LastRowNum, -1, True, False)
        End Sub

        ''' <summary>Writes the sheet as a plain HTML table.</summary>
        Public Sub SaveToHtml(ByVal fileName As String)
            TextExport.WriteHtml(Me, fileName)
        End Sub

        ''' <summary>A picture of the sheet's cells (.jpg, .png, .bmp, .gif).</summary>
        Public Sub SaveToImage(ByVal fileName As String)
            SheetDrawing.SaveImage(Me, fileName)
        End Sub
    End Class

    ''' <summary>The sheet's print settings, kept in the NPOI sheet and its print setup.</summary>
    Public Class PageSetup
        Private ReadOnly _sh As SS.ISheet

        Friend Sub New(ByVal sh As SS.ISheet)
            _sh = sh
        End Sub

        Public Property Orientation As PageOrientationType
            Get
                Return If(_sh.PrintSetup.Landscape, PageOrientationType.Landscape, PageOrientationType.Portrait)
            End Get
            Set(ByVal value As PageOrientationType)
                _sh.PrintSetup.Landscape = (value = PageOrientationType.Landscape)
            End Set
        End Property

        ''' <summary>Print scale in percent (10 to 400).</summary>
        Public Property Zoom As Integer
            Get
                Dim s As Integer = _sh.PrintSetup.Scale
                Return If(s <= 0, 100, s)
            End Get
            Set(ByVal value As Integer)
                _sh.PrintSetup.Scale = CShort(Math.Max(10, Math.Min(400, value)))
            End Set
        End Property

        ''' <summary>1 down then over, 2 over then down.</summary>
        Public ReadOnly Property Order As Integer
            Get
                Return If(_sh.PrintSetup.LeftToRight, 2, 1)
            End Get
        End Property

        ''' <summary>Rows repeated on each page, as "$1:$3"; "" when none.</summary>
        Public Property PrintTitleRows As String
            Get
                Dim r As CellRangeAddress = _sh.RepeatingRows
                If r Is Nothing Then Return ""
                Return "$" & (r.FirstRow + 1) & ":$" & (r.LastRow + 1)
            End Get
            Set(ByVal value As String)
                If String.IsNullOrEmpty(value) Then
                    _sh.RepeatingRows = Nothing
                    Return
                End If
                Dim a() As String = value.Replace("$", "").Split(":"c)
                Dim r1 As Integer = CInt(a(0)), r2 As Integer = CInt(If(a.Length > 1, a(1), a(0)))
                _sh.RepeatingRows = New CellRangeAddress(r1 - 1, r2 - 1, -1, -1)
            End Set
        End Property

        Public WriteOnly Property FirstPageNumber As Integer
            Set(ByVal value As Integer)
                _sh.PrintSetup.PageStart = CShort(value)
                _sh.PrintSetup.UsePage = True
            End Set
        End Property

        Public WriteOnly Property FitToPagesTall As Integer
            Set(ByVal value As Integer)
                _sh.FitToPage = True
                _sh.PrintSetup.FitHeight = CShort(value)
            End Set
        End Property

        Public WriteOnly Property FitToPagesWide As Integer
            Set(ByVal value As Integer)
                _sh.FitToPage = True
                _sh.PrintSetup.FitWidth = CShort(value)
            End Set
        End Property

        Public WriteOnly Property CenterHorizontally As Boolean
            Set(ByVal value As Boolean)
                _sh.HorizontallyCenter = value
            End Set
        End Property

        ''' <summary>Margins in inches.</summary>
        Public WriteOnly Property TopMargin As Double
            Set(ByVal value As Double)
                _sh.SetMargin(SS.MarginType.TopMargin, value)
            End Set
        End Property

        Public WriteOnly Property BottomMargin As Double
            Set(ByVal value As Double)
                _sh.SetMargin(SS.MarginType.BottomMargin, value)
            End Set
        End Property

        Public WriteOnly Property LeftMargin As Double
            Set(ByVal value As Double)
                _sh.SetMargin(SS.MarginType.LeftMargin, value)
            End Set
        End Property

        Public WriteOnly Property RightMargin As Double
            Set(ByVal value As Double)
                _sh.SetMargin(SS.MarginType.RightMargin, value)
            End Set
        End Property

        Public WriteOnly Property LeftHeader As String
            Set(ByVal value As String)
                _sh.Header.Left = value
            End Set
        End Property

        Public WriteOnly Property CenterHeader As String
            Set(ByVal value As String)
                _sh.Header.Center = value
            End Set
        End Property

        Public WriteOnly Property RightHeader As String
            Set(ByVal value As String)
                _sh.Header.Right = value
            End Set
        End Property

        Public WriteOnly Property LeftFooter As String
            Set(ByVal value As String)
                _sh.Footer.Left = value
            End Set
        End Property

        Public WriteOnly Property CenterFooter As String
            Set(ByVal value As String)
                _sh.Footer.Center = value
            End Set
        End Property

        Public WriteOnly Property RightFooter As String
            Set(ByVal value As String)
                _sh.Footer.Right = value
            End Set
        End Property
    End Class

    Public Class HPageBreaksCollection
        Private ReadOnly _sh As SS.ISheet

        Friend Sub New(ByVal sh As SS.ISheet)
            _sh = sh
        End Sub

        ''' <summary>A page break above the range's first row.</summary>
        Public Sub Add(ByVal range As CellRange)
            If range.Row >= 2 Then _sh.SetRowBreak(range.Row - 2)
        End Sub
    End Class

    Public Class HyperLinksCollection
        Private ReadOnly _ws As Worksheet

        Friend Sub New(ByVal ws As Worksheet)
            _ws = ws
        End Sub

        ''' <summary>A link on the range's first cell; it is written once it has an address.</summary>
        Public Function Add(ByVal range As CellRange) As HyperLink
            Return New HyperLink(_ws, range.Row, range.Column)
        End Function
    End Class

    Public Class HyperLink
        Private ReadOnly _ws As Worksheet
        Private ReadOnly _row, _col As Integer
        Private _label As String
        Private _link As SS.IHyperlink

        Friend Sub New(ByVal ws As Worksheet, ByVal row As Integer, ByVal col As Integer)
            _ws = ws
            _row = row
            _col = col
        End Sub

        ''' <summary>
        ''' The value is ignored in this stub, and Address always creates a URL link, whereas
        ''' Spire.Xls uses Type to pick the kind of link, such as a file or a place in the workbook.
        ''' </summary>
        Public WriteOnly Property Type As HyperLinkType
            Set(ByVal value As HyperLinkType)
            End Set
        End Property

        Public WriteOnly Property TextToDisplay As String
            Set(ByVal value As String)
                _label = value
                If _link IsNot Nothing Then _link.Label = value
            End Set
        End Property

        Public WriteOnly Property Address As String
            Set(ByVal value As String)
                Dim cell As SS.ICell = New CellRange(_ws, _row, _col, _row, _col).GetCell(_row, _col, True)
                _link = _ws.Owner.Book.GetCreationHelper().CreateHyperlink(SS.HyperlinkType.Url)
                ' A link with spaces or other characters not allowed in a URI is stored escaped.
                _link.Address = If(Uri.IsWellFormedUriString(value, UriKind.Absolute), value, Uri.EscapeUriString(value))
                If _label IsNot Nothing Then _link.Label = _label
                cell.Hyperlink = _link
            End Set
        End Property
    End Class

    ''' <summary>The text boxes drawn on the sheet.</summary>
    Public Class TextBoxCollection
        Private ReadOnly _items As New List(Of TextBoxShape)

        Friend Sub New(ByVal ws As Worksheet)
            Dim sh As SS.ISheet = ws.Sheet
            If TypeOf sh Is HSSFSheet Then
                Dim p As HSSFPatriarch = TryCast(sh.DrawingPatriarch, HSSFPatriarch)
                If p Is Nothing Then Return
                For Each s As HSSFShape In p.Children
                    If TypeOf s Is HSSFTextbox Then _items.Add(New TextBoxShape(ws, s, TryCast(s.Anchor, SS.IClientAnchor)))
                Next
            Else
                Dim d As XSSFDrawing = CType(sh, XSSFSheet).GetDrawingPatriarch()
                If d Is Nothing Then Return
                For Each s As XSSFShape In d.GetShapes()
                    If TypeOf s Is XSSFSimpleShape Then _items.Add(New TextBoxShape(ws, s, TryCast(s.GetAnchor(), SS.IClientAnchor)))
                Next
            End If
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As TextBoxShape
            Get
                Return _items(index)
            End Get
        End Property
    End Class

    ''' <summary>A text box; Left and Top are its distance in pixels from the sheet's top-left corner.</summary>
    Public Class TextBoxShape
        Private ReadOnly _shape As Object
        Public ReadOnly Left As Integer
        Public ReadOnly Top As Integer

        Friend Sub New(ByVal ws As Worksheet, ByVal shape As Object, ByVal a As SS.IClientAnchor)
            _shape = shape
            If a Is Nothing Then Return
            Dim sh As SS.ISheet = ws.Sheet
            Dim x As Double = 0, y As Double = 0
            For c As Integer = 0 To a.Col1 - 1
                x += sh.GetColumnWidth(c) / 256.0 * 7
            Next
            For r As Integer = 0 To a.Row1 - 1
                y += ws.GetRowHeight(r + 1) * 96 / 72
            Next
            If TypeOf shape Is HSSFShape Then
                x += a.Dx1 / 1024.0 * sh.GetColumnWidth(a.Col1) / 256.0 * 7
                y += a.Dy1 / 256.0 * ws.GetRowHeight(a.Row1 + 1) * 96 / 72
            Else
                x += a.Dx1 / 9525.0
                y += a.Dy1 / 9525.0
            End If
            Left = CInt(x)
            Top = CInt(y)
        End Sub

        Public Property Text As String
            Get
                If TypeOf _shape Is HSSFTextbox Then
                    Dim s As SS.IRichTextString = CType(_shape, HSSFTextbox).String
                    Return If(s Is Nothing, "", s.String)
                End If
                Return If(CType(_shape, XSSFSimpleShape).Text, "")
            End Get
            Set(ByVal value As String)
                If TypeOf _shape Is HSSFTextbox Then
                    CType(_shape, HSSFTextbox).String = New HSSFRichTextString(value)
                Else
                    CType(_shape, XSSFSimpleShape).SetText(value)
                End If
            End Set
        End Property
    End Class
End Namespace
