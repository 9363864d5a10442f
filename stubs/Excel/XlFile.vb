' Stand-in for Excel's interop written for this project, not Microsoft's assembly: file work through NPOI and LibreOffice.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports NPOI.HSSF.UserModel
Imports NPOI.XSSF.UserModel

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>Reads, writes and converts workbook files for the stand-in.</summary>
    Friend Module XlFile

        ''' <summary>True when Excel's format code writes the binary .xls (BIFF8) format.</summary>
        Friend Function IsXlsCode(code As Integer) As Boolean
            Return code = -4143 OrElse code = 56 OrElse code = 39 OrElse code = 43
        End Function

        ''' <summary>Format code a file name suggests: 51 .xlsx, 56 .xls, 6 .csv, 60 .ods, 57 .pdf.</summary>
        Friend Function CodeFromName(file As String) As Integer
            Select Case Path.GetExtension(file).ToLowerInvariant()
                Case ".xls" : Return 56
                Case ".csv", ".txt" : Return 6
                Case ".ods" : Return 60
                Case ".pdf" : Return 57
                Case Else : Return 51
            End Select
        End Function

        ''' <summary>Opens a workbook file. .ods and .xml go through LibreOffice, .csv is parsed here.</summary>
        Friend Function Load(file As String, ByRef code As Integer) As IWorkbook
            If Not System.IO.File.Exists(file) Then Throw New FileNotFoundException("Excel stand-in: file not found: " & file, file)
            Dim ext As String = Path.GetExtension(file).ToLowerInvariant()
            If ext = ".csv" OrElse ext = ".txt" Then
                code = 6
                Return LoadCsv(file)
            End If
            Try
                Using fs As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Dim wb As IWorkbook = WorkbookFactory.Create(fs)
                    code = If(TypeOf wb Is HSSFWorkbook, 56, 51)
                    Return wb
                End Using
            Catch ex As Exception When ext = ".ods" OrElse ext = ".xml" OrElse ext = ".htm" OrElse ext = ".html"
                Dim tmp As String = Convert(file, "xlsx")
                Try
                    code = If(ext = ".ods", 60, 51)
                    Using fs As New FileStream(tmp, FileMode.Open, FileAccess.Read)
                        Return New XSSFWorkbook(fs)
                    End Using
                Finally
                    TryDelete(tmp)
                End Try
            End Try
        End Function

        Private Function LoadCsv(file As String) As IWorkbook
            Dim wb As New XSSFWorkbook()
            Dim sh As ISheet = wb.CreateSheet(Left31(Path.GetFileNameWithoutExtension(file)))
            Dim text As String
            Using sr As New StreamReader(file, Encoding.Default, True)
                text = sr.ReadToEnd()
            End Using
            Dim r As Integer = 0, c As Integer = 0, i As Integer = 0
            Dim field As New StringBuilder(), quoted As Boolean = False, any As Boolean = False
            While i <= text.Length
                Dim ch As Char = If(i < text.Length, text(i), ControlChars.Lf)
                If quoted Then
                    If ch = """"c Then
                        If i + 1 < text.Length AndAlso text(i + 1) = """"c Then
                            field.Append(""""c) : i += 1
                        Else
                            quoted = False
                        End If
                    ElseIf i < text.Length Then
                        field.Append(ch)
                    End If
                ElseIf ch = """"c Then
                    quoted = True : any = True
                ElseIf ch = ","c OrElse ch = ControlChars.Lf Then
                    If field.Length > 0 Then
                        Dim cell As ICell = GetCell(sh, r, c, True)
                        SetTyped(cell, field.ToString())
                    End If
                    field.Clear()
                    If ch = ","c Then
                        c += 1 : any = True
                    Else
                        If any OrElse c > 0 Then r += 1
                        c = 0 : any = False
                    End If
                ElseIf ch <> ControlChars.Cr Then
                    field.Append(ch) : any = True
                End If
                i += 1
            End While
            Return wb
        End Function

        Friend Function Left31(name As String) As String
            If name.Length > 31 Then name = name.Substring(0, 31)
            Return name
        End Function

        ''' <summary>Writes the workbook in the given format: .xls, .xlsx, .csv (the active sheet), .ods or .pdf.</summary>
        Friend Sub Save(book As Workbook, file As String, code As Integer)
            Dim full As String = Path.GetFullPath(file)
            Dim dir As String = Path.GetDirectoryName(full)
            If Not Directory.Exists(dir) Then Throw New DirectoryNotFoundException("Excel stand-in: folder not found: " & dir)
            Select Case code
                Case 6, 62, 22, 23, 24
                    WriteCsv(book.ActiveWorksheet, full)
                Case 60, 57, 17, 18
                    Dim ext As String = If(code = 60, "ods", "pdf")
                    Dim tmpDir As String = NewTempDir()
                    Try
                        Dim tmp As String = Path.Combine(tmpDir, Path.GetFileNameWithoutExtension(full) & If(TypeOf book.Book Is HSSFWorkbook, ".xls", ".xlsx"))
                        WriteNative(book.Book, tmp)
                        Dim res As String = Convert(tmp, ext)
                        If System.IO.File.Exists(full) Then System.IO.File.Delete(full)
                        System.IO.File.Move(res, full)
                    Finally
                        TryDeleteDir(tmpDir)
                    End Try
                Case Else
                    WriteNative(book.Book, full)
            End Select
        End Sub

        ' NPOI 2.4.1 tracks formula dependencies in a hash set that indexes by GetHashCode() Mod length;
        ' under Mono hash codes can be negative and evaluation then fails at random. An evaluator that
        ' treats every cell as final records no dependencies; a new one is made for each use.
        Friend Function NewEvaluator(wb As IWorkbook) As IFormulaEvaluator
            If TypeOf wb Is HSSFWorkbook Then Return New HSSFFormulaEvaluator(wb, AllFinal.Instance)
            Return XSSFFormulaEvaluator.Create(CType(wb, XSSFWorkbook), AllFinal.Instance, Nothing)
        End Function

        Private Sub WriteNative(wb As IWorkbook, file As String)
            Try
                NewEvaluator(wb).EvaluateAll()
            Catch
            End Try
            For i As Integer = 0 To wb.NumberOfSheets - 1
                wb.GetSheetAt(i).ForceFormulaRecalculation = True
            Next
            Using ms As New MemoryStream()
                wb.Write(ms)
                System.IO.File.WriteAllBytes(file, ms.ToArray())
            End Using
        End Sub

        Private Sub WriteCsv(ws As Worksheet, file As String)
            Dim sb As New StringBuilder()
            Dim sh As ISheet = ws.Sheet
            Dim used As Range = ws.UsedRange
            For r As Integer = used.R1 To used.R2
                For c As Integer = used.C1 To used.C2
                    If c > used.C1 Then sb.Append(","c)
                    Dim t As String = CellText(ws, GetCell(sh, r - 1, c - 1, False))
                    If t.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then t = """" & t.Replace("""", """""") & """"
                    sb.Append(t)
                Next
                sb.Append(ControlChars.CrLf)
            Next
            System.IO.File.WriteAllText(file, sb.ToString(), Encoding.Default)
        End Sub

        ''' <summary>Converts a file with LibreOffice headless; returns the new file in a temporary folder.</summary>
        Friend Function Convert(src As String, ext As String) As String
            Dim exe As String = FindOffice()
            If exe Is Nothing Then
                Throw New InvalidOperationException("Excel stand-in: LibreOffice is not installed (Debian package libreoffice-calc); it is needed to write or read ." & ext & " files (" & src & ").")
            End If
            Dim outDir As String = NewTempDir()
            Dim profile As String = NewTempDir()
            Dim psi As New ProcessStartInfo(exe, "-env:UserInstallation=file://" & profile & " --headless --norestore --convert-to " & ext & " --outdir """ & outDir & """ """ & Path.GetFullPath(src) & """")
            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            psi.RedirectStandardError = True
            Dim errText As String
            Using p As Process = Process.Start(psi)
                Dim outTask = p.StandardOutput.ReadToEndAsync(), errTask = p.StandardError.ReadToEndAsync()
                If Not p.WaitForExit(180000) Then
                    Try : p.Kill() : Catch : End Try
                End If
                outTask.Wait(1000)
                errText = If(errTask.Wait(1000), errTask.Result, "")
            End Using
            TryDeleteDir(profile)
            Dim res As String = Path.Combine(outDir, Path.GetFileNameWithoutExtension(src) & "." & ext)
            If Not System.IO.File.Exists(res) Then
                Throw New IOException("Excel stand-in: LibreOffice did not convert " & src & " to ." & ext & ": " & errText)
            End If
            Return res
        End Function

        Private Function FindOffice() As String
            Dim paths As New List(Of String)(If(Environment.GetEnvironmentVariable("PATH"), "").Split(Path.PathSeparator))
            paths.Add("/usr/bin") : paths.Add("/usr/lib/libreoffice/program")
            For Each d As String In paths
                For Each n As String In {"libreoffice", "soffice"}
                    If d.Length > 0 AndAlso System.IO.File.Exists(Path.Combine(d, n)) Then Return Path.Combine(d, n)
                Next
            Next
            Return Nothing
        End Function

        Friend Function NewTempDir() As String
            Dim d As String = Path.Combine(Path.GetTempPath(), "xlstub" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(d)
            Return d
        End Function

        Friend Sub TryDelete(file As String)
            Try
                System.IO.File.Delete(file)
            Catch
            End Try
        End Sub

        Private Sub TryDeleteDir(d As String)
            Try
                Directory.Delete(d, True)
            Catch
            End Try
        End Sub

        '---------------------------------------------------------------- cells

        ''' <summary>Cell at 0-based row and column; Nothing when absent and create is False.</summary>
        Friend Function GetCell(sh As ISheet, r As Integer, c As Integer, create As Boolean) As ICell
            Dim row As IRow = sh.GetRow(r)
            If row Is Nothing Then
                If Not create Then Return Nothing
                row = sh.CreateRow(r)
            End If
            Dim cell As ICell = row.GetCell(c)
            If cell Is Nothing AndAlso create Then cell = row.CreateCell(c)
            Return cell
        End Function

        Private ReadOnly NumPattern As New Regex("^\s*[+-]?(\d{1,3}(,\d{3})+|\d+|\d*\.\d+|(\d{1,3}(,\d{3})+|\d+)\.\d*)([eE][+-]?\d+)?\s*%?\s*$")

        ''' <summary>Stores text as Excel does when it is typed: numbers become numbers, "=" starts a
        ''' formula, a leading apostrophe keeps text. Cells formatted as text ("@") keep the text.</summary>
        Friend Sub SetTyped(cell As ICell, s As String)
            ' Only numbers, formulas and apostrophe text are recognised. Excel also turns typed
            ' dates, times and currency amounts into numbers, which here stay text.
            If s Is Nothing OrElse s.Length = 0 Then
                cell.SetCellType(CellType.Blank)
                Return
            End If
            If cell.CellStyle IsNot Nothing AndAlso cell.CellStyle.GetDataFormatString() = "@" Then
                cell.SetCellValue(s)
            ElseIf s.StartsWith("'") Then
                cell.SetCellValue(s.Substring(1))
            ElseIf s.StartsWith("=") AndAlso s.Length > 1 Then
                Try
                    cell.SetCellFormula(s.Substring(1))
                Catch
                    cell.SetCellValue(s)
                End Try
            ElseIf NumPattern.IsMatch(s) Then
                Dim t As String = s.Trim()
                Dim pct As Boolean = t.EndsWith("%")
                If pct Then t = t.TrimEnd("%"c).Trim()
                Dim d As Double
                If Double.TryParse(t.Replace(",", ""), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then
                    ' The value is divided by 100, but no percent format is applied, unlike Excel
                    ' typing. For example, "50%" is stored as 0.5 and shows as 0.5 rather than
                    ' 50%.
                    cell.SetCellValue(If(pct, d / 100, d))
                Else
                    cell.SetCellValue(s)
                End If
            Else
                cell.SetCellValue(s)
            End If
        End Sub

        ''' <summary>Value as Excel's Value gives it: Double, String, Boolean, Date or Nothing.</summary>
        Friend Function CellValue(ws As Worksheet, cell As ICell) As Object
            If cell Is Nothing Then Return Nothing
            Dim t As CellType = cell.CellType
            If t = CellType.Formula Then
                Try
                    Dim cv As CellValue = ws.WB.Evaluator.Evaluate(cell)
                    Select Case cv.CellType
                        Case CellType.Numeric
                            If DateUtil.IsCellDateFormatted(cell) Then Return DateUtil.GetJavaDate(cv.NumberValue)
                            Return cv.NumberValue
                        Case CellType.String : Return cv.StringValue
                        Case CellType.Boolean : Return cv.BooleanValue
                        ' Excel's Value gives an error cell as an Integer error code. Here the
                        ' error text is returned as a String.
                        Case CellType.Error : Return NPOI.SS.Formula.Eval.ErrorEval.GetText(cv.ErrorValue)
                        Case Else : Return Nothing
                    End Select
                Catch
                    t = cell.CachedFormulaResultType
                End Try
            End If
            Select Case t
                Case CellType.Numeric
                    If DateUtil.IsCellDateFormatted(cell) Then Return cell.DateCellValue
                    Return cell.NumericCellValue
                Case CellType.String
                    Dim s As String = cell.StringCellValue
                    If s.Length = 0 Then Return Nothing
                    Return s
                Case CellType.Boolean : Return cell.BooleanCellValue
                ' The error text is returned as a String here too, where Excel's Value gives an
                ' Integer error code.
                Case CellType.Error : Return NPOI.SS.Formula.Eval.ErrorEval.GetText(cell.ErrorCellValue)
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>Sets a cell from a .NET value as Excel's Value setter does.</summary>
        Friend Sub SetValue(cell As ICell, v As Object)
            If v Is Nothing OrElse TypeOf v Is DBNull OrElse TypeOf v Is System.Reflection.Missing Then
                cell.SetCellType(CellType.Blank)
            ElseIf TypeOf v Is String OrElse TypeOf v Is Char Then
                SetTyped(cell, v.ToString())
            ElseIf TypeOf v Is Boolean Then
                cell.SetCellValue(CBool(v))
            ElseIf TypeOf v Is Date Then
                cell.SetCellValue(CDate(v))
                If Not DateUtil.IsCellDateFormatted(cell) Then
                    Dim ws As ISheet = cell.Sheet
                    ' A fixed year/month/day format is used. Excel applies the short date format
                    ' of the current locale.
                    XlStyle.Modify(ws.Workbook, cell, "fmt=yyyy/m/d", Sub(st) st.DataFormat = ws.Workbook.CreateDataFormat().GetFormat("yyyy/m/d"))
                End If
            ElseIf TypeOf v Is IConvertible Then
                cell.SetCellValue(System.Convert.ToDouble(v, Globalization.CultureInfo.InvariantCulture))
            Else
                SetTyped(cell, v.ToString())
            End If
        End Sub

        ''' <summary>The text Excel shows for a cell.</summary>
        Friend Function CellText(ws As Worksheet, cell As ICell) As String
            If cell Is Nothing Then Return ""
            Try
                ' Excel's Text gives "#" signs when a number does not fit the column width. This
                ' formatter ignores column width.
                Return New DataFormatter().FormatCellValue(cell, ws.WB.Evaluator)
            Catch
                Dim v As Object = CellValue(ws, cell)
                Return If(v Is Nothing, "", v.ToString())
            End Try
        End Function

        '---------------------------------------------------------------- copying

        ''' <summary>Copies a row's cells, height and merged areas onto another row (any sheet or workbook).</summary>
        Friend Sub CopyRow(src As ISheet, sr As Integer, dst As ISheet, dr As Integer, map As Dictionary(Of Short, ICellStyle))
            Dim srow As IRow = src.GetRow(sr)
            Dim drow As IRow = dst.GetRow(dr)
            If drow IsNot Nothing Then dst.RemoveRow(drow)
            If srow Is Nothing Then Return
            drow = dst.CreateRow(dr)
            If srow.IsFormatted OrElse srow.Height <> src.DefaultRowHeight Then drow.Height = srow.Height
            drow.ZeroHeight = srow.ZeroHeight
            For Each sc As ICell In srow.Cells
                CopyCell(sc, drow.CreateCell(sc.ColumnIndex), src.Workbook, dst.Workbook, map, dr - sr)
            Next
            For i As Integer = 0 To src.NumMergedRegions - 1
                Dim m As CellRangeAddress = src.GetMergedRegion(i)
                If m.FirstRow = sr AndAlso m.LastRow = sr AndAlso m.LastColumn > m.FirstColumn Then
                    Try
                        dst.AddMergedRegion(New CellRangeAddress(dr, dr, m.FirstColumn, m.LastColumn))
                    Catch
                    End Try
                End If
            Next
        End Sub

        ''' <summary>Copies value, formula (rows moved by dRow) and style of one cell; sc may be Nothing.</summary>
        Friend Sub CopyCell(sc As ICell, dc As ICell, srcWb As IWorkbook, dstWb As IWorkbook, map As Dictionary(Of Short, ICellStyle), dRow As Integer)
            If sc Is Nothing Then
                dc.SetCellType(CellType.Blank)
                Return
            End If
            dc.CellStyle = MapStyle(sc.CellStyle, srcWb, dstWb, map)
            Select Case sc.CellType
                Case CellType.Numeric : dc.SetCellValue(sc.NumericCellValue)
                Case CellType.String : dc.SetCellValue(sc.StringCellValue)
                Case CellType.Boolean : dc.SetCellValue(sc.BooleanCellValue)
                Case CellType.Error : dc.SetCellErrorValue(sc.ErrorCellValue)
                Case CellType.Formula
                    Try
                        dc.SetCellFormula(ShiftFormula(sc.CellFormula, dRow))
                    Catch
                        dc.SetCellValue(sc.ToString())
                    End Try
                Case Else : dc.SetCellType(CellType.Blank)
            End Select
        End Sub

        ''' <summary>Copies a whole sheet into another (possibly new, possibly other-format) sheet.</summary>
        Friend Sub CopySheet(src As ISheet, dst As ISheet, map As Dictionary(Of Short, ICellStyle))
            Dim maxCol As Integer = 0
            For r As Integer = src.FirstRowNum To src.LastRowNum
                Dim row As IRow = src.GetRow(r)
                If row Is Nothing Then Continue For
                CopyRow(src, r, dst, r, map)
                If row.LastCellNum > maxCol Then maxCol = row.LastCellNum
            Next
            For c As Integer = 0 To Math.Max(maxCol, 30)
                dst.SetColumnWidth(c, src.GetColumnWidth(c))
                If src.IsColumnHidden(c) Then dst.SetColumnHidden(c, True)
            Next
            For i As Integer = 0 To src.NumMergedRegions - 1
                Dim m As CellRangeAddress = src.GetMergedRegion(i)
                If m.FirstRow <> m.LastRow Then
                    Try
                        dst.AddMergedRegion(m.Copy())
                    Catch
                    End Try
                End If
            Next
            Try
                dst.PrintSetup.Landscape = src.PrintSetup.Landscape
                dst.PrintSetup.Scale = src.PrintSetup.Scale
                dst.PrintSetup.PaperSize = src.PrintSetup.PaperSize
                dst.HorizontallyCenter = src.HorizontallyCenter
                dst.Header.Left = src.Header.Left : dst.Header.Center = src.Header.Center : dst.Header.Right = src.Header.Right
                dst.Footer.Left = src.Footer.Left : dst.Footer.Center = src.Footer.Center : dst.Footer.Right = src.Footer.Right
            Catch
            End Try
        End Sub

        ''' <summary>Style in the target workbook that looks like the source style.</summary>
        Private Function MapStyle(s As ICellStyle, srcWb As IWorkbook, wb As IWorkbook, map As Dictionary(Of Short, ICellStyle)) As ICellStyle
            If map Is Nothing Then Return s
            Dim d As ICellStyle = Nothing
            If map.TryGetValue(s.Index, d) Then Return d
            d = wb.CreateCellStyle()
            Dim sameKind As Boolean = (TypeOf s Is HSSFCellStyle) = (TypeOf d Is HSSFCellStyle)
            Dim cloned As Boolean = False
            If sameKind Then
                Try
                    d.CloneStyleFrom(s)
                    cloned = True
                Catch
                End Try
            End If
            If Not cloned Then
                d.Alignment = s.Alignment : d.VerticalAlignment = s.VerticalAlignment
                d.WrapText = s.WrapText : d.ShrinkToFit = s.ShrinkToFit
                d.BorderTop = s.BorderTop : d.BorderBottom = s.BorderBottom
                d.BorderLeft = s.BorderLeft : d.BorderRight = s.BorderRight
                d.DataFormat = wb.CreateDataFormat().GetFormat(s.GetDataFormatString())
                If s.FillPattern <> FillPattern.NoFill AndAlso s.FillForegroundColor < 64 Then
                    d.FillPattern = s.FillPattern : d.FillForegroundColor = s.FillForegroundColor
                End If
                Dim sf As IFont = s.GetFont(srcWb)
                If sf IsNot Nothing Then
                    Dim f As IFont = wb.CreateFont()
                    f.FontName = sf.FontName : f.FontHeight = sf.FontHeight
                    f.IsBold = sf.IsBold : f.IsItalic = sf.IsItalic : f.Underline = sf.Underline
                    If sf.Color < 64 Then f.Color = sf.Color
                    d.SetFont(f)
                End If
            End If
            map(s.Index) = d
            Return d
        End Function

        ''' <summary>
        ''' The look-behind skips references written after "!", so references to other sheets keep
        ''' their row numbers. Excel moves relative rows in those references too.
        ''' </summary>
        Private ReadOnly A1Ref As New Regex("(?<![A-Za-z0-9_!.""'])(\$?)([A-Z]{1,3})(\$?)(\d+)(?![A-Za-z0-9_(])")

        ''' <summary>Moves the relative row numbers of A1 references by d rows (as a paste does).</summary>
        Friend Function ShiftFormula(f As String, d As Integer) As String
            If d = 0 Then Return f
            Return A1Ref.Replace(f, Function(m)
                                        If m.Groups(3).Value = "$" Then Return m.Value
                                        Dim r As Integer = Integer.Parse(m.Groups(4).Value) + d
                                        ' A relative row that would fall above row 1 keeps its old
                                        ' number. For example, A1 moved by -1 stays A1, where
                                        ' Excel would give #REF!.
                                        If r < 1 Then Return m.Value
                                        Return m.Groups(1).Value & m.Groups(2).Value & r.ToString()
                                    End Function)
        End Function

        Private ReadOnly R1C1Ref As New Regex("(?<![A-Za-z0-9_])R(\[-?\d+\]|\d+)?C(\[-?\d+\]|\d+)?(?![A-Za-z0-9_(])", RegexOptions.IgnoreCase)

        ''' <summary>Turns an R1C1 formula into A1 form for the cell at 1-based row and column.</summary>
        Friend Function R1C1ToA1(f As String, row As Integer, col As Integer) As String
            Return R1C1Ref.Replace(f, Function(m)
                                          Dim r As String = Part(m.Groups(1).Value, row)
                                          Dim c As String = Part(m.Groups(2).Value, col)
                                          Return If(c.StartsWith("$"), "$" & ColName(Integer.Parse(c.Substring(1))), ColName(Integer.Parse(c))) & r
                                      End Function)
        End Function

        Private Function Part(g As String, cur As Integer) As String
            If g.Length = 0 Then Return cur.ToString()
            If g.StartsWith("[") Then Return (cur + Integer.Parse(g.Trim("["c, "]"c))).ToString()
            Return "$" & g
        End Function

        Friend Function ColName(c As Integer) As String
            Dim s As String = ""
            While c > 0
                Dim m As Integer = (c - 1) Mod 26
                s = ChrW(65 + m) & s
                c = (c - 1) \ 26
            End While
            Return s
        End Function
    End Module

    Friend Class AllFinal
        Inherits NPOI.SS.Formula.IStabilityClassifier
        Friend Shared ReadOnly Instance As New AllFinal()
        Public Overrides Function IsCellFinal(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer) As Boolean
            Return True
        End Function
    End Class

    ''' <summary>Changes cell styles, sharing one new style per (old style, change).</summary>
    Friend Class XlStyle
        Private Shared ReadOnly Cache As New System.Runtime.CompilerServices.ConditionalWeakTable(Of IWorkbook, Dictionary(Of String, Short))

        Friend Shared Sub Modify(wb As IWorkbook, cell As ICell, key As String, change As Action(Of ICellStyle))
            Dim map As Dictionary(Of String, Short) = Cache.GetValue(wb, Function(k) New Dictionary(Of String, Short))
            Dim baseStyle As ICellStyle = cell.CellStyle
            Dim k2 As String = baseStyle.Index.ToString() & "|" & key
            Dim idx As Short
            If map.TryGetValue(k2, idx) Then
                cell.CellStyle = wb.GetCellStyleAt(idx)
                Return
            End If
            Dim ns As ICellStyle = wb.CreateCellStyle()
            ns.CloneStyleFrom(baseStyle)
            change(ns)
            map(k2) = ns.Index
            cell.CellStyle = ns
        End Sub

        ''' <summary>Same as Modify, for a change of font: the font is copied, changed and set.</summary>
        Friend Shared Sub ModifyFont(wb As IWorkbook, cell As ICell, key As String, change As Action(Of IFont))
            Modify(wb, cell, "font:" & key, Sub(st)
                                                  Dim old As IFont = st.GetFont(wb)
                                                  Dim f As IFont = wb.CreateFont()
                                                  f.CloneStyleFrom(old)
                                                  change(f)
                                                  st.SetFont(f)
                                              End Sub)
        End Sub

        ''' <summary>Applies an Excel colour (&amp;HBBGGRR) to a font.</summary>
        Friend Shared Sub FontColor(wb As IWorkbook, f As IFont, bgr As Integer)
            Dim rgb As Byte() = {CByte(bgr And &HFF), CByte((bgr >> 8) And &HFF), CByte((bgr >> 16) And &HFF)}
            If TypeOf f Is XSSFFont Then
                CType(f, XSSFFont).SetColor(New XSSFColor(rgb))
            Else
                f.Color = CType(wb, HSSFWorkbook).GetCustomPalette().FindSimilarColor(rgb(0), rgb(1), rgb(2)).Indexed
            End If
        End Sub

        ''' <summary>Applies an Excel colour (&amp;HBBGGRR) as a solid cell fill.</summary>
        Friend Shared Sub FillColor(wb As IWorkbook, st As ICellStyle, bgr As Integer)
            Dim rgb As Byte() = {CByte(bgr And &HFF), CByte((bgr >> 8) And &HFF), CByte((bgr >> 16) And &HFF)}
            st.FillPattern = FillPattern.SolidForeground
            If TypeOf st Is XSSFCellStyle Then
                CType(st, XSSFCellStyle).SetFillForegroundColor(New XSSFColor(rgb))
            Else
                st.FillForegroundColor = CType(wb, HSSFWorkbook).GetCustomPalette().FindSimilarColor(rgb(0), rgb(1), rgb(2)).Indexed
            End If
        End Sub
    End Class

End Namespace
