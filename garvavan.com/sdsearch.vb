' A modal dialog searches the stored format text of the records selected in a caller's grid for
' the words entered as criteria, lists the records that match, and turns them into a SQL filter
' fragment. setShow stores the mode and the caller's grid, then shows the form. On Search,
' batchQuery loads the criteria through getMapData, queries a table chosen by the mode for each
' selected row, walks the marked entries in its text, and writes hits to qrySsp. btnSet rebuilds
' gQuerySql from the rows left in qrySsp, returns 1 and hides the form; Cancel returns 9. Option
' Compare Text makes the "=", Select Case and default InStr comparisons below case-insensitive.
Option Compare Text
Public Class sdsearch
    ''' <summary>
    ''' Presets ten criteria rows in orgssp; getMapData ignores any row whose search text is blank.
    ''' </summary>
    Public Overridable Sub SD82707_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '--- setting
        orgssp.RowCount = 10
        qrySsp.setHeadAttr(2)
    End Sub
    ''' <summary>
    ''' Chooses the table, filter and memo column that batchQuery scans, and the column names that
    ''' the filter uses.
    ''' </summary>
    Dim gMode As Integer
    ''' <summary>
    ''' Stays 0 until a button sets it: 1 from btnSet and 9 from btnCancel.
    ''' </summary>
    Dim gRtnCode As Integer
    ''' <summary>
    ''' While nonzero, the row scan in batchQuery stops at the next row it reaches.
    ''' </summary>
    Dim gIntFlag As Integer = 0
    ''' <summary>
    ''' Returns 0 when the form is not shown (sshowMsg nonzero) or is closed without either button.
    ''' Clearing gQuerySql first keeps an earlier filter from being returned.
    ''' </summary>
    Public Function setShow(lMode As Integer, ByVal lGrid As DataGridView) As Integer
        On Error Resume Next
        gMode = lMode
        gParGrid = lGrid
        gRtnCode = 0
        gQuerySql = ""
        '-----
        If sshowMsg = 0 Then
            ' Blocks until btnSet or btnCancel hides the form, because hiding a modal form ends
            ' ShowDialog.
            Me.ShowDialog()
        End If
        setShow = gRtnCode
    End Function
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        gRtnCode = 9
        Me.Hide()
    End Sub
    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        batchQuery()
    End Sub
    Dim gParGrid As DataGridView
    ''' <summary>
    ''' Shared, so the filter and criteria are common to every instance and persist after the form
    ''' is hidden. gQuerySql holds either "" or a fragment of the form " and (...)".
    ''' </summary>
    Public Shared gQuerySql As String = ""
    Public Shared gQueryMark As Integer
    ''' <summary>
    ''' gQueryOpr, gQueryFld, gQueryMk, gQueryWord and gQueryDest are parallel arrays, valid for
    ''' indices 0 to gQueryMax-1.
    ''' </summary>
    Public Shared gQueryOpr() As Integer
    Public Shared gQueryFld() As Integer
    Public Shared gQueryMk() As String
    Public Shared gQueryWord() As String
    Public Shared gQueryDest() As String
    Public Shared gQueryMax As Integer = 0
    Public Sub batchQuery()
        Dim i, j As Integer
        Dim lData As String = ""
        Dim lMemo As String = ""
        Dim lType As Long
        Dim lRptid As Long
        Dim lRefTxt As String
        Dim lTran As String = ""
        Dim lSql As String = ""
        Dim lMark As String
        Dim lFld As Integer
        Dim lVal As Integer
        Dim lGrp As Integer
        Dim lStr As String
        Dim iKey As String = ""
        Dim lFilKey As String
        Dim Idt As DataTable
        Dim row As DataRow
        Dim iRowSel As comGrid.selRowCls
        Dim iFldCnt() As Integer
        Dim iMemo() As String
        Dim iFlag2() As Integer
        Dim iFunKey As String = ""
        Dim iVal(100) As String
        On Error Resume Next
        ' The flag is raised around the event pump and cleared before the scan starts.
        gIntFlag = -1
        stdForm.setDoevent()
        gQuerySql = ""
        ' Criteria must be loaded first, because gQueryMax sizes iFlag2 and bounds every criterion
        ' loop below.
        Call getMapData()
        qrySsp.RowCount = 0
        iRowSel = gridGetSelect(gParGrid)
        gIntFlag = 0
        qrySsp.readBegin()
        For i = 0 To iRowSel.maxRow - 1
            lType = getInt(gParGrid.Rows(iRowSel.row(i)).Cells(0).Value)
            lRptid = getInt(gParGrid.Rows(iRowSel.row(i)).Cells(1).Value)
            ' The same cell is also read as text because mode 35 matches funid as a string, not a
            ' number.
            lFilKey = Trim(gParGrid.Rows(iRowSel.row(i)).Cells(1).Value)
            ' Modes 21, 211, 22 and 25 read the same table and differ only in the trsmk range.
            ' Mode 35 forces lType to 1, so all its keys collect in iVal(1).
            Select Case gMode
                Case 1
                    lSql = "select *  From std06 "
                    lSql &= " where type = " & Format(lType, "0")
                    lSql &= " and  rptid = " & Format(lRptid, "0")
                    lSql += " and lastver>0 "
                    lSql += " order by type, rptid, rptpage, ver"
                    lMemo = "content"
                Case 2
                    lSql = "select * from std03 with (nolock) where type =" & Format(lType, "0") & " and funid=" & Format(lRptid, "0")
                    lMemo = "content"
                Case 21
                    lSql = "select * from std09 with (nolock) where trsmk between 100 and 109 " _
                           & " and type=" & Format(lType, "0") & " and funid=" & Format(lRptid, "0")
                    lMemo = "trsdefine"
                Case 211
                    lSql = "select * from std09 with (nolock) where trsmk between 110 and 119 " _
                           & " and type=" & Format(lType, "0") & " and funid=" & Format(lRptid, "0")
                    lMemo = "trsdefine"
                Case 22
                    lSql = "select * from std09 with (nolock) where trsmk between 130 and 149 " _
                           & " and type=" & Format(lType, "0") & " and funid=" & Format(lRptid, "0")
                    lMemo = "trsdefine"
                Case 25
                    lSql = "select * from std09 with (nolock) where trsmk between 50 and 59 " _
                           & " and type=" & Format(lType, "0") & " and funid=" & Format(lRptid, "0")
                    lMemo = "trsdefine"
                Case 35
                    lSql = "select * from std15 with (nolock) where kinds between 100 and 130" _
                           & " and  funid='" & Replace(lFilKey, "'", "''") & "' "
                    lMemo = "content1"
                    lType = 1
            End Select
            ' When tableOpen returns 0, the selected record contributes nothing.
            If tableOpen(1, 51, lSql, "") <> 0 Then
                Idt = tableGetSource(51)
                ' lVal becomes nonzero once any row of this record matches, and is checked after
                ' the row loop.
                lVal = 0
                lGrp = 0
                For Each row In Idt.Rows
                    stdForm.setDoevent()
                    If gIntFlag <> 0 Then Exit For
                    ' Mode 1 adds the page to the status label, because one record spans several
                    ' rows ordered by page.
                    lStr = Format(lType, "") & "-" & Format(lRptid, "")
                    Select Case gMode
                        Case 1
                            lStr &= "-" & Format(row("rptpage"), "")
                        Case 35
                            lStr = lFilKey
                    End Select
                    errMsg.Text = lStr & " 格式查詢中..."
                    ' Reset for each row: entry counts and hit lists per category (codes 0-9 and
                    ' 30), plus one match flag per criterion.
                    ReDim iFldCnt(30)
                    ReDim iMemo(30)
                    ReDim iFlag2(gQueryMax)
                    memoStart(5, row, lMemo)
                    Do While True
                        ' Each call returns the next entry's mark and puts its text in lData. An
                        ' END mark or an empty mark ends the row.
                        lMark = memoGetMark(5, lData)
                        Select Case lMark
                            Case "END", ""
                                Exit Do
                            Case "FLD", "COD", "FMT"
                                lFld = 1
                            Case "CST"
                                lFld = 2
                            Case "LIN"
                                lFld = 3
                            Case "SHP"
                                lFld = 4
                            Case "QRY"
                                lFld = 5
                            Case "SSP"
                                lFld = 6
                            Case "RIT"
                                lFld = 7
                            Case "CMK"
                                lFld = 8
                            Case "DCHK"
                                lFld = 9
                            Case "STRS", "TRSDT"
                                lFld = 30
                            Case Else
                                lFld = 0
                        End Select
                        ' Numbers entries within their category, so the third CST entry gets 3,
                        ' and that number is what a hit records.
                        iFldCnt(lFld) += 1
                        If Len(lData) > 0 Then
                            For j = 0 To gQueryMax - 1
                                ' And binds tighter than Or. A criterion applies when its code
                                ' equals the category, when its code is 0 or 10 and the mark is
                                ' known, or when its code is 11 to 19, which also matches unknown
                                ' marks.
                                If lFld = gQueryFld(j) Or (gQueryFld(j) = 10 Or gQueryFld(j) = 0) And lFld > 0 Or gQueryFld(j) > 10 And gQueryFld(j) < 20 Then
                                    If InStr(1, lData, gQueryWord(j), CompareMethod.Text) > 0 Then
                                        lGrp = 0
                                        ' Text starting with "{" or "~" is split into nested
                                        ' items, and each item is checked on its own. The word
                                        ' must occur in a single item whose mark restriction is
                                        ' met.
                                        If Mid(lData, 1, 1) = "{" Or Mid(lData, 1, 1) = "~" Then
                                            memoTextStart(2, lData)
                                            Do While True
                                                Select Case memoGetMark(2, lTran)
                                                    Case "END", ""
                                                        Exit Do
                                                    Case Else
                                                        If InStr(1, lTran, gQueryWord(j), CompareMethod.Text) > 0 Then
                                                            If Len(gQueryMk(j)) = 0 Or gQueryMk(j) = iKey Or gQueryMk(j) = lMark Then
                                                                lGrp = -1
                                                                Exit Do
                                                            End If
                                                        End If
                                                End Select
                                            Loop
                                        Else
                                            ' For plain text, the criterion matches if it has no
                                            ' mark restriction or its mark equals the entry's
                                            ' mark.
                                            If Len(gQueryMk(j)) = 0 Or gQueryMk(j) = lMark Then lGrp = -1
                                        End If
                                        If lGrp Then
                                            iFlag2(j) = -1
                                            ' With a hit on the second and fifth FLD entries,
                                            ' iMemo(1) becomes ",2,5". For unknown marks the mark
                                            ' name is added after the number.
                                            iMemo(lFld) &= "," & Format(iFldCnt(lFld), "")
                                            If lFld = 0 Then
                                                iMemo(lFld) &= "(" & lMark & ")"
                                            End If
                                        End If
                                    End If
                                End If
                            Next j
                        End If
                    Loop
                    '---
                    lGrp = 0
                    ' Combines the flags left to right with no precedence: opr 0 or 1 ORs in a
                    ' hit, 2 ANDs, and 3 clears on a hit. For A (opr 1, hit) then B (opr 2, miss),
                    ' the result is 0.
                    For j = 0 To gQueryMax - 1
                        If gQueryOpr(j) <= 1 And iFlag2(j) Then
                            lGrp = -1
                        ElseIf gQueryOpr(j) = 2 Then
                            If iFlag2(j) And lGrp Then
                                lGrp = -1
                            Else
                                lGrp = 0
                            End If
                        ElseIf gQueryOpr(j) = 3 And iFlag2(j) Then
                            lGrp = 0
                        End If
                    Next j
                    If lGrp <> 0 Then
                        lVal = lGrp
                        With qrySsp
                            .RowCount = .RowCount + 1
                        End With
                        With qrySsp.Rows(qrySsp.RowCount - 1)
                            Select Case gMode
                                Case 35
                                    ' Stored already quoted, with inner quotes doubled, so btnSet
                                    ' can paste it straight into an IN list.
                                    .Cells("vfunid").Value = "'" & Replace(lFilKey, "'", "''") & "'"
                                Case Else
                                    .Cells("vtype").Value = Format(lType, "")
                                    .Cells("vfunid").Value = Format(lRptid, "")
                            End Select
                            lRefTxt = ""
                            ' For iMemo(1)=",2,5", Mid drops the leading comma and this appends
                            ' "型態:1=2,5  ".
                            For j = 0 To 30
                                If Len(iMemo(j)) > 0 Then
                                    lRefTxt &= "型態:" & Format(j, "") & "=" & Mid(iMemo(j), 2) & "  "
                                End If
                            Next j
                            .Cells("vreftxt").Value = lRefTxt
                        End With
                    End If
                Next row
                '-------
                If lVal <> 0 Then
                    Select Case gMode
                        Case 35
                            iFunKey = ",'" & Replace(lFilKey, "'", "''") & "'"
                            ' A comma is appended to both sides so only whole items match. With
                            ' iVal=",123", the key ",12" searches ",12," in ",123,", finds nothing
                            ' and is added.
                            If InStr(iVal(lType) & ",", iFunKey & ",") = 0 Then
                                iVal(lType) &= iFunKey
                            End If
                        Case Else
                            iFunKey = "," & Format(lRptid, "0")
                            If InStr(iVal(lType) & ",", iFunKey & ",") = 0 Then
                                iVal(lType) &= iFunKey
                            End If
                    End Select
                End If
            End If
        Next i
        ' Builds one clause per type from 1 to 100, for example " or (type=2 and funid in (5,7))
        ' ".
        For i = 1 To 100
            If Len(iVal(i)) > 0 Then
                Select Case gMode
                    Case 1
                        gQuerySql &= " or (type=" & Format(i, "0")
                        gQuerySql &= " and rptid in (" & Mid(iVal(i), 2) & "))  "
                    Case 35
                        gQuerySql &= " or funid in (" & Mid(iVal(i), 2) & ")  "
                    Case Else
                        gQuerySql &= " or (type=" & Format(i, "0")
                        gQuerySql &= " and funid in (" & Mid(iVal(i), 2) & "))  "
                End Select
            End If
        Next i
        If Len(gQuerySql) > 0 Then
            ' Trim then Mid from position 3 removes the leading "or", giving " and ( (type=2 and
            ' funid in (5,7)))".
            gQuerySql = " and (" & Mid(Trim(gQuerySql), 3) & ")"
        End If
        errMsg.Text = "格式查詢完成"
        qrySsp.readEnd()
    End Sub
    ''' <summary>
    ''' Rebuilds the filter from the rows still in qrySsp, so rows the user removed are dropped.
    ''' Repeated keys, such as several matching pages, stay in the IN list, which SQL tolerates.
    ''' </summary>
    Private Sub btnSet_Click(sender As Object, e As EventArgs) Handles btnSet.Click
        Dim i As Integer
        Dim lType As Integer
        Dim iVal(100) As String
        With qrySsp
            For i = 0 To .RowCount - 1
                With .Rows(i)
                    ' Rows with a blank vfunid are skipped.
                    If Len(Trim(.Cells("vfunid").Value)) > 0 Then
                        lType = getInt(.Cells("vtype").Value)
                        iVal(lType) &= "," & Trim(.Cells("vfunid").Value)
                    End If
                End With
            Next i
        End With
        '-----------------------------------------------
        gQuerySql = ""
        For i = 0 To 100
            If Len(iVal(i)) > 0 Then
                Select Case gMode
                    Case 1
                        gQuerySql &= " or (type=" & setFormat(i, "0")
                        gQuerySql &= " and rptid in (" & Mid(iVal(i), 2) & "))  "
                    Case 35
                        gQuerySql &= " or funid in (" & Mid(iVal(i), 2) & ")  "
                    Case Else
                        gQuerySql &= " or (type=" & setFormat(i, "0")
                        gQuerySql &= " and funid in (" & Mid(iVal(i), 2) & "))  "
                End Select
            End If
        Next i
        If Len(gQuerySql) > 0 Then
            gQuerySql = " and (" & Mid(Trim(gQuerySql), 3) & ")"
        End If
        ' Clears the criteria count so later loops over gQueryMax do nothing until getMapData runs
        ' again.
        gQueryMax = 0
        gRtnCode = 1
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Copies each orgssp row that has search text into the next free index of the shared criteria
    ''' arrays, so blank rows leave no gaps.
    ''' </summary>
    Public Sub getMapData()
        Dim i As Integer
        With orgssp
            ' The arrays are sized from RowCount+1, which exceeds the highest index RowCount-1
            ' that can be filled.
            gQueryMax = .RowCount + 1
            ReDim gQueryOpr(gQueryMax)
            ReDim gQueryFld(gQueryMax)
            ReDim gQueryMk(gQueryMax)
            ReDim gQueryWord(gQueryMax)
            ReDim gQueryDest(gQueryMax)
            gQueryMax = 0
            For i = 0 To .RowCount - 1
                With .Rows(i)
                    If Len(Trim(.Cells("vorgtxt").Value)) > 0 Then
                        gQueryOpr(gQueryMax) = getInt(.Cells("vopr").Value)
                        gQueryFld(gQueryMax) = getInt(.Cells("vfld").Value)
                        ' The vfld cell supplies both the numeric code and the mark text.
                        ' "CST-xxx" is cut at the dash to "CST".
                        gQueryMk(gQueryMax) = UCase(Trim(.Cells("vfld").Value))
                        gQueryWord(gQueryMax) = Trim(.Cells("vorgtxt").Value)
                        gQueryDest(gQueryMax) = Trim(.Cells("vrepltxt").Value)
                        If InStr(gQueryMk(gQueryMax), "-", CompareMethod.Text) > 0 Then
                            gQueryMk(gQueryMax) = Trim(Mid(gQueryMk(gQueryMax), 1, InStr(gQueryMk(gQueryMax), "-", CompareMethod.Text) - 1))
                        End If
                        ' A mark whose first character is not a letter means no mark restriction:
                        ' "5-xxx" becomes "5" and then "".
                        Select Case Mid(gQueryMk(gQueryMax), 1, 1)
                            Case Is < "A", Is > "Z"
                                gQueryMk(gQueryMax) = ""
                        End Select
                        gQueryMax += 1
                    End If
                End With
            Next i
        End With
    End Sub
End Class
