' Lists rows of table std17 for the current defType (and defFunid when set) in dataGrid1, and lets
' the user add, edit or delete one record whose Excel content is kept in column content1. Every
' button ends in CmdProcess: tab 0 modes query or prepare a record on the second tab and store the
' mode in curStatus, and tab 1 mode 0 then saves according to that curStatus. fileToForm loads a
' row through the WHERE clause kept in the grid's hidden key cell and writes its content to a
' randomly named local file; formToFile copies the fields and that file back into curData before
' tableInsert or tableUpdate. rowAry holds the selected grid rows for previous/next stepping, and
' curVal holds default field values copied by setDefault and used by newForm.
Option Compare Text

Imports Microsoft.Office.Interop

Imports Spire.Xls

Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

    Private Sub comExcel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call clearDefault()
    End Sub

    Private Sub cmdQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQuery.Click
        ' Mode 0 on tab 0 only runs the query, but it also sets curStatus to 0.
        Call CmdProcess(0, 0, "查詢")
    End Sub

    Private Sub cmdExe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExe.Click
        ' Tab 1 mode 0 saves; which action runs depends on the curStatus left by the add, update
        ' or delete command (4, 5 or 6), and any other status does nothing.
        Call CmdProcess(1, 0, "儲存")
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Call CmdProcess(0, 4, "新增")
    End Sub

    Private Sub cmdUpd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpd.Click
        Call CmdProcess(0, 5, "儲存")
    End Sub

    Private Sub CmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdDel.Click
        Call CmdProcess(0, 6, "刪除")
    End Sub

    Private Sub CmdPrvTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPrvTab.Click
        Call CmdProcess(1, 10, "查詢")
    End Sub

    Private Sub cmdPrv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrv.Click
        ' getConfirm returns 0 when the user cancels leaving pending edits; in delete mode it
        ' always returns -1.
        If getConfirm() = 0 Then
            Exit Sub
        End If

        ' movePrevious returns 0 when there is no earlier selected row, and the form is then left
        ' unchanged.
        If rowAry.movePrevious = 0 Then
           Exit Sub
        End If

        Call fileToForm()

    End Sub


    Private Sub CmdNxt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdNxt.Click
        If getConfirm() = 0 Then
            Exit Sub
        End If

        If rowAry.moveNext() = 0 Then
            Exit Sub
        End If

        Call fileToForm()

    End Sub

    Private Sub CmdCls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCls.Click
        Call clearDefault()
    End Sub

    Private Sub CmdSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSet.Click
        Call setDefault()
    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        ' Hide keeps the form instance and its fields for the next time it is shown.
        Call closeLink(9)
        Me.Hide()
    End Sub

    Private Sub DataGrid1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dataGrid1.CellDoubleClick
        ' A double click opens the selected row in mode 5, like cmdUpd, and only the button
        ' caption differs.
        Call CmdProcess(0, 5, "修改")
    End Sub

    Private Sub xlsFilePath_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xlsFilePath.DoubleClick
        Call open(xlsFilePath.Text)
    End Sub

    Private Sub cmdXls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdXls.Click
        Call open(xlsFilePath.Text)
    End Sub


    Private Sub CmdProcess(ByVal lTab As Integer, ByVal lMode As Integer, ByVal lStatusMark As String)

        ' The save button starts disabled for every command and is enabled again only by
        ' fileToForm, newForm or the tab 1 save path.
        cmdExe.Enabled = False

        ' Created on first use so navigation and saving do not meet Nothing before any query has
        ' run.
        If rowAry Is Nothing Then
            rowAry = New selRowCls
        End If

        If lTab = 0 Then
            ' curStatus is recorded for every tab 0 mode and is later read by the tab 1 save and
            ' by getConfirm.
            curStatus = lMode
            If lMode = 0 Then
                Call readQueryData()
                Exit Sub
            ElseIf lMode = 5 Or lMode = 6 Then
                ' rowAry is replaced by the grid's current selection; a negative curRow means
                ' nothing is selected, for example before any query.
                rowAry = gridGetSelect(dataGrid1)
                If rowAry.curRow >= 0 Then
                    ' fileToForm returns 0 for a blanked key or a missing row, and the list tab
                    ' then stays active.
                    If fileToForm() = 0 Then
                        Exit Sub
                    End If
                    cmdExe.Text = lStatusMark
                    TabControl1.SelectTab(1)
                Else
                    errmsg.Text = "請先查詢資料"
                    Exit Sub
                End If
            ElseIf lMode = 4 Then
                comForm.initForm(1)
                cmdExe.Text = "新增"
                Call newForm()
                TabControl1.SelectTab(1)
            End If

        ElseIf lTab = 1 Then
            If lMode = 0 Then    ' check data  
                ' checkMode switches on the required-field checks in checktData; without it every
                ' check passes.
                comForm.checkMode = True
                cmdExe.Enabled = True
                If curStatus = 4 Then
                    Call insertData()
                ElseIf curStatus = 5 Then
                    Call updateData()
                ElseIf curStatus = 6 Then
                    Call deleteData()
                End If
            ElseIf lMode = 10 Then
                If getConfirm() = 0 Then
                    Exit Sub
                End If
                TabControl1.SelectTab(0)
            End If
        End If

    End Sub


    Function getConfirm() As Integer
        ' Delete mode edits no fields, so leaving it never asks for confirmation.
        If curStatus = 6 Then
            Return -1
        End If

        Return comForm.getConfirmExit()
    End Function

    Sub setVisible(ByVal lVisible As Integer)
        ' Visibility is switched only in the interop mode (xlsSpireMk 0) and only after apExcel
        ' exists; any nonzero lVisible shows it.
        If xlsSpireMk = 0 AndAlso Not IsNothing(apExcel) Then
            apExcel.Application.Visible = (lVisible <> 0)
        End If
    End Sub


    Private Function readQueryData() As Integer
        Dim sql As String
        Dim ix As Integer

        cmdExe.Enabled = False
        errmsg.Text = "資料查詢中, 請稍候!"
        ' types is always filtered; funid is added only when defFunid is non-empty, with quotes
        ' doubled, and fileid and cname filters come from the two helper calls.
        sql = "select types,funid,fileid,cname,descs,clsid,wrkid,trsdt,trstime,trsuserid,filetype" _
            & " from std17 with (nolock) where types=" & Format(defType, "0")
        If Len(defFunid) > 0 Then sql = sql & " and funid='" & Replace(defFunid, "'", "''") & "' "
        sql = sql & getDefSqlParse(11, " and ", "fileid", ffileid.Text) _
            & getDefWordSql(" and", "cname", fcname.Text)
        sql = sql & " order by fileid,cname"
        ' Rows go into table slot 75, which tableGetSource(75) reads back below.
        Call tableOpen(1, 75, sql, "std17")
        Call gridClear(dataGrid1)
        sIntFlag = ""

        With dataGrid1
            ' The grid is emptied first so no old rows remain when the query finds nothing.
            .RowCount = 0
        End With

        Dim dTable As DataTable = tableGetSource(75)
        Dim rowCount As Integer = dTable.Rows.Count
        ix = 0
        If rowCount > 0 Then
            With dataGrid1
                .readBegin()
                ' RowCount is set once to the table size and fillGrid fills rows by index, so 3
                ' results fill rows 0 to 2.
                .RowCount = rowCount
                For Each rowD As DataRow In dTable.Rows
                    Call fillGrid(ix, rowD)
                    ix = ix + 1
                Next
                errmsg.Text = "資料查詢完成"
                .readEnd()
            End With
            ' True becomes -1 and False 0 in the Integer result.
            Return True
        Else
            errmsg.Text = "資料查詢不在範圍內"
            Return False
        End If

    End Function


    Private Sub fillGrid(ByVal lIdx As Integer, ByVal lrow As DataRow)

        On Error Resume Next

        ' A negative index shrinks the grid to one row and fills row 0.
        If lIdx < 0 Then
            dataGrid1.RowCount = 1
            lIdx = 0
        End If

        With dataGrid1.Rows(lIdx)
            .Cells("vfileid").Value = RTrim(lrow("fileid"))
            .Cells("vcname").Value = RTrim(lrow("cname"))
            .Cells("vdescs").Value = RTrim(lrow("descs"))
            .Cells("vtrsdt").Value = setDateFormat(lrow("trsdt"))
            .Cells("vtrstime").Value = setTimeFormat(lrow("trstime"))
            .Cells("vfiletype").Value = Format(lrow("filetype"), "")
            ' The key cell holds the WHERE clause used later by fileToForm, updateData and
            ' deleteData.
            .Cells("key").Value = getKeyWhere(0, "std17", lrow)
        End With


    End Sub

    Shared Sub setXlsCombo(ByVal lType As Integer, ByRef lCombo As System.Windows.Forms.ComboBox)
        Call setXlsCombo(lType, 0, lCombo)
    End Sub

    Shared Sub setXlsCombo(ByVal lType As Integer, ByVal lKind As Integer, ByRef lCombo As System.Windows.Forms.ComboBox)
        Dim sql As String
        Dim dTable As DataTable
        Dim dRow As DataRow

        ' Any nonzero lKind appends to the existing items, so calls for several types can fill one
        ' combo.
        If lKind = 0 Then
            lCombo.Items.Clear()
        End If
        sql = "select fileid,cname from std17 with (nolock) where types=" & Format(lType, "0") & "  order by fileid"
        ' If the query fails the combo stays as it is, already cleared when lKind is 0.
        If tableOpen(1, 30, sql, "std17") = 0 Then
            Exit Sub
        End If
        dTable = tableGetSource(30)
        For Each dRow In dTable.Rows
            ' Each item has the form fileid-cname, for example "12-Sales".
            lCombo.Items.Add(Format(dRow("fileid"), "") & "-" & Trim(dRow("cname")))
        Next
    End Sub


    Public Function fileToForm() As Integer
        Dim tStr As String
        Dim sql As String

        comForm.initForm(1)
        Call setComboxVisible(rowAry.curRow, rowAry.maxRow, cmdPrv, CmdNxt)
        ' getIndex maps the current position in the selection to a grid row index.
        curKey = dataGrid1.Rows(rowAry.getIndex()).Cells("key").Value
        If Len(Trim(curKey)) = 0 Then
            errmsg.Text = "該行資料不可處理, 請重新點選!"
            Return 0
        End If

        ' curKey is the whole WHERE clause; a row deleted since the query returns zero rows here.
        sql = "select *  From  std17 where " & curKey
        Call tableOpen(1, 73, sql, "std17")
        If tableGetSource(73).Rows.Count = 0 Then
            errmsg.Text = "資料不存在, 請重新查詢! (" & curKey & ") "
            Return 0
        End If
        cmdExe.Enabled = True

        curData = tableGetSource(73).Rows(0)
        fileid.Text = Trim(curData("fileid"))
        cname.Text = Trim(curData("cname"))
        descs.Text = Trim(curData("descs"))
        trsdt.Text = setDateFormat(curData("trsdt"))
        trsTime.Text = setTimeFormat(curData("trstime"))

        ' A six-character random prefix plus the extension for filetype gives a fresh local file
        ' on each load, into which imageFileGen writes content1.
        xlsFilePath.Text = getRandom(6) & getDefXlsSub(curData("filetype"))
        Call imageFileGen(curData, "content1", xlsFilePath.Text)

        ' With sDefXlsMk 1 a non-.xlsx file is opened through Spire, saved again with "x" appended
        ' (".xls" becomes ".xlsx") and that path is used, so a later save stores filetype 1.
        Select Case sDefXlsMk
            Case 1
                defXlsVer = 3
                If InStr(1, xlsFilePath.Text, ".xlsx", 1) = 0 Then
                    tStr = xlsFilePath.Text
                    Call openSP(tStr)
                    tStr = tStr & "x"
                    Call SaveSpireToFile(apExcel2, tStr)
                    xlsFilePath.Text = tStr
                    gDefXlsSub = ".xlsx"
                End If
        End Select
        Return -1

    End Function

    Public Sub formToFile()

        If curData Is Nothing Then
            ' For a new record the query with 0=1 returns no rows but gives the table layout, so
            ' NewRow has every std17 column.
            Call tableOpen(1, 73, "select * from std17 where types=0 and 0=1 ", "std17")
            curData = tableGetSource(73).NewRow()
        End If

        ' Server time is read before closeLink(1) and stored in trstime.
        Dim snow As Integer = getServerDateTime()
        Call closeLink(1)
        curData("types") = defType
        curData("funid") = defFunid
        curData("fileid") = Trim(fileid.Text)
        curData("cname") = Trim(cname.Text)
        curData("descs") = Trim(descs.Text)
        curData("clsid") = 0
        curData("wrkid") = 0
        curData("clsid") = 0
        curData("trsdt") = sDate
        curData("trstime") = snow
        curData("trsuserid") = sUserid

        ' The text compare makes the test ignore case, so "a1b2c3.XLSX" gives filetype 1 and any
        ' path without .xlsx gives 0.
        If InStr(1, xlsFilePath.Text, ".xlsx", 1) = 0 Then
            curData("filetype") = 0
        Else
            curData("filetype") = 1
        End If

        Call imageFileSave(curData, "content1", xlsFilePath.Text)
    End Sub

    Public Sub updateData()

        If checktData(0, "") = 0 Then
            Exit Sub
        End If

        Call formToFile()
        ' The update uses curKey, the key of the row as loaded, not one rebuilt from the edited
        ' fields.
        If tableUpdate(73, curData, curKey) <> 0 Then
            comForm.sKeyPressCnt = 0
            Call fillGrid(rowAry.getIndex(), curData)
            ' After success the next selected row is loaded, and past the last one control returns
            ' to the list tab.
            If rowAry.moveNext() Then
                fileToForm()
            Else
                Call CmdProcess(1, 10, "")
            End If
            errmsg.Text = "資料修改成功!"
        Else
            errmsg.Text = "修改資料錯誤  (" & ErrStr & ")"
        End If

    End Sub


    Public Function insertData2(ByVal lType As Integer, ByVal lfunid As String, ByVal lFileid As String,
                           ByVal lcName As String, ByVal lDesc As String, ByVal lXlsFile As String) As Integer
        ' The form state is set as if entered by the user so formToFile can build the row
        ' unchanged.
        defType = lType
        defFunid = lfunid
        fileid.Text = lFileid
        cname.Text = lcName
        descs.Text = lDesc
        xlsFilePath.Text = lXlsFile
        ' Any row with the same types, funid and fileid is deleted first, so the insert replaces
        ' it; checktData is not run on this path.
        executeSql("delete from std17 where types=" & Format(lType, "0") & " and funid='" & Replace(lfunid, "'", "''") & "' and fileid='" & Replace(lFileid, "'", "''") & "' ")
        Call formToFile()
        Return tableInsert(73, curData)

    End Function

    Public Sub insertData()

        errmsg.Text = "新增資料中, 請稍候!"
        If checktData(0, "") = 0 Then
            Exit Sub
        End If
        Call formToFile()
        ' A new record is added at the end of the grid, and the form is reset to the curVal
        ' defaults for the next entry.
        If tableInsert(73, curData) <> 0 Then
            comForm.sKeyPressCnt = 0
            With dataGrid1
                .RowCount += 1
            End With
            Call fillGrid(dataGrid1.RowCount - 1, curData)
            Call newForm()
            errmsg.Text = "新增資料完成"
        Else
            errmsg.Text = "新增資料錯誤 (" & ErrStr & ")"
        End If

    End Sub

    Public Sub deleteData()

        comForm.sKeyPressCnt = 0
        If comForm.getConfirmHead("是否確定刪除資料?") = 0 Then
            Exit Sub
        End If
        errmsg.Text = "刪除資料中, 請稍候!"
        If tableDelete(73, curKey) <> 0 Then
            ' A blank key makes fileToForm refuse this grid row afterwards, and the status cell
            ' marks it as deleted.
            dataGrid1.Rows(rowAry.getIndex()).Cells("key").Value = ""
            dataGrid1.Rows(rowAry.getIndex()).Cells("vqry_type").Value = "已刪除"
            If rowAry.moveNext() Then
                fileToForm()
            Else
                Call CmdProcess(1, 10, "")
            End If
            errmsg.Text = "刪除資料完成"
        Else
            errmsg.Text = "刪除資料錯誤 (" & ErrStr & ")"
        End If

    End Sub

    Public Sub setDefault()

        ' Slots 0 to 3 are the values newForm puts back into the fields.
        curVal(0) = fileid.Text
        curVal(1) = cname.Text
        curVal(2) = descs.Text
        curVal(3) = xlsFilePath.Text
        errmsg.Text = "複製完成"

    End Sub

    Public Sub clearDefault()
        Dim ix As Integer

        ' 21 slots, 0 to 20, all emptied, so newForm leaves the fields blank and falls back to a
        ' random file name.
        ReDim curVal(20)
        For ix = 0 To 20
            curVal(ix) = ""
        Next
        xlsFilePath.Text = getRandom(6) & getDefXls()
        errmsg.Text = "清空完成"

    End Sub

    Public Sub newForm()

        On Error Resume Next

        comForm.initForm(1)
        cmdExe.Enabled = True
        cmdPrv.Enabled = False
        CmdNxt.Enabled = False
        fileid.Text = curVal(0)
        cname.Text = curVal(1)
        descs.Text = curVal(2)
        xlsFilePath.Text = curVal(3)

        ' An empty path gets a new random name with the default extension.
        If Len(xlsFilePath.Text) = 0 Then
            xlsFilePath.Text = getRandom(6) & getDefXls()
        End If
    End Sub

    Public Sub reportData()

    End Sub

    Function checktData(ByVal lKind As Integer, ByVal lFld As String) As Integer

        ' lKind 0 checks every required field; lKind 1 checks only the field named in lFld.
        If Not comForm.checkMode Then
            Return -1
        End If
        If lKind = 0 OrElse (lKind = 1 AndAlso lFld = "fileid") Then
            If Len(Trim(fileid.Text)) = 0 Then
                sysSetFocus(fileid, "代碼必須輸入!")
                Return 0
            End If
        End If

        If lKind = 0 OrElse (lKind = 1 AndAlso lFld = "cname") Then
            If Len(Trim(cname.Text)) = 0 Then
                sysSetFocus(cname, " 名稱必須輸入!")
                Return 0
            End If
        End If

        Return -1

    End Function


End Class
