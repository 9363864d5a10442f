' Picks and resolves workbook files, worksheets and marker cells for the comExcel form, sending
' each sheet operation either to Spire.Xls (apExcel2, when xlsSpireMk is above 0) or to Excel
' automation (apExcel). openXls opens or creates the workbook named by apExcelFile and can write
' an HTML page pair next to it. getExcelParm splits a book/sheet params text, and the getSheetName
' and getExcel routines turn a name, an index or an empty value into a real sheet name, searching
' for gXlsDefMark when no name is given. setBaseCell finds a marker text and returns its row and
' column, sharing curSheet, the last-hit cache xlsMark* and the miss list excelMarkListN across
' calls. Spire sheet indices start at 0 and automation indices start at 1, and Option Compare Text
' makes plain comparisons ignore case.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Spire.Xls
Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens or creates the workbook at apExcelFile, then sets apExcelOpen to 2 for lKind below 10
    ''' and to -1 otherwise. A missing file is created only when lKind is 5 or less; otherwise the
    ''' method returns before any visibility or state change. Errors are ignored throughout, so a
    ''' failed Open or SaveAs still falls through to the later steps.
    ''' </summary>
    Public Sub openXls(lKind As Integer, lFileId As String, lExtFile As String)
        Dim xlsFile As String
        Dim noKk, sKk As Integer
        On Error Resume Next
        '開檔模式 1=新增 ,9=唯讀 2=讀寫
        '檔案名稱
        noKk = 0
        xlsFile = apExcelFile
        ' Dir$ returns an empty string when the file is absent, so a zero length selects the
        ' create branch.
        sKk = Len(Dir$(xlsFile))
        If sKk = 0 Then
            '檔案尚未建立
            Select Case lKind
                Case Is <= 5
                    apExcel.Application.Workbooks.Add()
                    ' The format follows the name: one containing .xlsx, ignoring case, is saved
                    ' as an Open XML workbook, and any other name in the older normal format.
                    apExcel.Application.ActiveWorkbook.SaveAs(xlsFile, If(InStr(1, xlsFile, ".xlsx") > 0, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook, Microsoft.Office.Interop.Excel.XlFileFormat.xlWorkbookNormal))
                Case Else
                    Exit Sub
            End Select
        Else
            '檔案已建立
            If noKk = 0 Then
                apExcel.Application.Workbooks.Open(xlsFile)
                ' An existing file is saved back in place right after opening. With gExcelVer 15
                ' or higher the .xlsx test picks Open XML or xlExcel8, versions 12 to 14 always
                ' get xlExcel8, and other versions skip the save.
                Select Case gExcelVer
                    Case Is >= 15
                        If InStr(1, xlsFile, ".xlsx", CompareMethod.Text) > 0 Then
                            apExcel.Application.ActiveWorkbook.SaveAs(xlsFile, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook)
                        Else
                            apExcel.Application.ActiveWorkbook.SaveAs(xlsFile, Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8)
                        End If
                    Case 12 To 14
                        apExcel.Application.ActiveWorkbook.SaveAs(xlsFile, Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8)
                End Select
            End If
        End If
        stdForm.setDoevent()
        ' Excel is shown only when sshowMsg is 0; the same flag gates the minimizing at the end.
        If sshowMsg = 0 Then
            apExcel.Application.Visible = True
        End If
        Select Case lKind
            Case Is < 10
                Err.Clear()
                apExcelOpen = 2
                '利用excel 轉成 htm
                If Val(getCmdAssign("XLSHTM")) > 0 Then
                    Dim sOut, sOut2, sItem, sDoc, sHdoc, sKk2 As String
                    sHdoc = ""
                    '將檔案全名還原為xls檔案
                    sKk2 = Dir$(xlsFile)
                    ' .xlsx must be removed before .xls, or a.xlsx would leave a trailing x. Dir$
                    ' gives only the file name, so a.xlsx in any folder becomes a.
                    sKk2 = getReplace(getReplace(sKk2, ".xlsx", ""), ".xls", "")
                    '預期的html檔名
                    sOut = getReplace(getReplace(xlsFile, ".xlsx", ".htm"), ".xls", ".htm")
                    '預期的itemhtml檔名
                    sOut2 = getReplace(getReplace(xlsFile, ".xlsx", "item.htm"), ".xls", "item.htm")
                    '刪除以上檔案
                    Kill(sOut)
                    ' Kill on an absent file raises an error that On Error Resume Next skips, so a
                    ' first run is harmless. For C:\out\a.xls the pages are C:\out\a.htm and
                    ' C:\out\aitem.htm.
                    Kill(sOut2)

                    '把xlssmp.htm 讀出放在 sHdoc中
                    sDoc = sPath & "xlssmp.htm"
                    FreeFile()
                    Err.Clear()
                    ' An empty read, from a missing or blank template, triggers the built-in
                    ' frameset below. In that frameset a 35-pixel item bar sits above the
                    ' workbook, and the text after #item# is a download link.
                    sHdoc = readFileText(sDoc)
                    If Len(sHdoc) = 0 Then
                        '若讀取失敗則換成內定值
                        sHdoc = "<html><frameset rows='35,*' frameborder='0' border='0' framespacing='0'>" & sRtnMark
                        sHdoc = sHdoc & "<frame src='#file#item.htm'  frameborder='0' border='0' framespacing='0' scrolling='no' >" & sRtnMark
                        sHdoc = sHdoc & "<frame src='#file#" & getDefXls() & "'  frameborder='0'  border='0' framespacing='0'  scrolling='auto'>" & sRtnMark
                        sHdoc = sHdoc & "</frameset></html>" & sRtnMark
                        sHdoc = sHdoc & "#item#" & sRtnMark
                        sHdoc = sHdoc & "<html><a href='#file#" & getDefXls() & "' target='_blank'>下載檔案請於本處按右鍵並選另存目標</a></html>"
                    End If
                    '將 #file# 改為正確的 sKk2
                    sHdoc = getReplace(sHdoc, "#file#", sKk2)
                    ' Text before #item# goes to the main page and text after its six characters
                    ' goes to the item page. Without the marker the whole template becomes the
                    ' main page and sItem is never assigned.
                    If InStr(1, sHdoc, "#item#", CompareMethod.Text) > 0 Then
                        sItem = Mid(sHdoc, InStr(1, sHdoc, "#item#", CompareMethod.Text) + 6)
                        sHdoc = Mid(sHdoc, 1, InStr(1, sHdoc, "#item#", CompareMethod.Text) - 1)
                    End If

                    writeFileText(sOut, sHdoc)
                    writeFileText(sOut2, sItem)
                End If
            Case Else
                print(9)
                apExcelOpen = -1
        End Select
        stdForm.setDoevent()
        If sshowMsg = 0 Then
            ' When Excel was shown, it is minimized again whatever lKind is.
            Select Case lKind
                Case Is <= 1
                    apExcel.Application.WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMinimized
                Case Else
                    apExcel.Application.WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMinimized
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Builds the workbook path. An lExtFile that already contains the getDefXls() extension or
    ''' .csv is returned as is. One with plain .xls loses it before the default extension is
    ''' appended, so if getDefXls() returned .xlsx, rep.xls would become rep.xlsx. An empty lExtFile
    ''' gives ~w plus lFileId in the output folder, e.g. ~w12 for lFileId 12.
    ''' </summary>
    Public Function getExcelName(lFileId As String, lExtFile As String) As String
        If Len(lExtFile) > 0 Then
            If InStr(1, lExtFile, getDefXls(), CompareMethod.Text) = 0 AndAlso InStr(1, lExtFile, ".csv", CompareMethod.Text) = 0 Then
                If InStr(lExtFile, ".xlsx", CompareMethod.Text) = 0 AndAlso InStr(lExtFile, ".xls", CompareMethod.Text) > 0 Then lExtFile = getReplace(lExtFile, ".xls", "")
                getExcelName = lExtFile & getDefXls()
            Else
                getExcelName = lExtFile
            End If
        Else
            getExcelName = getOutPath() & "~w" & lFileId & getDefXls()
        End If
    End Function
    Public Function getSheetName(lOrgSheet As String) As String
        If xlsSpireMk > 0 Then
            Return getSheetNameSP(lOrgSheet)
        Else
            Return getSheetNameXls(lOrgSheet)
        End If
    End Function
    ''' <summary>
    ''' With no name given, starts from curSheet or else sheet 0. If gXlsDefMark is set, the first
    ''' sheet holding that mark wins and is returned at once. A surviving name is checked against
    ''' every sheet name ignoring case: a match returns the caller's spelling, so sheet1 comes back
    ''' for a sheet named Sheet1, and no match falls back to the first sheet.
    ''' </summary>
    Public Function getSheetNameSP(lOrgSheet As String) As String
        Dim mI As Integer

        If Len(lOrgSheet) = 0 Then
            ' On Error Resume Next stays active for the rest of the method, so a bad curSheet
            ' leaves lOrgSheet empty and the next line falls back.
            On Error Resume Next
            'spire不支援selectedSheet
            If Len(curSheet) > 0 Then lOrgSheet = apExcel2.Worksheets(curSheet).Name
            If Len(lOrgSheet) = 0 Then lOrgSheet = apExcel2.Worksheets(0).Name
            curSheet = lOrgSheet
            If Len(gXlsDefMark) > 0 Then
                Dim sheet As Spire.Xls.Worksheet
                Dim ranges As Spire.Xls.CellRange()

                For mI = 0 To apExcel2.Worksheets.Count - 1
                    sheet = apExcel2.Worksheets(mI)
                    ranges = sheet.FindAllString(gXlsDefMark, False, False)
                    ' Any hit is enough, since the loop body returns on the first one.
                    For Each item As Spire.Xls.CellRange In ranges
                        lOrgSheet = sheet.Name
                        curSheet = lOrgSheet
                        Return lOrgSheet
                    Next
                    sheet = Nothing
                Next
            End If
        End If
        '預設比較大小寫相容,所以改用LCase做轉換
        For mI = 0 To apExcel2.Worksheets.Count - 1
            If LCase(apExcel2.Worksheets(mI).Name) = LCase(lOrgSheet) Then
                Return lOrgSheet
            End If
        Next
        lOrgSheet = apExcel2.Worksheets(0).Name
        Return lOrgSheet
    End Function
    ''' <summary>
    ''' An empty name becomes the active sheet or else Sheets(1), and with gXlsDefMark set each
    ''' sheet is searched until one holds the mark. The chosen sheet is selected before its name is
    ''' returned, so the call changes the active sheet.
    ''' </summary>
    Public Function getSheetNameXls(lOrgSheet As String) As String
        On Error Resume Next
        If Len(lOrgSheet) = 0 Then
            lOrgSheet = apExcel.Application.ActiveSheet.Name
            If Len(lOrgSheet) = 0 Then lOrgSheet = apExcel.Sheets(1).name
            If Len(gXlsDefMark) > 0 Then
                Dim i As Integer, mSheet As Object
                For i = 1 To apExcel.Sheets.Count
                    mSheet = apExcel.Sheets(i)
                    setBase(mSheet.name)
                    ' setBase first selects A1. If Find returns nothing, Activate fails silently,
                    ' so the test below reads the active cell's text rather than Find's result.
                    mSheet.Cells.Find(gXlsDefMark).Activate()
                    If InStr(1, mSheet.Application.ActiveCell.Text, gXlsDefMark, CompareMethod.Text) > 0 Then
                        lOrgSheet = mSheet.name
                        Exit For
                    End If
                    mSheet = Nothing
                Next
            End If
        End If
        apExcel.Application.Sheets(lOrgSheet).Select()
        getSheetNameXls = lOrgSheet
    End Function
    ''' <summary>
    ''' lSheetIdx counts from 1. Spire receives lSheetIdx - 1, so 1 maps to Worksheets(0), while
    ''' automation uses Sheets(1) unchanged.
    ''' </summary>
    Public Function getSheetName(lSheetIdx As Integer) As String
        If xlsSpireMk > 0 Then
            Return getSheetNameSP(lSheetIdx - 1)
        Else
            Return getSheetNameXls(lSheetIdx)
        End If
    End Function
    ''' <summary>
    ''' Negative indexes become 0, and an empty name after an error falls back to the first sheet;
    ''' the result becomes curSheet.
    ''' </summary>
    Public Function getSheetNameSP(lSheetIdx As Integer) As String
        Dim xlsSheet As String
        On Error Resume Next
        If lSheetIdx < 0 Then lSheetIdx = 0
        xlsSheet = apExcel2.Worksheets(lSheetIdx).Name
        If Len(xlsSheet) = 0 Then xlsSheet = apExcel2.Worksheets(0).Name
        curSheet = xlsSheet
        Return xlsSheet
    End Function
    ''' <summary>
    ''' Selects the sheet as well as naming it but, unlike the Spire path, leaves curSheet
    ''' unchanged.
    ''' </summary>
    Public Function getSheetNameXls(lSheetIdx As Integer) As String
        Dim xlsSheet As String
        On Error Resume Next
        If lSheetIdx < 0 Then lSheetIdx = 0
        xlsSheet = apExcel.Application.Sheets(lSheetIdx).name
        apExcel.Application.Sheets(lSheetIdx).Select()
        Return xlsSheet
    End Function
    Public Sub getExcel(lKind As Integer, ByRef lOrgSheet As String)
        If xlsSpireMk > 0 Then
            getExcelSP(lKind, lOrgSheet)
            Exit Sub
        End If
        getExcelXls(lKind, lOrgSheet)
    End Sub
    Public Sub getExcelSP(lKind As Integer, ByRef lOrgSheet As String)

        On Error Resume Next
        lOrgSheet = getSheetNameSP(lOrgSheet)
    End Sub
    ''' <summary>
    ''' An empty name is resolved and selected through getSheetNameXls; a given name is selected
    ''' directly without checking it.
    ''' </summary>
    Public Sub getExcelXls(lKind As Integer, ByRef lOrgSheet As String)
        On Error Resume Next
        If Len(lOrgSheet) = 0 Then
            lOrgSheet = getSheetNameXls(lOrgSheet)
        Else
            apExcel.Application.Sheets(lOrgSheet).Select()
        End If
    End Sub
    ''' <summary>
    ''' Splits book/sheet params text. lParm is appended after a space first, so the text always has
    ''' one: everything after the first space becomes lParm with a leading space. Example:
    ''' rep.xls/Data with lParm a=1 gives lExcel rep.xls, lSheet Data and lParm " a=1".
    ''' </summary>
    Public Sub getExcelParm(lOrgText As String, ByRef lExcel As String, ByRef lSheet As String, ByRef lParm As String)
        Dim mOrgText, sep As String
        mOrgText = lOrgText & " " & lParm
        lParm = ""
        curSheet = lSheet
        If InStr(mOrgText, " ", CompareMethod.Text) > 0 Then
            lParm = " " & Trim(Mid(mOrgText, InStr(mOrgText, " ", CompareMethod.Text)))
            mOrgText = Trim(Mid(mOrgText, 1, InStr(mOrgText, " ", CompareMethod.Text) - 1))
        End If
        lExcel = mOrgText
        '判斷有沒有切開資料
        If InStr(mOrgText, "/", CompareMethod.Text) > 0 Then sep = "/"
        ' If both / and backslash appear, backslash wins because it is tested last.
        If InStr(mOrgText, "\", CompareMethod.Text) > 0 Then sep = "\"
        If Len(sep) > 0 Then
            lExcel = Trim(Mid(mOrgText, 1, InStr(mOrgText, sep, CompareMethod.Text) - 1))
            'lSheet改變，所以原本若為數字，現在會變為文字，所以part的改變有讀取不到
            lSheet = Trim(Mid(mOrgText, InStr(mOrgText, sep, CompareMethod.Text) + 1))
            ' A sheet part containing = is a parameter: rep.xls/x=2 with empty lParm yields an
            ' empty lSheet and lParm " x=2 ".
            If InStr(lSheet, "=", CompareMethod.Text) > 0 Then
                lParm = " " & lSheet & lParm
                lSheet = ""
            End If
            ' Without a separator, curSheet keeps the incoming lSheet set above.
            curSheet = lSheet
        End If
    End Sub
    ''' <summary>
    ''' In Excel automation this selects A1 on the named sheet; the Spire path takes no action.
    ''' </summary>
    Public Sub setBase(lSheetName As String)
        If xlsSpireMk > 0 Then
            setBaseSP(lSheetName)
            Exit Sub
        End If
        setBaseXls(lSheetName)
    End Sub
    Public Sub setBaseSP(lSheetName As String)
    End Sub
    Public Sub setBaseXls(lSheetName As String)
        On Error Resume Next
        apExcel.Sheets(lSheetName).range("a1").select()
    End Sub
    Public Sub getExcelContent(lType As Integer, lSheetName As String)

    End Sub
    ''' <summary>
    ''' Returns -1, the VB True value, when gExcelContent contains lMark ignoring case, and 0
    ''' otherwise.
    ''' </summary>
    Public Function checkMark(lType As Integer, lMark As String) As Integer

        If InStr(1, gExcelContent, lMark, CompareMethod.Text) > 0 Then checkMark = -1 Else checkMark = 0

    End Function
    ''' <summary>
    ''' An empty mark returns 0 and leaves lCol, lRow and rtnMarkValue untouched. Otherwise
    ''' rtnMarkValue is cleared first, so no stale value leaks into this call.
    ''' </summary>
    Public Function setBaseCell(lType As Integer, ByRef lSheetName As String, ByRef lCol As Integer, ByRef lRow As Integer, lXlsMark As String) As Integer

        If Len(lXlsMark) = 0 Then setBaseCell = 0 : Exit Function
        rtnMarkValue = ""
        If xlsSpireMk > 0 Then
            Return setBaseCellSP(lType, lSheetName, lCol, lRow, lXlsMark)
        Else
            Return setBaseCellXls(lType, lSheetName, lCol, lRow, lXlsMark)
        End If

    End Function
    ''' <summary>
    ''' Returns the first matching cell's row and column through lCol and lRow, with the cell text
    ''' minus the mark in rtnMarkValue; a cell holding #qty#12 searched for #qty# gives 12. The
    ''' result is -1 unless a branch below sets 0.
    ''' </summary>
    Public Function setBaseCellSP(lType As Integer, ByRef lSheetName As String, ByRef lCol As Integer, ByRef lRow As Integer, lXlsMark As String) As Integer
        On Error Resume Next
        Dim rtnKk As Integer = -1
        Dim lKk As Integer = 0
        Dim m1Sheet, wkSheet As Spire.Xls.Worksheet
        m1Sheet = apExcel2.Worksheets(lSheetName)
        wkSheet = m1Sheet
        lCol = 0
        lRow = 0
        excelPlusRow = 0
        '找到了對於效率會大幅提升，大概從30-70%，所以用這個方式來減少效率的拖累 20140123
        If xlsMarkList = lXlsMark AndAlso InStr(lXlsMark, "[", CompareMethod.Text) = 0 Then
            lRow = xlsMarkRow
            lCol = xlsMarkCol
            rtnMarkValue = xlsMarkValue
        Else
            Dim ranges As Spire.Xls.CellRange()
            ranges = wkSheet.FindAllString(lXlsMark, False, False)

            If ranges.Length > 0 Then
                lRow = ranges(0).Row
                lCol = ranges(0).Column
                xlsMarkList = lXlsMark
                xlsMarkRow = lRow
                xlsMarkCol = lCol
                xlsMarkValue = getReplace(ranges(0).Value, lXlsMark, "")
                rtnMarkValue = xlsMarkValue
            ElseIf lType <= 1 OrElse lType = 8 Then
                rtnKk = 0
            ElseIf InStr(1, lXlsMark, "#pt", CompareMethod.Text) > 0 Then
                ' Marks containing #pt return 0 before the final clamp, so lCol and lRow stay 0.
                Return 0
            ElseIf Len(excelMarkListN) = 0 OrElse InStr(1, "|" & excelMarkListN, "|" & lXlsMark & "|", CompareMethod.Text) = 0 Then
                Dim mb As Integer
                For mb = 0 To apExcel2.Worksheets.Count - 1
                    ranges = apExcel2.Worksheets(mb).FindAllString(lXlsMark, False, False)
                    If ranges.Length > 0 Then
                        lRow = ranges(0).Row
                        lCol = ranges(0).Column
                        xlsMarkValue = getReplace(ranges(0).Value, lXlsMark, "")
                        rtnMarkValue = xlsMarkValue
                        ' A hit on another sheet redirects the caller there through ByRef
                        ' lSheetName, but it does not refresh the cache.
                        lSheetName = apExcel2.Worksheets(mb).Name
                        lKk = 1
                        Exit For
                    End If
                Next
                ' Recording a miss lets later calls skip the all-sheet scan; the result still
                ' stays -1 on this path.
                If lKk = 0 Then
                    excelMarkListN &= lXlsMark & "|"
                End If

            End If

            ' Marks containing # are recorded once in excelMarkList and become excelCurMark; cache
            ' hits skip this step.
            If InStr(lXlsMark, "#", CompareMethod.Text) > 0 Then
                If Len(excelMarkList) = 0 OrElse InStr(1, excelMarkList, lXlsMark, CompareMethod.Text) = 0 Then
                    excelMarkList &= lXlsMark & "|"
                End If
                excelCurMark = lXlsMark
            End If
        End If

        ' lType 8 returns before the clamp, so a miss leaves lCol and lRow at 0.
        If lType = 8 Then
            Return rtnKk
        End If
        wkSheet = Nothing
        ' Every other path clamps to 1, so an unfound mark points the caller at A1.
        If lCol <= 0 Then lCol = 1
        If lRow <= 0 Then lRow = 1

        Return rtnKk
    End Function
End Class
