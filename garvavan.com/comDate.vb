' A date picker form plus shared helpers for integer dates written yyymmdd, where getDate and
' dateCheck add 1911 to years below 200 to get the calendar year. getDayMark loads one year of day
' marks (0 full working day, 1 half day counted as 0.5, 2 non-working, 3 not a real date) from
' table std15, or builds them from weekends. It caches each year in gYYMark and copies the year
' into gDayMark, which the workday counting and date stepping functions walk month by month, with
' month 13 standing for January of the next year. getDateForm shows the shared form modally after
' setDateList fills the week grid and gDateAry. Clicks in the form leave the chosen date in
' gRtnDate, which getDateForm then writes back to the calling field. gDayMark holds one year at a
' time, so each reader first calls getDayMark, directly or through getDistDate type 9, for the
' year it needs.
Option Compare Text

Public Class comDate
    ''' <summary>
    ''' Date picked in the form. getDateForm seeds it from the field, the form's buttons and cells
    ''' overwrite it, and getDateForm writes it back after the dialog closes. A value of 0 means
    ''' cleared.
    ''' </summary>
    Public Shared gRtnDate As Int32
    ''' <summary>
    ''' Maps a grid row and weekday column (1 to 7) to the full date shown in that cell. Empty cells
    ''' keep 0, which the click handlers use to ignore them.
    ''' </summary>
    Public Shared gDateAry(,) As Int32
    Public Shared gDayCnt As Int32
    Public Shared gPrvDate As Int32 = 0
    Public Shared gCurYY As Int32 = 0
    Public Shared gDayDate As Int32
    Public Shared gDayTime As Int32
    Public Shared gDayYY As Int32
    ''' <summary>
    ''' Marks for the year in gDayYY, indexed [month 1..13, day 1..31], where month 13 is January of
    ''' the following year.
    ''' </summary>
    Public Shared gDayMark(20, 32) As Byte
    ''' <summary>
    ''' Per-year cache of gDayMark indexed by year minus 80. getDayMark treats a year as cached when
    ''' its January 1 mark is nonzero.
    ''' </summary>
    Public Shared gYYMark(50, 20, 32) As Byte
    ''' <summary>
    ''' Parallel tables read by getDistDate through gDaySrlIdx. getDayMark re-dimensions all three
    ''' to 11 zeroed entries before loading a year from the table.
    ''' </summary>
    Public Shared gDaySrl() As Int32
    Public Shared gDayDist1() As Byte
    Public Shared gDayDist2() As Byte
    Public Shared gDayDistCnt As Int32
    ''' <summary>
    ''' Index into gDaySrl found for gDayPrvSrl, reused while getDistDate keeps receiving the same
    ''' serial.
    ''' </summary>
    Public Shared gDaySrlIdx As Byte
    Public Shared gDayPrvSrl As Int32
    ''' <summary>
    ''' Outermost container found while walking up from the field. It is shown again when the dialog
    ''' is ended.
    ''' </summary>
    Public Shared gParent
    Public Shared comDateObj As comDate                 '日期選單視窗
    Public Shared gHolidayChk As Integer                '工作日計算 (1 日曆天, 2 以上工作日)
    ''' <summary>
    ''' Opens the picker for a text-like control: it seeds gRtnDate from the control's text, fills
    ''' the grid, and places the form beside the control in outer coordinates. After ShowDialog
    ''' returns, it writes setDateFormat(gRtnDate) back into the control's text. When sshowMsg is
    ''' positive, it opens nothing.
    ''' </summary>
    Public Shared Sub getDateForm(ByRef lSouDate As Object)
        Dim lrow, lcol As Int32
        lrow = InStr(1, lSouDate.ToString(), "DataGridView")
        ' From here on, any failing late-bound call, for example on a control without Top or Left,
        ' is skipped and execution continues.
        On Error Resume Next
        If sshowMsg > 0 Then Exit Sub
        If comDateObj Is Nothing Then comDateObj = New comDate()
        ' Keeps at most seven digits. For example, a text giving 1130305 stays 1130305.
        gRtnDate = getInt(lSouDate.text) Mod 10000000
        lcol = gRtnDate
        If sDate = 0 Then
            sDate = getNowDate()
            sDateYY = Int(sDate / 10000)
        End If
        ' An empty or zero field opens the grid on sDate.
        If lcol = 0 Then lcol = sDate
        Call comDateObj.setDateList(lcol)
        lrow = lSouDate.Top
        lcol = lSouDate.Left
        Dim lParent = lSouDate
        ' Adds each ancestor's Top and Left so lrow and lcol end up relative to the outermost
        ' container. gParent is left holding that last non-null ancestor.
        Do
            lParent = lParent.parent
            If lParent Is Nothing Then
                Exit Do
            Else
                lrow = lrow + lParent.Top
                lcol = lcol + lParent.Left
                gParent = lParent
            End If
        Loop
        ' Opens below the control when it sits within 1.5 form heights of the top, otherwise above
        ' it. Horizontally, it opens to the right when the control is closer to the left edge than
        ' one form width, otherwise to the left.
        If lrow < comDateObj.Height * 1.5 Then
            comDateObj.Top = lrow + lSouDate.Height + 5
        Else
            comDateObj.Top = lrow - comDateObj.Height - 5
        End If
        If lcol < comDateObj.Width Then
            comDateObj.Left = lcol + lSouDate.width + 5
        Else
            comDateObj.Left = lcol - comDateObj.Width - 5
        End If
        ' Not shown before ShowDialog: a form shown once stays among the open forms, and Mono's
        ' ShowDialog then disables it with them (the calendar ignored every click).
        comDateObj.TopMost = True
        comDateObj.TopMost = False
        If sshowMsg = 0 Then comDateObj.ShowDialog()
        ' Cancel and Escape leave gRtnDate at the value read from the field, so the field is
        ' rewritten with its own date. The clear button writes the format of 0.
        lSouDate.text = setDateFormat(gRtnDate)
        lParent.show()
        lSouDate.focus()
    End Sub
    ''' <summary>
    ''' Grid overload: same seeding and grid filling, but the value is read from and written to one
    ''' cell. EndEdit commits the new value.
    ''' </summary>
    Public Shared Sub getDateForm(ByRef lGrid As DataGridView, ByVal lRow As Int32, ByVal lCol As Int32)
        Dim mRow, mCol As Int32
        If comDateObj Is Nothing Then comDateObj = New comDate()
        gRtnDate = getInt(lGrid.Rows(lRow).Cells(lCol).Value) Mod 10000000
        mCol = gRtnDate
        If sDate = 0 Then
            sDate = getNowDate()
            sDateYY = Int(sDate / 10000)
        End If
        If mCol = 0 Then mCol = sDate
        Call comDateObj.setDateList(mCol)
        mRow = lGrid.Top + lGrid.getRowPos(1, lRow)
        ' Uses the position of column lCol + 1, so the form opens at the right-hand edge of the
        ' edited cell.
        mCol = lGrid.Left + lGrid.getColPos(1, lCol + 1)
        Dim lParent As Object = lGrid

        Do While lParent.parent IsNot Nothing
            lParent = lParent.parent
            mRow += lParent.Top
            mCol += lParent.Left
        Loop
        ' Only the first opening sets the position. Later openings reuse wherever the shared form
        ' was last placed.
        If comDateObj.Top = 0 Then
            comDateObj.Top = mRow
            comDateObj.Left = mCol
        End If
        comDateObj.ShowDialog()
        lGrid.Rows(lRow).Cells(lCol).Value = setDateFormat(gRtnDate)
        lGrid.EndEdit()
    End Sub
    ''' <summary>
    ''' Fills dateGrid1 with the weeks of lDate's year, plus the January of the next year, then
    ''' selects lDate's cell and shows its caption. Each row is one Sunday-to-Saturday week, column
    ''' 0 holds the month label, and gDateAry records the date of every filled cell.
    ''' </summary>
    Public Sub setDateList(ByVal lDate As Int32)
        Dim lY, lm, ld, i, j, yymm, w, mw, idxYY As Int32
        lY = Int(lDate / 10000)
        lm = Int(lDate / 100) Mod 100
        ld = lDate Mod 100
        ' A year below 20 is replaced by sDateYY. For example, 305 becomes sDateYY0305.
        If lY < 20 Then lY = sDateYY : lDate = lY * 10000 + (lDate Mod 10000)
        If lm <= 0 Then lm = 1
        If lm > 12 Then lm = 12
        If ld <= 0 Then ld = 1
        If ld > 31 Then ld = 31

        ' The grid is rebuilt only when the year differs from gCurYY. Otherwise, only the
        ' selection and caption change.
        If lY = gCurYY Then
        Else
            prvYear.Text = Format(lY - 1, "") & "年"
            curYear.Text = Format(lY, "") & "年"
            nextYear.Text = Format(lY + 1, "") & "年"
            ' Re-dimensioning zeroes every entry, so cells not filled below read as empty.
            ReDim gDateAry(55, 7)
            dateGrid1.readBegin()
            dateGrid1.RowCount = 0 : dateGrid1.RowCount = 55
            ' Called for its side effect: getDistDate first runs getDayMark for lDate's year,
            ' loading gDayMark for the loop below.
            Call getDistDate(lY, 0, lDate)
            ' The weekday of January 1 (Sunday = 1) is its column. For example, a Wednesday start
            ' puts day 1 in column 4 and leaves columns 1 to 3 of row 0 empty.
            i = 0 : idxYY = Weekday(getDate(lY * 10000 + 101))
            dateGrid1.Rows(i).Cells(0).Value = "1月"
            dateGrid1.Rows(i).DefaultCellStyle.BackColor = Color.PeachPuff
            dateGrid1.Rows(i).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            For yymm = 1 To 13
                w = 1
                If j > 54 Then Exit For
                For i = 1 To 31
                    ' Mark 3 (no such date, such as February 30) is skipped, so the column only
                    ' advances on real days.
                    If gDayMark(yymm, i) < 3 Then
                        ' Once a month reaches a Sunday, its later days take the row colour. Only
                        ' the days before its first Sunday get their own cell colour, because that
                        ' row's colour belongs to the previous month.
                        If idxYY <= 1 Then w = 0
                        dateGrid1.Rows(j).Cells(idxYY).Value = Format(i, "")
                        If yymm <= 12 Then
                            gDateAry(j, idxYY) = lY * 10000 + yymm * 100 + i
                        Else
                            gDateAry(j, idxYY) = (lY + 1) * 10000 + (yymm - 12) * 100 + i
                        End If
                        ' Half days (1) and non-working days (2) are drawn in OrangeRed.
                        If gDayMark(yymm, i) >= 1 Then dateGrid1.Rows(j).Cells(idxYY).Style.ForeColor = Color.OrangeRed
                        If w = 1 Then
                            If yymm Mod 2 = 1 Then
                                dateGrid1.Rows(j).Cells(idxYY).Style.BackColor = Color.PeachPuff
                            Else
                                dateGrid1.Rows(j).Cells(idxYY).Style.BackColor = Color.Linen
                            End If
                        End If
                        idxYY = idxYY + 1
                        ' After Saturday, a new row starts. Rows stop at index 54, which stays
                        ' inside the 55 rows allocated.
                        If idxYY > 7 Then
                            idxYY = 1
                            j = j + 1
                            If j > 54 Then Exit For
                            mw = yymm
                            ' The new row is labelled with the month of the next day. So when day
                            ' i ends its month (day 31, or the next day marked 3), the label moves
                            ' to the following month.
                            If i = 31 OrElse gDayMark(yymm, i + 1) >= 3 Then mw += 1
                            If mw <= 12 Then
                                dateGrid1.Rows(j).Cells(0).Value = Format(mw, "") & "月"
                            Else
                                dateGrid1.Rows(j).Cells(0).Value = Format(mw - 12, "") & "月"
                            End If
                            dateGrid1.Rows(j).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                            If mw Mod 2 = 1 Then
                                dateGrid1.Rows(j).DefaultCellStyle.BackColor = Color.PeachPuff
                            Else
                                dateGrid1.Rows(j).DefaultCellStyle.BackColor = Color.Linen
                            End If
                        End If
                    End If
                Next
            Next
            dateGrid1.readEnd()
        End If
        ' A month cannot start before row (month - 1) * 4, because it is at least 28 days per
        ' earlier month into the year. For example, March's search starts at row 8.
        j = (lm - 1) * 4
        Do While j <= 52
            i = 1
            Do While i <= 7
                If lDate = gDateAry(j, i) Then
                    ' Exit Do leaves only the column loop, so later rows are still scanned but
                    ' cannot match again.
                    dateGrid1.CurrentCell = dateGrid1.Rows(j).Cells(i) : Exit Do
                End If
                i = i + 1
            Loop
            j = j + 1
        Loop
        setDateMsg(lDate)
    End Sub
    ''' <summary>
    ''' Days in month lmm of offset year lyy.
    ''' </summary>
    Public Shared Function getDays(ByVal lyy As Int32, ByVal lmm As Int32) As Int32
        Select Case lmm
            ' Months of 0 or less count as 31 days, and months above 12 fall to Case Else and
            ' count as 30.
            Case Is <= 0, 1, 3, 5, 7, 8, 10, 12
                getDays = 31
            Case 2
                ' Applies the Gregorian leap rule to lyy + 1911. For example, getDays(113, 2)
                ' checks 2024 and returns 29.
                If (lyy + 1911) Mod 4 = 0 AndAlso ((lyy + 1911) Mod 100 > 0 OrElse (lyy + 1911) Mod 400 = 0) Then
                    getDays = 29
                Else
                    getDays = 28
                End If
            Case Else
                getDays = 30
        End Select
    End Function
    ''' <summary>
    ''' Times are hhmmss integers. Kind 1 returns lTimeF minus lTimeT in seconds, for example 103000
    ''' and 100000 give 1800. Any other kind adds lTimeT seconds to lTimeF and returns hhmmss,
    ''' without wrapping at 24 hours.
    ''' </summary>
    Public Shared Function getTime(ByVal lKind As Int32, ByVal lTimeF As Int32, ByVal lTimeT As Int32) As Int32
        Dim tt1, tt2 As Int32
        If lKind = 1 Then
            tt1 = (Int(lTimeF / 10000) * 60 + Int(lTimeF / 100) Mod 100) * 60 + lTimeF Mod 100
            tt2 = (Int(lTimeT / 10000) * 60 + Int(lTimeT / 100) Mod 100) * 60 + lTimeT Mod 100
            getTime = tt1 - tt2
        Else
            ' For example, 083000 plus 5400 seconds is 30600 + 5400 = 36000 seconds, returned as
            ' 100000.
            tt1 = (Int(lTimeF / 10000) * 60 + Int(lTimeF / 100) Mod 100) * 60 + lTimeF Mod 100 + lTimeT
            tt2 = Int(tt1 / 3600) * 10000 + (Int(tt1 / 60) Mod 60) * 100 + (tt1 Mod 60)
            getTime = tt2
        End If
    End Function
    ''' <summary>
    ''' Turns yyymmdd into a Date, clamping out-of-range parts rather than failing.
    ''' </summary>
    Public Shared Function getDate(ByVal lyymmdd As Int32) As Date
        Dim rY, rm, rd As Int32
        rY = Int(lyymmdd / 10000) : rm = Int(lyymmdd / 100) Mod 100 : rd = lyymmdd Mod 100
        If rY < 200 Then rY += 1911
        If rm <= 0 Then rm = 1
        If rm > 12 Then rm = 12
        If rd <= 0 Then rd = 1
        ' Day 31 or more becomes the last day of the month, so 1130231 gives February 29, 2024.
        If rd >= 31 Then rd = getDays(rY - 1911, rm)
        Try
            getDate = New Date(rY, rm, rd)
        Catch ex As Exception
            ' A day that is still invalid falls back to the 1st. For example, 1130230 becomes
            ' February 1, 2024.
            getDate = New Date(rY, rm, 1)
        End Try
    End Function
    ''' <summary>
    ''' Adds days through the Date type and returns offset-year form. For example, 1130228 plus 1
    ''' gives 20240229, returned as 1130229.
    ''' </summary>
    Public Shared Function getDateAdd(ByVal lDateFrom As Int32, ByVal lAddDay As Double) As Int32
        Dim tt As Int32
        tt = Format(DateAdd(DateInterval.Day, lAddDay, getDate(lDateFrom)), "yyyyMMdd")
        If tt > 19110000 Then tt -= 19110000
        getDateAdd = tt
    End Function
    Public Shared Function getMonthDay(ByVal lYM As Int32) As Int32
        Dim rmm As Int32
        ' lYM is yyymm. Values above 25612 return 0.
        If lYM > 25612 Then getMonthDay = 0 : Exit Function
        rmm = lYM Mod 100
        ' Month 00 means the whole year. For example, 11300 counts January 1 to December 31, 2024,
        ' as 365 + 1 = 366 days.
        If rmm = 0 Then getMonthDay = getDateDif(10, lYM * 100 + 101, lYM * 100 + 1231) + 1 : Exit Function
        getMonthDay = getDays(Int(lYM / 100), rmm)
    End Function
    ''' <summary>
    ''' Type 10 gives the plain calendar day difference, with negatives turned to 0.
    ''' </summary>
    Public Shared Function getDateDifPos(lDateFrom As Int32, lDateTo As Int32) As Single
        getDateDifPos = getDateDif(10, lDateFrom, lDateTo)
    End Function
    ''' <summary>
    ''' Any type whose last digit is 0 returns calendar days. Other types count the working days
    ''' from the earlier to the later date, reading gDayMark year by year: 1 per day marked 0 and
    ''' 0.5 per day marked 1.
    ''' </summary>
    Public Shared Function getDateDif(lType As Int32, lDateFrom As Int32, lDateTo As Int32) As Single
        'lType =0: 起始與迄止. lType=1 假日以們, lType=2:假日.lType>0 不包含來源及迄止日
        Dim ddd As Single
        If lType Mod 10 = 0 Then
            getDateDif = getDateDif(lDateFrom, lDateTo)
            If Int(lType / 10) > 0 AndAlso getDateDif < 0 Then getDateDif = 0
            Exit Function
        End If
        ddd = getDateDif(lDateFrom, lDateTo)
        Dim dF As Int32 = lDateFrom
        Dim dT As Int32 = lDateTo
        Dim l, rC As Int32
        Dim yy1, mm1, dd1, yy2, mm2, dd2 As Int32
        Dim yyF, mmF, yyT, mmT, ddFS, ddTS As Int32

        ' Zero means sDate. Values from 1 to 861231 keep only their mmdd and take sDateYY as the
        ' year, so 305 becomes sDateYY0305.
        Select Case dF
            Case 0 : dF = sDate
            Case 1 To 861231 : dF = sDateYY * 10000 + (dF Mod 10000)
        End Select
        Select Case dT
            Case 0 : dT = sDate
            Case 1 To 861231 : dT = sDateYY * 10000 + (dT Mod 10000)
        End Select
        ' The count always runs forward, so the order of the two arguments does not change the
        ' result.
        If dF > dT Then l = dT : dT = dF : dF = l

        yy1 = Int(dF / 10000) Mod 127
        yyF = Int(dF Mod 10000) / 100 Mod 13
        ' The Mod 13 and Mod 32 above keep month and day inside gDayMark's bounds. A day of 00
        ' becomes 31, which runs to the end of the month.
        dd1 = dF Mod 100 Mod 32
        If dd1 = 0 Then dd1 = 31
        yy2 = Int(dT / 10000) Mod 127
        yyT = Int(dT Mod 10000) / 100 Mod 13
        dd2 = dT Mod 100 Mod 32
        If dd2 = 0 Then dd2 = 31
        getDateDif = 0
        For yy = yy1 To yy2
            ' Type 9 only loads the year's marks into gDayMark.
            rC = getDistDate(9, 0, yy * 10000)
            If yy = yy1 Then ddFS = yyF Else ddFS = 1
            If yy = yy2 Then ddTS = yyT Else ddTS = 12
            For mm = ddFS To ddTS
                If yy = yy1 AndAlso mm = ddFS Then mmF = dd1 Else mmF = 1
                If yy = yy2 AndAlso mm = ddTS Then mmT = dd2 Else mmT = 31
                For dd = mmF To mmT
                    Select Case gDayMark(mm, dd)
                        Case 0 : getDateDif += 1
                        Case 1 : getDateDif += 0.5

                    End Select
                Next
            Next
        Next
        ' Removes one endpoint. For example, five consecutive days marked 0 give 5 - 1 = 4, and
        ' the same working day at both ends gives 0.
        If getDateDif > 0 Then getDateDif = getDateDif - 1
        If getDateDif < 0 Then getDateDif = 0
    End Function
    ''' <summary>
    ''' Absolute calendar days between two yyymmdd dates. Any failure returns 0.
    ''' </summary>
    Public Shared Function getDateDif(ByVal lDateFrom As Int32, ByVal lDateTo As Int32) As Int32
        Try
            ' A day of 00 means the month's last day. For example, 1130200 becomes 1130229.
            If lDateTo Mod 100 = 0 Then lDateTo += getDays(Int(lDateTo / 10000), Int(lDateTo / 100) Mod 100)
            getDateDif = Math.Abs(DateDiff(DateInterval.Day, getDate(lDateFrom), getDate(lDateTo), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
        Catch ex As Exception
            getDateDif = 0
        End Try
    End Function
    ''' <summary>
    ''' Absolute count of month boundaries crossed, so 1130131 to 1130201 gives 1.
    ''' </summary>
    Public Shared Function getDateMMDif(ByVal lDateFrom As Int32, ByVal lDateTo As Int32) As Int32
        Try
            getDateMMDif = Math.Abs(DateDiff(DateInterval.Month, getDate(lDateFrom), getDate(lDateTo), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
        Catch ex As Exception
            getDateMMDif = 0
        End Try
    End Function
    ''' <summary>
    ''' Counts the years spanned, inclusive of a reached anniversary. For example, 1100501 to
    ''' 1130501 gives 3 + 1 = 4, while 1100601 to 1130501 gives 3.
    ''' </summary>
    Public Shared Function getDateYYDif(ByVal lDateFrom As Int32, ByVal lDateTo As Int32) As Int32
        Dim yy1, yy2, md1, md2 As Int32
        Try
            If lDateFrom = 0 Then lDateFrom = sDate
            If lDateTo = 0 Then lDateTo = sDate
            yy1 = Int(lDateFrom / 10000) : md1 = lDateFrom Mod 10000
            yy2 = Int(lDateTo / 10000) : md2 = lDateTo Mod 10000
            getDateYYDif = yy2 - yy1
            If md1 <= md2 Then getDateYYDif += 1
        Catch ex As Exception
            getDateYYDif = 0
        End Try
    End Function
    Public Shared Function dateCheck(ByVal lyymmdd As String) As Int32 'Boolan
        dateCheck = dateCheck(getInt(lyymmdd))
    End Function
    ''' <summary>
    ''' Returns -1 for a real date and 0 otherwise.
    ''' </summary>
    Public Shared Function dateCheck(ByVal lyymmdd As Int32) As Int32 'Boolan
        Dim rY, rm, rd As Int32
        rY = Int(lyymmdd / 10000) : rm = Int(lyymmdd / 100) Mod 100 : rd = lyymmdd Mod 100
        If rY < 200 Then rY += 1911
        ' Years up to 1930, that is offset years 19 and below, are rejected.
        If rY <= 1930 Then
            dateCheck = 0 : Exit Function
        End If
        Try
            Dim tt As Date = New Date(rY, rm, rd)
        Catch ex As Exception
            dateCheck = 0 : Exit Function
        End Try
        dateCheck = -1
    End Function
    ''' <summary>
    ''' Returns how far lDateFrom lies after lDateTo. On the first call, gHolidayChk is set from the
    ''' DTHC setting: 1 when the setting is not positive, otherwise the setting plus 1.
    ''' </summary>
    Public Shared Function getDateDelay(ByVal lDateFrom As Int32, ByVal lDateTo As Int32) As Int32
        If gHolidayChk = 0 Then
            gHolidayChk = 1
            If Val(getCmdAssign("DTHC")) > 0 Then gHolidayChk = Val(getCmdAssign("DTHC")) + 1
        End If
        If gHolidayChk = 1 Then
            getDateDelay = getDateDif(lDateFrom, lDateTo)
        Else
            getDateDelay = getDateDif(1, lDateFrom, lDateTo)
        End If
        ' No delay is reported when lDateFrom is on or before lDateTo.
        If lDateFrom <= lDateTo Then getDateDelay = 0
    End Function
    ''' <summary>
    ''' Moves an hhmm time forward by lDistCnt units of 8 hours, stepping 1.5 hours when it crosses
    ''' the 1230 or 1330 marks. The result is clamped to the range 0830 to 1730.
    ''' </summary>
    Public Shared Function getDistTime(ByVal lType As Int32, ByVal lTimeF As Int32, ByVal lDistCnt As Double) As Int32
        Dim tt1, tt2 As Double
        If lDistCnt = 0 Then getDistTime = lTimeF : Exit Function
        ' For example, 1000 with lDistCnt 0.5 gives 10 + 4 = 14.0, which is 1400.
        tt1 = Int(Int(lTimeF / 100)) + (lTimeF Mod 100) / 60 + lDistCnt * 8
        tt2 = Int(tt1) * 100 + Math.Round((tt1 - Int(tt1)) * 60, 0)
        ' Continuing the example, 1000 is before 1230 and 1400 is after it, so 1.5 is added,
        ' giving 15.5, returned as 1530.
        If lTimeF > tt2 Then
            If lTimeF > 1330 AndAlso tt2 < 1330 Then tt1 -= 1.5
        ElseIf lTimeF < 1230 Then
            If tt2 > 1230 Then tt1 += 1.5
        End If
        tt2 = Int(tt1) * 100 + Math.Round((tt1 - Int(tt1)) * 60, 0)
        If tt2 < 830 Then tt2 = 830
        If tt2 > 1730 Then tt2 = 1730
        getDistTime = tt2
    End Function
    ''' <summary>
    ''' Finds the date lDay working days ahead of lDate (types 0 and 1), or counts working days from
    ''' lDate to lDay as a date (type 2). Any other type returns 0.
    ''' </summary>
    Public Shared Function getDistDate(ByVal lType As Int32, ByVal lSrl As Int32, ByVal lDate As Int32, ByVal lDay As Int32) As Int32
        ' Called for its side effects: loading lDate's year into gDayMark and updating the serial
        ' lookup. Its result is discarded.
        getDistDate(lType, lSrl, lDate)
        Dim tt, ii, jj As Int32
        Dim dd As Double
        Select Case lType
            Case 0, 1
                Dim yy As Int32 = Int(lDate Mod 10000) / 100
                Dim dd1 As Int32 = lDate Mod 100
                dd = 0
                ' The start day counts. For example, with lDay 3 and the start and next two days
                ' marked 0, the second day after the start is returned.
                For ii = yy To 13
                    If ii = yy Then tt = dd1 Else tt = 1
                    For jj = tt To 31
                        If gDayMark(ii, jj) <= 1 Then
                            Select Case gDayMark(ii, jj)
                                Case 0 : dd += 1
                                Case 1 : dd += 0.5
                            End Select
                            If dd >= lDay Then
                                ' Month 13 is January of gDayYY + 1.
                                If ii = 13 Then getDistDate = (gDayYY + 1) * 10000 + 100 + jj : Exit Function
                                getDistDate = gDayYY * 10000 + ii * 100 + jj : Exit Function
                            End If
                        End If
                    Next
                Next
            Case 2
                getDistDate = getDateWorkDif(lDate, lDay)
            Case Else
                getDistDate = 0
        End Select
    End Function
    ''' <summary>
    ''' Returns the first date on or after lDate whose mark is 0, stepping day by day across months
    ''' and years. Half days are skipped. Years of 80 or less are returned unchanged.
    ''' </summary>
    Public Shared Function getNextDay(ByVal lDate As Int32) As Int32
        Dim lY, lM, lD As Int32
        lY = Int(lDate / 10000) : lM = Int(lDate / 100) Mod 100 : lD = lDate Mod 100
        If lY > 80 Then
            Do
                getDayMark(lY)
                ' Reads the cache instead of gDayMark. getDayMark fills the cache only for years
                ' above 80, which is why this branch requires lY > 80.
                If gYYMark(lY - 80, lM, lD) = 0 Then Exit Do
                lD += 1
                If lD > 31 Then lM += 1 : lD = 1
                If lM > 12 Then lY += 1 : lM = 1 : lD = 1
            Loop
            getNextDay = lY * 10000 + lM * 100 + lD
        Else
            getNextDay = lY * 10000 + lM * 100 + lD
        End If
    End Function
    ''' <summary>
    ''' Loads the marks of offset year lYY into gDayMark and records the year in gDayYY. It does
    ''' nothing when the year is already loaded or is below 80.
    ''' </summary>
    Public Shared Sub getDayMark(ByVal lYY As Int32)
        Dim yyIdx, ddIdx As Int32
        Dim rsql, rdate As String
        Dim iYY, iMM, iDD, ableIdx, iDate, iWY As Int32
        If lYY <> gDayYY AndAlso lYY >= 80 Then
            yyIdx = lYY - 80 : rdate = "content"
            ' A cached year is taken straight from gYYMark. Year 80 (index 0) is never cached and
            ' is reloaded each time.
            If gYYMark(yyIdx, 1, 1) > 0 AndAlso yyIdx > 0 Then
                For mIdx = 1 To 13
                    For dIdx = 1 To 31
                        gDayMark(mIdx, dIdx) = gYYMark(yyIdx, mIdx, dIdx)
                    Next
                Next
            Else
                rsql = "select * from std15 where funid='" & Format(lYY, "0") & "' and kinds=9 "
                rdate = "content1"
                ReDim gDaySrl(10), gDayDist1(10), gDayDist2(10)
                If tableOpen(1, 99, rsql, "std15") Then
                    rsql = Trim(tableGetSource(99).Rows(0).Item(rdate))
                    For mIdx = 1 To 13
                        For dIdx = 1 To 31
                            ' content1 holds one digit per day, 31 per month in order. For
                            ' example, month 3, day 5 is character 2 * 31 + 5 = 67.
                            gDayMark(mIdx, dIdx) = Val(Mid(rsql, (mIdx - 1) * 31 + dIdx, 1))
                        Next
                    Next
                Else
                    ' Without a table row, weekends are marked 2, impossible dates 3, and every
                    ' other day 0.
                    For mIdx = 1 To 13
                        For dIdx = 1 To 31
                            gDayMark(mIdx, dIdx) = 0
                            If mIdx = 13 Then
                                iDate = (lYY + 1) * 10000 + 100 + dIdx
                            Else
                                iDate = lYY * 10000 + mIdx * 100 + dIdx
                            End If
                            If dateCheck(iDate) = -1 Then
                                iWY = Weekday(getDate(iDate))
                                If iWY = 1 OrElse iWY = 7 Then
                                    gDayMark(mIdx, dIdx) = 2
                                End If
                            Else
                                gDayMark(mIdx, dIdx) = 3
                            End If
                        Next
                    Next
                    ' These fixed dates are marked non-working whatever their weekday.
                    gDayMark(1, 1) = 2 : gDayMark(13, 1) = 2 : gDayMark(2, 28) = 2 : gDayMark(4, 4) = 2 : gDayMark(10, 10) = 2
                End If
                ' Only years above 80 are stored in the cache.
                If yyIdx > 0 Then
                    For mIdx = 1 To 13
                        For dIdx = 1 To 31
                            gYYMark(yyIdx, mIdx, dIdx) = gDayMark(mIdx, dIdx)
                        Next
                    Next
                End If
            End If
        End If
        ' Set even for years below 80, where gDayMark was left as it was.
        gDayYY = lYY
    End Sub
    Public Shared Sub getDayMark2(ByVal lDate As Int32)
        ' Passes its argument unchanged to getDayMark as the year.
        gDateType = 9
        Call getDayMark(lDate)
    End Sub
    ''' <summary>
    ''' Loads lDate's year into gDayMark, picks a day count from the serial tables by type, and
    ''' returns the date on which the running working-day count reaches it.
    ''' </summary>
    Public Shared Function getDistDate(ByVal lType As Int32, ByVal lSrl As Int32, ByVal lDate As Int32) As Int32
        ' Any runtime error shows its description, and execution continues after the failing
        ' statement.
        On Error GoTo ErrTab
        getDayMark(Int(lDate / 10000))
        Dim ii, jj, tt, yy, st As Int32
        Dim dd As Double
        Select Case lType

            ' Type 9 only loads the marks and returns 0.
            Case 9
                Exit Function
            Case Else
        End Select
        ' An exact serial match stops the search. Otherwise, the last entry with the same value
        ' divided by 10 is kept, and no match leaves index 0.
        If gDayPrvSrl <> lSrl Then
            gDaySrlIdx = 0
            For ii = 1 To gDayCnt
                If gDaySrl(ii) = lSrl Then
                    gDaySrlIdx = ii
                    Exit For
                ElseIf Int(gDaySrl(ii) / 10) = Int(lSrl / 10) Then
                    gDaySrlIdx = ii
                End If
            Next
        End If
        gDayPrvSrl = lSrl
        Select Case lType
            Case 0
                getDistDate = 0 : Exit Function
            Case 1
                ' A stored 0 means 5 days. Types 10 to 19 use gDayDistCnt, and any other type
                ' leaves tt at 0, so the first day marked 0 or 1 on or after lDate is returned.
                tt = gDayDist1(gDaySrlIdx)
                If tt = 0 Then tt = 5
            Case 2 To 9
                tt = gDayDist2(gDaySrlIdx)
                If tt = 0 Then tt = 5
            Case 10 To 19

                tt = gDayDistCnt
        End Select
        ' The walk counts the start day and ends at month 13. If the count is never reached, the
        ' function returns 0.
        yy = Int(lDate Mod 10000) / 100
        Dim dd1 As Int32 = lDate Mod 100
        dd = 0
        For ii = yy To 13
            If ii = yy Then st = dd1 Else st = 1
            For jj = st To 31
                If gDayMark(ii, jj) <= 1 Then
                    Select Case gDayMark(ii, jj)
                        Case 0 : dd += 1
                        Case 1 : dd += 0.5
                    End Select
                    If dd >= tt Then
                        If ii = 13 Then getDistDate = (gDayYY + 1) * 10000 + 100 + jj : Exit Function
                        getDistDate = gDayYY * 10000 + ii * 100 + jj : Exit Function
                    End If
                End If
            Next
        Next
        Exit Function
ErrTab:
        MsgBox(Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' Writes 0, so the field is cleared.
    ''' </summary>
    Private Sub clearDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clearDate.Click
        gRtnDate = 0
        hideMe()
    End Sub

    ''' <summary>
    ''' Leaves gRtnDate unchanged.
    ''' </summary>
    Private Sub dateCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dateCancel.Click
        hideMe()
    End Sub

    ''' <summary>
    ''' Picks sDate and ends the dialog through DialogResult.
    ''' </summary>
    Private Sub setToday_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles setToday.Click
        gRtnDate = sDate
        Me.DialogResult = DialogResult.OK
        If gParent IsNot Nothing Then gParent.show()
    End Sub

    ''' <summary>
    ''' Column 0 (month labels) and empty cells are ignored.
    ''' </summary>
    Private Sub dateGrid1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dateGrid1.CellClick
        If e.ColumnIndex <= 0 OrElse e.RowIndex < 0 OrElse gDateAry(e.RowIndex, e.ColumnIndex) <= 0 Then
        Else
            gRtnDate = gDateAry(e.RowIndex, e.ColumnIndex)
            hideMe()
        End If
    End Sub
    ''' <summary>
    ''' Shows lDate as a year-month-day caption with its weekday. Sunday (Weekday 1) is spelled out,
    ''' and other days use getNumTransChi on dn - 1, so Monday passes 1.
    ''' </summary>
    Public Sub setDateMsg(ByVal lDate As Int32)
        Dim dn As Int32
        If lDate <= 0 Then Exit Sub
        dn = Weekday(getDate(lDate))
        curDate.Text = Format(Int(lDate / 10000), "00") & "年" &
            Format(Int(lDate / 100) Mod 100, "#0") & "月" & Format(lDate Mod 100, "#0") & "日"
        If dn = 1 Then
            curDate.Text += " 星期日"
        Else
            curDate.Text += " 星期" & getNumTransChi(1, dn - 1)
        End If
    End Sub
    Private Sub dateGrid1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dateGrid1.CellDoubleClick
        If e.ColumnIndex <= 0 OrElse e.RowIndex < 0 OrElse gDateAry(e.RowIndex, e.ColumnIndex) <= 0 Then
        Else
            gRtnDate = gDateAry(e.RowIndex, e.ColumnIndex)
            Me.DialogResult = DialogResult.OK
            If gParent IsNot Nothing Then gParent.show()
        End If
    End Sub
    ''' <summary>
    ''' Re-lists the grid one year later from the selected cell's date. A selection in column 0
    ''' reads column 1 of the same row.
    ''' </summary>
    Private Sub nextYear_Click(sender As Object, e As EventArgs) Handles nextYear.Click
        Dim mR, mC, tt As Int32
        mR = dateGrid1.CurrentCell.RowIndex
        mC = dateGrid1.CurrentCell.ColumnIndex : If mC < 1 Then mC = 1
        tt = gDateAry(mR, mC) + 10000
        setDateList(tt)
    End Sub

    ''' <summary>
    ''' Same as nextYear_Click, one year earlier.
    ''' </summary>
    Private Sub pvrYear_Click(sender As Object, e As EventArgs) Handles prvYear.Click
        Dim mR, mC, tt As Int32
        mR = dateGrid1.CurrentCell.RowIndex
        mC = dateGrid1.CurrentCell.ColumnIndex : If mC < 1 Then mC = 1
        tt = gDateAry(mR, mC) - 10000
        setDateList(tt)
    End Sub
    ''' <summary>
    ''' Counts working days from lDate until the first working or half day on or after lDateTo,
    ''' including the start day. For example, equal dates on a day marked 0 give 1.
    ''' </summary>
    Public Shared Function getDateWorkDif(ByVal lDate As Int32, ByVal lDateTo As Int32) As Single
        getDistDate(9, 1, lDate)
        Dim ii, jj, tt, yy, mm, yy1, dd1 As Int32
        Dim dd, mm1 As Double
        yy = Int(lDate) / 10000
        yy1 = Int(lDate Mod 10000) / 100
        dd1 = lDate Mod 100
        dd = 0
        ' Indexes 13 to 16 are January to April of the next year. Past that range, the total so
        ' far is returned.
        For ii = yy1 To 16
            If ii = yy1 Then tt = dd1 Else tt = 1
            mm = ii
            ' On reaching index 13, the next year's marks are loaded, so gDayMark and gDayYY are
            ' left on that year.
            If ii = 13 Then yy += 1 : getDistDate(9, 1, yy * 10000 + 1001)
            If mm >= 13 Then mm = ii - 12
            For jj = tt To 31
                If gDayMark(mm, jj) <= 1 Then
                    Select Case gDayMark(mm, jj)
                        Case 0 : dd += 1
                        Case 1 : dd += 0.5
                    End Select
                    ' The date is only checked on days marked 0 or 1. If lDateTo is non-working,
                    ' the count stops at the next working or half day.
                    If yy * 10000 + mm * 100 + jj >= lDateTo Then Return dd
                End If
            Next
        Next
        Return dd
    End Function

    ''' <summary>
    ''' Escape ends the dialog without changing gRtnDate.
    ''' </summary>
    Private Sub comDate_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            hideMe()
        End If
    End Sub

    Private Sub dateGrid1_KeyDown(sender As Object, e As KeyEventArgs) Handles dateGrid1.KeyDown
        If e.KeyCode = Keys.Escape Then
            hideMe()
        End If
    End Sub
    Public Sub hideMe()
        ' Ends the dialog (ending it with Hide leaves the caller disabled under Mono).
        Me.DialogResult = DialogResult.OK
        If gParent IsNot Nothing Then gParent.show()
    End Sub

    Private Sub dateGrid1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dateGrid1.CellContentClick

    End Sub
End Class
