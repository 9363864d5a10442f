''' <summary>
''' 範例: 呼叫端程式。存於程式庫 (stv01), 由主目錄 (類型 80) 下載啟動, common.apShell 寫入參數檔 (ifile=);
''' 以 stdForm.pgmInit 起始 (common.sysInit → getDecodeCmd), 再依參數 job= 開啟對話視窗或呼叫, 結果顯示於本視窗。
''' </summary>
Public Class sdexample
    Inherits stdForm
    ''' <summary>
    ''' The grid is shared by the jobs: readData fills it with last year's figures, and the print,
    ''' chart, search and field-selection jobs print, select or refill this same grid.
    ''' </summary>
    Friend WithEvents dataGrid1 As New garvavan.com.DataGridView With {.Location = New Point(8, 72), .Size = New Size(776, 300), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom}
    Friend WithEvents fdate As New garvavan.com.textBox With {.Location = New Point(8, 40), .Width = 90}
    Friend WithEvents cmdRun As New garvavan.com.Button With {.Text = "執行", .Location = New Point(110, 36), .Height = 28}
    Friend WithEvents cmdPrint As New garvavan.com.Button With {.Text = "列印", .Location = New Point(190, 36), .Height = 28}
    Friend rtnText As New garvavan.com.textBox With {.Location = New Point(8, 380), .Size = New Size(776, 120), .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom}
    ''' <summary>
    ''' content1 and mainPanel sit in the grid's rectangle and start hidden; the content job shows
    ''' content1, and showLayout swaps the grid for mainPanel.
    ''' </summary>
    Friend content1 As New RichTextBox With {.Location = New Point(8, 72), .Size = New Size(776, 300), .Visible = False}
    Friend mainPanel As New Panel With {.Location = New Point(8, 72), .Size = New Size(776, 300), .BackColor = Color.White, .Visible = False}
    ''' <summary>
    ''' Holds the lowercased job= value set in Load; an empty or unknown value matches no Case in
    ''' runJob.
    ''' </summary>
    Dim gJob As String = ""
    ''' <summary>
    ''' Each showLayout call creates a new one; the panel's Paint and MouseDown handlers keep using
    ''' it afterwards.
    ''' </summary>
    Dim gMove As moveObj

    Public Sub New()
        Me.Text = "範例程式"
        ' The xls job later replaces this menu with contentToolGrid2.
        dataGrid1.ContextMenuStrip = contentToolGrid
        dataGrid1.setRowEdit(1)
        dataGrid1.setHeadAttr(0)
        ' Without the new-row placeholder, RowCount counts only data rows. readData relies on this
        ' when it takes RowCount - 1 as the last filled row.
        dataGrid1.AllowUserToAddRows = False
        Me.Controls.AddRange({fdate, cmdRun, cmdPrint, dataGrid1, content1, mainPanel, rtnText})
    End Sub

    Private Sub sdexample_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' pgmInit runs first, and job= and the other parameters are read only after it.
        pgmInit("sdexample")
        ' LCase lets job=Print still match the lowercase Case labels in runJob.
        gJob = LCase(common.getCmdAssign("job"))
        statusMsg.Text = gJob
        ' 每位使用者的預設值 (stl25)
        fdate.Text = common.getPgmValue(2, "sdexample", "fdate")
        ' The grid is filled during Load, so it already holds data when Shown calls runJob.
        readData()
    End Sub

    Private Sub sdexample_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' runJob waits for Shown, so its dialogs and prints start after the form and its filled
        ' grid are on screen.
        runJob()
        ' 批次執行 (auto=1): 作業後結束
        If common.gAutoMark > 0 Then common.sysPgmEnd()
    End Sub

    Private Sub sdexample_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The saved text has the form fdate=value, the key getPgmValue reads in Load, so the next
        ' start shows the last date entered.
        common.setPgmValue(2, "sdexample", " fdate=" & common.getText2(fdate.Text))
    End Sub

    ''' <summary> 統計數值 (stm02) 依項目列, 月份欄 </summary>
    Sub readData()
        Dim lDt As DataTable, lRow As DataRow, lIdx As Integer
        setMessage(8, "資料讀取中")
        ' The query year is sDateYY - 1. Rows are ordered by fldid and then mm, so all months of
        ' one item arrive together; the grouping loop below depends on this order.
        lDt = comDB.tableOpenParm(1, "select s.fldid, c.chiname, s.mm, s.num from stm02 s join stc07 c on c.fldid=s.fldid where s.yy=@p0 order by s.fldid, s.mm", common.sDateYY - 1)
        dataGrid1.readBegin()
        ' Clearing the rows first lets readData run again without keeping rows from an earlier
        ' read.
        dataGrid1.RowCount = 0
        dataGrid1.ColumnCount = 12
        For i = 0 To 11
            ' Column i holds month i + 1, so the headers run from 1月 to 12月.
            dataGrid1.Columns(i).HeaderText = Format(i + 1, "") & "月"
            dataGrid1.Columns(i).Width = 56
            dataGrid1.Columns(i).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Next
        For Each lRow In lDt.Rows
            lIdx = dataGrid1.RowCount - 1
            ' A new row starts when the grid is empty (lIdx is -1) or when the fldid differs from
            ' the last row's Tag. For example, rows (200000001, 1), (200000001, 2) and (200000002,
            ' 1) give two grid rows.
            If lIdx < 0 OrElse dataGrid1.Rows(lIdx).Tag <> lRow("fldid") Then
                dataGrid1.RowCount += 1 : lIdx += 1
                dataGrid1.Rows(lIdx).Tag = lRow("fldid")
                ' Appending an empty string turns a null name into text before Trim.
                dataGrid1.Rows(lIdx).HeaderCell.Value = Trim(lRow("chiname") & "")
            End If
            ' Month mm goes to column mm - 1, so mm is expected to be 1 to 12; month 6 lands in
            ' column 5, and a month with no row leaves its cell empty.
            dataGrid1.Rows(lIdx).Cells(lRow("mm") - 1).Value = lRow("num")
        Next
        dataGrid1.RowHeadersWidth = 140
        dataGrid1.readEnd()
        ' The count is grid rows, one per item, not the number of database rows.
        setMessage(3, "讀取 " & Format(dataGrid1.RowCount, "") & " 筆")
    End Sub

    Sub showResult(lText As String)
        ' Jobs report through this method, so the result box and the status message show the same
        ' text.
        rtnText.Text = lText
        setMessage(2, lText)
    End Sub

    Private Sub cmdRun_Click(sender As Object, e As EventArgs) Handles cmdRun.Click
        runJob()
    End Sub

    Private Sub cmdPrint_Click(sender As Object, e As EventArgs) Handles cmdPrint.Click
        ' This is the same call as the print job: output kind 0 with the form title and the unit
        ' text.
        dataGrid1.Print(Me, 0, Me.Text, "單位: 件")
        Me.Enabled = True   '如 runJob (Mono: 以 Hide 結束的對話視窗不恢復呼叫端)
    End Sub

    Private Sub fdate_DoubleClick(sender As Object, e As EventArgs) Handles fdate.DoubleClick
        ' Double-clicking the date box opens the date picker on it, as the date job does.
        comDate.getDateForm(fdate)
    End Sub

    ''' <summary> 參數 job= 所指定的對話視窗或呼叫 </summary>
    Sub runJob()
        ' There is no Case Else, so an empty or unknown job goes straight to the Enabled reset
        ' after the Select.
        Select Case gJob
            Case "print"   '報表輸出 (sysPrint)
                dataGrid1.Print(Me, 0, Me.Text, "單位: 件")
            Case "xls"     '表格選單 (輸出: 表格寫入 Excel)
                ' Nothing is output here; the user picks an export from the replaced context menu.
                dataGrid1.ContextMenuStrip = contentToolGrid2
            Case "template" 'Excel 範本輸出 (std17 類 99, 檔案代號 11)
                dataGrid1.Print(Me, 11, Me.Text, "單位: 件")
            Case "xlsmain" 'Excel 範本維護 (sdcomExcel)
                Dim lDlg As New sdcomExcel
                showResult(lDlg.xlsMain(99, "", "", Me))
            Case "chart"   '圖形 (sdcharts): 選取的儲存格
                ' Selecting every cell makes the chart cover the whole grid.
                dataGrid1.SelectAll()
                Dim lChart As New sdcharts
                lChart.setGraphic(0, Me.Text, "", dataGrid1)
            Case "kendo"   '圖形網頁 (std15 樣板)
                dataGrid1.Print(Me, 101, Me.Text, "")
            Case "search"  '定義查詢 (sdsearch)
                ' The grid is refilled with each distinct type and rptid pair from reports with
                ' lastver above 0. Rows.Add puts them in the first two of the twelve columns
                ' readData created.
                Dim lDt As DataTable = comDB.tableOpenParm(1, "select distinct type, rptid from std06 where lastver>0 order by type, rptid")
                dataGrid1.RowCount = 0
                For Each lRow As DataRow In lDt.Rows
                    dataGrid1.Rows.Add(lRow("type"), lRow("rptid"))
                Next
                dataGrid1.SelectAll()
                Dim lSearch As New sdsearch
                ' A return of 1 shows the query text left in the shared sdsearch.gQuerySql; any
                ' other return clears the result.
                If lSearch.setShow(1, dataGrid1) = 1 Then showResult(sdsearch.gQuerySql) Else showResult("")
            Case "fldid"   '欄位選取 (sdselFldid)
                dataGrid1.RowCount = 0
                Dim lSel As New sdselFldid
                lSel.getField(0, 1, 1, 9, 0, dataGrid1, "", Me)
                ' The result is the count and a colon. When at least one field was chosen, the
                ' values at rtnSsp(0, 10) and rtnSsp(0, 9) follow; with none the result is just
                ' 0:.
                showResult(Format(lSel.rtnCnt, "") & ":" & If(lSel.rtnCnt > 0, lSel.rtnSsp(0, 10) & " " & lSel.rtnSsp(0, 9), ""))
            Case "date"    '日期選單 (comDate)
                comDate.getDateForm(fdate)
                ' Only a positive value reaches the working-day calculation below.
                Dim lDate As Integer = common.getInt(fdate.Text)
                ' The end date keeps the year and month and puts getDays for that year and month
                ' in the day digits. For 1150315, Int(lDate / 100) * 100 is 1150300, the year is
                ' 115 and the month is 3.
                If lDate > 0 Then showResult(fdate.Text & " 至月底工作日: " & Format(comDate.getDateDif(1, lDate, Int(lDate / 100) * 100 + comDate.getDays(Int(lDate / 10000), Int(lDate / 100) Mod 100)), ""))
            Case "selcode" '機關選取 (sdSelCode)
                Dim lSel As New sdSelCode(1)
                ' On a return of 1 the selected organisations are shown as a condition on orgid
                ' joined with and; otherwise the result is cleared.
                If lSel.selectItem(1) = 1 Then showResult(lSel.getSql(1, " and ", "orgid")) Else showResult("")
            Case "content" '內容編輯 (sdContent, aam02)
                Dim lCon As New sdContent
                content1.Visible = True
                lCon.readData(1, 1, 1, 1, 1, common.sUserOrg)
                ' The stored text is loaded into content1 before editing, and contentWrite later
                ' saves the box back under the same keys and the user's organisation.
                content1.Text = lCon.curData(1)
                lCon.editContent(1, content1)
                lCon.contentSetItem(1, content1)
                lCon.contentWrite(1, 1, 1, 1, 1, common.sUserOrg, common.sUserOrg)
                showResult(content1.Text)
            Case "edit"    '文字編輯 (sdEdit)
                Dim lEdit As New sdEdit
                ' The current result text is the starting text, and the edited text replaces it.
                showResult(lEdit.editText(0, rtnText.Text))
            Case "moveobj" '版面框 (moveObj)
                showLayout()
            Case "sd17000" '檢核、轉檔、報表 (sd17000)
                ' 統計期等由參數帶入 (ymf=, ymt=, type=, fclsid=)
                Dim lForm As New sd17000
                lForm.showInit1()
                lForm.sd17000_SetInitValue(0)
                ' setShow receives this form only after showInit1 and sd17000_SetInitValue have
                ' prepared the dialog.
                lForm.setShow(Me)
            Case "cer"     '憑證檢核 (sdXml, 需讀卡機 DLL)
                ' The PIN comes from the pin= parameter, and sdXml.ECErrMsg is shown whatever the
                ' outcome.
                sdXml.checkCer(common.getCmdAssign("pin"))
                showResult(sdXml.ECErrMsg)
            Case "help"    '操作說明 (sdexample.docx)
                showHelpProc()
            Case "info"    '系統資訊 (helpForm)
                ' helpMsg is set first; PerformClick then runs the sysInfo handler as if the user
                ' had pressed the button.
                helpMsg = "使用者: " & common.sUserid & vbCrLf & "程式: " & common.gPgmId & vbCrLf & "資料庫: " & comDB.DBSet(1).DBNM
                sysInfo.PerformClick()
        End Select
        ' Mono: 對話視窗以 Hide 結束 ShowDialog 時, 不會恢復呼叫端視窗的 Enabled
        Me.Enabled = True
    End Sub

    ''' <summary> 版面框: 報表 (std06) 第一頁的欄位及定字位置 </summary>
    Sub showLayout()
        ' Ordering by type, rptid, rptpage and ver and taking the top row picks one page; with the
        ' seeded data it is page 1 of report 101.
        Dim lDt As DataTable = comDB.tableOpenParm(1, "select top (1) * from std06 where lastver>0 order by type, rptid, rptpage, ver")
        Dim lData As String = "", lCnt As Integer = 0
        ' With no report the method leaves before touching any control, so the grid stays visible.
        If lDt.Rows.Count = 0 Then Exit Sub
        dataGrid1.Visible = False
        mainPanel.Visible = True
        ' Twenty-one slots are allocated, and entries are stored from slot 1 up, one per FLD or
        ' CST mark.
        ReDim subCom.pgmFld(20), subCom.pgmCst(20)
        ' A fresh moveObj is made on every call and placed on mainPanel.
        gMove = New moveObj
        mainPanel.Controls.Add(gMove)
        Dim lLine As New garvavan.com.Label With {.Visible = False}, lMsg As New garvavan.com.Label With {.AutoSize = True}
        mainPanel.Controls.Add(lMsg)
        ' The scroll bars and list box are new and never added to the panel. The hidden lLine
        ' label is passed four times, and lMsg is the visible label added above.
        gMove.setInit(mainPanel, New HScrollBar, New VScrollBar, New garvavan.com.listBox With {.Visible = False}, lLine, lLine, lLine, lLine, lMsg)
        gMove.clearShow()
        ' Slot 5 reads the content memo of the chosen row. Each memoGetMark call returns the next
        ' mark and puts its text in lData.
        comText.memoStart(5, lDt.Rows(0), "content")
        Do
            Select Case comText.memoGetMark(5, lData)
                ' FLD and CST marks are handled alike, and both go into pgmFld.
                Case "FLD", "CST"
                    lCnt += 1
                    Dim lFld As New subCom.TypeFld
                    ' Items stack down the left edge three units apart, each four wider than its
                    ' text. The third mark, 單位: 千元, gets top 9 and width 10.
                    lFld.top = lCnt * 3 : lFld.left = 2 : lFld.width = Len(lData) + 4 : lFld.height = 2
                    lFld.fldName = lData : lFld.format = lData : lFld.enable = 1
                    subCom.pgmFld(lCnt) = lFld
                    ' addShow is called once per stored entry, right after that entry is set.
                    gMove.addShow(2, lCnt)
                ' An END or empty mark ends the page; any other mark is passed over and reading
                ' continues.
                Case "END", ""
                    Exit Do
            End Select
        Loop
        ' The moveObj control itself is hidden, and drawing comes from paintData on the panel's
        ' Paint event.
        gMove.Visible = False
        AddHandler mainPanel.Paint, AddressOf gMove.paintData
        ' 點選項目: 版面框套在項目上, 拖曳後再點選時寫回位置
        AddHandler mainPanel.MouseDown, Sub(s, ev)
                                            ' Only a positive index from getObjIndex, an item
                                            ' under the mouse, is handed to setOjbect.
                                            Dim lIdx As Integer = gMove.getObjIndex(2, ev)
                                            If lIdx > 0 Then gMove.setOjbect(lIdx)
                                            ' Every click lists all items again as name: top, left
                                            ' with one decimal, for example 200000001 工業產值: 6.0,
                                            ' 2.0, so moved positions show after the next click.
                                            showResult(String.Join(vbCrLf, Enumerable.Range(1, gMove.showCnt).Select(Function(i) subCom.pgmFld(i).fldName & ": " & Format(subCom.pgmFld(i).top, "0.0") & ", " & Format(subCom.pgmFld(i).left, "0.0"))))
                                        End Sub
        ' Refresh forces a paint, so the items appear without waiting for another redraw.
        mainPanel.Refresh()
        ' The count shown is showCnt, the same number the click handler lists.
        showResult(Format(gMove.showCnt, "") & " 項")
    End Sub
End Class
