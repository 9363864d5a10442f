' Stand-in for Excel's interop written for this project, not Microsoft's assembly: no Excel, no COM, no window.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlFileFormat
        xlCSV = 6
        xlOpenXMLWorkbook = 51
        xlExcel8 = 56
        xlOpenDocumentSpreadsheet = 60
        xlWorkbookNormal = -4143
    End Enum

    Public Enum XlWindowState
        xlMinimized = -4140
        xlNormal = -4143
    End Enum

    Public Enum XlSaveAsAccessMode
        xlNoChange = 1
    End Enum

    Public Enum XlCalculation
        xlCalculationAutomatic = -4105
        xlCalculationManual = -4135
    End Enum

    Public Enum XlLookAt
        xlWhole = 1
        xlPart = 2
    End Enum

    Public Enum XlSearchOrder
        xlByRows = 1
    End Enum

    Public Enum XlPasteType
        xlPasteAll = -4104
    End Enum

    Public Enum XlPasteSpecialOperation
        xlPasteSpecialOperationNone = -4142
    End Enum

    Public Enum Constants
        xlRight = -4152
    End Enum

    ''' <summary>Excel as the program drives it. Created with New or with CreateObject("Excel.Application").
    ''' Workbooks live in memory and are read and written as files through NPOI.</summary>
    <ProgId("Excel.Application")>
    Public Class Application
        Private ReadOnly _books As Workbooks
        Friend Active As Workbook
        Friend Clip As Range
        Private ReadOnly _window As New Window(Me)
        Private ReadOnly _replaceFormat As New CellFormat()

        Public Sub New()
            _books = New Workbooks(Me)
        End Sub

        Public Property Visible As Boolean
        Public Property DisplayAlerts As Boolean = True
        Public Property ScreenUpdating As Boolean = True
        Public Property EnableEvents As Boolean = True
        Public Property Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic
        Public Property RecalculateBeforeSave As Boolean = True
        Public Property WindowState As XlWindowState = XlWindowState.xlNormal
        ''' <summary>Kept only: there is no printer behind the stand-in.</summary>
        Public Property ActivePrinter As String = ""

        Public ReadOnly Property Version As String
            Get
                ' Fixed here; Excel returns the version number of the installation that is
                ' running.
                Return "16.0"
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return _books
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Active
            End Get
        End Property

        Private ReadOnly Property Book As Workbook
            Get
                If Active Is Nothing Then Throw New COMException("Excel stand-in: no workbook is open.")
                Return Active
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return Book.Sheets
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Book.Sheets
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                If Active Is Nothing Then Return Nothing
                Return Active.ActiveWorksheet
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Object
            Get
                Return _window
            End Get
        End Property

        Public ReadOnly Property Selection As Object
            Get
                Return Book.ActiveWorksheet.Selection
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                Return Book.ActiveWorksheet.ActiveCell
            End Get
        End Property

        Public ReadOnly Property ReplaceFormat As Object
            Get
                Return _replaceFormat
            End Get
        End Property

        ''' <summary>False clears what Copy put aside; reads back False or 1 (xlCopy).</summary>
        Public Property CutCopyMode As Object
            Get
                Return If(Clip Is Nothing, CObj(False), CObj(1))
            End Get
            Set(value As Object)
                If value Is Nothing OrElse (TypeOf value Is Boolean AndAlso Not CBool(value)) OrElse (IsNumeric(value) AndAlso CDbl(value) = 0) Then Clip = Nothing
            End Set
        End Property

        ''' <summary>Macros (VBA) cannot run without Excel: does nothing and returns Nothing.</summary>
        Public Function Run(Optional Macro As Object = Nothing, Optional Arg1 As Object = Nothing, Optional Arg2 As Object = Nothing, Optional Arg3 As Object = Nothing) As Object
            Return Nothing
        End Function

        ''' <summary>Closes every workbook without saving.</summary>
        Public Sub Quit()
            ' DisplayAlerts is not consulted: Excel, with alerts on, asks whether to save changed
            ' workbooks before quitting, but here each one is dropped without a prompt.
            _books.CloseAll(False)
            Clip = Nothing
        End Sub

        ''' <summary>Not a member of Excel's Application; the program calls it late-bound. No window to show.</summary>
        Public Sub show()
        End Sub

        ''' <summary>Not a member of Excel's Application (it is Spire's); the program calls it. Writes the
        ''' active workbook, the format taken from the file name (.pdf through LibreOffice).</summary>
        Public Sub SaveToFile(FileName As String, Optional FileFormat As Object = Nothing)
            XlFile.Save(Book, FileName, XlFile.CodeFromName(FileName))
        End Sub
    End Class

    ''' <summary>The open workbooks.</summary>
    Public Class Workbooks
        Implements IEnumerable
        Private ReadOnly _app As Application
        Friend ReadOnly List As New List(Of Workbook)
        Private _newCount As Integer

        Friend Sub New(app As Application)
            _app = app
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>By 1-based position or by name (file name with or without its extension).</summary>
        Default Public ReadOnly Property Item(Index As Object) As Workbook
            Get
                If TypeOf Index Is String Then
                    Dim n As String = CStr(Index)
                    For Each b As Workbook In List
                        If String.Equals(b.Name, n, StringComparison.OrdinalIgnoreCase) OrElse
                           String.Equals(IO.Path.GetFileNameWithoutExtension(b.Name), n, StringComparison.OrdinalIgnoreCase) OrElse
                           String.Equals(b.FullName, n, StringComparison.OrdinalIgnoreCase) Then Return b
                    Next
                    Throw New COMException("Excel stand-in: no open workbook named " & n)
                End If
                Dim i As Integer = CInt(Index)
                If i < 1 OrElse i > List.Count Then Throw New COMException("Excel stand-in: workbook index out of range: " & i)
                Return List(i - 1)
            End Get
        End Property

        ''' <summary>A new workbook with one sheet, Sheet1; it becomes the active workbook.</summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            Dim b As Workbook
            ' A non-string Template is ignored, and the new workbook has one sheet whatever
            ' Excel's SheetsInNewWorkbook setting says.
            If Template IsNot Nothing AndAlso TypeOf Template Is String Then
                b = Workbook.FromFile(_app, CStr(Template))
                b.FullPath = Nothing
            Else
                b = New Workbook(_app, New NPOI.XSSF.UserModel.XSSFWorkbook(), 51)
                b.Book.CreateSheet("Sheet1")
                b.Refresh()
            End If
            _newCount += 1
            b.NewName = "Book" & _newCount
            List.Add(b)
            _app.Active = b
            Return b
        End Function

        ''' <summary>Loads a file (.xls, .xlsx; .csv; .ods and .xml through LibreOffice); it becomes the active workbook.</summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing,
                             Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing,
                             Optional IgnoreReadOnlyRecommended As Object = Nothing, Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing,
                             Optional Editable As Object = Nothing, Optional Notify As Object = Nothing, Optional Converter As Object = Nothing,
                             Optional AddToMru As Object = Nothing, Optional Local As Object = Nothing, Optional CorruptLoad As Object = Nothing) As Workbook
            Dim full As String = IO.Path.GetFullPath(Filename)
            For Each b0 As Workbook In List
                If String.Equals(b0.FullName, full, StringComparison.OrdinalIgnoreCase) Then
                    _app.Active = b0
                    Return b0
                End If
            Next
            ' Every argument except Filename and ReadOnly is ignored here; Excel uses Password to
            ' open protected files and Format or Delimiter to split text files.
            Dim b As Workbook = Workbook.FromFile(_app, full)
            b.IsReadOnly = Given([ReadOnly]) AndAlso CBool([ReadOnly])
            List.Add(b)
            _app.Active = b
            Return b
        End Function

        ''' <summary>Closes every workbook without saving.</summary>
        Public Sub Close()
            ' Excel asks about changed workbooks when DisplayAlerts is True; here none is asked
            ' about.
            CloseAll(False)
        End Sub

        Friend Sub CloseAll(save As Boolean)
            For Each b As Workbook In List.ToArray()
                b.Close(save)
            Next
        End Sub

        Friend Sub Remove(b As Workbook)
            List.Remove(b)
            If _app.Active Is b Then _app.Active = If(List.Count > 0, List(List.Count - 1), Nothing)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function

        Friend Shared Function Given(o As Object) As Boolean
            Return o IsNot Nothing AndAlso Not TypeOf o Is System.Reflection.Missing
        End Function
    End Class

    ''' <summary>Excel's window of the active sheet: split and freeze panes are written to the sheet.</summary>
    Public Class Window
        Private ReadOnly _app As Application
        Friend Sub New(app As Application)
            _app = app
        End Sub
        Public Property SplitRow As Integer
        Public Property SplitColumn As Integer
        Public Property FreezePanes As Boolean
            Get
                ' Excel reports whether panes are actually frozen; this reads True whenever a
                ' split row or column is stored, even if panes were never frozen.
                Return SplitRow > 0 OrElse SplitColumn > 0
            End Get
            Set(value As Boolean)
                Dim ws As Worksheet = _app.ActiveWorkbook.ActiveWorksheet
                ' Excel, when no split is set, freezes at the active cell; here the pane goes only
                ' where SplitColumn and SplitRow say, and the active cell is not used.
                If value Then
                    ws.Sheet.CreateFreezePane(SplitColumn, SplitRow)
                Else
                    ws.Sheet.CreateFreezePane(0, 0)
                    SplitRow = 0 : SplitColumn = 0
                End If
            End Set
        End Property
    End Class

    ''' <summary>Application.ReplaceFormat: the format Replace gives to cells when asked (font style, bold).</summary>
    Public Class CellFormat
        Public ReadOnly Property Font As New Font(Nothing)
        Public Sub Clear()
            Font.Reset()
        End Sub
    End Class

End Namespace
