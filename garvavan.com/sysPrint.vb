' Collects a report as positioned text, line and rectangle records, then renders them to a
' printer, a preview window or JPEG files; the class is also the dialog form where the device,
' printer, paper, scale and page list are chosen. A job starts with PrintInit or PrintStart, which
' size the page, derive the twip scales and call printInitParm to reset all counters. Rows are
' described by format strings that prtDeFormat parses into column items, filled through the
' setItem methods and emitted by print(lFmtIdx, lFeed); free items go through setPrintItem,
' printLine and printRect. Every record goes into gPrtObj tagged with its real page, positions are
' kept in twips, and slCnt tracks the current line in sDefLine units. At the end print()
' dispatches on curDevice, and PrintDoc_PrintPage or genJpgFile hand each page to printGraphic,
' which divides twips by sPrtRate to draw; pages outside the requested list are counted but not
' recorded.
Option Compare Text
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Text
Public Class sysPrint
    Dim sNoCheckNum As Integer                          '輸出時不檢查數字
    ''' <summary>
    ''' Output-kind marks kept in shared fields; the CSV and ODS buttons set genCsvMk and genODSMk
    ''' to 1, and PrintInit with a nonzero show flag clears both back to 0.
    ''' </summary>
    Public Shared genCsvMk As Integer = 0
    Public Shared genJpgMk As Integer = 0
    Public Shared genODSMk As Integer = 0
    Public Shared genPDFMk As Single = 0
    Public Shared genJsonMk As Integer = 0
    Public Shared genHtmlMk As Integer = 0
    ''' <summary>
    ''' Base name for the job: PrintInit uses it as the document name, printInitParm fills it with
    ''' getRandom(3) when it is empty, and every name in sPageFile starts with it.
    ''' </summary>
    Public Shared sPageHead As String = ""
    ''' <summary>
    ''' Scale from the position units of setPrintTextPlus and setPrintItemPlus to twips: those
    ''' methods multiply X, Y and widths by 8, and setPrintTextPlus divides measured text widths by
    ''' it to get back to the same units.
    ''' </summary>
    Public Shared DotUnit As Double = 8
    Public Shared DotUnit2 As Double = 12
    ''' <summary>
    ''' Twips per unit for box heights in setPrintTextPlus and for the alignTop and alignLeft
    ''' offsets; an offset of 1 becomes 120 / sPrtRate, about 8.3 hundredths of an inch at 100%.
    ''' </summary>
    Public Shared TwipUnit As Double = 120
    Public Shared SpireUnit As Double = 20 / textUnit
    ''' <summary>
    ''' Direct-drawing state: setGraphic sets defGrpMark 1, defGrpBase 15 and defGrpBase2 1, and
    ''' unSetGraphic restores 0, 1 and 15. With the defaults, one box-height unit in
    ''' setPrintTextPlus moves FormY by 15 units, which setPrintItemPlus turns into 15 × DotUnit =
    ''' 120 twips, the same as TwipUnit.
    ''' </summary>
    Public Shared defGrpMark As Integer = 0
    Public Shared defGrpBase As Double = 1
    Public Shared defGrpBase2 As Double = 15
    Public Shared comCurDevice As Integer = 0
    ''' <summary>
    ''' Set by setPrinterName to this form's PrintDoc, together with defPrinter and defDevice, so
    ''' the last chosen printer and device sit in shared fields.
    ''' </summary>
    Public Shared PrintDefDoc As Printing.PrintDocument
    ''' <summary>
    ''' Shared cache for getRecWidth, keyed by font name, size and bold flag and filled on first use
    ''' of each key.
    ''' </summary>
    Public Shared rectWidth As Collection
    ''' <summary>
    ''' Pen width factor in printGraphic: a line of width 1 at 100% scale draws with a 0.6-unit pen.
    ''' </summary>
    Public Shared gLineDefRt As Single = 0.6
    Public Shared defPrinter As String = ""
    Public Shared defDevice As Integer = 0
    Public Shared textUnit As Integer = 1
    ''' <summary>
    ''' Shared copy of gSizeRt, refreshed by printInitParm and by print().
    ''' </summary>
    Public Shared comSizeRt As Double
    Public Shared gMLineHeight As Integer
    ''' <summary>
    ''' Output scale as a fraction: the fgSizeRt percent over 100 times gSizeDefRt over 100, and
    ''' never 0; for example 90 and 100 give 0.9.
    ''' </summary>
    Public gSizeRt As Single
    Public gSizeDefRt As Single = 100
    ''' <summary>
    ''' Divisor from stored twips to drawing units, recomputed as 14.4 / gSizeRt. At 100% it is 1440
    ''' / 100, turning twips into the hundredths of an inch a print page uses; at 0.9 it is 16, so
    ''' everything draws 10% smaller.
    ''' </summary>
    Public sPrtRate As Double = 14.4
    ''' <summary>
    ''' Chosen output as one of the prtDevice values; set by the dialog buttons and made Screen by
    ''' PrintInit when it is still 0.
    ''' </summary>
    Public curDevice As Integer
    ''' <summary>
    ''' Highest usable index of GPrt; setPrtFormat grows the number and the array together.
    ''' </summary>
    Public gPrtNum As Integer = 10
    ''' <summary>
    ''' Default font size in points. It also fixes the column width sTwipRtx = gPrtSize × 10 twips
    ''' and, while gPrtLine is 0, the line pitch sTwipRty = gPrtSize × 20 twips, a point being 20
    ''' twips.
    ''' </summary>
    Public gPrtSize As Double = 12
    Public gPrtLine As Double = 0
    ''' <summary>
    ''' Printable page size in hundredths of an inch after the landscape swap; gPrtDefHeight and
    ''' gPrtDefWidth keep the larger of their old value and the printer's printable area until a
    ''' showing PrintInit resets them.
    ''' </summary>
    Public gPrtHeight As Double
    Public gPrtWidth As Double
    Public gPrtDefHeight As Double
    Public gPrtDefWidth As Double
    ''' <summary>
    ''' Usable page height for getPageMax and setBotLine, set equal to gPrtHeight.
    ''' </summary>
    Public gPageMax As Double
    ''' <summary>
    ''' Row formats by index, built by setPrtFormat; print(lFmtIdx, lFeed) with index 0 only feeds
    ''' lines.
    ''' </summary>
    Public GPrt(10) As prtDefcls
    ''' <summary>
    ''' Device codes stored in curDevice and comCurDevice; print() acts on Print, Screen and Jpg and
    ''' only names Excel, Html and Word in its message.
    ''' </summary>
    Public Enum prtDevice
        Print = 1
        Screen
        Excel
        Word
        Html
        Jpg
        Csv
        Cancel = 9
    End Enum
    ''' <summary>
    ''' Alignment codes kept in PrtDefItem.alignment and PrtObjItem.alignment; printGraphic draws 0
    ''' like 1 (near), 2 as far and 3 centered.
    ''' </summary>
    Public Enum PrtAlign
        left = 1
        right = 2
        center = 3
    End Enum
    ''' <summary>
    ''' Record kinds in PrtObjItem.type; printGraphic has branches for Text, Line and Rect only.
    ''' </summary>
    Public Enum prtType
        Text = 1
        Line = 2
        Rect = 3
        Graph = 5
    End Enum
    ''' <summary>
    ''' Positions for the automatic page number; printGraphic reads the same numbers from
    ''' prtAutoPage, and 0 prints no number.
    ''' </summary>
    Public Enum prtPageMode
        noPage = 0
        botCenter = 1
        botLeft = 2
        botRight = 3
        topcenter = 4
        topLeft = 5
        topRight = 6
    End Enum
    ''' <summary>
    ''' Preview window with an extra label, PrintTotPage, which print(lFmtIdx, lFeed) fills with the
    ''' running page count at each page break while previewing.
    ''' </summary>
    Public Class CustomPrintPreviewDialog
        Inherits PrintPreviewDialog

        Public PrintTotPage As New Label
        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
            MyBase.OnLoad(e)
            PrintTotPage.Width = 80
            PrintTotPage.Height = 16
            PrintTotPage.Location = New Point(250, 8)
            PrintTotPage.Anchor = AnchorStyles.Left Or AnchorStyles.Top
            Me.Controls.Add(PrintTotPage)
            ' BringToFront keeps the added label above the dialog's own toolbar at the same spot.
            PrintTotPage.BringToFront()
        End Sub
    End Class

    ''' <summary>
    ''' One parsed row format: constant texts in cstDef and value fields in varDef, both 1-based
    ''' with slot 0 unused, and their counts in cstCnt and varCnt.
    ''' </summary>
    Public Class prtDefcls
        Public orgFormat As String = ""
        Public cstCnt As Integer = 0
        Public varCnt As Integer = 0
        Public varDef(10) As PrtDefItem
        Public cstDef(10) As PrtDefItem
    End Class

    ''' <summary>
    ''' One column item of a row format. pos and len are in character columns, which setPrintItem
    ''' turns into twips through sTwipRtx and size × 10; bold, italic and underLine are nonzero
    ''' flags turned into FontStyle bits.
    ''' </summary>
    Public Class PrtDefItem
        Public pos As Double = 0
        Public text As String = ""
        Public format As String = ""
        Public size As Double
        Public foreColor As Color = Drawing.Color.Black
        Public backColor As Color = Drawing.Color.White
        Public style As Integer = 0
        Public bold As Integer = 0
        Public italic As Integer = 0
        Public underLine As Integer = 0
        Public fontName As String = ""
        Public len As Single = 0
        Public alignment As Integer = 0
    End Class

    ''' <summary>
    ''' One recorded drawing item. page is the real page it lands on and page2 the logical page
    ''' number printed on it; for text, x2 and y2 are the box width and height in twips, while for
    ''' lines and rectangles they are end coordinates.
    ''' </summary>
    Public Class PrtObjItem
        Public page As Integer
        Public page2 As Integer
        Public type As Integer
        Public orgX As Double
        Public orgY As Double
        Public x1 As Double
        Public x2 As Double
        Public y1 As Double
        Public y2 As Double
        Public style As Integer
        Public fontName As String
        Public size As Single
        Public foreColor As Color
        Public backColor As Color
        Public text As String
        Public len As Single
        Public alignment As Integer
    End Class

    ''' <summary>
    ''' slCnt is the current vertical position in sDefLine units (twips = slCnt × sDefLine); each
    ''' fed line adds sLineRt, about 1.45 at 12 points. sPagelCnt counts rows emitted on the current
    ''' page.
    ''' </summary>
    Public slCnt As Single
    Public sPagelCnt As Single
    Public sPageTCnt As Single
    Public sLineRt As Double
    ''' <summary>
    ''' When True, print(lFmtIdx, lFeed) only advances lines and pages, and printLine and printRect
    ''' record nothing.
    ''' </summary>
    Public sUnPrint As Boolean
    ''' <summary>
    ''' sTwipY is the twip Y of the row being emitted, set by print(lFmtIdx, lFeed) and read by
    ''' setPrintItem(lKind, lSou).
    ''' </summary>
    Public sTwipX As Double
    Public sTwipY As Double
    ''' <summary>
    ''' sTwipRtx is the twip width of one format column, sTwipRtx2 the same in drawing units, and
    ''' sTwipRty the line pitch in twips.
    ''' </summary>
    Public sTwipRtx As Double
    Public sTwipRtx2 As Double
    Public sTwipRty As Double
    ''' <summary>
    ''' sDefLine is the twip size of one slCnt unit; sDefLine2 = sDefLine / sPrtRate, about 11.46
    ''' hundredths of an inch at 100%.
    ''' </summary>
    Public sDefWidth As Double = 165
    Public sDefLine As Double = 165
    Public gShiftTop As Double = 0
    Public gShiftLeft As Double = 0
    Public sDefLine2 As Double

    ''' <summary>
    ''' All recorded items in the order they were added, so page numbers never decrease along the
    ''' list; printGraphic relies on that to stop its scan and to resume from sProcIdx. gPrtCnt
    ''' tracks its count.
    ''' </summary>
    Private gPrtObj As List(Of PrtObjItem) = New List(Of PrtObjItem)
    Public gPrtCnt As Integer = 0
    Public gPrtMax As Integer = 0
    ''' <summary>
    ''' sPage is the logical page number, skipped pages included; sRealPage counts pages actually
    ''' recorded and indexes sPageFile, sPageLand, sPageHeight and sPageWidth. checkPageFile keeps
    ''' sRealPage at or below sPage.
    ''' </summary>
    Public sPage As Integer
    Public sRealPage As Integer
    ''' <summary>
    ''' Rendering cursor: sProcPage is the last page drawn by PrintDoc_PrintPage and sProcIdx the
    ''' gPrtObj index where the next page's records begin.
    ''' </summary>
    Public sProcPage As Integer
    Public sProcIdx As Integer
    ''' <summary>
    ''' Requested page window, filled by printInitParm from pageList; 1 to 32767 when the list is
    ''' empty.
    ''' </summary>
    Public sPageF As Integer
    Public sPageT As Integer
    ''' <summary>
    ''' Rows 1 to sPageRangeCnt hold the listed ranges, column 0 the first page and column 1 the
    ''' last.
    ''' </summary>
    Public sPageRange(,) As Integer
    Public sPageRangeCnt As Integer
    ''' <summary>
    ''' Offsets added to every drawn coordinate in printGraphic, already in drawing units.
    ''' </summary>
    Public sPageAlignTop As Double
    Public sPageAlignLeft As Double
    Public sPageList As String
    ''' <summary>
    ''' Per real page: file base name, landscape flag (-1 or 0 from a Boolean), and the largest
    ''' extent reached by its items in twips, which genJpgFile uses to size each image.
    ''' </summary>
    Public sPageFile() As String
    Public sPageLand() As Integer
    Public sPageHeight() As Double
    Public sPageWidth() As Double
    ''' <summary>
    ''' Run count for suffixing sPageFile names; see the page-break branch of print(lFmtIdx, lFeed).
    ''' </summary>
    Public sPageHeadCnt As Integer
    Public STwip As String = ""
    ''' <summary>
    ''' During Screen output the preview is refreshed every sPageRvw pages.
    ''' </summary>
    Public sPageRvw As Integer
    Public prtPreviewWidth As Single = 800
    Public prtPreviewHeigh As Single = 560
    ''' <summary>
    ''' prtPrviewFirst counts showPreView calls, 0 meaning no preview yet; prtPrviewPage is sPage at
    ''' the moment the preview last received PrintDoc.
    ''' </summary>
    Public prtPrviewFirst As Integer = 0
    Public prtPrviewPage As Integer = 0
    ''' <summary>
    ''' Page-number position (prtPageMode values) and the Format pattern for it, set through
    ''' setPageMode and setPageFormat.
    ''' </summary>
    Public prtAutoPage As Integer = 1
    Public prtAutoPageFormat As String = ""
    Public prtId As String = ""
    Public prtParm As String = ""
    ''' <summary>
    ''' Set to 1 by PrintInit when the printer name looks like a PDF writer; PdfCopy returns at once
    ''' while it is 0.
    ''' </summary>
    Public PDFMark As Integer = 0
    Public PDFMerage As Integer = 0
    Public gGrpTitle As String
    Public gGrpFile As String
    Public gGrpPrvTitle As String
    Public validRange As Integer = 60
    Public validLine As Integer = 120
    Public validWidth As Integer = 120
    ''' <summary>
    ''' Drawing target used while defGrpMark is 1; set by setGraphic.
    ''' </summary>
    Public defGrp As Graphics

    Public gCurPaperName As String = ""
    Public gCurPaperNameIdx As Integer = -1
    Public sendData As String = ""
    Private fileRtnMark As Integer
    Private fileRtnName As String
    ''' <summary>
    ''' Paper names read back from program-value group 7, gPaperCnt of them, filled by PrintInit.
    ''' </summary>
    Private gPaper() As String
    Private gPaperCnt As Integer

    ''' <summary>
    ''' When the form loads it fills the scale list once, restores the saved preview interval, shows
    ''' or hides output buttons by command assignments and unit mode, centers the visible buttons,
    ''' and fills the printer and paper lists only when they are empty.
    ''' </summary>
    Private Sub sysPrint_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim i As Integer, j As Single, pprt As Integer
        outPath.Text = getOutPath()

        If (Me.fgSizeRt.Items.Count = 0) Then
            fgSizeRt.Text = "100"
            fgSizeRt.Items.Add("100")
            fgSizeRt.Items.Add("90")
            fgSizeRt.Items.Add("81")
            fgSizeRt.Items.Add("78")
            fgSizeRt.Items.Add("70")
            fgSizeRt.Items.Add("50")
        End If


        ' Clearing sPgmValueMark(6) before reading group 6 is the same step setPrintParm takes
        ' after writing that group.
        sPgmValueMark(6) = 0
        ' A saved rvwPage of 0 or less leaves the control's own value in place.
        pprt = CInt(getValue(getPgmValue(6, "printer", "rvwPage")))
        If pprt > 0 Then
            rvwPage.Value = pprt
        End If

        ' With prtcsv set, CSV and its companions stay available and JPG is hidden; otherwise the
        ' CSV, Excel and ODS buttons are hidden, though the unit-mode check below can turn Excel
        ' back on.
        If Val(getCmdAssign("prtcsv")) > 0 Then
            cmdCsv.Text = "CSV"
            cmdJpg.Enabled = False
            cmdJpg.Visible = False
        Else
            cmdCsv.Enabled = False
            cmdCsv.Visible = False
            cmdXls.Enabled = False
            cmdXls.Visible = False
            cmdODS.Enabled = False
            cmdODS.Visible = False
        End If

        ' A sur assignment, or no PJPG assignment, also hides the JPG button.
        If (Val(getCmdAssign("sur")) > 0 Or
            Val(getCmdAssign("PJPG")) = 0) Then
            cmdJpg.Enabled = False
            cmdJpg.Visible = False
        End If

        ' The three listed modes leave the buttons as they are; every other mode shows the Excel
        ' button with the text 存檔.
        Select Case sUnitMode
            Case (sysUnitMode.web)
            Case (sysUnitMode.smart)
            Case (sysUnitMode.web_SD)
            Case Else
                cmdXls.Enabled = True
                cmdXls.Visible = True
                cmdXls.Text = "存檔"
        End Select

        If Val(getCmdAssign("help")) > 0 Then
            Me.printCmd.Image = Nothing
            Me.cmdPrtSetup.Image = Nothing
            Me.cmdPrint.Image = Nothing
            Me.cmdPrview.Image = Nothing
            Me.cmdCsv.Image = Nothing
            Me.cmdODS.Image = Nothing
            Me.cmdJpg.Image = Nothing
            Me.cmdCancel.Image = Nothing
        End If

        Select Case sUnitMode
            Case (sysUnitMode.web_webCase)
                outPathLabel.Text = "檔案目錄"
            Case Else
        End Select

        ' Button layout: first sum the widths of the enabled buttons plus a 2-pixel gap each, then
        ' start at half the leftover form width and place them left to right in a fixed order.
        ' Three 80-pixel buttons on a 600-pixel form total 246, so they start at 177 and sit at
        ' 177, 259 and 341.
        j = 0
        If cmdPrview.Enabled Then
            j = j + cmdPrview.Width + 2
        End If
        If cmdXls.Enabled Then
            j = j + cmdXls.Width + 2
        End If
        If cmdCsv.Enabled Then
            j = j + cmdCsv.Width + 2
        End If
        If cmdODS.Enabled Then
            j = j + cmdODS.Width + 2
        End If

        If cmdJpg.Enabled Then
            j = j + cmdJpg.Width + 2
        End If
        If cmdPrint.Enabled Then
            j = j + cmdPrint.Width + 2
        End If
        If cmdCancel.Enabled Then
            j = j + cmdCancel.Width + 2
        End If
        j = (Me.Width - j) / 2

        If cmdPrview.Enabled Then
            cmdPrview.Left = j
            j = j + cmdPrview.Width + 2
        End If
        If cmdXls.Enabled Then
            cmdXls.Left = j
            j = j + cmdXls.Width + 2
        End If
        If cmdCsv.Enabled Then
            cmdCsv.Left = j
            j = j + cmdCsv.Width + 2
        End If
        If cmdODS.Enabled Then
            cmdODS.Left = j
            j = j + cmdODS.Width + 2
        End If
        If cmdJpg.Enabled Then
            cmdJpg.Left = j
            j = j + cmdJpg.Width + 2
        End If
        If cmdPrint.Enabled Then
            cmdPrint.Left = j
            j = j + cmdPrint.Width + 2
        End If
        If cmdCancel.Enabled Then
            cmdCancel.Left = j
            j = j + cmdCancel.Width + 2
        End If
        ' The printer list is filled only once; a prtnm assignment selects the printer, and the
        ' combo then shows whatever name PrintDoc holds.
        If defPrinterName.Items.Count <= 0 Then
            defPrinterName.Items.Clear()
            defPrinterName.BeginUpdate()
            With PrinterSettings.InstalledPrinters
                For i = 0 To .Count - 1
                    defPrinterName.Items.Add(PrinterSettings.InstalledPrinters.Item(i))
                Next
            End With
            If Len(getCmdAssign("prtnm")) > 0 Then
                defPrinterName.Text = getCmdAssign("prtnm")
                PrintDoc.PrinterSettings.PrinterName = defPrinterName.Text
            End If
            defPrinterName.Text = PrintDoc.PrinterSettings.PrinterName
            defPrinterName.EndUpdate()
        End If

        ' The paper list is a fixed set of names rather than the driver's list, with A4 shown by
        ' default.
        If defPaperName.Items.Count <= 1 Then
            Me.setPrinterPaperSize()
            Me.defPaperName.Text = "A4"
        End If
    End Sub

    ''' <summary>
    ''' Replaces the paper combo with a fixed list of names; PrintInit later matches the chosen name
    ''' against the driver's paper sizes by substring.
    ''' </summary>
    Public Sub setPrinterPaperSize()
        defPrinterName.BeginUpdate()
        defPaperName.Items.Clear()
        defPaperName.Items.Add("A3")
        defPaperName.Items.Add("A4")
        defPaperName.Items.Add("B4")
        defPaperName.Items.Add("B5")
        defPaperName.Items.Add("Letter")
        defPaperName.Items.Add("LGL")
        defPaperName.Items.Add("A5")
        defPaperName.Items.Add("C5")
        defPaperName.Items.Add("16開")
        defPaperName.Items.Add("特定格式")
        defPrinterName.EndUpdate()

    End Sub
    Public Sub setPageMode(lPageMode As Integer)
        prtAutoPage = lPageMode
    End Sub
    Public Sub setPageFormat(lPageFormat As String)
        prtAutoPageFormat = lPageFormat
    End Sub

    ''' <summary>
    ''' Stores a row format under lIdx and parses it at once; an index past gPrtNum grows GPrt. The
    ''' slot is always replaced and prtDeFormat resets every item to gPrtSize, so sizes, fonts,
    ''' colors and alignment set through the setItem methods must be applied after this call.
    ''' </summary>
    Public Sub setPrtFormat(lIdx As Integer, lPrtFmt As String)
        If lIdx > gPrtNum Then
            gPrtNum = lIdx
            ReDim Preserve GPrt(gPrtNum)
        End If
        GPrt(lIdx) = New prtDefcls
        GPrt(lIdx).orgFormat = lPrtFmt
        prtDeFormat(lIdx)
    End Sub

    ''' <summary>
    ''' Starts a job without touching the dialog (show flag 0), decoding lDevice as PrintStart does.
    ''' </summary>
    Public Function PrintInit(lPrintid As String, lDevice As Integer) As Integer
        Return PrintStart(0, lPrintid, lDevice)
    End Function
    ''' <summary>
    ''' Same with show flag 1 and the current program id gPgmId as the report id.
    ''' </summary>
    Public Function PrintInit(lDevice As Integer) As Integer
        Return PrintStart(1, gPgmId, lDevice)
    End Function

    ''' <summary>
    ''' Shows the dialog (show flag 1) for the given orientation and paper name.
    ''' </summary>
    Public Function PrintInit(lPrintid As String, lLandscape As Boolean, lPaperName As String) As Integer
        Return PrintInit(1, lPrintid, lLandscape, lPaperName)
    End Function
    ''' <summary>
    ''' Sets up PrintDoc for a job and returns curDevice. A nonzero lShowMk clears the CSV and ODS
    ''' marks and the kept page size, and shows this form unless lShowMk is 9 or sshowMsg is set, so
    ''' a button can set curDevice. It then sizes the page, derives the twip scales and calls
    ''' printInitParm, so every recording call must come after it; errors are passed over by On
    ''' Error Resume Next.
    ''' </summary>
    Public Function PrintInit(lShowMk As Integer, lPrintid As String, lLandscape As Boolean, lPaperName As String) As Integer
        On Error Resume Next
        Dim i As Integer, consvPaper As String, consvTxt As String
        Dim st As System.Text.StringBuilder
        prtId = lPrintid


        ' The driver's paper names are cached in program-value group 7 under a key made from the
        ' printer name without spaces or parentheses, e.g. print_OfficePrinter2 for "Office
        ' Printer (2)"; the cache is rewritten only when its stored count differs from the
        ' driver's count.
        If InStr(lPaperName, "特定格式") = 0 Then
            gPaperCnt = Me.PrintDoc.PrinterSettings.PaperSizes.Count
            With PrintDoc.PrinterSettings.PaperSizes
                consvPaper = Replace(Me.PrintDoc.PrinterSettings.PrinterName, " ", "")
                consvPaper = Replace(consvPaper, "(", "")
                consvPaper = "print_" & Replace(consvPaper, ")", "")

                sPgmValueMark(7) = 0
                If Val(getPgmValue(7, consvPaper, "papercnt")) <> gPaperCnt Then
                    st = New System.Text.StringBuilder
                    ' Each name is written as pN=[name], with N counting from 0.
                    st.Append(" papercnt=" & Format(gPaperCnt, ""))
                    ReDim gPaper(gPaperCnt + 1)
                    For i = 0 To gPaperCnt - 1
                        st.Append(" p").Append(Format(i, "")).Append("=[").Append(Me.PrintDoc.PrinterSettings.PaperSizes(i).PaperName).Append("]")
                    Next
                    setPgmValue(7, consvPaper, st.ToString)
                End If
                gPaperCnt = Val(getPgmValue(7, consvPaper, "papercnt"))
                ReDim gPaper(gPaperCnt + 1)
                For i = 0 To gPaperCnt - 1
                    gPaper(i) = getPgmValue(7, consvPaper, "p" & Format(i, ""))
                Next
            End With
        End If

        ' DocumentName is set here and again below; the value that remains is sPageHead.
        Me.PrintDoc.DocumentName = lPrintid & "(" & getRandom(2) & ")"
        ' PrtSetup's page settings become the document defaults, the requested orientation
        ' overrides both copies, and the result is written back into PrtSetup.
        Me.PrintDoc.DefaultPageSettings = Me.PrtSetup.PageSettings
        Me.PrintDoc.DefaultPageSettings.Landscape = lLandscape
        Me.PrintDoc.PrinterSettings.DefaultPageSettings.Landscape = lLandscape
        Me.PrintDoc.DocumentName = sPageHead
        Me.defPrinterName.Text = Me.PrintDoc.PrinterSettings.PrinterName

        Me.PrtSetup.PageSettings = Me.PrintDoc.DefaultPageSettings
        Me.PrintDoc.PrinterSettings.FromPage = 0

        ' The paper text gets an orientation suffix except under program sd4000r; the suffix is
        ' cut off again below before matching.
        consvTxt = lPaperName
        Select Case LCase(gPgmId)
            Case "sd4000r"
            Case Else
                If lLandscape Then
                    consvTxt = consvTxt & " (橫印)"
                Else
                    consvTxt = consvTxt & " (直印)"
                End If
        End Select
        defPaperName.Text = consvTxt

        If lShowMk <> 0 Then
            genCsvMk = 0
            genODSMk = 0
            gPrtDefHeight = 0
            gPrtDefWidth = 0
            If lShowMk <> 9 Then
                If sshowMsg = 0 Then
                    stdForm.ShowMe(Me, 2)
                End If
            End If
            prtPrviewFirst = 0
            prtPrviewPage = 0
        End If
        ' Only the part before "(" is matched, and the first driver size whose name contains it
        ' wins, so "A4 (直印)" searches for "A4"; with no match the current paper size stays.
        lPaperName = defPaperName.Text
        If InStr(lPaperName, "(") > 0 Then
            lPaperName = Trim(Mid(lPaperName, 1, InStr(lPaperName, "(") - 1))
        End If

        With PrintDoc.PrinterSettings.PaperSizes
            For i = 0 To .count - 1
                If InStr(.Item(i).PaperName, lPaperName) > 0 Then
                    Me.PrintDoc.DefaultPageSettings.PaperSize = PrintDoc.PrinterSettings.PaperSizes.Item(i)
                    Exit For
                End If
            Next
        End With

        ' Device 0 means nothing has been chosen yet, and Screen (2) is used.
        If curDevice = 0 Then
            curDevice = 2
        End If
        ' PrintableArea is in hundredths of an inch; the kept size only grows here, so a smaller
        ' printable area never shrinks it until a showing PrintInit resets it to 0.
        With PrintDoc.DefaultPageSettings
            If gPrtDefHeight < .PrintableArea.Height Then
                gPrtDefHeight = .PrintableArea.Height
            End If
            If gPrtDefWidth < .PrintableArea.Width Then
                gPrtDefWidth = .PrintableArea.Width
            End If
            ' Mono reports an empty printable area; the paper size stands in for it there.
            If .PrintableArea.Height = 0 Then
                If gPrtDefHeight < .PaperSize.Height Then gPrtDefHeight = .PaperSize.Height
                If gPrtDefWidth < .PaperSize.Width Then gPrtDefWidth = .PaperSize.Width
            End If
        End With

        PrintDoc.DocumentName = sPageHead

        gPrtHeight = gPrtDefHeight
        gPrtWidth = gPrtDefWidth
        ' Landscape swaps the two sizes so that gPrtHeight is the vertical extent as printed.
        If lLandscape Then
            Dim t As Double = gPrtHeight
            gPrtHeight = gPrtWidth
            gPrtWidth = t
        End If
        gPageMax = gPrtHeight
        ' STwip = Y makes a column one twip wide, so format positions act as twips; otherwise a
        ' column is gPrtSize × 10 twips, 120 at 12 points.
        If STwip = "Y" Then
            sTwipRtx = 1
        Else
            sTwipRtx = gPrtSize * 10
        End If

        sTwipRtx2 = sTwipRtx / sPrtRate
        ' Line pitch in twips is 20 per point of gPrtLine, or of gPrtSize when gPrtLine is 0;
        ' sLineRt converts it to slCnt units, 240 / 165 ≈ 1.45 at 12 points.
        If gPrtLine = 0 Then
            sTwipRty = gPrtSize * 20
        Else
            sTwipRty = gPrtLine * 20
        End If
        sLineRt = sTwipRty / sDefLine
        sDefLine2 = sDefLine / sPrtRate

        ' printInitParm resets all page and record state; sPageRvw first takes sPageT, and the
        ' Screen branch below replaces it.
        printInitParm()
        PDFMark = 0
        sPageRvw = sPageT

        defPrinter = Me.defPrinterName.Text
        defDevice = curDevice

        ' For Print and Excel the printer name is searched for the three PDF-related words; Excel
        ' also searches the paper text for them.
        If (curDevice = 1) Or
            (curDevice = 3) Then
            If (InStr(1, defPrinter, "acrobat", vbTextCompare) > 0 Or
                InStr(1, defPrinter, "Adobe", vbTextCompare) > 0 Or
                InStr(1, defPrinter, "PDF", vbTextCompare) > 0) Then
                PDFMark = 1
            End If
        End If
        Select Case curDevice
            Case prtDevice.Screen
                ' Preview refresh interval: the rvwPage value when positive, otherwise 3.
                sPageRvw = 3
                If Val(Me.rvwPage.Value) > 0 Then
                    sPageRvw = Val(Me.rvwPage.Value)
                End If
            Case prtDevice.Excel
                If (InStr(1, consvTxt, "acrobat", vbTextCompare) > 0 Or
                InStr(1, consvTxt, "Adobe", vbTextCompare) > 0 Or
                InStr(1, consvTxt, "PDF", vbTextCompare) > 0) Then
                    PDFMark = 1
                End If
        End Select
        Return curDevice
    End Function

    ''' <summary>
    ''' Decodes lDevice: the tens digit picks the paper and the units digit the orientation, 0 or 1
    ''' for portrait and anything else landscape. For example 32 gives B5 landscape and 100 gives
    ''' 特定格式 portrait; a tens value above 10 leaves the paper name unset.
    ''' </summary>
    Public Function PrintStart(lShowMk As Integer, lPrintid As String, lDevice As Integer) As Integer
        Dim lPaperSize As String, lLandscape As Boolean
        Dim j1 As Double = Int(lDevice / 10)
        Select Case j1
            Case 0, 1
                lPaperSize = "A4"
            Case 2
                lPaperSize = "B4"
            Case 3
                lPaperSize = "B5"
            Case 4
                lPaperSize = "Letter"
            Case 5
                lPaperSize = "LGL"
            Case 6
                lPaperSize = "A5"
            Case 7
                lPaperSize = "C5"
            Case 8
                lPaperSize = "16開"
            Case 9
                lPaperSize = "A3"
            Case 10
                lPaperSize = "特定格式"
        End Select

        Select Case lDevice Mod 10
            Case 0, 1
                lLandscape = False
            Case Else
                lLandscape = True
        End Select
        Return Me.PrintInit(lShowMk, lPrintid, lLandscape, lPaperSize)
    End Function

    ''' <summary>
    ''' Resets the job: scale, counters, the record list, the per-page arrays and the page window
    ''' parsed from pageList. It must run before anything is recorded, and calling it later discards
    ''' what was recorded, which PdfCopy does after printing.
    ''' </summary>
    Public Sub printInitParm()
        sProcPage = 0
        sProcIdx = 0
        ' A PSIZE assignment overrides the scale box.
        If Val(getCmdAssign("PSIZE")) > 0 Then
            fgSizeRt.Text = Format(getCmdAssign("PSIZE"), "")
        End If
        ' Scale is the fgSizeRt percent times the gSizeDefRt percent, with 0 or a non-number
        ' falling back to 100%; 90 and 100 give 0.9, and sPrtRate becomes 14.4 / 0.9 = 16.
        gSizeRt = Val(fgSizeRt.Text) / 100
        If gSizeRt = 0 Then
            gSizeRt = 1
        End If

        If gSizeDefRt = 0 Then
            gSizeDefRt = 100
        End If
        gSizeRt = gSizeRt * gSizeDefRt / 100
        comSizeRt = gSizeRt

        sTwipRtx2 = sTwipRtx / sPrtRate

        sPrtRate = 14.4 / gSizeRt
        sPage = 1
        sRealPage = 1
        sPageF = 0 : sPageT = 0
        slCnt = 0
        sPagelCnt = 0
        sPageTCnt = 0
        sIntFlag = ""
        gPrintMsg = ""
        gPrtCnt = 0
        gPrtMax = 0
        sProcIdx = 0
        sPageRangeCnt = 0
        gPrtObj.Clear()
        ' Per-page arrays start with slots 0 to 10; checkPageFile grows them to sPage + 10
        ' whenever sPage is a multiple of 10.
        ReDim sPageFile(10)
        ReDim sPageLand(10)
        ReDim sPageHeight(10)
        ReDim sPageWidth(10)
        ReDim sPageRange(5, 2)

        If Len(sPageHead) = 0 Then
            sPageHead = getRandom(3)
        End If
        sPageHeadCnt = 0
        ' Page 1 uses sPageHead as its file name; later pages are named at each break in
        ' print(lFmtIdx, lFeed).
        sPageFile(1) = sPageHead
        ' Align offsets are converted from TwipUnit steps to drawing units with the sPrtRate just
        ' computed.
        sPageAlignTop = Val(alignTop.Text) * TwipUnit / sPrtRate
        sPageAlignLeft = Val(alignLeft.Text) * TwipUnit / sPrtRate

        Dim i As Integer, s() As String, t() As String
        Dim j As Integer, itmcnt As Integer

        Dim minP As Integer, maxP As Integer
        Dim pg1 As Integer, pg2 As Integer
        ' pageList is a comma list of pages or ranges: "1-3,5" gives rows (1,3) and (5,5) and the
        ' window 1 to 5, a single number fills both columns, and "-4" gives (0,4) with the window
        ' start of 0 raised to 1 below.
        s = Split(pageList.Text, ",")
        For i = 0 To s.Length - 1
            If Len(Trim(s(i))) > 0 Then
                sPageRangeCnt = sPageRangeCnt + 1
                ' Rows are 1-based, so every fifth entry rebuilds the array with five more rows;
                ' the flat Array.Copy lands each row in place only because the column count stays
                ' 3.
                If (sPageRangeCnt Mod 5 = 0) Then
                    ' Preserve may only grow the last dimension, so the ranges are copied over.
                    Dim lRanges As Array = sPageRange
                    ReDim sPageRange(sPageRangeCnt + 5, 2)
                    Array.Copy(lRanges, sPageRange, lRanges.Length)
                End If
                t = Split(s(i), "-")
                If t.Length > 0 Then sPageRange(sPageRangeCnt, 0) = Val(t(0))
                If t.Length > 1 Then sPageRange(sPageRangeCnt, 1) = Val(t(1))
                If sPageRange(sPageRangeCnt, 1) = 0 Then sPageRange(sPageRangeCnt, 1) = sPageRange(sPageRangeCnt, 0)
                If sPageRange(sPageRangeCnt, 0) > 0 Then
                    If sPageRange(sPageRangeCnt, 0) < minP Or minP = 0 Then
                        minP = sPageRange(sPageRangeCnt, 0)
                    End If
                End If
                If sPageRange(sPageRangeCnt, 1) > 0 Then
                    If sPageRange(sPageRangeCnt, 1) > maxP Then
                        maxP = sPageRange(sPageRangeCnt, 1)
                    End If
                End If
            End If
        Next
        ' The window is taken from the ranges only when some range has a positive end.
        If maxP > 0 Then
            sPageF = minP
            sPageT = maxP
        End If


        sPageList = ""
        ' Normalises the window: nothing given means 1 to 32767, a missing start becomes 1, a
        ' missing end copies the start, and a reversed pair is swapped.
        If sPageF = 0 And sPageT = 0 Then
            sPageF = 1 : sPageT = 32767
        ElseIf sPageF = 0 Then
            sPageF = 1
        ElseIf sPageT = 0 Then
            sPageT = sPageF
        ElseIf sPageF > sPageT Then
            j = sPageF
            sPageF = sPageT
            sPageT = j
        End If
    End Sub

    Public Sub setParm(lParm As String)
        prtParm = lParm
    End Sub

    ''' <summary>
    ''' After the page-setup dialog, setPrinterName copies its choices into PrintDoc and the combos.
    ''' </summary>
    Private Sub cmdPrtSetup_Click(sender As System.Object, e As System.EventArgs) Handles cmdPrtSetup.Click
        Me.PrtSetup.ShowDialog()
        setPrinterName()
    End Sub

    Private Sub cmdPrinter_Click(sender As System.Object, e As System.EventArgs)
        Me.PrintDialog1.ShowDialog()
        setPrinterName()
    End Sub

    ''' <summary>
    ''' With a prtmsg assignment the user must confirm first; answering No returns with curDevice
    ''' unchanged and the form still shown.
    ''' </summary>
    Private Sub cmdPrint_Click(sender As System.Object, e As System.EventArgs) Handles cmdPrint.Click
        If Val(getCmdAssign("prtmsg")) > 0 Then
            Dim mp As Integer = MsgBox("是否確定列印報表?", vbYesNo)
            If mp <> vbYes Then Exit Sub
        End If
        curDevice = 1
        comCurDevice = curDevice
        Me.setPrinterName()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The preview choice also saves the preview interval and output folder when they differ from
    ''' the stored ones.
    ''' </summary>
    Private Sub cmdPrview_Click(sender As System.Object, e As System.EventArgs) Handles cmdPrview.Click
        curDevice = prtDevice.Screen
        comCurDevice = curDevice
        Me.Hide()
        If Val(getValue(getPgmValue(6, "printer", "rvwPage"))) <> Val(rvwPage.Value) OrElse
            getPgmValue(6, "printer", "outpath") <> outPath.Text Then
            setPrintParm()
        End If

    End Sub
    Private Sub cmdJpg_Click(sender As System.Object, e As System.EventArgs) Handles cmdJpg.Click
        curDevice = prtDevice.Jpg
        comCurDevice = curDevice
        Me.Hide()
    End Sub

    Private Sub cmdXls_Click(sender As System.Object, e As System.EventArgs)
        curDevice = prtDevice.Excel
        comCurDevice = curDevice
        Me.Hide()
    End Sub

    ''' <summary>
    ''' CSV also sets the shared genCsvMk flag, which a showing PrintInit clears again.
    ''' </summary>
    Private Sub cmdcsv_Click(sender As System.Object, e As System.EventArgs) Handles cmdCsv.Click
        curDevice = prtDevice.Csv
        comCurDevice = curDevice
        genCsvMk = 1
        Me.Hide()
    End Sub

    ''' <summary>
    ''' ODS uses the Excel device, with genODSMk set to 1, the value comExcel reads.
    ''' </summary>
    Private Sub cmdODS_Click(sender As System.Object, e As System.EventArgs) Handles cmdODS.Click
        curDevice = prtDevice.Excel
        comCurDevice = curDevice
        genODSMk = 1
        Me.Hide()
    End Sub

    Private Sub cmdXls_Click_1(sender As System.Object, e As System.EventArgs) Handles cmdXls.Click
        curDevice = prtDevice.Excel
        comCurDevice = curDevice
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Cancel stores 9 in curDevice; print() has no branch for 9, so nothing is output.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        curDevice = prtDevice.Cancel
        comCurDevice = curDevice
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Copies the page-setup dialog's settings into PrintDoc and the combos, adds the orientation
    ''' suffix except under program sd4000r, and publishes PrintDoc, the printer name and curDevice
    ''' in PrintDefDoc, defPrinter and defDevice.
    ''' </summary>
    Public Sub setPrinterName()
        Me.PrintDoc.DefaultPageSettings = Me.PrtSetup.PageSettings
        Me.defPrinterName.Text = Me.PrtSetup.PrinterSettings.PrinterName
        Me.defPaperName.Text = Me.PrtSetup.PageSettings.PaperSize.PaperName
        defPrinter = Me.defPrinterName.Text
        defDevice = curDevice
        PrintDefDoc = Me.PrintDoc
        PrintDefDoc.DocumentName = sPageHead
        Select Case LCase(gPgmId)
            Case "sd4000r"
            Case Else
                If Me.PrtSetup.PageSettings.Landscape Then
                    defPaperName.Text = defPaperName.Text & " (橫印)"
                Else
                    defPaperName.Text = defPaperName.Text & " (直印)"
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Returns the Boolean through Integer conversion, so landscape gives -1 and portrait 0.
    ''' </summary>
    Public Function getLandscape() As Integer
        Return Me.PrtSetup.PageSettings.Landscape
    End Function

    ''' <summary>
    ''' Parses GPrt(lIdx).orgFormat into column items. Outside an item spaces are skipped; a quote
    ''' opens a value field of format characters, and any other character opens a constant text that
    ''' runs until "|", "}" or a quote, which opens a field straight after it. For "Name:'#####'"
    ''' the constant "Name:" sits at column 1 with length 5 and the field has format "#####" at
    ''' column 7 with length 5.
    ''' </summary>
    Public Sub prtDeFormat(lIdx As Integer)
        On Error GoTo L0
        Dim xj As Integer, curStr As String, mOrgStr As String
        Dim j As Integer, txtMk As String, spcChar As String, varCnt As Integer, cstCnt As Integer, varMk As Integer
        Dim varStart As Single, varLength As Single, cstMk As Integer, spcCnt As Integer, cstStart As Integer
        Dim prtDef As prtDefcls

        prtDef = GPrt(lIdx)
        ReDim prtDef.varDef(10)
        ReDim prtDef.cstDef(10)
        prtDef.varCnt = 0
        prtDef.cstCnt = 0

        curStr = ""
        txtMk = " "
        cstCnt = 0
        varCnt = 0
        varLength = 0
        varStart = 0

        spcCnt = 0
        cstStart = 0

        For j = 1 To Len(prtDef.orgFormat)
            spcChar = Mid(prtDef.orgFormat, j, 1)
            Select Case txtMk

                Case " ", ""
                    Select Case spcChar
                        Case " "
                            Continue For
                        Case "'"
                            txtMk = "F"
                            curStr = ""
                            varLength = 0
                            varStart = j + 1 + spcCnt
                            varCnt = varCnt + 1
                            ReDim Preserve prtDef.varDef(varCnt)
                            prtDef.varDef(varCnt) = New PrtDefItem
                            prtDef.varCnt = varCnt
                        Case Else
                            curStr = ""
                            varLength = 1
                            txtMk = "C"
                            varStart = j + spcCnt
                            curStr = spcChar
                            cstCnt = cstCnt + 1
                            ' A character whose Asc value is negative counts as two columns and
                            ' shifts every later position one column right through spcCnt; one
                            ' whose Asc value is above 127 takes the following character into the
                            ' same item, counting both.
                            If Asc(spcChar) < 0 Then
                                varLength += 1
                                spcCnt = spcCnt + 1
                            ElseIf Asc(spcChar) > 127 Then
                                j = j + 1
                                varLength += 1
                                curStr = curStr & Mid(prtDef.orgFormat, j, 1)
                            End If
                            ReDim Preserve prtDef.cstDef(cstCnt)
                            prtDef.cstDef(cstCnt) = New PrtDefItem

                    End Select
                Case "F"
                    Select Case spcChar
                        Case "#", ".", ",", "%", "/", "+", "-", "$",
                                 "0", "#", "c", "d", "w", "m", "g", "y",
                                 "s", "t", "@", "&", ">", "<", "!", "^", ":"
                            curStr = curStr & spcChar
                            varLength += 1

                        Case "'"
                            prtDef.varDef(varCnt).format = RTrim(curStr)
                            prtDef.varDef(varCnt).len = varLength
                            prtDef.varDef(varCnt).pos = varStart

                            varStart = j + 1 + spcCnt
                            curStr = ""
                            varLength = 0

                            ' Two fields may share a quote: in '###'##' the middle quote ends the
                            ' first field and the next "#" starts the second at the column after
                            ' it.
                            Select Case Mid(prtDef.orgFormat, j + 1, 1)
                                Case "#", ".", ",", "%", "/", "+", "-", "$",
                                    "0", "#", "c", "d", "w", "m", "g", "y",
                                    "s", "t", "@", "&", ">", "<", "!", "^", ":"
                                    varCnt = varCnt + 1
                                    varStart = j + 1 + spcCnt
                                    ReDim Preserve prtDef.varDef(varCnt)
                                    prtDef.varDef(varCnt) = New PrtDefItem
                                Case Else
                                    txtMk = " "
                            End Select
                        Case Else
                            ' An unknown character inside a field is reported with the format
                            ' index and character position and left out of the field; parsing goes
                            ' on.
                            sysStdMsg("E000", "Char Not Format Reserved Word, Pls Check! ( " & Str(lIdx) & ":" & Str(j) & " )")
                    End Select
                Case "C"
                    Select Case spcChar
                        ' "|" and "}" only end a constant; they are neither kept nor counted.
                        Case "|", "}"
                            prtDef.cstDef(cstCnt).text = RTrim(curStr)
                            prtDef.cstDef(cstCnt).len = varLength
                            prtDef.cstDef(cstCnt).pos = varStart

                            curStr = ""
                            varLength = 0
                            txtMk = " "
                        Case "'"
                            prtDef.cstDef(cstCnt).len = varLength
                            prtDef.cstDef(cstCnt).pos = varStart
                            prtDef.cstDef(cstCnt).text = RTrim(curStr)

                            curStr = ""
                            varLength = 0

                            txtMk = "F"

                            varStart = j + 1 + spcCnt
                            varCnt = varCnt + 1
                            ReDim Preserve prtDef.varDef(varCnt)
                            prtDef.varDef(varCnt) = New PrtDefItem

                        Case Else
                            curStr = curStr & spcChar
                            varLength += 1

                            If Asc(spcChar) < 0 Then
                                varLength += 1
                                spcCnt = spcCnt + 1
                            ElseIf Asc(spcChar) > 127 Then
                                j = j + 1
                                varLength += 1
                                curStr = curStr & Mid(prtDef.orgFormat, j, 1)
                            End If
                    End Select
            End Select
        Next
        ' An item still open at the end of the string is closed here; a field whose format holds
        ' 00/00/00 gets one extra column.
        Select Case txtMk
            Case "F"
                prtDef.varDef(varCnt).format = RTrim(curStr)
                prtDef.varDef(varCnt).len = varLength
                prtDef.varDef(varCnt).pos = varStart

                If InStr(curStr, "00/00/00") > 0 Then
                    prtDef.varDef(varCnt).len = prtDef.varDef(varCnt).len + 1
                End If
            Case "C"
                prtDef.cstDef(cstCnt).text = RTrim(curStr)
                prtDef.cstDef(cstCnt).len = varLength
                prtDef.cstDef(cstCnt).pos = varStart

        End Select
        prtDef.cstCnt = cstCnt
        prtDef.varCnt = varCnt
        ' Every item starts at gPrtSize; setItemSize must follow this parse to change it.
        For j = 1 To cstCnt
            prtDef.cstDef(j).size = gPrtSize
        Next
        For j = 1 To varCnt
            prtDef.varDef(j).size = gPrtSize
        Next
        prtDef = Nothing
        Exit Sub
' Any runtime error is reported and parsing resumes at the next statement.
L0:
        sysStdMsg("E000", Err.Description)
        Resume Next
    End Sub
    Public Sub setDefSize(lSize As Single)
        gPrtSize = lSize
    End Sub
    Public Function getLine() As Single
        Return slCnt
    End Function
    ''' <summary>
    ''' Position after lFeed more lines, in slCnt units, without moving slCnt.
    ''' </summary>
    Public Function getLine(lFeed As Single) As Single
        Return slCnt + lFeed * sLineRt
    End Function
    Public Function getPerLine(lFeed As Single) As Single
        Return lFeed * sLineRt
    End Function

    ''' <summary>
    ''' Last usable line position in slCnt units: page height over sDefLine2 less lFeed + 3 line
    ''' pitches. For a page 1169 high at 100% and 12 points, 1169 / 11.46 ≈ 102.0, and lFeed 0
    ''' leaves about 102.0 − 4.4 = 97.7.
    ''' </summary>
    Public Function getPageMax(lFeed As Single) As Single
        Return gPageMax / sDefLine2 - (lFeed + 3) * sLineRt
    End Function
    ''' <summary>
    ''' Moves slCnt to the position getPageMax(lFeed) returns, leaving lFeed + 3 line pitches free
    ''' at the page bottom.
    ''' </summary>
    Public Sub setBotLine(lFeed As Single)
        Dim i1 As Single
        i1 = gPageMax / sDefLine2 - (lFeed + 3) * sLineRt
        If slCnt > i1 Then
            slCnt += sLineRt
        Else
            slCnt = gPageMax / sDefLine2 - (lFeed + 3) * sLineRt
        End If
        slCnt = gPageMax / sDefLine2 - (lFeed + 3) * sLineRt
    End Sub
    ''' <summary>
    ''' Returns -1 when lLine more lines plus a 3-line reserve would reach the page height, else 0;
    ''' slCnt units times sDefLine2 give drawing units. At 12 points and 100%, slCnt 90 and lLine 1
    ''' give (90 + 4 × 1.45) × 11.46 ≈ 1098, under a 1169 page, so 0.
    ''' </summary>
    Public Function getBreak(lLine As Single) As Integer
        If ((slCnt + (lLine + 3) * sLineRt) * sDefLine2 >= gPrtHeight) Then
            Return -1
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Finishes the job by sending the recorded pages to curDevice: the printer through PrintDoc, a
    ''' modal showPreView(2), or JPEG files. The scale is read again from fgSizeRt, so a change made
    ''' in the dialog after PrintInit still applies; with no recorded page it does nothing.
    ''' </summary>
    Public Sub print()
        Dim pageMsg As String
        ' Rendering restarts from the first page and the first record.
        sProcPage = 0
        sProcIdx = 0
        ' A preview leaves its print controller on PrintDoc, and Mono's preview control keeps one it
        ' finds there: a later new preview then got no pages and a print went to that preview.
        PrintDoc.PrintController = New System.Drawing.Printing.StandardPrintController
        ' For a preview, a last page with no rows since the final break is not counted.
        If sPagelCnt = 0 AndAlso curDevice = prtDevice.Screen Then
            sRealPage = sRealPage - 1
        End If
        If sRealPage > 0 Then
            pageMsg = prtId & " 報表"
            gSizeRt = Val(fgSizeRt.Text) / 100
            If gSizeRt = 0 Then
                gSizeRt = 1
            End If

            If gSizeDefRt = 0 Then
                gSizeDefRt = 100
            End If
            gSizeRt = gSizeRt * gSizeDefRt / 100
            comSizeRt = gSizeRt

            sPrtRate = 14.4 / gSizeRt
            sTwipRtx2 = sTwipRtx / sPrtRate
            ' Excel, Html and Word only add their name to the message here.
            Select Case curDevice
                Case (prtDevice.Print)
                    pageMsg = pageMsg & "列印(" & defPaperName.Text & "/" & defPrinterName.Text & ")"
                    PrintDoc.DocumentName = sPageHead
                    PrintDoc.Print()
                Case (prtDevice.Screen)
                    pageMsg = pageMsg & "預覽"
                    showPreView(2)
                Case prtDevice.Jpg
                    genJpgFile()
                Case (prtDevice.Excel)
                    pageMsg = pageMsg & "XLS"
                Case prtDevice.Html
                    pageMsg = pageMsg & "HTML"
                Case prtDevice.Word
                    pageMsg = pageMsg & "Word"
            End Select
            pageMsg = pageMsg & " (頁數:" & Format(sRealPage, "#,##0") & ")"
        End If
    End Sub
    ''' <summary>
    ''' Emits one row. lFeed from -900 to 900 moves that many lines, negative moving up, before the
    ''' row is placed; larger values up to 999 mark a page break, and lFmtIdx 0 feeds without a row.
    ''' On pages outside the requested window, or while sUnPrint is set, only positions and page
    ''' numbers advance, and once sPage passes sPageT it sets sIntFlag to E and returns.
    ''' </summary>
    Public Sub print(lFmtIdx As Integer, lFeed As Single)
        Dim j As Integer
        If (checkNoPage() <> 0) OrElse sUnPrint Then
            Select Case lFeed
                Case -900 To 900
                    slCnt += lFeed * sLineRt
                Case 900 To 999
                    checkPageFile()
                    sPageLand(sPage) = Me.PrintDoc.DefaultPageSettings.Landscape
                    ' Under program sd4000r a break always advances the page, even when nothing
                    ' was fed on it.
                    If gPgmId = "sd4000r" Then slCnt = 1
                    If slCnt > 0 Then
                        slCnt = 0 : sPagelCnt = 0
                        sPage = sPage + 1
                    End If
                    stdForm.setDoevent()
            End Select
            If sPage > sPageT Then
                sIntFlag = "E" : Exit Sub
            End If
        Else
            Select Case lFeed
                ' A break on a page with nothing fed (slCnt 0) is ignored, so repeated breaks give
                ' no blank pages.
                Case 900 To 999 '換頁
                    If slCnt > 0 Then
                        checkPageFile()
                        sPageLand(sPage) = Me.PrintDoc.DefaultPageSettings.Landscape
                        Select Case curDevice
                            Case (prtDevice.Screen)
                                ' While previewing, every sPageRvw-th page refreshes the preview,
                                ' and the label shows the running total.
                                If sPage Mod sPageRvw = 0 Then
                                    showPreView(1)
                                End If
                                Me.PrtPreview.PrintTotPage.Text = "總頁數:" & Format(sRealPage, "#0")
                        End Select
                        ' Both page counters advance; the checkPageFile call after it grows the
                        ' arrays when sPage is a multiple of 10.
                        sPage = sPage + 1 : sRealPage = sRealPage + 1
                        slCnt = 0 : sPagelCnt = 0
                        checkPageFile()
                        ' File names: sPageFile(1) is sPageHead, and each next page whose previous
                        ' name contains sPageHead without its last character gets the run count
                        ' appended through getPageId, so page 2 gets getPageId(1) and page 3
                        ' getPageId(2).
                        If sRealPage > 1 Then
                            If InStr(sPageFile(sRealPage - 1), _
                                        Mid(sPageHead, 1, Len(sPageHead) - 1), _
                                        vbTextCompare) > 0 Then
                                sPageHeadCnt = sPageHeadCnt + 1
                            Else
                                sPageHeadCnt = 0
                            End If
                        End If
                        sPageFile(sRealPage) = sPageHead
                        If sPageHeadCnt > 0 Then
                            sPageFile(sRealPage) = sPageFile(sRealPage) & getPageId(sPageHeadCnt)
                        End If
                    End If
                Case Else
            End Select
            Select Case lFeed
                Case -900 To 900
                    sPagelCnt = sPagelCnt + 1
                    ' sTwipY is the twip position after the feed and equals the new slCnt ×
                    ' sDefLine, because sLineRt = sTwipRty / sDefLine; slCnt 10 and lFeed 1 at 12
                    ' points give 1650 + 240 = 1890 twips.
                    sTwipY = slCnt * sDefLine + lFeed * sTwipRty
                    slCnt += lFeed * sLineRt
                    If lFmtIdx Then
                        setPrtObjArray(gPrtCnt + GPrt(lFmtIdx).cstCnt + GPrt(lFmtIdx).varCnt)
                        With GPrt(lFmtIdx)
                            ' Constants go through setPrintItem as kind 1 and value fields as kind
                            ' 2; only kind 2 takes a default alignment from the format when none
                            ' was set.
                            For j = 1 To .cstCnt
                                setPrintItem(prtType.Text, .cstDef(j))
                            Next
                            For j = 1 To .varCnt
                                setPrintItem(2, .varDef(j))
                            Next
                        End With
                    End If

                Case Is >= 900
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Keeps sRealPage no higher than sPage and grows the four per-page arrays to indexes 0 through
    ''' sPage + 10 whenever sPage is a multiple of 10; it runs before the counters move, so the slot
    ''' for the page about to start exists.
    ''' </summary>
    Public Sub checkPageFile()
        Dim i As Integer
        i = sPage
        If i < sRealPage Then

            sRealPage = i
        End If
        If i Mod 10 = 0 Then
            ReDim Preserve sPageFile(i + 10)
            ReDim Preserve sPageLand(i + 10)
            ReDim Preserve sPageHeight(i + 10)
            ReDim Preserve sPageWidth(i + 10)
        End If
    End Sub

    Public Sub setPrtObjArray(lMax As Integer)
    End Sub

    ''' <summary>
    ''' Switches setPrintItem to draw straight onto lGrp instead of recording, and changes the
    ''' scales so setPrintItemPlus divides line pitches by 15 and setPrintTextPlus multiplies box
    ''' offsets by 1.
    ''' </summary>
    Public Sub setGraphic(lGrp As Graphics)
        defGrp = lGrp
        defGrpMark = 1
        defGrpBase = 15
        defGrpBase2 = 1
    End Sub

    Public Sub unSetGraphic()
        defGrp = Nothing
        defGrpMark = 0
        defGrpBase = 1
        defGrpBase2 = 15
    End Sub
    ''' <summary>
    ''' Places a possibly multi-line text in a box: comText splits it into lines, lZeroMk picks
    ''' alignment and vertical placement, and setPrintItemPlus outputs the chosen line ranges.
    ''' lLeft2, lTop2 and lSWidth are DotUnit steps and lHeight TwipUnit steps. lZeroMk above -90
    ''' takes the simple top-down path; -90 and below use the thousands digit as horizontal kind and
    ''' the rest as vertical mode.
    ''' </summary>
    Public Sub setPrintTextPlus(lSouText As String, lZeroMk As Integer, lLeft2 As Double, lTop2 As Double, lSWidth As Double, lHeight As Double, lFont As String, lSize As Single, lBold As Integer, lULine As Integer, lItalic As Integer, lColor As Double)
        Dim souLine As String = lSouText, prtFont As String = lFont, prtSize As Single = lSize, prtBold As Integer = lBold, prtULine As Integer = lULine, prtItalic As Integer = lItalic, prtColor As Long = lColor
        Dim lZeroMk2 As Long = lZeroMk, outRow As Integer, chkChin As Integer, txtWidth As Single, curWidth As Double, i1 As Integer, j As Integer
        Dim txtGrpCnt As Integer, txtGrpHeight As Double, souTwip As Double, txtHeight As Double, texth As Double
        Dim prntPos2 As Double, prntPos3 As Double, prtPos As Double, posRt As Double
        Dim chkOutfmt As Integer
        Dim outColor As String
        Dim minColor As Single
        Dim formRate As Double
        Dim maxWidth As Single
        Dim maxChkMk As Integer = 0
        Dim souItem() As String
        Dim FormX2 As Single = lSWidth
        Dim str As String
        Dim FormX As Double
        Dim FormY As Double
        Dim tyu As Double
        Dim outFrom As Integer
        Dim outTo As Integer
        Dim defFrom As Integer
        chkOutfmt = 0
        Dim txtLineWidth As Integer = 0
        Dim colPos As Integer = 1

        If Len(souLine) = 0 Then
            Exit Sub
        End If

        str = souLine
        txtWidth = 0
        Dim txtHeight2 As Single
        ' A ^^^ marker is removed and makes the box at least as wide as the text; on the simple
        ' path such text is centered in that box.
        If InStr(str, "^^^", vbTextCompare) > 0 Then
            chkOutfmt = 1
            str = Trim(getReplace(str, "^^^", ""))
            txtWidth = comPrinter.getTextWidth(str, lFont, lSize, lBold) / DotUnit
            If FormX2 < txtWidth Then FormX2 = txtWidth
        End If

        souTwip = lSize * 10
        txtGrpCnt = 0

        ' lZeroMk at or below -10000 asks for wrapping: 10000 is taken off, and the wrap width
        ' passed to comText is twice the box width divided by the width of "A".
        If lZeroMk <= -10000 Then
            lZeroMk = lZeroMk + 10000
            posRt = FormX2 * DotUnit / comPrinter.getTextWidth("A", lFont, lSize, lBold)
            txtLineWidth = posRt * 2
        End If

        ' comText buffer 5 holds the split lines, copied into souItem(1) to souItem(txtGrpCnt).
        comText.textStart(5, str, txtLineWidth, 0)
        ReDim souItem(comText.textGetTotLine(5) + 1)
        Do While comText.textGet(5)
            txtGrpCnt += 1
            souItem(txtGrpCnt) = comText.gTextObj(5).curText
        Loop
        txtHeight = 0

        If (lZeroMk = -30 And lBold) Then
            chkChin = isChinese(str)
        End If

        ' Values from -89 to 4 collapse to 0.
        If lZeroMk < 5 AndAlso lZeroMk > -90 Then
            lZeroMk = 0
        End If
        FormX = lLeft2 : FormY = lTop2

        If lZeroMk > -50 Then
            formRate = 1
            Select Case lZeroMk
                Case 50 To 200
                    formRate = lZeroMk / 100
            End Select
            Select Case chkOutfmt
                Case 1
                    setPrintItemPlus(0, 0, 1, txtGrpCnt, souItem, FormX2, formRate,
                                 CSng(FormX), CSng(FormY), prtFont, prtSize, prtBold,
                                 prtULine, prtItalic, prtColor)
                Case Else
                    setPrintItemPlus(1, 0, 1, txtGrpCnt, souItem, FormX2, formRate,
                                    CSng(FormX), CSng(FormY), prtFont, prtSize, prtBold,
                                    prtULine, prtItalic, prtColor)
            End Select

            Exit Sub
        End If

        ' VB Mod keeps the sign, so lZeroMk -3150 splits into vertical mode -150 and iChin 3, the
        ' horizontal kind handed to setPrintItemPlus (1 left, 2 right, 3 centered).
        Dim lZeroMk2b As Single = lZeroMk Mod 1000
        Dim iChin As Integer = Math.Abs((lZeroMk - lZeroMk2b) / 1000)
        ' txtHeight is the box height in twips and texth the line pitch in box units; at 12 points
        ' souTwip is 240 and texth 2.
        txtHeight = lHeight * TwipUnit

        outFrom = 0
        tyu = FormY
        souTwip = prtSize * 20
        texth = souTwip / TwipUnit
        formRate = 1

        ' More than three lines that overflow the box are squeezed: a 1200-twip box with six
        ' 240-twip lines gives formRate 1200 / 1440 ≈ 0.83.
        If txtHeight < souTwip * txtGrpCnt AndAlso txtGrpCnt > 3 Then
            formRate = txtHeight / (souTwip * txtGrpCnt)
        End If

        Select Case lZeroMk2b
            ' -149 to -100 centers the block: lHeight 10 with three 12-point lines gives (10 − 6)
            ' / 2 = 2 box units, 30 FormY units at the default defGrpBase2.
            Case -149 To -100
                FormY = FormY + (lHeight - texth * txtGrpCnt) / 2 * defGrpBase2
                outFrom = 1
                outTo = txtGrpCnt

            ' -199 to -150 spreads the lines evenly, each taking lHeight / (n + 1), with the first
            ' half a step down.
            Case -199 To -150
                texth = lHeight / (txtGrpCnt + 1)
                outFrom = 1
                outTo = txtGrpCnt
                FormY = FormY + texth * 0.5 * defGrpBase2

            ' -899 to -800: a single line is centered on its measured height; several lines are
            ' spaced so the first starts at the top and the last ends at the bottom, each gap
            ' being (box height − last line's height) / (n − 1).
            Case -899 To -800 '標準字
                txtHeight2 = comPrinter.getTextHeight(souItem(txtGrpCnt), prtFont, prtSize, prtBold)
                If (txtGrpCnt <= 1) Then
                    texth = 1
                    FormY = FormY + (txtHeight - txtHeight2) / 2 * defGrpBase2 / TwipUnit
                    formRate = txtHeight / souTwip
                Else
                    texth = (txtHeight - txtHeight2) / (txtGrpCnt - 1)
                    FormY = FormY
                    formRate = (txtHeight - txtHeight2) / (souTwip * (txtGrpCnt - 1))
                End If
                outFrom = 1
                outTo = txtGrpCnt

            ' -299 to -200 outputs nothing in the first pass; the second pass below places all
            ' lines against the box bottom.
            Case -299 To -200
                outFrom = 0 : outTo = 0

            Case -799 To -400 '前後置

                maxChkMk = 0
                If InStr(str, "$%", vbTextCompare) > 0 Then
                    i1 = txtGrpCnt
                    For j = 1 To i1
                        If InStr(souItem(j), "$%", vbTextCompare) > 0 Then
                            maxChkMk = j
                            souItem(j) = getReplace(souItem(j), "$%", "")
                            Exit For
                        End If
                    Next
                Else
                    i1 = txtGrpCnt
                    For j = 1 To i1
                        If Len(souItem(j)) > 0 Then

                            chkChin = isChinese(souItem(j))
                            If chkChin <> 1 Then
                                maxChkMk = j
                                Exit For
                            End If
                        End If
                    Next
                End If

                If maxChkMk = 0 Then
                    outFrom = 1 : outTo = txtGrpCnt
                ElseIf maxChkMk = 1 Then
                    outFrom = 0 : outTo = 0
                Else
                    outFrom = 1 : outTo = maxChkMk - 1
                End If
                FormY = tyu
                ' -799 to -600 center the front block in the upper half; -599 to -500 make it end
                ' half a line above the middle.
                Select Case lZeroMk2b
                    Case -799 To -600
                        If lHeight / 2 > texth * outTo Then
                            FormY = FormY + (lHeight / 2 - (texth * outTo)) / 2 * defGrpBase2
                        End If
                    Case -599 To -500
                        If lHeight / 2 > texth * outTo Then
                            FormY = FormY + (lHeight / 2 - (texth * (outTo + 0.5))) * defGrpBase2
                        End If
                End Select
            Case Else
                outFrom = 1 : outTo = txtGrpCnt
        End Select

        ' First pass: outputs the front or full block chosen above.
        If outFrom > 0 Then
            setPrintItemPlus(iChin, lZeroMk, outFrom, outTo, souItem, FormX2, formRate,
                       CSng(FormX), CSng(FormY), prtFont, prtSize, prtBold,
                       prtULine, prtItalic, prtColor)
        End If
        ' Second pass: only the bottom mode -299 to -200 and the split modes output again, the
        ' bottom mode with all lines and the split modes with the back block.
        Select Case lZeroMk2b
            Case -199 To -100 '上中下對齊
                outFrom = 0
            Case -299 To -200
                outFrom = 1
                outTo = txtGrpCnt
                FormY = tyu + (lHeight - ((outTo - outFrom + 1) * texth * formRate)) * defGrpBase2

            Case -399 To -300
                outFrom = 0
            ' The back block sits against the bottom unless that would overlap the front lines, in
            ' which case it follows right after them; -799 to -600 instead center it in the lower
            ' half.
            Case -799 To -400 '前中後對齊
                If maxChkMk > 0 Then outFrom = maxChkMk : outTo = txtGrpCnt Else outFrom = 0
                If lHeight - ((outTo - outFrom + 1) * texth) < ((outFrom - 1) * texth) Then
                    FormY = tyu + ((outFrom - 1) * texth * defGrpBase2)
                Else
                    FormY = tyu + (lHeight - ((outTo - outFrom + 1) * texth * formRate)) * defGrpBase2
                End If
                Select Case lZeroMk2b
                    Case -799 To -600
                        If lHeight / 2 > (texth * (outTo - outFrom + 1)) Then
                            FormY = tyu + (lHeight - ((outTo - outFrom + 1) * texth) -
                                    ((lHeight / 2 - (texth * (outTo - outFrom + 1))) / 2)) * defGrpBase2
                        End If
                    Case -599 To -500

                        FormY = tyu + ((txtHeight / 2) + (texth * 0.5)) * defGrpBase2
                End Select
            Case Else
                outFrom = 0 '左右上下
        End Select


        If outFrom > 0 Then setPrintItemPlus(iChin, lZeroMk, outFrom, outTo, souItem, FormX2, formRate,
                CSng(FormX), CSng(FormY), prtFont, prtSize, prtBold,
                prtULine, prtItalic, prtColor)

    End Sub
    ''' <summary>
    ''' Outputs lines lOFrom to lOTo of lText in two passes. The first, in order, keeps the base
    ''' font per line and measures each line; the second, in reverse order, computes the left offset
    ''' from the kind (1 left, 2 right, 3 centered, others centered with a padding allowance) and
    ''' passes the text to setPrintItem. Inline &lt;A ...&gt; tags change font, size, style, color,
    ''' offsets or kind for the text after them.
    ''' </summary>
    Public Sub setPrintItemPlus(lOKind As Integer, lLineHeight As Integer, lOFrom As Integer, lOTo As Integer, lText() As String, lOWidth As Double, lrate As Double, lOFormX2 As Single, lOFormY2 As Single, lFont As String, lSize As Single, lBold As Integer, lULine As Integer, lItalic As Integer, lColor As Single)
        'MaxWidth = 間隔寬度
        Dim rLeft As Double
        Dim i, j, outKind As Integer, outFrom As Integer, outTo As Integer, defFrom As Integer
        Dim ptn As Integer, lFont2 As String, lSize2 As Single, lBold2 As Integer, lULine2 As Integer, lItalic2 As Integer, lColor2 As Single
        Dim FormX As Double, FormY As Double
        Dim FormX2 As Double
        Dim FormY2 As Double
        Dim MaxWidth As Single
        Dim lMWidth As Single
        Dim CPosMk As Integer = 0
        Dim EPosMk As Integer = 0
        Dim inputMk As Integer
        Dim msg As String
        Dim outPos As Double()
        Dim outText() As String
        Dim outSize() As Single
        Dim outBold() As Integer
        Dim outULine() As Integer
        Dim outItalic() As Integer
        Dim outColor() As Single
        Dim inPos As Integer
        Dim inText As String
        Dim txtCst As String
        Dim ex1 As Integer = 1
        Dim startPos As Integer
        Dim lMark As Boolean
        Dim csgn As String
        Dim rate As Single = 1
        Dim XPos1, YPos1 As Single
        Dim FormX1 As Double
        Dim FormY1 As Double
        Dim prtMsg As StringBuilder = New StringBuilder
        Dim chk1 As Double
        Dim chk2 As Double
        Dim defLen As Single
        Dim ltxt, chk1b As String, chk2b As Double
        Dim aryj1, aryj2 As Double, aryi, aryx As Integer
        Dim chk3 As Double
        Dim lDefine As Single
        Dim lDefVal As Double
        Dim lRecWidth As Integer
        Dim nchkFlag As Integer

        csgn = "A"

        On Error GoTo L9
        If sTwipRty = 0 Then
            sTwipRty = DotUnit
        End If
        ' sNoCheckNum is set to 1 for the duration of the call and restored at the end.
        nchkFlag = sNoCheckNum
        sNoCheckNum = 1
        rate = 20 * lSize / defGrpBase
        defLen = 10 * lSize / defGrpBase
        prtMsg.Clear()
        csgn = "A"

        ptn = 0
        ' lLineHeight Mod 50 in tenths is an extra point size for non-Chinese text: 3 adds 0.3
        ' points, and since Mod keeps the sign, -3153 takes 0.3 off.
        lMWidth = (lLineHeight Mod 50) * 0.1
        ' Box width and left edge in twips, DotUnit steps times 8.
        MaxWidth = lOWidth * DotUnit

        outKind = lOKind
        lFont2 = lFont
        lSize2 = lSize
        lBold2 = lBold
        lULine2 = lULine
        lItalic2 = lItalic
        lColor2 = lColor
        ' Per-line arrays indexed by line number; outText keeps each line's font name, not its
        ' text.
        ReDim outPos(lOTo + 1)
        ReDim outText(lOTo + 1)
        ReDim outSize(lOTo + 1)
        ReDim outBold(lOTo + 1)
        ReDim outULine(lOTo + 1)
        ReDim outItalic(lOTo + 1)
        ReDim outColor(lOTo + 1)

        Dim prtCstMsg As String
        inputMk = 1 ' 0:getWidth 1:setPrint

        ' Pass 1 (ptn 1) measures in order; pass 2 (ptn 2) outputs from the last line back to the
        ' first.
        For ptn = 1 To 2
            If ptn = 2 Then
                outFrom = lOTo
                outTo = lOFrom
                defFrom = -1
            Else
                outFrom = lOFrom
                outTo = lOTo
                defFrom = 1
            End If
            For i = outFrom To outTo Step defFrom

                FormX2 = lOFormX2 * DotUnit
                FormX1 = FormX2
                ' Line i lies (i − lOFrom) × lrate × rate below the top; at 12 points, rate 240
                ' and lrate 1, the third line is 480 twips down.
                FormY1 = lOFormY2 * DotUnit + (i - lOFrom) * lrate * rate
                If ptn = 1 Then  '字型-EMU相容
                    outText(i) = lFont2
                    outSize(i) = lSize2
                    outBold(i) = lBold2
                    outULine(i) = lULine2
                    outItalic(i) = lItalic2
                    outColor(i) = lColor2
                Else
                    lFont2 = outText(i)
                    lSize2 = outSize(i)
                    lBold2 = outBold(i)
                    lULine2 = outULine(i)
                    lItalic2 = outItalic(i)
                    lColor2 = outColor(i)
                    Select Case outKind
                        Case 1 '置左
                            rLeft = 0
                            startPos = 1
                        Case 2 '置右
                            ' Right alignment: the offset is the room left after the measured
                            ' width.
                            rLeft = MaxWidth - outPos(i)
                            startPos = 2
                        Case 3 '置中
                            startPos = 1
                            ' Centering Chinese text: a single character is centered, and a longer
                            ' line is spread over the full width one character at a time with step
                            ' (MaxWidth − average character width) / (count − 1). MaxWidth 960 and
                            ' four characters measuring 480 give (960 − 120) / 3 = 280, so
                            ' characters start at 0, 280, 560 and 840.
                            Select Case isChinese(lText(i))
                                Case 1
                                    If Len(lText(i)) <= 1 Then
                                        aryi = 1
                                        rLeft = (MaxWidth - outPos(i)) / 2
                                    Else

                                        ' Before spreading, <A ...> tags are cut out, and any RX
                                        ' value they carry shrinks the width by that many twip
                                        ' line pitches.
                                        txtCst = lText(i)
                                        prtMsg.Clear()
                                        Do While InStr(1, txtCst, "<A", vbTextCompare) > 0
                                            chk1 = InStr(1, txtCst, "<A", vbTextCompare)
                                            chk2 = InStr(chk1 + 1, txtCst, ">", vbTextCompare)
                                            If chk1 > 0 AndAlso chk2 > chk1 Then
                                                chk1b = Mid(txtCst, chk1, chk2 - chk1 + 1)
                                                prtMsg.Append(chk1b)
                                                txtCst = getReplace(txtCst, chk1b, "")
                                            Else
                                                Exit Do
                                            End If
                                        Loop
                                        If prtMsg.Length > 0 Then
                                            MaxWidth -= (Val(getCmdItem("RX", prtMsg.ToString)) * sTwipRty)
                                        End If

                                        rLeft = 0
                                        outPos(i) = 0

                                        outPos(i) = comPrinter.getTextWidth(txtCst, lFont2, lSize2, lBold2)
                                        If Len(txtCst) > 1 Then
                                            lDefine = (MaxWidth - (outPos(i) / Len(txtCst))) / (Len(txtCst) - 1)
                                        Else
                                            lDefine = -1
                                        End If

                                        If lDefine < 0 Then
                                            lDefine = 0
                                            rLeft = (MaxWidth - outPos(i)) / 2
                                        End If

                                    End If
                                Case Else
                                    ' Non-Chinese centering widens the box once by 1.5 times the
                                    ' padding measured as 2 × width(c) − width(cc) for the line's
                                    ' first character c; lDefVal keeps the value for later lines.
                                    If lDefVal = 0 Then
                                        chk1b = Mid(lText(i), 1, 1) & Mid(lText(i), 1, 1)
                                        chk1 = comPrinter.getTextWidth(chk1b, lFont2, lSize2, lBold2)
                                        chk1b = Mid(lText(i), 1, 1)
                                        chk2 = comPrinter.getTextWidth(chk1b, lFont2, lSize2, lBold2)
                                        lDefVal = chk2 + chk2 - chk1
                                        MaxWidth = MaxWidth + lDefVal * 1.5
                                    End If
                                    startPos = 3
                                    rLeft = (MaxWidth - outPos(i)) / 2
                            End Select
                        Case Else    '平均數
                            ' Other kinds widen the box once by getRecWidth, the same padding
                            ' allowance cached per font.
                            If lRecWidth = 0 Then
                                lRecWidth = Me.getRecWidth(lFont2, lSize2, lBold2)
                                MaxWidth = MaxWidth + lRecWidth
                            End If
                            rLeft = (MaxWidth - outPos(i)) / 2
                            startPos = 3
                    End Select
                    ' Unless aryi was set by a single centered Chinese character, a line without
                    ' tags keeps offset 0 and setPrintItem aligns it inside MaxWidth through
                    ' startPos (1 near, 2 far, 3 centered).
                    If InStr(1, lText(i), "<A", vbTextCompare) = 0 AndAlso aryi = 0 Then
                        rLeft = 0
                    End If
                End If
                If InStr(1, lText(i), "<A", vbTextCompare) = 0 Then
                    If ptn = 1 Then
                        ' Pass 1 for an untagged line: lMWidth enlarges the size of non-Chinese
                        ' text, then the line is measured at that size and the size kept.
                        If lMWidth Then

                            If Len(lText(i)) > 0 Then
                                j = isChinese(lText(i))
                                If j = 1 Then GoTo zxx01
                                If lSize2 = lSize Then
                                    lSize2 += lMWidth
                                End If
                            End If
zxx01:
                        End If
                        outPos(i) = comPrinter.getTextWidth(lText(i), lFont2, lSize2, lBold2)

                        outSize(i) = lSize2
                    Else
                        Select Case outKind
                            Case 3 '置中 
                                Select Case isChinese(lText(i))
                                    Case 1
                                        If (Len(lText(i)) <= 1) Then
                                            Call setPrintItem(lText(i), FormX1 + rLeft, FormY1, lFont2, lSize2, lBold2, lItalic2, lULine2, getColor(lColor2))
                                        Else
                                            ' Each character is placed alone, moving right by the
                                            ' spread step lDefine.
                                            For ii As Integer = 1 To Len(lText(i))
                                                Call setPrintItem(Mid(lText(i), ii, 1), FormX1 + rLeft, FormY1, lFont2, lSize2, lBold2, lItalic2, lULine2, getColor(lColor2))
                                                rLeft = rLeft + lDefine
                                            Next
                                        End If
                                    Case Else
                                        Call setPrintItem(lText(i), "", FormX1 + rLeft, MaxWidth, FormY1, lFont2, lSize2, lBold2, lULine2, lItalic, getColor(lColor2), startPos)
                                End Select
                            Case Else
                                Call setPrintItem(lText(i), "", FormX1 + rLeft, MaxWidth, FormY1, lFont2, lSize2, lBold2, lULine2, lItalic, getColor(lColor2), startPos)
                        End Select

                    End If

                Else
                    'Append Text 
                    XPos1 = 0
                    YPos1 = 0
                    ltxt = lText(i)
                    chk1 = 1
                    chk2 = 0
                    ' Tagged lines are walked segment by segment: text before each <A ...> tag is
                    ' measured in pass 1 and drawn in pass 2, moving rLeft by its width, then the
                    ' tag's settings apply to what follows. Width mode 1 is used for the last
                    ' segment and 2 for a segment followed by a tag.
                    Do While 1
                        chk2 = InStr(chk1, ltxt, "<A", vbTextCompare)
                        If chk2 <= 0 Then
                            chk1b = Mid(ltxt, chk1)
                        Else
                            chk3 = InStr(chk2 + 2, ltxt, ">", vbTextCompare)
                            If chk3 > 0 Then
                                chk1b = Mid(ltxt, chk1, chk2 - chk1)
                            Else
                                ' With no closing ">", the text after <A is taken as the segment
                                ' and the loop then ends.
                                chk1b = Mid(ltxt, chk2 + 2)
                            End If
                        End If

                        If lMWidth Then

                            If Len(chk1b) > 0 Then
                                j = isChinese(chk1b)
                                If j = 1 Then GoTo zxx02
                                If lSize2 = lSize Then
                                    lSize2 += lMWidth
                                End If
                            End If
zxx02:
                        End If

                        If Len(chk1b) > 0 Then
                            If chk2 <= 0 Then
                                chk2b = comPrinter.getTextWidth2(1, chk1b, lFont2, lSize2, lBold2)
                            Else
                                chk2b = comPrinter.getTextWidth2(2, chk1b, lFont2, lSize2, lBold2)
                            End If

                            Select Case ptn
                                Case 1 '取text中文字長度
                                    outPos(i) += chk2b
                                Case 2 '重新設定所有文字大小   
                                    Call setPrintItem(chk1b, FormX1 + rLeft + XPos1, FormY1 + YPos1, lFont2, lSize2, lBold2, lULine2, lItalic, getColor(lColor2))
                                    rLeft = rLeft + chk2b
                            End Select
                        End If
                        XPos1 = 0 : YPos1 = 0
                        If chk2 > 0 Then
                            If chk3 > 0 Then

                                prtCstMsg = Trim(Mid(ltxt, chk2 + 2, chk3 - chk2 - 2))
                                If Len(prtCstMsg) = 0 Then
                                    lFont2 = lFont
                                    lSize2 = lSize
                                    lBold2 = lBold
                                    lULine2 = lULine
                                Else

                                    If Len(getCmdItem("F", prtCstMsg)) > 0 Then lFont2 = getCmdItem("F", prtCstMsg)
                                    If Len(getCmdItem("S", prtCstMsg)) > 0 Then lSize2 = Val(getCmdItem("S", prtCstMsg))
                                    If Len(getCmdItem("RS", prtCstMsg)) > 0 Then lSize2 = lSize2 + Val(getCmdItem("RS", prtCstMsg))
                                    If Len(getCmdItem("B", prtCstMsg)) > 0 Then lBold2 = Val(getCmdItem("B", prtCstMsg))
                                    If Len(getCmdItem("U", prtCstMsg)) > 0 Then lULine2 = Val(getCmdItem("U", prtCstMsg))
                                    If Len(getCmdItem("I", prtCstMsg)) > 0 Then lItalic2 = Val(getCmdItem("I", prtCstMsg))
                                    If Len(getCmdItem("C", prtCstMsg)) > 0 Then lColor2 = Val(getCmdItem("C", prtCstMsg))
                                    If Len(getCmdItem("X", prtCstMsg)) > 0 Then XPos1 = Val(getCmdItem("X", prtCstMsg)) * rate
                                    If Len(getCmdItem("Y", prtCstMsg)) > 0 Then YPos1 = Val(getCmdItem("Y", prtCstMsg)) * rate
                                    If Len(getCmdItem("P", prtCstMsg)) > 0 Then outKind = Val(getCmdItem("P", prtCstMsg))
                                    If Len(getCmdItem("ES", prtCstMsg)) > 0 Then lMWidth = (Val(getCmdItem("ES", prtCstMsg))) * -1
                                    If Len(getCmdItem("RX", prtCstMsg)) > 0 Then rLeft = Val(getCmdItem("RX", prtCstMsg)) * rate
                                End If
                            End If
                        End If
                        ' The next search starts after the tag; the loop ends after the last
                        ' segment or an unclosed tag.
                        chk1 = chk3 + 1
                        If chk2 <= 0 OrElse chk3 <= 0 Then
                            Exit Do
                        End If

                    Loop
                End If
            Next
        Next

        sNoCheckNum = nchkFlag
        Exit Sub

' Errors are reported with the csgn stage letter and execution goes on at the next statement.
L9:     sysStdMsg("E000", csgn & ":" & Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Boolean-flag form: turns the flags into 1 or 0 and passes black text with no box width and
    ''' alignment 0, so the core overload takes the alignment from lFormat.
    ''' </summary>
    Public Sub setPrintItem(lText As String, lFormat As String, lPos As Single, _
            lLeft As Single, lFontName As String, lSize As Single, lBold As Boolean, _
            lItalic As Boolean, lUnderLine As Boolean)
        Dim iBold As Integer = 0
        Dim iItalic As Integer = 0
        Dim iUnderLine As Integer = 0
        If lBold Then
            iBold = 1
        End If
        If lItalic Then
            iItalic = 1
        End If
        If lUnderLine Then
            iUnderLine = 1
        End If
        setPrintItem(lText, lFormat, lPos, 0, lLeft, lFontName, lSize, iBold, iItalic, iUnderLine, Color.Black, 0)
    End Sub
    ''' <summary>
    ''' The short overloads below pass black or the given color, no box width and alignment 0 on to
    ''' the core overload.
    ''' </summary>
    Public Sub setPrintItem(lText As String, lPos As Single, lTop As Single, _
            lFontName As String, lSize As Single, lBold As Integer, lUnderLine As Integer, lItalic As Integer)
        setPrintItem(lText, "", lPos, 0, lTop, lFontName, lSize, lBold, lItalic, lUnderLine, Color.Black, 0)
    End Sub
    Public Sub setPrintItem(lText As String, lFormat As String, lPos As Single, _
    lTop As Single, lFontName As String, lSize As Single, lBold As Integer, lUnderLine As Integer,
    lItalic As Integer)
        setPrintItem(lText, lFormat, lPos, 0, lTop, lFontName, lSize, lBold, lItalic, lUnderLine, Color.Black, 0)
    End Sub
    Public Sub setPrintItem(lText As String, lPos As Single, lTop As Single, _
            lFontName As String, lSize As Single, lBold As Integer, lUnderLine As Integer, _
            lItalic As Integer, lColor As Color)
        setPrintItem(lText, "", lPos, 0, lTop, lFontName, lSize, lBold, lItalic, lUnderLine, lColor, 0)
    End Sub
    Public Sub setPrintItem(lText As String, lFormat As String, lPos As Single, _
        lTop As Single, lFontName As String, lSize As Single, lBold As Integer, _
        lUnderLine As Integer, lItalic As Integer, lColor As Color)
        setPrintItem(lText, lFormat, lPos, 0, lTop, lFontName, lSize, lBold, lItalic,
        lUnderLine, lColor, 0)
    End Sub
    Public Sub setPrintItem(lText As String, lPos As Single, lTop As Single, _
        lFontName As String, lSize As Single, lBold As Integer, lUnderLine As Integer,
        lItalic As Integer, lColor As Color, lAlignment As Integer)
        setPrintItem(lText, "", lPos, 0, lTop, lFontName, lSize, lBold, lItalic,
            lUnderLine, lColor, 0)
    End Sub

    ''' <summary>
    ''' Places one text item at lPos, lTop in twips. In direct-drawing mode it draws at once into
    ''' defGrp, in a box lX2 wide or formatted length × size × 10 when not right- or center-aligned,
    ''' and returns. Otherwise it records a PrtObjItem on the current real page and widens that
    ''' page's extent. Items on pages outside the requested window are dropped in both modes.
    ''' </summary>
    Public Sub setPrintItem(lText As String, lFormat As String, lPos As Single, _
        lX2 As Single, lTop As Single, lFontName As String, lSize As Single,
        lBold As Integer, lUnderLine As Integer, lItalic As Integer,
        lColor As Color, lAlignment As Integer)
        Dim iMk As Integer = 0
        Dim ix, iy, lw As Single

        If checkNoPage() Then Return

        If defGrpMark = 1 Then
            Dim fntStyle As System.Drawing.FontStyle = FontStyle.Regular
            Dim colorBrush As SolidBrush = New SolidBrush(lColor)
            Dim r1 As Rectangle = New Rectangle
            Dim d1 As StringFormat = New StringFormat(StringFormatFlags.NoClip)
            Dim x, x2, y As Single
            ' sTwipRtx can still be 0 when PrintInit has not run; it is derived here the same way.
            If sTwipRtx = 0 Then
                If STwip = "Y" Then
                    sTwipRtx = 1
                Else
                    sTwipRtx = gPrtSize * 10
                End If
                sTwipRtx2 = sTwipRtx / sPrtRate
            End If
            Dim m1 As Integer = getFormatLen(lText)
            y = lTop : x = lPos
            If lX2 <= 0 OrElse (lAlignment <> 2 AndAlso lAlignment <> 3) Then
                lX2 = m1 * lSize * 10
            End If
            ' Box height: 20 twips per point for sizes above the default, otherwise two columns,
            ' 240 twips at 12 points.
            If lSize > gPrtSize Then
                lw = lSize * 20
            Else
                lw = sTwipRtx * 2
            End If
            fntStyle = System.Drawing.FontStyle.Regular
            If lUnderLine Then
                fntStyle = fntStyle + System.Drawing.FontStyle.Underline
            End If
            If lItalic Then
                fntStyle = fntStyle + System.Drawing.FontStyle.Italic
            End If
            If lBold Then
                fntStyle = fntStyle + FontStyle.Bold
            End If
            If lSize <= 0 Then lSize = 12
            colorBrush = New SolidBrush(lColor)
            ' Without a font name, setFontNamePlus picks one from the text.
            If Len(lFontName) = 0 Then
                lFontName = setFontNamePlus(lText, lFontName, iMk)
            End If
            Dim prtFont As Font = New Font(lFontName, lSize, fntStyle Or FontStyle.Regular)

            ' Near boxes grow three columns to the right; far boxes move three columns left and
            ' grow by three, keeping the right edge at lPos + lX2; centered boxes grow two columns
            ' on each side, keeping the center.
            Select Case lAlignment
                Case 0, 1
                    lX2 = lX2 + sTwipRtx2 * 3
                    lw = lSize * 20
                    d1.Alignment = System.Drawing.StringAlignment.Near
                Case 2
                    x = x - sTwipRtx2 * 3
                    lX2 = lX2 + sTwipRtx2 * 3
                    lw = lSize * 20
                    d1.Alignment = System.Drawing.StringAlignment.Far
                Case 3
                    x = x - sTwipRtx2 * 2
                    lX2 = lX2 + sTwipRtx2 * 4
                    lText = RTrim(lText)
                    d1.Alignment = System.Drawing.StringAlignment.Center
            End Select
            r1 = New Rectangle(New Point(x, y), New Size(lX2, lw))
            defGrp.DrawString(lText, prtFont, colorBrush, r1, d1)
            Exit Sub
        End If

        ' Text placed below the current line pulls slCnt down to it, so later feeds continue below
        ' the text.
        ' lTop is in twips and slCnt in sDefLine units (twips = slCnt * sDefLine).
        If slCnt < lTop / sDefLine Then
            slCnt = lTop / sDefLine
        End If

        setPrtObjArray(gPrtCnt)
        Dim prt As PrtObjItem = New PrtObjItem
        With prt
            ' page ties the item to the real page for rendering; page2 is the logical number the
            ' automatic page number prints.
            .page = sRealPage
            .page2 = sPage
            .text = lText
            .fontName = setFontNamePlus(.text, lFontName, iMk)
            .alignment = lAlignment
            .type = prtType.Text
            If .alignment = 0 Then .alignment = getDefAlignment(lFormat)
            .style = 0
            If lUnderLine Then
                .style = .style + FontStyle.Underline
            End If
            If lItalic Then
                .style = .style + FontStyle.Italic
            End If
            If lBold Then
                .style = .style + FontStyle.Bold
            End If
            .size = lSize
            ' Length in columns comes from the format; with no format, texts over 5 characters
            ' count 2.5 columns per character and shorter ones use getTextLen.
            .len = getFormatLen(lFormat)
            If .len = 0 Then
                If Len(lText) > 5 Then
                    .len = Len(lText) * 2.5
                Else
                    .len = getTextLen(lText)
                End If
            End If
            If .size = 0 Then
                .size = 10
            End If
            .foreColor = lColor
            .orgX = lPos
            .orgY = lTop
            .y1 = lTop
            ' x1 starts one default column (gPrtSize × 10 twips) left of lPos.
            .x1 = lPos - (gPrtSize * 10)
            ' x2 is the box width in twips: the given lX2 for right or centered items, else length
            ' × size × 20 for left items and × 10 for right or centered items without lX2; a left
            ' item of 6 columns at 12 points is 1440 twips wide.
            If lX2 > 0 AndAlso (.alignment = 2 OrElse .alignment = 3) Then
                .x2 = lX2
            ElseIf .alignment = 1 Then
                .x2 = .len * .size * 20
            Else
                .x2 = .len * .size * 10
            End If

            If .size > gPrtSize Then
                .y2 = lSize * 20
            Else
                .y2 = sTwipRtx * 2
            End If
            ' The page extent grows to cover the item plus one twip; genJpgFile sizes each image
            ' from it.
            If sPageHeight(sRealPage) < .y1 + .y2 Then
                sPageHeight(sRealPage) = .y1 + .y2 + 1
            End If
            If sPageWidth(sRealPage) < .x1 + .x2 Then
                sPageWidth(sRealPage) = .x1 + .x2 + 1
            End If
            gPrtObj.Add(prt)
            gPrtCnt += 1
        End With


    End Sub
    ''' <summary>
    ''' Records one column item of a row format at the current row: X is the column × sTwipRtx
    ''' (column 7 at 12 points is 840 twips), Y is sTwipY, and the width is len × size × 10 twips.
    ''' print(lFmtIdx, lFeed) passes kind 1 for constants and 2 for value fields.
    ''' </summary>
    Public Sub setPrintItem(lKind As Integer, lSou As PrtDefItem)
        '1. Text 2. line 3. reg
        Dim iMk As Integer
        setPrtObjArray(gPrtCnt)
        Dim t1 As String
        Dim prt As PrtObjItem = New PrtObjItem
        With prt
            .page = sRealPage
            .page2 = sPage
            ' A format starting with ^ prints the trimmed text without setFormat; any other format
            ' goes through setFormat.
            If Mid(lSou.format, 1, 1) = "^" Then
                .text = Trim(lSou.text)
                .alignment = prtAlign.center
            Else
                .text = setFormat(lSou.text, lSou.format)
            End If
            .fontName = setFontNamePlus(.text, lSou.fontName, iMk)
            .alignment = lSou.alignment
            .type = prtType.Text
            ' Value fields: when setFontNamePlus set iMk and the trimmed text is one of the dash
            ' placeholders, the raw text replaces the formatted one, and a zero alignment becomes
            ' the format's default.
            If (lKind > 1) Then
                If iMk Then

                    t1 = Trim(lSou.text)
                    If (t1 = "－" Or t1 = "--" Or t1 = "...") Then
                        .text = lSou.text
                    End If
                End If
                If lSou.alignment = 0 Then
                    .alignment = getDefAlignment(lSou.format)
                End If
            End If
            .style = 0
            If lSou.underLine Then
                .style = .style + FontStyle.Underline
            End If
            If lSou.italic Then
                .style = .style + FontStyle.Italic
            End If
            If lSou.bold Then
                .style = .style + FontStyle.Bold
            End If
            .size = lSou.size
            .len = lSou.len
            If .size = 0 Then
                .size = 10
            End If
            .foreColor = lSou.foreColor
            .backColor = lSou.backColor
            .orgX = lSou.pos * sTwipRtx
            .orgY = sTwipY
            .y1 = sTwipY
            .x1 = .orgX
            .x2 = (.len * .size) * 10
            ' Centered items at a non-default size keep the width of the default size, so the
            ' centering box matches the columns the format reserved: 5 columns at gPrtSize 12 stay
            ' 600 twips wide at 16 points.
            Select Case .alignment
                Case prtAlign.center
                    If .size <> gPrtSize Then
                        .x2 = .len * gPrtSize * 10
                    End If
            End Select

            If .size > gPrtSize Then
                .y2 = .size * 20
            Else
                .y2 = sTwipRtx * 2
            End If
            gPrtObj.Add(prt)
            gPrtCnt += 1
        End With
    End Sub

    ''' <summary>
    ''' A number-like first character ("#,##0" for instance) gives right, "^" centered, and anything
    ''' else, an empty format included, left.
    ''' </summary>
    Public Shared Function getDefAlignment(lFormat As String) As Integer
        If Len(lFormat) > 0 Then
            Select Case Mid(lFormat, 1, 1)
                Case "#", "0", "9", "%", "(", "+", "-"
                    Return prtAlign.right
                Case "^"
                    Return prtAlign.center
            End Select
        End If
        Return prtAlign.left
    End Function
    ''' <summary>
    ''' Converts columns and line positions to twips: X × sTwipRtx, and Y half a line into the lFeed
    ''' lines fed, (y + (lFeed + 0.5) × sLineRt) × sDefLine. slCnt 10, lFeed 1 and 12 points give
    ''' (10 + 2.18) × 165 ≈ 2010 twips, and printLine then feeds the lines.
    ''' </summary>
    Public Sub printCharLine(lx1 As Single, ly1 As Single, lx2 As Single, ly2 As Single, lColor As Color, lWidth As Single, lFeed As Single)
        printLine(lx1 * sTwipRtx, (ly1 + (lFeed + 0.5) * sLineRt) * sDefLine, lx2 * sTwipRtx, (ly2 + (lFeed + 0.5) * sLineRt) * sDefLine, lColor, lWidth, lFeed)

    End Sub
    ''' <summary>
    ''' Horizontal rule at the current line position slCnt.
    ''' </summary>
    Public Sub printCharLine(lx1 As Single, lx2 As Single, lColor As Color, lWidth As Single, lFeed As Single)
        printLine(lx1 * sTwipRtx, (slCnt + (lFeed + 0.5) * sLineRt) * sDefLine,
            lx2 * sTwipRtx, (slCnt + (lFeed + 0.5) * sLineRt) * sDefLine, lColor, lWidth, lFeed)
    End Sub
    ''' <summary>
    ''' Vertical rule at column lx1 between the two line positions.
    ''' </summary>
    Public Sub printCharVLine(lx1 As Single, ly1 As Single, ly2 As Single, lColor As Color, lWidth As Single, lFeed As Single)
        printLine(lx1 * sTwipRtx, (ly1 + (lFeed + 0.5) * sLineRt) * sDefLine, lx1 * sTwipRtx, (ly2 + (lFeed + 0.5) * sLineRt) * sDefLine, lColor, lWidth, lFeed)
    End Sub

    ''' <summary>
    ''' Records a line between two twip points on the current real page and advances slCnt by lFeed
    ''' lines; excluded pages and sUnPrint record nothing and feed nothing. Widths of 0 or less
    ''' become 1.
    ''' </summary>
    Public Sub printLine(lx1 As Single, ly1 As Single, lx2 As Single, ly2 As Single, lColor As Color, lWidth As Single, lFeed As Single)
        Dim prt As PrtObjItem
        If checkNoPage() Then Return
        If sUnPrint Then Return

        setPrtObjArray(gPrtCnt)
        slCnt += lFeed * sLineRt
        prt = New PrtObjItem
        With prt
            .page = sRealPage
            .type = prtType.Line
            .size = lWidth
            If .size <= 0 Then
                .size = 1
            End If
            .x1 = lx1
            .x2 = lx2
            .y1 = ly1
            .y2 = ly2
            .foreColor = lColor
            ' The page extent grows to the end point only.
            If sPageHeight(sRealPage) < .y2 Then
                sPageHeight(sRealPage) = .y2 + 1
            End If
            If sPageWidth(sRealPage) < .x2 Then
                sPageWidth(sRealPage) = .x2 + 1
            End If
            gPrtObj.Add(prt)
            gPrtCnt += 1
        End With
    End Sub
    ''' <summary>
    ''' Same conversion as printCharLine, applied to both corners.
    ''' </summary>
    Public Sub printCharRect(lx1 As Single, ly1 As Single, lx2 As Single, ly2 As Single, lColor As Color, lWidth As Single, lFeed As Single)
        printRect(lx1 * sTwipRtx, (ly1 + (lFeed + 0.5) * sLineRt) * sDefLine, lx2 * sTwipRtx, (ly2 + (lFeed + 0.5) * sLineRt) * sDefLine, lColor, lWidth, lFeed)
    End Sub
    ''' <summary>
    ''' Records a rectangle by its two corners in twips; a width of 0 or less is kept, and
    ''' printGraphic then uses the rectangle's own width as pen width.
    ''' </summary>
    Public Sub printRect(lx1 As Single, ly1 As Single, lx2 As Single, ly2 As Single, lColor As Color, lWidth As Single, lFeed As Single)
        Dim prt As PrtObjItem
        If checkNoPage() Then Return
        If sUnPrint Then Return
        setPrtObjArray(gPrtCnt)
        slCnt += lFeed * sLineRt
        prt = New PrtObjItem
        With prt
            .page = sRealPage
            .type = prtType.Rect
            .size = lWidth
            .x1 = lx1
            .x2 = lx2
            .y1 = ly1
            .y2 = ly2
            .foreColor = lColor
            If sPageHeight(sRealPage) < .y1 + .y2 Then
                sPageHeight(sRealPage) = .y1 + .y2 + 1
            End If
            If sPageWidth(sRealPage) < .x1 + .x2 Then
                sPageWidth(sRealPage) = .x1 + .x2 + 1
            End If
            gPrtObj.Add(prt)
            gPrtCnt += 1
        End With
    End Sub
    ''' <summary>
    ''' Blanks the value texts of one row format before the next row is filled; constant texts stay.
    ''' </summary>
    Public Sub clearItem(lFmtIdx As Integer)
        Dim i As Integer
        With Me.GPrt(lFmtIdx)
            For i = 1 To .varCnt
                .varDef(i).text = ""
            Next
        End With
    End Sub

    ''' <summary>
    ''' Value fields are 1-based as numbered by prtDeFormat and lose trailing spaces; the number
    ''' overloads use Format with an empty pattern, which gives the general form.
    ''' </summary>
    Public Sub setItem(lFrmIdx As Integer, lItemIdx As Integer, lText As String)
        GPrt(lFrmIdx).varDef(lItemIdx).text = RTrim(lText)
    End Sub
    Public Sub setItem(lFrmIdx As Integer, lItemIdx As Integer, lText As Integer)
        GPrt(lFrmIdx).varDef(lItemIdx).text = Format(lText, "")
    End Sub
    Public Sub setItem(lFrmIdx As Integer, lItemIdx As Integer, lText As Single)
        GPrt(lFrmIdx).varDef(lItemIdx).text = Format(lText, "")
    End Sub
    Public Sub setItem(lFrmIdx As Integer, lItemIdx As Integer, lText As Double)
        GPrt(lFrmIdx).varDef(lItemIdx).text = Format(lText, "")
    End Sub
    ''' <summary>
    ''' lKind 0 addresses constant items, any other value the value fields.
    ''' </summary>
    Public Sub setItem(lFrmIdx As Integer, lItemIdx As Integer, lKind As Integer, lText As String)
        Select Case lKind
            Case 0
                GPrt(lFrmIdx).cstDef(lItemIdx).text = RTrim(lText)
            Case Else
                GPrt(lFrmIdx).varDef(lItemIdx).text = RTrim(lText)
        End Select
    End Sub
    ''' <summary>
    ''' Sets alignment for one item, or for every slot from 1 to the array's upper bound when
    ''' lItemIdx is 0, creating items in empty slots. After prtDeFormat that bound equals the item
    ''' count, except that a kind with no items keeps its 10-slot array, so 0 then creates ten
    ''' items.
    ''' </summary>
    Public Sub setItemAlignment(lFrmIdx As Integer, lItemIdx As Integer, lKind As Integer, lAlignment As Integer)
        Dim i As Integer, gFrom1 As Integer, gTo1 As Integer
        gFrom1 = lItemIdx
        gTo1 = lItemIdx
        Select Case lKind
            Case 0
                If lItemIdx = 0 Then
                    gFrom1 = 1
                    gTo1 = GPrt(lFrmIdx).cstDef.Length - 1
                End If
                For i = gFrom1 To gTo1
                    If GPrt(lFrmIdx).cstDef(i) Is Nothing Then
                        GPrt(lFrmIdx).cstDef(i) = New PrtDefItem
                    End If
                    GPrt(lFrmIdx).cstDef(i).alignment = lAlignment
                Next
            Case Else
                If lItemIdx = 0 Then
                    gFrom1 = 1
                    gTo1 = GPrt(lFrmIdx).varDef.Length - 1
                End If
                For i = gFrom1 To gTo1
                    If GPrt(lFrmIdx).varDef(i) Is Nothing Then
                        GPrt(lFrmIdx).varDef(i) = New PrtDefItem
                    End If
                    GPrt(lFrmIdx).varDef(i).alignment = lAlignment
                Next
        End Select

    End Sub
    ''' <summary>
    ''' Sets the size first, then the three style flags, with the same item addressing.
    ''' </summary>
    Public Sub setItemAttr(lFrmIdx As Integer, lItemIdx As Integer, lKind As Integer, lSize As Integer, lBold As Integer, lItalic As Integer, lUnderLine As Integer)
        setItemSize(lFrmIdx, lItemIdx, lKind, lSize)
        setItemAttr(lFrmIdx, lItemIdx, lKind, lBold, lItalic, lUnderLine)
    End Sub
    ''' <summary>
    ''' Same addressing as setItemAlignment, applied to the bold, italic and underline flags.
    ''' </summary>
    Public Sub setItemAttr(lFrmIdx As Integer, lItemIdx As Integer, lKind As Integer, lBold As Integer, lItalic As Integer, lUnderLine As Integer)
        Dim i As Integer, gFrom1 As Integer, gTo1 As Integer
        gFrom1 = lItemIdx
        gTo1 = lItemIdx
        Select Case lKind
            Case 0
                If lItemIdx = 0 Then
                    gFrom1 = 1
                    gTo1 = GPrt(lFrmIdx).cstDef.Length - 1
                End If
                For i = gFrom1 To gTo1
                    If GPrt(lFrmIdx).cstDef(i) Is Nothing Then
                        GPrt(lFrmIdx).cstDef(i) = New PrtDefItem
                    End If
                    GPrt(lFrmIdx).cstDef(i).bold = lBold
                    GPrt(lFrmIdx).cstDef(i).italic = lItalic
                    GPrt(lFrmIdx).cstDef(i).underLine = lUnderLine
                Next

            Case Else
                If lItemIdx = 0 Then
                    gFrom1 = 1
                    gTo1 = GPrt(lFrmIdx).varDef.Length - 1
                End If
                For i = gFrom1 To gTo1
                    If GPrt(lFrmIdx).varDef(i) Is Nothing Then
                        GPrt(lFrmIdx).varDef(i) = New PrtDefItem
                    End If
                    GPrt(lFrmIdx).varDef(i).bold = lBold
                    GPrt(lFrmIdx).varDef(i).italic = lItalic
                    GPrt(lFrmIdx).varDef(i).underLine = lUnderLine
                Next
        End Select

    End Sub
    ''' <summary>
    ''' Same addressing, applied to the point size.
    ''' </summary>
    Public Sub setItemSize(lFrmIdx As Integer, lItemIdx As Integer, lKind As Integer, lSize As Integer)
        Dim i As Integer, gFrom1 As Integer, gTo1 As Integer
        gFrom1 = lItemIdx
        gTo1 = lItemIdx
        Select Case lKind
            Case 0
                If lItemIdx = 0 Then
                    gFrom1 = 1
                    gTo1 = GPrt(lFrmIdx).cstDef.Length - 1
                End If
                For i = gFrom1 To gTo1
                    If GPrt(lFrmIdx).cstDef(i) Is Nothing Then
                        GPrt(lFrmIdx).cstDef(i) = New PrtDefItem
                    End If
                    GPrt(lFrmIdx).cstDef(i).size = lSize
                Next

            Case Else
                If lItemIdx = 0 Then
                    gFrom1 = 1
                    gTo1 = GPrt(lFrmIdx).varDef.Length - 1
                End If
                For i = gFrom1 To gTo1
                    If GPrt(lFrmIdx).varDef(i) Is Nothing Then
                        GPrt(lFrmIdx).varDef(i) = New PrtDefItem
                    End If
                    GPrt(lFrmIdx).varDef(i).size = lSize
                Next
        End Select
    End Sub
    ''' <summary>
    ''' Same addressing, applied to the font name.
    ''' </summary>
    Public Sub setItemFontName(lFrmIdx As Integer, lItemIdx As Integer, lKind As Integer, lFontName As String)
        Dim i As Integer, gFrom1 As Integer, gTo1 As Integer
        gFrom1 = lItemIdx
        gTo1 = lItemIdx
        Select Case lKind
            Case 0
                If lItemIdx = 0 Then
                    gFrom1 = 1
                    gTo1 = GPrt(lFrmIdx).cstDef.Length - 1
                End If
                For i = gFrom1 To gTo1
                    If GPrt(lFrmIdx).cstDef(i) Is Nothing Then
                        GPrt(lFrmIdx).cstDef(i) = New PrtDefItem
                    End If
                    GPrt(lFrmIdx).cstDef(i).fontName = lFontName
                Next

            Case Else
                If lItemIdx = 0 Then
                    gFrom1 = 1
                    gTo1 = GPrt(lFrmIdx).varDef.Length - 1
                End If
                For i = gFrom1 To gTo1
                    If GPrt(lFrmIdx).varDef(i) Is Nothing Then
                        GPrt(lFrmIdx).varDef(i) = New PrtDefItem
                    End If
                    GPrt(lFrmIdx).varDef(i).fontName = lFontName
                Next
        End Select
    End Sub
    ''' <summary>
    ''' The color setters take lKind first, while the other setters take the format index first.
    ''' </summary>
    Public Sub setItemForeColor(lKind As Integer, lFrmIdx As Integer, lItemIdx As Integer, lColor As Color)
        Dim i As Integer, gFrom1 As Integer, gTo1 As Integer
        gFrom1 = lItemIdx
        gTo1 = lItemIdx
        Select Case lKind
            Case 0
                If lItemIdx = 0 Then
                    gFrom1 = 1
                    gTo1 = GPrt(lFrmIdx).cstDef.Length - 1
                End If
                For i = gFrom1 To gTo1
                    If GPrt(lFrmIdx).cstDef(i) Is Nothing Then
                        GPrt(lFrmIdx).cstDef(i) = New PrtDefItem
                    End If
                    GPrt(lFrmIdx).cstDef(i).foreColor = lColor
                Next
            Case Else
                If lItemIdx = 0 Then
                    gFrom1 = 1
                    gTo1 = GPrt(lFrmIdx).varDef.Length - 1
                End If
                For i = gFrom1 To gTo1
                    If GPrt(lFrmIdx).varDef(i) Is Nothing Then
                        GPrt(lFrmIdx).varDef(i) = New PrtDefItem
                    End If
                    GPrt(lFrmIdx).varDef(i).foreColor = lColor
                Next
        End Select
    End Sub
    Public Sub setItemBackColor(lKind As Integer, lFrmIdx As Integer, _
            lItemIdx As Integer, lColor As Color)
        Dim i As Integer, gFrom1 As Integer, gTo1 As Integer
        gFrom1 = lItemIdx
        gTo1 = lItemIdx
        Select Case lKind
            Case 0
                If lItemIdx = 0 Then
                    gFrom1 = 1
                    gTo1 = GPrt(lFrmIdx).cstDef.Length - 1
                End If
                For i = gFrom1 To gTo1
                    If GPrt(lFrmIdx).cstDef(i) Is Nothing Then
                        GPrt(lFrmIdx).cstDef(i) = New PrtDefItem
                    End If
                    GPrt(lFrmIdx).cstDef(i).backColor = lColor
                Next
            Case Else
                If lItemIdx = 0 Then
                    gFrom1 = 1
                    gTo1 = GPrt(lFrmIdx).varDef.Length - 1
                End If
                For i = gFrom1 To gTo1
                    If GPrt(lFrmIdx).varDef(i) Is Nothing Then
                        GPrt(lFrmIdx).varDef(i) = New PrtDefItem
                    End If
                    GPrt(lFrmIdx).varDef(i).backColor = lColor
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Creates the preview window on the first call and attaches PrintDoc, so it renders the
    ''' recorded pages; later calls reattach PrintDoc only when a refresh is due, so the preview
    ''' picks up pages recorded since. Kind 1 is the interim refresh from page breaks and kind 2 the
    ''' final modal display; nothing happens while sshowMsg is set.
    ''' </summary>
    Public Sub showPreView(lKind As Integer)
        If sshowMsg Then Return
        If prtPrviewFirst = 0 Then
            PrtPreview = New CustomPrintPreviewDialog
            PrtPreview.SetBounds(0, 0, prtPreviewWidth, prtPreviewHeigh)
            PrtPreview.ShowIcon = True
            ' prtPrviewPage remembers how many pages existed when the preview got the document;
            ' PrintDoc_PrintPage stops the first rendering there.
            prtPrviewPage = sPage
            Me.PrtPreview.Document = Me.PrintDoc
            stdForm.setDoevent()
            PrtPreview.Show()
            PrtPreview.Activate()
            PrtPreview.Focus()
        Else
            ' An interim refresh runs only when prtPrviewFirst equals 3 × sPageRvw; the final call
            ' refreshes when pages were added since the last attach.
            If (lKind = 1 AndAlso prtPrviewFirst / sPageRvw = 3) OrElse
                (lKind > 1 AndAlso prtPrviewPage < sPage) Then
                PrtPreview.Document = Me.PrintDoc
                prtPrviewPage = sPage
            End If
            stdForm.setDoevent()
        End If
        prtPrviewFirst += 1
        Me.UseWaitCursor = False   'Will set wait cursor for all controls
        Me.Cursor = Cursors.Default
        ' Toggling TopMost brings the preview to the front without keeping it above other windows.
        PrtPreview.TopMost = True
        PrtPreview.Focus()
        PrtPreview.TopMost = False
        Select Case lKind
            Case 2
                Try
                    ' ShowDialog on a visible form throws, so the preview is hidden first. If the
                    ' modal show still fails, it is shown modeless. Mono's ShowDialog disables every
                    ' open form, the preview shown before among them, so it is enabled again once the
                    ' modal loop runs.
                    PrtPreview.Hide()
                    PrtPreview.BeginInvoke(Sub() PrtPreview.Enabled = True)
                    PrtPreview.ShowDialog()
                Catch ex As Exception
                    Try
                        PrtPreview.Show()
                    Catch exb As Exception
                    End Try
                End Try

        End Select

    End Sub

    ''' <summary>
    ''' Writes each real page as a JPEG at quality 100 into sWorkPath under its sPageFile name, plus
    ''' a small copy ending _h at scale trate (SMLRT, or 1/4 when unset), drawn by scaling gSizeRt
    ''' by trate and sPrtRate by 1 / trate for a moment. A page 16000 twips high at 100% gives 16000
    ''' / 14.4 + 15 ≈ 1126 pixels, and the small copy about 288.
    ''' </summary>
    Public Sub genJpgFile()
        Dim orgSizeRt As Single = gSizeRt
        Dim orgPrtRate As Single = sPrtRate
        Dim ImgWidth As Integer, ImgHeight As Integer
        Dim ImgCodecInfo As System.Drawing.Imaging.ImageCodecInfo
        Dim myEncoderParameters As System.Drawing.Imaging.EncoderParameters
        Dim imageEncoders As System.Drawing.Imaging.ImageCodecInfo()
        imageEncoders = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()

        Dim myEncoderParameter As System.Drawing.Imaging.EncoderParameter
        Dim myEncoderParameter1 As System.Drawing.Imaging.EncoderParameter
        myEncoderParameter = New System.Drawing.Imaging.EncoderParameter _
             (System.Drawing.Imaging.Encoder.Quality, CType(100, Int64))
        myEncoderParameter1 = New System.Drawing.Imaging.EncoderParameter _
            (System.Drawing.Imaging.Encoder.ColorDepth, CType(25, Int64))

        myEncoderParameters = New System.Drawing.Imaging.EncoderParameters(2)
        Dim i As Integer, j As Integer
        Dim trate As Single
        trate = Val(getCmdAssign("SMLRT"))
        If trate <= 0 Then trate = 1 / 4
        myEncoderParameters.Param(0) = myEncoderParameter
        myEncoderParameters.Param(1) = myEncoderParameter1
        ' The first installed encoder with MIME type image/jpeg is used.
        For lp3 As Integer = 0 To imageEncoders.Length - 1
            If (imageEncoders(lp3).MimeType.Equals("image/jpeg")) Then
                ImgCodecInfo = imageEncoders(lp3)
                Exit For
            End If
        Next lp3

        ' With sProcPage at sRealPage, printGraphic never moves sProcIdx, so every page scans the
        ' records from the same start index.
        sProcPage = sRealPage

        For i = 1 To sRealPage
            gSizeRt = orgSizeRt
            sPrtRate = orgPrtRate
            ImgHeight = sPageHeight(i) / sPrtRate + 15
            ImgWidth = sPageWidth(i) / sPrtRate + 15
            Dim myImage As New Bitmap(ImgWidth, ImgHeight)
            Dim g1 As Graphics = Graphics.FromImage(myImage)

            g1.Clear(Color.White)
            printGraphic(g1, i)
            ' GDI+ takes the path as given, so the folder separator is this system's (Mono).
            myImage.Save(Replace(sWorkPath & sPageFile(i) & ".jpg", "\", IO.Path.DirectorySeparatorChar), ImgCodecInfo, myEncoderParameters)
            ImgHeight = sPageHeight(i) / sPrtRate * trate + 10
            ImgWidth = sPageWidth(i) / sPrtRate * trate + 10
            Dim myImageh As New Bitmap(ImgWidth, ImgHeight)
            Dim g1h As Graphics = Graphics.FromImage(myImageh)
            g1h.Clear(Color.White)
            gSizeRt = orgSizeRt * trate
            sPrtRate = orgPrtRate / trate
            printGraphic(g1h, i)
            myImageh.Save(Replace(sWorkPath & sPageFile(i) & "_h.jpg", "\", IO.Path.DirectorySeparatorChar), ImgCodecInfo, myEncoderParameters)

        Next
        gSizeRt = orgSizeRt
        sPrtRate = orgPrtRate

    End Sub

    ''' <summary>
    ''' Raised before each page is printed, so the orientation comes from the page about to be
    ''' drawn, sProcPage + 1; the stored -1 or 0 converts back to True or False.
    ''' </summary>
    Private Sub PrintDoc_QueryPageSettings(sender As Object, e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles PrintDoc.QueryPageSettings
        e.PageSettings.Landscape = sPageLand(sProcPage + 1)
    End Sub

    ''' <summary>
    ''' Draws the next page and decides whether more follow. Without a preview the last page drawn
    ''' is sRealPage − 1; with one it goes up to sRealPage, and the first preview rendering stops at
    ''' prtPrviewPage. Whenever it stops, the cursor resets so the next rendering starts at page 1
    ''' and record 0, and a drawing error ends the document.
    ''' </summary>
    Private Sub PrintDoc_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
        sProcPage += 1
        Try

            printGraphic(e.Graphics, sProcPage)

            If (prtPrviewFirst > 0 AndAlso sProcPage < sRealPage) OrElse
                (prtPrviewFirst = 0 AndAlso sProcPage + 1 < sRealPage) Then
                e.HasMorePages = True
            Else
                sProcPage = 0
                sProcIdx = 0
                e.HasMorePages = False
            End If
            If prtPrviewFirst = 1 AndAlso prtPrviewPage > 0 AndAlso
                prtPrviewPage = sProcPage AndAlso sPage > 0 Then
                sProcPage = 0
                sProcIdx = 0
                e.HasMorePages = False
            End If
        Catch ex As Exception
            e.HasMorePages = False
        End Try

    End Sub
    ''' <summary>
    ''' Draws the records of page lProcPage onto lGrp, then the automatic page number. It scans
    ''' gPrtObj from sProcIdx, divides twips by sPrtRate, adds the align offsets, and scales font
    ''' sizes and pen widths by gSizeRt; on a printer at 100%, a text at x1 1440 twips starts 100
    ''' hundredths, one inch, in.
    ''' </summary>
    Public Sub printGraphic(lGrp As Graphics, lProcPage As Integer)

        Dim r1 As Rectangle = New Rectangle
        Dim d1 As StringFormat = New StringFormat(StringFormatFlags.NoClip)
        Dim p1 As System.Drawing.Pen = New Pen(Color.Black, 1)
        Dim s11 As String
        Dim s12 As String
        Dim ySW As Double
        Dim xSW As Double
        Dim i As Integer
        Dim x, x2, y, y2, fontSize, prtPos, prtLine As Single, msg As String

        Dim outPageId As Integer = 0
        Dim newHead As Integer = 0
        Dim txtWidth, chkWidth As Double
        Dim lMaxPage As Integer
        Dim r2() As Single
        Dim lProcIdx As Integer = sProcIdx
        fontSize = gPrtSize * gSizeRt
        lMaxPage = gPrtCnt - 1

        If sTwipRtx = 0 Then
            If STwip = "Y" Then
                sTwipRtx = 1
            Else
                sTwipRtx = gPrtSize * 10
            End If
            sTwipRtx2 = sTwipRtx / sPrtRate
        End If


        outPageId = 0

        ' When the scan meets a record of a later page than sProcPage, that index becomes sProcIdx
        ' and the scan stops, relying on records being in page order.
        For i = lProcIdx To lMaxPage
            With gPrtObj(i)
                If .page = lProcPage Then
                    ' The number printed on the page is the logical page (page2) of its first
                    ' record, or its real page when page2 is 0; a page without records gets 0.
                    If outPageId = 0 Then
                        outPageId = Format(.page2, "")
                    End If
                    If outPageId = 0 Then
                        outPageId = Format(.page, "")
                    End If
                    ySW = .size * gSizeRt

                    xSW = Int(.x1 / sPrtRate) + Me.sPageAlignLeft
                    y = Int(.y1 / sPrtRate) + Me.sPageAlignTop
                    Select Case .type
                        Case 1 'prtType.Text
                            ' Text boxes: x2 and y2 are width and height. Near and far boxes get
                            ' three extra columns, far ones also moved left by three, and centered
                            ' boxes grow two columns each side, matching the direct-drawing branch
                            ' of setPrintItem.
                            Select Case .alignment
                                Case 1, 0
                                    x = (.x2 / sPrtRate) + sTwipRtx2 * 3
                                    y2 = .y2 / sPrtRate
                                    d1.Alignment = System.Drawing.StringAlignment.Near
                                Case 2
                                    xSW = xSW - sTwipRtx2 * 3
                                    x = (.x2 / sPrtRate) + sTwipRtx2 * 3
                                    y2 = .y2 / sPrtRate
                                    d1.Alignment = System.Drawing.StringAlignment.Far
                                Case 3
                                    x = .x2 / sPrtRate
                                    y2 = .y2 / sPrtRate
                                    xSW = xSW - sTwipRtx2 * 2
                                    x = x + sTwipRtx2 * 4
                                    .text = RTrim(.text)
                                    d1.Alignment = System.Drawing.StringAlignment.Center

                            End Select
                            y2 = Int(y2) + Me.sPageAlignTop
                            r1 = New Rectangle(New Point(xSW, y), New Size(x, y2))
                            Using colorBrush As SolidBrush = New SolidBrush(.foreColor)
                                Using prtFont As Font = New Font(.fontName, CSng(ySW), CType(.style, FontStyle))
                                    lGrp.DrawString(.text, prtFont, colorBrush, r1, d1)
                                End Using
                            End Using
                        Case 2 'prtType.Line
                            x = Int(.x2 / sPrtRate) + Me.sPageAlignLeft
                            y2 = Int(.y2 / sPrtRate) + Me.sPageAlignTop

                            p1.Color = .foreColor
                            p1.Width = .size * gSizeRt * gLineDefRt
                            ' Lines starting at an x or y of 0 or less are not drawn.
                            If xSW > 0 AndAlso y > 0 Then
                                lGrp.DrawLine(p1, CSng(xSW), y, x, y2)
                            End If

                        Case 3 'prtType.Rect
                            x = Int(.x2 / sPrtRate) + Me.sPageAlignLeft
                            y2 = Int(.y2 / sPrtRate) + Me.sPageAlignTop

                            p1.Color = .foreColor
                            If .size > 0 Then
                                p1.Width = .size * gSizeRt * gLineDefRt
                            Else
                                p1.Width = x - xSW
                            End If
                            ' Rectangles with a negative or reversed corner are skipped.
                            If .x2 >= 0 AndAlso .y2 >= 0 AndAlso
                                .x2 >= .x1 AndAlso .y2 >= .y1 Then
                                lGrp.DrawRectangle(p1, CSng(xSW), y, CSng(x - xSW), y2 - y)

                            End If

                    End Select
                Else
                    If .page > sProcPage Then
                        sProcIdx = i
                        Exit For
                    End If
                End If
            End With
        Next

        ' Page number in a box 100 units wide and 1.5 line pitches high, placed by prtAutoPage: 1
        ' to 3 along the bottom (center, left, right), 4 to 6 along the top; the font is
        ' sDefNumFont one point below gPrtSize.
        If prtAutoPage > 0 Then
            Dim x1 As Single = Me.gPrtWidth
            Dim y1 As Single = Me.gPrtHeight
            Using colorBrush As SolidBrush = New SolidBrush(Color.Black)
                Using NumFont As Font = New Font(sDefNumFont, gPrtSize - 1)
                    Select Case prtAutoPage
                        Case 1
                            r1 = New Rectangle(New Point((x1 - 100) / 2, y1 - sDefLine2 * 1.5), New Size(100, sDefLine2 * 1.5))
                            d1.Alignment = System.Drawing.StringAlignment.Center
                        Case 2
                            r1 = New Rectangle(New Point(1, y1 - sDefLine2 * 1.5), New Size(100, sDefLine2 * 1.5))
                            d1.Alignment = System.Drawing.StringAlignment.Near
                        Case 3
                            r1 = New Rectangle(New Point(x1 - 100, CInt(y1 - sDefLine2 * 1.5)), New Size(100, sDefLine2 * 1.5))
                            d1.Alignment = System.Drawing.StringAlignment.Far
                        Case 4
                            r1 = New Rectangle(New Point((x1 - 100) / 2, 1), New Size(100, sDefLine2 * 1.5))
                            d1.Alignment = System.Drawing.StringAlignment.Center
                        Case 5
                            r1 = New Rectangle(New Point(1, 1), New Size(100, sDefLine2 * 1.5))
                            d1.Alignment = System.Drawing.StringAlignment.Near
                        Case 6
                            r1 = New Rectangle(New Point(x1 - 100, 1), New Size(100, sDefLine2 * 1.5))
                            d1.Alignment = System.Drawing.StringAlignment.Far
                    End Select
                    lGrp.DrawString(Format(outPageId, prtAutoPageFormat), NumFont, colorBrush, r1, d1)
                End Using
            End Using
        End If

    End Sub

    ''' <summary>
    ''' For printer output to a PDF-type printer, prints the recorded pages once more, as a .pdf
    ''' file in the output folder when the printer name holds the vendor word tested below, and then
    ''' calls printInitParm, which discards the records, so it must be the last output step of a
    ''' job.
    ''' </summary>
    Public Sub PdfCopy()
        On Error Resume Next
        If curDevice <> prtDevice.Print Then Exit Sub
        If PDFMark = 0 Then Exit Sub
        If InStr(1, defPrinter, "Microsoft" _
                , vbTextCompare) = 0 Then
            PrintDoc.DocumentName = sPageHead
        Else
            PrintDoc.PrinterSettings.PrintToFile = True
            PrintDoc.PrinterSettings.PrintFileName = getOutPath() & sPageHead & ".pdf"
        End If
        PrintDoc.Print()
        printInitParm()
    End Sub

    ''' <summary>
    ''' Values 0 to 15 are taken as QBColor palette numbers and turned into the RGB value QBColor
    ''' returns; anything else passes through.
    ''' </summary>
    Public Shared Function getQBColor(lColor As Integer) As Integer
        Select Case lColor
            Case 0 To 15
                Return QBColor(lColor)
            Case Else
                Return lColor
        End Select
    End Function

    ''' <summary>
    ''' Maps 0 to 15 to a 16-color palette; any other value goes to Color.FromArgb as a 32-bit ARGB
    ''' number, so alpha sits in the top byte: 255 alone gives a fully transparent blue, while
    ''' &amp;HFFFF0000 gives opaque red.
    ''' </summary>
    Public Shared Function getColor(lColor As Integer) As Color
        Select Case lColor
            Case 0 : Return Color.Black
            Case 1 : Return Color.DarkBlue
            Case 2 : Return Color.Green
            Case 3 : Return Color.Teal
            Case 4 : Return Color.Maroon
            Case 5 : Return Color.Purple
            Case 6 : Return Color.Olive
            Case 7 : Return Color.Silver
            Case 8 : Return Color.Gray
            Case 9 : Return Color.Blue
            Case 10 : Return Color.Lime
            Case 11 : Return Color.Aqua
            Case 12 : Return Color.Red
            Case 13 : Return Color.Fuchsia
            Case 14 : Return Color.Yellow
            Case 15 : Return Color.White
            Case Else : Return Color.FromArgb(lColor)
        End Select
    End Function
    Private Sub printLabel1_Click(sender As Object, e As EventArgs) Handles printCmd.Click
        PrintDialog1.ShowDialog()
        setPrinterName()
    End Sub

    ''' <summary>
    ''' Changing the printer resets the paper combo to the fixed name list.
    ''' </summary>
    Private Sub defPrinterName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles defPrinterName.SelectedIndexChanged
        PrintDoc.PrinterSettings.PrinterName = defPrinterName.Text
        setPrinterPaperSize()

    End Sub


    ''' <summary>
    ''' Closing the preview sets sIntFlag to Y; print(lFmtIdx, lFeed) sets the same flag to E past
    ''' the page window, and printInitParm clears it.
    ''' </summary>
    Private Sub PrtPreview_FormClosed(sender As Object, e As FormClosedEventArgs) Handles PrtPreview.FormClosed
        sIntFlag = "Y"
    End Sub

    ''' <summary>
    ''' A picked folder is saved at once, together with the preview interval, through setPrintParm.
    ''' </summary>
    Private Sub outPath_DoubleClick(sender As Object, e As EventArgs) Handles outPath.DoubleClick
        openFilePath(outPath.Text, "請選取工作檔目錄", "*.*|*.*")
        outPath.Text = fileRtnName
        setPrintParm()
    End Sub

    Private Sub outPath_LostFocus(sender As Object, e As EventArgs) Handles outPath.LostFocus
        setPrintParm()
    End Sub

    Private Sub outPathLabel_Click(sender As Object, e As EventArgs) Handles outPathLabel.Click
        openFilePath(outPath.Text, "請選取" & outPathLabel.Text, "*.*|*.*")
        outPath.Text = fileRtnName
        setPrintParm()
    End Sub

    ''' <summary>
    ''' Shows the folder dialog starting at lFile and returns the selected folder both in lFile and
    ''' in fileRtnName; the result is -1 in every case.
    ''' </summary>
    Public Function openFilePath(ByRef lFile As String, lTitle As String, lFilter As String) As Integer
        On Error Resume Next
        FolderBrowserDialog1.SelectedPath = lFile
        FolderBrowserDialog1.RootFolder = CType(1, Environment.SpecialFolder)
        FolderBrowserDialog1.ShowDialog()
        lFile = FolderBrowserDialog1.SelectedPath
        fileRtnName = FolderBrowserDialog1.SelectedPath
        Return -1
    End Function

    ''' <summary>
    ''' Writes the preview interval and the output folder, normalised by getPath, into program-value
    ''' group 6 under printer, the group Load and the preview button read.
    ''' </summary>
    Public Sub setPrintParm()
        Dim path1 As String, msg As String
        path1 = getPath(0, outPath.Text)
        msg = "  rvwPage=" & Format(rvwPage.Value, "") & " outpath='" & path1 & "' "
        setPgmValue(6, "printer", msg)
        sPgmValueMark(6) = 0
    End Sub

    ''' <summary>
    ''' Estimates the padding a text measurement adds beyond its characters: 2 × width("A") −
    ''' width("AA") removes one character's advance, then the rest is scaled by 1.5 and divided by
    ''' defGrpBase. Widths 20 and 36 give (40 − 36) × 1.5 = 6; results are cached in rectWidth by
    ''' font, size and bold.
    ''' </summary>
    Public Function getRecWidth(ByRef lFont1 As String, ByRef lSize1 As Single, ByRef lBold1 As Integer) As Double
        Dim xSW As Double, ySW As Double
        Dim colName As String
        If rectWidth Is Nothing Then rectWidth = New Collection
        colName = "A" & Trim(lFont1) & Format(lSize1, "") & Format(lBold1, "")

        If rectWidth.Contains(colName) Then
            Return Val(rectWidth(colName))
        End If
        Dim str As String = "AA"
        Dim txtWidth1, txtWidth2 As Double
        txtWidth1 = comPrinter.getTextWidth(str, lFont1, lSize1, lBold1)
        str = "A"
        txtWidth2 = comPrinter.getTextWidth(str, lFont1, lSize1, lBold1)
        ySW = ((txtWidth2 + txtWidth2 - txtWidth1) * 1.5) / defGrpBase
        rectWidth.Add(Format(ySW, ""), colName)
        Return ySW
    End Function
    ''' <summary>
    ''' Returns 0 when sPage is to be recorded and -1 when it is skipped: the page must lie within
    ''' sPageF to sPageT and, when ranges were listed, inside at least one of them. With "1-3,5",
    ''' page 4 lies in the window 1 to 5 but in no range, so it is skipped.
    ''' </summary>
    Function checkNoPage() As Integer
        Dim i As Integer
        If sPage < sPageF OrElse sPage > sPageT Then Return -1

        If sPageRangeCnt = 0 Then
            Return 0
        Else
            For i = 1 To sPageRangeCnt
                If sPage >= sPageRange(i, 0) AndAlso sPage <= sPageRange(i, 1) Then
                    Return 0
                End If
            Next
        End If
        Return -1
    End Function
End Class
