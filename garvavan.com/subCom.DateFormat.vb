' Builds shared lookup tables of Chinese and English year, month and day labels, and turns integer
' dates packed as year*10000 + month*100 + day into display text. setDateInit fills the tables
' once, reading settings through common.getCmdAssignInt and common.sUnitMode, and sSetDate blocks
' any rebuild. subSetDateFormat forwards to getDateFormatPlus, which picks a layout by lType1.
' Most layouts join pieces from getDateFormatItem, while layout 7 builds a period label directly
' from the integers. Option Compare Text makes this file's string comparisons, such as the InStr
' test, text-based rather than binary.
Option Compare Text

Partial Public Class subCom


    Public Shared Sub setDateInit()

        Dim li As Integer

        ' Once sSetDate is positive, every later call returns at once, so the tables and the date
        ' settings keep the values from the first run.
        If sSetDate > 0 Then Exit Sub

        gDateFormat = common.getCmdAssignInt("DTFMT")
        gEngDateFormat = common.getCmdAssignInt("EDTMK")
        gYYFormatMk = "#"


        ' The flag is set before any array is built, so later calls skip the rebuild regardless of
        ' how this run ends.
        sSetDate = 1


        ' ReDim upper bounds are inclusive, so years run 0–200, months 0–13 and days 0–32, leaving
        ' slot 0 for blank padding.
        ReDim sChiYear(200)
        ReDim sEngYear(200)
        ReDim sChiMonth(13)
        ReDim sChiMonth2(13)
        ReDim sEngMonth(13)
        ReDim sEngMonth2(13)
        ReDim sChiDay(32)
        ReDim sEngDay(32)

        For li = 0 To 200
            ' Index li maps to calendar year li + 1911, printed with a leading space and four
            ' digits, e.g. index 103 gives " 2014".
            sEngYear(li) = Format(li + 1911, " 0000")
        Next

        sChiYear(0) = "　　　"
        sChiYear(1) = "　　元"
        sChiYear(2) = "　　二"
        sChiYear(3) = "　　三"
        sChiYear(4) = "　　四"
        sChiYear(5) = "　　五"
        sChiYear(6) = "　　六"
        sChiYear(7) = "　　七"
        sChiYear(8) = "　　八"
        sChiYear(9) = "　　九"
        sChiYear(10) = "　　十"
        sChiYear(11) = "　十一"
        sChiYear(12) = "　十二"
        sChiYear(13) = "　十三"
        sChiYear(14) = "　十四"
        sChiYear(15) = "　十五"
        sChiYear(16) = "　十六"
        sChiYear(17) = "　十七"
        sChiYear(18) = "　十八"
        sChiYear(19) = "　十九"
        sChiYear(20) = "二　十"
        sChiYear(21) = "二十一"
        sChiYear(22) = "二十二"
        sChiYear(23) = "二十三"
        sChiYear(24) = "二十四"
        sChiYear(25) = "二十五"
        sChiYear(26) = "二十六"
        sChiYear(27) = "二十七"
        sChiYear(28) = "二十八"
        sChiYear(29) = "二十九"
        sChiYear(30) = "三　十"
        sChiYear(31) = "三十一"
        sChiYear(32) = "三十二"
        sChiYear(33) = "三十三"
        sChiYear(34) = "三十四"
        sChiYear(35) = "三十五"
        sChiYear(36) = "三十六"
        sChiYear(37) = "三十七"
        sChiYear(38) = "三十八"
        sChiYear(39) = "三十九"
        sChiYear(40) = "四　十"
        sChiYear(41) = "四十一"
        sChiYear(42) = "四十二"
        sChiYear(43) = "四十三"
        sChiYear(44) = "四十四"
        sChiYear(45) = "四十五"
        sChiYear(46) = "四十六"
        sChiYear(47) = "四十七"
        sChiYear(48) = "四十八"
        sChiYear(49) = "四十九"
        sChiYear(50) = "五　十"
        sChiYear(51) = "五十一"
        sChiYear(52) = "五十二"
        sChiYear(53) = "五十三"
        sChiYear(54) = "五十四"
        sChiYear(55) = "五十五"
        sChiYear(56) = "五十六"
        sChiYear(57) = "五十七"
        sChiYear(58) = "五十八"
        sChiYear(59) = "五十九"
        sChiYear(60) = "六　十"
        sChiYear(61) = "六十一"
        sChiYear(62) = "六十二"
        sChiYear(63) = "六十三"
        sChiYear(64) = "六十四"
        sChiYear(65) = "六十五"
        sChiYear(66) = "六十六"
        sChiYear(67) = "六十七"
        sChiYear(68) = "六十八"
        sChiYear(69) = "六十九"
        sChiYear(70) = "七　十"
        sChiYear(71) = "七十一"
        sChiYear(72) = "七十二"
        sChiYear(73) = "七十三"
        sChiYear(74) = "七十四"
        sChiYear(75) = "七十五"
        sChiYear(76) = "七十六"
        sChiYear(77) = "七十七"
        sChiYear(78) = "七十八"
        sChiYear(79) = "七十九"
        sChiYear(80) = "八　十"
        sChiYear(81) = "八十一"
        sChiYear(82) = "八十二"
        sChiYear(83) = "八十三"
        sChiYear(84) = "八十四"
        sChiYear(85) = "八十五"
        sChiYear(86) = "八十六"
        sChiYear(87) = "八十七"
        sChiYear(88) = "八十八"
        sChiYear(89) = "八十九"
        sChiYear(90) = "九　十"
        sChiYear(91) = "九十一"
        sChiYear(92) = "九十二"
        sChiYear(93) = "九十三"
        sChiYear(94) = "九十四"
        sChiYear(95) = "九十五"
        sChiYear(96) = "九十六"
        sChiYear(97) = "九十七"
        sChiYear(98) = "九十八"
        sChiYear(99) = "九十九"
        sChiYear(100) = "一○○"
        sChiYear(101) = "一○一"
        sChiYear(102) = "一○二"
        sChiYear(103) = "一○三"
        sChiYear(104) = "一○四"
        sChiYear(105) = "一○五"
        sChiYear(106) = "一○六"
        sChiYear(107) = "一○七"
        sChiYear(108) = "一○八"
        sChiYear(109) = "一○九"
        sChiYear(110) = "一一○"
        sChiYear(111) = "一一一"
        sChiYear(112) = "一一二"
        sChiYear(113) = "一一三"
        sChiYear(114) = "一一四"
        sChiYear(115) = "一一五"
        sChiYear(116) = "一一六"
        sChiYear(117) = "一一七"
        sChiYear(118) = "一一八"
        sChiYear(119) = "一一九"
        sChiYear(120) = "一二○"
        sChiYear(130) = "一三○"
        sChiYear(131) = "一三一"
        sChiYear(132) = "一三二"
        sChiYear(133) = "一三三"
        sChiYear(134) = "一三四"
        sChiYear(135) = "一三五"
        sChiYear(136) = "一三六"
        sChiYear(137) = "一三七"
        sChiYear(138) = "一三八"
        sChiYear(139) = "一三九"
        ' Years 121–200 are spelled digit by digit, with li \ 100, (li \ 10) Mod 10 and li Mod 10
        ' each indexing the ten-character digit string. For example, 125 gives 一, 二, 五 → "一二五".
        ' The loop also covers 130–139, so it overwrites the literal entries for those years.
        For li = 121 To 200
            sChiYear(li) = Mid("○一二三四五六七八九", li \ 100 + 1, 1) & Mid("○一二三四五六七八九", (li \ 10) Mod 10 + 1, 1) & Mid("○一二三四五六七八九", li Mod 10 + 1, 1)
        Next

        If common.sUnitMode = 3 Then
            For li = 11 To 99
                If (li Mod 10) = 0 Then
                    sChiYear(li) = Replace(sChiYear(li), "　十", "十")
                Else
                    sChiYear(li) = Replace(sChiYear(li), "十", "")
                End If
            Next
        End If


        ' Two parallel styles are kept for each month. sChiMonth pads the numeral on the right and
        ' sChiMonth2 pads it on the left. sEngMonth ends with a comma and sEngMonth2 has none, and
        ' the slot-0 entries are blanks.
        sChiMonth(0) = "　　"
        sChiMonth2(0) = "　　"
        sEngMonth(0) = "     "
        sEngMonth2(0) = "     "
        sChiMonth(1) = "一　"
        sChiMonth2(1) = "　一"
        sEngMonth(1) = " Jan.,"
        sEngMonth2(1) = " Jan."
        sChiMonth(2) = "二　"
        sChiMonth2(2) = "　二"
        sEngMonth(2) = " Feb.,"
        sEngMonth2(2) = " Feb."
        sChiMonth(3) = "三　"
        sChiMonth2(3) = "　三"
        sEngMonth(3) = " Mar.,"
        sEngMonth2(3) = " Mar."
        sChiMonth(4) = "四　"
        sChiMonth2(4) = "　四"
        sEngMonth(4) = " Apr.,"
        sEngMonth2(4) = " Apr."
        sChiMonth(5) = "五　"
        sChiMonth2(5) = "　五"
        sEngMonth(5) = " May,"
        sEngMonth2(5) = " May "
        sChiMonth(6) = "六　"
        sChiMonth2(6) = "　六"
        sEngMonth(6) = " June,"
        sEngMonth2(6) = " June"
        sChiMonth(7) = "七　"
        sChiMonth2(7) = "　七"
        sEngMonth(7) = " July,"
        sEngMonth2(7) = " July"
        sChiMonth(8) = "八　"
        sChiMonth2(8) = "　八"
        sEngMonth(8) = " Aug.,"
        sEngMonth2(8) = " Aug."
        sChiMonth(9) = "九　"
        sChiMonth2(9) = "　九"
        sEngMonth(9) = " Sep.,"
        sEngMonth2(9) = " Sept."
        sChiMonth(10) = "十　"
        sChiMonth2(10) = "　十"
        sEngMonth(10) = " Oct.,"
        sEngMonth2(10) = " Oct."
        sChiMonth(11) = "十一"
        sChiMonth2(11) = "十一"
        sEngMonth(11) = " Nov.,"
        sEngMonth2(11) = " Nov."
        sChiMonth(12) = "十二"
        sChiMonth2(12) = "十二"
        sEngMonth(12) = " Dec.,"
        sEngMonth2(12) = " Dec."

        ' Unit mode 37 switches June, July and September to three-letter abbreviations in both
        ' English month tables.
        Select Case common.sUnitMode
            Case 37
                sEngMonth(6) = " Jun.,"
                sEngMonth2(6) = " Jun."
                sEngMonth(7) = " Jul.,"
                sEngMonth2(7) = " Jul."
                sEngMonth(9) = " Sep.,"
                sEngMonth2(9) = " Sep."
            Case Else
                ' 不處理
        End Select

        ' These switches run after the unit-mode overrides, so they can force the short forms for
        ' any unit. EYS comes last, which means it copies whatever sEngMonth2 holds at that point,
        ' overrides included.
        If common.getCmdAssignInt("ESEP") > 0 Then
            sEngMonth(9) = " Sep.,"
            sEngMonth2(9) = " Sep."
        End If
        If common.getCmdAssignInt("EJUN") > 0 Then
            sEngMonth(6) = " Jun.,"
            sEngMonth2(6) = " Jun."
            sEngMonth(7) = " Jul.,"
            sEngMonth2(7) = " Jul."
        End If
        If common.getCmdAssignInt("EYS") > 0 Then
            ' Only months 1–12 are copied, so the blank slot 0 keeps its original value in each
            ' table.
            For li = 1 To 12
                sEngMonth(li) = sEngMonth2(li)
            Next
        End If

        sChiDay(0) = "　　　"
        ' Unlike the other English day entries, day 0 ends with an extra space after the comma.
        sEngDay(0) = " 0, "
        sChiDay(1) = "　　一"
        sEngDay(1) = " 1,"
        sChiDay(2) = "　　二"
        sEngDay(2) = " 2,"
        sChiDay(3) = "　　三"
        sEngDay(3) = " 3,"
        sChiDay(4) = "　　四"
        sEngDay(4) = " 4,"
        sChiDay(5) = "　　五"
        sEngDay(5) = " 5,"
        sChiDay(6) = "　　六"
        sEngDay(6) = " 6,"
        sChiDay(7) = "　　七"
        sEngDay(7) = " 7,"
        sChiDay(8) = "　　八"
        sEngDay(8) = " 8,"
        sChiDay(9) = "　　九"
        sEngDay(9) = " 9,"
        sChiDay(10) = "　　十"
        sEngDay(10) = " 10,"
        sChiDay(11) = "　十一"
        sEngDay(11) = " 11,"
        sChiDay(12) = "　十二"
        sEngDay(12) = " 12,"
        sChiDay(13) = "　十三"
        sEngDay(13) = " 13,"
        sChiDay(14) = "　十四"
        sEngDay(14) = " 14,"
        sChiDay(15) = "　十五"
        sEngDay(15) = " 15,"
        sChiDay(16) = "　十六"
        sEngDay(16) = " 16,"
        sChiDay(17) = "　十七"
        sEngDay(17) = " 17,"
        sChiDay(18) = "　十八"
        sEngDay(18) = " 18,"
        sChiDay(19) = "　十九"
        sEngDay(19) = " 19,"
        sChiDay(20) = "二十　"
        sEngDay(20) = " 20,"
        sChiDay(21) = "二十一"
        sEngDay(21) = " 21,"
        sChiDay(22) = "二十二"
        sEngDay(22) = " 22,"
        sChiDay(23) = "二十三"
        sEngDay(23) = " 23,"
        sChiDay(24) = "二十四"
        sEngDay(24) = " 24,"
        sChiDay(25) = "二十五"
        sEngDay(25) = " 25,"
        sChiDay(26) = "二十六"
        sEngDay(26) = " 26,"
        sChiDay(27) = "二十七"
        sEngDay(27) = " 27,"
        sChiDay(28) = "二十八"
        sEngDay(28) = " 28,"
        sChiDay(29) = "二十九"
        sEngDay(29) = " 29,"
        sChiDay(30) = "三十　"
        sEngDay(30) = " 30,"
        sChiDay(31) = "三十一"
        sEngDay(31) = " 31,"


    End Sub

    ''' <summary>
    ''' Shorthand for getDateFormatPlus with lType3, lYYType and lMMType all passed as 0.
    ''' </summary>
    Public Shared Function subSetDateFormat(lBase As Integer, lAttr As Integer, lType1 As Integer, lType2 As Integer, lDateF As Integer, lDateT As Integer) As String
        Return getDateFormatPlus(lBase, lAttr, lType1, lType2, 0, 0, 0, lDateF, lDateT)
    End Function

    Public Shared Function getDateFormatPlus(lBase As Integer, lAttr As Integer, lType1 As Integer, lType2 As Integer, lType3 As Integer, lYYType As Integer, lMMType As Integer, lDateF As Integer, lDateT As Integer) As String
        Dim s1, s2 As String
        Dim YYF, MMF, YYT, MMT As Integer

        ' Starting from empty text, any runtime error jumps to EEE and Resume Next continues at
        ' the statement after the failing one. The function therefore returns whatever was
        ' assigned before the error, and lType1 values with no matching Case return this initial
        ' value.
        getDateFormatPlus = ""
        On Error GoTo EEE
        Select Case lType1
            Case 0, 1, 2, 8, 9
                getDateFormatPlus = getDateFormatItem(lBase, lAttr, lType1, lType2, lType3, lYYType, lMMType, lDateF, lDateT)
            Case 3
                ' Layout 3 puts item type 1 directly before item type 2, with no separator.
                s1 = getDateFormatItem(lBase, lAttr, 1, lType2, lType3, lYYType, lMMType, lDateF, lDateT)
                getDateFormatPlus = s1 & getDateFormatItem(lBase, lAttr, 2, lType2, lType3, lYYType, lMMType, lDateF, lDateT)
            Case 4
                ' Layout 4 places a return mark between item types 1 and 2. When lAttr = 1 and
                ' lType2 and lType3 are both 0, two full-width spaces are added. Two more are
                ' added when the year part of lDateF is 0, e.g. lDateF = 312 gives Int(0.0312) =
                ' 0.
                s1 = getDateFormatItem(lBase, lAttr, 1, lType2, lType3, lYYType, lMMType, lDateF, lDateT) & common.sRtnMark
                If lAttr = 1 AndAlso lType2 = 0 AndAlso lType3 = 0 Then
                    s1 = s1 & "　　"
                    If Int(lDateF / 10000) = 0 Then
                        s1 = s1 & "　　"
                    End If
                End If
                getDateFormatPlus = s1 & getDateFormatItem(lBase, lAttr, 2, lType2, lType3, lYYType, lMMType, lDateF, lDateT)
            Case 5
                ' Layout 5 trims both parts and joins item type 0 and item type 2 with the return
                ' mark.
                s1 = Trim(getDateFormatItem(lBase, lAttr, 0, lType2, lType3, lYYType, lMMType, lDateF, lDateT))
                getDateFormatPlus = s1 & common.sRtnMark & Trim(getDateFormatItem(lBase, lAttr, 2, lType2, lType3, lYYType, lMMType, lDateF, lDateT))
            Case 6
                s1 = getDateFormatItem(lBase, lAttr, 0, lType2, lType3, lYYType, lMMType, lDateF, lDateT)
                s2 = getDateFormatItem(lBase, lAttr, 2, lType2, lType3, lYYType, lMMType, lDateF, lDateT)
                ' When gMaxYM is at least 10000, a short first part gets one space for alignment.
                ' If s1 contains "民國" and its trimmed length is at most 5, the space goes before
                ' s2. Otherwise it goes before s1 when the trimmed length is at most 3.
                If gMaxYM >= 10000 Then
                    If InStr(s1, "民國") > 0 Then
                        If Len(Trim(s1)) <= 5 Then
                            s2 = " " & s2
                        End If
                    Else
                        If Len(Trim(s1)) <= 3 Then
                            s1 = " " & s1
                        End If
                    End If
                End If
                getDateFormatPlus = s1 & s2
            Case 7
                ' Dates are split arithmetically. For lDateF = 1030715, YYF = Int(103.0715) = 103
                ' and MMF = Int(10307.15) Mod 100 = 7.
                YYF = Int(lDateF / 10000)
                YYT = Int(lDateT / 10000)
                MMF = Int(lDateF / 100) Mod 100
                MMT = Int(lDateT / 100) Mod 100
                s2 = ""
                Select Case lType2
                    Case 8
                        ' Below year 89, a month from 7 to 12 rolls the label into the next year.
                        ' For example, YYT = 85 with MMT = 9 yields 86, while month 0–6 keeps 85.
                        ' From 89 on, YYT is always used unchanged.
                        If YYT < 89 Then
                            Select Case MMT
                                Case 0 To 6
                                    s2 = Format(YYT, "")
                                Case Else
                                    s2 = Format(YYT + 1, "")
                            End Select
                        Else
                            s2 = Format(YYT, "")
                        End If
                    Case 9
                        If YYT < 89 Then
                            Select Case MMT
                                Case 0 To 6
                                    ' Same year selection as type 8, but offset by 1911, or 1912
                                    ' when rolled forward. For example, YYT = 85 with MMT = 9
                                    ' gives 1997.
                                    s2 = Format(YYT + 1911, "")
                                Case Else
                                    s2 = Format(YYT + 1912, "")
                            End Select
                        Else
                            s2 = Format(YYT + 1911, "")
                        End If
                    Case Else
                        ' A non-positive start year produces a month-only label. It shows one
                        ' month when MMF equals MMT, otherwise a "from ～ to" month range, each
                        ' part led by two spaces.
                        If YYF <= 0 Then
                            If MMF >= 0 Then
                                Select Case MMF
                                    Case MMT
                                        s2 = "  " & Format(MMF, "")
                                    Case Else
                                        s2 = "  " & Format(MMF, "") & " ～ " & Format(MMT, "") & " "
                                End Select
                            End If
                        Else
                            ' End month 0 means a whole-year period. Up to 88 it spans YYT-1 month
                            ' 7 to YYT month 6. At 89 it spans 88.7 to 89.12. From 90 on it covers
                            ' months 1 to 12 of YYT alone.
                            If MMT = 0 Then
                                Select Case YYT
                                    Case Is <= 88
                                        s2 = Format(YYT - 1, "") & ".7 ～ " & Format(YYT, "") & ".6 "
                                    Case 89
                                        s2 = Format(YYT - 1, "") & ".7 ～ " & Format(YYT, "") & ".12 "
                                    Case Else
                                        s2 = Format(YYT, "") & ".1 ～ " & Format(YYT, "") & ".12 "
                                End Select
                            Else
                                ' Only the months are compared here. For example, start 102/7 and
                                ' end 103/7 print just the start year and month, without a range.
                                ' Mid(…& " ", 1, 2) pads a one-character month to two characters
                                ' and cuts a two-digit one to exactly two.
                                Select Case MMF
                                    Case MMT
                                        s2 = Format(YYF, "") & "." & Mid(Format(MMF, "") & " ", 1, 2)
                                    Case Else
                                        s2 = Format(YYF, "") & "." & Mid(Format(MMF, "") & " ", 1, 2) & "～ " & Format(YYT, "") & "." & Mid(Format(MMT, "") & " ", 1, 2)
                                End Select
                            End If
                        End If
                End Select
                ' A positive gPreMarkMk wraps the period label in "( " and " )".
                If gPreMarkMk > 0 Then
                    getDateFormatPlus = "( " & s2 & " )"
                Else
                    getDateFormatPlus = s2
                End If
        End Select
        Exit Function
EEE:
        Resume Next
    End Function


End Class
