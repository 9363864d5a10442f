' Holds shared database state and fills connection slots 1 to 5 of DBSet, either from command-line
' options or from an XML config file. initDB is the entry point. It returns at once when dbOpen(0)
' is already set. Otherwise it sends dbmode/dbcon options through setDB, or it reads the dbconfig
' table and fills each slot, with later slots inheriting from earlier ones. setDB rebuilds a slot
' only when its mode or connection changes, and getConnection derives another connection from slot
' 1's by swapping a name or path segment. Option Compare Text makes every InStr check here
' case-insensitive, so "HTTP" or "Initial" also match.
Option Compare Text
Imports System.Text
Partial Public Class comDB
    Public Shared gMailMk As Integer
    Public Shared DBIdxTick As Long, gReadTick As Long
    Public Shared gLockCnt As Integer, gCheckNet As Integer
    Public Shared gCerKey As String
    Public Shared DBIdxCnt As Integer, gTblDupMax As Integer
    Public Shared gTblDupSql(,) As String
    Public Shared helpMsg As String
    Public Shared sLogMode As Integer, sTimeMode As Integer, gOpenKeep As Integer
    Public Shared gTblRtnTable(,) As rtnTableCls
    Public Shared gExecuteSelfSql As String
    Public Shared gTmpPreP As String, gTmpPre As String, gTmpPre2 As String, gTmpPre2P As String
    Public Shared gTabReadList As Collection
    Public Shared gODSTable As DataTable, gODSRow As DataRow
    Public Shared gWapCnt As Integer, gWebErrCnt As Integer
    Public Shared sDelM02Thread As Object

    Public Shared gPreVal(10) As Byte, gPostVal(63) As Byte
    Public Shared dbOpen(5) As Integer

    Public Shared DBIdxCount As Integer = -1
    Public Shared DBKeyHash As New Collection

    Public Shared gQTotUpLen As Long = 0, gQTotDownLen As Long = 0, gQTotTime As Double = 0
    Public Shared gQTotCount As Long = 0, gQMaxCount As Long = 0, gQMaxLen As Long = 0, gQMaxTime As Double = 0
    Public Shared gQBigTime As Double = 0, gQBigNow As Double = 0, gQBigLen As Double = 0
    Public Shared gQBigSql As String = ""

    ''' <summary>
    ''' Prefix written before quoted SQL text; initDB switches it to a plain quote when the "big"
    ''' option is above zero.
    ''' </summary>
    Public Shared preChar As String = "N'"
    ''' <summary>
    ''' tickBaseCer is derived from tickBaseS: 600,000,000 * 6 = 3,600,000,000.
    ''' </summary>
    Public Shared tickBase As Long = 10000000, tickBaseTag As Long = 8000000, tickBaseS As Long = 600000000, tickBaseM As Long = 10000000000000, tickBaseCer As Long = tickBaseS * 6
    Public Shared dbIdxBas As Integer = 500
    Public Shared gTblDupCnt(3) As Integer, gTblDupPos(3) As Integer, gBcpSpcText As New StringBuilder
    Public Shared gTblAllSql(3) As String, gTblAllNewSql(3) As String
    Public Shared gAttachMark As Integer = 0, batchOn As Integer = 0

    Public Shared gTblDupBig As Integer = 50
    Public Shared sXmlBuf As Integer = 500000
    Public Shared sSqlMax As Integer = 30000
    ''' <summary>
    ''' SQL Server table hint text, padded with spaces so it can be dropped between a table name and
    ''' the next clause.
    ''' </summary>
    Public Shared sNoLock As String = " with (nolock) "
    Public Shared gSqlInjectMk As Integer = 1

    Public Shared gCheckUnicode As Integer = -1
    Public Shared gList As String = "", gSpcLog As New System.Text.StringBuilder
    Public Shared gBatSqlCnt(5) As Integer

    Public Shared gWebTemp As String = "webtemp"
    Public Shared gAIWordMark As Integer, gAIWordKind As Integer = 1, gAiWordPlus As Integer = 1
    Public Shared SPgmEndMark As Integer = 1
    ''' <summary>
    ''' T-SQL statements that set the session deadlock priority to LOW or NORMAL; the surrounding
    ''' semicolons let them be joined in front of other statements.
    ''' </summary>
    Public Shared sPrePriorityLow As String = ";SET DEADLOCK_PRIORITY  LOW;;"
    Public Shared sPrePriorityNormal As String = ";;SET DEADLOCK_PRIORITY  NORMAL;"
    ''' <summary>
    ''' Array built by splitting the result of getQxeEncode(2, …) on commas; it is filled once, when
    ''' the class is first touched.
    ''' </summary>
    Public Shared sPassParm() As String = Split(common.getQxeEncode(2, "~|43716d0fuvlcC16MXkWzSGv6N5OKCWl/NLhMaxOclI9CyFbLcHj/67rq7zFou48p6tAiFhk9HslNHrGkPtnzByJTAj4y0njRv4f0ybcb1uoZzIxHL7fJZtpKVWi29DhMADSi7KaKatbYO3M37JPEcYhnAQxbbQk61IG7Yjcqvf6jy6r6Z3Y9bQJ8COLIOFvD3K9EScwcHNjCKJu7leBpcHraak7Ym8Si9F9/RGwNM5BD7vTg="), ",")
    Public Shared gDBPCon1 As String = common.getQxeEncode(2, "@1175C5D6B3A")
    Public Shared gDBPCon2 As String = common.getQxeEncode(2, "@51B60616F2934")

    Public Shared gClearDBMk As Integer = 0
    ''' <summary>
    ''' Slot 0 holds only the DataSet read from the config file; slots 1 to 5 hold the connection
    ''' settings that initDB and setDB fill.
    ''' </summary>
    Public Shared DBSet(6) As DBCls
    Public Shared TblSet(500) As TableCls
    Public Shared DBTmpDs As DataSet
    Public Shared DBErrMsg2(500) As String
    Public Shared DBErrMsg As String
    Public Shared DBErrIdx, DBLastTime As Integer, DBReadCnt As Integer = 0, DBshowMsg As Integer = 0
    Public Shared DBSqlBatchLen As Integer = 450000, DBTimeOut As Integer = 1800, XmlTimeOut As Integer = 1800000, DBTimeOut2 As Integer = 1800, DBTimeOut3 As Integer = 1800
    ''' <summary>
    ''' One builder per index 0 to 5, each created in initDB before any connection is set up.
    ''' </summary>
    Public Shared gSqlBat(5) As System.Text.StringBuilder, gSqlBatMark As String = " ; ;; ;; "
    Public Shared gBcpInsert As Integer = 0, gBcpFileType As Integer = 8, gBcpNoProc As Integer = 0, gBCPDup As Integer = 0
    Public Shared gLogSeq As Integer, gLogNum As Integer

    Public Shared gDBWAFCnt As Integer = 0, gDBWaf As New searchCls, gSQLWaf As New searchCls
    Public Shared gBcpFldMk As String, gBcpEndMk As String, gBcpAmt() As String, gBcpFileNum As Integer
    Public Shared gBcpFile As String, gBcpMapIdx() As Integer, gBcpType() As Integer, gBcpFldCnt As Integer, gBcpTotCnt As Long
    Public Shared gBcpBlockCnt As Integer, gBcpBlockMax As Integer, gBcpErrCnt As Integer, gBcpDelCnt As Integer, gBcpUniCnt As Integer
    Public Shared gBcpSeqFld As Integer, gBcpMark As Integer, gBcpUniCode As Integer
    Public Shared gBcpSvrName As String, gBcpDBName As String, gBcpFmtText As String, gBcpUpdateSql As String
    Public Shared gBcpOrgList As Collection
    Public Shared gBcpPath As String, gBcpDs As DataTable, gBCPLen As Integer, gBCPTable As String, gBcpTableTmp As String, gBcpTableTmpKey As Integer, gBcpSouFile As String, gBcpRow As DataRow, gBcpDb As Integer
    Public Shared gBcpKey As String, gBcpBuf As StringBuilder, gBcpSqlBuf As StringBuilder, gBcpPreSql As String
    Public Shared gBigEncode As System.Text.Encoding, gBcpWrite As Integer, gBcpLog As String
    Public Shared gHtmlAry(5) As String, gBcpPreSql2 As New StringBuilder

    Public Shared gBcpBufLen As Integer = 640000, gBcpBatchSize As Integer = 100000

    Public Shared timeoutMk, timeoutDTF, timeoutDTT, timeoutHourF, timeoutHourT As Integer
    Public Shared sErrLogFile As String
    Public Shared timeoutCnt As Integer, timeoutMax As Integer

    Public Shared Function getConnection(ByVal lSou As String, ByVal lDBNm As String, ByVal lDest As String) As String
        Dim fSql As String, fNm As String, fNm2 As String
        fSql = lSou
        fNm = fSql
        fNm2 = lDest
        ' Line breaks and spaces are stripped so a value pasted over several lines still yields
        ' one usable name or URL.
        fNm2 = Replace(fNm2, vbCr, "")
        fNm2 = Replace(fNm2, vbLf, "")
        fNm2 = Replace(fNm2, " ", "")
        If InStr(1, fNm2, "http") > 0 Then
            fSql = fNm2
        Else
            If Len(lDBNm) > 0 Then
                ' The slash-wrapped form is tried first so only a whole path segment is swapped; a
                ' bare Replace could also hit the same text inside a host or file name.
                If InStr(1, lSou, "/" & lDBNm & "/") > 0 Then
                    fSql = getReplace(fSql, "/" & lDBNm & "/", "/" & fNm2 & "/")
                Else
                    fSql = getReplace(fSql, lDBNm, fNm2)
                End If
            End If
            If fNm.LastIndexOf("/") > 0 Then
                ' LastIndexOf is zero-based while Mid is one-based, so this keeps everything
                ' before the final slash; gString2 receives that trimmed prefix.
                fNm = Mid(fNm, 1, fNm.LastIndexOf("/"))
                gString2 = fNm
                If fNm.LastIndexOf("/") > 0 Then
                    ' Adding 2 turns the zero-based slash position into the one-based start of the
                    ' text after it, which is the last folder of the original path.
                    fNm = Mid(fNm, fNm.LastIndexOf("/") + 2)
                    If InStr(1, fSql, "/" & fNm & "/") > 0 Then
                        fSql = getReplace(fSql, "/" & fNm & "/", "/" & fNm2 & "/")
                    Else
                        fSql = getReplace(fSql, fNm, fNm2)
                    End If
                End If
            End If
        End If
        Return fSql
    End Function
    Public Shared Sub initDB()
        Dim Sindex As Integer, xmlFileNm As String, tmpFileNm As String, sDB As String, dbIdx As Integer, sConfig As String

        ' dbOpen(0) is set only after a config file is found or by setDB, so a failed lookup lets
        ' a later call try again.
        If dbOpen(0) > 0 Then
            Exit Sub
        End If
        ' Any failing step below is skipped silently, for example a missing dbconfig table or
        ' column, leaving that slot with whatever it already held.
        On Error Resume Next
        sUnitMode = 0
        DBTmpDs = New DataSet
        DBSet(0) = New DBCls
        With DBSet(0)
            .DS = New DataSet
        End With
        If Val(getCmdAssign("big")) > 0 Then
            preChar = "'"
        End If
        For Sindex = 0 To 5
            gSqlBat(Sindex) = New StringBuilder
        Next

        gWebTemp = getCmdAssign("webtemp")
        If Len(gWebTemp) = 0 Then
            gWebTemp = "webtemp"
        End If
        If Len(getCmdAssign("dbmode")) = 0 Then
            ' Rewriting sCommand makes an optplus-only command line look like "dbmode=3" with
            ' dbcon in place of dbnm, so the next check takes the command-line branch.
            If Len(getCmdAssign("optplus")) > 0 Then
                sCommand = getReplace(sCommand, "optplus=", " dbmode=3 optplus=")
                sCommand = getReplace(sCommand, "dbnm=", "dbcon=")
            End If
        End If
        If Len(getCmdAssign("dbmode")) > 0 Then
            ' Fills all five slots with the same mode and connection first; the loop below then
            ' overrides single slots.
            setDB(getCmdAssignInt("dbmode"), getCmdAssign("dbcon"))
            For Sindex = 1 To 5
                dbIdx = 0
                If Len(getCmdAssign("dbap" & Format(Sindex, ""))) > 0 Then
                    ' dbapN derives slot N from slot 1's connection and database name through
                    ' getConnection, keeping slot 1's mode.
                    setDB(Sindex, DBSet(1).mode, getConnection(DBSet(1).connect, DBSet(1).DBNM, getCmdAssign("dbap" & Format(Sindex, ""))))
                    dbIdx = 1
                ElseIf Len(getCmdAssign("dbmode" & Format(Sindex, ""))) > 0 Then
                    setDB(Sindex, CInt(Val(getCmdAssign("dbmode" & Format(Sindex, "")))), getCmdAssign("dbcon" & Format(Sindex, "")))
                    dbIdx = 1
                End If
                ' When slot 1 is overridden, a server value is fetched and any old scer option in
                ' sCommand is replaced by sServerDBCer(1), which also becomes sServerCer.
                If Sindex = 1 AndAlso dbIdx > 0 Then
                    common.getServerCer(1)
                    If Len(getCmdAssign("scer")) > 0 Then
                        sCommand = getReplace(sCommand, "scer=" & getCmdAssign("scer"), "")
                    End If
                    sCommand = sCommand & " scer=" & sServerDBCer(1)
                    sServerCer = sServerDBCer(1)
                End If
            Next
            ' The config-file branch is skipped entirely once command-line settings were applied.
            Exit Sub
        End If

        sConfig = Trim(getCmdAssign("config"))
        sDB = Trim(getCmdAssign("DB"))
        dbIdx = 0
        If Len(sDB) = 0 Then
            sDB = "default"
        End If
        If Len(sConfig) = 0 Then
            sConfig = "garvavan.xml"
        End If
        ' A bare file name is looked for first in the current directory, then under getWorkPath();
        ' a name containing a backslash is used as given.
        If InStr(sConfig, "\") = 0 Then
            xmlFileNm = CurDir() & "\" & sConfig
            If Len(Dir(xmlFileNm)) = 0 Then
                xmlFileNm = getWorkPath() & sConfig
            End If
            sConfig = xmlFileNm
        End If
        If Len(Dir(sConfig)) = 0 Then
            Exit Sub
        End If

        dbOpen(0) = 1
        For Sindex = 1 To 5
            DBSet(Sindex) = New DBCls
        Next
        If Len(Dir(sConfig)) = 0 Then
            Exit Sub
        End If
        With DBSet(0).DS
            .ReadXml(sConfig)
            Dim def As DataTable
            def = .Tables("dbconfig")
            For Sindex = 0 To def.Rows.Count - 1
                ' Picks the first dbconfig row whose db column equals the DB option ("default"
                ' when omitted); with no match dbIdx stays 0, so the first row is used.
                If def.Rows(Sindex)("db") = sDB Then
                    dbIdx = Sindex
                    Exit For
                End If
            Next

            For Sindex = 1 To 5
                With DBSet(Sindex)
                    ' Slots above 1 start as copies of the previous slot, so a config row needs
                    ' modeN columns only for slots that differ.
                    If Sindex > 1 Then
                        .mode = DBSet(Sindex - 1).mode
                        .connect = DBSet(Sindex - 1).connect
                        .domain = DBSet(Sindex - 1).domain
                        .uid = DBSet(Sindex - 1).uid
                        .pwd = DBSet(Sindex - 1).pwd
                        .DBNM = DBSet(Sindex - 1).DBNM
                        .ServerNm = DBSet(Sindex - 1).ServerNm
                    End If
                    If def.Columns.Contains("mode" & Format(Sindex, "")) Then
                        ' A modeN column with value 0 sets the mode to 0 but keeps the inherited
                        ' connection fields, since the block below is skipped.
                        .mode = CInt(Val(def.Rows(dbIdx)("mode" & Format(Sindex, ""))))
                        If .mode > 0 Then
                            .connect = getPwdEncode(2, Trim(def.Rows(dbIdx)("dsn" & Format(Sindex, ""))))
                            .uid = getPwdEncode(2, Trim(def.Rows(dbIdx)("uid" & Format(Sindex, ""))))
                            .pwd = getPwdEncode(2, Trim(def.Rows(dbIdx)("pwd" & Format(Sindex, ""))))
                            ' Placeholders are resolved in order: $uid$/$pwd$ from the row's own
                            ' decoded uid/pwd columns, &uid&/&pwd& from the duid/dpwd command
                            ' options, and $path$ from the current directory.
                            .connect = Replace(.connect, "$uid$", .uid)
                            .connect = Replace(.connect, "$pwd$", .pwd)
                            .connect = Replace(.connect, "&uid&", getPwdEncode(2, getCmdAssign("duid")))
                            .connect = Replace(.connect, "&pwd&", getPwdEncode(2, getCmdAssign("dpwd")))
                            .connect = Replace(.connect, "$path$", CurDir() & "\")
                            ' A connection with an Initial Catalog and no timeout gets 3600 here,
                            ' while setDB appends 1800 in the same case.
                            If InStr(.connect, "initial") > 0 AndAlso InStr(.connect, "Timeout") = 0 Then
                                .connect = .connect & ";Connection Timeout=3600;"
                            End If
                            ' sConfig is reused as a space-separated copy of the connection so
                            ' getCmdItem can read its key=value parts.
                            sConfig = Replace(.connect, ";", " ")
                            If Len(getCmdAssign("CDB")) > 0 Then
                                tmpFileNm = getCmdItem("catalog", sConfig)
                                If InStr(tmpFileNm, ";") > 0 Then
                                    tmpFileNm = Mid(tmpFileNm, 1, InStr(tmpFileNm, ";") - 1)
                                End If
                                If Len(tmpFileNm) > 0 Then
                                    ' The CDB option replaces the catalog name everywhere it
                                    ' appears in the connection text, after which the parsed copy
                                    ' is rebuilt.
                                    .connect = Replace(.connect, tmpFileNm, getCmdAssign("CDB"))
                                    sConfig = Replace(.connect, ";", " ")
                                End If
                            End If
                            .uid = getCmdItem("id", sConfig)
                            .pwd = getCmdItem("password", sConfig)
                            .DBNM = getCmdItem("catalog", sConfig)
                            .ServerNm = getCmdItem("source", sConfig)
                            If InStr(1, .connect, "http") > 0 Then
                                .domain = Mid(.connect, 1, InStr(10, .connect, "/") - 1)
                            End If
                            If Sindex = 1 Then
                                ' Holiday and time-window values are read only for slot 1; higher
                                ' slots do not receive them from the row.
                                If def.Columns.Contains("holiday") Then
                                    .holiday = def.Rows(dbIdx)("holiday")
                                End If
                                If def.Columns.Contains("timef") Then
                                    .timef = def.Rows(dbIdx)("timef")
                                End If
                                If def.Columns.Contains("timet") Then
                                    .timet = def.Rows(dbIdx)("timet")
                                End If
                            End If
                        End If
                    End If

                End With
            Next


        End With
        common.setCommUnit()

    End Sub
    ''' <summary>
    ''' Builds a number from sDate and the current time in six-minute steps: at 14:37 the added part
    ''' is 14*10 + 37\6 = 146, so the last digit runs from 0 to 9 within each hour.
    ''' </summary>
    Public Shared Function getDateSeq() As Integer
        Dim tNow As Date = Now()
        Return sDate * 1000 + Format(tNow, "HH") * 10 + Format(tNow, "mm") \ 6
    End Function
    Public Shared Sub dataBaseClear()
        dataBaseClear(0)
    End Sub
    Public Shared Sub dataBaseClear(lKind As Integer)
        On Error Resume Next
        ' Files are deleted only when the prefix is longer than 8 characters, so an empty or very
        ' short prefix cannot match a broad set of files.
        If Len(gTmpFile) > 8 Then
            If Len(Dir(gTmpFile & "*.*")) > 0 Then
                Kill(gTmpFile & "*.*")
            End If
        End If
        If Len(gDupPreFile) > 8 Then
            If Len(Dir(gDupPreFile & "*.*")) > 0 Then
                Kill(gDupPreFile & "*.*")
            End If
        End If
        ' After the temporary files go, the field-attribute cache and both multi-table states are
        ' reset.
        sFldAttr = New Collection
        tableOpenMultiInit(0)
        tableOpenMultiInit(1)
    End Sub
    ''' <summary>
    ''' Applies one mode and connection to slots 1 to 5 and marks setup done so initDB will not run
    ''' again; unchanged slots are left as they are by the per-slot overload.
    ''' </summary>
    Public Shared Sub setDB(ByVal lMode As Integer, ByVal lDsn As String)
        Dim xindex As Integer

        dbOpen(0) = 1
        mailOpenMark = 0
        For xindex = 1 To 5
            setDB(xindex, lMode, lDsn)
        Next
        setCommUnit()

    End Sub
    Public Shared Sub setDB(ByVal lIdx As Integer, ByVal lMode As Integer, ByVal lDsn As String)
        Dim tmpNm As String, tmpNm1 As String, tmp1 As String, tmp2 As String
        ' A slot is rebuilt only when empty or when its mode or connection differs (the stored
        ' connection may carry the timeout added below); rebuilding marks it closed in dbOpen.
        If IsNothing(DBSet(lIdx)) = True OrElse lMode <> DBSet(lIdx).mode OrElse (lDsn <> DBSet(lIdx).connect AndAlso lDsn & ";Connection Timeout=1800;" <> DBSet(lIdx).connect) Then
            dbOpen(lIdx) = 0
            DBSet(lIdx) = New DBCls
            With DBSet(lIdx)
                ' With mode 0 the kind is inferred from the text: ".mdb" gives 2, ".aspx" or
                ' ".xml" gives 3, anything else stays 0 and leaves the slot empty.
                If lMode = 0 Then
                    If InStr(1, lDsn, ".mdb") > 0 Then
                        lMode = 2
                    ElseIf InStr(1, lDsn, ".aspx") > 0 OrElse InStr(1, lDsn, ".xml") > 0 Then
                        lMode = 3
                    End If
                End If
                .mode = lMode
                If .mode > 0 Then
                    ' A bare file path in mode 2 gets a Jet provider prefix, for example
                    ' "C:\d.mdb" becomes "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\d.mdb".
                    If .mode = 2 AndAlso InStr(1, lDsn, "Provider") = 0 AndAlso InStr(1, lDsn, "Source") = 0 AndAlso InStr(1, lDsn, "DRIVER") = 0 Then
                        lDsn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & lDsn
                    End If
                    If Len(getCmdAssign("CDB")) > 0 Then
                        tmpNm = getCmdItem("catalog", lDsn)
                        If InStr(tmpNm, ";") > 0 Then
                            tmpNm = Mid(tmpNm, 1, InStr(tmpNm, ";") - 1)
                        End If
                        If Len(tmpNm) > 0 Then
                            lDsn = Replace(lDsn, tmpNm, getCmdAssign("CDB"))
                        End If
                    End If
                    If InStr(1, lDsn, " id=~") > 0 Then
                        common.setTimeTick(0)
                        ' Adding 4 to the position of " id=~" starts the slice at the tilde, so
                        ' the value passed to getQxeEncode includes the "~" marker and ends before
                        ' the next semicolon.
                        tmpNm = Mid(lDsn, InStr(1, lDsn, " id=~") + 4)
                        If InStr(tmpNm, ";") > 0 Then
                            tmpNm = Mid(tmpNm, 1, InStr(tmpNm, ";") - 1)
                        End If
                        tmpNm = Trim(tmpNm)
                        tmpNm1 = getQxeEncode(2, tmpNm)
                        lDsn = getReplace(lDsn, tmpNm, tmpNm1)
                    End If
                    If InStr(1, lDsn, "password=~") > 0 Then
                        common.setTimeTick(0)
                        ' As with the id, adding 9 to the position of "password=~" keeps the tilde
                        ' as the first character of the value that is encoded and substituted.
                        tmp1 = Mid(lDsn, InStr(1, lDsn, "password=~") + 9)
                        If InStr(tmp1, ";") > 0 Then
                            tmp1 = Mid(tmp1, 1, InStr(tmp1, ";") - 1)
                        End If
                        tmp1 = Trim(tmp1)
                        tmp2 = getQxeEncode(2, tmp1)
                        lDsn = getReplace(lDsn, tmp1, tmp2)
                    End If

                    .connect = lDsn
                    ' The timeout is added only to the stored connection, so a later call with the
                    ' original text still matches the check at the top of this method.
                    If InStr(.connect, "initial") > 0 AndAlso InStr(1, .connect, "Timeout") = 0 Then
                        .connect = .connect & ";Connection Timeout=1800;"
                    End If
                    ' Semicolons become spaces so getCmdItem can read id, password, catalog and
                    ' source as separate items.
                    lDsn = getReplace(lDsn, ";", "  ")
                    If Len(.uid) = 0 Then
                        lDsn = Replace(lDsn, ";", " ")
                        .uid = getCmdItem("id", lDsn)
                        .pwd = getCmdItem("password", lDsn)
                    End If
                    .DBNM = getCmdItem("catalog", lDsn)
                    .ServerNm = getCmdItem("source", lDsn)
                    If InStr(1, .connect, "http") > 0 Then
                        .domain = Mid(.connect, 1, InStr(10, .connect, "/") - 1)
                    End If
                End If
            End With
        End If

    End Sub

End Class
