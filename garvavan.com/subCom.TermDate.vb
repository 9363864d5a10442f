' Rewrites date windows held as integers packed year*10000 + month*100 + day, with year values
' compared against small thresholds such as 88, 89 and 128. getTermDate takes a mode and a packed
' term code and replaces the from/to dates in place; each mode reads the term's digits its own
' way. getYMRange turns a day count into the min and max year-month found in a table for that
' span, and puts a matching yy/mm filter into a SQL string where a %transdate…% marker stood.
' changeContentSet fills the shared gCstSou/gCstRepl/gCstSouLen tables from HF/HT command items,
' and changeContentStart loads slot 1 of them. State passes through globals such as gBaseYY,
' gTermBeginYY and gDDMark, not through parameters.
Option Compare Text
Imports System.DirectoryServices.AccountManagement
Imports garvavan.kit

Partial Public Class subCom

    ''' <summary>
    ''' lDateF and lDateT are both input and output: the mode-specific branch overwrites them, and
    ''' any result below zero is clamped to 0 before returning. lTerm2 itself is never changed
    ''' because the work is done on the copy lTerm.
    ''' </summary>
    Public Shared Sub getTermDate(ByRef lMode As Integer, ByRef lTerm2 As Integer, ByRef lDateF As Integer, ByRef lDateT As Integer)
        ' With Resume Next at L1, a runtime error skips only the failing statement and carries on,
        ' so a failing step can leave partial values.
        On Error GoTo L1
        Dim lYY As Integer, lMM As Integer
        Dim lItemYM As Integer
        Dim lYF As Integer, lMF As Integer, lDF As Integer
        Dim lYT As Integer, lMT As Integer, lDT As Integer
        Dim lYMF As Integer, lYMT As Integer
        Dim lYF2 As Integer, lMF2 As Integer
        Dim lYT2 As Integer, lMT2 As Integer
        Dim lHalf As Integer, lSign As Integer, lDiffMM As Integer
        Dim lTerm As Integer

        lTerm = lTerm2
        ' Example: 300415 gives year 30, month 4, day 15; a year-only date such as 300000 gives
        ' month 0, which many branches treat as "no month".
        lYF = Int(lDateF / 10000)
        lMF = Int((lDateF / 100)) - lYF * 100
        lDF = lDateF Mod 100
        lYT = Int(lDateT / 10000)
        lMT = Int((lDateT / 100)) - lYT * 100
        lDT = lDateT Mod 100
        Select Case lMode
            Case 2, 6 '-- 3个次期
                ' For modes 2 and 6, a term of 1000 or more in size first resets the window: the
                ' thousands digit is dropped, the start moves to January of the end year, and any
                ' hundreds part shifts both years. Example: 1203 with end 300600 gives start
                ' 320100, end year 32 and term 3.
                If Math.Abs(lTerm) >= 1000 Then
                    lTerm = lTerm Mod 1000
                    If lMF = 0 And lMT = 0 Then
                        lYF = 0 : lMF = 0 : lMT = 0
                    Else
                        lYF = lYT : lMF = 1
                        If Math.Abs(lTerm) >= 100 Then
                            lYF = lYF + lTerm \ 100 : lYT = lYT + lTerm \ 100
                            lTerm = lTerm Mod 100
                        End If
                    End If
                End If
            Case Else
        End Select

        Select Case lMode
            Case 1
                ' Shifts the end month by lTerm months and returns that single month for both
                ' dates; a computed month 0 becomes December of the previous year. Example: 300500
                ' with -5 gives 291200.
                If Math.Abs(lTerm) < 100 Then '-- n期
                    If lMT = 0 Then lMT = 12
                    lYMT = lYT * 12 + lMT + lTerm
                    lYT2 = Int(lYMT / 12) : lMT2 = lYMT Mod 12
                    If lMT2 = 0 Then lYT2 = lYT2 - 1 : lMT2 = 12
                    lDateF = lYT2 * 10000 + lMT2 * 100
                    lDateT = lDateF
                Else '-- n日
                    ' A term of 100 or more gives a year-only date: 103 with end year 30 gives
                    ' 320000.
                    lDateF = (lYT + (lTerm Mod 100) - 1) * 10000
                    lDateT = lDateF
                End If

            Case 2 '-- n月
                ' Plus or minus 6 picks a fixed half year from the end month: January–February
                ' gives prior Jan–Jun, March–August gives prior Jul–Dec, September–December gives
                ' same-year Jan–Jun.
                If (lTerm = -6) Or (lTerm = 6) Then
                    Select Case lMT
                        Case 1 To 2 : lDateF = (lYT - 1) * 10000 + 100 : lDateT = (lYT - 1) * 10000 + 600
                        Case 3 To 8 : lDateF = (lYT - 1) * 10000 + 700 : lDateT = (lYT - 1) * 10000 + 1200
                        Case 9 To 12 : lDateF = lYT * 10000 + 100 : lDateT = lYT * 10000 + 600
                        Case 0 : lDateF = lYT * 10000 : lDateT = lDateF
                    End Select
                Else
                    ' From 100 upward the units digit is a raw month shift; below 100 the units
                    ' digit is a multiplier of the window length.
                    If Math.Abs(lTerm) >= 100 Then
                        lHalf = 1 : lTerm = lTerm Mod 100
                    Else
                        lHalf = 0
                    End If

                    ' The tens digit becomes a year offset added at the end, and the units digit
                    ' stays as the month shift.
                    lItemYM = lTerm : lTerm = lTerm Mod 10
                    lItemYM = (lItemYM - lTerm) / 10
                    lYMF = lYF * 12 + lMF : lYMT = lYT * 12 + lMT

                    ' Example: 300400–300600 with -1 gives a 3-month window, shift -3, result
                    ' 300100–300300, the preceding window of the same length.
                    If lHalf = 0 Then
                        lDiffMM = (lYMT - lYMF + 1) * lTerm
                    Else
                        lDiffMM = lTerm
                    End If
                    ' Year-only inputs shift by whole years instead.
                    If (lMF = 0) And (lMT = 0) Then
                        lDiffMM = 12 * lTerm
                    End If
                    lYMF = lYMF + lDiffMM : lYF2 = Int(lYMF / 12) : lMF2 = lYMF Mod 12
                    ' The December wrap is applied only when the input had a month, so year-only
                    ' dates keep month 0.
                    If lMF <> 0 Then
                        If lMF2 = 0 Then lYF2 = lYF2 - 1 : lMF2 = 12
                    End If
                    lDateF = (lYF2 + lItemYM) * 10000 + lMF2 * 100

                    lYMT = lYMT + lDiffMM : lYT2 = Int(lYMT / 12) : lMT2 = lYMT Mod 12
                    If lMT <> 0 Then
                        If lMT2 = 0 Then lYT2 = lYT2 - 1 : lMT2 = 12
                    End If
                    lDateT = (lYT2 + lItemYM) * 10000 + lMT2 * 100
                End If

            '-- n半期
            Case 3
                ' Below 100 the term is a plain year offset; otherwise the sign is kept, 100 is
                ' removed from the size, and a start month of 7–12 adds one more year. Example:
                ' 101 with start 300800 gives 320000.
                If Math.Abs(lTerm) < 100 Then
                    lDiffMM = lTerm
                Else
                    '-- xxx&&
                    lSign = CInt(lTerm / Math.Abs(lTerm))
                    lDiffMM = lSign * (Math.Abs(lTerm) - 100)

                    Select Case lMF
                        Case 0, 1 To 6
                        Case Else
                            lDiffMM = lDiffMM + 1
                    End Select
                End If
                ' A year that would be 0 or less is moved one further down; the final clamp then
                ' turns the negative date into 0.
                If lYF + lDiffMM <= 0 Then lDiffMM = lDiffMM - 1
                lDateF = (lYF + lDiffMM) * 10000

                If Math.Abs(lTerm) < 100 Then
                    lDiffMM = lTerm
                Else
                    lSign = CInt(lTerm / Math.Abs(lTerm))
                    lDiffMM = lSign * (Math.Abs(lTerm) - 100)
                    ' The end gets the extra year only for years up to 88 and end months after
                    ' June, so start and end can move by different amounts.
                    If (lYT + lDiffMM <= 88) And (lMT > 6) Then
                        lDiffMM = lDiffMM + 1
                    End If
                End If
                If lYT + lDiffMM <= 0 Then lDiffMM = lDiffMM - 1
                lDateT = (lYT + lDiffMM) * 10000

            Case 13

                ' The term carries a fixed 100 offset; the one-year step for non-positive start
                ' years also moves the end.
                If lYF + lTerm - 100 <= 0 Then lTerm = lTerm - 1
                lDateF = (lYF + lTerm - 100) * 10000
                lDateT = (lYT + lTerm - 100) * 10000

            '-- n番目
            Case 4
                lSign = 0
                lSign = CInt(Int(lTerm / 100))
                lTerm = lTerm Mod 100
                ' Both dates become the year gBaseYY plus the last two digits of the term.
                lDateF = (gBaseYY + lTerm) * 10000
                lDateT = (gBaseYY + lTerm) * 10000

            '-- n*4期
            Case 5

                ' Term 91 snaps to the quarter start of the end month (March, June or September);
                ' January–February gives the previous year with month 0. End month 0 leaves lDateF
                ' as passed in.
                If lTerm = 91 Then '-- 9月１ｑ1 202109 修改1 improveQuarter()
                    Select Case lMT
                        Case 0
                        Case 1 To 2 : lDateF = (lYT - 1) * 10000
                        Case 3 To 5 : lDateF = lYT * 10000 + 300
                        Case 6 To 8 : lDateF = lYT * 10000 + 600
                        Case 9 To 11 : lDateF = lYT * 10000 + 900
                        Case 12 : lDateF = lYT * 10000
                    End Select
                    lDateT = lDateF
                Else
                    ' Uses the end date's year and month but the start date's day.
                    If lMT = 0 Then lMT = 12
                    lDateF = (lYT + lTerm) * 10000 + lMT * 100 + lDF

                    lDateT = lDateF
                End If

            '-- n年
            Case 6
                ' Shifts only the years, keeping month and day, after any reset done in the first
                ' Select.
                lDateF = (lYF + lTerm) * 10000 + lMF * 100 + lDF
                lDateT = (lYT + lTerm) * 10000 + lMT * 100 + lDT

            '-- 九期１
            Case 9
                ' 0–128 is read as a bare year, anything larger as a packed year-month: 3006 gives
                ' 300600.
                Select Case lTerm
                    Case 0 To 128
                        lDateF = lTerm * 10000
                        lDateT = lTerm * 10000
                    Case Else : lDateF = lTerm * 100 : lDateT = lTerm * 100
                End Select

            ' Modes 11 and 12 only set the gDDMark flag; the dates pass through apart from the
            ' negative clamp.
            Case 11 : gDDMark = 0
            Case 12 : gDDMark = 1

            '-- nーnヶ月
            Case 20

                ' Example: 5103 gives month shift 3, year offset 51 Mod 50 = 1, and lHalf 1
                ' because the size is at least 5000; lHalf matters only for year-only inputs.
                lYY = CInt(((lTerm - (lTerm Mod 100)) / 100) Mod 50)
                lHalf = CInt(Int(Math.Abs(lTerm) / 5000))
                lTerm = lTerm Mod 100

                If lMF = 0 And lMT = 0 Then

                    lDateF = 1 * 10000
                    lDateT = (lYT + lTerm) * 10000
                    If lHalf > 0 Then
                        lDateF = (lYT + lYY) * 10000
                        lDateT = (lYT + lYY) * 10000
                    End If
                Else
                    lDateF = (lYT + lYY) * 10000 + 1 * 100
                    ' A shifted end month of 0 or less becomes 99, and one past December wraps
                    ' into the next year only once.
                    Select Case lMT + lTerm
                        Case Is <= 0 : lDateT = (lYT + lYY) * 10000 + 99 * 100
                        Case 1 To 12 : lDateT = (lYT + lYY) * 10000 + (lMT + lTerm) * 100
                        Case Else : lDateT = (lYT + lYY + 1) * 10000 + (lMT + lTerm - 12) * 100
                    End Select
                End If

            '-- nーn年
            Case 21
                Select Case lTerm
                    Case 0
                        lDateF = lYT * 10000 : lDateT = lYT * 10000
                    ' 1000–1012 caps the end month at the last two digits and returns that month
                    ' for both dates.
                    Case 1000 To 1012
                        lMM = lTerm Mod 100
                        If lMT > lMM Then lMT = lMM
                        lDateF = lYT * 10000 + lMT * 100 + 0
                        lDateT = lDateF

                    ' Other terms count months from 1: 14 gives next year's February, -3 gives the
                    ' previous year's March.
                    Case Else
                        '-- 2006.1.2
                        lYY = CInt(Int((Math.Abs(lTerm) - 1) / 12))
                        lMM = (Math.Abs(lTerm) - 1) Mod 12 + 1
                        If lTerm < 0 Then lYY = (lYY * -1) - 1
                        lDateF = (lYT + lYY) * 10000 + lMM * 100 + 0
                        lDateT = lDateF
                    End Select


            '-- nーn半期
            Case 22

                ' CInt rounds rather than truncates: 3105 gives year 31 and month shift 5. A year
                ' part of 0 or less starts at gTermBeginYY and shifts the end year instead.
                lYY = CInt(lTerm / 100) : lTerm = lTerm Mod 100
                Select Case lYY
                    Case Is <= 0 : lDateF = 10000 * gTermBeginYY : lYT = lYT + lYY
                    Case Else : lDateF = lYY * 10000
                End Select
                If lTerm = 0 Then '--- 23.08.28
                    lDateT = lYT * 10000 + lMT * 100
                Else
                    lMT = lMT + lTerm
                    ' The loop repeats the wrap so shifts of more than 12 months normalise into
                    ' 1–12.
                    Do While True '-- 2014.11.7 add
                        Select Case lMT
                            Case Is > 12 : lYT = lYT + 1 : lMT = lMT - 12 '-- 2014.6.27
                            Case Is <= 0 : lYT = lYT - 1 : lMT = lMT + 12 '-- 2014.6.27
                            Case Else : Exit Do
                        End Select
                    Loop
                    lDateT = lYT * 10000 + lMT * 100
                End If

            '-- nーn半年
            Case 23

                ' The hundreds part is an end-year offset and the last two digits are a month
                ' shift, with only a single wrap.
                lYY = CInt((lTerm - (lTerm Mod 100)) / 100) : lTerm = lTerm Mod 100
                lYT = lYT + lYY

                ' Through year 88 the start is the latest July before the end month; year 89
                ' starts at July of year 88; later years start in January.
                Select Case lYT

                    '-- 2014.9.15
                    Case Is <= 88
                        ' A year-only end counts as June through 88 and as December afterwards.
                        If lMT = 0 Then lMT = 6
                        lMT = lMT + lTerm
                        If lMT <= 0 Then lYT = lYT - 1 : lMT = lMT + 12
                        If lMT > 12 Then lYT = lYT + 1 : lMT = lMT - 12

                        Select Case lMT
                            Case 0 To 6 : lDateF = (lYT - 1) * 10000 + 700
                            Case Else : lDateF = lYT * 10000 + 700
                        End Select

                        lDateT = lYT * 10000 + lMT * 100

                    Case 89
                        If lMT = 0 Then lMT = 12
                        lMT = lMT + lTerm
                        If lMT <= 0 Then lYT = lYT - 1 : lMT = lMT + 12
                        If lMT > 12 Then lYT = lYT + 1 : lMT = lMT - 12

                        lDateF = (lYT - 1) * 10000 + 700
                        lDateT = lYT * 10000 + lMT * 100

                    Case Else
                        If lMT = 0 Then lMT = 12
                        lMT = lMT + lTerm
                        If lMT <= 0 Then lYT = lYT - 1 : lMT = lMT + 12
                        If lMT > 12 Then lYT = lYT + 1 : lMT = lMT - 12

                        lDateF = lYT * 10000 + 100
                        lDateT = lYT * 10000 + lMT * 100
                End Select
            Case 91
                ' Year-only result: through year 88, start months July–December roll into the next
                ' year; from 89 on the year is kept.
                If lMF = 0 Then
                    lDateF = lYF * 10000
                ElseIf (lYF <= 87) Or (lYF = 88 And lMF <= 6) Then
                    If lMF <= 6 Then
                        lDateF = lYF * 10000
                    Else
                        lDateF = (lYF + 1) * 10000
                    End If
                ElseIf (lYF = 88 And lMF > 6) Then
                    lDateF = (lYF + 1) * 10000
                Else
                    lDateF = lYF * 10000
                End If
                lDateT = lDateF
            Case Else
        End Select
        If lDateF < 0 Then lDateF = 0
        If lDateT < 0 Then lDateT = 0
        Exit Sub
L1:
        Resume Next
    End Sub

    ''' <summary>
    ''' lYMF and lYMT are both a year-month filter going in and, on return, the min/max year-month
    ''' found. The filter text replaces the matched %transdate…% marker in lOrgSql.
    ''' </summary>
    Public Shared Function getYMRange(ByVal lOrgSql As String, ByVal lWhere As String, ByVal lDay As Integer, ByRef lYMF As Integer, ByRef lYMT As Integer) As String
        Dim lStr As String
        Dim lDateF As Integer, lDateT As Integer
        Dim lYF As Integer, lMF As Integer
        Dim lYT As Integer, lMT As Integer
        Dim lYY As Integer, lMM As Integer, lDD As Integer
        Dim lStrWhere As String, lstrFound As String
        Dim lpdb As Integer
        '-- 2023.06.06 YMF>beginday 无效
        If lYMF > 12801 Then
            ' Values above 12801 are treated as year-month-day and rounded down to year-month.
            lYMF = CInt(lYMF / 100)

        End If

        If lYMT > 12801 Then
            lYMT = CInt(lYMT / 100)
        End If
        ' Example: "%transdate30%" gives lDay 30, and lstrFound holds the whole marker. The search
        ' for the closing % starts inside the marker word.
        lpdb = InStr(1, lOrgSql, "%transdate", vbTextCompare) '  name="transdate"

        ' A day count of zero or less falls back to the AUTOYM setting.
        If lDay <= 0 Then lDay = common.getCmdAssignInt("AUTOYM")
        If lpdb > 0 Then
            Dim lStartPos As Integer
            lDateT = Val(Mid$(lOrgSql, lpdb + 10))

            lStartPos = InStr(lpdb + 8, lOrgSql, "%")
            lstrFound = Mid$(lOrgSql, lpdb, lStartPos - lpdb + 1)
            If lDateT > 0 Then lDay = lDateT
        End If

        ' With no marker and no day count the SQL is returned unchanged.
        If lpdb = 0 And lDay = 0 Then
            getYMRange = lOrgSql
        Else
            Dim lSqlTable As String

            lSqlTable = common.getCmdAssign("M02")
            If Len(lSqlTable) = 0 Then lSqlTable = "stm02"

            '-- 2022.02.01
            lDateF = comDate.getDateAdd(common.sDate, lDay * -1)
            ' CInt rounds, but the month and day fractions stay below .5, so the splits land on
            ' the right parts.
            lYY = CInt((lDateF / 10000))
            lMM = CInt(lDateF / 100 Mod 100)
            lDD = lDateF Mod 100
            lYF = CInt((lYY Mod dateCompMk) * 10000.0 + lMM * 100 + lDD)
            lYT = CInt((common.sDateYY Mod dateCompMk) * 10000.0 + common.sDateMM * 100 + common.sDateDD)
            ' Rows match if transdate falls in the window or in the same bounds raised by 1200 and
            ' 1260.
            lStr = "select min(yy*100+mm),max(yy*100+mm) from " & lSqlTable & " where yy>0 and (transdate between " & Format(lYF, "0") & " and " & Format(lYT, "0")
            lStr = lStr & " or  transdate between " & Format(lYF + 1200, "0") & " and " & Format(lYT + 1260, "0") & ") " & lWhere
            lstrWhere = ""
            lYF = lYMF / 100 : lMF = lYMF Mod 100
            lYT = lYMT / 100 : lMT = lYMT Mod 100
            ' A start with no end leaves the top open up to 127-12.
            If lYF > 0 And lYT = 0 Then lYT = 127 : lMT = 12
            If lYF > 0 Then
                If lYF = lYT Then
                    ' Rows with mm=0 are always kept for the boundary years.
                    lstrWhere = lstrWhere & " and yy=" & Format(lYF, "0") & " and (mm between " & Format(lMF, "0") & " and " & Format(lMT, "0") & " or mm=0 ) "
                Else
                    lstrWhere = lstrWhere & " and (( yy=" & Format(lYF, "0") & " and (mm >=" & Format(lMF, "0") & " or mm=0 )) "
                    lstrWhere = lstrWhere & " or   ( yy=" & Format(lYT, "0") & " and (mm <=" & Format(lMT, "0") & " or mm=0 )) "
                    If lYT - lYF > 1 Then
                        lstrWhere = lstrWhere & " or   ( yy between " & Format(lYF + 1, "0") & " and " & Format(lYT - 1, "0") & " ) "
                    End If
                    lstrWhere = lstrWhere & ") "
                End If
            End If
            lStr = lStr & lstrWhere
            ' If the query fails or finds nothing, this value is used: year 120, month 13.
            lYMF = 12013 : lYMT = 12013

            If comDB.tableOpen(1, 17, lStr, lSqlTable) <> 0 Then
                Dim lRow As DataRow
                lRow = comDB.tableGetSource(17).Rows(0)
                If Not IsDBNull(lRow(0)) Then
                    lYMF = Format(lRow(0), "")

                    lYMT = Format(lRow(1), "")
                End If
            End If
            ' The found range is turned into the same kind of yy/mm filter and put into the
            ' original SQL.
            lYF = lYMF / 100 : lMF = lYMF Mod 100
            lYT = lYMT / 100 : lMT = lYMT Mod 100
            lstrWhere = ""
            If lYF > 0 Then
                If lYF = lYT Then
                    lstrWhere = " and (yy=" & Format(lYF, "0") & " and (mm between " & Format(lMF, "0") & " and " & Format(lMT, "0") & " or mm=0 )) "
                Else
                    lstrWhere = " and (( yy=" & Format(lYF, "0") & " and (mm >=" & Format(lMF, "0") & " or mm=0 )) "
                    lstrWhere = lstrWhere & " or  ( yy=" & Format(lYT, "0") & " and (mm <=" & Format(lMT, "0") & " or mm=0)) "
                    If lYT - lYF > 1 Then
                        lstrWhere = lstrWhere & " or  ( yy between " & Format(lYF + 1, "0") & " and " & Format(lYT - 1, "0") & ")"
                    End If
                    lstrWhere = lstrWhere & ") "
                End If

            End If
            getYMRange = common.getReplace(lOrgSql, lstrFound, lstrWhere)

        End If

    End Function

    ''' <summary>
    ''' If no HF item is set, the count is still forced to 1 so slot 1 is always treated as having
    ''' one entry.
    ''' </summary>
    Public Shared Sub changeContentStart()
        changeContentSet(1, common.sCommand)
        If gCstSouCnt(1) = 0 Then
            gCstSouCnt(1) = 1
        End If
    End Sub
    ''' <summary>
    ''' Reads up to 10 HF&lt;n&gt;/HT&lt;n&gt; pairs from lCmd into column lIdx. The count becomes
    ''' the highest index with a non-empty source, so HF1 and HF3 give 3 even with HF2 empty.
    ''' </summary>
    Public Shared Sub changeContentSet(ByVal lIdx As Integer, ByVal lCmd As String)
        Dim lp As Integer
        gCstSouCnt(lIdx) = 0
        For lp = 1 To 10
            gCstSou(lp, lIdx) = common.getCmdItem("HF" & Format$(lp, ""), lCmd)
            gCstRepl(lp, lIdx) = common.getCmdItem("HT" & Format$(lp, ""), lCmd)
            gCstSouLen(lp, lIdx) = Len(gCstSou(lp, lIdx))
            If gCstSouLen(lp, lIdx) > 0 Then gCstSouCnt(lIdx) = lp
        Next lp
    End Sub

End Class
