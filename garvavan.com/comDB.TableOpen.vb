' Loads query results into DataTables and keeps a shared date that follows the server clock.
' Results go either into the shared per-database DataSets or into result objects that the caller
' or a cache owns. Plain loads go through tableReaderOpen and then tableOpenItem.
' tableOpenTableDup adds a per-kind cache keyed by the SHA of the trimmed SQL, and
' tableOpenMultiInsert with tableOpenMultiTable can fill that cache from one batched web query.
' tableOpen uses DBSet(lDb).DS, which dataBaseOpen creates, and reshapes results whose SQL
' mentions sysrev or syscol. Option Compare Text makes the string comparisons here
' case-insensitive.
Option Compare Text
Imports System.Text
Partial Public Class comDB
    ''' <summary> get server date </summary>
    Public Shared Function getServerDateTime() As Integer
        ' Returns the current time as HHmmss with the server offset applied, and sets sDate and
        ' its derived parts. With database 1 in mode 3, the server is asked only while sServerDate
        ' is 0. Errors are skipped by Resume Next, so a bad reply falls through to local values.
        On Error Resume Next
        Dim sTimStr As String

        sTimStr = Format(Now(), "mmssfff")
        ' With no database 1 or with mode 0 the local clock is used, but the offset applied
        ' further down still uses sClientSecnds as last set.
        If DBSet(1) Is Nothing OrElse DBSet(1).mode = 0 Then
            sDate = getNowDate()
            getServerDateTime = Format(Now(), "HHmmss")
        Else
            Select Case DBSet(1).mode
                Case 0, 3
                    ' A change of local day clears the cached server date, so the server is asked
                    ' again.
                    If sClientDate <> getNowDate() Then
                        sServerDate = 0
                    End If

                    ' With sGetUser set and no cached date, the local date is taken as the server
                    ' date, which skips the query.
                    If sGetUser <> 0 AndAlso sServerDate = 0 Then
                        sServerDate = getNowDate()
                    End If
                    If sServerDate = 0 Then
                        Dim sErrMsg() As String
                        Dim sDataPass As Byte()()
                        Dim sDateTime As Long
                        ReDim sErrMsg(2), sDataPass(0)
                        ' The reply is read as one number yyyyMMddHHmmss; e.g. 20250315143005
                        ' splits into sDate 20250315 and time 143005.
                        sDateTime = Val(webQuery(1, 62, sErrMsg, sDataPass))
                        sDate = Int(sDateTime / 1000000)
                        getServerDateTime = sDateTime Mod 1000000
                        ' Dates in the 20240101 to 30001231 range are shifted down by 19110000, so
                        ' 20250315 becomes 1140315. Values already in 1130101 to 2551231 are kept,
                        ' and anything else falls back to the local date and time.
                        Select Case sDate
                            Case 20240101 To 30001231
                                sDate -= 19110000
                            Case 1130101 To 2551231
                            Case Else
                                sDate = getNowDate()
                                getServerDateTime = Format(Now(), "HHmmss")
                        End Select

                        ' Adding 19110000 back rebuilds a yyyy-MM-dd HH:mm:ss string. The server
                        ' time minus the local time, in seconds, is then stored for later calls.
                        Dim tstart As DateTime = DateTime.Parse(Format(sDate + 19110000, "0000-00-00") & " " & Format(getServerDateTime, "00:00:00"))
                        Dim tEnd As DateTime = DateTime.Now()
                        Dim diff As System.TimeSpan = tstart - tEnd
                        sClientSecnds = diff.TotalSeconds
                        ' Caching the server date and the local date it was taken on stops further
                        ' queries until the local day changes or closeAllDataBase clears them.
                        sServerDate = sDate
                        sClientDate = getNowDate()
                    End If
                Case Else
                    sDate = getNowDate()
            End Select
        End If
        ' Whatever was assigned above, the returned time is the local clock plus sClientSecnds.
        Dim dateTimeOffset = DateTime.Now.AddSeconds(sClientSecnds)
        getServerDateTime = Format(dateTimeOffset, "HHmmss")
        If sDate <= 0 Then
            sDate = getNowDate()
        End If
        ' Splits sDate into parts; e.g. 1140315 gives sDateYY 114, sDateYM 11403, sDateMM 3 and
        ' sDateDD 15, with sDateYM2 11402 as the previous month.
        sDateYY = Int(sDate / 10000)
        sDateYM = Int(sDate / 100)
        sDateMM = sDateYM Mod 100
        sDateDD = sDate Mod 100
        ' January steps back a year, so 1140115 gives sDateYM2 11312.
        If sDateMM = 1 Then
            sDateYM2 = (sDateYY - 1) * 100 + 12
        Else
            sDateYM2 = sDateYM - 1
        End If
    End Function
    ''' <summary>
    ''' Marks database lDb open with a new empty DataSet, creating its DBCls on first use. An index
    ''' that is already open is left untouched, and the result is -1 either way.
    ''' </summary>
    Public Shared Function dataBaseOpen(ByVal lDb As Integer) As Integer
        If dbOpen(lDb) > 0 Then
            dataBaseOpen = -1
            Exit Function
        End If
        initDB()
        If DBSet(lDb) Is Nothing Then
            DBSet(lDb) = New DBCls
        End If
        DBSet(lDb).DS = New DataSet
        dbOpen(lDb) = 1
        dataBaseOpen = -1
    End Function
    ''' <summary> close a database </summary>
    ''' <param name="lDb">database index</param>
    Public Shared Function dataBaseClose(ByVal lDb As Integer) As Integer
        ' Commits pending work on lDb before dropping its DataSet, then marks it closed and resets
        ' DBIdxCount to -1. Errors from any step are skipped by Resume Next, and the result is
        ' always -1.
        On Error Resume Next
        executeSqlCommit(lDb)
        If dbOpen(lDb) > 0 Then
            If Not IsNothing(DBSet(lDb)) Then DBSet(lDb).DS = Nothing
        End If
        dbOpen(lDb) = 0
        DBIdxCount = -1
        dataBaseClose = -1
    End Function
    ''' <summary> close all database </summary>
    Public Shared Sub closeAllDataBase()
        ' Clearing sClientDate and sServerDate makes the next getServerDateTime query the server
        ' again. Database indexes 0 to 5 are closed in turn.
        Dim l As Integer
        sClientDate = 0
        sServerDate = 0
        mailOpenMark = 0
        For l = 0 To 5
            dataBaseClose(l)
        Next
    End Sub
    ''' <summary> open reader </summary>
    ''' <param name="lDb">database index</param>
    ''' <param name="lSql">sql command</param>
    ''' <param name="lTable">table name</param>
    Public Shared Function tableOpenTable(ByVal lDb As Integer, ByVal lSql As String, ByVal lTable As String) As rtnTableCls
        ' Loads lSql into a DataSet owned by the returned object rather than the shared one, so
        ' the result outlives later loads. When the reader does not open or an error occurs, the
        ' object comes back with an empty DataSet and no table fields set, so callers should check
        ' table before use.
        Dim lCls As New rtnTableCls
        Dim lTableItm As New TableCls
        Dim lTableDsIdx As Integer
        Dim sTimstr As String

        ' sTimstr records progress, "A" before loading and "Ag" after, so the error message shows
        ' how far the load got.
        sTimstr = "A"
        ' Dataset indexes rotate from dbIdxBas upward; e.g. with dbIdxBas 100 and DBIdxCnt 5 the
        ' index is 105. The counter wraps to 0 once it passes dbIdxBas.
        lTableDsIdx = (DBIdxCnt Mod dbIdxBas) + dbIdxBas
        DBIdxCnt += 1
        If DBIdxCnt > dbIdxBas Then DBIdxCnt = 0
        lCls.ds = New DataSet
        Try
            If tableReaderOpen(lDb, lTableItm, lTableDsIdx, lSql, lTable) <> 0 Then
                tableOpenItem(lDb, lCls.ds, lTableItm, lTableDsIdx, lSql, lTable)
                lCls.table = lCls.ds.Tables(lTableItm.tableid)
                lCls.tableId = lTableItm.tableid
                lCls.rowCount = lCls.table.Rows.Count
                sTimstr += "g"
                lCls.dsIdx = lTableDsIdx
                lCls.dbIdx = lDb
            End If
            tableOpenTable = lCls
        Catch ex As Exception
            showDBMessage("tableReaderOpen Err:", gPgmId + ":" + sTimstr + ">" + ex.ToString + "> " + Format(lDb) + " > " + hideParm(DBSet(lDb).connect) + "   >   " + lSql + "  (" + lTable + ")")
            tableOpenTable = lCls
        End Try
    End Function
    ''' <summary>
    ''' Releases a result from tableOpenTable and swallows any exception. It removes any table with
    ''' the same id from the shared DataSet of that database, then disposes the result's DataSet and
    ''' table.
    ''' </summary>
    Public Shared Sub tableOpenTableClose(ByVal lRtnTable As rtnTableCls)
        Try
            If lRtnTable Is Nothing Then Exit Sub
            With lRtnTable
                If .ds Is Nothing Then Exit Sub
                If DBSet(.dbIdx).DS.Tables.Contains(.tableId) Then
                    DBSet(.dbIdx).DS.Tables.Remove(.tableId)
                End If
                ' When this result used the latest index, DBIdxCnt steps back, but only while it
                ' is above 1.
                If DBIdxCnt + dbIdxBas = .dsIdx Then
                    If DBIdxCnt > 1 Then DBIdxCnt -= 1
                End If

                .ds.Dispose()
                .table.Dispose()
            End With
        Catch ex As Exception
        End Try
        lRtnTable = Nothing
    End Sub
    ''' <summary>
    ''' Returns the trimmed first field of the first row of lSql. Results are memoized in
    ''' gTabReadList by the SHA of the SQL text alone, so lDb and lTable play no part in the key.
    ''' The load uses dataset slot 199, replacing whatever it held, and a load that does not open
    ''' caches and returns an empty string.
    ''' </summary>
    Public Shared Function tableReadData(ByVal lDb As Integer, lSql As String, ByVal lTable As String) As String
        Dim lListKey As String
        Dim lListVal As String
        Dim lRsTable As DataTable

        lListKey = getEncryptSha(lSql)
        If gTabReadList Is Nothing Then
            gTabReadList = New Collection
        End If
        If gTabReadList.Contains(lListKey) Then
            tableReadData = gTabReadList(lListKey)
            Exit Function
        End If
        lListVal = ""
        If tableOpen(lDb, 199, lSql, lTable) <> 0 Then
            lRsTable = tableGetSource(199)
            lListVal = Trim(lRsTable.Rows(0).Item(0))
        End If
        gTabReadList.Add(lListVal, lListKey)
        tableReadData = lListVal
    End Function
    ''' <summary>
    ''' Flags the cached tableOpenTableDup entry of kind lKind for this SQL, so its next request
    ''' reloads it instead of returning the cached table. The result is -1 whether or not an entry
    ''' matched.
    ''' </summary>
    Public Shared Function tableOpenReopen(ByVal lKind As Integer, ByVal lDb As Integer, ByVal lSql As String, ByVal lTable As String) As Integer
        Dim lIdx As Integer
        Dim iNull As Integer = -1

        lSql = getEncryptSha(Trim(lSql))
        For lIdx = 0 To gTblDupCnt(lKind) - 1
            If gTblDupSql(lKind, lIdx) = lSql Then
                gTblRtnTable(lKind, lIdx).reOpen = 1
                Return iNull
            End If
        Next
        tableOpenReopen = iNull
    End Function
    ''' <summary> select database and open reader process get value from getSource </summary>
    Public Shared Function tableOpenDup(ByVal lKind As Integer, ByVal lDb As Integer, ByVal lSql As String, ByVal lTable As String) As DataTable
        ' Same lookup as tableOpenTableDup, but only the table held by the result is returned.
        Return tableOpenTableDup(lKind, lDb, lSql, lTable).table
    End Function
    ''' <summary>
    ''' Uses cache kind 0.
    ''' </summary>
    Public Shared Function tableOpenTableDup(ByVal lDb As Integer, ByVal lSql As String, ByVal lTable As String) As rtnTableCls
        Return tableOpenTableDup(0, lDb, lSql, lTable)
    End Function
    ''' <summary>
    ''' Returns a cached result for the trimmed SQL under kind lKind, loading it when it is absent
    ''' or flagged by tableOpenReopen. The cached object itself is returned, so callers asking for
    ''' the same SQL share one table. gTblRtnTable holds results and gTblDupSql holds their SQL
    ''' hashes at the same slot. gTblDupCnt counts the used slots and gTblDupPos holds the last slot
    ''' filled.
    ''' </summary>
    Public Shared Function tableOpenTableDup(ByVal lKind As Integer, ByVal lDb As Integer, ByVal lSql As String, ByVal lTable As String) As rtnTableCls
        Dim lIdx As Integer
        Dim iNull As Integer = -1

        Dim lRowSql As String
        Dim lDupIdx As Integer
        Dim lGPos As Integer
        Dim lTableItm As TableCls
        Dim lTableDsIdx As Integer

        lSql = Trim(lSql)
        lRowSql = getEncryptSha(lSql)
        setDBMsg("")
        lDupIdx = iNull

        ' A hit with reOpen 0 returns at once. A flagged hit keeps lDupIdx, so the reload
        ' overwrites the same slot.
        For lIdx = 0 To gTblDupCnt(lKind) - 1
            If gTblDupSql(lKind, lIdx) = lRowSql Then
                lDupIdx = lIdx
                If gTblRtnTable(lKind, lIdx).reOpen = 0 Then
                    Return gTblRtnTable(lKind, lIdx)
                End If
                Exit For
            End If
        Next

        If lDupIdx < 0 Then
            ' Below gTblDupBig entries a new slot is appended. The arrays grow whenever the
            ' high-water mark gTblDupMax reaches a multiple of 20; e.g. a count of 20 resizes them
            ' to slots 0 to 40.
            If gTblDupCnt(lKind) < gTblDupBig Then
                If gTblDupMax <= gTblDupCnt(lKind) Then
                    gTblDupMax = gTblDupCnt(lKind)
                    If gTblDupMax Mod 20 = 0 Then
                        ReDim Preserve gTblDupSql(3, gTblDupMax + 20), gTblRtnTable(3, gTblDupMax + 20)
                    End If
                End If
                gTblDupPos(lKind) = gTblDupCnt(lKind)
                gTblDupCnt(lKind) += 1
            Else
                ' At capacity, slots are reused round-robin after gTblDupPos, wrapping to 1 so
                ' slot 0 is never recycled; e.g. with gTblDupBig 50, position 49 wraps to 1.
                lGPos = gTblDupPos(lKind)
                If lGPos + 1 >= gTblDupBig Then
                    lGPos = 1
                Else
                    lGPos += 1
                End If
                gTblDupPos(lKind) = lGPos
            End If
            lDupIdx = gTblDupPos(lKind)
        End If
        gTblDupSql(lKind, lDupIdx) = lRowSql
        gTblRtnTable(lKind, lDupIdx) = New rtnTableCls
        lTableItm = New TableCls
        ' The dataset index is 200 + gTblDupBig * lKind + slot; e.g. gTblDupBig 50, kind 1 and
        ' slot 3 give 253.
        lTableDsIdx = 200 + gTblDupBig * lKind + lDupIdx
        gTblRtnTable(lKind, lDupIdx).ds = New DataSet
        Try
            If tableReaderOpen(lDb, lTableItm, lTableDsIdx, lSql, lTable) <> 0 Then
                tableOpenItem(lDb, gTblRtnTable(lKind, lDupIdx).ds, lTableItm, lTableDsIdx, lSql, lTable)
                gTblRtnTable(lKind, lDupIdx).table = gTblRtnTable(lKind, lDupIdx).ds.Tables(lTableItm.tableid)
                gTblRtnTable(lKind, lDupIdx).tableId = lTableItm.tableid
            End If
            Return gTblRtnTable(lKind, lDupIdx)
        Catch ex As Exception
            ' After an error is shown, the slot still holds its new result, which may have no
            ' table.
            showDBMessage("tableOpenTableDup Err 2:", ex.ToString + "> " + Format(lDb) + " > " + hideParm(DBSet(lDb).connect) + "   >   " + lSql + "  (" + lTable + ")")
        End Try
        Return gTblRtnTable(lKind, lDupIdx)
    End Function
    ''' <summary>
    ''' Empties cache kind lKind and its batch SQL lists, keeping the arrays at least gTblDupMax+20
    ''' slots long. Old results stay in the arrays but are no longer counted.
    ''' </summary>
    Public Shared Sub tableOpenMultiInit(ByVal lKind As Integer)
        ReDim Preserve gTblDupSql(3, gTblDupMax + 20)
        ReDim Preserve gTblRtnTable(3, gTblDupMax + 20)
        gTblDupCnt(lKind) = 0
        gTblDupPos(lKind) = 0
        gTblAllSql(lKind) = ""
        gTblAllNewSql(lKind) = ""
    End Sub
    Public Shared Sub tableOpenMultiInsert(ByVal lSql As String)
        tableOpenMultiInsert(0, lSql)
    End Sub
    Public Shared Sub tableOpenMultiInsert(ByVal lKind As Integer, ByVal lSql As String)
        ' Queues lSql for the next tableOpenMultiTable batch, with ";;;;;" as the separator. SQL
        ' already queued since the last init, or for which getDataFile returns text, is skipped.
        ' gTblAllSql keeps everything queued since init, while gTblAllNewSql holds only what has
        ' not been sent.
        If InStr(gTblAllSql(lKind), lSql & ";;;;;", CompareMethod.Text) <> 0 Then Exit Sub
        If Len(getDataFile(lKind, lSql, "")) <> 0 Then Exit Sub
        gTblAllSql(lKind) = gTblAllSql(lKind) & lSql & ";;;;;"
        gTblAllNewSql(lKind) = gTblAllNewSql(lKind) & lSql & ";;;;;"
    End Sub

    ''' <summary>
    ''' Fills cache kind lKind from one web query carrying every pending SQL, and runs only when
    ''' database 1 is in mode 3. The pending list is cleared before the query, so a failed reply is
    ''' not resent. Memo slot 5 reads the reply as marked sections: SQL stores a hash at the next
    ''' free slot, and DATA builds the table and only then advances gTblDupCnt, so each SQL must
    ''' come before its DATA.
    ''' </summary>
    Public Shared Sub tableOpenMultiTable(ByVal lKind As Integer)
        Dim lVal As String
        Dim lSql, lVar As String
        Dim sDataPass(2) As String
        Dim sDataPass2(0)() As Byte

        If DBSet(1).mode <> 3 Then Exit Sub
        If Len(gTblAllNewSql(lKind)) = 0 Then Exit Sub
        sDataPass(1) = gTblAllNewSql(lKind)
        gTblAllNewSql(lKind) = ""
        lVar = Trim(webQuery(1, 68, sDataPass, sDataPass2))
        memoTextStart(5, lVar)
        Do While True
            Select Case memoGetMark(5, lVal)
                Case "", "END"
                    Exit Do
                Case "SQL"
                    lVal = Trim(lVal)
                    If gTblDupMax < gTblDupCnt(lKind) Then
                        gTblDupMax = gTblDupCnt(lKind)
                        If gTblDupMax Mod 20 = 0 Then
                            ReDim Preserve gTblDupSql(3, gTblDupMax + 20), gTblRtnTable(3, gTblDupMax + 20)
                        End If
                    End If
                    lSql = Trim(lVal)
                    gTblDupSql(lKind, gTblDupCnt(lKind)) = getEncryptSha(lSql)
                Case "DATA"
                    gTblRtnTable(lKind, gTblDupCnt(lKind)) = New rtnTableCls
                    gTblRtnTable(lKind, gTblDupCnt(lKind)).ds = New DataSet
                    Dim lTableItm As New TableCls
                    ' The index is 500 + gTblDupBig * lKind + slot, and the table id is "tbl"
                    ' followed by it; e.g. gTblDupBig 50, kind 0 and slot 2 give tbl502.
                    Dim lTableDsIdx As Integer = 500 + gTblDupBig * lKind + CDbl(Format(gTblDupCnt(lKind)))

                    With lTableItm
                        .orgtbl = ""
                        .tableid = "tbl" & Format(lTableDsIdx)
                        .dbidx = 1
                        .dbMode = DBSet(1).mode
                        .sql = lSql
                        webQueryAppend(1, lVal, gTblRtnTable(lKind, gTblDupCnt(lKind)).ds, lTableItm, lSql, "")
                        gTblRtnTable(lKind, gTblDupCnt(lKind)).table = gTblRtnTable(lKind, gTblDupCnt(lKind)).ds.Tables(.tableid)
                        gTblRtnTable(lKind, gTblDupCnt(lKind)).tableId = .tableid
                        gTblDupCnt(lKind) += 1
                    End With
            End Select
        Loop
    End Sub
    ''' <summary> get database data to allocate datatable and return datatable index </summary>
    Public Shared Function tableOpen(ByVal lDb As Integer, ByVal lDsIdx As Integer, ByVal lSql As String, ByVal lTable As String) As Integer
        ' lDb database index
        ' lSql sql command 
        ' lTable table name
        Dim lSource As DataTable
        ' Loads lSql, after getPreChangeSql, into the shared DataSet of lDb under the table id of
        ' TblSet(lDsIdx). It returns tableOpenItem's result, where 0 means nothing was loaded. For
        ' SQL containing " sysrev" or " syscol", a reshaped table then replaces the loaded one
        ' under the same id. Errors store the first description in sErrStr, and Resume Next
        ' continues with the following statement.
        Dim lDestTable As DataTable
        Dim lDestRows As DataRow
        Dim lSourceRows As DataRow
        Dim lSourceCols, lDestCols As Integer
        Dim lvMultiColCnt As Integer
        Dim lvMultiRowCnt As Integer
        Dim lvMultiRowCol As Integer
        Dim lSourceVal(,) As String
        Dim lNoDestCols, lDestRow As Integer
        Dim lCnt As Integer
        Dim lcount, lnoCol As Integer
        Dim lTempCol() As String
        Dim lTempField As String
        Dim lvMultiColCol As Integer
        Dim lvMultiColVal As String
        Dim lvMultiColBef As String

        On Error GoTo ErrExit
        tableOpen = 0
        TblSet(lDsIdx) = New TableCls
        lSql = getPreChangeSql(lSql)
        If tableReaderOpen(lDb, TblSet(lDsIdx), lDsIdx, lSql, lTable) = 0 Then
            Exit Function
        End If
        tableOpen = tableOpenItem(lDb, DBSet(lDb).DS, TblSet(lDsIdx), lDsIdx, lSql, lTable)
        If tableOpen = 0 Then
            Exit Function
        End If

        If InStr(1, lSql, " sysrev", CompareMethod.Text) <= 0 AndAlso InStr(1, lSql, " syscol", CompareMethod.Text) <= 0 Then
            Exit Function
        End If
        Dim lWeb As New DataSet
        Dim sb As New StringBuilder
        getTmpTable("new")

        ' sysrev transposes the result: each column other than sysrev becomes a row whose sysfldid
        ' holds the lowercase column name, and each source row becomes a column fld01, fld02 and
        ' so on. lSourceVal is indexed by field and then source row, with row 0 holding names.
        ' E.g. two rows over columns a, b and sysrev give rows a and b with fld01 and fld02, and
        ' the trailing sysrev column is left unfilled.
        If InStr(1, lSql, " sysrev", CompareMethod.Text) > 0 Then
            lSource = DBSet(TblSet(lDsIdx).dbidx).DS.Tables(TblSet(lDsIdx).tableid)
            lDestTable = New DataTable()
            lSourceVal = New String(lSource.Columns.Count + 3, lSource.Rows.Count + 10) {}
            lSourceCols = 0
            ReDim lTempCol(lSource.Columns.Count + 1)
            For lCnt = 0 To lSource.Columns.Count - 1
                lTempField = LCase(lSource.Columns.Item(lCnt).ColumnName)
                Select Case lTempField
                    Case "sysrev"
                    Case Else
                        lSourceCols += 1
                        lSourceVal(lSourceCols, 0) = lTempField
                        lTempCol(lSourceCols) = lTempField
                End Select
            Next
            lDestCols = 0
            lDestTable.Columns.Add("sysfldid", GetType(String))
            For Each lSourceRows In lSource.Rows
                lDestCols += 1
                lDestTable.Columns.Add("fld" + Format(lDestCols, "00"), GetType(String))
                For lDestRow = 1 To lSourceCols
                    lSourceVal(lDestRow, lDestCols) = lSourceRows.Item(lTempCol(lDestRow))
                Next
            Next
            lDestTable.Columns.Add("sysrev", GetType(Long))
            For lDestRow = 1 To lSourceCols
                lDestRows = lDestTable.NewRow
                For lNoDestCols = 0 To lDestCols
                    lDestRows.Item(lNoDestCols) = lSourceVal(lDestRow, lNoDestCols)
                Next
                lDestTable.Rows.Add(lDestRows)
            Next

            lDestTable.AcceptChanges()
            If DBSet(lDb).DS.Tables.Contains(TblSet(lDsIdx).tableid) Then
                DBSet(lDb).DS.Tables.Remove(TblSet(lDsIdx).tableid)
            End If
            lDestTable.TableName = TblSet(lDsIdx).tableid
            DBSet(lDb).DS.Tables.Add(lDestTable)

        ElseIf InStr(1, lSql, " syscol", CompareMethod.Text) > 0 Then
            ' syscol spreads rows across repeated column sets. The first row's syscol value gives
            ' the number of sets, and from 100 up its hundreds give how many leading columns form
            ' a group key; e.g. 203 means 2 key columns and 3 sets. Each non-syscol column is
            ' added once per set, with the suffix 02, 03 and so on after the first set.
            lSource = DBSet(TblSet(lDsIdx).dbidx).DS.Tables(TblSet(lDsIdx).tableid)

            If lSource.Rows.Count > 0 Then lvMultiColCnt = CInt(lSource.Rows(0).Item("syscol"))
            If lvMultiColCnt >= 100 Then
                lvMultiColCol = CInt(lvMultiColCnt / 100)
                lvMultiColCnt = lvMultiColCnt Mod 100
            End If
            If lvMultiColCnt <= 1 Then lvMultiColCnt = 1

            lDestTable = New DataTable()
            lSourceCols = lSource.Columns.Count - 1
            lNoDestCols = 0
            For lcount = 1 To lvMultiColCnt
                For lnoCol = 0 To lSource.Columns.Count - 1
                    lTempField = LCase(lSource.Columns.Item(lnoCol).ColumnName)
                    Select Case lTempField
                        Case "syscol"
                        Case Else
                            lNoDestCols += 1
                            If lcount = 1 Then
                                lDestTable.Columns.Add(lTempField, GetType(String))
                            Else
                                lDestTable.Columns.Add(lTempField + Format(lcount, "00"), GetType(String))
                            End If
                    End Select
                Next
            Next
            lSourceVal = New String(lSource.Rows.Count, lSourceCols) {}
            ' Rows are buffered in lSourceVal until the key built from items 1 to lvMultiColCol
            ' changes, and are then flushed by tableOpenItemInsert. The copied values skip item 0
            ' and fill buffer columns from 0. Without key columns, everything goes into one flush
            ' at the end.
            For Each lSourceRows In lSource.Rows
                lvMultiColVal = ""
                For lnoCol = 1 To lvMultiColCol
                    lvMultiColVal += Trim(lSourceRows.Item(lnoCol))
                Next
                For lDestRow = 1 To lvMultiRowCnt
                    lDestRows = lDestTable.NewRow
                    For lnoCol = 1 To lNoDestCols
                        lDestRows.Item(lnoCol - 1) = lSourceVal(lDestRow, lnoCol)
                    Next
                    lDestTable.Rows.Add(lDestRows)
                Next
                If lvMultiColCol > 0 Then
                    If lvMultiColVal <> lvMultiColBef AndAlso lvMultiRowCol > 0 Then
                        tableOpenItemInsert(lDestTable, lSourceVal, lSourceCols, lvMultiColCnt, lvMultiRowCol)
                        lSourceVal = New String(lSource.Rows.Count, lSourceCols) {}
                        lvMultiRowCol = 0
                    End If
                    lvMultiColBef = lvMultiColVal
                End If

                For lnoCol = 1 To lSourceCols
                    lSourceVal(lvMultiRowCol, lnoCol - 1) = lSourceRows.Item(lnoCol)
                Next
                lvMultiRowCol += 1
            Next
            If lvMultiRowCol > 0 Then
                tableOpenItemInsert(lDestTable, lSourceVal, lSourceCols, lvMultiColCnt, lvMultiRowCol)
            End If

            If DBSet(lDb).DS.Tables.Contains(TblSet(lDsIdx).tableid) Then
                DBSet(lDb).DS.Tables.Remove(TblSet(lDsIdx).tableid)
            End If
            lDestTable.TableName = TblSet(lDsIdx).tableid
            DBSet(lDb).DS.Tables.Add(lDestTable)
        End If
        Exit Function
ErrExit:
        If Len(sErrStr) = 0 Then sErrStr = Err.Description
        Resume Next
    End Function
    ''' <summary> insert memory data to different datatable</summary>
    Public Shared Sub tableOpenItemInsert(ByRef lDestTable As DataTable, ByVal lVal(,) As String, ByVal lFldCnt As Integer, ByVal lColNum As Integer, ByVal lCurRow As Integer)
        ' Lays lCurRow buffered records into ceiling(lCurRow/lColNum) rows, filling each column
        ' set top to bottom before the next. E.g. 5 records over 3 sets give 2 rows: row 0 holds
        ' records 0, 2 and 4, and row 1 holds 1 and 3, with the last set empty. Errors are shown
        ' in a message box and skipped.
        On Error GoTo ErrExit
        Dim lTempRow As DataRow
        Dim lRowCnt As Integer
        Dim lFldCntAll As Integer
        Dim lCntFld As Integer
        Dim lCurRowCol As Integer
        Dim lCntRow As Integer
        Dim sTempVal(,) As String
        Dim lMod As Integer

        lFldCntAll = lFldCnt * lColNum
        lCurRowCol = 1
        lCntRow = 0
        lRowCnt = Int((lCurRow + lColNum - 1) / lColNum)
        ReDim sTempVal(lCurRow, lFldCnt * lColNum)
        For lMod = 0 To lCurRow - 1
            For lCntFld = 0 To lFldCnt - 1
                sTempVal(lCntRow, (lCurRowCol - 1) * lFldCnt + lCntFld) = lVal(lMod, lCntFld)
            Next
            lCntRow += 1
            If lCntRow >= lRowCnt Then
                lCurRowCol += 1
                lCntRow = 0
            End If
        Next
        For lMod = 0 To lRowCnt - 1
            lTempRow = lDestTable.NewRow
            For lCntFld = 0 To lFldCntAll - 1
                lTempRow.Item(lCntFld) = sTempVal(lMod, lCntFld)
            Next
            lDestTable.Rows.Add(lTempRow)
        Next
        lDestTable.AcceptChanges()
        Exit Sub
ErrExit:
        MsgBox(Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Works like tableOpen but without getPreChangeSql or the sysrev and syscol reshaping. It
    ''' returns tableGetSource(lDsIdx) whether or not the load succeeded.
    ''' </summary>
    Public Shared Function tableGet(ByVal lDb As Integer, ByVal lDsIdx As Integer, ByVal lSql As String, ByVal lTable As String) As DataTable
        ' lDb 連線設定值
        ' lSql 資料查詢語法

        TblSet(lDsIdx) = New TableCls
        If tableReaderOpen(lDb, TblSet(lDsIdx), lDsIdx, lSql, lTable) <> 0 Then tableOpenItem(lDb, DBSet(lDb).DS, TblSet(lDsIdx), lDsIdx, lSql, lTable)
        Return tableGetSource(lDsIdx)
    End Function


End Class
