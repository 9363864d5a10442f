' Converts a spreadsheet into a CSV file and returns that file's path, or "" after reporting an
' error through stdForm.setMessage. The SCSV setting decides between two routes: queue the
' conversion on a server through comDB and poll the stl13 table for the result, or open the file
' in a local Excel instance over COM. On the Excel route, lFile is split into a file name and a
' sheet part. The sheet part either names one sheet, picks one by "$n", or selects several sheets
' by wildcard, in which case their per-sheet CSVs are merged into one. Option Compare Text makes
' InStr, Replace and the Select Case string ranges below ignore case.
Option Compare Text
Imports System.Net.Mail
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Imports Spire.Xls
Imports System.Runtime.InteropServices
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Text.Encoding
Imports System.Data.SqlClient
Imports System.DirectoryServices.AccountManagement
Imports System.Reflection
Imports System.ComponentModel
Imports Spire.Pdf
Imports Spire.Pdf.Exporting.XPS.Schema

Partial Public Class common

    ''' <summary>
    ''' excel 轉換為 .csv
    ''' </summary>
    ''' <param name="lType">1 .csv  2 .xlsx  3 .txt</param>
    ''' <param name="lFile">
    '''  file, sheetid 
    '''  file, sheet.*
    '''  sheet = '$1'
    '''  去除 *,? 不處理
    '''  去除 "$, @ , \r, \n replace 空白
    '''  分割檔名 為 file,sheet 
    ''' </param>
    Public Shared Function excelToCsvXls(lType As Integer, lFile As String) As String
        Dim fn1 As String
        Dim fn As String
        Dim csvFile As String
        Dim i As Integer
        Dim s As Integer
        Dim onlyEXCEL As Integer
        Dim nowTB As String
        Dim allSheetCount As Integer
        Dim allSheetStrings As String()
        Dim allSheetFiles As String()
        Dim actionCount As Integer
        Dim odsMark As Integer
        Dim quoteText As Integer

        ' SCSV 1 sends only files whose name contains ".ods" to the server, SCSV 2 sends every
        ' file, and any other value uses local Excel.
        Select Case Val(getCmdAssign("SCSV"))
            Case 1
                If InStr(1, lFile, ".ods") > 0 Then
                    odsMark = 1
                End If
            Case 2
                odsMark = 1
        End Select

        ''convert中心
        If odsMark > 0 Then
            Dim sql As String
            Dim aSign As Integer

            ' The shared counter is bumped so this request gets its own rptid, which the polling
            ' query uses to find the matching result row.
            sHMSCounter += 1
            Call getOutPath()
            aSign = sHMSCounter
            Call comDB.genODSFile(11, lType, aSign, 1, 0, 0, lFile)
            ' Only finished rows (procmk=1) for this computer and this request id are read. Single
            ' quotes in the computer name are doubled so it stays a valid literal.
            sql = "select top 3 * from stl13 where kinds=11 and procmk=1 and locname=N'" & Replace(sComputerName, "'", "''") & "' and rptid=" & Format(aSign, "0") &
                        " order by trsdate desc, trstime desc"
            ' The table is polled up to 200 times, with setSleep(3) before each read. The loop
            ' returns on the first row found, so at most one of the "top 3" rows is ever consumed.
            For actionCount = 1 To 200
                Call comDB.setSleep(3)
                If comDB.tableOpen(1, 22, sql, "stl13") Then
                    For Each r As System.Data.DataRow In comDB.tableGetSource(22).Rows
                        Dim sql1 As String

                        ' The update filter is rebuilt from the row's own key columns, so
                        ' tableUpdate touches only this result row.
                        sql1 = " where kinds=" & Format(r("kinds"), "0")
                        sql1 &= " and types=" & Format(r("types"), "0")
                        sql1 &= " and rptid=" & Format(r("rptid"), "0")
                        sql1 &= " and cycle=" & Format(r("cycle"), "0")
                        sql1 &= " and ymf=" & Format(r("ymf"), "0")
                        sql1 &= " and ymt=" & Format(r("ymt"), "0")
                        sql1 &= " and outmode=" & Format(r("outmode"), "0")
                        sql1 &= " and trsdate=" & Format(r("trsdate"), "0")
                        sql1 &= " and trstime=" & Format(r("trstime"), "0")

                        lFile = sWorkPath & r("outfile")
                        ' The binary column outcontent is written to a file under sWorkPath, named
                        ' by the row's outfile value.
                        Call comDB.imageFileGen(r, "outcontent", lFile)

                        ' procmk 3 marks the row as consumed, so a later poll with the same id
                        ' will not pick it up again.
                        r("procmk") = 3
                        Call comDB.tableUpdate(22, r, sql1)
                        Return lFile
                    Next
                End If
            Next

            ' Reached only when every polling attempt found no finished row.
            stdForm.setMessage(9, "伺服器無法轉換檔案，請與系統維護人員聯絡!")
            Return ""

        Else
            Dim fSheet As String = ""
            Dim xmlMark As Integer = 0

            ' From here on a failing COM call does not throw. Failures are seen only through the
            ' Err.Number checks that follow, so each Err.Clear must come right before the step it
            ' guards.
            On Error Resume Next

            fn1 = lFile
            ' Splits at the first comma into file (fn1) and sheet part (fn). With no comma, fn is
            ' Nothing, and Trim turns it into "".
            i = InStr(lFile, ",")
            If i > 0 Then
                fn1 = Left(lFile, i - 1)
                fn = Mid(lFile, i + 1)
            End If
            fn1 = Trim(fn1)
            fn = Trim(fn)

            ' Dir returns the bare file name when the file exists and "" otherwise. That bare name
            ' is later used to look the workbook up in Excel's Workbooks collection.
            nowTB = Dir(fn1)

            If InStr(fn, "$") > 0 Then
                ' The three characters from "$" are compared as text. "$2" and "$12" fall in the
                ' "$1" to "$9" range and stay sheet indexes. "Data$" yields "$", which is outside
                ' the range, so it sets tag mode 1 and becomes "Data".
                Select Case Mid(fn, InStr(fn, "$"), 3)
                    Case "$1" To "$9"
                    Case Else
                        onlyEXCEL = 1
                        fn = Replace(fn, "$", "")
                End Select
            End If

            ' "@" sets tag mode 2. Both tag modes force the merge step later, where each line is
            ' prefixed with its sheet name.
            If InStr(fn, "@") > 0 Then
                onlyEXCEL = 2
                fn = Replace(fn, "@", "")
            End If

            Dim iStar As String
            Dim iExcl As String
            Dim iXrelse As String
            Dim iSheetId As Integer
            Dim excelName As String

            ' iStar is the sheet part without "*" and is used as a name prefix, e.g. "Sales*"
            ' selects sheets whose names start with "Sales". iExcl is only tested for being blank,
            ' which is true when no sheet part was given. iXrelse keeps an unlikely default unless
            ' iStar contains "?". In that case it becomes the sheet part without "?", used as a
            ' substring match, e.g. "?North" matches any name containing "North".
            iStar = Replace(fn, "*", "", 1, -1, vbTextCompare)
            iExcl = Replace(fn, "*", Chr(255))
            iXrelse = "ZZZZZZZZZZXX"
            If InStr(iStar, "?") > 0 Then
                iXrelse = Replace(fn, "?", "")
            End If

            If Len(nowTB) = 0 Then
                Call stdForm.setMessage(9, "Excel 檔案錯誤, 無法開啟 (" & fn1 & ")" & sRtnMark & Err.Description)
                Return ""
            End If

            Err.Clear()
            ' A new Excel instance is created each call and must be quit and released on every
            ' exit path, as done below.
            Dim sprExcel As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")

            ' The third argument opens the workbook read-only.
            sprExcel.Application.Workbooks.Open(fn1, Type.Missing, True, Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                                  Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing)

            If Err.Number Then
                ' A bare file name that failed to open is retried relative to the current
                ' directory.
                If InStr(fn1, "\") = 0 Then
                    Err.Clear()
                    sprExcel.Application.Workbooks.Open(CurDir() & "\" & fn1, Type.Missing, True, Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                                  Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing)
                End If
            End If
            If Err.Number Then
                Call stdForm.setMessage(9, "Excel 檔案錯誤, 無法開啟 (" & fn1 & ")" & sRtnMark & Err.Description)
                sprExcel.Quit()
                Marshal.ReleaseComObject(sprExcel)
                Return ""
            End If


            ' Alerts are suppressed so SaveAs can overwrite and switch format without a prompt.
            sprExcel.DisplayAlerts = False

            ' XML workbooks always take Excel's own CSV export, whatever XLSRPL says.
            If InStr(1, nowTB, ".xml") > 0 Then xmlMark = 1


            Dim wb As Microsoft.Office.Interop.Excel.Workbook
            wb = sprExcel.Workbooks(nowTB)

            If Len(fn) > 0 Then
                ' And binds tighter than Or, so one sheet is exported when the sheet part has no
                ' wildcard or contains "$". "Sheet1" and "$2" come here, while "Sales*" goes on to
                ' the sheet loop.
                If InStr(fn, "*") = 0 And InStr(fn, "?") = 0 Or
                    InStr(fn, "$") > 0 Then
                    csvFile = getRandom(6) & ".csv"
                    fSheet = csvFile

                    Err.Clear()

                    If InStr(fn, "$") > 0 Then
                        ' "$3" selects the third sheet, and "$" or "$0" fall back to the first.
                        ' The index is turned into the sheet's name for the steps below.
                        iSheetId = Val(Mid(fn, InStr(fn, "$") + 1))
                        If iSheetId <= 0 Then iSheetId = 1
                        fn = wb.Sheets(iSheetId).name
                    End If

                    ' Excel's own export first marks line breaks as "$cr$" and commas as "$s$"
                    ' inside the cells, so they cannot split rows or fields in the CSV. Format 6
                    ' is Excel's CSV format.
                    If Val(getCmdAssign("XLSRPL")) = 0 OrElse xmlMark > 0 Then
                        wb.Sheets(fn).Cells.Replace(What:=vbCrLf, Replacement:="$cr$", LookAt:=2, SearchOrder:=1, MatchCase:=False)
                        wb.Sheets(fn).Cells.Replace(What:=Chr(10), Replacement:="$cr$", LookAt:=2, SearchOrder:=1, MatchCase:=False)
                        wb.Sheets(fn).Cells.Replace(What:=",", Replacement:="$s$", LookAt:=2, SearchOrder:=1, MatchCase:=False)

                        ' CSV export writes only the active sheet, hence the Activate.
                        wb.Sheets(fn).Activate()
                        wb.SaveAs(csvFile, 6, Type.Missing, Type.Missing, Type.Missing, False)
                        If Err.Number Then
                            Call stdForm.setMessage(9, "Excel 工作檔定義轉換錯誤 (" & fn1 & "/" & fn & ")" & sRtnMark & Err.Description)
                            fSheet = ""
                        End If
                    Else
                        ' The manual export reads the used range as a 1-based two-dimensional
                        ' array. It drops line feeds, tabs and double quotes, and marks ASCII and
                        ' full-width commas as "$s$". Each row is appended to the file as soon as
                        ' it is built.
                        Dim tsht As Object
                        Dim tvar As Object
                        Dim r As Long, c As Long, tstr As String
                        Dim cb As StringBuilder

                        tsht = wb.Sheets(fn)
                        tvar = tsht.UsedRange.Value

                        If Err.Number Then
                            Call stdForm.setMessage(9, "Excel 工作檔定義讀取錯誤 (" & fn1 & "/" & fn & ")" & sRtnMark & Err.Description)
                            fSheet = ""
                        Else
                            cb = New StringBuilder
                            For r = 1 To UBound(tvar)
                                For c = 1 To UBound(tvar, 2)
                                    tstr = tvar(r, c)
                                    tstr = Replace(tstr, Chr(10), "")
                                    tstr = Replace(tstr, Chr(9), "")
                                    tstr = Replace(tstr, ",", "$s$")
                                    tstr = Replace(tstr, "，", "$s$")
                                    tstr = Replace(tstr, """", "")
                                    If c > 1 Then cb.Append(",")
                                    cb.Append(tstr)
                                Next
                                cb.AppendLine()
                                Call comIO.writeFileText(1, csvFile, cb.ToString, -1)
                                cb.Clear()
                            Next
                        End If
                        tsht = Nothing
                        Call comExcel.getSpire()
                    End If

                    Err.Clear()

                    ' Skips the multi-sheet loop. Because the sheet part has no wildcard here, the
                    ' merge step after rend is skipped too, and fSheet is returned as set above.
                    GoTo rend
                End If
            End If

            allSheetCount = wb.Sheets.Count

            ' The arrays are indexed 1 to allSheetCount to match Excel's 1-based sheet numbers;
            ' slot 0 is unused.
            ReDim allSheetStrings(allSheetCount)
            ReDim allSheetFiles(allSheetCount)

            If IsNothing(iStar) Then iStar = ""
            If IsNothing(iExcl) Then iStar = ""
            If IsNothing(iXrelse) Then iStar = ""

            For s = 1 To allSheetCount
                Dim cn1 As String, xc1 As String
                Dim xc2 As String, xc3 As String


                With wb.Sheets(s)
                    cn1 = .Name
                    xc1 = " "
                    xc2 = ""
                    ' Spaces are stripped from the sheet name. The stripped form is used both for
                    ' matching and as the tag written in front of merged lines.
                    xc3 = getReplace(cn1, xc1, xc2)

                    .Name = cn1
                End With

                excelName = xc3
                ' A sheet is exported if its stripped name starts with iStar, if no sheet part was
                ' given (every sheet then qualifies), or if it contains iXrelse.
                If excelName.StartsWith(iStar) OrElse
                        String.IsNullOrWhiteSpace(iExcl) OrElse
                        InStr(excelName, iXrelse) > 0 Then
                    allSheetFiles(s) = getRandom(6) & ".csv"
                    allSheetStrings(s) = excelName

                    Err.Clear()
                    ' Selecting the sheet makes it the one written by the CSV SaveAs below. An
                    ' error here skips the sheet by leaving its file name empty.
                    wb.Sheets(s).Select()

                    If Err.Number Then
                        Call stdForm.setMessage(9, "Excel 工作檔定義讀取錯誤 (" & wb.Sheets(s).Name & ")" & sRtnMark & Err.Description)
                        allSheetFiles(s) = ""
                    ElseIf Val(getCmdAssign("XLSRPL")) = 0 OrElse xmlMark > 0 Then
                        wb.Sheets(s).Cells.Replace(What:=vbCrLf, Replacement:="$cr$", LookAt:=2, SearchOrder:=1, MatchCase:=False)
                        wb.Sheets(s).Cells.Replace(What:=Chr(10), Replacement:="$cr$", LookAt:=2, SearchOrder:=1, MatchCase:=False)
                        wb.Sheets(s).Cells.Replace(What:=",", Replacement:="$s$", LookAt:=2, SearchOrder:=1, MatchCase:=False)

                        Err.Clear()
                        wb.SaveAs(allSheetFiles(s), 6, Type.Missing, Type.Missing, Type.Missing, False)
                        If Err.Number Then
                            Call stdForm.setMessage(9, "Excel 工作檔定義轉換錯誤 (" & fn1 & ")" & sRtnMark & Err.Description)
                            allSheetFiles(s) = ""
                        End If
                    Else
                        ' Same manual row-by-row export as the single-sheet branch, writing to
                        ' this sheet's own temporary file.
                        Dim tsht As Object
                        Dim tvar As Object
                        Dim r As Long, c As Long, tstr As String
                        Dim cb As StringBuilder

                        tsht = wb.Sheets(s)
                        tvar = tsht.UsedRange.Value

                        cb = New StringBuilder
                        For r = 1 To UBound(tvar)
                            For c = 1 To UBound(tvar, 2)
                                tstr = tvar(r, c)
                                tstr = Replace(tstr, Chr(10), "")
                                tstr = Replace(tstr, Chr(9), "")
                                tstr = Replace(tstr, ",", "$s$")
                                tstr = Replace(tstr, "，", "$s$")
                                tstr = Replace(tstr, """", "")
                                If c > 1 Then cb.Append(",")
                                cb.Append(tstr)
                            Next
                            cb.AppendLine()
                            Call comIO.writeFileText(1, allSheetFiles(s), cb.ToString, -1)
                            cb.Clear()
                        Next
                        tsht = Nothing
                    End If
                End If
            Next
' Both the single-sheet and the multi-sheet paths end here, closing the workbook and releasing
' Excel before any merge.
rend:
            wb.Save()
            wb.Close(False)
            wb = Nothing
            sprExcel.Quit()
            Marshal.ReleaseComObject(sprExcel)

            ' Merging applies only to the wildcard or empty-sheet-part cases. A single-sheet
            ' workbook without a tag mode returns its one file as is, which is "" if that sheet
            ' failed.
            If Len(fn) = 0 OrElse InStr(fn, "*") > 0 OrElse InStr(fn, "?") > 0 Then
                If allSheetCount = 1 AndAlso onlyEXCEL = 0 Then
                    fSheet = allSheetFiles(1)
                Else
                    ' Otherwise every produced per-sheet file is copied line by line into one new
                    ' CSV, and each source file is deleted after copying.
                    fSheet = getRandom(6) & ".csv"
                    Call comIO.writeFileOpen(2, fSheet)
                    For s = 1 To allSheetCount
                        If Len(allSheetFiles(s)) > 0 Then

                            Dim aCSV As New StringBuilder
                            Dim bCSV As New StringBuilder
                            Dim cn1 As String, xc1 As String
                            Dim xc2 As String

                            Call comIO.readFileOpen(3, 2, allSheetFiles(s))


                            ' fn1 is reused as the line buffer. readFileLine returns 0 when
                            ' channel 2 has no more lines.
                            Do While comIO.readFileLine(2, fn1) <> 0
                                xc1 = Format(Chr(13), "")
                                xc2 = " "
                                fn1 = getReplace(fn1, xc1, xc2)

                                xc1 = Format(Chr(10), "")
                                xc2 = " "
                                fn1 = getReplace(fn1, xc1, xc2)

                                ' For sheet "Q1" and line "10,20", tag mode 1 gives "Q1,10,20" and
                                ' tag mode 2 gives "Q110,20".
                                Select Case onlyEXCEL
                                    Case 1 : fn1 = allSheetStrings(s) & "," & fn1
                                    Case 2 : fn1 = allSheetStrings(s) & LTrim(fn1)
                                End Select

                                ' Quoted fields are rebuilt: quotes are dropped, and commas inside
                                ' quotes are removed. The field is re-quoted only if it holds a
                                ' character other than digits, ".", "$", space, "+", "-", "(" or
                                ' ")". Traced: "1,234",x becomes 1234,x, while "a,b" becomes "ab"
                                ' with its quotes kept.
                                If InStr(fn1, """") > 0 Then
                                    Dim aMask As Integer

                                    aMask = 0
                                    aCSV.Clear()
                                    bCSV.Clear()
                                    For i = 1 To Len(fn1)
                                        cn1 = Mid(fn1, i, 1)
                                        Select Case Mid(fn1, i, 1)
                                            Case """"
                                                If aMask = 0 Then
                                                    aMask = 1
                                                    ' Text gathered before an opening quote is flushed
                                                    ' unquoted, because quoteText is reset before it is
                                                    ' tested.
                                                    quoteText = 0

                                                Else
                                                    aMask = 0
                                                    If quoteText > 0 Then
                                                        aCSV.Append("""")
                                                    End If
                                                End If
                                                aCSV.Append(bCSV.ToString)
                                                If quoteText > 0 Then
                                                    aCSV.Append("""")
                                                End If
                                                quoteText = 0
                                                bCSV.Clear()
                                            Case ","
                                                If aMask = 0 Then
                                                    bCSV.Append(cn1)
                                                End If
                                            Case "0" To "9", ".", "$", " ", "+", "-", "(", ")"
                                                bCSV.Append(cn1)
                                            Case Else
                                                quoteText = 1
                                                bCSV.Append(cn1)
                                        End Select

                                    Next

                                    ' Flushes whatever follows the last quote, such as trailing
                                    ' unquoted fields.
                                    aCSV.Append(bCSV.ToString)
                                    fn1 = aCSV.ToString

                                End If

                                Call comIO.writeFileLine(2, fn1)
                            Loop

                            Call comIO.readFileClose(2)
                            ' The per-sheet temporary file is removed once its lines are copied
                            ' into the merged file.
                            Kill(allSheetFiles(s))
                        End If
                    Next
                    Call comIO.writeFileClose(2)
                End If
            End If

            Return fSheet
        End If
    End Function

End Class
