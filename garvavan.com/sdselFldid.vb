Option Compare Text

''' <summary>
''' A selection dialog over the stc07 field table. queryData turns the filter controls into one SQL
''' string and fillGrid loads the result into dataGrid1. Double-clicking a code column expands or
''' collapses code levels through setFieldParsing. getSelectData copies the chosen rows into rtnSsp
''' and hides the form. Callers go through getField, which shows the form modally and then writes
''' rtnSsp into their own grid.
''' </summary>
Public Class sdselFldid
    ''' <summary>
    ''' Each row of rtnSsp is one selected grid row, counted from 0 in selection order. Columns 1 to
    ''' 33 hold fixed cells: 1 is the title, 2 to 6 are code names with the ⊕/⊖ markers removed, 7
    ''' is vfldnum, 9 is vchiname, 10 is vfldid, 11 to 15 are code types and 16 to 20 are code
    ''' values. Column 0 is never filled.
    ''' </summary>
    Public rtnSsp(,) As String
    ''' <summary>
    ''' The number of filled rows in rtnSsp. getField resets it to 0 before showing the dialog and
    ''' cmdExit sets it to 0 again, so a cancelled dialog writes nothing back to the caller.
    ''' </summary>
    Public rtnCnt As Integer = 0
    ''' <summary>
    ''' Holds the fParseLevel state as an Integer, so a checked box is stored as -1. setFieldParsing
    ''' only tests it for nonzero.
    ''' </summary>
    Public gParseLevel As Integer = 0
    ''' <summary>
    ''' Holds the fParseAll state as an Integer, so a checked box is stored as -1. It picks the code
    ''' query used in setFieldParsing.
    ''' </summary>
    Public gParseAll As Integer = 0
    ''' <summary>
    ''' fillGrid sets this to 0 just before its row loop and leaves the loop as soon as it becomes
    ''' nonzero. queryData, getSelectData, setFieldParsing and getField all set it to 1, so running
    ''' any of them while rows are loading stops the fill early.
    ''' </summary>
    Private selFlag As Integer = 0
    ''' <summary>
    ''' The last numeric value of ftypes seen when the box lost focus. A different value clears
    ''' frptid's item list, so the next dropdown reloads report names for the new type.
    ''' </summary>
    Private curTypes As Integer = 0
    Private rowAry As comGrid.selRowCls
    ''' <summary>
    ''' Stays 0 while getField and getFieldCode fill in the filter controls, and becomes 2 just
    ''' before the dialog is shown. The change and focus handlers only re-query when it is above 1,
    ''' so changes made by code never trigger queries of their own.
    ''' </summary>
    Private gLoadMark As Integer = 0
    ''' <summary>
    ''' The form is hidden and shown again rather than closed, so this guard keeps Load from adding
    ''' the fkind items and filling the combos a second time.
    ''' </summary>
    Private gInitMark As Integer = 0
    ''' <summary>
    ''' gPrePlus marks a collapsed code name that has child codes, and gPreMin marks one that is
    ''' expanded. setFieldParsing swaps one marker for the other, and getClearPre removes both
    ''' before values leave the form.
    ''' </summary>
    Public Shared gPrePlus As String = "⊕"
    Public Shared gPreMin As String = "⊖"
    ''' <summary>
    ''' A lazily built list of "#codetype@" tokens, one for each stc09 row with codemk=0. It is
    ''' filled on the first code type in the 300000000 range that fillGrid meets, then kept for the
    ''' life of the form.
    ''' </summary>
    Private gCodeDSumList As String = ""

    ''' <summary>
    ''' The tick count after which getField next calls comDB.dataBaseClear. It starts at 0, so the
    ''' first getField always clears. Each clear pushes the limit forward by 300 times
    ''' comDB.tickBase.
    ''' </summary>
    Private gPrvTick As Long
    ''' <summary>
    ''' Saves the three option checkboxes under program key "selfldid" as name=value pairs whenever
    ''' the form loses activation. Load reads them back one key at a time.
    ''' </summary>
    Private Sub sdselFldid_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Dim mStr As String = ""
        mStr += " freQuery=" + Format(freQuery.Checked, "")
        mStr += " fParseLevel=" + Format(fParseLevel.Checked, "")
        mStr += " fParseAll=" + Format(fParseAll.Checked, "")
        Call common.setPgmValue(3, "selfldid", mStr)
    End Sub

    ''' <summary>
    ''' The leading digit of each fkind item is what the rest of the form reads, through Val or
    ''' getValue, to choose query mode 1, 2, 3 or 9.
    ''' </summary>
    Private Sub sdselFldid_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If (gInitMark = 0) Then
            gInitMark = 1
            rowAry = New comGrid.selRowCls
            fkind.Items.Add("1-特定欄位")
            fkind.Items.Add("2-統計項目")
            fkind.Items.Add("3-複分類")
            fkind.Items.Add("9-全部項目(含代碼名稱查詢)")
            comCode.setCombo(1, fkind, Me.fkind.Text)
            comCode.setCombo(6, ftypes)
            comCode.setCombo(9, fclsid)
            comCode.setCombo(7, fkinds)
            dataGrid1.setRowEdit(1)

            ' Each saved option is applied only when a value was actually stored, so the designer
            ' default stays in place the first time.
            If Len(common.getPgmValue(3, "selfldid", "frequery")) > 0 Then
                freQuery.Checked = Val(common.getPgmValue(3, "selfldid", "frequery")) <> 0
            End If
            If Len(common.getPgmValue(3, "selfldid", "fParseLevel")) > 0 Then
                fParseLevel.Checked = Val(common.getPgmValue(3, "selfldid", "fParseLevel")) <> 0
            End If
            If Len(common.getPgmValue(3, "selfldid", "fParseAll")) > 0 Then
                fParseAll.Checked = Val(common.getPgmValue(3, "selfldid", "fParseAll")) <> 0
            End If
            username.Text = sUserName
            ' A "pall" command assignment equal to 1 turns fParseAll on, overriding any saved
            ' setting.
            If Val(common.getCmdAssign("pall")) = 1 Then
                fParseAll.Checked = True
            End If
        End If
        Me.setMessage(0, "")
    End Sub
    ''' <summary>
    ''' The row header (index -1) and column 0 return the selection, like cmdReturn. Columns 1 to 5
    ''' are treated as code columns 1 to 5, because the parse code builds the cell names vcodetypeN
    ''' and vcodevalN from the column index.
    ''' </summary>
    Private Sub dataGrid1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dataGrid1.CellDoubleClick
        Select Case e.ColumnIndex
            Case Is < 1
                getSelectData()
            Case 1 To 5
                SDA1010_M300_ParseCode(e.RowIndex, e.ColumnIndex)
        End Select
    End Sub
    'getSelectData
    Public Sub getSelectData()



        Dim mi As Integer
        Dim mS As String

        rowAry = comGrid.gridGetSelect(dataGrid1)
        ' ReDim throws away any earlier results. One spare row is allocated beyond maxRow, and 35
        ' columns leave room for index 33.
        ReDim rtnSsp(rowAry.maxRow + 1, 35)
        rtnCnt = rowAry.maxRow
        ' Setting selFlag stops any fillGrid loop still running before the grid is read.
        selFlag = 1
        setDoevent()

        For mi = 0 To rowAry.maxRow - 1
            With dataGrid1.Rows(rowAry.row(mi))
                rtnSsp(mi, 1) = .Cells("vfldtitle").Value
                rtnSsp(mi, 2) = getClearPre(.Cells("vcodenm1").Value)
                rtnSsp(mi, 3) = getClearPre(.Cells("vcodenm2").Value)
                rtnSsp(mi, 4) = getClearPre(.Cells("vcodenm3").Value)
                rtnSsp(mi, 5) = getClearPre(.Cells("vcodenm4").Value)
                rtnSsp(mi, 6) = getClearPre(.Cells("vcodenm5").Value)
                rtnSsp(mi, 7) = .Cells("vfldnum").Value
                rtnSsp(mi, 8) = .Cells("vfld8").Value
                rtnSsp(mi, 9) = .Cells("vchiname").Value
                rtnSsp(mi, 10) = .Cells("vfldid").Value
                rtnSsp(mi, 11) = .Cells("vcodetype1").Value
                rtnSsp(mi, 12) = .Cells("vcodetype2").Value
                rtnSsp(mi, 13) = .Cells("vcodetype3").Value
                rtnSsp(mi, 14) = .Cells("vcodetype4").Value
                rtnSsp(mi, 15) = .Cells("vcodetype5").Value
                rtnSsp(mi, 16) = .Cells("vcodeval1").Value
                rtnSsp(mi, 17) = .Cells("vcodeval2").Value
                rtnSsp(mi, 18) = .Cells("vcodeval3").Value
                rtnSsp(mi, 19) = .Cells("vcodeval4").Value
                rtnSsp(mi, 20) = .Cells("vcodeval5").Value
                rtnSsp(mi, 21) = .Cells("vfld21").Value
                rtnSsp(mi, 22) = .Cells("vfld22").Value
                rtnSsp(mi, 23) = .Cells("vfld23").Value
                rtnSsp(mi, 24) = .Cells("vfld24").Value
                rtnSsp(mi, 25) = .Cells("vfld25").Value
                rtnSsp(mi, 26) = .Cells("vfld26").Value
                rtnSsp(mi, 27) = .Cells("vattr").Value
                rtnSsp(mi, 28) = .Cells("vautocompyy").Value
                rtnSsp(mi, 29) = .Cells("vchkfrom").Value
                rtnSsp(mi, 30) = .Cells("vchkto").Value
                rtnSsp(mi, 31) = .Cells("vrelfldid").Value
                rtnSsp(mi, 32) = .Cells("vdescs").Value
                rtnSsp(mi, 33) = .Cells("vfldformat").Value
                ' For fields in the 300000000 range with a nonzero code value in column 1, the
                ' title is rebuilt from vcodenm1. The number of characters Trim removes is turned
                ' back into that many full-width spaces, with at most 11, so the expansion indent
                ' survives. For example, a name padded by two spaces gives a title starting with
                ' two full-width spaces, followed by the text from getTextName with the markers
                ' removed.
                Select Case Val(.Cells("vfldid").Value)
                    Case 300000000 To 399999999
                        If Val(.Cells("vcodeval1").Value) > 0 Then
                            mS = ""
                            If Len(.Cells("vcodenm1").Value) > Len(Trim(.Cells("vcodenm1").Value)) Then
                                mS = Mid("　　　　　　　　　　　", 1, Len(.Cells("vcodenm1").Value) - Len(Trim(.Cells("vcodenm1").Value)))
                            End If
                            rtnSsp(mi, 1) = mS + getClearPre(getTextName(.Cells("vcodenm1").Value))
                        End If
                End Select
            End With
        Next
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Removes every ⊕ and ⊖ anywhere in the text, not only at the start. It is Shared so other
    ''' forms can clean code names the same way.
    ''' </summary>
    Public Shared Function getClearPre(ByVal lSou As String) As String
        lSou = getReplace(lSou, gPrePlus, "")
        lSou = getReplace(lSou, gPreMin, "")
        Return lSou
    End Function
    ''' <summary>
    ''' Collects the distinct positive values in columns 10 to 14 of every row of lDataGrid2 into a
    ''' comma list. It switches fkind to kind 3 and ffldid to that list, runs getField, and then
    ''' restores both controls. For example, rows holding 301 and 302 give ",301,302", which becomes
    ''' "301,302".
    ''' </summary>
    Public Function getFieldCode(ByVal lType As Integer, ByVal lMode As Integer, ByVal lIdx As Integer, ByVal lLen As Integer, ByVal lHead As Integer, ByRef lDataGrid As DataGridView, ByVal lName As String, ByRef lDataGrid2 As DataGridView) As Integer

        Dim mS As String
        Dim mKind As String
        Dim mI As Integer
        Dim mJ As Integer
        Dim mS1 As String
        Dim mFldId2 As String
        gLoadMark = 0

        ' With Resume Next, any failing statement is skipped, so the two controls are still
        ' restored afterwards.
        On Error Resume Next

        mKind = fkind.Text
        fkind.Text = "3-複分類"
        For mI = 0 To lDataGrid2.RowCount - 1
            With lDataGrid2.Rows(mI)
                For mJ = 1 To 5
                    If Val(.Cells(9 + mJ).Value) > 0 Then
                        mS = "," + Format(Val(.Cells(9 + mJ).Value), "0")
                        If InStr(mS1, mS) = 0 Then
                            mS1 = mS1 + mS
                        End If
                    End If
                Next
            End With
        Next

        ' Mid from position 2 drops the leading comma that the loop puts before the first value.
        If Len(mS1) > 0 Then mS1 = Mid(mS1, 2)
        mFldId2 = ffldid.Text
        ffldid.Text = mS1
        Call getField(lType, lMode, lIdx, lLen, lHead, lDataGrid, lName)
        ffldid.Text = mFldId2
        fkind.Text = mKind
        gLoadMark = 2
    End Function
    ''' <summary>
    ''' This overload uses the parent form as the dialog owner.
    ''' </summary>
    Public Sub getField(ByVal lType As Integer, ByVal lMode As Integer,
                        ByVal lIdx As Integer, ByVal lLen As Integer,
                        ByVal lHead As Integer, ByRef lDataGrid As DataGridView,
                        ByVal lName As String)
        getField(lType, lMode, lIdx, lLen, lHead, lDataGrid, lName, Me.ParentForm)
    End Sub

    ''' <summary>
    ''' The main entry for callers. It sets the kind and filter from lType, may pre-query, shows the
    ''' dialog modally, and after it closes writes rtnCnt rows of rtnSsp into lDataGrid starting at
    ''' the caller's current row. lMode 1 inserts new rows there, lMode 2 overwrites, and any other
    ''' mode writes nothing.
    ''' </summary>
    Public Sub getField(ByVal lType As Integer, ByVal lMode As Integer,
                               ByVal lIdx As Integer, ByVal lLen As Integer,
                               ByVal lHead As Integer, ByRef lDataGrid As DataGridView,
                               ByVal lName As String, ByVal lPar As Object)

        Dim mI As Integer
        Dim mJ As Integer
        Dim mRow As Integer
        Dim mCnt As Integer

        On Error GoTo L1
        ' The current row and the row count are taken before the dialog opens. mRow is where
        ' results go, and mCnt is the minimum row count the grid must keep afterwards.
        mRow = comGrid.gridgetCurRow(lDataGrid)
        mCnt = lDataGrid.RowCount
        ' Clearing rtnSsp and rtnCnt means nothing left from an earlier dialog can be written back
        ' if this one is cancelled.
        ReDim rtnSsp(1, 35)
        ' dataBaseClear runs at most once per 300 tickBase interval, however often getField is
        ' called.
        If gPrvTick < Now.Ticks Then
            comDB.dataBaseClear()
            gPrvTick = Now.Ticks + comDB.tickBase * 300
        End If
        rtnCnt = 0
        gLoadMark = 0

        ' This runs only when fkind has no leading number, for example before Load has filled it.
        ' A default kind is then picked from lType. Type 1 also appends three items to the list.
        If Val(fkind.Text) = 0 Then
            Select Case lType
                Case 1
                    fkind.Text = "1-特定欄位"
                    fkind.Items.Add("2-統計項目")
                    fkind.Items.Add("3-複分類")
                    fkind.Items.Add("9-全部項目(含代碼名稱查詢)")
                Case 0, 2, 5, 6
                    fkind.Text = "2-統計項目"
                Case 3, 4, 7
                    fkind.Text = "3-複分類"
            End Select
        End If

        ' Types 0, 2, 5 and 6 are always forced to kind 2, and types 3, 4 and 7 to kind 3. Other
        ' types keep whatever the user left selected.
        Select Case lType
            Case 0, 2, 5, 6
                If Val(fkind.Text) <> 2 Then
                    fkind.Text = "2-統計項目"
                End If
            Case 3, 4, 7
                If Val(fkind.Text) <> 3 Then
                    fkind.Text = "3-複分類"
                End If
        End Select
        Select Case lType
            Case 2
                ' Builds a list of the distinct column-9 field ids above 100000000 from the
                ' caller's selected rows. The first id found sets fkind by its range. For example,
                ' selected ids 200000123 and 200000456 choose kind 2 and set ffldid to
                ' "200000123,200000456". The query runs now only when freQuery is checked.
                If lDataGrid.RowCount >= 1 Then
                    Dim mAry As String = ""
                    Dim rowAry As comGrid.selRowCls
                    rowAry = comGrid.gridGetSelect(lDataGrid)
                    For mI = 0 To rowAry.maxRow - 1
                        rowAry.curRow = mI
                        Dim mIdx As Integer = rowAry.getIndex
                        ' InStr tests whether the id text already appears anywhere in the list
                        ' built so far.
                        If InStr(mAry, lDataGrid.Rows(mIdx).Cells(9).Value) = 0 And getInt(lDataGrid.Rows(mIdx).Cells(9).Value) > 100000000 Then
                            If Len(mAry) = 0 Then
                                Select Case Val(lDataGrid.Rows(mIdx).Cells(9).Value)
                                    Case 100000000 To 199999999
                                        fkind.Text = "1-特定欄位"
                                    Case 200000000 To 299999999
                                        fkind.Text = "2-統計項目"
                                    Case 300000000 To 399999999
                                        fkind.Text = "3-複分類"
                                End Select
                            End If
                            mAry = mAry + "," + Trim(lDataGrid.Rows(mIdx).Cells(9).Value)
                        End If
                    Next
                    ffldid.Text = Mid(mAry, 2)
                    If freQuery.Checked Then
                        queryData()
                    End If
                End If
            ' For lType 3, the grid is loaded before showing only when the running program id is
            ' SD6000M.
            Case 3
                Select Case gPgmId
                    Case "SD6000M"
                        queryData()
                End Select
        End Select

        gLoadMark = 2
        dataGrid1.Enabled = True
        ' ShowDialog blocks until getSelectData or cmdExit hides the form. When sshowMsg is
        ' nonzero the dialog is skipped, rtnCnt stays 0, and nothing is written.
        If sshowMsg = 0 Then Me.ShowDialog(lPar)
        selFlag = 1
        dataGrid1.Enabled = False
        If rtnCnt > 0 Then

            Dim mLen As Integer
            Dim mStart As Integer
            mLen = Len(lName)
            Dim mChkbox(10) As Integer

            lDataGrid.readBegin()
            Select Case lMode
                ' Grid writes start here. For example, with mCnt 10, mRow 8, rtnCnt 3 and mode 2,
                ' rows 8 to 10 are overwritten and the grid grows to 13 rows.
                Case 1, 2

                    ' The grid is extended first if mRow is past its last row, so mRow exists
                    ' before the insert or the writes.
                    If lDataGrid.RowCount <= mRow Then
                        lDataGrid.RowCount = mRow + 1
                    End If
                    If lMode = 1 Then
                        lDataGrid.Rows.Insert(mRow, rtnCnt)
                    End If

                    ' The grid is kept at no fewer than the original count plus the number of
                    ' results. In mode 2 this can leave blank rows at the end.
                    If lDataGrid.RowCount < mCnt + rtnCnt Then
                        lDataGrid.RowCount = mCnt + rtnCnt
                    End If
                    ' At least 30 columns are needed because the fixed copy below writes grid
                    ' columns 9 to 29.
                    If lDataGrid.ColumnCount < 30 Then lDataGrid.ColumnCount = 30

                    For mI = 0 To rtnCnt - 1
                        With lDataGrid.Rows(mRow + mI)
                            ' Columns 0 to lIdx-2 are reset to False when they are checkbox
                            ' columns. The column type is checked only on the first result row and
                            ' cached in mChkbox, which has indexes 0 to 10.
                            If lIdx >= 2 Then
                                For mJ = 0 To lIdx - 2
                                    If mI = 0 Then
                                        If InStr(1, lDataGrid.Columns(mJ).CellType.ToString, "DataGridViewCheckBoxCell", CompareMethod.Text) > 0 Then
                                            mChkbox(mJ) = 1
                                        End If
                                    End If
                                    If mChkbox(mJ) > 0 Then
                                        .Cells(mJ).Value = False
                                    End If
                                Next
                            End If
                            ' rtnSsp columns 1 to lLen go to grid columns lIdx-1 onward. For
                            ' example, lIdx 2 with lLen 6 fills grid columns 1 to 6.
                            For mJ = 1 To lLen
                                .Cells(mJ + lIdx - 2).Value = rtnSsp(mI, mJ)
                            Next
                            ' When lHead is positive, column lHead-1 gets vchiname with everything
                            ' up to and including the first occurrence of lName removed, plus one
                            ' following "/". For example, lName "A" and "A/B" give "B".
                            If lHead > 0 Then
                                If Len(lName) > 0 Then
                                    mStart = InStr(rtnSsp(mI, 9), lName, CompareMethod.Text)
                                    If mStart > 0 Then
                                        rtnSsp(mI, 9) = Mid(rtnSsp(mI, 9), mStart + mLen)
                                        If Mid(rtnSsp(mI, 9), 1, 1) = "/" Then
                                            rtnSsp(mI, 9) = Mid(rtnSsp(mI, 9), 2)
                                        End If
                                    End If
                                End If
                                .Cells(lHead - 1).Value = rtnSsp(mI, 9)
                            End If
                            ' This always runs after the lLen loop, so wherever the two ranges
                            ' overlap, rtnSsp columns 10 to 30 in grid columns 9 to 29 are what
                            ' remain.
                            For mJ = 10 To 30
                                .Cells(mJ - 1).Value = rtnSsp(mI, mJ)
                            Next
                        End With
                    Next

            End Select


            lDataGrid.readEnd2()

        End If
        Exit Sub
' Any runtime error in getField skips the failing statement and carries on.
L1:
        Resume Next

    End Sub
    Private Sub cmdQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQuery.Click
        queryData()
    End Sub
    ''' <summary>
    ''' Builds the stc07 query from the form's filters and passes it to fillGrid. Every clause is
    ''' added with a leading " and ", and the first "and" is cut off when the Where is attached.
    ''' </summary>
    Public Sub queryData()

        Dim mI As Integer
        Dim mStr As String
        Dim mSql As String
        Dim mXlate As String
        Dim mSec As Integer
        Dim mFld As Integer
        Dim mrecMax As Integer

        mFld = getValue(fkind.Text)

        mrecMax = getValue(recMax.Text)
        ' An empty or non-positive recMax falls back to 500 rows for the TOP limit.
        If mrecMax <= 0 Then mrecMax = 500
        selFlag = 1
        setDoevent()

        setMessage(8, "資料檔案開啟中, 請稍候!")

        mSql = ""
        mStr = "Select top (" + Format(mrecMax, "") + ") fldid, chiname,attr,codetype1,codetype2,codetype3,codetype4,codetype5,relfldid,optexpress,fldformat,chkfrom,chkto,autocompyy,"
        mStr = mStr + " codenm1,codenm2,codenm3,codenm4,codenm5,validyyf, validmmf,validyyt,validmmt,chiunit,descs  From stc07 with(nolock) "
        Select Case mFld
            ' Kind 1 only sets an upper bound on fldid. Kind 9 adds no fldid range here, so it
            ' covers every field.
            Case 1
                mSql = mSql + " and fldid <1999999999"
            Case 2
                mSql = mSql + " and fldid between 200000000 and 299999999 "
                ' Rows with clsid of 9000 or more are always kept alongside the chosen class. With
                ' no class chosen, sClsAssStr supplies the class clause instead.
                If Val(fclsid.Text) > 0 Then
                    mSql = mSql + " and (clsid >=9000 or clsid=" + Format(Val(fclsid.Text), "") + ") "
                Else
                    mSql = mSql + sClsAssStr
                End If
                If Val(getCmdAssign("CLSSQL")) > 0 Then
                    mSql = mSql + getDefSqlParse(1, " and ", "clsid", getCmdAssign("CLSSQL"))
                End If
                ' A report filter is turned into a fldid clause by SDA1010_M310_RptMap.
                If Len(Trim(frptid.Text)) > 0 Then mSql = mSql + SDA1010_M310_RptMap(ftypes.Text, frptid.Text)
                If sFldVld > 0 Then
                    mSql = mSql + " and (validyyt=0 or validyyt>=" + Format(sFldVld, "0") + ") "
                End If
                ' The type value is reduced modulo 255, so 300 becomes 45.
                If Val(ftypes.Text) > 0 Then
                    mSql = mSql + " and exists (select std07.fldid from std07 with(nolock) where std07.fldid=stc07.fldid "
                    mSql = mSql + " and type=" + Format(Val(ftypes.Text) Mod 255, "0") + ") "
                End If
                If Len(gIType) > 0 Then
                    mSql = mSql + " and exists (select std07.fldid from std07 with(nolock) where std07.fldid=stc07.fldid "
                    mSql = mSql + getDefSqlParse(1, " And ", "type", gIType) + ") "
                End If
            Case 3
                mSql = mSql + " and fldid between 300000000 and 399999999 "
                If Val(fclsid.Text) > 0 Then
                    mSql = mSql + " and (clsid>=9000 or clsid=" + Format(Val(fclsid.Text), "") + ") "
                End If
                If sFldVld > 0 Then
                    ' For kind 3, validity is checked through stc17.ymt against sFldVld times 100.
                    ' For example, sFldVld 112 is compared as 11200.
                    mXlate = " and exists (select * from stc17 where stc07.fldid=stc17.codetype and (ymt=0 or ymt>="
                    mSql = mSql + mXlate + Format(sFldVld * 100, "0") + ")) "
                End If

        End Select

        ' sSecMark 0 or 1 shows only expressmk 0, and 2 also allows expressmk 1. Any other value
        ' adds no expressmk filter.
        mSec = sSecMark
        Select Case mSec
            Case 0, 1
                mSql = mSql + " and expressmk=0 "
            Case 2
                mSql = mSql + " and expressmk<=1 "
        End Select


        ' Text in ffldid that does not parse as a number is used as a name search. For kind 3 it
        ' matches chiname or any stc09 name under that code type. Otherwise it matches chiname and
        ' codenm1 to codenm5, and kind 9 also checks stc09 names under each of the five code
        ' types.
        If getValue(ffldid.Text) = 0 And Len(Trim(ffldid.Text)) > 0 Then
            Dim sByCode As String
            sByCode = ""
            sByCode = getDefWordSql(" or ", "chiname", ffldid.Text)
            If mFld = 3 Then
                sByCode = sByCode + " or exists (select codetype from stc09 with(nolock) where codetype=stc07.fldid "
                sByCode = sByCode + getDefWordSql(" and ", "chiname", ffldid.Text) + ") "
            Else
                For mI = 1 To 5
                    sByCode = sByCode + getDefWordSql(" or ", "codenm" + Format(mI, ""), ffldid.Text)
                    If mFld = 9 Then
                        sByCode = sByCode + " or exists (select codetype from stc09 with(nolock) where codetype=stc07.codetype" + Format(mI, "") _
                            + getDefWordSql(" and ", "chiname", ffldid.Text) + ") "
                    End If
                Next
            End If
            If Len(sByCode) > 0 Then
                ' The first three characters of the joined alternatives are dropped, and the rest
                ' is wrapped in one parenthesised and-clause.
                mSql = mSql + " and (" + Mid(sByCode, 4) + ")"
            End If
        End If
        ' A numeric ffldid is passed to getDefSqlParse as a fldid condition instead of the name
        ' search.
        If getValue(ffldid.Text) > 0 Then
            mSql = mSql + getDefSqlParse(0, " and ", "fldid", ffldid.Text)
        End If
        If Val(fkinds.Text) > 0 Then
            mSql = mSql + " and kinds=" + setFormat(fkinds.Text, "0")
        End If
        ' Mid(Trim, 5) removes the leading "and ". For example, " and fldid between 200000000 and
        ' 299999999" becomes "fldid between 200000000 and 299999999".
        If Len(mSql) > 0 Then mStr += " Where " + Mid(Trim(mSql), 5)
        Select Case Val(fsortmk.Text)
            Case 1
                mStr = mStr + " order by clsid,fldid "
            Case 2
                mStr = mStr + " order by kinds,fldid "
            Case Else
                mStr = mStr + " order by fldid "
        End Select

        fillGrid(mStr)

    End Sub
    ''' <summary>
    ''' Clears dataGrid1 and loads one grid row per result row from table slot 60. It builds the
    ''' title, number and code columns and marks code names by the range of their code type. The
    ''' loop stops early when selFlag is set.
    ''' </summary>
    Public Sub fillGrid(ByVal lSql As String)
        On Error Resume Next

        Dim mStr As String
        Dim mI As Integer
        Dim mI2 As Integer
        Dim mSou As System.Data.DataTable
        Dim mSou1 As System.Data.DataTable
        Dim mrow As DataRow
        Dim mrow1 As DataRow
        Dim mType As Integer

        ' selFlag is 1 while the grid is cleared, then set to 0 so the loop below can tell a later
        ' interruption from the clear.
        selFlag = 1
        comGrid.gridClear(dataGrid1)
        selFlag = 0

        If tableOpen(1, 60, lSql, "stc07") <> 0 Then
            mSou = comDB.tableGetSource(60)
            dataGrid1.Enabled = False
            dataGrid1.RowCount = mSou.Rows.Count
            ' The row count plus 2 is used as the total for the progress display.
            Dim mCnt As Integer = dataGrid1.RowCount + 2
            Dim mStr2 As String
            mI = 0
            For Each mrow In mSou.Rows
                If mI >= dataGrid1.RowCount Then
                    Exit For
                End If
                With dataGrid1.Rows(mI)
                    .HeaderCell.Value = Format(mI + 1, "")
                    ' vchiname keeps the bare name. The title adds the unit in parentheses and,
                    ' when validMk is checked and validyyf is above 1, a validity span. For
                    ' example, 105/3 to 110/12 gives " (10503-11012)".
                    mStr2 = Trim(mrow("chiname"))
                    .Cells("vchiname").Value = mStr2
                    If Len(Trim(mrow("chiunit"))) > 0 Then
                        mStr2 += "(" + Trim(mrow("chiunit")) + ")"
                    End If
                    If validMk.Checked = True Then
                        If mrow("validyyf") > 1 Then
                            mStr2 += " (" + Format((mrow("validyyf") * 100 + mrow("validmmf")), "") + "-" + Format((mrow("validyyt") * 100 + mrow("validmmt")), "") + ")"
                        End If
                    End If
                    .Cells("vfldtitle").Value = mStr2
                    ' The number column is fldid modulo 100000000 with "00000" appended, so
                    ' 200001234 becomes "123400000".
                    .Cells("vfldnum").Value = Format(mrow("fldid") Mod 100000000, "") + "00000"
                    .Cells("vfldid").Value = mrow("fldid")
                    .Cells("vattr").Value = mrow("attr")
                    .Cells("vautocompyy").Value = mrow("autocompyy")
                    .Cells("vchkfrom").Value = mrow("chkfrom")
                    .Cells("vchkto").Value = mrow("chkto")
                    .Cells("vrelfldid").Value = Trim(mrow("relfldid"))
                    .Cells("vdescs").Value = Trim(mrow("descs"))
                    .Cells("vfldformat").Value = Trim(mrow("fldformat"))
                    For mI2 = 1 To 5
                        .Cells("vcodenm" + Format(mI2, "")).Value = Trim(mrow("codenm" + Format(mI2, "")))
                        .Cells("vcodetype" + Format(mI2, "")).Value = Trim(mrow("codetype" + Format(mI2, "")))
                        ' For fields in the cstMode.fldRangeF to fldRangeT range, each column's
                        ' marker depends on that column's code type. For any other field, column 1
                        ' gets the field's own id as its code type and the fixed total label, and
                        ' columns 2 to 5 get no marker.
                        Select Case mrow("fldid")
                            Case comCode.cstMode.fldRangeF To comCode.cstMode.fldRangeT
                                mType = mrow("codetype" + Format(mI2, ""))
                            Case Else
                                If mI2 = 1 Then
                                    mType = mrow("fldid")
                                    .Cells("vcodetype1").Value = mrow("fldid")
                                    .Cells("vcodenm1").Value = "合計"
                                Else
                                    mType = 0
                                End If
                        End Select
                        ' A code type in the 200000000 range gets a leading "*". A type in the
                        ' 300000000 range gets a trailing "*" only when it is not in
                        ' gCodeDSumList.
                        Select Case mType
                            Case 200000000 To 299999999
                                .Cells("vcodenm" + Format(mI2, "")).Value = "*" & .Cells("vcodenm" + Format(mI2, "")).Value
                            Case 300000000 To 399999999
                                If Len(gCodeDSumList) = 0 Then
                                    Dim mbSql As New System.Text.StringBuilder
                                    mStr = "select codetype  from stc09 where codemk=0 "
                                    If tableOpen(1, 62, mStr, "stc09") Then
                                        mSou1 = tableGetSource(62)
                                        For Each mrow1 In mSou1.Rows
                                            mbSql.Append("#").Append(Format(mrow1(0), "0")).Append("@")
                                        Next
                                    End If
                                    gCodeDSumList = mbSql.ToString
                                End If
                                If InStr(gCodeDSumList, "#" + Format(mType, "0") + "@") = 0 Then
                                    Select Case mType
                                        Case 200000000 To 299999999
                                            .Cells("vcodenm" + Format(mI2, "")).Value = "*" & .Cells("vcodenm" + Format(mI2, "")).Value
                                        Case Else
                                            .Cells("vcodenm" + Format(mI2, "")).Value = .Cells("vcodenm" + Format(mI2, "")).Value & "*"
                                    End Select
                                End If
                        End Select
                    Next
                End With
                mI = mI + 1
                dataGrid1.readBreak(1, mI, 20)
                If selFlag > 0 Then
                    Exit For
                End If
                setProgressGrid(mI, mCnt, dataGrid1, "表列資料讀取中， 請稍候!")
            Next
            setMessage(3, "資料查詢完成")
            ' RowCount is cut back to the rows actually filled, so an interrupted load leaves no
            ' empty rows.
            dataGrid1.RowCount = mI
            dataGrid1.autoHead()
            dataGrid1.Cursor = System.Windows.Forms.Cursors.Default
            dataGrid1.Enabled = True

        Else
            setMessage(5, "資料查詢不在範圍內")
        End If

    End Sub

    ''' <summary>
    ''' Turns a report filter into a fldid clause. It reads the distinct fldids in std07 for the
    ''' report, by rptid when the text is numeric and otherwise by rptname through std04, narrowed
    ''' by type modulo 128. Fewer than 100 ids give an IN list. More give a range from the first to
    ''' the last returned id. No rows or a failed query give " and fldid=0 ".
    ''' </summary>
    Public Function SDA1010_M310_RptMap(ByVal lType As String, ByVal lFunid As String) As String

        Dim mSql As String
        Dim mStr As String
        Dim mS As String
        Dim mrow As DataRow
        Dim mSou As System.Data.DataTable

        mS = ""
        mStr = ""
        If Len(Trim(lFunid)) = 0 Then GoTo L1
        mStr = ""
        If Val(lType) > 0 Then
            ' Modulo 128 folds larger type values, so 130 becomes 2.
            mStr = " and type=" + Format(Val(lType) Mod 128, "0")
        End If

        If getValue(lFunid) > 0 Then
            mStr = mStr + getDefSqlParse(1, "and", "rptid", lFunid)
        Else
            mStr = mStr + " and exists (select std04.rptid from std04 where std04.type=std07.type and std04.rptid=std07.rptid "
            mStr = mStr + getDefWordSql("and", "rptname", lFunid) + ") "
        End If
        ' Mid from position 5 drops the connector at the front of the collected conditions.
        mSql = "Select fldid from std07 where " + Mid(mStr, 5)
        mSql = mSql + " group by fldid "
        If tableOpen(1, 63, mSql, "std07") = 0 Then GoTo L2
        mSou = tableGetSource(63)
        mSql = ""
        If mSou.Rows.Count < 100 Then
            For Each mrow In mSou.Rows
                mSql = mSql + "," + Format(mrow("fldid"), "0")
            Next
            ' A length above 2 means at least one id was collected.
            If Len(mSql) > 2 Then
                mSql = " and fldid in (" + Mid(mSql, 2) + ") "
                GoTo L0
            End If
            mS = " and fldid=0 "
            GoTo L1
        End If
        ' Rows are not ordered here, so the range bounds are simply the first and last rows the
        ' query returned.
        mSql = mSql + " and fldid between " + Format(mSou.Rows(0).Item("fldid"), "0")
        mSql = mSql + " and " + Format(mSou.Rows(mSou.Rows.Count - 1).Item("fldid"), "0")
L0:
        mS = mSql
        GoTo L1
L2:
        mS = " and fldid=0 "
L1:
        Return mS

    End Function

    ''' <summary>
    ''' Loads report names only while the list is empty, since ftypes_Leave empties it when the type
    ''' changes. It reads up to 300 distinct names, filtered by type and class. Parentheses in each
    ''' name are replaced with "%" before the name is added.
    ''' </summary>
    Private Sub frptid_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles frptid.DropDown

        On Error Resume Next
        Dim mStr As String
        Dim mS As String
        Dim mrow As DataRow
        Dim mSou As System.Data.DataTable

        If frptid.Items.Count = 0 Then

            mStr = "select top 300 rptname from std04 where type>0 and rptname is not null "
            If Val(ftypes.Text) > 0 Then
                mStr = mStr + " and type=" + setFormat(ftypes.Text, "0")
            End If
            If Val(fclsid.Text) > 0 Then
                mStr = mStr + " and clsid=" + setFormat(fclsid.Text, "0")
            End If
            mStr = mStr + " group by rptname order by rptname"
            tableOpen(1, 62, mStr, "std04")
            mSou = comDB.tableGetSource(62)
            For Each mrow In mSou.Rows
                mS = Replace(Trim(mrow("rptname")), "(", "%")
                mS = Replace(mS, ")", "%")
                frptid.Items.Add(mS)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Only a changed numeric type clears the cached report list.
    ''' </summary>
    Private Sub ftypes_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ftypes.Leave
        If curTypes <> getValue(ftypes.Text) Then
            curTypes = getValue(ftypes.Text)
            frptid.Items.Clear()
        End If
    End Sub
    Private Sub cmdReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReturn.Click
        getSelectData()
    End Sub
    ''' <summary>
    ''' Setting rtnCnt to 0 makes getField write nothing after the dialog returns.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        rtnCnt = 0
        Me.Hide()
    End Sub
    Private Sub cmdRel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRel.Click
        SDA1010_M300_SetRelDynaset()
    End Sub

    ''' <summary>
    ''' When auto-parse is off, or the clicked column has no code type, only the clicked cell is
    ''' toggled. Otherwise every cell from the clicked row down that has the same code type and code
    ''' value is toggled. The walk goes from the bottom up, so rows inserted by one expansion do not
    ''' shift rows still to be visited. The first visible cell is restored at the end so the view
    ''' stays put.
    ''' </summary>
    Private Sub SDA1010_M300_ParseCode(ByVal lRow As Integer, ByVal lCol As Integer)

        Dim mS As String
        Dim mX As Integer
        Dim mY As Integer
        Dim mZ As Integer
        Dim mI As Integer
        Dim mFirst As DataGridViewCell

        On Error Resume Next
        ' Assigning the Boolean to an Integer stores -1 when the box is checked.
        gParseLevel = fParseLevel.Checked
        mFirst = dataGrid1.FirstDisplayedCell
        dataGrid1.ClearSelection()
        If fautoParse.Checked = False Then
            Call setFieldParsing(dataGrid1, lRow, lCol)
            GoTo L0
        End If

        mX = Val(dataGrid1.Rows(lRow).Cells("vcodetype" + Format(lCol, "")).Value)
        If mX = 0 Then
            Call setFieldParsing(dataGrid1, lRow, lCol)
            GoTo L0
        End If
        ' While gParseShowMark is 1, setFieldParsing does not show its "no data" message. It is
        ' reset to 0 on reaching the clicked row, so only that row can report it.
        gParseShowMark = 1
        mS = dataGrid1.Rows(lRow).Cells("vcodeval" + Format(lCol, "")).Value
        mZ = dataGrid1.RowCount
        For mY = mZ To lRow Step -1
            If mY = lRow Then
                gParseShowMark = 0
            End If
            For mI = 1 To 5
                If mX = Val(dataGrid1.Rows(mY).Cells("vcodetype" + Format(mI, "")).Value) Then
                    If mS = dataGrid1.Rows(mY).Cells("vcodeval" + Format(mI, "")).Value Then

                        Call setFieldParsing(dataGrid1, mY, mI)
                    End If
                End If
            Next
        Next
L0:
        dataGrid1.FirstDisplayedCell = mFirst
        gParseShowMark = 0
    End Sub
    ''' <summary>
    ''' Toggles one code cell. If the next row has the same field and a deeper level in this column,
    ''' the cell is expanded, so those deeper rows are removed. Otherwise the child codes are
    ''' queried and, for each code returned, a copy of the row block that belongs to the clicked row
    ''' is inserted after it, with the child code set in the clicked column.
    ''' </summary>
    Public Sub setFieldParsing(ByRef lDataGrid As DataGridView, ByVal lRow As Integer, ByVal lCol As Integer)

        Dim mI As Integer
        Dim mJ As Integer
        Dim mCnt As Integer
        Dim mX3 As Integer
        Dim mX4 As Integer
        Dim mX5 As Integer
        Dim mX6 As Integer
        Dim mI3 As Integer
        Dim mI4 As Integer = 0
        Dim mAry(,) As String
        Dim mAry1(5) As Integer
        Dim mS As String
        Dim mSou As System.Data.DataTable
        Dim mrow As DataRow
        Dim mStr As String
        Dim mX As Integer
        Dim mX2 As Integer
        Dim mCode As String
        Dim mfldId As Integer
        Dim mLvl As String
        Dim mLvlSet As String
        Dim mChiLvl As Integer
        Dim mS1 As String
        Dim mS2 As String
        Dim mTerm As String
        Dim mDesc As String
        Dim mRead1 As String
        Dim mI1 As Integer
        Dim mCol1 As Color
        Dim mCol0 As Color

        On Error GoTo L1
        gParseAll = fParseAll.Checked
        Call lDataGrid.setHeadAttr(1)
        With lDataGrid
            selFlag = 1
            setDoevent()
            mRead1 = " "
            ' Builds the stc09 showmk filter that the child-code queries append. It always allows
            ' showmk 0, plus any codes from the codekind command assignment.
            gC09CodeSubSql = " and (stc09.showmk=0 " + Trim(getDefSqlParse(1, "or", "stc09.showmk", getCmdAssign("codekind"))) + ") "

            mS = lDataGrid.Rows(lRow).Cells("vcodenm" + Format(lCol, "")).Value
            mX = Val(lDataGrid.Rows(lRow).Cells("vcodetype" + Format(lCol, "")).Value)
            mI = Val(lDataGrid.Rows(lRow).Cells("vcodeval" + Format(lCol, "")).Value)
            mTerm = Trim(lDataGrid.Rows(lRow).Cells("vcodeterm" + Format(lCol, "")).Value)
            ' The cell's code level decides the indent, as that many full-width spaces, and the
            ' colour set used for child codes. Level 3 and above share defCol3.
            mI1 = Val(lDataGrid.Rows(lRow).Cells("vcodelvl" + Format(lCol, "")).Value)
            If mI1 > 0 Then
                mS2 = Mid("　　　　　　　　", 1, mI1)

            End If
            mS1 = mS2 + gPrePlus
            If Len(mS2) > 0 Then
                mS1 = Mid(mS1, 2)
            End If
            Select Case mI1
                Case 0
                    mCol1 = defCol0.ForeColor
                    mCol0 = defCol0.BackColor
                Case 1
                    mCol1 = defCol1.ForeColor
                    mCol0 = defCol1.BackColor
                Case 2
                    mCol1 = defCol2.ForeColor
                    mCol0 = defCol2.BackColor
                Case Else
                    mCol1 = defCol3.ForeColor
                    mCol0 = defCol3.BackColor
            End Select

            ' The cell is left alone when it has no code type, or when it sits below the top level
            ' and has no term. A term is written only for codes that have children.
            If mX = 0 Or (mI1 > 0 And Len(mTerm) = 0) Then
                Exit Sub
            End If
            .Enabled = False
            mX5 = Val(lDataGrid.Rows(lRow).Cells("vfldid").Value)
            If lDataGrid.RowCount > lRow + 1 Then
                mX3 = Val(lDataGrid.Rows(lRow + 1).Cells("vfldid").Value)
                mI3 = Val(lDataGrid.Rows(lRow + 1).Cells("vcodelvl" + Format(lCol, "")).Value)
                If mX5 = mX3 And mI3 > mI1 Then
                    mRead1 = "N"

                End If
            End If
            Select Case mRead1
                Case "N"
                    setMessage(2, "資料回復中!")

                    lDataGrid.Rows(lRow).Cells("vcodenm" + Format(lCol, "")).Value = getReplace(lDataGrid.Rows(lRow).Cells("vcodenm" + Format(lCol, "")).Value, gPreMin, gPrePlus)
                    mX4 = lRow
                    ' Each removal shifts the next row up into position lRow+1, so the loop keeps
                    ' checking that same index. It stops at the first row that belongs to another
                    ' field or is not deeper.
                    For mJ = lRow + 1 To lDataGrid.RowCount - 1
                        mX3 = Val(lDataGrid.Rows(lRow + 1).Cells("vfldid").Value)
                        mI3 = Val(lDataGrid.Rows(lRow + 1).Cells("vcodelvl" + Format(lCol, "")).Value)
                        If mX5 = mX3 And mI1 < mI3 Then
                            lDataGrid.Rows.RemoveAt(lRow + 1)
                        Else
                            Exit For
                        End If
                    Next

                Case Else
                    mCnt = 0
                    setMessage(2, "資料展開中!")
                    lDataGrid.Rows(lRow).Cells("vcodenm" + Format(lCol, "")).Value = getReplace(lDataGrid.Rows(lRow).Cells("vcodenm" + Format(lCol, "")).Value, gPrePlus, gPreMin)
                    mX4 = lRow
                    mX2 = lRow
                    ' Stores the clicked row's level in each code column, with -1 for columns
                    ' whose level is empty, so empty columns are ignored when comparing rows.
                    For mI3 = 1 To 5
                        mAry1(mI3) = Val(lDataGrid.Rows(lRow).Cells("vcodelvl" + Format(mI3, "")).Value)
                        If Len(Trim(lDataGrid.Rows(lRow).Cells("vcodelvl" + Format(mI3, "")).Value)) = 0 Then
                            mAry1(mI3) = -1
                        End If
                    Next
                    mJ = lDataGrid.RowCount - 1
                    ' Scans forward over rows of the same field at the same level in this column
                    ' to find mJ, the end of the candidate block. A row that is shallower than the
                    ' clicked row in any other column also ends it.
                    For mI = lRow + 1 To lDataGrid.RowCount - 1
                        mX3 = Val(lDataGrid.Rows(mI).Cells("vfldid").Value)
                        mI4 = Val(lDataGrid.Rows(mI).Cells("vcodelvl" + Format(lCol, "")).Value)
                        If mX5 = mX3 And mI4 = mI1 Then
                        Else
                            mJ = mI - 1
                            Exit For
                        End If
                        mCnt = 0
                        For mI3 = 1 To 5
                            If mI3 <> lCol Then
                                If mAry1(mI3) >= 0 And mAry1(mI3) > Val(lDataGrid.Rows(mI).Cells("vcodelvl" + Format(mI3, "")).Value) Then
                                    mJ = mI - 1
                                    Exit For
                                End If
                            End If
                        Next
                    Next
                    mX2 = mJ

                    ' mX2 becomes the last row that is still deeper than the clicked row in some
                    ' other column. Those rows are the clicked row's expansions in other columns
                    ' and must be copied along with it.
                    For mI = lRow + 1 To mJ
                        mCnt = 0
                        For mI3 = 1 To 5
                            If mI3 <> lCol Then
                                If mAry1(mI3) >= 0 And mAry1(mI3) < Val(lDataGrid.Rows(mI).Cells("vcodelvl" + Format(mI3, "")).Value) Then
                                    mCnt = 1
                                    Exit For
                                End If
                            End If
                        Next
                        If mCnt = 0 Then
                            mX2 = mI - 1
                            Exit For
                        End If
                    Next
                    ' If no such rows exist, the block is the clicked row alone and copies go
                    ' straight after it. Otherwise the block is rows lRow+1 to mX2 and copies go
                    ' after mX2. The loop below recounts mCnt to the number of rows actually
                    ' copied.
                    If lRow = mX2 Then
                        mX4 = lRow
                        mX2 = lRow
                        mX6 = lRow
                        mCnt = 1
                    Else
                        mCnt = mX2 - mX4 + 1
                        mX4 = lRow + 1
                        mX6 = mX2
                    End If
                    ReDim mAry(mCnt, 50)
                    mCnt = 0
                    For mI = mX4 To mX2
                        For mJ = 0 To lDataGrid.ColumnCount - 1
                            mAry(mCnt, mJ) = lDataGrid.Rows(mI).Cells(mJ).Value

                        Next
                        mCnt = mCnt + 1
                    Next
                    ' When the last level read in the scan is negative and fParseLevel is set, the
                    ' term becomes -1, which leads to the same codepar<=1 filter as having no
                    ' term.
                    If mI4 < 0 Then
                        If gParseLevel Then
                            mTerm = "-1"
                        End If
                    End If
                    ' With fParseAll set, or for a field in the 300000000 range, every code of
                    ' this type is read from stc19 and stc09. A field in the 200000000 range reads
                    ' only the codes linked to that field through stc17. Any other field inserts
                    ' nothing.
                    If gParseAll Or (mX5 >= 300000000 And mX5 <= 399999999) Then
                        ' ymf and ymt are fixed at 0 in this query, so no validity span is added
                        ' to these names below.
                        mS = "select stc19.codemk as codemk1, stc19.codenm as chiname1, codeseq,codesub ,stc09.descs,codelvl,0  ymf, 0  ymt,codepar from stc19,stc09 where stc19.codetype = " + Format(mX, "0")
                        mS = mS + " and stc19.codetype=stc09.codetype and stc19.codemk=stc09.codemk" + gC09CodeSubSql
                        If sFldVld > 0 Then
                            mS = mS + " and exists (select * from stc17 where stc09.codetype=stc17.codetype and stc09.codemk=stc17.codemk and (ymt=0 or  ymt>=" + Format(sFldVld * 100, "0") + ")) "
                        End If
                        ' A positive term reads the children whose codepar equals it. Without one,
                        ' codes with codepar 0 or 1 are read.
                        If Val(mTerm) > 0 Then
                            mS = mS + " and codepar=" + Format(Val(mTerm), "0")
                        Else
                            mS = mS + " and codepar<=1 "
                        End If
                        mS = mS + " order by codeseq "
                    Else
                        Select Case mX5
                            Case 200000000 To 299999999
                                mS = "select stc19.codemk as codemk1, stc19.codenm as chiname1,codeseq,codesub,ymf,ymt,stc09.descs,codelvl,codepar from stc17,stc19,stc09"
                                mS = mS + " where stc17.codetype=stc19.codetype and stc17.codemk=stc19.codemk"
                                mS = mS + " and stc17.codetype=stc09.codetype and stc17.codemk=stc09.codemk" + gC09CodeSubSql
                                mS = mS + " and stc17.codetype = " + Format(mX, "0")
                                mS = mS + " and stc17.fldid=" + Format(mX5, "0")
                                If sFldVld > 0 Then
                                    mS = mS + " and  ( stc17.ymt=0 or stc17.ymt>=" + Format(sFldVld * 100, "0") + ") "
                                End If
                                If Val(mTerm) > 0 Then
                                    mS = mS + " and codepar=" + Format(Val(mTerm), "0")
                                Else
                                    mS = mS + " and codepar<=1 "
                                End If
                                mS = mS + " order by codeseq"
                            Case Else
                                GoTo L0
                        End Select
                    End If

                    ' The name mode comes from chiLevel, but kind 3 always uses 1, which replaces
                    ' vchiname with the code name.
                    mChiLvl = Val(chiLevel.Text)
                    If Val(fkind.Text) = 3 Then
                        mChiLvl = 1
                    End If

                    If tableOpen(1, 33, mS, "") Then
                        mSou = comDB.tableGetSource(33)
                        mX4 = lRow
                        mI3 = 0

                        For Each mrow In mSou.Rows
                            mJ = 1
                            ' When fParseAll is off, once a top-level row with code 0 has been
                            ' seen, later top-level rows with positive codes are skipped. Rows
                            ' before it are kept.
                            If Not fParseAll.Checked Then
                                If mrow("codepar") = 0 Then
                                    If mrow("codemk1") = 0 Then
                                        mI3 = 1
                                    End If
                                    If mrow("codemk1") > 0 And mI3 = 1 Then
                                        mJ = 0
                                    End If
                                End If
                            End If

                            If mJ > 0 Then
                                mCode = ""
                                mDesc = ""
                                mfldId = mrow("codemk1")
                                mStr = RTrim(mrow("chiname1"))
                                ' The display text is the indent, the code and "-" followed by the
                                ' name. mLvlSet is the same text with ⊕ in front, used for codes
                                ' that have children.
                                mLvl = mS2 + Format(mfldId, "0") + "-" + mStr
                                mLvlSet = mS2 + gPrePlus + Format(mfldId, "0") + "-" + mStr
                                If mrow("ymf") > 10 Then
                                    mLvl = mLvl + "  (" + Format(mrow("ymf"), "") + "-" + Format(mrow("ymt"), "") + ")"
                                End If
                                ' A code with children stores its codeseq as the new row's term,
                                ' so expanding that row later asks for codepar equal to codeseq.
                                If mrow("codesub") > 0 Then
                                    mCode = Format(mrow("codeseq"), "")
                                End If
                                mDesc = Trim(mrow("descs"))
                                ' Inserts mCnt copies of the clicked row after mX6 and then
                                ' overwrites each copy with the saved block. For example, a
                                ' single-row block with three child codes fills rows lRow+1 to
                                ' lRow+3.
                                lDataGrid.Rows.InsertCopies(mX4, mX6 + 1, mCnt)
                                For mI4 = 0 To mCnt - 1
                                    With lDataGrid.Rows(mX6 + mI4 + 1)
                                        For mJ = 0 To lDataGrid.ColumnCount - 1
                                            .Cells(mJ).Value = mAry(mI4, mJ)
                                        Next
                                        If mChiLvl = 0 Then
                                            .Cells("vchiname").Value = .Cells("vchiname").Value & " / " + mStr

                                        ElseIf mChiLvl = 1 Then
                                            .Cells("vchiname").Value = mStr
                                        Else
                                            mS1 = .Cells("vfldtitle").Value
                                            If InStr(mS1, "/") > 0 Then
                                                mS1 = Mid(mS1, 1, InStr(mS1, "/") - 1)
                                            End If
                                            If InStr(mS1, "(") > 0 Then
                                                mS1 = Mid(mS1, 1, InStr(mS1, "(") - 1)
                                            End If
                                            mS1 = Trim(mS1)
                                            mS1 = getReplace(.Cells("vchiname").Value, mS1, "")
                                            mS1 = Trim(mS1)
                                            If Mid(mS1, 1, 1) = "/" Then
                                                mS1 = Trim(Mid(mS1, 2))
                                            End If
                                            If Len(mS1) > 0 Then
                                                mS1 = mS1 + "/"
                                            End If
                                            .Cells("vchiname").Value = mS1 + mStr
                                        End If
                                        .Cells("vcodenm" + Format(lCol, "")).Value = mLvl
                                        .Cells("vcodeval" + Format(lCol, "")).Value = mfldId
                                        .Cells("vcodeterm" + Format(lCol, "")).Value = mCode
                                        .Cells("vcodelvl" + Format(lCol, "")).Value = mrow("codelvl")
                                        If Len(mDesc) > 0 Then
                                            ' A description is appended after "＊" only when vdescs
                                            ' does not already contain it.
                                            If InStr(.Cells("vdescs").Value, mDesc) = 0 Then
                                                .Cells("vdescs").Value = .Cells("vdescs").Value & "＊" + mDesc
                                            End If
                                        End If
                                        .Cells("vcodenm" + Format(lCol, "")).Style.ForeColor = mCol1

                                        ' Codes with children get the level colour, or SkyBlue
                                        ' when codelvl is 1 or less or ends in 9. Codes without
                                        ' children are shown red on ivory.
                                        If mrow("codesub") > 0 Then
                                            .Cells("vcodenm" + Format(lCol, "")).Value = mLvlSet
                                            .Cells("vcodenm" + Format(lCol, "")).Style.BackColor = mCol0
                                            If mrow("codelvl") <= 1 Or mrow("codelvl") Mod 10 = 9 Then
                                                .Cells("vcodenm" + Format(lCol, "")).Style.BackColor = Color.SkyBlue
                                            End If
                                        Else
                                            .Cells("vcodenm" + Format(lCol, "")).Style.ForeColor = Color.Red
                                            .Cells("vcodenm" + Format(lCol, "")).Style.BackColor = Color.Ivory
                                        End If

                                    End With
                                Next
                                mX6 = mX6 + mCnt
                            End If
                        Next
                    Else
                        If mX > 0 And gParseShowMark = 0 Then
                            sysStdMsg("E000", "該複分類無統計資料!")
                        End If
                    End If

            End Select
L0:
            Call lDataGrid.autoHead()
            .Enabled = True
            setMessage(3, "資料處理完成 !")
        End With
        Exit Sub
' Errors here are shown in a message box and then skipped, so the grid is still re-enabled at L0.
L1:
        MsgBox(Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Collects related field ids for the selected rows and reloads the grid with them. Fields in
    ''' the 200000000 range read relfldid as consecutive 10-character slices. Other fields look up
    ''' every stc07 field that uses them as one of its five code types. The reload has no row limit
    ''' but uses the same expressmk rule as queryData.
    ''' </summary>
    Private Sub SDA1010_M300_SetRelDynaset()

        Dim mI As Integer
        Dim mJ As Integer
        Dim mS As String
        Dim mSou As System.Data.DataTable
        Dim mrow As DataRow
        Dim mY As Integer
        Dim mt1 As Integer = 0
        Dim mt2 As Integer = 0
        Dim mAry As String = ""
        Dim mStr As String

        rowAry = comGrid.gridGetSelect(dataGrid1)
        For mI = 0 To rowAry.maxRow - 1
            With dataGrid1.Rows(rowAry.row(mI))
                Select Case Val(.Cells("vfldid").Value)
                    Case 200000000 To 299999999
                        mS = Trim(.Cells("vrelfldid").Value)
                        ' relfldid is read in 10-character steps, and slices that parse to zero
                        ' are skipped.
                        For mJ = 1 To Len(mS) Step 10
                            mY = Val(Mid(mS, mJ, 10))
                            If mY > 0 Then
                                mAry = mAry + "," + Mid(mS, mJ, 10)
                                If mt1 = 0 Or mt1 > mY Then
                                    mt1 = mY
                                End If
                                If mt2 < mY Then
                                    mt2 = mY
                                End If
                            End If
                        Next
                    Case Else
                        mY = Val(.Cells("vfldid").Value)
                        mStr = "select fldid from stc07 where codetype1=" + Format(mY, "0")
                        mStr = mStr + " or codetype2=" + Format(mY, "0")
                        mStr = mStr + " or codetype3=" + Format(mY, "0")
                        mStr = mStr + " or codetype4=" + Format(mY, "0")
                        mStr = mStr + " or codetype5=" + Format(mY, "0")
                        mStr = mStr + " group by fldid order by fldid "
                        ' If this lookup fails, only this row is skipped. The other selected rows
                        ' are still processed.
                        If tableOpen(1, 63, mStr, "stc07") = 0 Then GoTo L0
                        mSou = comDB.tableGetSource(63)
                        For Each mrow In mSou.Rows
                            ' An id is skipped when its text already appears anywhere in the list.
                            If InStr(mAry, Format(mrow("fldid"), "0")) = 0 Then
                                mAry = mAry + "," + Format(mrow("fldid"), "0")
                            End If
                        Next
                End Select
L0:
            End With
        Next

        If Len(mAry) > 0 Then
            mS = "Select fldid, chiname,attr,codetype1,codetype2,codetype3,codetype4,codetype5,relfldid,optexpress,fldformat,chkfrom,chkto,autocompyy,"
            mS = mS + " codenm1,codenm2,codenm3,codenm4,codenm5,validyyf, validmmf,validyyt,validmmt,chiunit,descs  From stc07 "
            mS = mS + " where fldid in (" + Mid(mAry, 2) + ")"
            Select Case sSecMark
                Case 0, 1

                    mS = mS + " and expressmk=0 "
                Case 2
                    mS = mS + " and expressmk<=1 "
            End Select

            mS = mS + " order by fldid"
            fillGrid(mS)
        Else
            setMessage(5, "沒有關聯資料 !")
        End If

    End Sub

    ''' <summary>
    ''' Clears only the four text filters. Kind, sort order and class are not touched by fkinds.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        frptid.Text = ""
        ffldid.Text = ""
        fclsid.Text = ""
        ftypes.Text = ""
    End Sub

    ''' <summary>
    ''' Once the dialog is ready, unchecking freQuery empties ffldid, so a list that getField preset
    ''' no longer filters queries.
    ''' </summary>
    Private Sub freQuery_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles freQuery.CheckedChanged
        If gLoadMark > 1 And Not freQuery.Checked Then
            ffldid.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' One handler serves five combos. Tag holds the text last queried, so picking the same value
    ''' again does not query twice.
    ''' </summary>
    Private Sub fclsid_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles fclsid.SelectedIndexChanged, ftypes.SelectedIndexChanged, fkind.SelectedIndexChanged, fkinds.SelectedIndexChanged, fsortmk.SelectedIndexChanged
        If gLoadMark > 1 And sender.text <> sender.tag Then
            sender.tag = sender.text
            queryData()
        End If
    End Sub

    ''' <summary>
    ''' The two text filters query again only when they lose focus with text that differs from what
    ''' was last queried.
    ''' </summary>
    Private Sub frptid_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles frptid.LostFocus, ffldid.LostFocus
        If gLoadMark > 1 And sender.text <> sender.tag Then
            sender.tag = sender.text
            queryData()
        End If
    End Sub

    ''' <summary>
    ''' Checking validMk sets sFldVld to 0, which removes every validity filter in queryData and
    ''' setFieldParsing. fillGrid also shows the validity spans then. Unchecking restores
    ''' sFldVldPrv.
    ''' </summary>
    Private Sub validMk_CheckedChanged(sender As Object, e As EventArgs) Handles validMk.CheckedChanged
        If validMk.Checked Then
            sFldVld = 0
        Else
            sFldVld = sFldVldPrv
        End If
    End Sub
End Class
