' Loads query results into DataSets and walks them row by row through shared database slots
' (DBSet) and table slots (TblSet). A caller first runs tableReaderOpen, which opens a connection
' and prepares a data adapter in a TableCls; tableOpenItem then fills the DataSet under the table
' id "tbl" plus the slot number, or for web-mode databases sends the SQL through webQuery and
' turns the XML reply into a table with webQueryAppend. setTableRow, getTableEOF, getTableRow and
' setTableRowNext then move a cursor (curPos) over that table, with -1 marking the end.
' tableReader returns a forward-only RowReader instead, which tableReaderClose releases. Option
' Compare Text makes every InStr and string comparison here ignore case, which the keyword checks
' in checkSetTimeout and the deadlock test depend on.
Option Compare Text
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.Threading

Partial Public Class comDB


    '資料庫設定暫存區---------------------------------------------------------

    '=== appendTable : 開啟資料庫資料集 ===
    Public Shared Function tableOpenItem(
                               lDB As Integer, ByRef lDs As DataSet, ByRef lTableCls As TableCls,
                               ByRef lDsIdx As Integer, lSql As String, lTable As String) As Integer

        ' -- parm --
        ' =lDB= 資料庫代號
        ' =lDs= 資料集名稱
        ' =lTableCls= 傳回既有的物件
        ' =lDsIdx= 傳回資料表編號
        ' =lSql= 送出的SQL指令
        ' =lTable= 原本的資料表格名稱
        ' -- return --
        ' =0 : 失敗
        ' =-1 : 成功

        Dim Response As Integer = 0
        ' lstart and lCount are declared above the L_open label, so they keep their values across
        ' deadlock retries: lstart is the first attempt's time and lCount is the number of retries
        ' made so far.
        Dim lErr As Exception
        Dim lstart As Long = Now.Ticks
        Dim lCount As Integer = 0

' The deadlock handler jumps back here after reopening the slot, so the whole dispatch runs again
' with the new lDs and lTableCls.
L_open:
        setDBMsg("")
        ' Records the SQL being run in curSql; a Nothing lSql is stored as an empty string.
        curSql = If(lSql, "")

        Try
            With lTableCls

                ' dbMode is copied from DBSet(lDB).mode by tableReaderOpen: 0 and 1 use the
                ' SqlClient adapter in reader1, 2 uses the OleDb adapter in reader2, and 3 queries
                ' over the web.
                Select Case .dbMode

                    Case 0, 1  'SQLSERVER,mySQL

                        ' Removes any earlier table with this id from the database-level DataSet;
                        ' a failure here is caught and ignored so it cannot stop the fill.
                        Try
                            '虛擬記憶體超過時將資料表清除
                            If DBSet(lDB).DS.Tables.Contains(.tableid) Then DBSet(lDB).DS.Tables.Remove(.tableid)
                        Catch ex As Exception
                            lErr = ex
                        End Try

                        ' Fill needs the adapter that tableReaderOpen put in reader1. The adapter
                        ' is dropped right after, so a second call without reopening throws and
                        ' ends in the Catch below.
                        .reader1.Fill(lDs, .tableid)    '處理百筆的資料集

                        .conn1.Close()
                        .reader1 = Nothing

                        ' Returns -1 only if the table has at least one row; a query that returns
                        ' zero rows gives 0, the same value as a failure.
                        If lDs.Tables.Contains(.tableid) Then
                            If lDs.Tables(.tableid).Rows.Count > 0 Then Response = -1
                        Else
                            Response = 0
                        End If
                        Return Response

                    Case 2

                        .reader2.Fill(lDs, .tableid)    '處理百筆的資料集

                        .conn2.Close()
                        .reader2 = Nothing
                        If lDs.Tables.Contains(.tableid) Then
                            If lDs.Tables(.tableid).Rows.Count > 0 Then Response = -1
                        Else
                            Response = 0
                        End If
                        Return Response

                    Case 3 'web
                        Dim lParms(3) As String
                        Dim lData(0)() As Byte
                        Dim lPtr2 As Integer
                        Dim lRecData As String
                        Dim lMsg As String, lMsg1 As String, lMsg2 As String
                        ' A nonzero checkDupTable result sends the query through the local
                        ' data-file cache keyed by SQL and table name. On a cache miss the query
                        ' runs and its reply is stored for the next call.
                        lPtr2 = comIO.checkDupTable(lTable)
                        lParms(1) = lSql
                        lParms(2) = lTable
                        lParms(3) = "1"
                        If lPtr2 Then
                            lRecData = comIO.getDataFile(1, lSql, lTable)
                            If Len(lRecData) = 0 Then
                                lRecData = webQuery(lDB, 1, lParms, lData)
                                comIO.setDataFile(1, lSql, lTable, lRecData)
                            End If
                        Else
                            ' Unless the connect string contains "xmlsvr.jsp", an SQL block
                            ' comment carrying the user, unit, program id, optional function id
                            ' and timeout is appended after sRtnMark, so the server receives the
                            ' caller details with the query. Only uncached queries get it.
                            If InStr(1, DBSet(lDB).connect, "xmlsvr.jsp") = 0 Then
                                lParms(1) &= sRtnMark & " /* uid:" & sUserid & " unit:" & sUserOrg & " pgmid:" & gPgmId
                                If Len(gPgmFunid) > 0 Then lParms(1) &= " funid:" & gPgmFunid
                                lParms(1) &= " timeout:" & Format(getTimeOut(DBTimeOut)) & " */"
                            End If
                            lRecData = webQuery(lDB, 1, lParms, lData)
                        End If
                        ' A reply holding the "#err#" marker is a server error. getCmdItem
                        ' extracts its message; unit mode 19 puts the SQL and the masked
                        ' connection string in the heading, mode 21 shows nothing, and any other
                        ' mode puts them in the detail part.
                        If InStr(lRecData, "#err#") Then
                            lMsg = getCmdItem("#err#", lRecData)
                            Select Case sUnitMode
                                Case 19
                                    lMsg1 = "資料庫錯誤A:" & lMsg & " >> " & vbCrLf &
                                            lSql & ":" & Format(lDB) & ":" & hideParm(DBSet(lDB).connect)
                                    lMsg2 = ""
                                    showDBMessage(lMsg1, lMsg2)
                                Case 21
                                Case Else
                                    lMsg1 = "資料庫錯誤B:"
                                    lMsg2 = lMsg & ">>" & lSql & ":" & Format(lDB) & ":" & hideParm(DBSet(lDB).connect)
                                    showDBMessage(lMsg1, lMsg2)
                            End Select
                            setDBMsg(lMsg)
                            gClearDBMk = 1
                            Return 0
                        Else
                            ' A reply without an error marker is parsed into lDs, and its row
                            ' count decides the return value.
                            Return webQueryAppend(lDB, lRecData, lDs, lTableCls, lSql, lTable)
                        End If

                    Case 5
                End Select
            End With

        Catch ex As Exception
            '2008/09/12 檢查是否為死結
            Dim lMsg234 As String, lMsg235 As String
            lErr = ex
            ' Closes the SqlClient connection before any retry, so the failed attempt does not
            ' keep it open.
            If lTableCls IsNot Nothing AndAlso lTableCls.conn1 IsNot Nothing Then lTableCls.conn1.Close()
            lMsg234 = lErr.ToString()

            If sLogMode = 0 Then
                ' A deadlock is detected only by its text in the exception, and only when sLogMode
                ' is 0; other errors skip straight to the mail and message steps.
                If InStr(lMsg234, "死結") > 0 OrElse
                    InStr(1, lMsg234, "deadlock") > 0 Then
                    ' Allows six retries: lCount goes from 0 up to 6, and the seventh deadlock
                    ' jumps to the error message.
                    If lCount > 5 Then GoTo lErr009
                    lCount += 1
                    ' The sleep length is the time since the first attempt divided by tickBase,
                    ' capped at 60, plus 5. For example, an elapsed value of 12 sleeps 17, and 100
                    ' is capped and sleeps 65.
                    Dim lCount2 As Long = (Now.Ticks - lstart) / tickBase
                    If lCount2 > 60 Then lCount2 = 60
                    Call setSleep(lCount2 + 5)
                    '重開資料集
                    TblSet(lDsIdx) = New TableCls
                    Call tableReaderOpen(lDB, TblSet(lDsIdx), lDsIdx, lSql, lTable)
                    lDs = DBSet(lDB).DS
                    lTableCls = TblSet(lDsIdx)
                    GoTo L_open
                End If
                ' lCount above 0 means earlier deadlock retries ran before this non-deadlock
                ' error. A notice with the user, program, retry count, elapsed time, error, SQL,
                ' masked command and version is queued by mail.
                If lCount > 0 Then
                    Call comMail.insertMail(0, sSmtpMail, sSmtpName, "dbsupport@vendor.example", "",
                                            "deadlock (open End)",
                                            sUserid & ":" & gPgmId & ":" & Format(lCount) &
                                            " (" & Format((Now.Ticks - lstart) / tickBase) & ") " &
                                            lMsg234 & sRtnMark & lSql & sRtnMark & ":" &
                                            gPgmId & ":" & hideParm(sCommand) & sRtnMark & getVer(),
                                            "")
                    ' Unit mode 1 sends a second notice from the user's own mail, but only when
                    ' the first database's connect string contains a particular marker.
                    Select Case sUnitMode
                        Case 1
                            If InStr(1, DBSet(1).connect, "custst1") > 0 Then
                                Call comMail.insertMail(0, sUserMail, sUserName, "dbadmin@agency.example", "",
                                                        "deadlock (open End)",
                                                        sUserid & ":" & gPgmId & ":" & Format(lCount) &
                                                        " (" & Format((Now.Ticks - lstart) / tickBase) & ") " &
                                                        lMsg234 & sRtnMark & lSql & sRtnMark & ":" &
                                                        gPgmId & ":" & hideParm(sCommand) & sRtnMark & getVer(),
                                                        "")
                            End If
                    End Select
                End If
' Reached by falling through or after the retries run out. The message is shown only while
' DBshowMsg is 0, and tableOpenNoErr sets it to 1 to hide it.
lErr009:
                If DBshowMsg = 0 Then
                    lMsg234 = "資料讀取錯誤:"
                    lMsg235 = setDBMsg(lErr.ToString()) & " :" & lSql
                    showDBMessage(lMsg234, lMsg235)
                End If
            End If
        End Try

        ' Every failure path, and any dbMode not handled above, including 5, returns 0.
        Return 0

    End Function
    '
    Public Shared Function webQueryAppend(
                               lDB As Integer, lRecData As String, ByRef lDs As DataSet,
                               ByRef lTableCls As TableCls, lSql As String, lTable As String) As Integer

        ' The reply XML holds a "fld" table listing each column's name and type and a "row" table
        ' whose values are read by position in the same order.
        Dim lDsInner As New DataSet
        Dim lDtInner As New DataTable
        Dim lCurRowData As DataRow
        Dim lRows As Integer = 0
        Dim lSysSeq As Integer = -1
        Dim lPtr3 As Integer
        Dim lStr1(10) As String
        Dim lStr2(10) As String
        ' sQxeMark2 is saved and set to 1 during parsing. Every exit after parsing starts puts it
        ' back: a missing fld table, normal completion, and the Catch.
        Dim lQxeMark2 As Integer = sQxeMark2

        ' An empty reply returns 0 without adding any table to lDs.
        If String.IsNullOrEmpty(lRecData) Then
            Return 0
        End If

        Try
            sQxeMark2 = 1
            Using iReader As IO.StringReader = New IO.StringReader(lRecData)
                lDsInner.ReadXml(iReader)
            End Using
            If lDsInner.Tables.Contains("fld") = False Then
                sQxeMark2 = lQxeMark2
                Return 0
            End If
            '檢查欄位資料型態
            Dim lTableFld As DataTable = lDsInner.Tables("fld")
            Dim lRowCnt As Integer = lTableFld.Rows.Count
            ' lFldType is indexed by column position, matching the positional reads from the row
            ' table below.
            Dim lFldType(lRowCnt - 1) As Integer
            Dim lAllFld As New Dictionary(Of String, Integer)
            Dim lDataRow As DataRow

            For lCur As Integer = 0 To lRowCnt - 1
                lDataRow = lTableFld.Rows(lCur)
                Dim lFldName As String = lDataRow("name").ToString()
                '注意原:如果是unicode jst要先改成big5
                Dim lFldMode As Integer = Val(lDataRow("type"))
                ' When jspMk is 1, the server's type codes are mapped to the internal ones: 2, 3
                ' and 4 become 1 (Int64), 6 and 7 become 2 (Double), 11 becomes 20, and anything
                ' else becomes 10 (text). For example, a type 7 column becomes Double. No mapped
                ' code is 30, so date columns appear only without jspMk.
                If DBSet(lDB).jspMk = 1 Then
                    Select Case lFldMode
                        Case 2, 3, 4
                            lFldMode = 1
                        Case 6, 7
                            lFldMode = 2
                        Case 11
                            lFldMode = 20
                        Case Else
                            lFldMode = 10
                    End Select
                End If
                lFldType(lCur) = lFldMode
                ' lAllFld keeps only the first type for a name. Adding a repeated name to
                ' lDtInner's columns throws, and the parse then ends in the Catch and returns 0.
                If lAllFld.ContainsKey(lFldName) = False Then
                    lAllFld.Add(lFldName, lFldMode)
                End If
                ' A "sysseq" column, matched in any case, is always Int64 whatever its declared
                ' type, because its value is replaced with the row number below.
                If lFldName.ToLower() = "sysseq" Then
                    lSysSeq = lCur
                    lDtInner.Columns.Add(lFldName, GetType(Int64))
                Else
                    ' Codes 1, 2, 30 and 10 map to Int64, Double, DateTime and String. Every other
                    ' code, including 20, becomes a byte-array column.
                    Select Case lFldMode
                        Case 1
                            lDtInner.Columns.Add(lFldName, GetType(Int64))
                        Case 2
                            lDtInner.Columns.Add(lFldName, GetType(Double))
                        Case 30
                            lDtInner.Columns.Add(lFldName, GetType(DateTime))
                        Case 10
                            lDtInner.Columns.Add(lFldName, GetType(String))
                        Case Else
                            lDtInner.Columns.Add(lFldName, GetType(Byte()))
                    End Select
                End If
            Next lCur

            If lDsInner.Tables.Contains("row") Then
                Dim lTableRow As DataTable = lDsInner.Tables("row")

                '開始載入DataTable
                lDtInner.BeginLoadData()

                ' Each source row is read by index 0 to lRowCnt-1. A row table with fewer columns
                ' than fld rows throws and ends in the Catch.
                For Each lCurRowData In lTableRow.Rows
                    Dim NewRow As DataRow = lDtInner.NewRow()
                    lRows += 1
                    For lCount As Integer = 0 To lRowCnt - 1
                        Dim lFldValue As Object = lCurRowData(lCount)
                        '檢查是否有null
                        If IsDBNull(lFldValue) OrElse lFldValue Is Nothing Then
                            ' Nulls become 0 for numbers, 1 Jan 1911 for dates, and an empty
                            ' string for other types. Type 20 is left as DBNull.
                            Select Case lFldType(lCount)
                                '可以不設定
                                Case 1, 2
                                    NewRow.Item(lCount) = 0
                                Case 20
                                Case 30
                                    NewRow.Item(lCount) = New DateTime(1911, 1, 1)
                                Case Else
                                    NewRow.Item(lCount) = ""
                            End Select
                        Else
                            Select Case lFldType(lCount)
                                ' Entity and @nn@ markers are replaced only when the text contains
                                ' "&" or "@". The pairs are collected in lStr1 and lStr2, with
                                ' lPtr3 as their count, and then applied by MultiReplace; for
                                ' example "a@23@b" becomes "a", a CRLF, then "b".
                                Case 10, 20
                                    Dim lFldValue1 As String = lFldValue.ToString()
                                    '改成paraValue Collection後由client decode
                                    If lFldValue1.Contains("&") OrElse lFldValue1.Contains("@") Then
                                        lPtr3 = 0
                                        setMultiReplace(lStr1, lStr2, "&lt;", "<", lPtr3)
                                        setMultiReplace(lStr1, lStr2, "&gt;", ">", lPtr3)
                                        setMultiReplace(lStr1, lStr2, "&amp;", "&", lPtr3)
                                        setMultiReplace(lStr1, lStr2, "@23@", vbCrLf, lPtr3)
                                        setMultiReplace(lStr1, lStr2, "@13@", vbCr, lPtr3)
                                        setMultiReplace(lStr1, lStr2, "@10@", vbLf, lPtr3)
                                        lFldValue1 = MultiReplace(lFldValue1, lStr1, lStr2, lPtr3)
                                    End If
                                    ' Text that starts with "~|", "~$" or "~@" goes through
                                    ' getQxeEncode mode 2 before being stored.
                                    Dim lFldMk = Mid(lFldValue1, 1, 2)
                                    If lFldMk = "~|" OrElse lFldMk = "~$" OrElse lFldMk = "~@" Then
                                        lFldValue1 = getQxeEncode(2, lFldValue1)
                                    End If
                                    ' Type 20 values are restored with restoreXml when jspMk is
                                    ' nonzero, and otherwise with decodeStream, starting from
                                    ' fresh zero pointers each time.
                                    If lFldType(lCount) = 20 Then
                                        If DBSet(lDB).jspMk Then
                                            NewRow.Item(lCount) = restoreXml(lFldValue1)
                                        Else
                                            Dim lPtr As Integer = 0
                                            Dim lPtr127 As Integer = 0
                                            NewRow.Item(lCount) = decodeStream(lPtr, lFldValue1, lPtr127)
                                        End If
                                    Else
                                        NewRow.Item(lCount) = lFldValue1
                                    End If
                                Case 1, 2
                                    NewRow.Item(lCount) = lFldValue
                                Case 30
                                    ' Empty date text becomes 1 Jan 1911. Any other text is
                                    ' assigned as is and converted by the DateTime column, so text
                                    ' that cannot be parsed throws into the Catch.
                                    Dim lDateExpr As String = lFldValue.ToString()
                                    If lDateExpr.Length = 0 Then
                                        NewRow.Item(lCount) = New DateTime(1911, 1, 1)
                                    Else
                                        NewRow.Item(lCount) = lFldValue
                                    End If
                                Case Else
                                    NewRow.Item(lCount) = lFldValue
                            End Select
                        End If
                    Next lCount

                    'DataRow設定sysSeq欄位編號
                    If lSysSeq >= 0 Then
                        NewRow.Item(lSysSeq) = lRows
                    End If

                    lDtInner.Rows.Add(NewRow)
                Next

                '關閉記憶體載入 DataTable
                lDtInner.EndLoadData()
            End If

            sQxeMark2 = lQxeMark2

            ' AcceptChanges marks the loaded rows as unchanged, so they do not count as pending
            ' inserts.
            lDtInner.AcceptChanges()
            lDtInner.TableName = lTableCls.tableid
            ' The table takes the slot's tableid. If lDs already holds a table of that name,
            ' Tables.Add throws and the method returns 0, which is why tableReaderOpen removes the
            ' old table first.
            lDs.Tables.Add(lDtInner)

            ' Same convention as tableOpenItem: -1 for at least one row, and 0 for an empty result
            ' or a failure.
            If lDtInner.Rows.Count > 0 Then
                Return -1
            Else
                Return 0
            End If

        Catch ex As Exception
            ' Any failure while parsing or loading shows the SQL with the exception message,
            ' restores sQxeMark2, and returns 0.
            Dim lMsg1 As String = "資料庫無法處理:"
            Dim lMsg2 As String = lSql & ":" & ex.Message
            showDBMessage(lMsg1, lMsg2)
            sQxeMark2 = lQxeMark2
            Return 0
        End Try

    End Function
    '資料庫關閉

    Public Shared Function tableReaderClose(ByRef lReader As RowReader) As Integer
        ' On Error Resume Next lets each later close still run when an earlier one fails. Table1
        ' is disposed only on the SqlClient path. The OleDb reader was opened with
        ' CloseConnection, so closing Reader2 also closes its connection.
        On Error Resume Next
        If lReader IsNot Nothing Then
            If lReader.Reader1 IsNot Nothing Then
                lReader.Reader1.Close()
                lReader.Reader1.Dispose()
                lReader.Table1.Dispose()
            End If
            If lReader.Reader2 IsNot Nothing Then
                lReader.Reader2.Close()
                lReader.Reader2.Dispose()
            End If
            If lReader.conn IsNot Nothing Then
                lReader.conn.Close()
                lReader.conn.Dispose()
            End If
        End If
        ' Clears the caller's reference through ByRef, so the RowReader should not be used after
        ' this call.
        lReader = Nothing
        Return 0
    End Function
    '開啟資料集並傳回 rowreader物件
    Public Shared Function tableReader(ByRef lDb As Integer, ByRef lSql As String) As RowReader
        ' A timeout of 0 selects the 60-second default in the overload below.
        Return tableReader(lDb, lSql, 0)
    End Function

    Public Shared Function tableReader(ByRef lDb As Integer, ByRef lSql As String, lTimeOut As Integer) As RowReader
        Dim reader1 As SqlDataReader
        Dim reader2 As OleDb.OleDbDataReader

        setDBMsg("")
        ' SQL comments are stripped, and the ByRef lSql hands the cleaned text back to the caller.
        lSql = getSqlInjection(lSql)

        Dim lReader As New RowReader
        Try

            ' For modes 0 and 1 the connection stays in lReader.conn and must be released with
            ' tableReaderClose. For mode 2 the connection closes together with its reader.
            Select Case DBSet(lDb).mode
                Case 0, 1   'ms sql / mysql
                    lReader.conn = New SqlConnection
                    With lReader.conn
                        .ConnectionString = DBSet(lDb).connect
                        .Open()
                    End With

                    lReader.comm = New SqlCommand(lSql, lReader.conn)
                    If lTimeOut = 0 Then
                        lReader.comm.CommandTimeout = 60
                    Else
                        lReader.comm.CommandTimeout = lTimeOut
                    End If
                    reader1 = lReader.comm.ExecuteReader
                    lReader.Reader1 = reader1
                    ' Table1 holds the result's schema table, so callers can find column names and
                    ' types without reading a row.
                    lReader.Table1 = reader1.GetSchemaTable()
                    gReadTick = Now.Ticks
                    Return lReader
                Case 2  'access
                    Dim lConn2 As OleDb.OleDbConnection
                    Dim lComm2 As OleDb.OleDbCommand

                    lConn2 = New OleDb.OleDbConnection
                    With lConn2
                        .ConnectionString = DBSet(lDb).connect
                        .Open()
                    End With
                    lComm2 = New OleDb.OleDbCommand(lSql, lConn2)
                    If lTimeOut = 0 Then
                        lComm2.CommandTimeout = 60
                    Else
                        lComm2.CommandTimeout = lTimeOut
                    End If
                    reader2 = lComm2.ExecuteReader(CommandBehavior.CloseConnection)
                    lReader.Reader2 = reader2
                    lReader.Table1 = reader2.GetSchemaTable()
                    Return lReader
                ' Mode 3, any other mode, and any failure after cleanup all return a new RowReader
                ' on which this method has set no reader.
                Case 3
            End Select
        Catch ex As Exception
            Dim lMsg3 As String = "tableReaderOpen Err 3"
            Dim lMsg4 As String = setDBMsg(ex.ToString()) & "> " & Format(lDb) & " > " & hideParm(DBSet(lDb).connect) & " > " & lSql
            showDBMessage(lMsg3, lMsg4)
            tableReaderClose(lReader)
        End Try
        Return New RowReader

    End Function

    '開啟資料集供讀取時使用
    Public Shared Function tableReaderOpen(
                     ByRef lDb As Integer, ByRef lTableCls As TableCls,
                     ByRef lDsIdx As Integer, ByRef lSql As String, ByRef lTable As String) As Integer

        ' -- parm --
        ' =lDB= 資料庫代號
        ' =lTableCls= 傳回既有的物件
        ' =lDsIdx= 傳回資料表編號
        ' =lSql= 送出的SQL指令
        ' =lTable= 原本的資料表格名稱
        ' -- return --
        ' =0 : 失敗
        ' =-1 : 成功

        Err.Clear()

        ' All the slot settings are written before connecting, so even a failed open leaves
        ' orgtbl, tableid, dbidx, dbMode and sql filled in.
        With lTableCls

            '資料庫未開啟 則開啟資料庫
            Call dataBaseOpen(lDb)

            '設定SQL,tableid
            lSql = getSqlInjection(lSql)
            .orgtbl = lTable
            ' The table id comes from the slot number; for example, slot 3 gives "tbl3", the name
            ' that tableOpenItem fills and setTableRow looks up.
            .tableid = "tbl" & Format(lDsIdx)
            .dbidx = lDb
            .dbMode = DBSet(lDb).mode
            .sql = lSql

            ' Drops a table left from an earlier use of this slot, so the later fill or web append
            ' does not collide with it; errors are ignored.
            Try
                '虛擬記憶體超過時將資料表清除
                If DBSet(lDb).DS.Tables.Contains(.tableid) Then DBSet(lDb).DS.Tables.Remove(.tableid)
            Catch lErr3 As Exception
            End Try

            ' openmk stays 0 until an adapter is ready and becomes 1 after that; the web and
            ' dbuser modes never set it.
            .openmk = 0
            Try
                ' DBReadCnt counts opens and wraps back to 0 once it passes 10,000,000.
                DBReadCnt += 1
                If DBReadCnt > 10000000 Then DBReadCnt = 0
                Select Case .dbMode
                    Case 0, 1   'ms sql / mysql
                        .conn1 = New SqlConnection
                        With .conn1
                            .ConnectionString = DBSet(lDb).connect
                            .Open()
                        End With
                        Dim lComm1 = New SqlCommand(lSql, .conn1)
                        With lComm1
                            ' A nonzero checkSetTimeout result gives a 30-second timeout;
                            ' otherwise the shared DBTimeOut is used.
                            If checkSetTimeout(lSql) Then
                                .CommandTimeout = 30
                            Else
                                .CommandTimeout = DBTimeOut
                            End If
                        End With
                        ' Only the adapter is prepared here and no query runs yet. The connection
                        ' stays open until tableOpenItem runs Fill and closes it.
                        .reader1 = New SqlDataAdapter
                        .reader1.SelectCommand = lComm1
                        .openmk = 1
                        gReadTick = Now.Ticks
                        Return -1
                    Case 2  'access
                        .conn2 = New OleDb.OleDbConnection
                        With .conn2
                            .ConnectionString = DBSet(lDb).connect
                            .Open()
                        End With
                        Dim lComm2 = New OleDb.OleDbCommand(lSql, .conn2)
                        With lComm2
                            If checkSetTimeout(lSql) Then
                                .CommandTimeout = 30
                            Else
                                .CommandTimeout = DBTimeOut
                            End If
                        End With
                        .reader2 = New OleDb.OleDbDataAdapter
                        .reader2.SelectCommand = lComm2
                        .openmk = 1
                        Return -1
                    ' Web and dbuser modes report success without opening a connection, because
                    ' tableOpenItem does their work itself.
                    Case 3  'web
                        Return -1
                    Case 5  'dbuser
                        Return -1
                End Select
            Catch ex As Exception
                ' Any open or setup error shows the database, masked connection string, SQL and
                ' table, and the method returns 0.
                Dim lMsg3 As String = "tableReaderOpen Err 4"
                Dim lMsg4 As String = ex.ToString() & "> " & Format(lDb) & " > " & hideParm(DBSet(lDb).connect) & " > " & lSql & ">" & lTable
                showDBMessage(lMsg3, lMsg4)
            End Try
        End With
        Return 0

    End Function

    ''' <summary>
    ''' Returns -1, which means use the short 30-second timeout, only when sTimeMode is not
    ''' positive, the SQL has none of the keywords in the first list, and either sLogMode is
    ''' positive or the SQL has one of the spaced names in the second list. For example, "select *
    ''' from stc01" gives -1, but "select max(a) from stc01" gives 0 because of "max".
    ''' </summary>
    Public Shared Function checkSetTimeout(lSql As String) As Integer
        '型態，0:省略，1:啟動
        Select Case sTimeMode
            Case Is > 0
                Return 0
        End Select
        If InStr(1, lSql, " join") > 0 OrElse
            InStr(1, lSql, "group") > 0 OrElse
            InStr(1, lSql, "exists") > 0 OrElse
            InStr(1, lSql, "stl2") > 0 OrElse
            InStr(1, lSql, "stl3") > 0 OrElse
            InStr(1, lSql, "stm") > 0 OrElse
            InStr(1, lSql, "stw") > 0 OrElse
            InStr(1, lSql, "stc18") > 0 OrElse
            InStr(1, lSql, "std3") > 0 OrElse
            InStr(1, lSql, "max") > 0 Then
            Return 0
        End If
        If sLogMode > 0 OrElse
            InStr(lSql, " stl06 ") > 0 OrElse
            InStr(lSql, " stl07 ") > 0 OrElse
            InStr(lSql, " stc0") > 0 OrElse
            InStr(lSql, " stc1") > 0 OrElse
            InStr(lSql, " std1") > 0 Then
            Return -1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Asks webQuery in mode 3 for the result and writes the reply text unchanged to lFile,
    ''' replacing any existing file. The path is returned as given.
    ''' </summary>
    Public Shared Function genCsvFile(lDB As Integer, lSql As String, lFile As String) As String
        Dim lParms(2) As String
        Dim lData(0)() As Byte
        lParms(1) = lSql
        lParms(2) = ""
        Dim lRecData As String = webQuery(lDB, 3, lParms, lData)
        My.Computer.FileSystem.WriteAllText(lFile, lRecData, False)
        Return lFile
    End Function

    Public Shared Function genCsvFile(lDB As Integer, lSql As String) As String
        ' The name is getRandom(6) followed by ".csv" with no folder, so the file lands in the
        ' current directory.
        Dim lFile As String = getRandom(6) & ".csv"
        Return genCsvFile(lDB, lSql, lFile)
    End Function

    ''' <summary>
    ''' Hides error messages while tableOpen runs and then restores DBshowMsg. A non-empty DBErrMsg
    ''' afterwards counts as failure even if tableOpen returned success.
    ''' </summary>
    Public Shared Function tableOpenNoErr(lDb As Integer, lDsIdx As Integer, lSql As String, lTable As String) As Integer
        Dim lSave As Integer = DBshowMsg
        DBshowMsg = 1
        Dim lPtr As Integer = tableOpen(lDb, lDsIdx, lSql, lTable)
        DBshowMsg = lSave
        If Len(DBErrMsg) > 0 Then
            Return 0
        Else
            Return lPtr
        End If
    End Function

    ''' <summary>
    ''' Resets the cursor to row 0 and binds curTable to the slot's table in its database DataSet.
    ''' If that table is missing, curTable becomes Nothing and getTableEOF reports the end.
    ''' </summary>
    Public Shared Sub setTableRow(lDsIdx As Integer)
        With TblSet(lDsIdx)
            .curPos = 0
            .curTable = DBSet(.dbidx).DS.Tables(.tableid)
        End With
    End Sub

    Public Shared Function getTableEOF(lDsIdx As Integer) As Integer
        ' A missing slot or table reports -1, the same value as the end of the rows.
        If TblSet(lDsIdx) Is Nothing Then
            Return -1
        End If
        With TblSet(lDsIdx)
            If .curTable Is Nothing Then
                Return -1
            Else
                ' Returns 0 only while 0 <= curPos < row count; for example, with 3 rows, position
                ' 2 gives 0 and positions 3 or -1 give -1.
                If .curTable.Rows.Count > .curPos AndAlso .curPos >= 0 Then
                    Return 0
                Else
                    Return -1
                End If
            End If
        End With
    End Function

    Public Shared Function getTableRow(lDsIdx As Integer) As DataRow
        ' No bounds or Nothing check is made, so call this only after getTableEOF returns 0; a
        ' curPos of -1 throws.
        Return TblSet(lDsIdx).curTable.Rows(TblSet(lDsIdx).curPos)
    End Function

    Public Shared Sub setTableRowNext(lDsIdx As Integer)
        If TblSet(lDsIdx) Is Nothing Then Return
        With TblSet(lDsIdx)
            If .curTable Is Nothing Then Return
            ' Stepping past the last row sets curPos to -1 instead of the row count; with 3 rows,
            ' moving from position 2 gives -1. A call made at -1 moves back to row 0 when the
            ' table has rows.
            If .curTable.Rows.Count > .curPos + 1 Then
                .curPos += 1
            Else
                .curPos = -1
            End If
        End With
    End Sub

    Public Shared Sub setTableRowFirst(lDsIdx As Integer)
        ' Resets only the position without rebinding curTable, so the table from the last
        ' setTableRow is still the one read.
        TblSet(lDsIdx).curPos = 0
    End Sub


    Public Shared Function getSqlInjection(lKind As Integer, lSql As String) As String
        If String.IsNullOrEmpty(lSql) Then
            Return ""
        End If

        ' Line endings are normalized to LF first, so the line-comment scans below only need to
        ' stop at LF.
        lSql = lSql.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
        Dim lBuilder As New System.Text.StringBuilder(lSql.Length)
        Dim inString As Boolean = False      '是否在單引號字串內
        Dim inBlockComment As Boolean = False '是否在 /* */ 內
        Dim i As Integer = 0

        Do While i < lSql.Length
            Dim c As Char = lSql(i)

            '--- 1) 檢查目前是否已在某些 "忽略區域" 裡 ---
            If inBlockComment Then
                '如果正在 block comment 裡
                If c = "*"c AndAlso i + 1 < lSql.Length AndAlso lSql(i + 1) = "/"c Then
                    inBlockComment = False
                    i += 2
                Else
                    i += 1
                End If
                Continue Do
            End If

            ' Quotes are always copied. A doubled quote is copied as a pair and leaves the string
            ' state unchanged, both as an escape inside a string and as an empty literal outside
            ' one.
            If c = "'"c Then
                '單引號字串的開始或結束，檢查是否有雙單引號代表跳脫
                lBuilder.Append(c)
                If i + 1 < lSql.Length AndAlso lSql(i + 1) = "'"c Then
                    '連續兩個'代表跳脫的'
                    lBuilder.Append("'"c)
                    i += 2
                Else
                    inString = Not inString
                    i += 1
                End If
                Continue Do
            End If

            '--- 2) 如果 API 不幸讀到 Block Comment 的起始 /* 
            If Not inString AndAlso c = "/"c AndAlso
               i + 1 < lSql.Length AndAlso lSql(i + 1) = "*"c Then
                inBlockComment = True
                i += 2
                Continue Do
            End If

            '--- 3) 處理行註解 (--) ---
            '    -- comment goes until line end
            If Not inString AndAlso c = "-"c AndAlso
               i + 1 < lSql.Length AndAlso lSql(i + 1) = "-"c Then
                '已經看到 -- 註解行，直到行尾為止
                i += 2
                Do While i < lSql.Length AndAlso lSql(i) <> vbLf
                    i += 1
                Loop
                '不需在行尾再多加一個 vbLf, 因為原本行結尾就有 vbLf
                Continue Do
            End If

            '--- 4) 處理 # 行註解、行結尾 ---
            If Not inString AndAlso c = "#"c Then
                i += 1
                Do While i < lSql.Length AndAlso lSql(i) <> vbLf
                    i += 1
                Loop
                Continue Do
            End If

            '--- 5) 不屬於以上特殊情況，把字元 append 到結果 ---
            lBuilder.Append(c)
            i += 1
        Loop

        Return lBuilder.ToString()
    End Function

    Public Shared Function getSqlInjection(lSql As String) As String
        Return getSqlInjection(0, lSql)
    End Function

    Public Shared Function clearSqlInjection(lSql As String) As String
        Return clearSqlInjection(1, lSql)
    End Function

    Public Shared Function getSqlselfVar(lSql As String) As String
        Dim xstr() As String, ystr() As String
        Dim xMax As Integer
        ' The arrays and count filled by the four-argument overload are discarded; only its
        ' returned string is passed on.
        Return getSqlselfVar(lSql, xstr, ystr, xMax)
    End Function

End Class
