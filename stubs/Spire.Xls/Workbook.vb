' Stand-in for Spire.Xls, written for this project on NPOI (NuGet 2.4.1); it is not the vendor's
' library. A Workbook holds one NPOI workbook: HSSF for .xls, XSSF for .xlsx.
Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.XSSF.UserModel
Imports SS = NPOI.SS.UserModel

Namespace Spire.Xls
    Public Class Workbook
        Friend Book As SS.IWorkbook
        ' Derived styles and fonts: "old index|change" -> the style or font with that change made.
        Private ReadOnly _styles As New Dictionary(Of String, SS.ICellStyle)
        Private ReadOnly _fonts As New Dictionary(Of String, SS.IFont)
        Private _print As SheetPrintDocument

        ''' <summary>A new workbook is an .xlsx one with the sheets Sheet1 to Sheet3.</summary>
        Public Sub New()
            SetBook(New XSSFWorkbook())
            For i As Integer = 1 To 3
                Book.CreateSheet("Sheet" & i)
            Next
        End Sub

        Friend Sub SetBook(ByVal b As SS.IWorkbook)
            Book = b
            _styles.Clear()
            _fonts.Clear()
        End Sub

        Friend ReadOnly Property IsXls As Boolean
            Get
                Return TypeOf Book Is HSSFWorkbook
            End Get
        End Property

        Public ReadOnly Property Worksheets As WorksheetsCollection
            Get
                Return New WorksheetsCollection(Me)
            End Get
        End Property

        ''' <summary>Setting the other family converts the workbook in memory.</summary>
        Public Property Version As ExcelVersion
            Get
                Return If(IsXls, ExcelVersion.Version97to2003, ExcelVersion.Version2013)
            End Get
            Set(ByVal value As ExcelVersion)
                Dim wantXls As Boolean = (value = ExcelVersion.Version97to2003)
                If wantXls <> IsXls Then SetBook(Converted(wantXls))
            End Set
        End Property

        ''' <summary>Reads .xls or .xlsx (told apart by content), or .csv by its extension.</summary>
        Public Sub LoadFromFile(ByVal fileName As String)
            If String.Equals(Path.GetExtension(fileName), ".csv", StringComparison.OrdinalIgnoreCase) Then
                LoadFromFile(fileName, ",")
                Return
            End If
            ' Read into memory so the file is not held open and can be saved over.
            Dim ms As New MemoryStream(File.ReadAllBytes(fileName))
            SetBook(SS.WorkbookFactory.Create(ms))
        End Sub

        ''' <summary>Reads a delimited text file into a one-sheet .xlsx workbook.</summary>
        Public Sub LoadFromFile(ByVal fileName As String, ByVal separator As String)
            Dim b As New XSSFWorkbook()
            Dim name As String = Path.GetFileNameWithoutExtension(fileName)
            For Each ch As Char In "[]:*?/\"
                name = name.Replace(ch, "_"c)
            Next
            If name.Length = 0 Then name = "Sheet1"
            If name.Length > 31 Then name = name.Substring(0, 31)
            Dim sh As SS.ISheet = b.CreateSheet(name)
            Dim r As Integer = 0
            For Each fields As List(Of String) In TextExport.ParseCsv(File.ReadAllText(fileName), separator)
                Dim row As SS.IRow = sh.CreateRow(r)
                For c As Integer = 0 To fields.Count - 1
                    If fields(c).Length = 0 Then Continue For
                    Dim d As Double
                    If Double.TryParse(fields(c), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then
                        row.CreateCell(c).SetCellValue(d)
                    Else
                        row.CreateCell(c).SetCellValue(fields(c))
                    End If
                Next
                r += 1
            Next
            SetBook(b)
        End Sub

        Public Sub SaveToFile(ByVal fileName As String, ByVal format As FileFormat)
            Select Case format
                Case FileFormat.Version97to2003
                    WriteBook(fileName, True)
                Case FileFormat.Version2007, FileFormat.Version2010, FileFormat.Version2013
                    WriteBook(fileName, False)
                Case FileFormat.CSV
                    TextExport.WriteCsv(Worksheets(0), fileName)
                Case FileFormat.XML
                    TextExport.WriteSpreadsheetXml(Me, fileName)
                Case FileFormat.PDF
                    LibreOffice.Convert(Me, fileName, "pdf")
                Case FileFormat.ODS
                    LibreOffice.Convert(Me, fileName, "ods")
                Case Else
                    Throw New NotSupportedException("Spire.Xls stand-in: file format " & CInt(format) & " is not supported.")
            End Select
        End Sub

        ''' <summary>Writes the workbook as .xls or .xlsx, converting a copy when the family differs.</summary>
        Friend Sub WriteBook(ByVal fileName As String, ByVal asXls As Boolean)
            Dim b As SS.IWorkbook = If(asXls = IsXls, Book, Converted(asXls))
            Using fs As New FileStream(fileName, FileMode.Create, FileAccess.Write)
                b.Write(fs)
            End Using
        End Sub

        ''' <summary>A copy of this workbook in the other family (values, formulas, styles, layout).</summary>
        Friend Function Converted(ByVal asXls As Boolean) As SS.IWorkbook
            Dim b As SS.IWorkbook
            If asXls Then b = New HSSFWorkbook() Else b = New XSSFWorkbook()
            Dim map As New Dictionary(Of Short, SS.ICellStyle)
            For i As Integer = 0 To Book.NumberOfSheets - 1
                Dim src As SS.ISheet = Book.GetSheetAt(i)
                SheetCopy.Copy(src, Book, b.CreateSheet(src.SheetName), b, map)
            Next
            If Book.NumberOfSheets > 0 Then b.SetActiveSheet(Book.ActiveSheetIndex)
            Return b
        End Function

        ''' <summary>A document that prints every sheet's cells, page by page.</summary>
        Public ReadOnly Property PrintDocument As System.Drawing.Printing.PrintDocument
            Get
                If _print Is Nothing Then _print = New SheetPrintDocument(Me)
                Return _print
            End Get
        End Property

        ''' <summary>Protects every sheet with the password; with lockStructure, an .xlsx also
        ''' locks its sheet structure.</summary>
        Public Sub Protect(ByVal password As String, ByVal lockStructure As Boolean, ByVal lockWindows As Boolean)
            For i As Integer = 0 To Book.NumberOfSheets - 1
                Book.GetSheetAt(i).ProtectSheet(password)
            Next
            If Not IsXls Then
                If lockStructure Then CType(Book, XSSFWorkbook).LockStructure()
                If lockWindows Then CType(Book, XSSFWorkbook).LockWindows()
            End If
        End Sub

        ''' <summary>Recomputes every formula and stores the results in the cells.</summary>
        Public Sub CalculateAllValue()
            Dim ev As SS.IFormulaEvaluator = NewEvaluator()
            For i As Integer = 0 To Book.NumberOfSheets - 1
                For Each row As SS.IRow In Book.GetSheetAt(i)
                    For Each cell As SS.ICell In row.Cells
                        If cell.CellType = SS.CellType.Formula Then
                            Try
                                ev.EvaluateFormulaCell(cell)
                            Catch ex As Exception
                                ' A function NPOI cannot compute keeps its stored result.
                            End Try
                        End If
                    Next
                Next
            Next
        End Sub

        ''' <summary>
        ''' Computes a formula (with or without the leading "=") against the active sheet and
        ''' returns the result as text. A formula that cannot be computed gives a text starting
        ''' with "invalid arguments".
        ''' </summary>
        Public Function CaculateFormulaValue(ByVal formula As String) As String
            Dim f As String = If(formula, "").Trim()
            If f.StartsWith("=") Then f = f.Substring(1)
            Dim sh As SS.ISheet = Book.GetSheetAt(Math.Min(Book.ActiveSheetIndex, Book.NumberOfSheets - 1))
            ' A scratch cell one column past the used area of row 1 holds the formula for a moment.
            Dim row As SS.IRow = sh.GetRow(0)
            Dim newRow As Boolean = row Is Nothing
            If newRow Then row = sh.CreateRow(0)
            Dim col As Integer = Math.Max(CInt(row.LastCellNum), 0) + 1
            Dim cell As SS.ICell = row.CreateCell(col)
            Try
                cell.SetCellFormula(f)
                Dim ev As SS.IFormulaEvaluator = NewEvaluator()
                Dim v As SS.CellValue = ev.Evaluate(cell)
                Select Case v.CellType
                    Case SS.CellType.Numeric
                        Return v.NumberValue.ToString(Globalization.CultureInfo.InvariantCulture)
                    Case SS.CellType.String
                        Return v.StringValue
                    Case SS.CellType.Boolean
                        Return If(v.BooleanValue, "TRUE", "FALSE")
                    Case SS.CellType.Blank
                        Return ""
                    Case Else
                        Return "invalid arguments: " & SS.FormulaError.ForInt(v.ErrorValue).String
                End Select
            Catch ex As Exception
                Return "invalid arguments: " & ex.Message
            Finally
                row.RemoveCell(cell)
                If newRow Then sh.RemoveRow(row)
            End Try
        End Function

        ''' <summary>
        ''' A fresh evaluator, used for one computation and dropped. It treats every cell as final
        ''' so that NPOI records no dependencies between cells: NPOI 2.4.1 files them in a table
        ''' by hash code and fails (IndexOutOfRange) when Mono gives a negative hash code.
        ''' </summary>
        Friend Function NewEvaluator() As SS.IFormulaEvaluator
            If IsXls Then Return New HSSFFormulaEvaluator(Book, FinalCells.Instance)
            Return New XSSFFormulaEvaluator(CType(Book, XSSFWorkbook), FinalCells.Instance)
        End Function

        Private Class FinalCells
            Inherits NPOI.SS.Formula.IStabilityClassifier
            Public Shared ReadOnly Instance As New FinalCells()
            Public Overrides Function IsCellFinal(ByVal sheetIndex As Integer, ByVal rowIndex As Integer, ByVal columnIndex As Integer) As Boolean
                Return True
            End Function
        End Class

        ' ---- style helpers shared by the cell, style, font and border objects ----

        ''' <summary>Gives the cell a style equal to its own with one change made; equal
        ''' changes of equal styles share one new style.</summary>
        Friend Sub Restyle(ByVal cell As SS.ICell, ByVal key As String, ByVal change As Action(Of SS.ICellStyle))
            Dim old As SS.ICellStyle = cell.CellStyle
            Dim k As String = old.Index & "|" & key
            Dim ns As SS.ICellStyle = Nothing
            If Not _styles.TryGetValue(k, ns) Then
                ns = Book.CreateCellStyle()
                ns.CloneStyleFrom(old)
                change(ns)
                _styles(k) = ns
                _styles(ns.Index & "|" & key) = ns
            End If
            cell.CellStyle = ns
        End Sub

        ''' <summary>Gives the style a font equal to its own with one change made.</summary>
        Friend Sub Refont(ByVal style As SS.ICellStyle, ByVal key As String, ByVal change As Action(Of SS.IFont))
            Dim old As SS.IFont = style.GetFont(Book)
            Dim k As String = old.Index & "|" & key
            Dim nf As SS.IFont = Nothing
            If Not _fonts.TryGetValue(k, nf) Then
                nf = Book.CreateFont()
                nf.CloneStyleFrom(old)
                change(nf)
                _fonts(k) = nf
                _fonts(nf.Index & "|" & key) = nf
            End If
            style.SetFont(nf)
        End Sub
    End Class

    ''' <summary>The sheets of a workbook, by 0-based index or by name (any case).</summary>
    Public Class WorksheetsCollection
        Private ReadOnly _wb As Workbook

        Friend Sub New(ByVal wb As Workbook)
            _wb = wb
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _wb.Book.NumberOfSheets
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Worksheet
            Get
                Return New Worksheet(_wb, _wb.Book.GetSheetAt(index))
            End Get
        End Property

        ''' <summary>Nothing when no sheet has the name.</summary>
        Default Public ReadOnly Property Item(ByVal name As String) As Worksheet
            Get
                Dim i As Integer = _wb.Book.GetSheetIndex(name)
                If i < 0 Then Return Nothing
                Return New Worksheet(_wb, _wb.Book.GetSheetAt(i))
            End Get
        End Property

        Public Function Add(ByVal name As String) As Worksheet
            Return New Worksheet(_wb, _wb.Book.CreateSheet(name))
        End Function

        Public Sub Remove(ByVal index As Integer)
            _wb.Book.RemoveSheetAt(index)
        End Sub

        ''' <summary>A name no sheet has is ignored.</summary>
        Public Sub Remove(ByVal name As String)
            Dim i As Integer = _wb.Book.GetSheetIndex(name)
            If i >= 0 Then _wb.Book.RemoveSheetAt(i)
        End Sub
    End Class
End Namespace
