' Stand-in for Spire.Xls, written for this project on NPOI (NuGet 2.4.1); it is not the vendor's
' library. Helpers: colours, copying a sheet between workbooks, CSV / XML / HTML writers,
' LibreOffice conversion (PDF, ODS), pictures and printing.
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.Util
Imports NPOI.XSSF.UserModel
Imports SS = NPOI.SS.UserModel

Namespace Spire.Xls
    Friend Module Paint
        ''' <summary>The palette index of a colour in an .xls workbook (added to the palette
        ''' when there is room, else the nearest one).</summary>
        Function PaletteIndex(ByVal book As SS.IWorkbook, ByVal c As Color) As Short
            Dim pal As HSSFPalette = CType(book, HSSFWorkbook).GetCustomPalette()
            Dim hc As NPOI.HSSF.Util.HSSFColor = pal.FindColor(c.R, c.G, c.B)
            If hc Is Nothing Then
                Try
                    hc = pal.AddColor(c.R, c.G, c.B)
                Catch ex As Exception
                    hc = pal.FindSimilarColor(c.R, c.G, c.B)
                End Try
            End If
            Return hc.Indexed
        End Function

        Sub SetFill(ByVal book As SS.IWorkbook, ByVal s As SS.ICellStyle, ByVal c As Color)
            s.FillPattern = SS.FillPattern.SolidForeground
            If TypeOf book Is HSSFWorkbook Then
                s.FillForegroundColor = PaletteIndex(book, c)
            Else
                CType(s, XSSFCellStyle).SetFillForegroundColor(New XSSFColor(New Byte() {c.R, c.G, c.B}))
            End If
        End Sub

        Sub SetFontColor(ByVal book As SS.IWorkbook, ByVal f As SS.IFont, ByVal c As Color)
            If TypeOf book Is HSSFWorkbook Then
                f.Color = PaletteIndex(book, c)
            Else
                CType(f, XSSFFont).SetColor(New XSSFColor(New Byte() {c.R, c.G, c.B}))
            End If
        End Sub

        ''' <summary>Edge 0 top, 1 bottom, 2 left, 3 right. Nothing leaves the line or colour as is.</summary>
        Sub SetBorder(ByVal book As SS.IWorkbook, ByVal s As SS.ICellStyle, ByVal edge As Integer, ByVal line As SS.BorderStyle?, ByVal c As Color?)
            If line.HasValue Then
                Select Case edge
                    Case 0 : s.BorderTop = line.Value
                    Case 1 : s.BorderBottom = line.Value
                    Case 2 : s.BorderLeft = line.Value
                    Case Else : s.BorderRight = line.Value
                End Select
            End If
            If Not c.HasValue Then Return
            If TypeOf book Is HSSFWorkbook Then
                Dim idx As Short = PaletteIndex(book, c.Value)
                Select Case edge
                    Case 0 : s.TopBorderColor = idx
                    Case 1 : s.BottomBorderColor = idx
                    Case 2 : s.LeftBorderColor = idx
                    Case Else : s.RightBorderColor = idx
                End Select
            Else
                Dim xc As New XSSFColor(New Byte() {c.Value.R, c.Value.G, c.Value.B})
                Dim xs As XSSFCellStyle = CType(s, XSSFCellStyle)
                Select Case edge
                    Case 0 : xs.SetTopBorderColor(xc)
                    Case 1 : xs.SetBottomBorderColor(xc)
                    Case 2 : xs.SetLeftBorderColor(xc)
                    Case Else : xs.SetRightBorderColor(xc)
                End Select
            End If
        End Sub

        Private Function ToColor(ByVal rgb() As Byte) As Color?
            If rgb Is Nothing OrElse rgb.Length < 3 Then Return Nothing
            Dim o As Integer = rgb.Length - 3 ' ARGB or RGB
            Return Color.FromArgb(rgb(o), rgb(o + 1), rgb(o + 2))
        End Function

        Function FillColor(ByVal book As SS.IWorkbook, ByVal s As SS.ICellStyle) As Color?
            If TypeOf book Is HSSFWorkbook Then
                Dim hc As NPOI.HSSF.Util.HSSFColor = CType(book, HSSFWorkbook).GetCustomPalette().GetColor(s.FillForegroundColor)
                Return If(hc Is Nothing, Nothing, ToColor(hc.GetTriplet()))
            End If
            Dim xc As XSSFColor = CType(s, XSSFCellStyle).FillForegroundXSSFColor
            Return If(xc Is Nothing, Nothing, ToColor(xc.RGB))
        End Function

        Function FontColor(ByVal book As SS.IWorkbook, ByVal f As SS.IFont) As Color?
            If TypeOf book Is HSSFWorkbook Then
                If f.Color = 64 OrElse f.Color = &H7FFF Then Return Nothing ' automatic
                Dim hc As NPOI.HSSF.Util.HSSFColor = CType(book, HSSFWorkbook).GetCustomPalette().GetColor(f.Color)
                Return If(hc Is Nothing, Nothing, ToColor(hc.GetTriplet()))
            End If
            Dim xc As XSSFColor = CType(f, XSSFFont).GetXSSFColor()
            Return If(xc Is Nothing, Nothing, ToColor(xc.RGB))
        End Function
    End Module

    ''' <summary>Copies a sheet's cells, styles, merges, sizes and print setup into another
    ''' sheet, of the same workbook or of another one of either family.</summary>
    Friend Module SheetCopy
        Sub Copy(ByVal src As SS.ISheet, ByVal srcBook As SS.IWorkbook, ByVal dst As SS.ISheet, ByVal dstBook As SS.IWorkbook,
                 ByVal styleMap As Dictionary(Of Short, SS.ICellStyle))
            Dim maxCol As Integer = 0, hasFormula As Boolean = False
            For Each row As SS.IRow In src
                Dim nr As SS.IRow = dst.CreateRow(row.RowNum)
                nr.Height = row.Height
                nr.ZeroHeight = row.ZeroHeight
                maxCol = Math.Max(maxCol, CInt(row.LastCellNum))
                For Each c As SS.ICell In row.Cells
                    Dim nc As SS.ICell = nr.CreateCell(c.ColumnIndex)
                    nc.CellStyle = If(srcBook Is dstBook, c.CellStyle, MapStyle(c.CellStyle, srcBook, dstBook, styleMap))
                    Dim t As SS.CellType = c.CellType
                    If t = SS.CellType.Formula Then
                        Try
                            nc.SetCellFormula(c.CellFormula)
                            hasFormula = True
                            Continue For
                        Catch ex As Exception
                            t = c.CachedFormulaResultType ' keep the stored result
                        End Try
                    End If
                    Select Case t
                        Case SS.CellType.Numeric : nc.SetCellValue(c.NumericCellValue)
                        Case SS.CellType.String : nc.SetCellValue(c.StringCellValue)
                        Case SS.CellType.Boolean : nc.SetCellValue(c.BooleanCellValue)
                        Case SS.CellType.Error : nc.SetCellErrorValue(c.ErrorCellValue)
                    End Select
                    If c.Hyperlink IsNot Nothing AndAlso Not String.IsNullOrEmpty(c.Hyperlink.Address) Then
                        Dim link As SS.IHyperlink = dstBook.GetCreationHelper().CreateHyperlink(c.Hyperlink.Type)
                        link.Address = c.Hyperlink.Address
                        link.Label = c.Hyperlink.Label
                        nc.Hyperlink = link
                    End If
                Next
            Next
            If hasFormula Then dst.ForceFormulaRecalculation = True
            For i As Integer = 0 To src.NumMergedRegions - 1
                dst.AddMergedRegion(src.GetMergedRegion(i).Copy())
            Next
            dst.DefaultColumnWidth = src.DefaultColumnWidth
            dst.DefaultRowHeight = src.DefaultRowHeight
            For col As Integer = 0 To maxCol
                dst.SetColumnWidth(col, src.GetColumnWidth(col))
                If src.IsColumnHidden(col) Then dst.SetColumnHidden(col, True)
            Next
            Dim a As SS.IPrintSetup = src.PrintSetup, b As SS.IPrintSetup = dst.PrintSetup
            b.Landscape = a.Landscape
            b.Scale = a.Scale
            b.FitWidth = a.FitWidth
            b.FitHeight = a.FitHeight
            b.PageStart = a.PageStart
            b.UsePage = a.UsePage
            b.LeftToRight = a.LeftToRight
            b.PaperSize = a.PaperSize
            dst.FitToPage = src.FitToPage
            dst.HorizontallyCenter = src.HorizontallyCenter
            For Each m As SS.MarginType In {SS.MarginType.TopMargin, SS.MarginType.BottomMargin, SS.MarginType.LeftMargin,
                                             SS.MarginType.RightMargin, SS.MarginType.HeaderMargin, SS.MarginType.FooterMargin}
                dst.SetMargin(m, src.GetMargin(m))
            Next
            dst.Header.Left = src.Header.Left : dst.Header.Center = src.Header.Center : dst.Header.Right = src.Header.Right
            dst.Footer.Left = src.Footer.Left : dst.Footer.Center = src.Footer.Center : dst.Footer.Right = src.Footer.Right
            If src.RepeatingRows IsNot Nothing Then dst.RepeatingRows = src.RepeatingRows.Copy()
            For Each r As Integer In src.RowBreaks
                dst.SetRowBreak(r)
            Next
        End Sub

        Private Function MapStyle(ByVal s As SS.ICellStyle, ByVal srcBook As SS.IWorkbook, ByVal dstBook As SS.IWorkbook,
                                  ByVal map As Dictionary(Of Short, SS.ICellStyle)) As SS.ICellStyle
            Dim ns As SS.ICellStyle = Nothing
            If map.TryGetValue(s.Index, ns) Then Return ns
            ns = dstBook.CreateCellStyle()
            map(s.Index) = ns
            If TypeOf srcBook Is XSSFWorkbook AndAlso TypeOf dstBook Is XSSFWorkbook Then
                ns.CloneStyleFrom(s)
                Return ns
            End If
            ns.Alignment = s.Alignment
            ns.VerticalAlignment = s.VerticalAlignment
            ns.WrapText = s.WrapText
            ns.Indention = s.Indention
            ns.Rotation = s.Rotation
            ns.BorderTop = s.BorderTop
            ns.BorderBottom = s.BorderBottom
            ns.BorderLeft = s.BorderLeft
            ns.BorderRight = s.BorderRight
            ns.DataFormat = dstBook.CreateDataFormat().GetFormat(s.GetDataFormatString())
            If s.FillPattern <> SS.FillPattern.NoFill Then
                Dim fc As Color? = FillColor(srcBook, s)
                If fc.HasValue Then SetFill(dstBook, ns, fc.Value)
                ns.FillPattern = s.FillPattern
            End If
            Dim sf As SS.IFont = s.GetFont(srcBook), nf As SS.IFont = dstBook.CreateFont()
            nf.FontName = sf.FontName
            nf.FontHeightInPoints = sf.FontHeightInPoints
            nf.IsBold = sf.IsBold
            nf.IsItalic = sf.IsItalic
            nf.IsStrikeout = sf.IsStrikeout
            nf.Underline = sf.Underline
            nf.TypeOffset = sf.TypeOffset
            Dim col As Color? = FontColor(srcBook, sf)
            If col.HasValue Then SetFontColor(dstBook, nf, col.Value)
            ns.SetFont(nf)
            Return ns
        End Function
    End Module

    ''' <summary>Plain text writers: CSV, Excel 2003 XML spreadsheet and HTML table.</summary>
    Friend Module TextExport
        Function ParseCsv(ByVal text As String, ByVal separator As String) As List(Of List(Of String))
            Dim rows As New List(Of List(Of String)), row As New List(Of String), field As New StringBuilder
            Dim sep As Char = If(String.IsNullOrEmpty(separator), ","c, separator(0))
            Dim quoted As Boolean = False, i As Integer = 0
            While i < text.Length
                Dim ch As Char = text(i)
                If quoted Then
                    If ch = """"c Then
                        If i + 1 < text.Length AndAlso text(i + 1) = """"c Then
                            field.Append(""""c) : i += 1
                        Else
                            quoted = False
                        End If
                    Else
                        field.Append(ch)
                    End If
                ElseIf ch = """"c Then
                    quoted = True
                ElseIf ch = sep Then
                    row.Add(field.ToString()) : field.Clear()
                ElseIf ch = ControlChars.Cr OrElse ch = ControlChars.Lf Then
                    If ch = ControlChars.Cr AndAlso i + 1 < text.Length AndAlso text(i + 1) = ControlChars.Lf Then i += 1
                    row.Add(field.ToString()) : field.Clear()
                    rows.Add(row) : row = New List(Of String)
                Else
                    field.Append(ch)
                End If
                i += 1
            End While
            If field.Length > 0 OrElse row.Count > 0 Then
                row.Add(field.ToString())
                rows.Add(row)
            End If
            Return rows
        End Function

        ''' <summary>The sheet's displayed texts, comma-separated, UTF-8.</summary>
        Sub WriteCsv(ByVal ws As Worksheet, ByVal fileName As String)
            Dim sb As New StringBuilder
            Dim lastCol As Integer = ws.LastColumn
            For r As Integer = 1 To ws.LastRow
                For c As Integer = 1 To lastCol
                    If c > 1 Then sb.Append(","c)
                    Dim t As String = ws(r, c).DisplayedText
                    If t.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then t = """" & t.Replace("""", """""") & """"
                    sb.Append(t)
                Next
                sb.Append(ControlChars.CrLf)
            Next
            File.WriteAllText(fileName, sb.ToString(), New UTF8Encoding(True))
        End Sub

        ''' <summary>An Excel 2003 XML spreadsheet: every sheet's values and merges.</summary>
        Sub WriteSpreadsheetXml(ByVal wb As Workbook, ByVal fileName As String)
            Const ns As String = "urn:schemas-microsoft-com:office:spreadsheet"
            Dim settings As New Xml.XmlWriterSettings With {.Indent = True, .Encoding = New UTF8Encoding(False)}
            Using w As Xml.XmlWriter = Xml.XmlWriter.Create(fileName, settings)
                w.WriteStartDocument()
                w.WriteProcessingInstruction("mso-application", "progid=""Excel.Sheet""")
                w.WriteStartElement("Workbook", ns)
                w.WriteAttributeString("xmlns", "ss", Nothing, ns)
                For i As Integer = 0 To wb.Worksheets.Count - 1
                    Dim ws As Worksheet = wb.Worksheets(i)
                    w.WriteStartElement("Worksheet", ns)
                    w.WriteAttributeString("Name", ns, ws.Name)
                    w.WriteStartElement("Table", ns)
                    For Each row As SS.IRow In ws.Sheet
                        w.WriteStartElement("Row", ns)
                        w.WriteAttributeString("Index", ns, CStr(row.RowNum + 1))
                        For Each c As SS.ICell In row.Cells
                            Dim merge As CellRangeAddress = Nothing, covered As Boolean = False
                            For m As Integer = 0 To ws.Sheet.NumMergedRegions - 1
                                Dim mr As CellRangeAddress = ws.Sheet.GetMergedRegion(m)
                                If Not mr.IsInRange(c.RowIndex, c.ColumnIndex) Then Continue For
                                If mr.FirstRow = c.RowIndex AndAlso mr.FirstColumn = c.ColumnIndex Then merge = mr Else covered = True
                            Next
                            If covered Then Continue For ' a cell under a merge is not written
                            Dim rng As CellRange = ws(c.RowIndex + 1, c.ColumnIndex + 1)
                            w.WriteStartElement("Cell", ns)
                            w.WriteAttributeString("Index", ns, CStr(c.ColumnIndex + 1))
                            If merge IsNot Nothing Then
                                If merge.LastColumn > merge.FirstColumn Then w.WriteAttributeString("MergeAcross", ns, CStr(merge.LastColumn - merge.FirstColumn))
                                If merge.LastRow > merge.FirstRow Then w.WriteAttributeString("MergeDown", ns, CStr(merge.LastRow - merge.FirstRow))
                            End If
                            If rng.HasFormula Then w.WriteAttributeString("Formula", ns, rng.Formula)
                            Dim text As String = rng.Value
                            If text.Length > 0 Then
                                w.WriteStartElement("Data", ns)
                                w.WriteAttributeString("Type", ns, If(rng.IsAllNumber, "Number", "String"))
                                w.WriteString(text)
                                w.WriteEndElement()
                            End If
                            w.WriteEndElement()
                        Next
                        w.WriteEndElement()
                    Next
                    w.WriteEndElement()
                    w.WriteEndElement()
                Next
                w.WriteEndElement()
                w.WriteEndDocument()
            End Using
        End Sub

        ''' <summary>The sheet as one HTML table (merged cells span, numbers to the right).</summary>
        Sub WriteHtml(ByVal ws As Worksheet, ByVal fileName As String)
            Dim sb As New StringBuilder
            sb.Append("<!DOCTYPE html><html><head><meta charset=""utf-8""><title>").Append(Net.WebUtility.HtmlEncode(ws.Name))
            sb.AppendLine("</title></head><body><table border=""1"" cellspacing=""0"" style=""border-collapse:collapse"">")
            Dim lastRow As Integer = ws.LastRow, lastCol As Integer = ws.LastColumn
            For r As Integer = 1 To lastRow
                sb.Append("<tr>")
                For c As Integer = 1 To lastCol
                    Dim span As String = "", covered As Boolean = False
                    For m As Integer = 0 To ws.Sheet.NumMergedRegions - 1
                        Dim mr As CellRangeAddress = ws.Sheet.GetMergedRegion(m)
                        If Not mr.IsInRange(r - 1, c - 1) Then Continue For
                        If mr.FirstRow = r - 1 AndAlso mr.FirstColumn = c - 1 Then
                            span = " rowspan=""" & (mr.LastRow - mr.FirstRow + 1) & """ colspan=""" & (mr.LastColumn - mr.FirstColumn + 1) & """"
                        Else
                            covered = True
                        End If
                    Next
                    If covered Then Continue For
                    Dim rng As CellRange = ws(r, c)
                    Dim align As String = If(rng.IsAllNumber, " style=""text-align:right""", "")
                    Dim text As String = Net.WebUtility.HtmlEncode(rng.DisplayedText).Replace(ControlChars.Lf, "<br>")
                    sb.Append("<td").Append(span).Append(align).Append(">").Append(text).Append("</td>")
                Next
                sb.AppendLine("</tr>")
            Next
            sb.AppendLine("</table></body></html>")
            File.WriteAllText(fileName, sb.ToString(), New UTF8Encoding(False))
        End Sub
    End Module

    ''' <summary>Converts through LibreOffice (Debian's libreoffice), run headless.</summary>
    Friend Module LibreOffice
        Private Function FindProgram() As String
            For Each dir As String In If(Environment.GetEnvironmentVariable("PATH"), "").Split(Path.PathSeparator)
                For Each name As String In {"libreoffice", "soffice"}
                    If dir.Length > 0 AndAlso File.Exists(Path.Combine(dir, name)) Then Return Path.Combine(dir, name)
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>Writes the workbook to a temporary .xlsx and has LibreOffice
        ''' turn it into the target format ("pdf" or "ods").</summary>
        Sub Convert(ByVal wb As Workbook, ByVal target As String, ByVal format As String)
            ' Spire.Xls writes PDF and ODS itself, but this stub needs an external LibreOffice
            ' program and throws InvalidOperationException when none is found on PATH.
            Dim exe As String = FindProgram()
            If exe Is Nothing Then
                Throw New InvalidOperationException("Spire.Xls stand-in: writing a " & format.ToUpperInvariant() & " file (" & target &
                    ") needs LibreOffice, and no 'libreoffice' or 'soffice' program was found on PATH (Debian package libreoffice-calc).")
            End If
            Dim dir As String = Path.Combine(Path.GetTempPath(), "spirexls-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            Try
                Dim src As String = Path.Combine(dir, "book.xlsx")
                wb.WriteBook(src, False)
                Dim profile As String = "file://" & Path.Combine(Path.GetTempPath(), "spirexls-lo-profile")
                Dim psi As New Diagnostics.ProcessStartInfo(exe, "-env:UserInstallation=" & profile & " --headless --norestore --convert-to " & format &
                                                           " --outdir """ & dir & """ """ & src & """") With {
                    .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .CreateNoWindow = True}
                Dim output As String
                Using p As Diagnostics.Process = Diagnostics.Process.Start(psi)
                    Dim outTask = p.StandardOutput.ReadToEndAsync(), errTask = p.StandardError.ReadToEndAsync()
                    ' Unlike a save in Spire.Xls, this conversion can fail in two more ways. It
                    ' throws TimeoutException when LibreOffice runs longer than five minutes, and
                    ' IOException when no output file appears.
                    If Not p.WaitForExit(300000) Then
                        p.Kill()
                        Throw New TimeoutException("Spire.Xls stand-in: LibreOffice did not finish converting to " & format & ".")
                    End If
                    output = If(outTask.Wait(1000), outTask.Result, "") & If(errTask.Wait(1000), errTask.Result, "")
                End Using
                Dim result As String = Path.Combine(dir, "book." & format)
                If Not File.Exists(result) Then
                    Throw New IOException("Spire.Xls stand-in: LibreOffice wrote no " & format & " file for " & target & ": " & output)
                End If
                File.Copy(result, target, True)
            Finally
                Try
                    Directory.Delete(dir, True)
                Catch ex As Exception
                End Try
            End Try
        End Sub
    End Module

    ''' <summary>Draws a sheet's used cells as a grid of texts, with the sheet's column widths
    ''' and row heights, for printing and for pictures.</summary>
    Friend Module SheetDrawing
        ''' <summary>Draws rows from firstRow on while they fit in the area (at least one row),
        ''' at scale units per pixel; returns the first row not drawn.</summary>
        Function DrawRows(ByVal g As Graphics, ByVal ws As Worksheet, ByVal firstRow As Integer, ByVal area As RectangleF, ByVal scale As Single) As Integer
            Dim lastRow As Integer = ws.LastRow, lastCol As Integer = ws.LastColumn
            Dim y As Single = area.Top, row As Integer = firstRow
            ' Each cell is drawn only as its displayed text, in one sans-serif font inside a grey
            ' box. The sheet's own fonts, fills, borders and merges are not drawn, whereas
            ' Spire.Xls renders cell formatting in its pictures and printouts.
            Using font As New Font(FontFamily.GenericSansSerif, 9 * scale * 72 / 96, GraphicsUnit.World), pen As New Pen(Color.Gray, 0)
                While row <= lastRow
                    Dim h As Single = CSng(ws.GetRowHeight(row) * 96 / 72) * scale
                    If y + h > area.Bottom AndAlso row > firstRow Then Exit While
                    Dim x As Single = area.Left
                    For c As Integer = 1 To lastCol
                        Dim w As Single = ColumnPixels(ws, c) * scale
                        If x + w > area.Right AndAlso c > 1 Then Exit For
                        If h > 0 AndAlso w > 0 Then
                            g.DrawRectangle(pen, x, y, w, h)
                            g.DrawString(ws(row, c).DisplayedText, font, Brushes.Black, New RectangleF(x + scale, y, w - scale, h))
                        End If
                        x += w
                    Next
                    y += h
                    row += 1
                End While
            End Using
            Return row
        End Function

        Function ColumnPixels(ByVal ws As Worksheet, ByVal col As Integer) As Single
            If ws.Sheet.IsColumnHidden(col - 1) Then Return 0
            Return CSng(ws.Sheet.GetColumnWidth(col - 1) / 256.0 * 7 + 5)
        End Function

        ''' <summary>A picture of the sheet's used cells; the extension picks PNG, BMP or GIF,
        ''' and JPEG for any other.</summary>
        Sub SaveImage(ByVal ws As Worksheet, ByVal fileName As String)
            Dim w As Single = 1, h As Single = 1
            For c As Integer = 1 To ws.LastColumn
                w += ColumnPixels(ws, c)
            Next
            For r As Integer = 1 To ws.LastRow
                h += CSng(ws.GetRowHeight(r) * 96 / 72)
            Next
            Using bmp As New Bitmap(CInt(Math.Min(w, 10000)), CInt(Math.Min(h, 10000)))
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    DrawRows(g, ws, 1, New RectangleF(0, 0, bmp.Width, bmp.Height), 1)
                End Using
                Dim fmt As Imaging.ImageFormat = Imaging.ImageFormat.Jpeg
                Select Case Path.GetExtension(fileName).ToLowerInvariant()
                    Case ".png" : fmt = Imaging.ImageFormat.Png
                    Case ".bmp" : fmt = Imaging.ImageFormat.Bmp
                    Case ".gif" : fmt = Imaging.ImageFormat.Gif
                End Select
                bmp.Save(fileName, fmt)
            End Using
        End Sub
    End Module

    ''' <summary>Prints each sheet's used cells (see SheetDrawing), sheet after sheet.</summary>
    Friend Class SheetPrintDocument
        Inherits Drawing.Printing.PrintDocument

        Private ReadOnly _wb As Workbook
        Private _sheet, _row As Integer

        Friend Sub New(ByVal wb As Workbook)
            _wb = wb
        End Sub

        Protected Overrides Sub OnBeginPrint(ByVal e As Drawing.Printing.PrintEventArgs)
            _sheet = 0
            _row = 1
            MyBase.OnBeginPrint(e)
        End Sub

        Protected Overrides Sub OnPrintPage(ByVal e As Drawing.Printing.PrintPageEventArgs)
            MyBase.OnPrintPage(e)
            If _sheet < _wb.Worksheets.Count Then
                Dim ws As Worksheet = _wb.Worksheets(_sheet)
                ' The page is in 1/100 inch; a pixel is 1/96 inch.
                _row = SheetDrawing.DrawRows(e.Graphics, ws, _row, e.MarginBounds, 100.0F / 96)
                If _row > ws.LastRow Then
                    _sheet += 1
                    _row = 1
                End If
            End If
            e.HasMorePages = _sheet < _wb.Worksheets.Count
        End Sub
    End Class
End Namespace
