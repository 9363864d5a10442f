' Maintains the std17 rows that store Excel workbook templates, and drives a late-bound Excel
' Application to edit them. The grid is filled from filters on type, code, name, business and
' handler categories. Rows can be added, edited, deleted, copied or given a new version. Each
' row's content1 column is written to a randomly named working file by imageFileGen and read back
' by imageFileSave. The fileid column packs an optional numeric type before "_", the code, and an
' optional version after "@". readQueryData, fileToForm, formToFile and copyXls all split or
' rebuild that pattern. xlsMain is the caller's entry point: it filters, opens a single match
' directly for editing, shows the form modally and returns the chosen id plus any sheet or
' parameter suffix.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports System.Drawing.Printing

Public Class sdcomExcel
	''' <summary>
	''' Holds the Excel.Application created by createLink. It is late-bound through Object under
	''' Option Strict Off, and is released only by closeLink with a kind above 1.
	''' </summary>
	Public apExcel As Object
	Private gExcelVer As Integer
	Private excelCurMark As String
	Private excelPlusRow As Integer
    ''' <summary>
    ''' Read by clearSheetMark as a list in which each mark is followed by "|". Both open overloads
    ''' empty it.
    ''' </summary>
    Private excelMarkList As String '取最後的Template Mark字串
	Private excelNumShift As Integer

    ''' <summary>
    ''' Grid selection and navigation state (curRow, maxRow, getIndex, moveNext, movePrevious),
    ''' shared by CmdProcess, fileToForm, updateData, deleteData and copyXls.
    ''' </summary>
    Private rowAry As comGrid.selRowCls
    ''' <summary>
    ''' Row being edited. When it is Nothing, formToFile builds a fresh std17 row for insertion.
    ''' </summary>
    Private curData As DataRow
	''' <summary>
	''' WHERE fragment taken from the grid's hidden "key" cell, which fillGrid fills. It is used to
	''' reselect, update, delete and copy the current row.
	''' </summary>
	Private curKey As String
	''' <summary>
	''' Values remembered by setDefault. Only indexes 0 to 3 are filled and read back by newForm.
	''' </summary>
	Private curVal(20) As String
    ''' <summary>
    ''' Pending action chosen on the query tab: 4 add, 5 update, 6 delete, 8 add as the next
    ''' version. CmdProcess tab 1 runs it.
    ''' </summary>
    Private curStatus As Integer

    '自動取用參數
    Public defType As Integer
    ''' <summary>
    ''' Filters applied by readQueryData and stamped into each row written by formToFile.
    ''' </summary>
    Public defFunid As String
    Public defFileId As String

	''' <summary>
	''' Set to 1 at the start of readQueryData and to 0 once the query returns. The fill loop stops
	''' while it is above 0.
	''' </summary>
	Private xlsFlag As Integer
    ''' <summary>
    ''' Extension given to working files. fileToForm resets it from each loaded row's filetype.
    ''' </summary>
    Public gDefXlsSub As String = ".xls"
    Public openPath As String = ""
	Public gXlsSouMk As Integer
    Public gXlsLink As String = ""
	Public gXlsLinkMk As Integer
    Public gXlsUnderLine As Integer = 0
	Public gXlsPageKind As Integer = 0
	Public gXlsNumShift As Integer

    Public sStrWriteBuffer As String = CStr(16000)
    '0: not open, 1: it is closing, 2 close
    '-1: open
    Public apExcelOpen As Integer = 0

    '傳入傳回參數
    Public tType As Integer
    Public tFunId As String
    ''' <summary>
    ''' 1 when xlsMain received a funid containing "$". That drops the funid filter and the
    ''' automatic type prefix in readQueryData.
    ''' </summary>
    Public tFunLike As Integer
    Public tRtnFileID As String
    Public tRtnSheet As String
    Public gXlsVisible As Integer = 0
    Public gOrgWidth As Double = 0
    Public gOrgHeight As Double = 0
    Public gExcelContent As String = ""
    Public xlsInsRow, xlsInsCnt As Integer
    ''' <summary>
    ''' 1 when xlsMain opened a single match directly. After the next update the form then closes
    ''' Excel and hides.
    ''' </summary>
    Public xlsRtnMk As Integer
    Public gXlsAutoFit As Integer = 0
    Public xlsMax As Integer = 30000

    Public Shared gDisableInsertRow As Integer = 0

    ''' <summary>
    ''' Helper created in initProc. read and getSheetCount delegate to it.
    ''' </summary>
    Public gXls As comExcel
    ''' <summary>
    ''' Inclusive bounds on the code a user may save, set by initProc. While they stay empty,
    ''' checktData applies no range.
    ''' </summary>
    Private gUpdFunidF As String = ""
    Private gUpdFunidT As String = ""
    ''' <summary>
    ''' Stays -1 unless the form is read-only, in which case it is 0. Every place that re-enables
    ''' cmdExe tests it, so saving stays off in read-only mode.
    ''' </summary>
    Private gCmdMark As Integer = -1
    ''' <summary>
    ''' xlsMain also calls initProc, so the one-time guard inside initProc matters.
    ''' </summary>
    Private Sub comExcel_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Call initProc()

	End Sub
	Public Sub initProc()
        ' An empty version list marks first use. Later calls skip all setup, so combos and gXls
        ' are built only once.
        If ver.Items.Count = 0 Then
            clearDefault()
            comCode.setCombo(6, ftype)
            comCode.setCombo(9, fclsid)
            comCode.setCombo(10, fwrkid)
            comCode.setCombo(6, types)
            comCode.setCombo(9, clsid)
            comCode.setCombo(10, wrkid)

            ' The version choices are blank, a single space, then "1" through "20".
            ver.Items.Clear()
            ver.Items.Add("")
            ver.Items.Add(" ")
            For i As Integer = 1 To 20
                ver.Items.Add(Format(i, ""))
            Next i
            gXls = New comExcel

            ' And binds tighter than OrElse, so the range applies for unit mode 1 with adv at most
            ' 1, or whenever upd is 1. Example: sUnit_id 12 gives the bounds "1200000" and
            ' "1299999".
            If sUnitMode = 1 And Val(getCmdAssign("adv")) <= 1 OrElse Val(getCmdAssign("upd")) = 1 Then
                gUpdFunidF = Val(sUnit_id) * 100000
                gUpdFunidT = Val(sUnit_id) * 100000 + 99999
            End If
            ' Read-only mode disables every editing button, and gCmdMark 0 keeps cmdExe off later.
            If sReadOnlyMk > 0 Then
                cmdAdd.Enabled = False
                cmdAdd2.Enabled = False
                cmdUpd.Enabled = False
                CmdDel.Enabled = False
                cmdCopy.Enabled = False
                cmdCopyXls.Enabled = False
                cmdExe.Enabled = False
                gCmdMark = 0
            End If
        End If
	End Sub
	Private Sub cmdQuery_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdQuery.Click
        CmdProcess(0, 0, "查詢")
    End Sub
    Private Sub cmdExe_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExe.Click
        CmdProcess(1, 0, "儲存")
    End Sub
	Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
		CmdProcess(0, 4, "新增")
	End Sub
    ''' <summary>
    ''' Adds the selected row as its next version ("ABC" becomes "ABC@1") rather than opening an
    ''' edit form.
    ''' </summary>
    Private Sub cmdAdd2_Click(sender As Object, e As EventArgs) Handles cmdAdd2.Click
        copyXls(2)
    End Sub
    Private Sub cmdUpd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUpd.Click
        CmdProcess(0, 5, "儲存")
    End Sub
	Private Sub CmdDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdDel.Click
        CmdProcess(0, 6, "刪除")
	End Sub
	Private Sub CmdPrvTab_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdPrvTab.Click
        CmdProcess(1, 10, "查詢")
	End Sub

	''' <summary>
	''' getConfirm lets the user keep unsaved edits before moving. Without a previous row, nothing
	''' is reloaded.
	''' </summary>
	Private Sub cmdPrv_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrv.Click
		If getConfirm = 0 Then Exit Sub
        If rowAry.movePrevious = 0 Then Exit Sub
        fileToForm()
    End Sub
    Private Sub CmdNxt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNxt.Click
        If getConfirm() = 0 Then Exit Sub
        If rowAry.moveNext = 0 Then Exit Sub
        fileToForm()
    End Sub

    Private Sub CmdCls_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCls.Click
        Call clearDefault()
    End Sub

    Private Sub CmdSet_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSet.Click
        Call setDefault()
    End Sub
    Private Sub cmdExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExit.Click
        closeLink(9)
        Me.Hide()
    End Sub
    ''' <summary>
    ''' A double-click on the first column returns that row's id to the caller. Any other column
    ''' opens the row for editing.
    ''' </summary>
    Private Sub DataGrid1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dataGrid1.CellDoubleClick
        If e.ColumnIndex = 0 Then
            returnProc()
            Exit Sub
        End If
        CmdProcess(0, 5, "修改")
    End Sub
    ''' <summary>
    ''' Opens the current working file in Excel and brings Excel to the front, without running a
    ''' macro or saving.
    ''' </summary>
    Private Sub xlsFilePath_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles xlsFilePath.DoubleClick
        open(xlsFilePath.Text)
        xlsShow(3)
    End Sub
	Private Sub cmdXls_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdXls.Click
        open(xlsFilePath.Text)
        xlsShow(3)
    End Sub
	''' <summary>
	''' lTab 0 is the query page: mode 0 runs the query, 4 starts a new record, and 5, 6 and 8 load
	''' the selected row. lTab 1 is the edit page: mode 0 runs the pending curStatus, and mode 10
	''' returns to the query page after confirmation. cmdExe starts disabled and is re-enabled only
	''' by fileToForm, newForm or the tab 1 save path.
	''' </summary>
	Private Sub CmdProcess(ByVal lTab As Integer, ByVal lMode As Integer, ByVal lStatusMark As String)
		Me.cmdExe.Enabled = False

        ' Gives navigation and fileToForm an object to read before any row has been selected.
        If rowAry Is Nothing Then rowAry = New comGrid.selRowCls

		If lTab = 0 Then
			'-----------------------------------------------------查詢資料頁
            xlsRtnMk = 0
            curStatus = lMode
            If lMode = 0 Then
                readQueryData()
            ElseIf lMode = 5 Or lMode = 6 Or lMode = 8 Then
                rowAry = comGrid.gridGetSelect(dataGrid1)
                If rowAry.curRow >= 0 Then
                    If fileToForm() Then
                        cmdExe.Text = lStatusMark
                        Me.TabControl1.SelectTab(1)
                    End If
                    ' Version bump example: ver "2" becomes "3", and a later save under curStatus
                    ' 8 inserts the row as "...@3".
                    If lMode = 8 Then
                        ver.Text = Format(Val(ver.Text) + 1, "")
                    End If
                Else
                    errmsg.Text = "請先查詢資料"
                End If
            ElseIf lMode = 4 Then
                Call comForm.initForm(1)
                cmdExe.Text = "新增"
                newForm()
                Me.TabControl1.SelectTab(1)
            End If
		ElseIf lTab = 1 Then
			'-----------------------------------------------------資料維護頁
			If lMode = 0 Then
                ' Turning checkMode on makes checktData validate the fields. While it is off,
                ' checktData passes everything.
                comForm.checkMode = True
                cmdExe.Enabled = gCmdMark <> 0
                If curStatus = 4 Or curStatus = 8 Then 'add
                    insertData()
                ElseIf curStatus = 5 Then 'upd
                    updateData()
                    ' This runs after updateData whether or not the update succeeded, closing
                    ' Excel and returning to xlsMain's caller.
                    If xlsRtnMk = 1 Then
                        closeLink(9)
                        Me.Hide()
                    End If
                ElseIf curStatus = 6 Then 'del
                    deleteData()
                End If
            ElseIf lMode = 10 Then
                If getConfirm() Then Me.TabControl1.SelectTab(0)
            End If
        End If
	End Sub
	''' <summary>
	''' Returns -1 without asking in delete mode. Otherwise comForm.getConfirmExit decides.
	''' </summary>
	Public Function getConfirm() As Integer
		If curStatus = 6 Then
			getConfirm = -1
			Exit Function
		End If
		getConfirm = comForm.getConfirmExit
	End Function
    ''' <summary>
    ''' Builds a select on std17, loads it into table slot 72 and copies the rows into dataGrid1. It
    ''' returns -1 when rows were found and 0 when none were. On Error Resume Next means a failing
    ''' step does not stop the method.
    ''' </summary>
    Private Function readQueryData() As Integer
        On Error Resume Next
        Dim str As String
        Dim xlsID As String
        Dim repFileId As String = ""
        Dim i, max, kk As Integer
        Dim row1 As DataRow
        Dim str1 As String
        xlsFlag = 1
        cmdExe.Enabled = False
        errmsg.Text = "資料查詢中, 請稍候!"
        Me.UseWaitCursor = True
        Call stdForm.setDoevent()

        ' The Tags keep the filter text of this query, so ftype_LostFocus can requery only when
        ' the text has changed.
        ftype.Tag = ftype.Text
        ffileid.Tag = ffileid.Text
        ' Other unit modes run comDB.alterTable on std17.filetype before the select below reads
        ' that column.
        Select Case sUnitMode
            Case 1, 3, 5, 6, 10, 21, 22
            Case Else
                Call comDB.alterTable(1, "std17", "filetype", 2, 4)
        End Select

        str = "select types,funid,fileid,cname,descs,clsid,wrkid,trsdt,trstime,trsuserid ,filetype from std17 where types=" & Format(defType, "0")
        ' Single quotes are doubled so the funid stays inside its SQL literal.
        If Len(defFunid) > 0 Then str = str & " and funid='" & Replace(defFunid, "'", "''") & "' "
        str = str & getDefWordSql(" and", "cname", fcname.Text)
        '業務別
        If Val(fclsid.Text) > 0 Then str = str & " and clsid=" & common.setFormat(fclsid.Text, "0")
        '承辦別
        If Val(fwrkid.Text) > 0 Then str = str & " and wrkid=" & common.setFormat(fwrkid.Text, "0")
        str = str & sClsAssStr & sWrkAssStr
        ' With a type filter, each code piece gets the "type_" prefix. Example: type 3 and codes
        ' "A-C,E" give "3_A-3_C,3_E", while an empty code gives "3_-3_zzz".
        If Val(ftype.Text) > 0 AndAlso tFunLike = 0 Then
            xlsID = common.setFormat(ftype.Text, "0") & "_"
            repFileId = common.getReplace(ffileid.Text, " ", "")
            If Len(repFileId) = 0 Then
                repFileId = xlsID & "-" & xlsID & "zzz"
            Else
                repFileId = xlsID & repFileId
                repFileId = common.getReplace(repFileId, "-", "-" & xlsID)
                repFileId = common.getReplace(repFileId, ",", "," & xlsID)
            End If
            str = str & getDefSqlParse(10, "and", "fileid", repFileId & "-" & repFileId & "@zz")
        ElseIf Len(ffileid.Text) > 0 Then
            xlsID = ffileid.Text
            If InStr(xlsID, "@") > 0 Then xlsID = Mid(xlsID, 1, InStr(xlsID, "@") - 1)
            If InStr(xlsID, "_") = 0 AndAlso tFunLike = 0 Then
                str1 = getDefSqlParse(10, " or ", "fileid", xlsID)
                str1 = str1 & " or fileid like '%_" & Replace(xlsID, "'", "''") & "'"
                str1 = str1 & " or fileid like '%_" & Replace(xlsID, "'", "''") & "@%'"
            Else
                str1 = getDefSqlParse(10, " or ", "fileid", xlsID)
                str1 = str1 & " or fileid like '" & Replace(xlsID, "'", "''") & "'"
                str1 = str1 & " or fileid like '" & Replace(xlsID, "'", "''") & "@%'"
            End If
            ' Trimming and then skipping two characters removes the leading "or". For example, "
            ' or fileid like ..." becomes " fileid like ...", which is then wrapped in
            ' parentheses.
            str = str & " and (" & Mid(Trim(str1), 3) & ") "
        End If

        ' Ordering by fileid keeps all versions of a code adjacent, which the version collapse
        ' below relies on.
        str = str & " order by fileid,cname"
        Call tableOpen(1, 72, str, "std17")

        Call comGrid.gridClear(dataGrid1)
        xlsFlag = 0
        ver.Text = ""
        dataGrid1.ScrollBars = ScrollBars.None
        max = tableGetSource(72).Rows.Count
        dataGrid1.RowCount = max
        If max > 0 Then
            dataGrid1.readBegin()
            str = ""
            str1 = ""
            Dim repVer, prvVer As Integer
            repVer = 0
            prvVer = 0
            i = 0
            For Each row1 In tableGetSource(72).Rows
                If xlsFlag > 0 Then Exit For
                kk = 1
                If verKind.Checked = True Then
                    str = Trim(row1("fileid"))
                    If InStr(str, "@") > 0 Then
                        repVer = Val(Mid(str, InStr(str, "@") + 1))
                        str = Mid(str, 1, InStr(str, "@") - 1)
                    Else
                        repVer = 0
                    End If
                    If str = str1 Then
                        If prvVer > repVer Then
                            kk = 0
                        Else
                            i = i - 1
                        End If
                    End If
                End If
                If kk > 0 Then
                    prvVer = repVer
                    Call fillGrid(i, row1)
                    i = i + 1
                End If
                str1 = str
            Next
            ' The grid was sized to all fetched rows. It is cut back to the lines actually written
            ' after collapsing.
            dataGrid1.RowCount = i
            errmsg.Text = "資料查詢完成"
            dataGrid1.readEnd()

            Me.UseWaitCursor = False
            dataGrid1.ScrollBars = ScrollBars.Both
            readQueryData = -1
        Else

            errmsg.Text = "資料查詢不在範圍內"
            Me.UseWaitCursor = False
            readQueryData = 0
            Exit Function
        End If
    End Function
	''' <summary>
	''' A negative index resets the grid to a single row and writes into row 0. The key cell stores
	''' the WHERE fragment later used as curKey.
	''' </summary>
	Private Sub fillGrid(ByVal lIdx As Integer, ByVal lRow As DataRow)
		If lIdx < 0 Then
			dataGrid1.RowCount = 1
			lIdx = 0
		End If
		On Error Resume Next
		With dataGrid1.Rows(lIdx)
			.Cells("vfileid").Value = Trim(lRow.Item("fileid"))
			.Cells("vcname").Value = Trim(lRow.Item("cname"))
            .Cells("vwrkid").Value = comCode.getCodeName(0, 10, lRow.Item("wrkid"))
            .Cells("vclsid").Value = comCode.getCodeName(0, 9, lRow.Item("clsid"))
			.Cells("vdescs").Value = Trim(lRow.Item("descs"))
			.Cells("vtrsdt").Value = common.setDateFormat(lRow.Item("trsdt"))
            .Cells("vtrstime").Value = common.setTimeFormat(lRow.Item("trstime"))
            .Cells("vfiletype").Value = Format(lRow.Item("filetype"), "")
			.Cells("key").Value = comDB.getKeyWhere(0, "std17", lRow)
		End With
	End Sub
    '   read all xls file map
    Public Shared Sub setXlsCombo(ByVal lType As Integer, ByRef lCombo As ComboBox)
        setXlsCombo(lType, 0, lCombo)
    End Sub
    ''' <summary>
    ''' lKind 0 clears the combo first, and any other value appends to it. Each item reads
    ''' "fileid-cname", and the query uses table slot 30.
    ''' </summary>
    Public Shared Sub setXlsCombo(ByVal lType As Integer, ByVal lKind As Integer, ByRef lCombo As ComboBox)
        Dim strtext As String
        Dim row1 As DataRow
        Dim tbl1 As DataTable
        If lKind = 0 Then lCombo.Items.Clear()
        strtext = "select fileid,cname from std17 where types=" & Format(lType, "0") & "  order by fileid"
        If tableOpen(1, 30, strtext, "std17") Then
            tbl1 = tableGetSource(30)
            For Each row1 In tbl1.Rows
                Call lCombo.Items.Add(Format(row1("fileid"), "") & "-" & Trim(row1("cname")))
            Next
        End If
    End Sub
	''' <summary>
	''' Reloads the selected row by curKey into slot 73. It splits fileid into type, code and
	''' version, for example "3_ABC@2" into type code 3, "ABC" and ver "2". The content is written
	''' to a new random working file. Returns -1 on success, and 0 when the key is blank or the row
	''' no longer exists.
	''' </summary>
	Public Function fileToForm() As Integer
		Dim xlsType As Integer
		Dim xlsID As String
		Dim repStr As String
		Dim str As String

		Call comForm.initForm(1)
        setComboxVisible(rowAry.curRow, rowAry.maxRow, cmdPrv, CmdNxt)

		curKey = dataGrid1.Rows(rowAry.getIndex()).Cells("key").Value
		' Rows removed by deleteData have a blank key, so they cannot be reopened.
		If Len(Trim(curKey)) = 0 Then
			errmsg.Text = "該行資料不可處理, 請重新點選!"
			Return 0
		End If
		types.Text = ""
        ver.Text = ""
        repStr = "select *  From  std17 where " & curKey
        Call tableOpen(1, 73, repStr, "std17")
        If tableGetSource(73).Rows.Count = 0 Then
            errmsg.Text = "資料不存在, 請重新查詢! (" & curKey & ") "
            Return 0
        End If

        ' Type and code are locked on existing rows so curKey still matches on update. newForm
        ' unlocks them.
        types.Enabled = False
        fileid.Enabled = False
        cmdExe.Enabled = gCmdMark <> 0
        curData = tableGetSource(73).Rows(0)
        repStr = Trim(curData("fileid"))
        xlsID = repStr
        If InStr(xlsID, "_") > 0 Then
            xlsType = Val(Mid(repStr, 1, InStr(xlsID, "_") - 1))
            xlsID = Trim(Mid(xlsID, InStr(xlsID, "_") + 1))
            types.Text = comCode.getCodeName(0, 6, Format(xlsType, ""))
        End If
        '取用原來的檔案副檔名
        Dim sDefXlsMk_sv As Integer = sDefXlsMk
        sDefXlsMk = 0
        gDefXlsSub = comExcel.getDefXlsSub(curData("filetype"))
        ' The global is restored right after the extension lookup, so the switch below still sees
        ' the caller's setting.
        sDefXlsMk = sDefXlsMk_sv

        ver.Text = ""
        If InStr(repStr, "@") > 0 Then
            str = xlsID
            xlsID = Trim(Mid(str, 1, InStr(str, "@") - 1))
            ver.Text = Val(Mid(str, InStr(str, "@") + 1))
        End If
        fileid.Text = xlsID
        cname.Text = Trim(curData("cname"))
        descs.Text = Trim(curData("descs"))
        trsdt.Text = common.setDateFormat(curData("trsdt"))
        trsTime.Text = common.setTimeFormat(curData("trstime"))
        wrkid.Text = comCode.getCodeName(0, 10, curData("wrkid"))
        clsid.Text = comCode.getCodeName(0, 9, curData("clsid"))

        xlsFilePath.Text = common.getRandom(6) & gDefXlsSub
        imageFileGen(curData, "content1", xlsFilePath.Text)

        ' With sDefXlsMk 1, a working file not ending in .xlsx is converted through the comExcel
        ' Spire helpers. Example: "123456.xls" becomes "123456.xlsx", and gDefXlsSub follows. On
        ' the next save formToFile then records filetype 1.
        Select Case sDefXlsMk
            Case 1
                comExcel.defXlsVer = 3
                If InStr(1, xlsFilePath.Text, ".xlsx") = 0 Then
                    Dim fn As String = xlsFilePath.Text
                    comExcel.openSP(fn)
                    fn = fn & "x"
                    comExcel.SaveSpireToFile(comExcel.apExcel2, fn)
                    xlsFilePath.Text = fn

                    gDefXlsSub = ".xlsx"
                End If
        End Select

        Return -1
	End Function
    Public Function getXlsFile() As String
        getXlsFile = openPath
    End Function
    ''' <summary>
    ''' Rebuilds fileid from the form, for example type 3, code "ABC" and ver 2 give "3_ABC@2". A
    ''' zero or blank type or version is left out. closeLink(1) saves and closes the workbook first
    ''' so imageFileSave reads the finished file, while the Excel application is kept.
    ''' </summary>
    Public Sub formToFile()
        On Error Resume Next
        Dim str As String
        Dim thisdate As Integer

        If curData Is Nothing Then
            ' The always-false condition returns an empty result that still has std17's columns,
            ' so NewRow matches the table that tableInsert writes through slot 73.
            Call tableOpen(1, 73, "select * from std17 where types=0 and 0=1 ", "std17")
            curData = tableGetSource(73).NewRow
        End If
        thisdate = getServerDateTime()
        str = Trim(fileid.Text)
        Call closeLink(1)

        curData("types") = defType
        curData("funid") = defFunid
        If Val(types.Text) > 0 Then str = common.setFormat(types.Text, "0") & "_" & str
        If Val(ver.Text) > 0 Then str = str & "@" & common.setFormat(ver.Text, "0")
        ' The filetype flag records whether the working file is .xlsx (1) or not (0), and
        ' fileToForm later uses it to pick the extension.
        If InStr(1, xlsFilePath.Text, ".xlsx") = 0 Then
            curData("filetype") = 0
        Else
            curData("filetype") = 1
        End If


        curData("fileid") = str
        curData("cname") = Trim(cname.Text)
        curData("descs") = Trim(descs.Text)
        curData("clsid") = Val(clsid.Text)
        curData("wrkid") = Val(wrkid.Text)
        curData("trsdt") = common.sDate
        curData("trstime") = thisdate
        curData("trsuserid") = common.sUserid

        imageFileSave(curData, "content1", xlsFilePath.Text)
    End Sub
	Public Sub updateData()

        If checktData(0, "") = 0 Then Exit Sub
        Call formToFile()
        ' curKey still holds the key the row was loaded with. Because type and code are locked,
        ' the update hits the same row.
        If tableUpdate(73, curData, curKey) Then
            sKeyPressCnt = 0
            fillGrid(rowAry.getIndex(), curData)
            If rowAry.moveNext() Then
                fileToForm()
            Else
                ' With no next row, the form returns to the query tab.
                CmdProcess(1, 10, "")
            End If
            errmsg.Text = "資料修改成功!"
        Else
            errmsg.Text = "修改資料錯誤  (" & common.ErrStr & ")"
        End If
	End Sub
	''' <summary>
	''' On success the new row is appended to the grid. The form then hides with tRtnFileID set to
	''' "type_code" without the version, which returns control from ShowDialog in xlsMain.
	''' </summary>
	Public Sub insertData()
        On Error Resume Next

        errmsg.Text = "新增資料中, 請稍候!"
		If checktData(0, "") = 0 Then Exit Sub
        Call formToFile()

        If tableInsert(73, curData) Then
            sKeyPressCnt = 0
            dataGrid1.RowCount += 1
            fillGrid(dataGrid1.RowCount - 1, curData)
            errmsg.Text = "新增資料完成"
            tRtnFileID = common.setFormat(types.Text, "0") & "_" & Trim(fileid.Text)
            Me.Hide()
        Else
            errmsg.Text = "新增資料錯誤 (" & common.ErrStr & ")"
        End If
    End Sub
	''' <summary>
	''' checktData also runs here, so the loaded code and name must be non-empty. A successful
	''' delete blanks the grid key and marks the name so that line cannot be reopened.
	''' </summary>
	Public Sub deleteData()
		sKeyPressCnt = 0
        If checktData(0, "") = 0 Then Exit Sub
        If getConfirmHead("是否確定刪除資料?") = 0 Then Exit Sub
        errmsg.Text = "刪除資料中, 請稍候!"
        If tableDelete(73, curKey) Then
            dataGrid1.Rows(rowAry.getIndex()).Cells("key").Value = ""
            dataGrid1.Rows(rowAry.getIndex()).Cells("vcname").Value = "已刪除"

            If rowAry.moveNext() Then
                fileToForm()
            Else
                CmdProcess(1, 10, "")
            End If
            errmsg.Text = "刪除資料完成"
        Else
            errmsg.Text = "刪除資料錯誤 (" & common.ErrStr & ")"
        End If
	End Sub
    ''' <summary>
    ''' closeLink(9) saves, closes and quits Excel first, so the remembered working file is
    ''' complete. newForm reuses these four values for the next new record.
    ''' </summary>
    Public Sub setDefault()
        closeLink(9)
		curVal(0) = fileid.Text
		curVal(1) = cname.Text
		curVal(2) = descs.Text
        curVal(3) = xlsFilePath.Text
        errmsg.Text = "複製完成"
    End Sub
    Public Sub clearDefault()
        '-----初始設定值
        ReDim curVal(20)
        For i As Integer = 0 To 20
            curVal(i) = ""
        Next
        errmsg.Text = "清空完成"
    End Sub
    ''' <summary>
    ''' Starts a blank record from the values saved by setDefault. Without a remembered file, a new
    ''' random working file name is used.
    ''' </summary>
    Public Sub newForm()
        Call comForm.initForm(1)
        cmdExe.Enabled = gCmdMark <> 0
        cmdPrv.Enabled = False
        CmdNxt.Enabled = False
        types.Enabled = True
		fileid.Enabled = True

		fileid.Text = curVal(0)
		cname.Text = curVal(1)
		descs.Text = curVal(2)
        xlsFilePath.Text = curVal(3)
        If Len(xlsFilePath.Text) = 0 Then
            xlsFilePath.Text = common.getRandom(6) & gDefXlsSub
        End If
	End Sub
	Public Sub reportData()

	End Sub
	''' <summary>
	''' Returns -1 when valid. Otherwise it focuses the failing field with a message and returns 0.
	''' The condition reads lKind = 0 Or (lKind = 1 And lFld = field).
	''' </summary>
	Public Overloads Function checktData(ByVal lKind As Integer, ByVal lFld As String) As Integer
		'lKind 0:新增 1:修改
		'lFld 代表欲檢查的欄位
        On Error Resume Next
        If comForm.checkMode = False Then
            Return -1
        End If
        If lKind = 0 Or lKind = 1 And lFld = "fileid" Then
            If Len(Trim(fileid.Text)) = 0 Then
                sysSetFocus(fileid, "代碼必須輸入!")
                Return 0
            End If
        End If

        If lKind = 0 Or lKind = 1 And lFld = "cname" Then
            If Len(Trim(cname.Text)) = 0 Then
                sysSetFocus(cname, " 名稱必須輸入!")
                Return 0
            End If
        End If
        ' The range test compares strings under Option Compare Text. With bounds "1200000" to
        ' "1299999", "1234567" passes and "1300000" fails.
        If Len(gUpdFunidF) > 0 Then
            Select Case Trim(fileid.Text)
                Case gUpdFunidF To gUpdFunidT
                    '正常
                Case Else
                    sysSetFocus(fileid, "該功能代號不可增修!")
                    Return 0
            End Select
        End If

        Return -1
    End Function
    ''' <summary>
    ''' gXls.read produces the file and its path in loutFile. Opening it through xlsShow(1) runs the
    ''' macro and saves. Returns -1 on success and 0 otherwise.
    ''' </summary>
    Public Function read(ByVal lType As Integer, ByVal lFunid As String, ByVal lFileId As String, ByRef loutFile As String) As Integer
        gExcelContent = ""
        If gXls.read(lType, lFunid, lFileId, loutFile) Then
            open(loutFile)
            xlsShow(1)
            openPath = loutFile
            read = -1
        Else
            read = 0
        End If
    End Function
    ''' <summary>
    ''' Stores the flag that open applies. If Excel is already running, it is applied at once.
    ''' </summary>
    Public Sub setVisible(ByVal lVisible As Integer)
        gXlsVisible = lVisible
        If Not IsNothing(apExcel) Then
            apExcel.Application.Visible = gXlsVisible
        End If
    End Sub
    ''' <summary>
    ''' Closing any earlier link first means only one Excel instance is held. Err.Clear after the
    ''' version read lets the final check reflect only the visibility and alert settings.
    ''' </summary>
    Public Sub createLink()

        closeLink(9)
        apExcel = Nothing
        apExcel = New Excel.Application
        gExcelVer = getInt(apExcel.Version)
        Err.Clear()

        If common.sshowMsg = 0 Then
            apExcel.Application.Visible = True
            apExcel.Application.WindowState = Excel.XlWindowState.xlMinimized
        Else
            apExcel.Application.Visible = False
        End If
        apExcel.DisplayAlerts = False
        If Err.Number = 0 Then
            apExcelOpen = 1
        End If
    End Sub
	''' <summary>
	''' Starts a fresh Excel and opens lFile. A missing file is first created as a new workbook,
	''' saved in OpenXML format when the name contains .xlsx and in the older normal format
	''' otherwise. An empty name gets a random one.
	''' </summary>
	Public Sub open(ByVal lFile As String)
        On Error Resume Next
        createLink()
        If Len(lFile) = 0 Then
            lFile = common.getRandom(6) & gDefXlsSub
        End If
        excelMarkList = ""

            apExcel.Application.Visible = gXlsVisible
            If common.sshowMsg = 0 Then
                apExcel.DisplayAlerts = True
            Else
                apExcel.DisplayAlerts = False
            End If
            '如果是Office 2007, 跳出OFFICE 2007 不能另存 97/2000/XP 格式的提示訊息
        apExcel.Application.ActiveWorkbook.CheckCompatibility = False

        ' Dir returns an empty string when the file does not exist.
        If Len(Dir(lFile)) = 0 Then
            apExcel.Application.Workbooks.Add()
            apExcel.Application.ActiveWorkbook.SaveAs(Filename:=lFile, FileFormat:=If(InStr(1, lFile, ".xlsx") > 0, Excel.XlFileFormat.xlOpenXMLWorkbook, Excel.XlFileFormat.xlWorkbookNormal))
        Else
            apExcel.Application.Workbooks.Open(Filename:=lFile)
            apExcel.DisplayAlerts = False
        End If

        apExcel.Application.WindowState = Excel.XlWindowState.xlMinimized
        Select Case common.sshowMsg
            Case 0
        End Select
    End Sub
	''' <summary>
	''' Kinds below 10 close the current link with that kind and reopen Excel on the workbook,
	''' optionally writing htm wrapper pages. Kinds 10 and above print the active sheet and close
	''' all workbooks. A missing file is created only for kinds up to 5, and other kinds stop there.
	''' </summary>
	Public Sub open(ByVal lKind As Integer, ByVal lFileId As String, ByVal lExtFile As String)
		'* Kind 1:顯示 0:不顯示 2:結束Link
        On Error Resume Next
        excelPlusRow = 0
        If Len(Trim(lFileId)) = 0 Then Exit Sub

        Select Case lKind
            Case Is < 10
                closeLink(lKind)
            Case Else
        End Select

        createLink()
        ' XPAGE is read once. A zero value is stored as -1 so later calls skip the lookup.
        If gXlsPageKind = 0 Then
            gXlsPageKind = Val(getCmdAssign("XPAGE"))
            If gXlsPageKind = 0 Then gXlsPageKind = -1
        End If
        '20071130加入不帶FILE, 就增加一個工作表
        Dim fileType As Integer
        Dim atFile As String = getExcelName(lFileId, lExtFile)

        fileType = 0

        gExcelVer = apExcel.Version
        apExcel.Application.ActiveWorkbook.CheckCompatibility = False
        If Len(Dir(atFile)) = 0 Then
            Select Case lKind
                Case Is <= 5
                    apExcel.Application.Workbooks.Add()
                    apExcel.Application.ActiveWorkbook.SaveAs(Filename:=atFile, FileFormat:=If(InStr(1, atFile, ".xlsx") > 0, Excel.XlFileFormat.xlOpenXMLWorkbook, Excel.XlFileFormat.xlWorkbookNormal))
                Case Else
                    Exit Sub
            End Select
        Else
            If fileType = 0 Then
                apExcel.Application.Workbooks.Open(Filename:=atFile)
                ' For version 12 and up, the opened file is re-saved in the Excel 8 format under
                ' the same name.
                Select Case gExcelVer
                    Case Is >= 15
                        apExcel.Application.ActiveWorkbook.SaveAs(Filename:=atFile, FileFormat:=Excel.XlFileFormat.xlExcel8)
                    Case 12 To 14
                        apExcel.Application.ActiveWorkbook.SaveAs(Filename:=atFile, FileFormat:=Excel.XlFileFormat.xlExcel8)
                End Select
            End If
        End If

        If common.sshowMsg = 0 Then
            apExcel.Application.Visible = True
        End If

        Dim sHead As String = ""
        Dim sTemp, sFileName, sItem, sHead2, sItemText As String
        Select Case lKind
            Case Is < 10
                If common.sshowMsg = 0 Then
                    Select Case lKind
                        Case Is <= 1
                            apExcel.Application.WindowState = Excel.XlWindowState.xlMinimized
                        Case Else
                            apExcel.Application.WindowState = Excel.XlWindowState.xlMinimized
                    End Select
                End If

                excelMarkList = ""

                Err.Clear()
                apExcelOpen = 2
                ' Example: atFile "C:\w\~wABC.xls" gives the name "~wABC", "C:\w\~wABC.htm" and
                ' "C:\w\~wABCitem.htm". The template's frames then point to "~wABCitem.htm" and
                ' "~wABC.xls".
                If Val(getCmdAssign("XLSHTM")) > 0 Then
                    sHead = ""
                    sTemp = Dir(atFile)
                    sTemp = common.getReplace(sTemp, gDefXlsSub, "")
                    sFileName = common.getReplace(atFile, gDefXlsSub, ".htm")
                    sHead2 = common.getReplace(atFile, gDefXlsSub, "item.htm")
                    sTemp = common.getReplace(sTemp, gDefXlsSub, "")
                    sFileName = common.getReplace(atFile, gDefXlsSub, ".htm")
                    sHead2 = common.getReplace(atFile, gDefXlsSub, "item.htm")

                    ' Old pages are removed before rewriting. On Error Resume Next ignores files
                    ' that are not there.
                    Kill(sFileName)
                    Kill(sHead2)

                    sItem = common.sPath & "xlssmp.htm"
                    FreeFile()
                    Err.Clear()
                    sHead = comIO.readFileText(sItem)
                    If Len(sHead) = 0 Then
                        sHead = "<html><frameset rows='35,*' frameborder='0' border='0' framespacing='0'>" & sRtnMark
                        sHead = sHead & "<frame src='#file#item.htm'  frameborder='0' border='0' framespacing='0' scrolling='no' >" & sRtnMark
                        sHead = sHead & "<frame src='#file#.xls'  frameborder='0'  border='0' framespacing='0'  scrolling='auto'>" & sRtnMark
                        sHead = sHead & "</frameset></html>" & sRtnMark
                        sHead = sHead & "#item#" & sRtnMark
                        sHead = sHead & "<html><a href='#file#.xls' target='_blank'>下載檔案請於本處按右鍵並選另存目標</a></html>"
                    End If

                    sHead = common.getReplace(sHead, "#file#", sTemp)
                    ' Text before "#item#" becomes the frameset page, and text after its six
                    ' characters becomes the item page.
                    If InStr(1, sHead, "#item#", vbTextCompare) > 0 Then
                        sItemText = Mid(sHead, InStr(1, sHead, "#item#") + 6)
                        sHead = Mid(sHead, 1, InStr(1, sHead, "#item#") - 1)
                    End If

                    comIO.writeFileText(sFileName, sHead)
                    comIO.writeFileText(sHead2, sItemText)
                End If
            Case Else
                print(9)
                apExcel.Application.Workbooks.Close()
                apExcelOpen = -1
        End Select
    End Sub
    ''' <summary>
    ''' Example: "D:\r\out" becomes "D:\r\out.xls", while a name already containing the extension or
    ''' ".csv" is kept. With no external name, id "ABC" gives sWorkPath &amp; "~wABC.xls".
    ''' </summary>
    Public Function getExcelName(ByVal lFileId As String, ByVal lExtFile As String) As String
        If Len(lExtFile) > 0 Then
            If InStr(1, lExtFile, gDefXlsSub) = 0 And InStr(1, lExtFile, ".csv") = 0 Then
                getExcelName = lExtFile & gDefXlsSub
            Else
                getExcelName = lExtFile
            End If
        Else
            getExcelName = sWorkPath & "~w" & lFileId & gDefXlsSub
        End If
    End Function
    ''' <summary>
    ''' An empty name returns the active sheet's name, falling back to the first sheet. A given name
    ''' selects that sheet and is returned unchanged.
    ''' </summary>
    Public Function getSheetName(ByVal lOrgSheet As String) As String
        On Error Resume Next
        If Len(lOrgSheet) = 0 Then
            lOrgSheet = apExcel.Application.ActiveSheet.Name
            If Len(lOrgSheet) = 0 Then
                lOrgSheet = apExcel.Sheets(1).name
            End If
        Else
            '取用原來在excel 中的 Sheet Name
            apExcel.Application.Sheets(lOrgSheet).Select()
        End If
        getSheetName = lOrgSheet
    End Function
    ''' <summary>
    ''' Sheet indexes are 1-based, following Excel's Sheets collection.
    ''' </summary>
    Public Function getSheetName(ByVal lSheetIdx As Integer) As String
        On Error Resume Next
        apExcel.Application.Sheets(lSheetIdx).Select()
        getSheetName = apExcel.Application.Sheets(lSheetIdx).name
    End Function
    '設定目前的Sheet
	Public Sub getExcel(ByVal lKind As Integer, ByRef lOrgSheet As String)
        '*lOrgSheet   原始的worksheet
        On Error Resume Next
        If Len(lOrgSheet) = 0 Then
            lOrgSheet = getSheetName(lOrgSheet)
        Else
            '取用原來在excel 中的 Sheet Name
            apExcel.Application.Sheets(lOrgSheet).Select()
        End If

    End Sub
    ''' <summary>
    ''' Example: "ABC / Sheet1 x=1" with lParm "" gives lExcel "ABC", lSheet "Sheet1" and lParm "
    ''' x=1". Slashes become backslashes and spaces around them are dropped before the first space
    ''' splits off the parameters. Without a divider, lSheet keeps its incoming value.
    ''' </summary>
    Public Sub getExcelParm(ByVal lOrgText As String, ByRef lExcel As String, ByRef lSheet As String, ByRef lParm As String)
        Dim sText As String
        Dim divChr As String
        sText = lOrgText & " " & lParm
        lParm = ""
        sText = Replace(sText, "  ", " ")
        sText = Replace(sText, "  ", " ")
        sText = Replace(sText, "/", "\")
        sText = Replace(sText, "\ ", "\")
        sText = Replace(sText, " \", "\")
        If InStr(sText, " ") > 0 Then
            lParm = " " & Trim(Mid(sText, InStr(sText, " ")))
            sText = Trim(Mid(sText, 1, InStr(sText, " ") - 1))
        End If
        lExcel = sText
        If InStr(sText, "/") > 0 Then divChr = "/"
        If InStr(sText, "\") > 0 Then divChr = "\"
        If Len(divChr) > 0 Then
            lExcel = Trim(Mid(sText, 1, InStr(sText, divChr) - 1))
            lSheet = Trim(Mid(sText, InStr(sText, divChr) + 1))
        End If

    End Sub
	''' <summary>
	''' Returns the sheet count, or 0 when no Excel is linked, since the error is swallowed.
	''' </summary>
	Public Function getEnable() As Integer
		On Error Resume Next
        Dim i As Integer = 0
        i = apExcel.Sheets.Count
		getEnable = i
	End Function
    Public Sub setBase(ByVal lSheetName As String)
        On Error Resume Next
        apExcel.Sheets(lSheetName).range("a1").select()
    End Sub
	Public Sub getExcelContent(ByVal lType As Integer, ByVal lSheetName As String)
	End Sub
	''' <summary>
	''' Returns 0 only when gExcelContent starts with lMark. An absent mark (IndexOf -1) and a mark
	''' found later both give -1.
	''' </summary>
	Public Function checkMark(ByVal lType As Integer, ByVal lMark As String) As Integer
        If gExcelContent.IndexOf(lMark) <> 0 Then
            Return -1
        End If
        Return 0
    End Function
	''' <summary>
	''' Clears the template marks first so they do not print. Kind 9 prints only the active sheet,
	''' and other kinds print one collated copy of the whole workbook.
	''' </summary>
	Public Sub print(ByVal lKind As Integer)
        If Me.apExcel Is Nothing Then Exit Sub
        On Error Resume Next
        clearSheetMark(1)
        comExcel.setPrinter(apExcel)
        Select Case lKind
            Case 9
                apExcel.Application.ActiveSheet.PrintOutEx()
            Case Else
                apExcel.Application.ActiveWorkbook.PrintOutEx(Copies:=1, Collate:=True)
        End Select
    End Sub

    ''' <summary>
    ''' Kind 1 runs the macro, moves to the top, saves and shows. Kind 3 only shows. Kind 2
    ''' minimizes and hides when sShowXls is positive. Showing happens only when sshowMsg is 0.
    ''' </summary>
    Public Sub xlsShow(ByVal lKind As Integer)
        On Error Resume Next
        If Me.apExcel Is Nothing Then Exit Sub
        Select Case lKind
            Case 1
                run(1)
                setTopPos()
                apExcel.Application.ActiveWorkbook.CheckCompatibility = False
                apExcel.Application.ActiveWorkbook.Save()
                If common.sshowMsg = 0 Then
                    apExcel.Visible = True
                    apExcel.Application.WindowState = Excel.XlWindowState.xlNormal
                    apExcel.Application.show()
                End If
            Case 3
                apExcel.Application.ActiveWorkbook.CheckCompatibility = False
                If common.sshowMsg = 0 Then
                    apExcel.Visible = True
                    apExcel.Application.WindowState = Excel.XlWindowState.xlNormal
                    apExcel.Application.show()
                End If
            Case 2
                If common.sShowXls > 0 Then
                    apExcel.WindowState = Excel.XlWindowState.xlMinimized
                    apExcel.Visible = False
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Runs the macro, resets selections, saves and closes the active workbook. Kinds above 1 also
    ''' quit Excel and release the COM reference. Kinds 0 and 1 keep the application for reuse, as
    ''' formToFile does.
    ''' </summary>
    Public Sub closeLink(ByVal lKind As Integer)
        On Error Resume Next
        If Not IsNothing(apExcel) Then
            On Error Resume Next
            run(1)
            '20091109將畫面移至第一個角落
            setTopPos()
            apExcel.Application.ActiveWorkbook.CheckCompatibility = False
            apExcel.Application.ActiveWorkbook.Save()
            apExcel.Application.ActiveWorkbook.Close()

            If lKind > 1 Then
                apExcel.Quit()
                System.Runtime.InteropServices.Marshal.ReleaseComObject(apExcel)
                apExcel = Nothing
            End If
        End If
    End Sub


    '20091109將畫面移至第一個角落
    Public Sub setTopPos()
        Dim i As Integer
        Dim j, k, ok As Integer
        For i = apExcel.Sheets.Count To 1 Step -1
            If apExcel.Application.Visible Then
                ok = 0
                For j = 1 To 5
                    If apExcel.Sheets(i).cells(j, 1).height > 0 Then
                        For k = 1 To 5
                            If apExcel.Sheets(i).cells(j, k).width > 0 Then
                                apExcel.Sheets(i).cells(j, k).Select()
                                ok = 1
                                Exit For
                            End If
                        Next k
                        If ok > 0 Then Exit For
                    End If
                Next j
            Else
                apExcel.Sheets(i).cells(1, 1).Select()
            End If
        Next i
    End Sub
    '---------------------------------
    Public Function xlsMain(ByVal lType As Integer, ByVal lFunid As String, ByVal lFileId As String) As String
        Return xlsMain(lType, lFunid, lFileId, Me.ParentForm)
    End Function

    ''' <summary>
    ''' Example: "3_ABC\Sheet1 x=1" searches for "3_ABC" and returns "3_ABC\Sheet1  x=1" after the
    ''' dialog. With exactly one match, the form opens it for editing and launches Excel. The return
    ''' value is whatever tRtnFileID holds once the form hides.
    ''' </summary>
    Public Function xlsMain(ByVal lType As Integer, ByVal lFunid As String, ByVal lFileId As String, ByVal lPar As Object) As String
        On Error Resume Next
        initProc()

        defType = lType
        tFunLike = 0
        If InStr(lFunid, "$") > 0 Then
            tFunLike = 1
            lFunid = ""
        End If

        tType = lType
        tFunId = lFunid
        tRtnFileID = lFileId
        tRtnSheet = ""
        Dim sheetStr, paraStr As String
        getExcelParm(tRtnFileID, tRtnFileID, sheetStr, paraStr)
        tRtnFileID = common.getText(tRtnFileID)
        defFunid = tFunId
        defFileId = tRtnFileID
        ' The code filter is prefilled only when no name filter is present.
        If Len(Trim(fcname.Text)) = 0 Then ffileid.Text = tRtnFileID

        ' An id that already carries a type prefix clears the type filter, so readQueryData does
        ' not add a second prefix.
        If InStr(tRtnFileID, "_") > 0 Then ftype.Text = ""
        ver.Text = ""
        tRtnSheet = sheetStr & " " & paraStr

        readQueryData()
        xlsRtnMk = 0
        Select Case dataGrid1.RowCount
            Case 1
                rowAry = comGrid.gridGetSelectAll(dataGrid1)
                rowAry.curRow = 0
                If fileToForm() Then
                    curStatus = 5
                    cmdExe.Text = "修改"
                    Me.TabControl1.SelectTab(1)
                    xlsRtnMk = 1
                    open(xlsFilePath.Text)
                    xlsShow(3)
                End If
            Case Else
                Me.TabControl1.SelectTab(0)
        End Select
        ' Without the modal dialog, the method returns at once with the id as passed in.
        If common.sshowMsg = 0 Then
            Me.ShowDialog(lPar)
        End If
        ' When the part after the divider is itself "x=1", a leading space is added, giving "ABC\
        ' x=1 ". That marks it as parameters rather than a sheet name.
        If InStr(tRtnSheet, "=") > 0 Then
            Dim strs() As String = Split(tRtnSheet, " ")
            If InStr(strs(0), "=") > 0 Then
                tRtnSheet = " " & tRtnSheet
            End If
        End If
        If Len(Trim(tRtnSheet)) > 0 Then
            tRtnFileID &= "\" & tRtnSheet
        End If
        xlsMain = tRtnFileID
    End Function
    '20091118加入
    Public Sub clearSheetMark(ByVal lKind As Integer)
        Dim i As Integer
        Dim tempFind As String
        Dim tStart, tEnd As Integer
        '20091118 加入清除 excelMarkList
        If apExcel Is Nothing Then Exit Sub
        With apExcel
            tStart = 1 : tEnd = 0
            Do While InStr(tStart, excelMarkList, "|") > 0
                tEnd = InStr(tStart, excelMarkList, "|")
                tempFind = Mid(excelMarkList, tStart, tEnd - tStart)
                tStart = tEnd + 1
                For i = 1 To .Application.Sheets.Count
                    If InStr(1, tempFind, "#ch") > 0 Then
                        .Sheets(i).Cells().Replace(what:=tempFind, Replacement:="'", LookAt:=2, SearchOrder:=1, MatchCase:=False)
                    Else
                        .Sheets(i).Cells().Replace(what:=tempFind, Replacement:="", LookAt:=2, SearchOrder:=1, MatchCase:=False)
                    End If
                Next i
            Loop

            .Application.ReplaceFormat.Clear()
            .Application.ReplaceFormat.Font.FontStyle = "粗體"

            ' Sheets are walked from last to first so sheet 1 is the one left selected at A1.
            For i = .Application.Sheets.Count To 1 Step -1
                .Sheets(i).Cells.Replace(what:="$B$", Replacement:="", LookAt:=2,
                                   SearchOrder:=1, MatchCase:=False, ReplaceFormat:=False)
                .Sheets(i).Select()
                .Sheets(i).Range("A1").Select()
            Next i
            .Application.ReplaceFormat.Clear()
            ' The list is emptied, so a second call removes only "$B$".
            excelMarkList = ""
        End With
    End Sub
    Public Function getSheetCount() As Integer
        getSheetCount = gXls.getSheetCount()
    End Function

    ''' <summary>
    ''' Runs "GarvavanRun" or the named macro unless MRUN is set. An error from a missing macro is
    ''' ignored.
    ''' </summary>
    Public Sub run(ByVal lType As Integer, Optional ByVal lMarcoNm As String = "")
        On Error Resume Next
        Dim marco As String = lMarcoNm
        If Len(marco) = 0 Then marco = "GarvavanRun"
        If getCmdAssignInt("MRUN") = 0 Then
            apExcel.Application.Run(marco)
        End If

    End Sub
    Private Sub cmdNewVer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Call insertData()
    End Sub
    Private Sub cmdRtn_Click(sender As Object, e As EventArgs) Handles cmdRtn.Click
        Call returnProc()
    End Sub

    ''' <summary>
    ''' Returns "type_code" built from the edit fields, without a version. returnProc returns the
    ''' grid's full fileid instead.
    ''' </summary>
    Private Sub cmdRtn2_Click(sender As Object, e As EventArgs) Handles cmdRtn2.Click
        Me.tRtnFileID = common.setFormat(Me.types.Text, "0") & "_" & Trim(Me.fileid.Text)
        Me.Hide()
    End Sub
    ''' <summary>
    ''' The local rowAry hides the field, so returning does not disturb navigation. With no selected
    ''' row, tRtnFileID is unchanged and the form stays open.
    ''' </summary>
    Public Sub returnProc()
        Dim rowAry As comGrid.selRowCls
        rowAry = New comGrid.selRowCls
        rowAry = comGrid.gridGetSelect(dataGrid1)
        If rowAry.getIndex() >= 0 Then
            tRtnFileID = Trim(dataGrid1.Rows(rowAry.getIndex).Cells("vfileid").Value)
            Me.Hide()
        End If
    End Sub
    Private Sub cmdCopyXls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopyXls.Click
        copyXls(1)
    End Sub

    ''' <summary>
    ''' Kinds 1 and 11 copy the selected row under a new code the user enters, and kind 2 adds the
    ''' next version. The row goes through a temporary table: copied, renamed, inserted back into
    ''' std17, then dropped. Kind 11 first puts the chosen external workbook into the copy.
    ''' </summary>
    Public Sub copyXls(ByVal lKind As Integer)
        Dim str, str1, str2 As String
        Dim sqlStr As String
        Dim i As Integer
        Dim kk As Integer

        Dim tmptbl As String

        tmptbl = getTmpTable("std17")
        Dim thisdate As Integer = getServerDateTime()

        On Error Resume Next
        rowAry = comGrid.gridGetSelect(dataGrid1)
        If rowAry.maxRow <= 0 Then
            errmsg.Text = "資料不可處理, 請重新點選!"
            Exit Sub
        End If
        curKey = dataGrid1.Rows(rowAry.getIndex()).Cells("key").Value
        str2 = dataGrid1.Rows(rowAry.getIndex()).Cells("vfileid").Value
        If Len(Trim(curKey)) = 0 Then
            errmsg.Text = "該筆資料不可處理, 請重新點選!"
            Exit Sub
        End If
        ' 11 Mod 10 is 1, so kind 11 names its copy the same way as kind 1.
        Select Case lKind Mod 10
            Case Is <= 1
                str1 = str2
                ' Example: "ABC" suggests "ABC(複製)", since Format(0, "#") is empty, and "ABC(複製2)"
                ' suggests "ABC(複製3)". A suggestion of 28 or more characters switches to the
                ' "ABC_3" form.
                If InStr(str1, "(複製") > 0 Then
                    i = Val(Mid(str1, InStr(str1, "(複製") + Len("(複製"))) + 1
                    str1 = Mid(str1, 1, InStr(str1, "(複製") - 1)
                End If
                Do
                    str = str1 & "(複製" & Format(i, "#") & ")"
                    If Len(str) >= 28 Then
                        str = str1 & "_" & Format(i, "#")
                    End If
                    str2 = Mid(str2, 1, 30)
                    str = InputBox("請輸入要複製之功能代號，清空功能代號或按取消鍵表示取消複製作業", "輸入新功能代號", str)
                    If Len(str) = 0 Then Exit Sub
                    ' The duplicate check swaps the old code for the new one inside curKey. A zero
                    ' result from tableOpen ends the loop, and otherwise the counter moves up and
                    ' the prompt repeats.
                    sqlStr = "select *  from std17 where " & getReplace(curKey, str2, Replace(str, "'", "''"))
                    If tableOpen(1, 31, sqlStr, "") = 0 Then Exit Do
                    sysStdMsg("E000", "功能代號重複，請重新輸入!")
                    i = i + 1
                Loop
            Case Else
                str = str2
                ' Example: "ABC" becomes "ABC@1", and "3_ABC@2" becomes "3_ABC@3".
                If InStr(str, "@") = 0 Then
                    str = str2 & "@1"
                Else
                    kk = Val(Mid(str, InStr(str, "@") + 1))
                    str2 = Mid(str, 1, InStr(str, "@") - 1)
                    str = str2 & "@" & Format(kk + 1, "0")
                End If

        End Select


        '--------------------copy header
        str1 = "select * into " & tmptbl & " from std17 where " & curKey
        Call executeSql(str1)
        Select Case lKind
            ' Kind 11 stamps the user, date and time on the temporary row. It also stores the
            ' working file copied in OpenFileDialog1_FileOk as its content.
            Case 11
                If tableOpen(1, 74, "select *  From  " & tmptbl & " where " & curKey, tmptbl) Then
                    Dim row1 As DataRow = tableGetSource(74).Rows(0)
                    row1("trsuserid") = sUserid
                    row1("trsdt") = sDate
                    row1("trstime") = thisdate

                    imageFileSave(row1, "content1", Me.xlsFilePath.Text)
                    tableUpdate(74, row1, curKey)
                End If

        End Select
        '-------------------------------------------
        str1 = "update " & tmptbl & " set fileid='" & Replace(str, "'", "''") & "' "
        Call executeSql(str1)
        str1 = "insert into std17 select * from " & tmptbl
        '----ACCESS 2007 無法傳回異動筆數
        i = executeSql(str1)
        ' The message is shown only when executeSql reports inserted rows.
        If i > 0 Then
            Select Case lKind Mod 10
                Case Is <= 1
                    errmsg.Text = str2 & " 已複製到" & str
                Case Else
                    errmsg.Text = str2 & " 已新增版本到 " & str
            End Select
        End If
        ' The requery shows the new row.
        executeSql("drop table " & tmptbl)
        readQueryData()
    End Sub
    ''' <summary>
    ''' Choosing a file raises OpenFileDialog1_FileOk, which performs the copy.
    ''' </summary>
    Private Sub cmdCopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCopy.Click
        With OpenFileDialog1
            .Multiselect = False
            .CheckFileExists = True
            .Filter = "XLS|*.xls*"
            .Title = "選取Excel來源檔"
            .FileName = "*.xls*"
            .ShowDialog()

        End With
    End Sub
    ''' <summary>
    ''' Copies the chosen workbook into a new random working file with the default extension,
    ''' whatever the source's extension, then copies the selected row with that content.
    ''' </summary>
    Public Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        On Error Resume Next
        Dim str As String
        str = OpenFileDialog1.FileName
        If Len(str) > 0 Then
            Me.xlsFilePath.Text = common.getRandom(6) & gDefXlsSub
            fileCopy2(str, Me.xlsFilePath.Text)
            copyXls(11)
        End If
    End Sub
    Private Sub cmdCopy2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCopy2.Click
        With OpenFileDialog2
            .Multiselect = False
            .CheckFileExists = True
            .Filter = "XLS|*.xls*"
            .Title = "選取Excel來源檔"
            .FileName = "**"
            .ShowDialog()

        End With
    End Sub
    ''' <summary>
    ''' Replaces only the working file of the current record and keeps the source extension from its
    ''' last '.'. It reaches the database on the next save, through formToFile.
    ''' </summary>
    Public Sub OpenFileDialog2_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog2.FileOk
        On Error Resume Next
        Dim str, ext As String
        str = OpenFileDialog2.FileName
        ext = Mid(str, InStrRev(str, "."))
        If Len(str) > 0 Then
            Me.xlsFilePath.Text = common.getRandom(6) & ext
            ' Clears any file already at the new random name before copying.
            killFile(Me.xlsFilePath.Text)
            fileCopy2(str, Me.xlsFilePath.Text)
        End If
    End Sub
    ''' <summary>
    ''' Serves both filter boxes. Leaving a box whose text still matches its Tag does not requery.
    ''' </summary>
    Private Sub ftype_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ftype.LostFocus, ffileid.LostFocus
        If sender.text <> sender.tag Then
            readQueryData()
        End If

    End Sub
    Private Sub xlsFilePath_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles xlsFilePath.TextChanged

    End Sub
    Private Sub xlsFilePath_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles xlsFilePath.Layout

    End Sub
End Class
