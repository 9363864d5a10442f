' Stand-in for Excel's interop written for this project, not Microsoft's assembly: workbooks and sheets over NPOI.
Imports System.Runtime.InteropServices
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports NPOI.HSSF.UserModel
Imports NPOI.XSSF.UserModel

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>A workbook held in memory as an NPOI workbook; Save and SaveAs write the file.</summary>
    Public Class _Workbook
        Friend ReadOnly App As Application
        Friend Book As IWorkbook
        Friend FullPath As String
        Friend NewName As String
        Friend FormatCode As Integer
        Friend IsReadOnly As Boolean
        Friend ReadOnly List As New List(Of Worksheet)
        Friend ActiveWs As Worksheet
        Private ReadOnly _sheets As Sheets

        Friend Sub New(app As Application, book As IWorkbook, code As Integer)
            Me.App = app
            Me.Book = book
            FormatCode = code
            _sheets = New Sheets(Me)
        End Sub

        ''' <summary>Kept only: NPOI cannot write password-protected workbook files.</summary>
        Public Property Password As Object
        ''' <summary>
        ''' Only stored: nothing here reads it. In Excel it decides whether the compatibility
        ''' checker runs when saving to an older format.
        ''' </summary>
        Public Property CheckCompatibility As Boolean

        Public ReadOnly Property Application As Application
            Get
                Return App
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return If(FullPath Is Nothing, NewName, IO.Path.GetFileName(FullPath))
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return If(FullPath, NewName)
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return _sheets
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return _sheets
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return ActiveWorksheet
            End Get
        End Property

        Friend ReadOnly Property ActiveWorksheet As Worksheet
            Get
                If ActiveWs Is Nothing OrElse Not List.Contains(ActiveWs) Then ActiveWs = List(0)
                Return ActiveWs
            End Get
        End Property

        Friend ReadOnly Property Evaluator As IFormulaEvaluator
            Get
                Return XlFile.NewEvaluator(Book)
            End Get
        End Property

        Public Sub Save()
            ' A workbook that has never been saved throws here, whereas Excel's Save writes such a
            ' workbook under its default name in the default folder.
            If FullPath Is Nothing Then Throw New COMException("Excel stand-in: " & NewName & " has never been saved; use SaveAs.")
            If IsReadOnly Then Throw New COMException("Excel stand-in: " & Name & " was opened read-only.")
            Write(FullPath, FormatCode)
        End Sub

        ''' <summary>FileFormat: 51 .xlsx, 56 or -4143 .xls, 6 .csv (active sheet), 60 .ods (LibreOffice).
        ''' Without it, a saved workbook keeps its format and a new one takes the file name's.</summary>
        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing,
                          Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing,
                          Optional AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange, Optional ConflictResolution As Object = Nothing,
                          Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing,
                          Optional Local As Object = Nothing)
            ' Only Filename, FileFormat and Password are read; the other arguments are ignored,
            ' unlike Excel. An existing file is overwritten without the replace prompt Excel shows
            ' when alerts are on.
            Dim file As String = If(Workbooks.Given(Filename), CStr(Filename), If(FullPath, NewName & ".xlsx"))
            Dim code As Integer
            If Workbooks.Given(FileFormat) Then
                code = CInt(FileFormat)
            ElseIf FullPath Is Nothing Then
                ' Excel does not look at the extension here: a new workbook gets its default
                ' format, whatever the file name says.
                code = XlFile.CodeFromName(file)
            Else
                code = FormatCode
            End If
            If Workbooks.Given(Password) Then Me.Password = Password
            Dim full As String = IO.Path.GetFullPath(file)
            Write(full, code)
            FullPath = full
            FormatCode = code
            IsReadOnly = False
        End Sub

        Private Sub Write(file As String, code As Integer)
            If XlFile.IsXlsCode(code) AndAlso TypeOf Book Is XSSFWorkbook Then ConvertTo(New HSSFWorkbook())
            If (code = 51 OrElse code = 52) AndAlso TypeOf Book Is HSSFWorkbook Then ConvertTo(New XSSFWorkbook())
            Dim idx As Integer = List.IndexOf(ActiveWorksheet)
            For i As Integer = 0 To List.Count - 1
                List(i).Sheet.IsSelected = (i = idx)
            Next
            Book.SetActiveSheet(idx)
            XlFile.Save(CType(Me, Workbook), file, code)
        End Sub

        Private Sub ConvertTo(nb As IWorkbook)
            Dim map As New Dictionary(Of Short, ICellStyle)
            For Each ws As Worksheet In List
                Dim dst As ISheet = nb.CreateSheet(ws.Name)
                XlFile.CopySheet(ws.Sheet, dst, map)
                Try
                    If ws.Sheet.RepeatingRows IsNot Nothing Then dst.RepeatingRows = ws.Sheet.RepeatingRows
                Catch
                End Try
                ws.Sheet = dst
            Next
            Book = nb
        End Sub

        ''' <summary>SaveChanges True saves first (to Filename when given); the workbook then leaves Workbooks.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
            ' With SaveChanges omitted, Excel asks the user whether to save a changed workbook.
            ' This stub closes without saving, just as with False.
            If Workbooks.Given(SaveChanges) AndAlso CBool(SaveChanges) Then
                If Workbooks.Given(Filename) Then SaveAs(Filename) Else Save()
            End If
            App.Workbooks.Remove(CType(Me, Workbook))
            If App.Clip IsNot Nothing AndAlso App.Clip.Ws.WB Is Me Then App.Clip = Nothing
        End Sub

        ''' <summary>No printer: with PrToFileName the workbook is written there as PDF (LibreOffice);
        ''' otherwise nothing happens.</summary>
        Public Function PrintOutEx(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing,
                                   Optional Preview As Object = Nothing, Optional ActivePrinter As Object = Nothing, Optional PrintToFile As Object = Nothing,
                                   Optional Collate As Object = Nothing, Optional PrToFileName As Object = Nothing, Optional IgnorePrintAreas As Object = Nothing) As Object
            If Workbooks.Given(PrToFileName) AndAlso CStr(PrToFileName).Length > 0 Then
                ' Excel uses PrToFileName only when PrintToFile is True, and writes the printer's
                ' own output there. Here PrintToFile, From, To and Copies are ignored, and the
                ' whole workbook is written as PDF.
                XlFile.Save(CType(Me, Workbook), IO.Path.GetFullPath(CStr(PrToFileName)), 57)
            End If
            Return Nothing
        End Function

        ''' <summary>Matches the sheet wrappers to the NPOI sheets, in order.</summary>
        Friend Sub Refresh()
            Dim old As New List(Of Worksheet)(List)
            List.Clear()
            For i As Integer = 0 To Book.NumberOfSheets - 1
                Dim sh As ISheet = Book.GetSheetAt(i)
                Dim ws As Worksheet = old.Find(Function(w) w.Sheet Is sh)
                If ws Is Nothing Then ws = New Worksheet(CType(Me, Workbook), sh)
                List.Add(ws)
            Next
        End Sub

        Friend Function UniqueName(n As String) As String
            Dim nm As String = n, k As Integer = 1
            While Book.GetSheetIndex(nm) >= 0
                k += 1
                nm = XlFile.Left31(n & " (" & k & ")")
            End While
            Return nm
        End Function

        Friend Shared Function FromFile(app As Application, file As String) As Workbook
            Dim code As Integer
            Dim wb As IWorkbook = XlFile.Load(file, code)
            If wb.NumberOfSheets = 0 Then wb.CreateSheet("Sheet1")
            Dim b As New Workbook(app, wb, code)
            b.FullPath = file
            b.Refresh()
            Dim a As Integer = wb.ActiveSheetIndex
            If a >= 0 AndAlso a < b.List.Count Then b.ActiveWs = b.List(a)
            Return b
        End Function
    End Class

    Public Class Workbook
        Inherits _Workbook
        Friend Sub New(app As Application, book As IWorkbook, code As Integer)
            MyBase.New(app, book, code)
        End Sub
    End Class

    ''' <summary>The sheets of a workbook, by 1-based position or by name.</summary>
    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly _wb As _Workbook

        Friend Sub New(wb As _Workbook)
            _wb = wb
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return _wb.App
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _wb.List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Return Find(Index)
            End Get
        End Property

        Friend Function Find(Index As Object) As Worksheet
            If TypeOf Index Is String Then
                Dim n As String = CStr(Index)
                For Each ws As Worksheet In _wb.List
                    If String.Equals(ws.Name, n, StringComparison.OrdinalIgnoreCase) Then Return ws
                Next
                Throw New COMException("Excel stand-in: no sheet named """ & n & """ in " & _wb.Name)
            End If
            Dim i As Integer = CInt(Index)
            If i < 1 OrElse i > _wb.List.Count Then Throw New COMException("Excel stand-in: sheet index out of range: " & i)
            Return _wb.List(i - 1)
        End Function

        ''' <summary>A new empty sheet, before the active sheet unless Before or After says where; it becomes active.</summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing, Optional Type As Object = Nothing) As Object
            ' Count and Type are ignored, so exactly one worksheet is added. Excel adds Count
            ' sheets of the given Type.
            Dim k As Integer = _wb.List.Count + 1
            While _wb.Book.GetSheetIndex("Sheet" & k) >= 0
                k += 1
            End While
            Dim nm As String = "Sheet" & k
            Dim pos As Integer
            If TypeOf Before Is Worksheet Then
                pos = _wb.List.IndexOf(CType(Before, Worksheet))
            ElseIf TypeOf After Is Worksheet Then
                pos = _wb.List.IndexOf(CType(After, Worksheet)) + 1
            Else
                pos = _wb.List.IndexOf(_wb.ActiveWorksheet)
            End If
            _wb.Book.CreateSheet(nm)
            _wb.Book.SetSheetOrder(nm, pos)
            _wb.Refresh()
            Dim ws As Worksheet = Find(nm)
            ws.Activate()
            Return ws
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _wb.List.ToArray().GetEnumerator()
        End Function
    End Class

    ''' <summary>One sheet. Cells, Range, Rows and Columns give Range objects over its NPOI sheet.</summary>
    Public Class Worksheet
        Friend ReadOnly WB As Workbook
        Friend Sheet As ISheet
        Friend Sel As Range
        Friend Cur As Range

        Friend Sub New(wb As Workbook, sh As ISheet)
            Me.WB = wb
            Sheet = sh
        End Sub

        Friend ReadOnly Property MaxRow As Integer
            Get
                Return If(TypeOf WB.Book Is HSSFWorkbook, 65536, 1048576)
            End Get
        End Property

        Friend ReadOnly Property MaxCol As Integer
            Get
                Return If(TypeOf WB.Book Is HSSFWorkbook, 256, 16384)
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return WB.App
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return WB
            End Get
        End Property

        Public Property Name As String
            Get
                Return Sheet.SheetName
            End Get
            Set(value As String)
                If value = Sheet.SheetName Then Return
                WB.Book.SetSheetName(WB.Book.GetSheetIndex(Sheet), value)
            End Set
        End Property

        Friend ReadOnly Property All As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxCol)
            End Get
        End Property

        Public ReadOnly Property Cells(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Range
            Get
                Return All.Cells(RowIndex, ColumnIndex)
            End Get
        End Property

        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Return All.Range(Cell1, Cell2)
            End Get
        End Property

        Public ReadOnly Property Rows(Optional RowIndex As Object = Nothing) As Range
            Get
                Return All.Rows(RowIndex)
            End Get
        End Property

        Public ReadOnly Property Columns(Optional ColumnIndex As Object = Nothing) As Range
            Get
                Return All.Columns(ColumnIndex)
            End Get
        End Property

        ''' <summary>From the first to the last cell that exists in the file; A1 on an empty sheet.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim r1 As Integer = -1, r2 As Integer = -1, c1 As Integer = Integer.MaxValue, c2 As Integer = -1
                For r As Integer = Math.Max(0, Sheet.FirstRowNum) To Sheet.LastRowNum
                    Dim row As IRow = Sheet.GetRow(r)
                    If row Is Nothing OrElse row.LastCellNum <= 0 Then Continue For
                    If r1 < 0 Then r1 = r
                    r2 = r
                    c1 = Math.Min(c1, row.FirstCellNum)
                    c2 = Math.Max(c2, row.LastCellNum - 1)
                Next
                If r1 < 0 Then Return New Range(Me, 1, 1, 1, 1)
                Return New Range(Me, r1 + 1, c1 + 1, r2 + 1, c2 + 1)
            End Get
        End Property

        Public ReadOnly Property PageSetup As PageSetup
            Get
                Return New PageSetup(Me)
            End Get
        End Property

        Public ReadOnly Property Hyperlinks As Hyperlinks
            Get
                Return New Hyperlinks(Me)
            End Get
        End Property

        Public ReadOnly Property HPageBreaks As HPageBreaks
            Get
                Return New HPageBreaks(Me)
            End Get
        End Property

        Public ReadOnly Property ProtectContents As Boolean
            Get
                Return Sheet.Protect
            End Get
        End Property

        Public Sub Protect(Optional Password As Object = Nothing)
            Sheet.ProtectSheet(If(Workbooks.Given(Password), CStr(Password), ""))
        End Sub

        Public Sub Unprotect(Optional Password As Object = Nothing)
            ' The password is ignored, so protection is removed with any password or none. Excel
            ' fails on a wrong password.
            Sheet.ProtectSheet(Nothing)
        End Sub

        Friend ReadOnly Property Selection As Range
            Get
                If Sel Is Nothing Then Sel = New Range(Me, 1, 1, 1, 1)
                Return Sel
            End Get
        End Property

        Friend ReadOnly Property ActiveCell As Range
            Get
                If Cur Is Nothing Then Cur = New Range(Me, Selection.R1, Selection.C1, Selection.R1, Selection.C1)
                Return Cur
            End Get
        End Property

        Public Sub [Select](Optional Replace As Object = Nothing)
            ' Replace is ignored, and only this sheet becomes active. In Excel, Replace False adds
            ' the sheet to the current group of selected sheets.
            Activate()
        End Sub

        Public Sub Activate()
            WB.ActiveWs = Me
        End Sub

        ''' <summary>Removes the sheet; the last sheet of a workbook cannot go.</summary>
        Public Sub Delete()
            If WB.List.Count <= 1 Then Throw New COMException("Excel stand-in: a workbook must keep at least one sheet.")
            Dim i As Integer = WB.List.IndexOf(Me)
            ' The sheet goes at once. Excel asks for confirmation first when alerts are on.
            WB.Book.RemoveSheetAt(i)
            WB.Refresh()
            If WB.ActiveWs Is Me Then WB.ActiveWs = WB.List(Math.Min(i, WB.List.Count - 1))
        End Sub

        ''' <summary>Copies the sheet before or after a sheet of this or another open workbook
        ''' (named "Name (2)" when taken); without either, into a new workbook.</summary>
        Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Dim target As Worksheet = If(TryCast(Before, Worksheet), TryCast(After, Worksheet))
            Dim dstWb As Workbook
            If target Is Nothing Then
                dstWb = WB.App.Workbooks.Add()
            Else
                dstWb = target.WB
            End If
            Dim nm As String = dstWb.UniqueName(Me.Name)
            Dim dst As ISheet = dstWb.Book.CreateSheet(nm)
            XlFile.CopySheet(Sheet, dst, If(dstWb Is WB, Nothing, New Dictionary(Of Short, ICellStyle)))
            Dim pos As Integer
            If target Is Nothing Then
                pos = 0
            ElseIf TypeOf Before Is Worksheet Then
                pos = dstWb.List.IndexOf(target)
            Else
                pos = dstWb.List.IndexOf(target) + 1
            End If
            dstWb.Book.SetSheetOrder(nm, pos)
            dstWb.Refresh()
            If target Is Nothing Then dstWb.List(1).Delete()
            dstWb.Sheets.Find(nm).Activate()
        End Sub

        ''' <summary>Moves the sheet before or after another sheet of the same workbook.</summary>
        Public Sub Move(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Dim target As Worksheet = If(TryCast(Before, Worksheet), TryCast(After, Worksheet))
            ' Excel also moves a sheet to another workbook, or into a new workbook when neither
            ' Before nor After is given. Here both cases throw.
            If target Is Nothing OrElse target.WB IsNot WB Then Throw New COMException("Excel stand-in: Move needs a sheet of the same workbook.")
            If target Is Me Then Return
            Dim mine As Integer = WB.List.IndexOf(Me), t As Integer = WB.List.IndexOf(target)
            Dim pos As Integer
            If TypeOf Before Is Worksheet Then
                pos = If(mine < t, t - 1, t)
            Else
                pos = If(mine < t, t, t + 1)
            End If
            WB.Book.SetSheetOrder(Name, pos)
            WB.Refresh()
        End Sub

        ''' <summary>Pastes what Copy put aside onto Destination or the selection.</summary>
        Public Sub Paste(Optional Destination As Object = Nothing, Optional Link As Object = Nothing)
            Dim dst As Range = If(TryCast(Destination, Range), Selection)
            ' Link is ignored, so values and formulas are always pasted, never a link to the
            ' source.
            If WB.App.Clip IsNot Nothing Then Global.Microsoft.Office.Interop.Excel.Range.PasteFrom(WB.App.Clip, dst)
        End Sub

        ''' <summary>No printer: with PrToFileName the workbook is written there as PDF; otherwise nothing happens.</summary>
        Public Function PrintOutEx(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing,
                                   Optional Preview As Object = Nothing, Optional ActivePrinter As Object = Nothing, Optional PrintToFile As Object = Nothing,
                                   Optional Collate As Object = Nothing, Optional PrToFileName As Object = Nothing, Optional IgnorePrintAreas As Object = Nothing) As Object
            Return WB.PrintOutEx(From, [To], Copies, Preview, ActivePrinter, PrintToFile, Collate, PrToFileName, IgnorePrintAreas)
        End Function
    End Class

    ''' <summary>Page setup, kept in the NPOI sheet where the file format has a place for it.</summary>
    Public Class PageSetup
        Private ReadOnly _ws As Worksheet
        Private Shared ReadOnly Extra As New System.Runtime.CompilerServices.ConditionalWeakTable(Of ISheet, Page)

        Friend Sub New(ws As Worksheet)
            _ws = ws
        End Sub

        Private ReadOnly Property S As ISheet
            Get
                Return _ws.Sheet
            End Get
        End Property

        Public Property LeftHeader As String
            Get
                Return S.Header.Left
            End Get
            Set(value As String)
                S.Header.Left = value
            End Set
        End Property
        Public Property CenterHeader As String
            Get
                Return S.Header.Center
            End Get
            Set(value As String)
                S.Header.Center = value
            End Set
        End Property
        Public Property RightHeader As String
            Get
                Return S.Header.Right
            End Get
            Set(value As String)
                S.Header.Right = value
            End Set
        End Property
        Public Property LeftFooter As String
            Get
                Return S.Footer.Left
            End Get
            Set(value As String)
                S.Footer.Left = value
            End Set
        End Property
        Public Property CenterFooter As String
            Get
                Return S.Footer.Center
            End Get
            Set(value As String)
                S.Footer.Center = value
            End Set
        End Property
        Public Property RightFooter As String
            Get
                Return S.Footer.Right
            End Get
            Set(value As String)
                S.Footer.Right = value
            End Set
        End Property

        ''' <summary>1 portrait, 2 landscape.</summary>
        Public Property Orientation As Integer
            Get
                Return If(S.PrintSetup.Landscape, 2, 1)
            End Get
            Set(value As Integer)
                S.PrintSetup.Landscape = (value = 2)
            End Set
        End Property

        Public Property CenterHorizontally As Boolean
            Get
                Return S.HorizontallyCenter
            End Get
            Set(value As Boolean)
                S.HorizontallyCenter = value
            End Set
        End Property

        ''' <summary>Rows repeated on each printed page, such as "$1:$3" or "'Sheet1'!$1:$3".</summary>
        Public Property PrintTitleRows As String
            Get
                Dim r As CellRangeAddress = S.RepeatingRows
                If r IsNot Nothing Then Return "$" & (r.FirstRow + 1) & ":$" & (r.LastRow + 1)
                ' NPOI 2.4.1 misses the .xls title name when the sheet also has a filter; read the name itself.
                Dim wb As IWorkbook = _ws.WB.Book
                For i As Integer = 0 To wb.NumberOfNames - 1
                    Dim n As IName = wb.GetNameAt(i)
                    If n.NameName = "Print_Titles" AndAlso n.SheetIndex = wb.GetSheetIndex(S) Then
                        Dim m = System.Text.RegularExpressions.Regex.Match(n.RefersToFormula, "\$?[A-Z]*\$?(\d+):\$?[A-Z]*\$?(\d+)")
                        If m.Success Then Return "$" & m.Groups(1).Value & ":$" & m.Groups(2).Value
                    End If
                Next
                Return ""
            End Get
            Set(value As String)
                Dim m = System.Text.RegularExpressions.Regex.Match(If(value, ""), "\$?(\d+):\$?(\d+)\s*$")
                If m.Success Then
                    S.RepeatingRows = New CellRangeAddress(CInt(m.Groups(1).Value) - 1, CInt(m.Groups(2).Value) - 1, -1, -1)
                ElseIf String.IsNullOrEmpty(value) Then
                    S.RepeatingRows = Nothing
                End If
            End Set
        End Property

        ''' <summary>1 down then over, 2 over then down.</summary>
        Public Property Order As Integer
            Get
                Return If(S.PrintSetup.LeftToRight, 2, 1)
            End Get
            Set(value As Integer)
                S.PrintSetup.LeftToRight = (value = 2)
            End Set
        End Property

        ''' <summary>-4105 (xlAutomatic) until a number is set.</summary>
        Public Property FirstPageNumber As Integer
            Get
                Return If(S.PrintSetup.UsePage, CInt(S.PrintSetup.PageStart), -4105)
            End Get
            Set(value As Integer)
                If value > 0 Then
                    S.PrintSetup.PageStart = CShort(value)
                    S.PrintSetup.UsePage = True
                Else
                    S.PrintSetup.UsePage = False
                End If
            End Set
        End Property

        Public Property Zoom As Object
            Get
                ' Always returns the stored scale. Excel's Zoom returns False when fit-to-pages
                ' scaling is on.
                Return CInt(S.PrintSetup.Scale)
            End Get
            Set(value As Object)
                ' Setting False leaves the scale as it is and switches nothing on. In Excel, False
                ' turns on fit-to-pages scaling.
                If TypeOf value Is Boolean Then Return
                S.PrintSetup.Scale = CShort(value)
            End Set
        End Property

        ''' <summary>Kept in memory only, like EvenPage.</summary>
        Public Property OddAndEvenPagesHeaderFooter As Boolean
            Get
                Return EvenPage.OddAndEven
            End Get
            Set(value As Boolean)
                EvenPage.OddAndEven = value
            End Set
        End Property

        ''' <summary>Even-page headers and footers: kept in memory only, not written to the file.</summary>
        Public ReadOnly Property EvenPage As Page
            Get
                Return Extra.GetValue(S, Function(k) New Page())
            End Get
        End Property
    End Class

    Public Class Page
        Friend OddAndEven As Boolean
        Public ReadOnly Property LeftHeader As New HeaderFooter()
        Public ReadOnly Property CenterHeader As New HeaderFooter()
        Public ReadOnly Property RightHeader As New HeaderFooter()
        Public ReadOnly Property LeftFooter As New HeaderFooter()
        Public ReadOnly Property CenterFooter As New HeaderFooter()
        Public ReadOnly Property RightFooter As New HeaderFooter()
    End Class

    Public Class HeaderFooter
        Public Property Text As String = ""
    End Class

    Public Class Hyperlinks
        Private ReadOnly _ws As Worksheet
        Friend Sub New(ws As Worksheet)
            _ws = ws
        End Sub

        ''' <summary>Links the first cell of Anchor to Address (a URL or a file), styled as a link.</summary>
        Public Function Add(Anchor As Object, Address As String, Optional SubAddress As Object = Nothing, Optional ScreenTip As Object = Nothing, Optional TextToDisplay As Object = Nothing) As Object
            Dim rg As Range = CType(Anchor, Range)
            Dim wb As IWorkbook = _ws.WB.Book
            Dim cell As ICell = XlFile.GetCell(_ws.Sheet, rg.R1 - 1, rg.C1 - 1, True)
            ' SubAddress and ScreenTip are ignored. A link to a place inside the workbook
            ' therefore cannot be made, unlike Excel.
            Dim kind As HyperlinkType = If(Address.Contains("://") OrElse Address.StartsWith("mailto:", StringComparison.OrdinalIgnoreCase), If(Address.StartsWith("mailto:", StringComparison.OrdinalIgnoreCase), HyperlinkType.Email, HyperlinkType.Url), HyperlinkType.File)
            Dim link As IHyperlink = wb.GetCreationHelper().CreateHyperlink(kind)
            link.Address = Address
            cell.Hyperlink = link
            If Workbooks.Given(TextToDisplay) Then
                cell.SetCellValue(CStr(TextToDisplay))
            ElseIf cell.CellType = CellType.Blank Then
                cell.SetCellValue(Address)
            End If
            XlStyle.ModifyFont(wb, cell, "link", Sub(f)
                                                     f.Underline = FontUnderlineType.Single
                                                     XlStyle.FontColor(wb, f, &HFF0000)
                                                 End Sub)
            ' Excel returns the new Hyperlink object; callers get Nothing here.
            Return Nothing
        End Function
    End Class

    Public Class HPageBreaks
        Private ReadOnly _ws As Worksheet
        Friend Sub New(ws As Worksheet)
            _ws = ws
        End Sub

        ''' <summary>A page break above the first row of Before.</summary>
        Public Function Add(Before As Object) As Object
            Dim r As Integer = CType(Before, Range).R1
            If r > 1 Then _ws.Sheet.SetRowBreak(r - 2)
            ' Excel returns the new HPageBreak object; this returns Nothing. A break before row 1
            ' is silently skipped.
            Return Nothing
        End Function
    End Class

End Namespace
