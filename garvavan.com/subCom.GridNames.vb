' Turns coded period values, versioned label strings and field definitions into display text for
' reports and grids. Dates are integers in year-month (YYYMM) or year-month-day (YYYMMDD) form,
' and adding 1911 to the year gives the Gregorian year used in leap-year tests. Code names are
' looked up once per code type, stored in the shared gCodeList collection, and reused by
' getStatName and getGridName. getGridName checks the shared sGetIntFlag, which getGridNameBreak
' sets while it pumps events, so that a fill can stop early. Option Compare Text makes every
' default InStr, = and "A" To "Z" comparison here ignore case.
Option Compare Text

Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO

Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Management
Imports System.Drawing.Drawing2D

Imports System.DirectoryServices.AccountManagement
Imports System.Text
Imports System.Data.SqlTypes


Imports garvavan.com.subCom.ReportType
Imports Newtonsoft.Json.Linq
Imports System.IO.Compression


Partial Public Class subCom

    ''' <summary>
    ''' Builds the label for a quarter from a start month and an end month. lType 0 gives plain
    ''' digits, 1 gives the getNumTransChi form, and any other value gives English text. The QMK
    ''' setting together with gMonMark and gQuarMark chooses the style; for example, months 4 to 6
    ''' fall in quarter 2 at both ends, so only one quarter label is shown.
    ''' </summary>
    Public Shared Function getDateQuarterItem(ByVal lType As Integer, ByVal lYYF As Integer, ByVal lMMF As Integer, ByVal lMMT As Integer,
     ByVal lTo As String, ByVal lAttr As Integer) As String
        Dim i, t As Integer
        Dim rtn, s3 As String
        Dim mode As Integer
        Dim tt(2) As Integer
        Dim ss(2) As String
        Dim s2(2) As String

        ' Index 0 of tt, ss and s2 is unused; slots 1 and 2 hold the start and end of the range.
        tt(1) = lMMF
        tt(2) = lMMT
        If tt(1) = 0 AndAlso tt(2) = 0 Then
            Return ""
        End If
        mode = getCmdAssignInt("QMK")
        ' Unless gShape or gFullDate is set, only the last digit of QMK is kept, which limits mode
        ' to 0 to 9.
        If gShape = 0 AndAlso gFullDate = 0 Then mode = mode Mod 10
        If tt(1) = 0 Then tt(1) = 1
        ' A missing end month becomes the last month of the start month's quarter, for example 5
        ' becomes 6.
        If tt(2) = 0 Then
            Select Case tt(1)
                Case 1 To 3
                    tt(2) = 3
                Case 4 To 6
                    tt(2) = 6
                Case 7 To 9
                    tt(2) = 9
                Case 10 To 12
                    tt(2) = 12
            End Select
        End If
        ' A single month widens to the start of its quarter, so 5 to 5 becomes 4 to 5 and still
        ' reads as quarter 2.
        If tt(1) = tt(2) Then
            Select Case tt(1)
                Case 1 To 3
                    tt(1) = 1
                Case 4 To 6
                    tt(1) = 4
                Case 7 To 9
                    tt(1) = 7
                Case 10 To 12
                    tt(1) = 10
            End Select
        End If
        For i = 1 To 2
            ' Quarter number, for example month 8 gives Int(7/3)+1 = 3.
            t = Int((tt(i) - 1) / 3) + 1
            Select Case lType
                Case 0
                    ss(i) = Format(t, "")
                    s2(i) = Format(tt(i), "")
                Case 1
                    ss(i) = getNumTransChi(1, t)
                    s2(i) = getNumTransChi(1, tt(i))
                Case Else
                    Select Case mode
                        Case 0 To 9, 20 To 29
                            Select Case t
                                Case 1
                                    ss(i) = " 1st Qua."
                                Case 2
                                    ss(i) = " 2nd Qua."
                                Case 3
                                    ss(i) = " 3rd Qua."
                                Case 4
                                    ss(i) = " 4th Qua."
                            End Select
                            ' The comma after the English ordinal appears only when EYS is 0 and a
                            ' year is given, so that a year can follow.
                            If getCmdAssignInt("EYS") = 0 Then
                                Select Case t
                                    Case 1 To 4
                                        If lYYF > 0 Then ss(i) = ss(i) + ","
                                End Select
                            End If
                        Case Else
                            Select Case t
                                Case 1
                                    ss(i) = " Ⅰ"
                                Case 2
                                    ss(i) = " Ⅱ"
                                Case 3
                                    ss(i) = " Ⅲ"
                                Case 4
                                    ss(i) = " Ⅳ"
                            End Select
                    End Select
            End Select
        Next i

        ' When both ends fall in the same quarter, the label shows only one quarter and no range.
        If ss(1) = ss(2) Then
            s3 = ss(2)
        Else
            s3 = ss(1) & lTo & ss(2)
        End If

        Select Case lType
            Case 0, 1
                Select Case mode
                    Case 0 To 9, 30 To 39
                        s3 = "第" & s3 & "季"
                        rtn = s2(1)
                        ' This reads the raw QMK value, not the reduced mode, so the month marker
                        ' after the first month depends on the full setting.
                        If getCmdAssignInt("QMK") = 0 Then
                            rtn = rtn & "月"
                        End If

                        ' lAttr 2 labels the period by its closing month as month end and drops
                        ' the start month.
                        If lAttr = 2 Then
                            rtn = s2(2) & "月底"
                        Else
                            rtn = rtn & lTo & s2(2) & "月"
                        End If

                        ' gMonMark replaces the quarter text with the month range; otherwise, when
                        ' gQuarMark is 0, the month range follows the quarter text in parentheses.
                        If gMonMark > 0 Then
                            s3 = rtn
                        Else
                            If gQuarMark = 0 Then
                                s3 = s3 & "( " & rtn & " )"
                            End If
                        End If
                    Case Else
                        s3 = s3 & "季"
                End Select
            Case Else
                ' For English output, gMonMark switches to month names, using sEngMonth for one
                ' month and sEngMonth2 for both ends of a range.
                If gMonMark > 0 Then
                    If tt(1) = tt(2) Then
                        s3 = sEngMonth(tt(1))
                    Else

                        If lAttr = 2 Then
                            s3 = sEngMonth(tt(2))
                        Else
                            s3 = sEngMonth2(tt(1)) & lTo & sEngMonth2(tt(2))
                        End If
                    End If

                ElseIf gQuarMark > 0 Then
                    If lAttr = 2 Then
                        s3 = " End of" & RTrim(s3)
                    End If

                End If
        End Select
        getDateQuarterItem = s3
    End Function
    ''' <summary>
    ''' Picks a name that depends on the period, from text such as "base#YYYMM:name#YYYMM:name". The
    ''' scan stops at the first segment whose number is below lCurYM. Each earlier segment
    ''' overwrites the result, so the last segment before that stop wins, and the trimmed base is
    ''' used if the first segment already fails.
    ''' </summary>
    Public Shared Function getNewName(ByVal lName As String, ByVal lCurYM As Integer) As String
        Dim s As String()
        Dim ss As String()
        Dim rtn As String
        Dim i As Integer

        ' Text that lacks "#" or ":" is returned unchanged.
        If InStr(lName, "#") = 0 OrElse InStr(lName, ":") = 0 Then Return lName
        s = Split(lName, "#")
        rtn = Trim(s(0))
        For i = 1 To s.Length - 1
            ' Val reads only the leading digits, so "11106:B" compares as 11106.
            If lCurYM > Val(s(i)) Then Exit For
            ss = Split(s(i), ":")
            If ss.Length > 1 Then
                rtn = ss(1)
            End If
        Next i
        Return rtn
    End Function
    ''' <summary>
    ''' Resolves text in the form "prefix{YYYMM}text{YYYMM}text" to the segment whose marker is the
    ''' latest one not after the current period, then applies the "!&amp;setting!&amp;" choice and
    ''' trims trailing sRtnMark pairs.
    ''' </summary>
    Public Shared Function getNewVersion(ByVal lName2 As String, ByVal lCurYM As Integer) As String
        Dim i2, i As Integer
        Dim s2, s3 As String
        Dim noRepeat As Integer

        Dim curYM, Y As Integer

        Dim ym2, ym As Integer
        Dim mr As Integer = 0
        ' If any statement raises an error, execution resumes at the next statement, so a bad
        ' marker cannot stop the function.
        On Error GoTo L0
        ' Text with "^^^", or with a "#" option code and no braces, is returned unchanged because
        ' it is handled elsewhere.
        If InStr(lName2, "^^^") > 0 Then
            Return lName2
        End If
        If InStr(lName2, "{") = 0 AndAlso InStr(lName2, "#") > 0 Then
            If InStr(1, lName2, "#c") > 0 OrElse InStr(1, lName2, "#e") > 0 OrElse InStr(1, lName2, "#n") > 0 OrElse InStr(1, lName2, "#m") > 0 OrElse InStr(1, lName2, "#t") > 0 Then
                Return lName2
            End If
        End If
        curYM = lCurYM
        If curYM = 0 Then curYM = sDateYM

        ' A year-only period (month 00) is treated as December of that year, for example 11200
        ' becomes 11212.
        Y = curYM
        If Y Mod 100 = 0 Then
            Y = Y + 12
        End If
        i = 1
        s2 = lName2
        noRepeat = 0

        ' With {norepeat}, the chosen text is shown only when its marker matches the period
        ' exactly; see the check after the loop.
        If InStr(1, s2, "{norepeat}") > 0 Then
            s2 = getReplace(s2, "{norepeat}", "")
            noRepeat = 1
        End If
        If Len(s2) = 0 Then
            Return ""
        End If

        s3 = s2

        ' Each pass reads one {marker} and takes the text after it. The loop stops at a marker
        ' later than Y, at an exact match with curYM, or when no brace remains.
        Do While True
            i2 = InStr(i, s2, "{")

            If i2 > 0 Then
                If i = 1 Then
                    ' The text before the first brace is the default for periods earlier than
                    ' every marker.
                    s3 = Mid(s2, i, i2 - i)
                End If
                If InStr(i + 2, s2, "}") > 0 Then
                    mr = 1
                    ' Val stops at "}", so "{11203}abc" gives 11203.
                    ym2 = Val(Mid(s2, i2 + 1, 8))
                    ' Values above 25512 are treated as full dates and cut to year-month, for
                    ' example 1120315 becomes 11203.
                    If ym2 > 25512 Then
                        ym2 = Int(ym2 / 100)
                    End If
                    ' A zero marker ends the scan with the current text only when no other brace
                    ' follows it.
                    If ym2 = 0 Then
                        If InStr(i2 + 6, s2, "{") = 0 Then
                            i2 = 0
                            Exit Do
                        End If
                    End If
                    ' Small values are years, for example 112 becomes 11200.
                    If ym2 > 0 AndAlso ym2 < 128 Then
                        ym2 = ym2 * 100
                    End If
                    If ym2 > Y Then
                        Exit Do
                    Else
                        ym = ym2

                        ' The search for "}" starts from i+2, so it finds the brace that closes
                        ' the current marker.
                        i = InStr(i + 2, s2, "}") + 1
                        i2 = InStr(i, s2, "{")
                        If i2 > 0 Then
                            s3 = Mid(s2, i, i2 - i)
                        Else
                            s3 = Mid(s2, i)
                        End If
                        If ym2 = curYM Then
                            Exit Do
                        End If
                    End If

                Else
                    Exit Do
                End If


            Else
                Exit Do
            End If
        Loop
        ' ym keeps the last accepted marker, so norepeat clears the text unless that marker equals
        ' the period.
        If noRepeat > 0 AndAlso ym <> Y AndAlso ym <> curYM Then
            s3 = ""
        End If
        If mr > 0 Then
            ' sRtnMark is treated as a two-character mark; a leading one left by marker text is
            ' removed.
            If Mid(s3, 1, 2) = sRtnMark Then
                s3 = Mid(s3, 3)
            End If
        End If
        ' "!&name!&a!#2:b!#3:c" chooses the entry whose key equals the numeric value of setting
        ' name, and an entry without a key serves as the default.
        If InStr(s3, "!&") > 0 Then
            i = InStr(s3, "!&")
            i2 = InStr(i + 3, s3, "!&")
            If i2 > 0 Then
                Dim vIdx As Integer = Val(getCmdAssign(Trim(Mid(s3, i + 2, i2 - i - 2))))
                s3 = Mid(s3, i2 + 2)
                Dim k As Integer
                Dim v, ss As String
                i = 1
                Do
                    i2 = InStr(i, s3, "!#")
                    If i2 > 0 Then
                        ss = Mid(s3, i, i2 - i)
                    Else
                        ss = Mid(s3, i)
                    End If
                    If InStr(ss, ":") > 0 Then
                        k = Val(Mid(ss, 1, InStr(ss, ":")))
                        ss = Mid(ss, InStr(ss, ":") + 1)
                    Else
                        k = 0
                    End If
                    ' Entries without a key (k 0) set the fallback value and keyed entries set it
                    ' only on a match; the scan stops at the first match or at the last entry.
                    If k = 0 OrElse k = vIdx Then
                        v = ss
                    End If
                    If k = vIdx OrElse i2 = 0 Then
                        Exit Do
                    End If
                    i = i2 + 2
                Loop
                s3 = v

            End If
        End If

        If Len(s3) >= 2 Then
            ' Each pass removes one trailing two-character sRtnMark.
            Do While Mid(s3, Len(s3) - 1) = sRtnMark
                s3 = Mid(s3, 1, Len(s3) - 2)
                If Len(s3) <= 1 Then Exit Do
            Loop
        End If

        Return s3
L0:
        Resume Next
    End Function
    Public Shared Sub gridGetNameBreak()
        getGridNameBreak()
    End Sub
    ''' <summary>
    ''' Sets sGetIntFlag to -1 while stdForm.setDoevent pumps events, so a getGridName call that
    ''' runs in that window returns or stops its row loop. The flag is then reset so that later
    ''' calls proceed.
    ''' </summary>
    Public Shared Sub getGridNameBreak()
        sGetIntFlag = -1

        Call stdForm.setDoevent()

        sGetIntFlag = 0
    End Sub
    Public Shared Function gridGetName(ByVal lIdx As Integer, ByVal lMode As Integer, ByVal lIdx2 As Integer, ByVal lGrid As DataGridView) As String
        Return getGridName(lIdx, lMode, lIdx2, lGrid)
    End Function
    ''' <summary>
    ''' Fills each grid row from the field attributes of the field id in column 9 and returns the
    ''' name of the first field found. Code type ids go to columns 10 to 14 and other attributes to
    ''' columns 26 to 32. Names go to the columns around lIdx; a negative lIdx writes one combined
    ''' label into column -lIdx.
    ''' </summary>
    Public Shared Function getGridName(ByVal lIdx As Integer, ByVal lMode As Integer, ByVal lIdx2 As Integer, ByVal lGrid As DataGridView) As String
        Dim r(5) As DataRow
        Dim name2(5), name3(5) As String
        Dim fldid(5) As Integer
        Dim mr(5) As Integer
        Dim code2(5) As Integer

        Dim t As Integer
        Dim tt() As Integer
        Dim n As String()
        Dim rtn As String = ""

        ' After any cell error, execution resumes at the next statement, so one bad row does not
        ' stop the fill.
        On Error GoTo L1

        If sGetIntFlag = -1 Then Return ""
        Dim i, k, j, i1, i2 As Integer
        Dim flag As Integer
        Dim myDS As DataTable
        Dim attr As FldType
        Dim name As String = ""
        Dim s, s2 As String
        Dim mode As Integer

        ' lIdx 0 is changed to 1 because lIdx-1 must be a valid column.
        If lIdx = 0 Then lIdx = 1

        For i = 0 To lGrid.RowCount - 1
            ' The For bound is evaluated only once, so the row count is checked again in case rows
            ' were removed while events ran.
            If sGetIntFlag = -1 OrElse i >= lGrid.RowCount Then Exit For
            t = Val(lGrid.Rows(i).Cells(9).Value)
            If t <= 0 Then Continue For
            attr = getFldAttr(t)

            If sGetIntFlag = -1 Then Exit For

            If attr.exist > 0 Then
                If Len(name) = 0 Then name = attr.chiName
                i2 = 1
                Do
                    If lIdx >= 0 Then
                        ' A code-name cell that already begins with a letter keeps its value;
                        ' every other cell gets the field's default code name.
                        Select Case Mid(lGrid.Rows(i).Cells(lIdx + i2 - 1).Value, 1, 1)
                            Case "A" To "Z", "a" To "z"
                            Case Else
                                lGrid.Rows(i).Cells(lIdx + i2 - 1).Value = attr.codeNm(i2)
                        End Select
                    End If
                    lGrid.Rows(i).Cells(10 + (i2 - 1)).Value = attr.codeType(i2)
                    i2 = i2 + 1
                Loop While i2 <= 5
                ' getTextAttr combines the previous column-26 value with the field attribute, so
                ' the plain attr value written first is replaced.
                i1 = Val(lGrid.Rows(i).Cells(26).Value)
                lGrid.Rows(i).Cells(26).Value = attr.attr
                lGrid.Rows(i).Cells(26).Value = getTextAttr(i1, attr.attr)
                lGrid.Rows(i).Cells(27).Value = attr.autoCompyy
                lGrid.Rows(i).Cells(30).Value = attr.relFldid
                lGrid.Rows(i).Cells(31).Value = attr.optExpress
                lGrid.Rows(i).Cells(32).Value = attr.fldFormat

                ' Field ids from 200000000 to 299999999 have up to five codes, with the code
                ' values in columns 15 to 19 and the names in lIdx to lIdx+4.
                Select Case t
                    Case 200000000 To 299999999
                        If lIdx >= 0 Then
                            If lIdx2 >= 0 Then lGrid.Rows(i).Cells(lIdx - 1).Value = attr.chiName
                            ' i2 runs from 16 to 20, so j is 1 to 5, the source column i2-1 is 15
                            ' to 19 and the target column is lIdx+j-1.
                            i2 = 16
                            Do
                                j = i2 - 15
                                Select Case Mid(lGrid.Rows(i).Cells(lIdx + i2 - 15 - 1).Value, 1, 1)
                                    Case "A" To "Z", "a" To "z"
                                    Case Else
                                        If Val(lGrid.Rows(i).Cells(i2 - 1).Value) > 0 Then
                                            s2 = ""

                                            s2 = setFormat(Val(lGrid.Rows(i).Cells(i2 - 1).Value), "#")
                                            ' A positive code value is shown as its number unless
                                            ' the code has a type, in which case getCodeIdName
                                            ' gives its name; a zero value uses the default name.
                                            If attr.codeType(j) > 0 Then
                                                s2 = getCodeIdName(attr.codeType(j), Val(lGrid.Rows(i).Cells(i2 - 1).Value))
                                            End If
                                        Else
                                            s2 = attr.codeNm(j)
                                        End If
                                        lGrid.Rows(i).Cells(lIdx + i2 - 15 - 1).Value = s2
                                End Select

                                i2 = i2 + 1
                            Loop While i2 <= 20
                        Else
                            ' With a negative lIdx, the code names are joined, for example "X", ""
                            ' and "Y" become "(X、Y)"; Mid(s, 2) drops the leading separator.
                            s = ""
                            i2 = 1
                            Do
                                If Len(attr.codeNm(i2)) > 0 Then
                                    s = s & "、" & attr.codeNm(i2)
                                End If
                                i2 = i2 + 1
                            Loop While i2 <= 5
                            If Len(s) > 0 Then
                                s = "(" & Mid(s, 2) & ")"
                            End If
                            ' A "*" in the old label is kept by putting "**" in front of the
                            ' rebuilt label.
                            k = InStr(lGrid.Rows(i).Cells(lIdx * -1).Value, "*")
                            lGrid.Rows(i).Cells(lIdx * -1).Value = Trim(attr.chiName) & s
                            If k > 0 Then
                                lGrid.Rows(i).Cells(lIdx * -1).Value = "**" & lGrid.Rows(i).Cells(lIdx * -1).Value
                            End If
                        End If
                    ' Field ids from 300000000 to 399999999 name one code. The value in column 15
                    ' is looked up by field id, and an existing name is kept only when gFldNmMk is
                    ' nonzero.
                    Case 300000000 To 399999999
                        If Len(Trim(lGrid.Rows(i).Cells(lIdx - 1).Value)) = 0 OrElse gFldNmMk = 0 Then
                            lGrid.Rows(i).Cells(lIdx - 1).Value = attr.chiName
                        End If
                        s2 = ""
                        s2 = setFormat(Val(lGrid.Rows(i).Cells(15).Value), "#")
                        lGrid.Rows(i).Cells(lIdx).Value = getCodeIdName(t, Val(s2))
                    Case Else
                        lGrid.Rows(i).Cells(lIdx - 1).Value = attr.chiName
                End Select

                ' In mode 2, an empty lIdx2-1 column gets a copy of the name column.
                If lMode = 2 Then
                    If Len(Trim(lGrid.Rows(i).Cells(lIdx2 - 1).Value)) = 0 Then
                        lGrid.Rows(i).Cells(lIdx2 - 1).Value = lGrid.Rows(i).Cells(lIdx - 1).Value
                    End If
                End If
            End If

        Next i

        Return name
L1:
        Resume Next
    End Function

    ''' <summary>
    ''' Gets the field name and, through the ByRef array, the names of its five code values. ReDim
    ''' clears the array, so any code without a type is left as Nothing, and index 0 is unused.
    ''' </summary>
    Public Shared Function getStatName(ByVal lFldid As Integer, ByVal lcode1 As Integer,
        ByVal lcode2 As Integer, ByVal lcode3 As Integer, ByVal lcode4 As Integer,
        ByVal lcode5 As Integer, ByRef lcodeNm() As String) As String
        Dim attr As FldType

        attr = getFldAttr(lFldid)
        ReDim lcodeNm(5)
        If attr.codeType(1) > 0 Then
            lcodeNm(1) = getCodeIdName(attr.codeType(1), lcode1)
        End If
        If attr.codeType(2) > 0 Then
            lcodeNm(2) = getCodeIdName(attr.codeType(2), lcode2)
        End If
        If attr.codeType(3) > 0 Then
            lcodeNm(3) = getCodeIdName(attr.codeType(3), lcode3)
        End If
        If attr.codeType(4) > 0 Then
            lcodeNm(4) = getCodeIdName(attr.codeType(4), lcode4)
        End If
        If attr.codeType(5) > 0 Then
            lcodeNm(5) = getCodeIdName(attr.codeType(5), lcode5)
        End If
        Return attr.chiName
    End Function


    Public Shared Function getCodeIdName(ByVal lFldid As Integer, ByVal lCodeMk As Integer) As String

        Return getCodeIdAttr(1, lFldid, lCodeMk)
    End Function
    ''' <summary>
    ''' Looks up a code entry in gCodeList. Entries have keys "type_codemk" and values such as
    ''' "3-Cash| 100-199". lKind 1 or less gives the part before "|" ("3-Cash"), and a higher lKind
    ''' gives the part after it ("100-199").
    ''' </summary>
    Public Shared Function getCodeIdAttr(ByVal lKind As Integer, ByVal lFldid As Integer, ByVal lCodeMk As Integer) As String
        If lFldid = 0 Then Return ""
        Dim key, s As String
        Dim myDS As DataTable
        Dim r As DataRow
        key = Format(lFldid, "") & "_" & Format(lCodeMk, "")


        On Error GoTo L1
        If gCodeList Is Nothing Then gCodeList = New Collection

        ' Each code type is read from stc09 only once; the bare type key marks it as loaded, even
        ' when no rows come back.
        If Not gCodeList.Contains(Format(lFldid, "")) Then
            Dim sb1 As New StringBuilder()

            Dim key2 As String
            gCodeList.Add("", Format(lFldid, ""))
            myDS = tableOpenDup(0, 1, "select codemk,chiname,summk,sumfrom,sumto,sumterm+sumterm2 sumterm " &
                " From stc09 with (nolock) where codetype=" & Format(lFldid, "0") & " order by codemk", "stc09")
            If myDS.Rows.Count > 0 Then
                For Each r In myDS.Rows
                    key2 = Format(lFldid, "") & "_" & Format(r.Item(0), "")
                    sb1.Clear()
                    sb1.Append(r("codemk")).Append("-").Append(Trim(r("chiname")))
                    ' summk 1 adds a from-to range after "|" and summk 2 adds the term; other
                    ' values add nothing, so a higher lKind returns "".
                    Select Case r("summk")
                        Case 1
                            sb1.Append("| ").Append(Trim(r("sumfrom"))).Append("-").Append(Trim(r("sumto")))
                        Case 2
                            sb1.Append("| ").Append(Trim(r("sumterm")))
                    End Select
                    If Not gCodeList.Contains(key2) Then
                        gCodeList.Add(sb1.ToString(), key2)
                    End If

                Next r
            End If
        End If
        If gCodeList.Contains(key) Then
            s = gCodeList.Item(key)
            Select Case lKind
                Case Is <= 1
                    If InStr(s, "|") > 0 Then
                        s = Mid(s, 1, InStr(s, "|") - 1)
                    End If
                Case Else
                    If InStr(s, "|") > 0 Then
                        s = Mid(s, InStr(s, "|") + 1)
                    Else
                        s = ""
                    End If
            End Select
            Return Trim(s)
        Else
            ' When the code is not found, lKind 1 or less falls back to the code number as text.
            Select Case lKind
                Case Is <= 1
                    Return Format(lCodeMk, "")
                Case Else
                    Return ""
            End Select
        End If

        Return ""
L1:
        Resume Next
    End Function
    ''' <summary>
    ''' Gives the first day (type 1 or 11) or the last day (type 2 or 12) of the month in a YYYMMDD
    ''' date. Types 11 and 12 keep a date whose day is already set. Month 00 means January for the
    ''' first-day types and December for the last-day types, for example 1120400 with type 12 gives
    ''' 1120430.
    ''' </summary>
    Public Shared Function getDay(ByVal lType As Integer, ByVal lDate As Integer) As Integer
        Dim yy, mm As Integer
        If lType > 10 AndAlso lDate Mod 100 > 0 Then Return lDate
        yy = Int(lDate / 10000)
        mm = Int((lDate Mod 10000) / 100)
        If mm = 0 Then
            Select Case lType
                Case 1, 11
                    mm = 1
                Case 2
                    mm = 12
                Case 12
                    mm = 12
            End Select
        End If
        Select Case lType
            Case 1, 11
                Return yy * 10000 + mm * 100 + 1
            Case 2, 12
                Select Case mm
                    Case 1, 3, 5, 7, 8, 10, 12
                        Return yy * 10000 + mm * 100 + 31
                    Case 4, 6, 9, 11
                        Return yy * 10000 + mm * 100 + 30
                    Case 2
                        ' Gregorian leap-year rule applied to the year plus 1911.
                        If (yy + 1911) Mod 4 = 0 AndAlso ((yy + 1911) Mod 100 > 0 OrElse (yy + 1911) Mod 400 = 0) Then
                            Return yy * 10000 + mm * 100 + 29
                        Else
                            Return yy * 10000 + mm * 100 + 28
                        End If
                End Select
        End Select

        Return lDate
    End Function
    ''' <summary>
    ''' Splits YYYMMDD dates into year and month. The month uses Double arithmetic, 1120315/100 Mod
    ''' 100 = 3.15, which rounds to 3 on conversion because a day adds less than 0.5.
    ''' </summary>
    Public Shared Function getYMDays(ByVal lDateF As Integer, ByVal lDateT As Integer, ByRef lYears As Single, ByRef lMonths As Single, ByRef lDays As Single) As Integer
        Return getYMDays(Int(lDateF / 10000), lDateF / 100 Mod 100, Int(lDateT / 10000), lDateT / 100 Mod 100, lYears, lMonths, lDays)
    End Function
    ''' <summary>
    ''' Computes the inclusive number of days, months and years between two year-month pairs. The
    ''' days run from the first day of the start month to the last day of the end month, and the
    ''' function returns the day count.
    ''' </summary>
    Public Shared Function getYMDays(ByVal lFYY2 As Integer, ByVal lFMM2 As Integer, ByVal lTYY2 As Integer, ByVal lTMM2 As Integer, ByRef lYears As Single, ByRef lMonths As Single, ByRef lDays As Single) As Integer
        Dim yyf, yyt, ymf, ymt As Integer
        Dim fyy2, fmm2, tyy2, tmm2 As Integer
        Dim dateF, dateT As Integer
        fyy2 = lFYY2
        fmm2 = lFMM2
        tyy2 = lTYY2
        tmm2 = lTMM2

        ' Month 0 means the whole year: January at the start and December at the end.
        If fmm2 = 0 Then fmm2 = 1
        If tmm2 = 0 Then tmm2 = 12

        dateF = fyy2 * 10000 + fmm2 * 100 + 1
        dateT = getYMD(tyy2 * 100 + tmm2)
        ' fmm2 is always positive at this point, so when gDDMark is 1 the day count starts in the
        ' end month of the start year.
        If gDDMark = 1 AndAlso fmm2 > 0 Then
            dateF = fyy2 * 10000 + tmm2 * 100 + 1
        End If
        ' One is added so that both end days are counted.
        lDays = comDate.getDateDif(dateF, dateT) + 1
        ' Inclusive month count, for example January to March of the same year gives 3; lYears is
        ' that count divided by 12.
        lMonths = tyy2 * 12 + tmm2 - fyy2 * 12 - fmm2 + 1
        lYears = lMonths / 12

        Return lDays
    End Function
    ''' <summary>
    ''' Adds an offset given as MMDD to the year-month lYM and returns YYYMMDD. For example, 11211
    ''' with 215 adds 2 months to reach 11301 on day 15, giving 1130115.
    ''' </summary>
    Public Shared Function getYMD(ByVal lYM As Integer, ByVal lAddDay As Integer) As Integer
        Dim yy, mm, dd As Integer
        Dim y2 As Integer
        Dim rtn As Integer

        ' The hundreds of lAddDay are the months to add and the last two digits are the day.
        yy = Int(lAddDay / 100)
        dd = lAddDay Mod 100

        ' A month offset above 12 loses one full year of 12.
        If yy > 12 Then
            yy = yy - 12
        End If
        ' A day of 31 or more is turned into 30-day months, for example 45 becomes 1 month and day
        ' 15.
        If dd >= 31 Then
            yy = yy + Int(dd / 30)
            dd = dd Mod 30
        End If
        If dd = 0 Then dd = 1

        y2 = Int(lYM / 100)
        mm = lYM Mod 100
        If mm = 0 Then mm = 12
        mm = mm + yy
        ' A single wrap is enough only while the month sum stays within 24.
        If mm > 12 Then
            y2 = y2 + 1
            mm = mm - 12
        End If
        ' A day of 30 or more gives the last day of the target month instead.
        If dd >= 30 Then
            rtn = getYMD(y2 * 100 + mm)
        Else
            Do While dd > 30
                dd = dd - 30
                mm = mm + 1
                If mm > 12 Then
                    y2 = y2 + 1
                    mm = 1
                End If
            Loop
            rtn = (y2 * 100 + mm) * 100 + dd
        End If
        Return rtn
    End Function
    ''' <summary>
    ''' Returns YYYMMDD for the last day of month lYM, for example 11204 gives 1120430.
    ''' </summary>
    Public Shared Function getYMD(ByVal lYM As Integer) As Integer
        Dim yy, mm, dd As Integer
        ' Integer assignment rounds 112.04 to 112; a month of 12 or less keeps the fraction below
        ' 0.5.
        yy = lYM / 100
        mm = lYM Mod 100
        Select Case mm
            Case 1, 3, 5, 7, 8, 10, 12
                dd = 31
            Case 4, 6, 9, 11
                dd = 30
            Case 2
                If (yy + 1911) Mod 4 = 0 AndAlso ((yy + 1911) Mod 100 > 0 OrElse (yy + 1911) Mod 400 = 0) Then
                    dd = 29
                Else
                    dd = 28
                End If
            ' Month 00 or any invalid month gets day 30.
            Case Else
                dd = 30
        End Select
        Return lYM * 100 + dd


    End Function

End Class
