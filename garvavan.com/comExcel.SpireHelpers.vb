' Moves worksheet data between Spire.Xls workbooks and Excel Interop: it fills report text boxes
' from cells, rewrites space-containing number formats as text, prints or saves output and applies
' row, border and page-break layout. Most layout helpers pick the engine from xlsSpireMk, which
' getSpire sets from command options, so getSpire must run before them. Spire calls go through
' apExcel2 and Interop calls through apExcel. A shared palette, gXlsBColor with gXlsBColCnt, links
' the color-tag builders and readers, and setBorder appends deferred border lines to gXlsLineList.
Imports System.Drawing.Printing
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office
Imports Spire.Xls
Imports Spire.Xls.Core
Imports Spire.Xls.Core.Spreadsheet.Collections
Imports Spire.Xls.Core.Spreadsheet
Imports System.Drawing
Imports Spire.License
Imports garvavan.com.printing

Partial Public Class comExcel
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Rewrites every text box on every sheet in place, using the box's text or its position to
    ''' choose a source cell. Worksheet.Item takes (row, column), so cType holds the row and cLeft
    ''' holds the column.
    ''' </summary>
    Public Sub setXlsObj(ByRef lExcel As Workbook)

        Dim k As Integer
        Dim i As Integer
        Dim cKey As String
        Dim cLeft, [cType], SameKeyMaxLeft As Integer
        ' SameKeyMaxLeft is the modulus that folds a box's Left offset. It starts at 1300 and
        ' persists across all boxes and sheets once a header box resets it.
        SameKeyMaxLeft = 1300
        For k = 0 To lExcel.Worksheets.Count - 1
            With lExcel.Worksheets(k)
                For i = 0 To lExcel.Worksheets(k).TextBoxes.Count - 1
                    With .TextBoxes(i)
                        cKey = RTrim(.Text)
                        If (InStr(cKey, "中華編製", vbTextCompare) > 0) Then
                            ' Replaces the marker with a Republic-of-China style date built from
                            ' sDateYY, sDateMM and sDateDD, zero-padded to two-digit years.
                            cKey = "中華民國" & Format(sDateYY, "#00年") & Format(sDateMM, "#0月") & Format(sDateDD, "#0日") & "編製"
                        Else
                            ' Only empty boxes, or boxes starting with "#" that are not "#date"
                            ' markers, take their text from a cell. Any other text is kept, apart
                            ' from the two special cases below.
                            If Len(cKey) = 0 OrElse (Microsoft.VisualBasic.Mid(cKey, 1, 1) = "#" AndAlso InStr(cKey, "#date", vbTextCompare) = 0) Then
                                [cType] = 0
                                cLeft = .Left Mod SameKeyMaxLeft
                                ' Select Case takes the first matching branch, so a Top of 11 to
                                ' 15 falls in the 0 to 15 branch and never reaches the 11 to 35
                                ' branch.
                                Select Case .Top
                                    Case 0 To 15
                                        Select Case cLeft
                                            Case 0 To 10
                                                [cType] = 1
                                                cLeft = 1
                                            Case Is >= 1000
                                                [cType] = 1
                                                cLeft = 2
                                        End Select
                                    Case 11 To 35
                                        If .Left >= 1200 Then
                                            ' Only the first box at Left 1200 or more in this band
                                            ' changes the modulus. For example, Left 1250 gives
                                            ' 1250 Mod 1250 = 0, which maps to row 1, column 3.
                                            If SameKeyMaxLeft = 1300 Then SameKeyMaxLeft = .Left
                                        End If
                                        cLeft = .Left Mod SameKeyMaxLeft
                                        Select Case cLeft
                                            Case 0 To 10
                                                [cType] = 1
                                                cLeft = 3
                                            Case 20 To 600
                                                [cType] = 1
                                                cLeft = 4
                                            Case Is >= 1000
                                                [cType] = 1
                                                cLeft = 5
                                        End Select
                                    ' Boxes near the bottom whose folded Left exceeds 800 read
                                    ' cell row 2, column 2.
                                    Case Is > 700
                                        If (.Left Mod SameKeyMaxLeft) > 800 Then
                                            [cType] = 2
                                            cLeft = 2
                                        End If
                                End Select         '依據座標定類別、欄位
                                ' An explicit code overrides the position: "#53" gives row 5 and
                                ' column 3, because Val reads each single digit. A non-digit gives
                                ' 0, which leaves the text unchanged.
                                If Microsoft.VisualBasic.InStr(cKey, "#", vbTextCompare) > 0 Then  '若有 #53 (count.dos) 指出定位格
                                    [cType] = Microsoft.VisualBasic.Val(Microsoft.VisualBasic.Mid(cKey, 2, 1))
                                    cLeft = Microsoft.VisualBasic.Val(Microsoft.VisualBasic.Mid(cKey, 3, 1))
                                End If
                                ' When no rule matched, the row or column is 0, so the box keeps
                                ' its original text (an empty box stays empty).
                                If [cType] > 0 AndAlso cLeft > 0 Then
                                    cKey = lExcel.Worksheets(k).Item([cType], cLeft).Text
                                End If
                            Else
                                If InStr(cKey, "#date", vbTextCompare) > 0 Then
                                    cKey = lExcel.Worksheets(k).Item(1, 1).Text
                                Else
                                    ' A label holding both the sheet-number caption and "報" is cut
                                    ' back to the bare caption.
                                    If Microsoft.VisualBasic.InStr(cKey, "表　　號", CompareMethod.Text) > 0 AndAlso Microsoft.VisualBasic.InStr(cKey, "報", CompareMethod.Text) > 0 Then
                                        cKey = "表　　號"
                                    End If
                                End If
                            End If
                        End If

                        .Text = cKey
                    End With
                Next
            End With
        Next
    End Sub
    ''' <summary>
    ''' Prints the active Interop workbook. When the SPDF option is 0 to 2 it tries to produce lFile
    ''' through a PDF printer, and otherwise it prints to the default printer.
    ''' </summary>
    Public Shared Sub xlsConvertPdf(ByVal lExcel As Excel.Application, ByVal lFile As String)
        Dim v As String
        Dim i As Integer
        ' On any error the handler resumes at the next statement, so a failed search or print is
        ' skipped and the method still returns.
        On Error GoTo L1
        Select Case getCmdAssignInt("SPDF")
            Case 0, 1, 2
                ' A default printer whose name contains "pdf" is used directly. Otherwise the
                ' installed printers are scanned: the first PDF printer is remembered, and one
                ' whose name also contains "Microsoft" replaces it and ends the search.
                If Microsoft.VisualBasic.InStr(1, sysPrint.defPrinter, "pdf", vbTextCompare) = 0 Then
                    For i = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
                        If Microsoft.VisualBasic.InStr(1, System.Drawing.Printing.PrinterSettings.InstalledPrinters(i), "pdf", vbTextCompare) > 0 Then

                            If Microsoft.VisualBasic.Len(v) = 0 Then v = System.Drawing.Printing.PrinterSettings.InstalledPrinters(i)

                            If Microsoft.VisualBasic.InStr(1, System.Drawing.Printing.PrinterSettings.InstalledPrinters(i), "Microsoft", vbTextCompare) > 0 Then
                                v = System.Drawing.Printing.PrinterSettings.InstalledPrinters(i)
                                Exit For
                            End If
                        End If
                    Next
                Else
                    v = sysPrint.defPrinter
                End If

                ' Only a "Microsoft" PDF printer is given PrintToFile = True with lFile as the
                ' output name. Any other choice, including a non-Microsoft default PDF printer or
                ' no match at all, prints normally to the default printer.
                If Microsoft.VisualBasic.InStr(1, v, "Microsoft", vbTextCompare) = 0 Then

                    lExcel.Application.ActiveWorkbook.PrintOutEx(System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, sysPrint.defPrinter, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
                Else
                    lExcel.Application.ActiveWorkbook.PrintOutEx(System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, v, True, System.Reflection.Missing.Value, lFile, System.Reflection.Missing.Value)
                End If
            Case Else
                lExcel.Application.ActiveWorkbook.PrintOutEx(System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, sysPrint.defPrinter, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
        End Select
        Exit Sub
L1:
        Resume Next
    End Sub
    ''' <summary>
    ''' Scans each sheet's top-left block of up to 500 × 500 cells. Cells whose number format
    ''' contains a space get their value stored as preformatted text.
    ''' </summary>
    Public Sub convertSpireText(ByRef lExcel As Workbook)
        Dim i, j, ii, jcnt, comcnt As Integer
        Dim num As Integer
        Dim cSour As String
        On Error GoTo Err1
        For i = 0 To lExcel.Worksheets.Count - 1
            With lExcel.Worksheets(i)
                num = 0
                For j = 1 To 500
                    jcnt = 0
                    comcnt = 0
                    ' jcnt counts consecutive empty cells, and the sixth in a row ends the scan of
                    ' that row. Data to the right of such a gap is never visited.
                    For ii = 1 To 500
                        If Len(.Item(j, ii).Value) = 0 Then
                            jcnt = jcnt + 1
                            If jcnt > 5 Then
                                Exit For
                            Else
                                GoTo blackend
                            End If
                        End If
                        jcnt = 0
                        comcnt = comcnt + 1
                        If Len(.Item(j, ii).NumberFormat) > 0 Then
                            If InStr(.Item(j, ii).NumberFormat, " ", vbTextCompare) > 0 Then  'common format
                                cSour = .Item(j, ii).NumberFormat
                                ' The original format is saved before the cell is set to "@"
                                ' (text), so setFormat still formats the numeric value with that
                                ' original format.
                                .Item(j, ii).NumberFormat = "@"
                                .Item(j, ii).Text = setFormat(.Item(j, ii).NumberValue, cSour)
                            End If
                        End If
blackend:
                    Next ii
                    ' comcnt is 0 when the row had no visited data. After six such rows in a row
                    ' the sheet is abandoned, and a row with data resets num.
                    If comcnt = 0 Then
                        num = num + 1
                        If num > 5 Then Exit For
                        GoTo endnow
                    Else
                        num = 0
                    End If
endnow:
                Next j
            End With
        Next i
Exit1:
        Exit Sub
Err1:
        ' Errors are reported through sysStdMsg, and the scan then resumes at the statement after
        ' the failing one.
        sysStdMsg("E00", "converSpireText :" & Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Lazily sets up global Excel settings and returns xlsSpireMk, which is 1 when the SPIRE
    ''' command option is positive and 0 otherwise. Each block runs only while its marker is still
    ''' unset, so later calls just return the cached mode.
    ''' </summary>
    Public Shared Function getSpire() As Integer
        On Error Resume Next
        If xlsSpireMk < 0 Then
            xlsSpireMk = 0
            If Val(getCmdAssign("SPIRE")) > 0 Then
                xlsSpireMk = 1
            End If
        End If
        If xlsFirstMk <= 0 Then
            defODSSaveMode = Val(getCmdAssign("SODS"))
            If Val(getCmdAssign("xlsver")) > 0 Then defXlsVer = Val(getCmdAssign("xlsver"))
            Dim oExcel As Microsoft.Office.Interop.Excel.Application
            ' A short-lived Interop Excel instance is started only to read its version number. It
            ' is then quit and its COM object released, so no Excel process is left behind.
            oExcel = New Microsoft.Office.Interop.Excel.Application
            gCurExcelVer = getInt(oExcel.Version)
            oExcel.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)
            oExcel = Nothing
            xlsFirstMk = 1
            ' Any spireVer other than 2 registers a Spire license key.
            Select Case spireVer
                Case 2
                Case Else
                    LicenseProvider.SetLicenseKey("YOUR_SPIRE_LICENSE_KEY")
            End Select

        End If

        ' defXlsSaveMode below 0 means the save options have not been read yet, so GODS, SODS and
        ' XTXT are loaded once.
        If defXlsSaveMode < 0 Then
            defXlsSaveMode = getCmdAssignInt("GODS")
            defODSSaveMode = getCmdAssignInt("SODS")
            defXlsTextMode = Val(getCmdAssign("XTXT"))
        End If
        Return xlsSpireMk
    End Function


    ''' <summary>
    ''' Treats any format containing "#", "0" or "-" as numeric. The Boolean result is converted to
    ''' Integer, so a match returns -1 and no match returns 0.
    ''' </summary>
    Public Shared Function isNumericFmt(ByVal lSour As String) As Integer

        If InStr(lSour, "#", vbTextCompare) > 0 OrElse InStr(lSour, "0", vbTextCompare) > 0 OrElse InStr(lSour, "-", vbTextCompare) > 0 Then
            isNumericFmt = True
        Else
            isNumericFmt = False
        End If

    End Function
    Public Function getXlsForeColorTag(ByVal lColor As Long) As String
        Return getXlsBackColorTag(1, lColor)
    End Function
    Public Function getXlsBackColorTag(ByVal lColor As Long) As String
        Return getXlsBackColorTag(2, lColor)
    End Function
    ''' <summary>
    ''' Encodes a color as a palette tag: kind 1 or lower gives "$BF" (fore) and anything else gives
    ''' "$BC" (back). For example, a color found at palette slot 3 with kind 2 becomes "$BC3$".
    ''' </summary>
    Public Function getXlsBackColorTag(ByVal lKind As Integer, ByVal lColor As Long) As String
        Dim i As Integer
        Dim lTag As String

        ' Color 0 produces no tag, so black or unset colors are never placed in the palette.
        If lColor = 0 Then
            getXlsBackColorTag = ""
            Exit Function
        End If

        If lKind <= 1 Then
            lTag = "$BF"
        Else
            lTag = "$BC"
        End If

        For i = 1 To gXlsBColCnt
            If lColor = gXlsBColor(i) Then
                getXlsBackColorTag = lTag & Format(i, "") & "$"
                Exit Function
            End If
        Next
        ' A new color is appended while fewer than 20 slots are used. Once the palette holds 20,
        ' each new color overwrites slot 20, and earlier "$..20$" tags then decode to it.
        If gXlsBColCnt < 20 Then gXlsBColCnt += 1
        gXlsBColor(gXlsBColCnt) = lColor
        getXlsBackColorTag = lTag & Format(gXlsBColCnt, "") & "$"

    End Function
    Public Function getXlsBackColor(ByRef lVal As String) As System.Drawing.Color
        Return getXlsBackColor(2, lVal)
    End Function

    Public Function getXlsForeColor(ByRef lVal As String) As System.Drawing.Color
        Return getXlsBackColor(1, lVal)
    End Function

    ''' <summary>
    ''' Decodes and strips the color tags of one kind from lVal (ByRef, so the caller's string loses
    ''' them). A string without a tag yields white.
    ''' </summary>
    Public Function getXlsBackColor(ByVal lKind As Integer, ByRef lVal As String) As System.Drawing.Color
        Dim i As Integer
        Dim lTag As String

        If lKind <= 1 Then
            lTag = "$BF"
        Else
            lTag = "$BC"
        End If

        If InStr(lVal, lTag, vbTextCompare) = 0 Then
            getXlsBackColor = System.Drawing.Color.White
            Exit Function
        End If
        Do While InStr(lVal, lTag, vbTextCompare) > 0
            ' Takes six characters from the tag start and reads from the fourth character on.
            ' "$BC12$" gives "12$", which Val reads as 12, and "$BC3$x" gives 3.
            i = Val(Mid(Mid(lVal, InStr(lVal, lTag, vbTextCompare), 6), 4))
            ' Each pass must remove the tag it found or the loop never ends. With several tags, i
            ' ends as the index of the last one removed, and that color is returned.
            lVal = getReplace(lVal, lTag & Format(i, "") & "$", "")
        Loop
        getXlsBackColor = sysPrint.getColor(gXlsBColor(i))

    End Function
    ''' <summary>
    ''' Saves a Spire workbook in the format chosen by defXlsVer. Errors are ignored, and lFile is
    ''' ByVal, so any renaming stays local.
    ''' </summary>
    Public Shared Sub SaveSpireToFile(ByVal lExcel As Spire.Xls.Workbook, ByVal lFile As String)
        On Error Resume Next
        Select Case defXlsVer
            Case Is > 1
                ' For versions above 1, a name without ".xlsx" has ".xls" replaced, so "a.xls"
                ' becomes "a.xlsx".
                If InStr(1, lFile, ".xlsx", vbTextCompare) = 0 Then
                    lFile = getReplace(lFile, ".xls", ".xlsx")
                End If
        End Select
        Select Case defXlsVer
            Case 1
                ' Version 1 follows the file extension: ".xlsx" saves as 2007 format and anything
                ' else as 97–2003. Versions 0, negative or above 3 fall to the 2013 format.
                If InStr(1, lFile, ".xlsx", vbTextCompare) > 0 Then
                    lExcel.SaveToFile(lFile, FileFormat.Version2007)
                Else
                    lExcel.SaveToFile(lFile, FileFormat.Version97to2003)
                End If
            Case 2
                lExcel.SaveToFile(lFile, FileFormat.Version2007)
            Case 3
                lExcel.SaveToFile(lFile, FileFormat.Version2010)
            Case Else
                lExcel.SaveToFile(lFile, FileFormat.Version2013)
        End Select
    End Sub
    ''' <summary>
    ''' Defaults the column span to 1 through 50.
    ''' </summary>
    Public Sub autoFitRow(ByVal lSheet As String, ByVal lRowF As Integer, ByVal lRowT As Integer)
        autoFitRow(lSheet, 1, 50, lRowF, lRowT)
    End Sub
    ''' <summary>
    ''' Auto-fits the rows of the given block with Spire when xlsSpireMk is positive, and with
    ''' Interop otherwise. getCellName(column, row) builds each corner address.
    ''' </summary>
    Public Sub autoFitRow(ByVal lSheet As String, ByVal lColF As Integer, ByVal lColT As Integer, ByVal lRowF As Integer, ByVal lRowT As Integer)
        On Error Resume Next
        If xlsSpireMk > 0 Then
            apExcel2.Worksheets(lSheet).Range(getCellName(lColF, lRowF) + ":" + getCellName(lColT, lRowT)).AutoFitRows()
        Else
            apExcel.Sheets(lSheet).Range(getCellName(lColF, lRowF) + ":" + getCellName(lColT, lRowT)).Rows.AutoFit()
        End If
    End Sub
    ''' <summary>
    ''' Applies borders only in Spire mode, and every call also colors the top edge dark blue. Kind
    ''' 1 draws a thin bottom edge and kind 2 a thin top edge. Kinds 10 and above are not drawn here
    ''' but queued in gXlsLineList.
    ''' </summary>
    Public Sub setBorder(ByVal lKind As Integer, ByVal lSheetName As String, ByVal lColF As Integer, ByVal lColT As Integer,
                         ByVal lRowF As Integer, ByVal lRowT As Integer)
        Dim cData As String

        If xlsSpireMk > 0 Then
            On Error Resume Next
            cData = getCellName(lColF, lRowF) + ":" + getCellName(lColT, lRowT)
            With apExcel2.Worksheets(lSheetName).Range(cData)
                .Borders(BordersLineType.EdgeTop).Color = Drawing.Color.DarkBlue
                Select Case lKind
                    Case 1
                        .Borders(BordersLineType.EdgeBottom).LineStyle = LineStyleType.Thin
                    Case 2
                        .Borders(BordersLineType.EdgeTop).LineStyle = LineStyleType.Thin
                    Case Is >= 10
                        ' The list grows by 10 slots whenever the count reaches a multiple of 10,
                        ' which includes the first call at count 0, so index gXlsLineCnt always
                        ' exists before it is written.
                        If (gXlsLineCnt Mod 10) = 0 Then
                            ReDim Preserve gXlsLineList(gXlsLineCnt + 10)
                        End If
                        If lColF = 0 Then lColF = gXlsBorderColF
                        If lColT = 0 Then lColT = gXlsBorderColT
                        ' Columns given as 0 take the gXlsBorderColF/T defaults. For example, kind
                        ' 11 on sheet "A", columns 2 to 8, row 5 is stored as "1,A,2,8,5,5".
                        gXlsLineList(gXlsLineCnt) = Format((lKind Mod 10), "") & "," & lSheetName & "," & Format(lColF, "") & "," & Format(lColT, "") & "," & Format(lRowF, "") & "," & Format(lRowT, "")
                        gXlsLineCnt += 1
                End Select
            End With
        End If
    End Sub
    Public Sub setPageBreak(ByVal lType As Integer, ByVal lSheetName As String, ByVal lRow As Integer)
        setPageBreak(lType, lSheetName, lRow, gXlsBorderColF, gXlsBorderColT)
    End Sub
    ''' <summary>
    ''' Types 0 to 3 insert a horizontal page break before row lRow + 1, so the page ends after
    ''' lRow. Interop is used only when Spire is off and apExcel exists, and Spire is used
    ''' otherwise.
    ''' </summary>
    Public Sub setPageBreak(ByVal lType As Integer, ByVal lSheetName As String, ByVal lRow As Integer, ByVal lColF As Integer, ByVal lColT As Integer)

        Select Case lType
            Case 0 To 3
                If xlsSpireMk = 0 AndAlso Microsoft.VisualBasic.IsNothing(apExcel) = False Then
                    apExcel.Worksheets(lSheetName).HPageBreaks.Add(apExcel.Worksheets(lSheetName).Range(getCellName(1, lRow + 1)))
                Else
                    apExcel2.Worksheets(lSheetName).HPageBreaks.Add(apExcel2.Worksheets(lSheetName).Range(getCellName(1, lRow + 1)))
                End If
        End Select
        ' Types whose remainder mod 5 is 1 to 3 (for example 1, 2, 3, 6, 7 or 8) also get a thin
        ' bottom border on lRow over columns 1 to 30 by default. Type 6 draws the border without a
        ' break, and type 0 breaks without a border.
        Select Case lType Mod 5
            Case 1 To 3
                If lColF <= 0 Then lColF = 1
                If lColT <= 0 Then lColT = 30
                ' The Format strings are converted back to Integer for setBorder. The border
                ' appears only in Spire mode, because setBorder acts only then.
                setBorder(1, lSheetName, Format(lColF, ""), Format(lColT, ""), Format(lRow, ""), Format(lRow, ""))
        End Select
    End Sub
    ''' <summary>
    ''' Returns the height of lRow from Spire or Interop, converted to Single so both engines give
    ''' the same type.
    ''' </summary>
    Public Function getCellHeight(ByVal lSheetName As String, ByVal lRow As Integer) As Single
        If xlsSpireMk > 0 Then
            Return CSng(apExcel2.Worksheets(lSheetName).GetRowHeight(lRow))
        Else
            With apExcel.Worksheets(lSheetName)
                Return CSng(.Rows(lRow).RowHeight)
            End With
        End If
    End Function

End Class
