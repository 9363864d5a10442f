' Writes text, numbers, number formats, fonts, colours and hyperlinks into worksheet cells through
' two back ends: a Spire.Xls workbook in apExcel2 and a late-bound Excel object in apExcel.
' setCellSp and setCellXls each fill one cell; setCellAttr picks the back end for range formatting
' from xlsSpireMk. setCellInit resets the shared gXlsRange buffer and its bounds. setCellPorc then
' turns each buffer entry's mark grid into comma-separated range lists and passes them to
' setCellAttr in batches. Hyperlink text may be rewritten by getHrefDecode and is appended to
' gXlsLink; gXlsNumShift and gXlsSouMk are shared settings read lazily from command assignments.
' Option Compare Text makes InStr, Select Case and the "<>" string tests below case-insensitive.
Option Compare Text

Imports Spire.Xls
Imports office = Microsoft.Office.Core
Imports cellType = garvavan.com.comExcel.xlsCellType
Imports Spire.Xls.Core
Imports System.Runtime.InteropServices

Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one cell through Spire. The number format is applied before the value, so the numeric
    ''' check that follows sees the new format. The background colour is applied even when lText is
    ''' empty.
    ''' </summary>
    Public Sub setCellSp(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer,
        ByVal lRow As Integer, ByVal lLink As String, ByVal lText As String, ByVal lFormat As String, ByVal lFontName As String,
        ByVal lFontSize As Single, ByVal lFontBold As Integer, ByVal lFontItalic As Integer,
        ByVal lFontUnderLine As Integer, ByVal lColor As Integer, ByVal lBColor As Integer)
        '-----------------------------------------------------------------------
        '作用:Spire内核 设置Cell的值
        'lType:0-追加 1-覆盖
        'lLink:超链接 //Money?out=0&line=1O1N1R2000000000000011111111..
        Dim cw As Worksheet, mc As CellRange, ss As String, se As String, si As Integer
        Dim sTmp As String
        ' Any failing call, such as an unknown sheet or a rejected format, is skipped and the
        ' remaining steps still run, so a cell can end up only partly written.
        On Error Resume Next
        ' A call with no text but a background colour skips the text block and only paints the
        ' cell.
        If Len(lText) = 0 And lBColor = 0 Then Exit Sub

        cw = apExcel2.Worksheets(lSheetName)
        With cw
            ' The indexer takes the row first, then the column.
            mc = cw(lRow, lCol)
            If Len(lText) > 0 Then
                '先设置单元格属性
                If Len(lFormat) > 0 Then
                    ' Formats containing "&", "@" or "^" are not applied as number formats on this
                    ' path.
                    If InStr(lFormat, "&") = 0 And InStr(lFormat, "@") = 0 And InStr(lFormat, "^") = 0 Then
                        '2020.12.24  增加数值型转文本型
                        If gXlsNumShift = 0 Then
                            ' A gXlsNumShift of 0 means the setting has not been read yet. A
                            ' setting that reads as 0 is stored as -1, so "XLSNS" is looked up
                            ' only once.
                            gXlsNumShift = Val(getCmdAssign("XLSNS"))
                            If gXlsNumShift = 0 Then gXlsNumShift = -1
                        End If
                        If gXlsNumShift > 0 Then
                            ' getReplace puts a space before each section separator and a space is
                            ' added at the end, so "0.00;-0.00" becomes "0.00 ;-0.00 ".
                            lFormat = getReplace(lFormat, ";", " ;") + " "
                        End If
                        mc.NumberFormat = lFormat
                    End If
                End If

                Select Case lType
                    ' Every lType up to 1 takes this path, which appends lText to the cell's
                    ' existing text unless the value is stored as a number.
                    Case Is <= 1
                        si = 0
                        If mc.Text Is Nothing Then se = "" Else se = mc.Text
                        ' When the text carries sRtnMark, carriage returns are removed so only
                        ' that marker's line breaks remain.
                        If InStr(lText, sRtnMark) > 0 Then lText = Replace(lText, Chr(13), "")
                        ' A number format containing "#", "0", "-" or "$" makes the code try to
                        ' store the text as a number.
                        If InStr(mc.NumberFormat, "#") > 0 Or InStr(mc.NumberFormat, "0") > 0 Or InStr(mc.NumberFormat, "-") > 0 _
                            Or InStr(mc.NumberFormat, "$") > 0 Then  '如有数字格式
                            ' Spaces and thousands commas are stripped first, so "1, 234.50"
                            ' becomes "1234.50". It passes IsNumeric and is written as a number,
                            ' and si = 1 skips the text path.
                            ss = Replace(lText, " ", "")
                            ss = Replace(ss, ",", "")
                            If IsNumeric(ss) Then
                                mc.NumberValue = ss
                                si = 1
                            End If
                        End If
                        If si = 0 Then
                            lText = setChangeUnicode(lText)
                            ' Existing text that starts with "0" and evaluates to zero, such as
                            ' "0" or "0.00", is treated as empty. Appending "12" then gives "12"
                            ' rather than "012".
                            If Val(se) = 0 And Mid(se, 1, 1) = "0" Then se = ""
                            se = se & lText
                            mc.Text = Replace(se, excelCurMark, "")
                        End If

                    ' Type 2 writes the raw text, with no Unicode conversion, append or numeric
                    ' check. Other types write no value but still get the link and font settings.
                    Case 2
                        mc.Text = lText
                End Select

                ' A link is added only when both the cell link and the base address in gXlsLink
                ' are non-empty.
                If Len(lLink) > 0 And Len(gXlsLink) > 0 Then
                    '设置链接
                    If gXlsSouMk < 0 Then gXlsSouMk = getCmdAssignInt("XSou")
                    If sUnitMode = 1 And gXlsSouMk = 0 Then gXlsSouMk = 1   '坚决禁止web金融以链接网页的形t式显示数据，必须针对excel
                    ' Unlike the Excel path, no hyperlink is created here when the cell text is
                    ' empty.
                    If Len(lText) > 0 Then
                        Select Case gXlsSouMk
                            Case 0, 1
                                ' Modes 0 and 1 pass the link through getHrefDecode; any other
                                ' mode keeps it as given.
                                lLink = getHrefDecode(lLink)
                        End Select
                        If gXlsSouMk = 0 Then   '2022.08.11  增加判断
                            ' The two branches differ only in the sys value. getRandom(2) is
                            ' appended as parameter r.
                            lLink = gXlsLink + "?sys=239&sql=" & lLink & "&r=" & getRandom(2)   '金融2.0
                        Else
                            lLink = gXlsLink + "?sys=261&sql=" & lLink & "&r=" & getRandom(2)
                        End If
                        Dim lk As HyperLink  '设置超链接
                        ' The hyperlink is anchored to the cell named by getCellName(col, row) on
                        ' the same sheet.
                        lk = cw.HyperLinks.Add(apExcel2.Worksheets(lSheetName).Range(getCellName(lCol, lRow)))
                        If Not IsNothing(lk) Then
                            lk.Type = Spire.Xls.HyperLinkType.URL
                            lk.TextToDisplay = lText  '有时不一样
                            Dim es As ErrObject = Err()
                            es.Clear()  '只能将错误对像清除，不能用 Err.clear()

                            ' Only the first 1000 characters of the built link are kept as the
                            ' address.
                            lk.Address = Mid(lLink, 1, 1000)  '根据BUG编号：10134得到，之前长度限制为256，最大长度为2080
                        End If
                    End If
                    ' When gXlsUnderLine is off, the underline that comes with the link is
                    ' removed.
                    If Not gXlsUnderLine Then
                        mc.Style.Font.Underline = FontUnderlineType.None
                    End If
                End If
                If Len(lFontName) > 0 Then
                    mc.Style.Font.FontName = lFontName
                    ' Unit mode 22 always ends with Times New Roman, whatever font was requested.
                    Select Case sUnitMode
                        Case 22
                            If mc.Style.Font.FontName <> "Times New Roman" Then
                                mc.Style.Font.FontName = "Times New Roman"
                            End If
                    End Select
                End If
                If lFontSize > 0 Then
                    mc.Style.Font.Size = lFontSize
                End If
                ' A nonzero value converts to True, so these flags can only switch bold or italic
                ' on; 0 leaves the current setting alone.
                If lFontBold <> 0 Then mc.Style.Font.IsBold = lFontBold
                If lFontItalic <> 0 Then mc.Style.Font.IsItalic = lFontItalic
                ' Colour codes go through sysPrint.getColor before they are assigned.
                If lColor <> 0 Then mc.Style.Font.Color = sysPrint.getColor(lColor)
            End If
            If lBColor <> 0 Then  '设置背景色
                mc.Style.Color = sysPrint.getColor(lBColor)
            End If
            mc = Nothing
        End With
    End Sub

    ''' <summary>
    ''' Writes one cell through the late-bound Excel object. Unlike setCellSp, it writes the value
    ''' before the number format, skips the write when the value is unchanged, treats "=" text as a
    ''' formula, and builds the link even when the text is empty.
    ''' </summary>
    Public Sub setCellXls(ByVal lType As Integer, ByVal lSheetName As String, ByVal lCol As Integer,
        ByVal lRow As Integer, ByVal lLink As String, ByVal lText As String, ByVal lFormat As String, ByVal lFontName As String,
        ByVal lFontSize As Single, ByVal lFontBold As Integer, ByVal lFontItalic As Integer,
        ByVal lFontUnderLine As Integer, ByVal lColor As Integer, ByVal lBColor As Integer)
        '-----------------------------------------------------------------------
        '作用:设置Cell的值
        'lType:0-追加 1-覆盖
        'lLink:超链接 //Money?out=0&line=1O1N1R2000000000000011111111..
        Dim ss As String, se As Object, cw As Object, sLink As String
        ' Errors are skipped line by line here too, so a missing sheet or a late-bound member
        ' failure does not stop the call.
        On Error Resume Next
        If Len(lText) = 0 And lBColor = 0 Then Exit Sub

        cw = apExcel.Sheets(lSheetName)
        With cw
            ' se holds the cell's Range object; Value, Font and Interior are reached through late
            ' binding.
            se = .Cells(lRow, lCol)
            If Len(lText) > 0 Then
                Select Case lType
                    Case Is <= 1
                        ss = se.Value
                        If InStr(lText, sRtnMark) > 0 Then lText = Replace(lText, Chr(13), "")
                        ' The text is converted before the comparison, so the comparison sees the
                        ' same form that would be written.
                        lText = setChangeUnicode(lText)  '先设值再取必须NumberFormat = "0000"
                        If ss <> lText Then  '值不一样才设置，不设置的话，取NumberFormat就取不到了
                            ' Text beginning with "=" is set as an R1C1 formula, so any references
                            ' in it must use R1C1 notation.
                            If lText.StartsWith("=") Then  '2024.03.15
                                se.FormulaR1C1 = lText
                            Else
                                ' This uses the same zero-placeholder rule as setCellSp: a leading
                                ' "0" that evaluates to zero is dropped before appending.
                                If Val(ss) = 0 And Mid(ss, 1, 1) = "0" Then ss = ""
                                ss = ss & lText
                                ss = Replace(ss, excelCurMark, "")
                                se.Value = ss
                            End If
                        End If
                    Case 2
                        se.Value = lText
                End Select

                If Len(lLink) > 0 And Len(gXlsLink) > 0 Then
                    '设置链接
                    If gXlsSouMk < 0 Then gXlsSouMk = getCmdAssignInt("XSou")
                    If sUnitMode = 1 And gXlsSouMk = 0 Then gXlsSouMk = 1   '坚决禁止web金融以链接网页的形t式显示数据，必须针对excel
                    ' The decode rule matches setCellSp, but the result goes into sLink, so lLink
                    ' itself is left unchanged.
                    Select Case gXlsSouMk
                        Case 0, 1
                            sLink = getHrefDecode(lLink)
                        Case Else
                            sLink = lLink
                    End Select
                    If gXlsSouMk = 0 Then   '2022.08.11  增加判断
                        sLink = gXlsLink + "?sys=239&sql=" & sLink & "&r=" & getRandom(2)  '金融2.0
                    Else
                        sLink = gXlsLink + "?sys=261&sql=" & sLink & "&r=" & getRandom(2)
                    End If
                    ' Named arguments bind the anchor and address on the late-bound Hyperlinks.Add
                    ' call.
                    apExcel.Sheets(lSheetName).Hyperlinks.Add(Anchor:=apExcel.Sheets(lSheetName).range(getCellName(lCol, lRow)), _
                        Address:=sLink)
                    If Not gXlsUnderLine Then
                        With apExcel.Sheets(lSheetName)
                            .Cells(lRow, lCol).Font.UnderLine = False
                        End With
                    End If
                End If
                If Len(lFormat) > 0 Then
                    ' Unlike the Spire path, "@" formats are applied here; only "&" and "^"
                    ' formats are skipped.
                    If InStr(lFormat, "&") = 0 And InStr(lFormat, "^") = 0 Then
                        '2020.12.24  增加数值型转文本型
                        If gXlsNumShift = 0 Then
                            gXlsNumShift = Val(getCmdAssign("XLSNS"))
                            If gXlsNumShift = 0 Then gXlsNumShift = -1
                        End If
                        If gXlsNumShift > 0 Then
                            lFormat = getReplace(lFormat, ";", " ;") + " "
                        End If
                        se.NumberFormat = lFormat
                    End If
                End If
                If Len(lFontName) > 0 Then
                    se.Font.Name = lFontName
                    Select Case sUnitMode
                        Case 22
                            If se.Font.Name <> "Times New Roman" Then
                                se.Font.Name = "Times New Roman"
                            End If
                    End Select
                End If
                If lFontSize > 0 Then
                    se.Font.Size = lFontSize
                End If
                If lFontBold <> 0 Then se.Font.Bold = lFontBold
                If lFontItalic <> 0 Then se.Font.Italic = lFontItalic
                ' ColorTranslator.ToOle turns the Color into the OLE colour integer that the Excel
                ' object model expects.
                If lColor <> 0 Then se.Font.Color = System.Drawing.ColorTranslator.ToOle(sysPrint.getColor(lColor))
            End If
            If lBColor <> 0 Then  '设置背景色
                se.Interior.Color = System.Drawing.ColorTranslator.ToOle(sysPrint.getColor(lBColor))
            End If
            se = Nothing
        End With
        cw = Nothing
    End Sub

    ''' <summary>
    ''' Rewrites query text token by token, in a fixed order. Multi-word tokens that include spaces
    ''' go first, so their spaces are consumed before single spaces become "s". Digits become
    ''' capital letters last, after the letter substitutions. Example: "fldid=3" becomes "l=3", then
    ''' "lx3", then "lxD".
    ''' </summary>
    Function getHrefDecode(ByVal lSou As String) As String
        '-----------------------------
        '作用:将超链接编码转码
        Dim i As Integer, s As String
        getHrefDecode = lSou
        getHrefDecode = getReplace(getHrefDecode, "in", "u")    '将字段数字转为标记字母(r-Z)
        getHrefDecode = getReplace(getHrefDecode, " and ", "n")
        getHrefDecode = getReplace(getHrefDecode, " or ", "r")
        getHrefDecode = getReplace(getHrefDecode, " between ", "t")
        getHrefDecode = getReplace(getHrefDecode, "fldid", "l")
        getHrefDecode = getReplace(getHrefDecode, "code", "o")
        getHrefDecode = getReplace(getHrefDecode, "yy", "y")
        getHrefDecode = getReplace(getHrefDecode, "mm", "m")
        getHrefDecode = getReplace(getHrefDecode, " ", "s")
        getHrefDecode = getReplace(getHrefDecode, "(", "p")
        getHrefDecode = getReplace(getHrefDecode, ")", "q")
        getHrefDecode = getReplace(getHrefDecode, "=", "x")
        ' Each digit i is replaced by Chr(65 + i), so 0 becomes "A" and 9 becomes "J".
        For i = 0 To 9
            s = Format(i, "0")
            getHrefDecode = getReplace(getHrefDecode, s, Chr(65 + i))
        Next
        ' Commas are handled last and become " and ", after " and " has already been turned into
        ' "n".
        getHrefDecode = getReplace(getHrefDecode, ",", " and ")
    End Function

    ''' <summary>
    ''' Expands single-letter tokens into words and symbols by a fixed sequence of replacements. It
    ''' is Shared, so callers need no form instance.
    ''' </summary>
    Shared Function getHrefEncode(ByVal lSou As String) As String
        '-----------------------------
        '作用:将超链接编码转码
        getHrefEncode = lSou
        getHrefEncode = getReplace(getHrefEncode, "y", "yy")
        getHrefEncode = getReplace(getHrefEncode, "m", "mm")
        getHrefEncode = getReplace(getHrefEncode, "s", " ")
        getHrefEncode = getReplace(getHrefEncode, "p", "(")
        getHrefEncode = getReplace(getHrefEncode, "q", ")")
        getHrefEncode = getReplace(getHrefEncode, "x", "=")
        getHrefEncode = getReplace(getHrefEncode, "o", "code")
        getHrefEncode = getReplace(getHrefEncode, "n", " and ")
        getHrefEncode = getReplace(getHrefEncode, "r", " or ")
        getHrefEncode = getReplace(getHrefEncode, "t", " between ")
        getHrefEncode = getReplace(getHrefEncode, "l", "fldid")
        getHrefEncode = getReplace(getHrefEncode, "u", "in")
    End Function

    ''' <summary>
    ''' Call this before the buffer is filled and before setCellPorc, which loops up to gXlsColMax
    ''' and gXlsRowMax. ReDim(10) gives eleven empty slots, indices 0 to 10.
    ''' </summary>
    Public Sub setCellInit(ByVal lColMax As Integer, ByVal lRowMax As Integer)
        ReDim gXlsRange(10)
        gXlsRangeCnt = 0
        gXlsColMax = lColMax
        gXlsRowMax = lRowMax
        ' A bound of zero or less falls back to 1000.
        If gXlsColMax <= 0 Then gXlsColMax = 1000
        If gXlsRowMax <= 0 Then gXlsRowMax = 1000
    End Sub

    ''' <summary>
    ''' For each buffered entry, scans every column from the top row down. Consecutive rows with
    ''' mark greater than 0 form one run, and each run is added to a comma list as a single cell
    ''' name or a "first:last" pair. The lists are sent to setCellAttr with that entry's formatting.
    ''' </summary>
    Public Sub setCellPorc(ByVal lSheetName As String)
        Dim i As Integer, j As Integer, k As Integer, ls As Integer, le As Integer, l As Integer, lcnt As Integer
        Dim sb As New Text.StringBuilder
        For i = 0 To gXlsRangeCnt - 1
            lcnt = 0 : sb.Clear()
            With gXlsRange(i)
                For j = 1 To gXlsColMax
                    ls = 0 : le = 0
                    For k = 1 To gXlsRowMax
                        If .mark(j, k) > 0 Then
                            ' ls holds the first marked row of the current run and le the latest
                            ' one. Marks at rows 3, 4 and 5 followed by an unmarked row 6 in
                            ' column 2 give getCellName(2,3):getCellName(2,5).
                            If ls = 0 Then ls = k
                            le = k
                        Else
                            If ls > 0 Then
                                lcnt += 1
                                sb.Append(",").Append(getCellName(j, ls))
                                If ls <> le Then sb.Append(":").Append(getCellName(j, le))
                                ' The list is flushed once it holds 21 runs, which keeps each
                                ' range string passed to setCellAttr short. The leading comma is
                                ' removed with Mid(..., 2).
                                If lcnt > 20 Then
                                    setCellAttr(1, lSheetName, Mid(sb.ToString, 2), .format, .fontname, .fontSize,
                                        .fontBold, .fontItalic, .fontUnderline, .fontColor, .backColor)
                                    sb.Clear() : lcnt = 0
                                End If
                            End If
                            ls = 0 : le = 0
                        End If
                    Next
                    ' A run that reaches gXlsRowMax is closed here, after the row loop, and is
                    ' always written in "first:last" form.
                    If ls > 0 Then
                        sb.Append(",").Append(getCellName(j, ls)).Append(":").Append(getCellName(j, le))
                        lcnt += 1
                    End If
                Next
                ' Whatever is left after all columns is sent in one final call.
                If Len(sb.ToString) > 0 Then
                    setCellAttr(1, lSheetName, Mid(sb.ToString, 2), .format, .fontname, .fontSize,
                        .fontBold, .fontItalic, .fontUnderline, .fontColor, .backColor)
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' This overload passes a background of 0, which leaves the background unchanged.
    ''' </summary>
    Public Sub setCellAttr(ByVal lType As Integer, ByVal lSheetName As String, ByVal lRange As String, ByVal lFormat As String,
        ByVal lFontName As String, ByVal lFontSize As Single,
        ByVal lFontBold As Integer, ByVal lFontItalic As Integer, ByVal lFontUnderLine As Integer, ByVal lColor As Integer)
        setCellAttr(lType, lSheetName, lRange, lFormat, lFontName, lFontSize, lFontBold, lFontItalic, lFontUnderLine, lColor, 0)
    End Sub
    Public Sub setCellAttr(ByVal lType As Integer, ByVal lSheetName As String, ByVal lRange As String, ByVal lFormat As String,
        ByVal lFontName As String, ByVal lFontSize As Single,
        ByVal lFontBold As Integer, ByVal lFontItalic As Integer, ByVal lFontUnderLine As Integer, ByVal lColor As Integer, ByVal lBColor As Integer)
        ' A positive xlsSpireMk routes range formatting through Spire.
        If xlsSpireMk > 0 Then
            setCellAttrSp(lType, lSheetName, lRange, lFormat, lFontName, lFontSize, lFontBold, lFontItalic, lFontUnderLine, lColor, lBColor)
        Else
            setCellAttrXls(lType, lSheetName, lRange, lFormat, lFontName, lFontSize, lFontBold, lFontItalic, lFontUnderLine, lColor, lBColor)
        End If
    End Sub
    ''' <summary>
    ''' Applies formatting to each range in a comma-separated list; blank entries are skipped.
    ''' Number formats are set cell by cell so that each cell's current format can be checked first.
    ''' </summary>
    Public Sub setCellAttrSp(ByVal lType As Integer, ByVal lSheetName As String, ByVal lRange As String, ByVal lFormat As String,
        ByVal lFontName As String, ByVal lFontSize As Single,
        ByVal lFontBold As Integer, ByVal lFontItalic As Integer, ByVal lFontUnderLine As Integer, ByVal lColor As Integer, ByVal lBColor As Integer)
        '作用:设置Cell的值
        'lType:0-追加 1-覆盖
        Dim cw As Worksheet, sr() As String, i As Integer, se As String, sn As String
        Dim mc As CellRange, mcs() As CellRange, j As Integer
        On Error Resume Next
        cw = apExcel2.Worksheets(lSheetName)
        sr = lRange.Split(",")
        With cw
        For i = 0 To sr.Length - 1
            If Len(Trim(sr(i))) > 0 Then
                If Len(lFormat) > 0 Then
                    ' A format starting with "&" only marks the range as text further down.
                    If Mid(lFormat, 1, 1) <> "&" Then
                        mcs = .Range(sr(i)).Cells
                        For j = 0 To mcs.Length - 1
                            mc = mcs(j)
                            ' Formats containing "@", "&" or "/" are not applied cell by cell.
                            If InStr(lFormat, "@") = 0 And InStr(lFormat, "&") = 0 And InStr(lFormat, "/") = 0 Then  '此2020.11.20
                                ' When a cell's current format begins with a quoted character, the
                                ' first three characters are kept as a prefix. For example, with
                                ' "k" in quotes followed by 0.00, the new format "#,##0" is
                                ' written as that same quoted "k" followed by #,##0. If the second
                                ' character is "(", ")", "+", "-" or "$", the new format replaces
                                ' the old one entirely.
                                Select Case Mid(mc.NumberFormat, 1, 1)
                                    Case """"
                                        Select Case Mid(mc.NumberFormat, 2, 1)
                                            Case "(", ")", "+", "-", "$"
                                                mc.NumberFormat = lFormat
                                            Case Else
                                                mc.NumberFormat = Mid(mc.NumberFormat, 1, 3) + lFormat
                                        End Select
                                    Case Else
                                        mc.NumberFormat = lFormat
                                End Select
                            End If
                        Next
                        ' The range is right-aligned unless the "nalign" setting is nonzero.
                        If getCmdAssignInt("nalign") = 0 Then   '不需要它自对齐
                            .Range(sr(i)).Style.HorizontalAlignment = HorizontalAlignType.Right
                        End If
                    End If
                End If
                mc = .Range(sr(i))
                If Len(lFormat) > 0 Then
                    ' A "&" prefix sets the text format "@" on the whole range.
                    If Mid(lFormat, 1, 1) = "&" Then    '先设置字段为文本
                        mc.NumberFormat = "@"
                    End If
                End If
                If Len(lFontName) > 0 Then
                    mc.Style.Font.FontName = lFontName
                    Select Case sUnitMode
                        Case 22
                            If mc.Style.Font.FontName <> "Times New Roman" Then
                                mc.Style.Font.FontName = "Times New Roman"
                            End If
                    End Select
                End If
                If lFontSize > 0 Then
                    '2019.12.31
                    mc.Style.Font.Size = lFontSize
                End If
                If lFontBold <> 0 Then mc.Style.Font.IsBold = lFontBold
                If lFontItalic <> 0 Then mc.Style.Font.IsItalic = lFontItalic
                If lColor <> 0 Then mc.Style.Font.Color = sysPrint.getColor(lColor)
                ' The background changes only for a nonzero code, so the shorter setCellAttr
                ' overload never touches it.
                If lBColor <> 0 Then mc.Style.Color = sysPrint.getColor(lBColor)
                mc = Nothing
            End If
        Next
        End With
    End Sub

End Class
