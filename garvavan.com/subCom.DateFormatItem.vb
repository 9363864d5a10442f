' Builds a display label for a date or a date range from two integers packed as
' year*10000+month*100+day. The label comes out in numeric Chinese, Chinese-numeral or English
' form. getDateFormatItem unpacks both dates and adjusts them for fiscal-year, semester, half-year
' and quarter modes. It then builds a start string and an end string, adds suffixes such as 底, 度,
' 學年, FY, AY or 平均, and joins the two with a dash chosen by range type. Switches come from
' common.getCmdAssign/getCmdAssignInt and shared fields (gEndMark, gDateFormat, gFullDate, gShape,
' gMonMark), and the dash marks are cached in shared fields whenever gEndMark is 0. Option Compare
' Text makes every string comparison here textual and case-insensitive, including the Select Case
' character ranges.
Option Compare Text

Imports System.Diagnostics.Eventing.Reader
Imports Spire.Pdf
Imports Spire.Pdf.Exporting.XPS.Schema

Partial Public Class subCom


#Region "日期表示的通則式組合"
    '*****************************************
    '**  日期表示的通則式組合
    '**  Date:67/11/11
    '*****************************************
    'lAttr2給定部分格式
    '============================================
    '  2.略 6/30 改為 上半年
    '  3.民國度  96學年度 合併
    '  4. 民國96學年度 合併
    '  5. 民國96學年度第一學期
    '  6.平均值 中華民國速報(平均)
    Public Shared Function getDateFormatItem(ByVal lBase As Integer, ByVal lAttr2 As Integer, ByVal lType11 As Integer, ByVal lType21 As Integer, ByVal lType31 As Integer, ByVal lYYType As Integer, ByVal lMMType As Integer, ByVal lDateF As Integer, ByVal lDateT As Integer) As String
        ' Errors anywhere in the body go to Resume Next, so a statement that throws is skipped and
        ' the label built so far is still returned.
        On Error GoTo ErrHandler
        Dim tmpStr As String, fromStr As String, toStr As String
        Dim strLen As Integer, i As Integer
        Dim yearF As Integer, monthF As Integer, monthF0 As Integer, qMonth As Integer, dayF As Integer
        Dim yearT As Integer, monthT As Integer, dayT As Integer, monthT0 As Integer
        Dim semesterF As String, semesterT As String, dashMark As String
        Dim endMark As String, yearMk As String, monthMk As String, dayMk As String
        Dim langType As Integer, rangeType As Integer, showType As Integer
        Dim mmFormat As String, yyFormat As String
        Dim attr As Integer
        Dim ymdSpace As String = ""
        Dim mmSpace As String = ""
        ' monthNames gets indexes 0 to 12 from the chosen month table; months are clamped to 12
        ' below, so non-negative months stay inside it.
        Dim monthNames(13) As String
        ' Becomes 學年度 when SBOT is set; this mark is used by the semester (attr 5) and school-year
        ' (attr 4) labels.
        Dim schoolYearMk As String = "學年"

        If common.getCmdAssignInt("SBOT") > 0 Then
            schoolYearMk = schoolYearMk & "度"
        End If
        langType = lType11
        rangeType = lType21
        showType = lType31
        attr = lAttr2
        setDateInit()
        ' The dash and end marks live in shared fields and are read only while gEndMark is 0. The
        ' defaults are BOT 2, " -" for DASHMK, "至" for DASHCMK and "－" for DASHMK2.
        If gEndMark = 0 Then
            gEndMark = common.getCmdAssignInt("BOT")
            If gEndMark = 0 Then
                gEndMark = 2
            End If
            gDashMark = common.getCmdAssign("DASHMK")
            If Len(gDashMark) = 0 Then
                gDashMark = " -"
            End If
            gDashCMark = common.getCmdAssign("DASHCMK")
            If Len(gDashCMark) = 0 Then
                gDashCMark = "至"
            End If
            gDashMark2 = common.getCmdAssign("DASHMK2")
            If Len(gDashMark2) = 0 Then
                gDashMark2 = "－"
            End If
        End If
        ' DASHMK3 replaces the plain dash on every call and resets gEndMark to 0. The next call
        ' therefore reloads the cached marks before this override applies again, and gEndMark 0
        ' also lets attr 2 put the end mark on both sides.
        If Len(common.getCmdAssign("DASHMK3")) > 0 Then
            gDashMark = common.getCmdAssign("DASHMK3")
            gEndMark = 0
        End If
        If common.getCmdAssignInt("ymdmk") = 1 Then
            ymdSpace = " "
        End If
        ' Padding width is capped by the six-space literal: mmmk 3 gives three spaces, and any
        ' value above 6 still gives six.
        If common.getCmdAssignInt("mmmk") > 0 Then
            mmSpace = Mid("      ", 1, common.getCmdAssignInt("mmmk"))
        End If
        If lMMType = 2 Then
            For i = 0 To 12
                monthNames(i) = sChiMonth2(i)
            Next
        Else
            For i = 0 To 12
                monthNames(i) = sChiMonth(i)
            Next
        End If
        fromStr = ""
        toStr = ""
        ' Unpacks year, month and day: 960630 gives year 96, month 6, day 30, and 960000 gives
        ' year 96 with no month or day. A zero part means "not given" everywhere below.
        yearF = CInt(Math.Abs(Int(lDateF / 10000)))
        monthF = CInt(Int(lDateF / 100) Mod 100)
        dayF = lDateF Mod 100
        yearT = CInt(Math.Abs(Int(lDateT / 10000)))
        monthT = CInt(Int(lDateT / 100) Mod 100)
        dayT = lDateT Mod 100
        ' Only upper bounds are clamped, so month 13 becomes 12 and day 35 becomes 31, while 0
        ' keeps meaning absent.
        If monthF > 12 Then
            monthF = 12
        End If
        If dayF > 31 Then
            dayF = 31
        End If
        If monthT > 12 Then
            monthT = 12
        End If
        If dayT > 31 Then
            dayT = 31
        End If
        ' A start without a day borrows the end's day, so both sides print at the same precision.
        If dayT > 0 And dayF = 0 Then
            dayF = dayT
        End If
        ' Types 8 and 9 count months 7 to 12 toward the following year, so 960800 is shown as year
        ' 97.
        Select Case lType11
            Case 8, 9
                Select Case monthF
                    Case 7 To 12
                        yearF = yearF + 1
                End Select
                Select Case monthT
                    Case 7 To 12
                        yearT = yearT + 1
                End Select
        End Select
        ' Type 8 prints numeric Chinese and type 9 prints English with attr forced to 3, so " FY"
        ' marks appear. Type 9 also pulls a start month above 7 back to 7 when it differs from the
        ' end month.
        Select Case lType11
            Case 8
                langType = 0
            Case 9
                langType = 2
                attr = 3
                If monthF > 7 AndAlso monthF <> monthT Then
                    monthF = 7
                End If
        End Select
        ' showType 6 hides years and showType 8 hides months and days, before any text is built.
        Select Case showType
            Case 6
                yearF = 0
                yearT = 0
            Case 8
                monthF = 0
                monthT = 0
                dayF = 0
                dayT = 0
        End Select
        ' Keeps the months as they are before the lBase 8/9 and semester steps zero them; the
        ' half-year and quarter suffixes at the end read these copies.
        monthT0 = monthT
        monthF0 = monthF
        ' Numeric Chinese and English use gDashMark, except numeric Chinese with rangeType 0 and
        ' gFullDate 0, which uses gDashCMark. Chinese numerals use gDashCMark for range types 0, 1
        ' and 3. Any other langType leaves dashMark empty, and it concatenates as nothing.
        Select Case langType
            Case 0, 2
                dashMark = gDashMark
                If gFullDate = 0 AndAlso langType = 0 AndAlso rangeType = 0 Then
                    dashMark = gDashCMark
                End If
            Case 1
                Select Case rangeType
                    Case 0, 1, 3
                        dashMark = gDashCMark
                    Case Else
                        dashMark = gDashMark
                End Select
        End Select
        ' rangeType 4 drops the 年/月/日 marks and pads numbers to two digits, so month 6 prints as
        ' 06 instead of 6 under "#0"; from here on it is handled as rangeType 1.
        If rangeType = 4 Then
            yearMk = ""
            monthMk = ""
            dayMk = ""
            mmFormat = ymdSpace & "00" & ymdSpace
            yyFormat = ymdSpace & gYYFormatMk & "00" & ymdSpace
            rangeType = 1
        Else
            yearMk = "年"
            monthMk = "月"
            dayMk = "日"
            mmFormat = "#0"
            yyFormat = gYYFormatMk & "#0"
        End If
        ' rangeType 6 collapses the range to its start date and rangeType 7 to its end date, so
        ' the later equality check empties toStr.
        Select Case rangeType
            Case 6
                yearT = yearF
                monthT = monthF
                dayT = dayF
            Case 7
                yearF = yearT
                monthF = monthT
                dayF = dayT
        End Select
        ' endMark is the suffix used by attr 2 and by the lBase 8/9 endings. With showType 4 and
        ' no months it names a month end: years below 89 get June and later years get December.
        ' Otherwise it is just 底 or " End of".
        If showType = 4 AndAlso monthF = 0 AndAlso monthT = 0 Then
            If yearF < 89 Then
                If langType <= 1 Then
                    If langType = 0 Then
                        endMark = " 6" & ymdSpace & "月底"
                    Else
                        endMark = "六月底"
                    End If
                Else
                    endMark = " End of" & sEngMonth2(6)
                End If
            ElseIf langType <= 1 Then
                If langType = 0 Then
                    endMark = ymdSpace & "12" & ymdSpace & "月底"
                Else
                    endMark = "十二月底"
                End If
            Else
                endMark = " End of" & sEngMonth2(12)
            End If
        ElseIf langType <= 1 Then
            endMark = "底"
        Else
            endMark = " End of"
        End If
        ' When there is no day, lBase 8 reduces both ends to years (the start keeps its month only
        ' across different years) so the half-year text can follow. lBase 9 zeroes both months
        ' and, only across different years, keeps the start month in qMonth for a quarter placed
        ' after the start.
        If dayF = 0 Then
            Select Case lBase
                Case 8
                    If yearF = yearT Then
                        monthF = 0
                    End If
                    monthT = 0
                Case 9
                    If yearF <> yearT Then
                        qMonth = monthF
                    End If
                    monthT = 0
                    monthF = 0
            End Select
        End If
        ' attr 2 with a same-year range starting in January shows only the end month: 960100 to
        ' 960600 prints year 96, month 6, then the end mark. attr 5 maps months 7–12 to 第一學期 of
        ' that year and months 1–6 to 第二學期 of the year before, so 970300 becomes 96 with 第二學期.
        If lBase = 0 Then
            Select Case attr
                Case 2
                    If yearF = yearT AndAlso monthF = 1 Then
                        monthF = monthT
                    End If
                Case 5
                    Select Case monthF
                        Case 7 To 12
                            semesterF = "第一學期"
                        Case Else
                            semesterF = "第二學期"
                            yearF = yearF - 1
                    End Select
                    Select Case monthT
                        Case 7 To 12
                            semesterT = "第一學期"
                        Case Else
                            semesterT = "第二學期"
                            yearT = yearT - 1
                    End Select
                    yearMk = schoolYearMk
                    monthF = 0
                    monthT = 0
            End Select
        End If
        ' A same-year range that has only an end month is read as starting in January, so 960000
        ' to 960600 is handled as months 1 to 6 of year 96.
        If yearF = yearT AndAlso monthF = 0 AndAlso monthT > 0 Then
            monthF = 1
        End If
        Select Case langType
            Case 0
                ' Each part of the start is the number formatted by common.setFormat followed by
                ' its mark, with the optional ymdSpace on both sides of the number.
                If yearF > 0 Then
                    fromStr = fromStr & ymdSpace & common.setFormat(yearF, yyFormat) & ymdSpace & yearMk
                End If
                If monthF = monthT AndAlso monthF > 0 AndAlso yearF > 0 Then
                    If showType = 7 Then
                        fromStr = fromStr & "　" & mmSpace
                    End If
                End If
                If monthF > 0 Then
                    fromStr = fromStr & ymdSpace & common.setFormat(monthF, mmFormat) & ymdSpace & monthMk
                End If
                If dayF > 0 Then
                    fromStr = fromStr & ymdSpace & common.setFormat(dayF, mmFormat) & ymdSpace & dayMk
                End If
                ' When the start has no year, rangeType 0 indents with full-width spaces plus
                ' mmSpace, so month-only labels line up under labels that have a year.
                If yearF = 0 AndAlso monthF > 0 Then
                    If rangeType = 0 Then
                        fromStr = "　　 " & mmSpace & fromStr
                    End If
                End If
                ' showType 7 also switches to gDashMark2 and indents a single month deeper than a
                ' month range.
                Select Case showType
                    Case 1, 2, 3, 5
                        If yearF = 0 AndAlso monthF > 0 Then
                            fromStr = "　　 " & mmSpace & fromStr
                        End If
                    Case 7
                        dashMark = gDashMark2
                        If yearF = 0 AndAlso monthF > 0 Then
                            If monthF = monthT Then
                                fromStr = "　　　 " & mmSpace & fromStr
                            Else
                                fromStr = "　　 " & mmSpace & fromStr
                            End If
                        End If
                End Select
                ' The end repeats its year only when the year differs from the start's, or when
                ' the start has no month.
                If yearT > 0 Then
                    If yearF <> yearT OrElse monthF = 0 Then
                        toStr = toStr & ymdSpace & common.setFormat(yearT, yyFormat) & ymdSpace & yearMk
                    End If
                End If
                If monthT > 0 AndAlso yearF = yearT AndAlso monthF <> monthT Then
                    toStr = toStr & ymdSpace & common.setFormat(monthT, mmFormat) & ymdSpace & monthMk
                End If
                ' For a same-year month range without days, the start loses its trailing 月
                ' (common.sChiLen characters) unless attr is 2 or gDateFormat is 3. For 960100 to
                ' 960600 the start therefore ends in 1 and the end reads 6月, so the joined text
                ' reads like 1至6月 when the dash is 至.
                If monthT > 0 Then
                    If yearF = yearT OrElse yearT = 0 Then
                        If monthF <> monthT Then
                            If Len(monthMk) > 0 AndAlso dayF = 0 AndAlso attr <> 2 Then
                                If gDateFormat <> 3 Then
                                    fromStr = Mid(fromStr, 1, Len(fromStr) - common.sChiLen)
                                End If
                            End If
                        End If
                    End If
                End If
                ' Across different years the end month always follows the end year.
                If monthT > 0 AndAlso yearF <> yearT Then
                    toStr = toStr & ymdSpace & common.setFormat(monthT, mmFormat) & ymdSpace & monthMk
                End If
                If dayT > 0 Then
                    toStr = toStr & ymdSpace & common.setFormat(dayT, mmFormat) & ymdSpace & dayMk
                End If
                ' When start and end are identical only the start is kept, so a single date never
                ' prints as a range.
                If yearF = yearT AndAlso monthF = monthT AndAlso dayF = dayT Then
                    toStr = ""
                End If
            ' This branch uses sChiYear, monthNames and sChiDay instead of digits. With no start
            ' year, a full-width space holds the year's place, and a single month under showType
            ' 1, 2, 3 or 5 is indented further.
            Case 1
                If yearF > 0 Then
                    fromStr = fromStr & sChiYear(yearF) & yearMk
                ElseIf monthF > 0 Then
                    fromStr = fromStr & "　"
                    Select Case showType
                        Case 1, 2, 3, 5
                            If monthF = monthT Then
                                fromStr = "　　　" & mmSpace & fromStr
                            End If
                    End Select
                End If
                If monthF > 0 Then
                    fromStr = fromStr & monthNames(monthF) & monthMk
                End If
                If dayF > 0 Then
                    fromStr = fromStr & sChiDay(dayF) & dayMk
                End If
                If yearT > 0 Then
                    If yearF <> yearT OrElse monthF = 0 Then
                        toStr = toStr & sChiYear(yearT) & yearMk
                    End If
                End If
                If monthT > 0 AndAlso yearF = yearT AndAlso monthF <> monthT Then
                    toStr = toStr & monthNames(monthT) & monthMk
                    If Len(monthMk) > 0 AndAlso dayF = 0 AndAlso attr <> 2 Then
                        If gDateFormat <> 3 Then
                            fromStr = Mid(fromStr, 1, Len(fromStr) - common.sChiLen)
                        End If
                    End If
                    ' A full-width placeholder left at the end of the start after the cut is
                    ' removed as well.
                    If Mid(fromStr, Len(fromStr)) = "　" Then
                        fromStr = Mid(fromStr, 1, Len(fromStr) - common.sChiLen)
                    End If
                End If
                If monthT > 0 AndAlso yearF <> yearT Then
                    toStr = toStr & monthNames(monthT) & monthMk
                End If
                If dayT > 0 Then
                    toStr = toStr & sChiDay(dayT) & dayMk
                End If
                If yearF = yearT AndAlso monthF = monthT AndAlso dayF = dayT Then
                    toStr = ""
                End If
                ' AndAlso binds tighter than OrElse, so this reads (months differ AndAlso start
                ' year present) OrElse gFullDate = 0. When it holds, every full-width space is
                ' dropped from both sides, stepping by common.sChiLen.
                If monthT > 0 Then
                    If monthF <> monthT AndAlso yearF > 0 OrElse gFullDate = 0 Then
                        strLen = Len(fromStr)
                        tmpStr = ""
                        For i = 1 To strLen Step common.sChiLen
                            If Mid(fromStr, i, common.sChiLen) <> "　" Then
                                tmpStr = tmpStr & Mid(fromStr, i, common.sChiLen)
                            End If
                        Next
                        fromStr = tmpStr
                        strLen = Len(toStr)
                        tmpStr = ""
                        For i = 1 To strLen Step common.sChiLen
                            If Mid(toStr, i, common.sChiLen) <> "　" Then
                                tmpStr = tmpStr & Mid(toStr, i, common.sChiLen)
                            End If
                        Next
                        toStr = tmpStr
                    End If
                End If
            ' English labels are indented only when gEngDateFormat is above 0; showType 7 also
            ' switches to gDashMark2.
            Case 2
                Select Case showType
                    Case 1, 2, 3, 5
                        If yearF = 0 AndAlso monthF > 0 AndAlso gEngDateFormat > 0 Then
                            fromStr = "　　" & mmSpace & fromStr
                        End If
                    Case 7
                        dashMark = gDashMark2
                        If yearF = 0 AndAlso monthF > 0 AndAlso gEngDateFormat > 0 Then
                            If monthF = monthT Then
                                fromStr = "　　" & mmSpace & fromStr
                            Else
                                fromStr = "　" & mmSpace & fromStr
                            End If
                        End If
                End Select
                ' Grouped as different years OrElse (same year AndAlso same month). Those cases
                ' print month, day, optional FY and year on each side. A same-year month range
                ' takes the Else path, where only the end carries the year, so the year appears
                ' once, after the end.
                If yearF <> yearT OrElse yearF = yearT AndAlso monthF = monthT Then
                    If monthF > 0 Then
                        ' The start uses sEngMonth when it has a year and no day, and sEngMonth2
                        ' otherwise; the end makes the same choice using its own year and day.
                        If yearF > 0 AndAlso (yearF <> yearT OrElse yearF = yearT AndAlso monthF = monthT) AndAlso dayF = 0 Then
                            fromStr = fromStr & sEngMonth(monthF)
                        Else
                            fromStr = fromStr & sEngMonth2(monthF)
                        End If
                    End If
                    If dayF > 0 Then
                        fromStr = fromStr & sEngDay(dayF)
                    End If
                    ' With attr 3 and lBase 0, " FY" goes between the month/day and the year, and
                    ' only when a start year exists.
                    If attr = 3 Then
                        If lBase = 0 AndAlso monthF > 0 Then
                            If yearF > 0 Then
                                fromStr = fromStr & " FY"
                            End If
                        End If
                    End If
                    If yearF > 0 Then
                        fromStr = fromStr & sEngYear(yearF)
                    End If
                    If monthT > 0 AndAlso yearF <> yearT Then
                        If yearT > 0 AndAlso dayT = 0 Then
                            toStr = toStr & sEngMonth(monthT)
                        Else
                            toStr = toStr & sEngMonth2(monthT)
                        End If
                    End If
                    If dayT > 0 Then
                        toStr = toStr & sEngDay(dayT)
                    End If
                    If attr = 3 Then
                        If lBase = 0 AndAlso monthT > 0 Then
                            If yearF > 0 Then
                                toStr = toStr & " FY"
                            End If
                        End If
                    End If
                    If yearT > 0 Then
                        toStr = toStr & sEngYear(yearT)
                    End If
                    If yearF = yearT AndAlso monthF = monthT AndAlso dayF = dayT Then
                        toStr = ""
                    End If
                Else
                    If monthF > 0 Then
                        If dayF > 0 Then
                            fromStr = sEngMonth(monthF)
                        ElseIf monthF <> monthT Then
                            fromStr = sEngMonth2(monthF)
                        ElseIf yearF > 0 Then
                            fromStr = sEngMonth(monthF)
                        Else
                            fromStr = sEngMonth2(monthF)
                        End If
                    End If
                    If dayF > 0 Then
                        fromStr = fromStr & sEngDay(dayF)
                    End If
                    If monthT > 0 Then
                        If dayT > 0 Then
                            toStr = sEngMonth(monthT)
                        ElseIf yearT > 0 Then
                            toStr = sEngMonth(monthT)
                        Else
                            toStr = sEngMonth2(monthT)
                        End If
                    End If
                    If dayT > 0 Then
                        toStr = toStr & sEngDay(dayT)
                    End If
                    If attr = 3 Then
                        If lBase = 0 AndAlso monthF > 0 Then
                            If yearF > 0 Then
                                toStr = toStr & " FY"
                            End If
                        End If
                    End If
                    If yearT > 0 Then
                        toStr = toStr & sEngYear(yearT)
                    End If
                End If
        End Select
        ' If only the end produced text, it moves to the start, so the joins below never begin
        ' with a bare dash.
        If Len(Trim(fromStr)) = 0 AndAlso Len(Trim(toStr)) > 0 Then
            fromStr = toStr
            toStr = ""
        End If
        fromStr = RTrim(fromStr)
        toStr = RTrim(toStr)
        ' attr 2 puts endMark after each Chinese side but before English text. With gEndMark 1, a
        ' Chinese start gets no mark when an end exists, and English gets no mark at all.
        Select Case attr
            Case 2
                If langType <= 1 AndAlso lBase = 0 Then
                    If Len(Trim(fromStr)) > 0 Then
                        If Len(Trim(toStr)) > 0 Then
                            If gEndMark <> 1 Then
                                fromStr = RTrim(fromStr) & endMark
                            End If
                        Else
                            fromStr = RTrim(fromStr) & endMark
                        End If
                    End If
                    If Len(Trim(toStr)) > 0 Then
                        toStr = RTrim(toStr) & endMark
                    End If
                ElseIf langType = 2 AndAlso lBase = 0 Then
                    If gEndMark <> 1 Then
                        If Len(Trim(fromStr)) > 0 Then
                            fromStr = endMark & RTrim(fromStr)
                        End If
                        If Len(Trim(toStr)) > 0 AndAlso Len(Trim(fromStr)) <= 0 Then
                            toStr = endMark & RTrim(toStr)
                        End If
                    End If
                End If
            ' attr 3 adds 度 to Chinese sides that have a year and no month, and puts " FY" before
            ' an English label that has no months; the end gets it only when the start is blank.
            Case 3
                If langType <= 1 AndAlso lBase = 0 Then
                    If Len(Trim(fromStr)) > 0 AndAlso yearF > 0 AndAlso monthF = 0 Then
                        fromStr = RTrim(fromStr) & "度"
                    End If
                    If Len(Trim(toStr)) > 0 AndAlso yearF > 0 AndAlso monthT = 0 Then
                        toStr = RTrim(toStr) & "度"
                    End If
                ElseIf langType = 2 AndAlso lBase = 0 AndAlso monthF = 0 AndAlso monthT = 0 Then
                    If Len(Trim(fromStr)) > 0 Then
                        fromStr = " FY" & RTrim(fromStr)
                    End If
                    If Len(Trim(toStr)) > 0 AndAlso Len(Trim(fromStr)) <= 0 Then
                        toStr = " FY" & RTrim(toStr)
                    End If
                End If
            ' attr 4 replaces a trailing 年 with schoolYearMk, but in a range only the end carries
            ' it: 96年 and 97年 become 96 and 97學年. English labels get " AY" in front instead.
            Case 4
                If yearF > 0 Then
                    If (langType = 0 OrElse langType = 1) AndAlso lBase = 0 Then
                        If Mid(fromStr, Len(fromStr)) = "年" Then
                            fromStr = Mid(fromStr, 1, Len(fromStr) - common.sChiLen)
                        End If
                        If Len(toStr) > 0 AndAlso Mid(toStr, Len(toStr)) = "年" Then
                            toStr = Mid(toStr, 1, Len(toStr) - common.sChiLen)
                        End If
                        If Len(fromStr) > 0 AndAlso Len(toStr) = 0 Then
                            fromStr = RTrim(fromStr) & schoolYearMk
                        End If
                        If Len(toStr) > 0 Then
                            toStr = RTrim(toStr) & schoolYearMk
                        End If
                    ElseIf langType = 2 AndAlso lBase = 0 Then
                        If Len(Trim(fromStr)) > 0 Then
                            fromStr = " AY" & RTrim(fromStr)
                        End If
                        If Len(Trim(toStr)) > 0 AndAlso Len(Trim(fromStr)) <= 0 Then
                            toStr = " AY" & RTrim(toStr)
                        End If
                    End If
                End If
            ' Semester names from the attr 5 step are added only for Chinese numerals (langType
            ' 1).
            Case 5
                If langType = 1 AndAlso lBase = 0 Then
                    If Len(Trim(fromStr)) > 0 Then
                        fromStr = RTrim(fromStr) & semesterF
                    End If
                    If Len(Trim(toStr)) > 0 Then
                        toStr = RTrim(toStr) & semesterT
                    End If
                End If
            ' With gShape above 0, attr 6 adds 平均 to year-only sides and to the end of a month
            ' range. Chinese sides without a year that still lack 平均 are indented, and English
            ' labels with no months get " Avg." in front.
            Case 6
                If langType <= 1 AndAlso lBase = 0 Then
                    If Len(fromStr) > 0 AndAlso Len(toStr) = 0 AndAlso yearF > 0 AndAlso monthF = 0 AndAlso gShape > 0 Then
                        fromStr = RTrim(fromStr) & "平均"
                    End If
                    If Len(toStr) > 0 AndAlso yearT > 0 AndAlso monthT = 0 AndAlso gShape > 0 Then
                        toStr = RTrim(toStr) & "平均"
                    End If
                    If Len(toStr) > 0 AndAlso yearF > 0 AndAlso monthF <> monthT AndAlso gShape > 0 Then
                        toStr = RTrim(toStr) & "平均"
                    End If
                    If InStr(fromStr, "平均") = 0 AndAlso yearF = 0 Then
                        fromStr = "　　" & mmSpace & fromStr
                    End If
                    If Len(toStr) > 0 AndAlso InStr(toStr, "平均") = 0 AndAlso yearT = 0 Then
                        toStr = "　　" & mmSpace & toStr
                    End If
                ElseIf langType = 2 AndAlso lBase = 0 AndAlso monthF = 0 AndAlso monthT = 0 AndAlso gShape > 0 Then
                    If Len(Trim(fromStr)) > 0 Then
                        fromStr = " Avg." & RTrim(fromStr)
                    End If
                    If Len(Trim(toStr)) > 0 AndAlso Len(Trim(fromStr)) <= 0 Then
                        toStr = " Avg." & RTrim(toStr)
                    End If
                End If
        End Select
        ' Inserts the quarter kept in qMonth, spanning qMonth to qMonth+2, so start month 4 passes
        ' 4 and 6. It is appended for Chinese, prefixed for English, and langType 3–5 get the
        ' Chinese form followed by the English form.
        If lBase = 9 Then
            If qMonth > 0 Then
                Select Case langType
                    Case 0, 1
                        fromStr = fromStr & getDateQuarterItem(langType, yearF, qMonth, qMonth + 2, dashMark, attr)
                    Case 2
                        fromStr = getDateQuarterItem(2, yearF, qMonth, qMonth + 2, dashMark, attr) & fromStr
                        Select Case showType
                            Case 1, 2, 3, 5, 7
                                If yearF = 0 AndAlso qMonth > 0 AndAlso gEngDateFormat > 0 Then
                                    fromStr = "　　" & mmSpace & fromStr
                                End If
                        End Select
                    Case 3, 4, 5
                        fromStr = fromStr & getDateQuarterItem(1, yearF, qMonth, qMonth + 2, dashMark, attr)
                        fromStr = fromStr & getDateQuarterItem(2, yearF, qMonth, qMonth + 2, dashMark, attr)
                End Select
            End If
        End If
        ' For langType 0, 1 and 3, a label with any year starts with 民國, or with 中華民國 when gShape
        ' and gFullDate are both 0 and lBase is 0, 8 or 9.
        Select Case rangeType
            Case 0
                Select Case langType
                    Case 0, 1, 3
                        If yearF > 0 OrElse yearT > 0 Then
                            If gShape = 0 AndAlso gFullDate = 0 AndAlso rangeType = 0 AndAlso (lBase = 0 OrElse lBase = 8 OrElse lBase = 9) Then
                                fromStr = "中華民國" & fromStr
                            Else
                                fromStr = "民國" & fromStr
                            End If
                        End If
                        If Len(Trim(toStr)) > 0 Then
                            getDateFormatItem = fromStr & dashMark & toStr
                        Else
                            getDateFormatItem = fromStr
                        End If
                        ' The joined text is rebuilt in fromStr. gDateFormat 2 keeps it as is;
                        ' otherwise Chinese numerals with gFullDate 0 and lBase 0/8/9 lose every
                        ' full-width space. A label with no start year is then indented when
                        ' langType is above 0.
                        fromStr = ""
                        strLen = Len(getDateFormatItem)
                        Select Case gDateFormat
                            Case 2
                                fromStr = getDateFormatItem
                            Case Else
                                If gFullDate = 0 AndAlso rangeType = 0 AndAlso langType = 1 AndAlso (lBase = 0 OrElse lBase = 8 OrElse lBase = 9) Then
                                    For i = 1 To strLen Step common.sChiLen
                                        If Mid(getDateFormatItem, i, common.sChiLen) <> "　" Then
                                            fromStr = fromStr & Mid(getDateFormatItem, i, common.sChiLen)
                                        End If
                                    Next
                                Else
                                    fromStr = getDateFormatItem
                                End If
                        End Select
                        If yearF = 0 AndAlso langType > 0 Then
                            fromStr = "　　" & mmSpace & fromStr
                        End If
                        getDateFormatItem = fromStr
                    ' Any other langType joins the two sides with gDashMark, ignoring the dash
                    ' chosen for the range type.
                    Case Else
                        If Len(Trim(toStr)) > 0 Then
                            If yearF = yearT AndAlso monthF <> monthT Then
                                getDateFormatItem = fromStr & gDashMark & toStr
                            Else
                                getDateFormatItem = fromStr & gDashMark & toStr
                            End If
                        Else
                            getDateFormatItem = fromStr
                        End If
                End Select
            ' Range types 1 and 3 join with dashMark. Type 2 keeps only the end, falling back to
            ' the start, and types 5, 6 and 7 keep only the start.
            Case 1, 3
                If Len(Trim(toStr)) > 0 Then
                    getDateFormatItem = fromStr & dashMark & toStr
                Else
                    getDateFormatItem = fromStr
                End If
            Case 2
                If Len(Trim(toStr)) > 0 Then
                    getDateFormatItem = toStr
                Else
                    getDateFormatItem = fromStr
                End If
            Case 4
                getDateFormatItem = Mid(fromStr, 1, Len(fromStr) - common.sChiLen)
                If Mid(getDateFormatItem, Len(getDateFormatItem)) = "　" Then
                    getDateFormatItem = " " & Mid(fromStr, 1, Len(getDateFormatItem) - common.sChiLen)
                End If
            Case 5
                getDateFormatItem = fromStr
            Case 6, 7
                getDateFormatItem = fromStr
        End Select
        ' For the collapsed single-date types, every full-width space is stripped from the result.
        Select Case rangeType
            Case 6, 7
                fromStr = getDateFormatItem
                getDateFormatItem = ""
                For i = 1 To Len(fromStr) Step common.sChiLen
                    If Mid(fromStr, i, common.sChiLen) <> "　" Then
                        getDateFormatItem = getDateFormatItem & Mid(fromStr, i, common.sChiLen)
                    End If
                Next
        End Select
        ' Period suffixes apply only to dates without a day, and they read monthT0, the end month
        ' before it was zeroed. For lBase 8 in Chinese with attr 2: monthT0 0 adds 底, 1–6 adds 上半年
        ' with its June end, and 7–12 adds 下半年 with its December end. A nonzero gMonMark gives
        ' only the month end.
        If dayF = 0 Then
            Select Case lBase
                Case 8
                    Select Case langType
                        Case 0, 1
                            If attr = 2 Then
                                If gMonMark = 0 Then
                                    Select Case monthT0
                                        Case 0
                                            getDateFormatItem = getDateFormatItem & "底"
                                        Case 1 To 6
                                            getDateFormatItem = getDateFormatItem & "上半年"
                                            If langType = 0 Then
                                                getDateFormatItem = getDateFormatItem & "(6月底)"
                                            Else
                                                getDateFormatItem = getDateFormatItem & "(六月底)"
                                            End If
                                        Case 7 To 12
                                            getDateFormatItem = getDateFormatItem & "下半年"
                                            If langType = 0 Then
                                                getDateFormatItem = getDateFormatItem & "(12月底)"
                                            Else
                                                getDateFormatItem = getDateFormatItem & "(十二月底)"
                                            End If
                                    End Select
                                Else
                                    Select Case monthT0
                                        Case 0
                                            getDateFormatItem = getDateFormatItem & "底"
                                        Case 1 To 6
                                            If langType = 0 Then
                                                getDateFormatItem = getDateFormatItem & "6月底"
                                            Else
                                                getDateFormatItem = getDateFormatItem & "六月底"
                                            End If
                                        Case 7 To 12
                                            If langType = 0 Then
                                                getDateFormatItem = getDateFormatItem & "12月底"
                                            Else
                                                getDateFormatItem = getDateFormatItem & "十二月底"
                                            End If
                                    End Select
                                End If
                            ElseIf gMonMark = 0 Then
                                ' Without attr 2, the half-year text names its months. showType 6
                                ' instead spells out the first and last day, formatted from yearF.
                                If showType = 6 Then
                                    Select Case monthT0
                                        Case 1 To 6
                                            getDateFormatItem = getDateFormatItem & "上半年 ( " & Format(yearF, "") & "年1月1日 - " & Format(yearF, "") & "年6月30日 )"
                                        Case 7 To 12
                                            getDateFormatItem = getDateFormatItem & "下半年 ( " & Format(yearF, "") & "年7月1日 - " & Format(yearF, "") & "年12月31日 )"
                                    End Select
                                Else
                                    Select Case monthT0
                                        Case 1 To 6
                                            getDateFormatItem = getDateFormatItem & "上半年 "
                                            If langType = 0 Then
                                                getDateFormatItem = getDateFormatItem & "( 1月至6月 )"
                                            Else
                                                getDateFormatItem = getDateFormatItem & "( 一月至六月 )"
                                            End If
                                        Case 7 To 12
                                            getDateFormatItem = getDateFormatItem & "下半年 "
                                            If langType = 0 Then
                                                getDateFormatItem = getDateFormatItem & "( 7月至12月 )"
                                            Else
                                                getDateFormatItem = getDateFormatItem & "( 七月至十二月 )"
                                            End If
                                    End Select
                                End If
                            Else
                                Select Case monthT0
                                    Case 1 To 6
                                        If langType = 0 Then
                                            getDateFormatItem = getDateFormatItem & "1月至6月"
                                        Else
                                            getDateFormatItem = getDateFormatItem & "一月至六月"
                                        End If
                                    Case 7 To 12
                                        If langType = 0 Then
                                            getDateFormatItem = getDateFormatItem & "7月至12月"
                                        Else
                                            getDateFormatItem = getDateFormatItem & "七月至十二月"
                                        End If
                                End Select
                            End If
                        ' English puts text in front of the label: an end-of-month mark for attr
                        ' 2, otherwise a month span. An end month of 0 is treated like the second
                        ' half of the year.
                        Case Else
                            If attr = 2 Then
                                Select Case monthT0
                                    Case 1 To 6
                                        getDateFormatItem = endMark & sEngMonth2(6) & getDateFormatItem
                                    Case 0, 7 To 12
                                        getDateFormatItem = endMark & sEngMonth2(12) & getDateFormatItem
                                End Select
                            Else
                                Select Case monthT0
                                    Case 1 To 6
                                        getDateFormatItem = sEngMonth2(1) & " - " & sEngMonth2(6) & getDateFormatItem
                                    Case 0, 7 To 12
                                        getDateFormatItem = sEngMonth2(7) & " - " & sEngMonth2(12) & getDateFormatItem
                                End Select
                            End If
                    End Select
                ' lBase 9 adds the quarter for the original months monthF0 to monthT0, appended
                ' for Chinese and prefixed for English. With attr 2, endMark is then added once
                ' unless it is already present, going in front for English.
                Case 9
                    Select Case langType
                        Case 0, 1
                            getDateFormatItem = getDateFormatItem & getDateQuarterItem(langType, yearF, monthF0, monthT0, dashMark, attr)
                            Select Case showType
                                Case 1 To 3
                                    If yearF = 0 Then
                                        getDateFormatItem = "　　" & getDateFormatItem
                                    End If
                            End Select
                        Case 2
                            getDateFormatItem = getDateQuarterItem(2, yearF, monthF0, monthT0, dashMark, attr) & getDateFormatItem
                            Select Case showType
                                Case 1, 2, 3, 5, 7
                                    If yearF = 0 AndAlso monthF0 > 0 AndAlso gEngDateFormat > 0 Then
                                        getDateFormatItem = "　　" & getDateFormatItem
                                    End If
                            End Select
                        Case 3, 4, 5
                            getDateFormatItem = getDateFormatItem & getDateQuarterItem(1, yearF, monthF0, monthT0, dashMark, attr)
                            getDateFormatItem = getDateFormatItem & getDateQuarterItem(2, yearF, monthF0, monthT0, dashMark, attr)
                    End Select
                    If attr = 2 Then
                        If InStr(getDateFormatItem, endMark) = 0 Then
                            If langType <> 2 Then
                                getDateFormatItem = getDateFormatItem & endMark
                            Else
                                getDateFormatItem = Trim(endMark) & " " & getDateFormatItem
                            End If
                        End If
                    End If
            End Select
        End If
        ' gDateFormat 2 turns the label into a blank mask with the same layout. Chinese numerals
        ' become full-width spaces, and digits, letters, comma, period and slash become plain
        ' spaces. Other characters such as 年 and 月 are kept.
        Select Case gDateFormat
            Case 2
                strLen = Len(getDateFormatItem)
                tmpStr = ""
                For i = 1 To strLen
                    Select Case Mid(getDateFormatItem, i, 1)
                        Case "一", "二", "三", "四", "五", "六", "七", "八", "九", "十"
                            tmpStr = tmpStr & "　"
                        ' Characters that compare above Chr(127) are tested two positions at a
                        ' time and copied common.sChiLen wide; when common.sIs32B is set, the loop
                        ' also skips the next position. Under Option Compare Text the letter
                        ' ranges match either case.
                        Case Is > Chr(127)
                            Select Case Mid(getDateFormatItem, i, 2)
                                Case "一", "二", "三", "四", "五", "六", "七", "八", "九", "十"
                                    tmpStr = tmpStr & "　"
                                Case Else
                                    tmpStr = tmpStr & Mid(getDateFormatItem, i, common.sChiLen)
                            End Select
                            If common.sIs32B Then
                                i = i + 1
                            End If
                        Case "0" To "9", "A" To "Z", "a" To "z", ",", ".", "/"
                            tmpStr = tmpStr & " "
                        Case Else
                            tmpStr = tmpStr & Mid(getDateFormatItem, i, 1)
                    End Select
                Next
                getDateFormatItem = tmpStr
        End Select
        ' lYYType 2 with lMMType 0 converts the whole label to full-width characters through
        ' StrConv.
        If lYYType = 2 AndAlso lMMType = 0 Then
            getDateFormatItem = StrConv(getDateFormatItem, VbStrConv.Wide)
        End If
        Exit Function
ErrHandler:
        Resume Next
    End Function
#End Region
End Class
