' Flushes the rows and SQL buffered in the shared gBcp* state into the database, then resets that
' state for the next batch. Buffered text is appended to the data file and any pre-SQL runs. After
' that the rows go one of three ways: the buffered SQL runs directly when no rows were counted,
' mode-3 connections upload the files and call webQuery, and other connections run bcp.exe and
' parse its log. When a duplicate mode is set and a separate staging table is used, staged rows
' are merged into the target table by key. Option Compare Text makes every InStr, equality and
' Select Case string test here case-insensitive.
Option Compare Text

Partial Public Class comDB

    ''' <summary>
    ''' Callers must fill gBcpFile, gBCPTable, gBcpFmtText, gBcpBuf, gBcpSqlBuf and gBcpTotCnt
    ''' before calling. The optional staging table, key and update settings are read here too.
    ''' </summary>
    Public Shared Sub bcpShell()
        ' A nonzero err_Omit or err_right keeps the .fmt, .txt and .log files at the end. err_Omit
        ' also switches the merge to replaying the buffered SQL into the staging table.
        Dim err_Omit As Integer = 0
        Dim err_right As Integer = 0
        Dim ii, i4 As Integer
        Dim tableFile As String, tableFile2 As String
        Dim y As String, y2 As String
        Dim b6 As String
        Dim WLen As Long
        Dim cnt As Integer
        Dim tt, tt2, cb As String
        Dim cmdLine As String
        Dim sql1 As String
        Dim TotCnt As Integer
        ' A snapshot of the shared row counter. Zero means no rows went through the bulk-load
        ' path, so only buffered SQL is executed.
        TotCnt = gBcpTotCnt

        WLen = gBCPLen
        tableFile = gBcpFile
        tableFile2 = gBcpFile & "2"
        Dim DupCnt As Integer
        ' DupCnt picks the merge behaviour. With 0 there is no merge and bcp errors are logged.
        ' Above 0 with a separate staging table, rows are merged. Below 10, rows are updated and
        ' inserted by key; 1 adds DISTINCT to that insert. At 10 or more, everything is inserted
        ' with DISTINCT.
        DupCnt = gBCPDup
        Dim datestr As String
        ' Both start timestamps go into the failure log lines, so each message shows the window
        ' from start to failure.
        datestr = Format(DateAndTime.Now, "HH:mm:ss")
        y2 = Format(Now, "yyyy/MM/dd HH:mm:ss")
        ' From here a runtime error skips the failing statement and continues with the next one. A
        ' failed Kill of a missing file or a failed upload therefore does not stop the reset of
        ' shared state at the end.
        On Error Resume Next
        '由外部呼叫 gBcpFile 暫存檔 gBcpBuf
        If gBcpDb = 0 Then gBcpDb = 1

        ' Buffered rows not yet written are appended to the data file before any load, so the file
        ' holds every row counted in TotCnt.
        If Len(gBcpBuf.ToString) > 0 Then
            comIO.writeFileText(gBcpFileType, gBcpFile & ".txt", gBcpBuf.ToString, -1)
        End If
        ' The pre-load SQL runs before the commit call below, ahead of any bulk load.
        If gBcpPreSql2.Length > 0 Then
            executeSql(gBcpDb, gBcpPreSql2.ToString)
        End If
        executeSqlCommit()
        ' With no counted rows, only the SQL statements collected in gBcpSqlBuf run, and the
        ' format file is removed.
        If TotCnt = 0 Then
            If gBcpSqlBuf.Length > 0 Then executeSql(gBcpDb, gBcpSqlBuf.ToString)
            Kill(tableFile & ".fmt")
        Else
            ' gBcpLog starts with the file name, row count and time. Later steps append the
            ' command line, key text and SQL to it.
            gBcpLog = "gBcpLog:" & tableFile & ":" & Format(TotCnt, "") & " : " & Format(DateAndTime.Now, "") & vbCrLf

            ' Mode 3 loads on the server side through uploads and webQuery. Every other mode runs
            ' bcp.exe locally.
            Select Case DBSet(gBcpDb).mode
                Case 3
                    Dim p1()() As Byte
                    Dim x1() As String
                    ReDim p1(0)
                    ReDim x1(5)
                    x1(1) = gBCPTable
                    ' One random base name, capped at 60 characters, is used for both uploaded
                    ' files, so the server receives a matching .fmt/.txt pair.
                    x1(2) = Mid(getRandom(5), 1, 60)
                    x1(3) = gWebTemp

                    ' Nothing is uploaded unless the data file holds more than one byte.
                    If getFileLen(tableFile & ".txt") > 1 Then
                        writeFileText(1, tableFile & ".fmt", gBcpFmtText, 0)
                        Call uploadFile(gBcpDb, 1, tableFile & ".fmt", x1(3), x1(2) & ".fmt")
                        Call uploadFile(gBcpDb, 1, tableFile & ".txt", x1(3), x1(2) & ".txt")
                        ' The staging suffix is added after the uploads, so the uploaded files
                        ' keep the plain random name. For example, base "ab12c" with staging table
                        ' "tmpX" is sent as "ab12c__tmpX".
                        If gBCPTable <> gBcpTableTmp Then
                            x1(2) = x1(2) & "__" & gBcpTableTmp
                        End If
                        ' The request code is 91 plus the duplicate mode, so gBCPDup 1 sends 92. A
                        ' reply whose Val is 0 is logged as a failure and the local files stay.
                        ' Otherwise every file starting with tableFile is removed.
                        tt = webQuery(gBcpDb, 91 + gBCPDup, x1, p1)
                        If Val(tt) = 0 Then
                            writeLog("sys:Server BCP 錯誤" & tt & ".txt" & x1(1) & " :" & x1(3))
                        Else
                            killFile(tableFile & "*")
                        End If
                    End If
                Case Else
                    Dim tableFile1 As String
                    ' bcp loads into the staging table when one is set, and into the final table
                    ' otherwise.
                    tableFile1 = gBcpTableTmp
                    If Len(tableFile1) = 0 Then tableFile1 = gBCPTable

                    ' WLen now holds the data file size. An empty file skips the bcp run and every
                    ' log check, so both error flags stay 0.
                    WLen = getFileLen(tableFile & ".txt")
                    If WLen > 0 Then
                        My.Forms.stdForm.setMessage(2, "資料轉入檔案處理中(BCP), 請稍候! (" & Format(TotCnt, "#,##0") & ")")
                        ' The format file is written only when it is missing or empty, so an
                        ' existing one is reused.
                        If getFileLen(tableFile & ".fmt") = 0 Then
                            Call writeFileText(1, tableFile & ".fmt", gBcpFmtText, 0)
                        End If
                        ' gBcpPath is reduced to a directory ending in "\". For example,
                        ' "C:\Tools\bcp.exe" and "C:\Tools" both become "C:\Tools\". An empty path
                        ' stays empty, so the quoted "bcp.exe" is found through the command search
                        ' path.
                        If InStr(1, gBcpPath, "bcp.exe") > 0 Then gBcpPath = getReplace(gBcpPath, "bcp.exe", "")
                        If Len(gBcpPath) > 0 Then
                            If Mid(gBcpPath, Len(gBcpPath)) <> "\" Then gBcpPath = gBcpPath & "\"
                        End If
                        ' The database and server names fall back to the connection settings when
                        ' they are not set.
                        If Len(gBcpDBName) = 0 Then
                            gBcpDBName = DBSet(gBcpDb).DBNM
                        End If
                        If Len(gBcpSvrName) = 0 Then
                            gBcpSvrName = DBSet(gBcpDb).ServerNm
                        End If
                        cmdLine = ""
                        ' A table name that already contains ".." is used as given, e.g.
                        ' "db1..tmpA". Otherwise the database name is prefixed, so "tmpA" becomes
                        ' "<gBcpDBName>..tmpA".
                        If InStr(tableFile1, "..") > 0 Then
                            cmdLine = cmdLine & """" & gBcpPath & "bcp.exe"" " & tableFile1
                            cmdLine = cmdLine & " in " & tableFile & ".txt " & " -f" & tableFile & ".fmt -U" & DBSet(gBcpDb).uid
                        Else
                            cmdLine = cmdLine & """" & gBcpPath & "bcp.exe"" " & gBcpDBName & ".." & tableFile1
                            cmdLine = cmdLine & " in " & tableFile & ".txt " & " -f" & tableFile & ".fmt -U" & DBSet(gBcpDb).uid
                        End If
                        ' The password is wrapped in double quotes when it contains any of these
                        ' characters. Otherwise it is appended bare after -P.
                        If InStr(DBSet(gBcpDb).pwd, """") > 0 OrElse
                            InStr(DBSet(gBcpDb).pwd, "{") > 0 OrElse
                            InStr(DBSet(gBcpDb).pwd, "}") > 0 OrElse
                            InStr(DBSet(gBcpDb).pwd, "$") > 0 OrElse
                            InStr(DBSet(gBcpDb).pwd, "\") > 0 Then
                            cmdLine = cmdLine & " -P""" & DBSet(gBcpDb).pwd & """ "
                        Else
                            cmdLine = cmdLine & " -P" & DBSet(gBcpDb).pwd
                        End If
                        ' -b sets the rows per batch and -m allows up to 10000000 row errors
                        ' before bcp stops. The output goes to the .log file, which the checks
                        ' below read.
                        cmdLine = cmdLine & " -S" & gBcpSvrName & " -b" & Format(gBcpBatchSize, "0") & " -m10000000 >" & tableFile & ".log"
                        gBcpLog = gBcpLog + cmdLine
                        ii = 0
                        ' Unit modes 5 and 32 force bcpcmd=1 into sCommand, so they always take
                        ' the batch-file route below.
                        Select Case sUnitMode
                            Case 5, 32
                                If Val(getCmdAssign("bcpcmd")) = 0 Then sCommand = sCommand + " bcpcmd=1 "
                        End Select
                        ' Both routes run hidden and wait up to 600000 ms. The batch-file route
                        ' writes the command to a .bat file first and deletes it afterwards.
                        If Val(getCmdAssign("bcpcmd")) > 0 Then
                            comIO.writeFileText(1, tableFile & ".bat", cmdLine, 0)
                            Shell(tableFile & ".bat", vbHide, True, 600000)
                            Kill(tableFile & ".bat")
                        Else
                            Shell("cmd /C " & cmdLine, vbHide, True, 600000)
                        End If
                        ' A short pause before the log file is read.
                        System.Threading.Thread.Sleep(200)
                        tt = readFileTextBig(tableFile & ".log", "")
                        ' A log that shows the connection forcibly closed, or that is empty, gets
                        ' one retry. The retry always uses cmd /C with a 300000 ms wait and
                        ' overwrites the log.
                        If InStr(tt, "遠端主機已強制關閉一個現存的連線") > 0 OrElse Len(Trim(tt)) = 0 Then
                            common.writeLog("BCP沒有正常完成重試1 (" & gBCPTable & ":" & gBcpSouFile & ":" & tableFile & "/" & Format(getFileLen(tableFile & ".txt"), "#,##0") & ">" & tableFile1 & ") 時間:" & y2 & " 至 " & Format(Now, "yyyy/MM/dd HH:mm:ss") & ") >> " & Mid(tt, 1, 2000))
                            Shell("cmd /C " & cmdLine, vbHide, True, 300000)
                            System.Threading.Thread.Sleep(200)
                            tt = readFileTextBig(tableFile & ".log", "")
                        End If
                        ' cmdLine is cut before "-U", so the timeout log below records the command
                        ' without the user name and password.
                        If InStr(1, cmdLine, "-U") > 0 Then cmdLine = Mid(cmdLine, 1, InStr(1, cmdLine, "-U") - 1)
                        err_Omit = 0
                        err_right = 0
                        ' A log containing "error = 0" counts as clean. Otherwise any listed error
                        ' keyword sets err_Omit and jumps to the truncation check, past the
                        ' retry-2 and timeout checks. Only DupCnt 0 logs here, because the merge
                        ' path mails its own report.
                        If InStr(1, tt, "error = 0") = 0 Then
                            If InStr(1, tt, "error") > 0 OrElse InStr(1, tt, "Unexpected") > 0 OrElse InStr(tt, "無效") > 0 OrElse _
                               InStr(tt, "失敗") > 0 OrElse InStr(1, tt, "不存在") > 0 OrElse InStr(1, tt, "拒絕") > 0 OrElse _
                               InStr(1, tt, "錯誤") > 0 OrElse InStr(1, tt, "非預期") > 0 OrElse InStr(tt, "重複") > 0 Then
                                err_Omit = 1
                                If DupCnt = 0 Then
                                    common.writeLog("BCP沒有正常完成錯誤 (" & gBCPTable & ":" & gBcpSouFile & ":" & tableFile & "/" & Format(getFileLen(tableFile & ".txt"), "#,##0") & ">" & tableFile1 & ") 時間:" & y2 & " 至 " & Format(Now, "yyyy/MM/dd HH:mm:ss") & ") >> " & Mid(tt, 1, 2000))
                                    ' The same message is also written to a randomly named .log
                                    ' file next to the data.
                                    comIO.writeFileText(common.getRandom(6) & ".log", "BCP沒有正常完成錯誤 (" & gBCPTable & ":" & gBcpSouFile & ":" & tableFile & "/" & Format(getFileLen(tableFile & ".txt"), "#,##0") & ">" & tableFile1 & ") 時間:" & y2 & " 至 " & Format(Now, "yyyy/MM/dd HH:mm:ss") & ") >> " & Mid(tt, 1, 2000))
                                End If
                                GoTo gChkRight
                            End If
                        End If

                        ' A connection-closed message that is still present after the retry marks
                        ' the load as failed.
                        If InStr(tt, "遠端主機已強制關閉一個現存的連線") > 0 Then
                            common.writeLog("BCP沒有正常完成重試2 (" & gBCPTable & ":" & gBcpSouFile & ":" & tableFile & "/" & Format(getFileLen(tableFile & ".txt"), "#,##0") & ">" & tableFile1 & ") 時間:" & y2 & " 至 " & Format(Now, "yyyy/MM/dd HH:mm:ss") & ") >> " & Mid(tt, 1, 2000))
                            err_Omit = 1
                        ElseIf Len(Trim(tt)) = 0 Then
                            err_Omit = 1
                            If DupCnt = 0 Then
                                common.writeLog("無法執行BCP指令(逾時)錯誤 (" & gBCPTable & ":" & gBcpSouFile & ":" & tableFile & " Len: " & Format(getFileLen(tableFile & ".txt"), "#,##0") & "/" & Format(ii, "") & "  " & Trim(datestr) & " > " & Format(Now, "HH:mm:ss") & ")  >> " & cmdLine)
                            End If
                            gBcpLog = gBcpLog & vbCrLf & "  loop >> " & Format(ii, "") & " >> " & tt
                        End If
gChkRight:
                        ' A right-side truncation message sets err_right. That flag only keeps the
                        ' files; it does not trigger the insert fallback.
                        If InStr(tt, "右側被截斷") > 0 Then err_right = 1
                    End If
                    cmdLine = ""
                    If DupCnt > 0 Then
                        ' The merge runs only when rows were loaded into a separate staging table.
                        ' The comparison is case-insensitive, so "TMP" and "tmp" count as the same
                        ' table.
                        If Len(gBCPTable) > 0 AndAlso gBCPTable <> tableFile1 Then
                            ' Fallback: the staging table is truncated, then the buffered INSERT
                            ' SQL is replayed with the target table name swapped for the staging
                            ' table name.
                            If err_Omit > 0 Then
                                Dim xn As String
                                gBcpBlockMax = 1
                                sql1 = "truncate table " & tableFile1
                                executeSqlNoMsg(gBcpDb, sql1)
                                xn = gBcpSqlBuf.ToString
                                sql1 = getReplace(xn, gBCPTable, tableFile1)
                                Dim xi, bLen As Integer
                                Dim linetxt As String
                                xi = 1
                                bLen = 3500

                                sshowMsg = 0
                                ' A notice carrying the bcp log excerpt, the command options and
                                ' the version is queued, with the data and format files attached.
                                comMail.insertMail(0, sSmtpMail, sSmtpName, "support@vendor.example", "", ": BCP改用 insert " & Format(TotCnt, "") & " " & gPgmId & gBCPTable & ":" & gBcpSouFile & ":" & tableFile, _
                                                  Mid(tt, 1, 2000) & sRtnMark & sCommand & sRtnMark & getVer, tableFile & ".txt;" & tableFile & ".fmt")
                                ' The SQL is sent in chunks. When more than 3500 characters
                                ' remain, the chunk ends just past the first batch mark found at
                                ' or after character 3500; otherwise the rest is sent at once. The
                                ' loop continues while a batch mark remains at or after xi.
                                While InStr(xi, sql1, gSqlBatMark) > 0
                                    linetxt = Mid(sql1, xi)
                                    If Len(linetxt) > bLen Then
                                        linetxt = Mid(linetxt, 1, InStr(bLen, linetxt, gSqlBatMark) + Len(gSqlBatMark))
                                        xi = xi + Len(linetxt)
                                    Else
                                        xi = xi + Len(linetxt)
                                    End If
                                    executeSqlNoMsg(gBcpDb, linetxt)
                                    ' gBcpErrCnt is shared and not reset here, so across calls
                                    ' only the first three failing chunks send a mail.
                                    If Len(common.ErrStr) > 0 Then
                                        gBcpErrCnt = gBcpErrCnt + 1
                                        If gBcpErrCnt <= 3 Then
                                            comMail.insertMail(0, sSmtpMail, sSmtpName, "support@vendor.example", "", "BCP沒有正常完成 (" & gBCPTable & ":" & gBcpSouFile & ":" & tableFile, _
                                                            Mid(tt, 1, 2000) & ">" & linetxt & sRtnMark & common.ErrStr & sRtnMark & getVer, "")
                                        End If
                                    End If
                                End While
                            End If
                            ' The buffered SQL is cleared whether or not it was replayed, so the
                            ' final reset does not run it again.
                            gBcpSqlBuf.Clear()

                            ' The staging index is created once, guarded by the shared
                            ' gBcpTableTmpKey flag. The key list starts at character 10 of the key
                            ' text.
                            cb = getKeyWhere(gBcpDb, 3, gBCPTable)
                            If Len(cb) > 0 Then
                                If gBcpTableTmpKey = 0 Then
                                    gBcpTableTmpKey = 1
                                    sql1 = "create index pkey on " & tableFile1 & " (" & Mid(cb, 10) & " )"
                                    executeSqlNoMsg(gBcpDb, sql1)
                                End If
                            End If
                            cmdLine = ""
                            gBcpLog = gBcpLog + vbCrLf + sql1
                            ' With a sequence field, staging rows carry sysseq1. Rows with sysseq1
                            ' % 10 below 5 are rows to keep or merge; rows with 5 or more mark
                            ' target rows to delete.
                            If gBcpSeqFld > 0 Then
                                cb = getKeyWhere(gBcpDb, 10, gBCPTable)
                                ' For efrel_ss, a key without ec_orgn is replaced by the full
                                ' nine-column key.
                                If InStr(1, gBCPTable, "efrel_ss") > 0 Then
                                    If InStr(1, cb, "ec_orgn") = 0 Then
                                        cb = " efrel_ss.ef_orgn=b.ef_orgn and efrel_ss.ef_year=b.ef_year and efrel_ss.ef_iden=b.ef_iden and efrel_ss.ef_srno=b.ef_srno and efrel_ss.ef_idno=b.ef_idno and efrel_ss.ec_orgn=b.ec_orgn and efrel_ss.ec_year=b.ec_year and efrel_ss.ec_iden=b.ec_iden and efrel_ss.ec_srno=b.ec_srno"
                                    End If
                                End If
                                ' tt is cleared, so the duplicate-seal report below runs only for
                                ' the five tables given a join here. tt2 names the column used to
                                ' group the report.
                                tt = ""
                                Select Case LCase(gBCPTable)
                                    Case Is = "efmas_ss"
                                        cb = " efmas_ss.ef_orgn=b.ef_orgn and efmas_ss.ef_year=b.ef_year and efmas_ss.ef_iden=b.ef_iden and efmas_ss.ef_srno=b.ef_srno "
                                        tt = " and " & tableFile1 & ".ef_seal<>b.ef_seal"
                                        tt2 = "ef_orgn"
                                    Case Is = "ivmas_ss"
                                        cb = " ivmas_ss.iv_orgn=b.iv_orgn and ivmas_ss.iv_year=b.iv_year and ivmas_ss.iv_iden=b.iv_iden and ivmas_ss.iv_srno=b.iv_srno "
                                        tt = " and " & tableFile1 & ".iv_seal<>b.iv_seal"
                                        tt2 = "iv_orgn"
                                    Case Is = "tpmas_ss"
                                        cb = " tpmas_ss.tp_orgn=b.tp_orgn and tpmas_ss.tp_year=b.tp_year and tpmas_ss.tp_iden=b.tp_iden and tpmas_ss.tp_srno=b.tp_srno "
                                        tt = " and " & tableFile1 & ".tp_seal<>b.tp_seal"
                                        tt2 = "tp_orgn"
                                    Case Is = "rpmas_ss" 'RpMmas
                                        cb = " rpmas_ss.rp_orgn=b.rp_orgn and rpmas_ss.rp_year=b.rp_year and rpmas_ss.rp_iden=b.rp_iden and rpmas_ss.rp_srno=b.rp_srno "
                                        cb = cb & " and rpmas_ss.iv_orgn=b.iv_orgn and rpmas_ss.iv_year=b.iv_year and rpmas_ss.iv_iden=b.iv_iden and rpmas_ss.iv_srno=b.iv_srno "
                                        cb = cb & " and rpmas_ss.rp_apna=b.rp_apna "
                                        tt = " And " & tableFile1 & ".rp_seal <> b.rp_seal"
                                        tt2 = "rp_orgn"
                                    Case Is = "pbmas_ss"
                                        cb = " pbmas_ss.pb_orgn=b.pb_orgn And pbmas_ss.pb_year=b.pb_year And pbmas_ss.pb_iden=b.pb_iden And pbmas_ss.pb_srno=b.pb_srno "
                                        tt = " And " & tableFile1 & ".pb_seal<>b.pb_seal"
                                        tt2 = "pb_orgn"
                                End Select
                                ' For these tables the match also requires equal orgidno or equal
                                ' family idno. For tpmas_ss the tail becomes " and
                                ' (tpmas_ss.orgidno=b.orgidno or tpmas_ss.tp_idno=b.tp_idno ) ".
                                Select Case LCase(gBCPTable)
                                    Case Is = "ivmas_ss", "ivdet_ss", "efmas_ss", "efacp_ss", "efdet_ss", "efpst_ss", "efrel_ss", "efacpd_ss", "tpmas_ss", _
                                        "pbmas_ss", "pbdet_ss", "pblwn_ss", "plmas_ss", "jumas_ss", "rpmas_ss"
                                        cb = cb & " and (" & gBCPTable & ".orgidno=b.orgidno "
                                        Select Case LCase(gBCPTable)
                                            Case Is = "efmas_ss", "efacp_ss", "efpst_ss", "efrel_ss", "efacpd_ss"
                                                cb = cb & " or " & gBCPTable & ".ef_idno=b.ef_idno "
                                            Case Is = "ivmas_ss", "ivdet_ss"
                                                cb = cb & " or " & gBCPTable & ".iv_idno=b.iv_idno "
                                            Case Is = "tpmas_ss"
                                                cb = cb & " or " & gBCPTable & ".tp_idno=b.tp_idno "
                                            Case Is = "rpmas_ss"
                                                cb = cb & " or " & gBCPTable & ".rp_idno=b.rp_idno "
                                            Case Is = "pbmas_ss", "pbdet_ss"
                                                cb = cb & " or " & gBCPTable & ".pb_idno=b.pb_idno "
                                        End Select
                                        cb = cb & " ) "
                                End Select
                                ' Target-table prefixes are rewritten to the staging table,
                                ' because the self-join and delete below run on staging only.
                                cb = getReplace(cb, gBCPTable & ".", tableFile1 & ".")
                                If Len(tt) > 0 Then
                                    ' A self-join lists up to 20 staged keep-rows whose keys match
                                    ' but whose seal differs. Ordering by the orgn column keeps
                                    ' each orgn's rows together for the grouping loop.
                                    sql1 = "Select top 20 " & tableFile1 & ".*,b.* from " & tableFile1 & " left join " & tableFile1 & " b On " & cb & tt & " where " & tableFile1 & ".sysseq1 % 10 < 5 And b.sysseq1 % 10 < 5 order by " & tableFile1 & "." & tt2 & "," & tableFile1 & ".sysseq1"
                                    If tableOpen(gBcpDb, 51, sql1, gBCPTable) <> 0 Then
                                        Dim separateSb1 As New System.Text.StringBuilder
                                        Dim separateSb2 As New System.Text.StringBuilder
                                        Dim separateKey As String = ""
                                        Dim separateKeyOld As String = ""
                                        Dim separateTo As String = "reviewer@agency.example"
                                        ' The orgid-to-mail map is loaded once and kept in shared
                                        ' state. When an orgid repeats, its first row wins, and
                                        ' Collection key lookups ignore case.
                                        If gBcpOrgList Is Nothing Then
                                            gBcpOrgList = New Collection
                                            sql1 = "Select * from stc01 where ipmail>'  0'"
                                            If tableOpen(1, 52, sql1, gBCPTable) <> 0 Then
                                                Dim dr2 As DataRow
                                                Dim datatable2 As DataTable
                                                datatable2 = tableGetSource(52)
                                                For Each dr2 In datatable2.Rows
                                                    If gBcpOrgList.Contains(Trim(dr2("orgid"))) = False Then
                                                        gBcpOrgList.Add(Trim(dr2("ipmail")), Trim(dr2("orgid")))
                                                    End If
                                                Next

                                            End If
                                        End If
                                        Dim dr As DataRow
                                        Dim sepTable As DataTable
                                        Dim fldct As Integer
                                        Dim tt1 As String
                                        Dim fldbt As Integer
                                        ' Each report row holds the staging columns followed by
                                        ' the joined b columns, and fldbt is the offset of b's
                                        ' copy. With 30 columns, fldct = 29\2 = 14, capped at 12,
                                        ' and fldbt = 15, so columns 0–12 are paired with 15–27.
                                        sepTable = tableGetSource(51)
                                        fldct = sepTable.Columns.Count - 1
                                        fldct = fldct \ 2
                                        fldbt = sepTable.Columns.Count \ 2
                                        If fldct > 12 Then fldct = 12
                                        For Each dr In sepTable.Rows
                                            ' When the orgn value changes, the previous group is
                                            ' mailed. The short list goes to the reviewer plus
                                            ' that orgn's mapped address, the paired-value list to
                                            ' the fixed support recipient, and both buffers are
                                            ' cleared.
                                            If Len(separateKeyOld) > 0 AndAlso separateKeyOld <> Trim(dr(tt2)) Then
                                                tt1 = ""
                                                If gBcpOrgList.Contains(separateKeyOld) Then
                                                    tt1 = gBcpOrgList(separateKeyOld)
                                                End If
                                                comMail.insertMail(0, sSmtpMail, sSmtpName, separateTo & tt1, "", gBCPTable & " 鍵值相同但seal不同清單(同案被告身分證號重複)( " & separateKey & " )", separateSb1.ToString, "")
                                                comMail.insertMail(0, sSmtpMail, sSmtpName, "support@vendor.example;", "", gBCPTable & " 鍵值相同但seal不同清單(同案被告身分證號重複)( " & separateKey & " )", separateSb2.ToString, "")
                                                separateKey = ""
                                                separateSb1.Clear()
                                                separateSb2.Clear()
                                            End If
                                            separateKeyOld = Trim(dr(tt2))
                                            ' Once the short list reaches 10000 characters,
                                            ' further rows add only "..." lines to the paired
                                            ' list.
                                            If separateSb1.Length < 10000 Then
                                                For i4 = 0 To fldct
                                                    separateSb1.Append(dr(i4)).Append(", ")
                                                    separateSb2.Append(dr(i4)).Append("(").Append(dr(i4 + fldbt)).Append("), ")
                                                Next
                                                ' The first row's text becomes the group key shown
                                                ' in the mail subject.
                                                If Len(separateKey) = 0 Then separateKey = separateSb1.ToString
                                                separateSb1.AppendLine()
                                                separateSb2.AppendLine()
                                            Else
                                                separateSb2.AppendLine("...")
                                                separateSb2.AppendLine("...")
                                            End If
                                        Next
                                        ' The last group has no following break, so it is mailed
                                        ' after the loop.
                                        If Len(separateKeyOld) > 0 Then
                                            tt1 = ""
                                            If gBcpOrgList.Contains(separateKeyOld) Then
                                                tt1 = gBcpOrgList(separateKeyOld)
                                            End If
                                            comMail.insertMail(0, sSmtpMail, sSmtpName, separateTo & tt1, "", gBCPTable & " 鍵值相同但seal不同清單(同案被告身分證號重複)", separateSb1.ToString, "")
                                            comMail.insertMail(0, sSmtpMail, sSmtpName, "support@vendor.example;", "", gBCPTable & " 鍵值相同但seal不同清單(同案被告身分證號重複)", separateSb2.ToString, "")
                                            separateSb1.Clear()
                                            separateSb2.Clear()
                                        End If

                                    End If
                                End If

                                ' Older duplicates among keep-rows are removed: a row goes when a
                                ' matching row has a larger sysseq1. For rows with sysseq1 10, 20
                                ' and 30 on one key, 10 and 20 are deleted and 30 stays.
                                sql1 = "delete from " & tableFile1 & " where exists (Select * from " & tableFile1 & " b  "
                                sql1 = sql1 & " where " & cb & " and " & tableFile1 & ".sysseq1 < b.sysseq1 ) " + _
                                        "And " & tableFile1 & ".sysseq1 % 10 <5 "
                                executeSql(gBcpDb, sql1)
                            End If
                            ' Column y is tested for null after the left join to tell matched
                            ' target rows from unmatched ones. It falls back to the first column
                            ' of gBcpDs.
                            y = getKeyWhere(gBcpDb, 15, gBCPTable)
                            If Len(y) = 0 Then y = LCase(gBcpDs.Columns(0).ColumnName)
                            If DupCnt < 10 Then
                                cb = ""
                                Dim y3 As String
                                ' gBcpKey overrides the join condition. Otherwise the key comes
                                ' from getKeyWhere, and unit mode 1 replaces it with the
                                ' hand-written joins below.
                                If Len(gBcpKey) > 0 Then
                                    b6 = gBcpKey
                                Else
                                    b6 = getKeyWhere(gBcpDb, 10, gBCPTable)
                                    Select Case sUnitMode
                                        Case Is = 1
                                            If InStr(1, gBCPTable, "efrel_ss") > 0 Then
                                                If InStr(1, b6, "ec_orgn") = 0 Then
                                                    b6 = " efrel_ss.ef_orgn=b.ef_orgn And efrel_ss.ef_year=b.ef_year And efrel_ss.ef_iden=b.ef_iden And efrel_ss.ef_srno=b.ef_srno And efrel_ss.ef_idno=b.ef_idno And efrel_ss.ec_orgn=b.ec_orgn And efrel_ss.ec_year=b.ec_year And efrel_ss.ec_iden=b.ec_iden And efrel_ss.ec_srno=b.ec_srno"
                                                End If
                                            Else
                                                Select Case LCase(gBCPTable)
                                                    Case Is = "ivmas_ss"
                                                        y3 = "ivmas_ss.iv_orgn = b.iv_orgn And a.iv_year = b.iv_year And a.iv_iden = b.iv_iden And a.iv_srno = b.iv_srno"
                                                    Case "ivdet_ss" To "ivdet_sszzzz"
                                                        y3 = "a.iv_orgn = b.iv_orgn And a.iv_year = b.iv_year And a.iv_iden = b.iv_iden And a.iv_srno = b.iv_srno And a.iv_sequ = b.iv_sequ And a.iv_lwno = b.iv_lwno And a.iv_macr = b.iv_macr And a.iv_cecr = b.iv_cecr And a.iv_cect = b.iv_cect And a.iv_dtst = b.iv_dtst And a.iv_malw = b.iv_malw" & _
                                                        "  And a.iv_unsc = b.iv_unsc" & _
                                                        "  And a.iv_help = b.iv_help "
                                                    Case Is = "efmas_ss"
                                                        y3 = "a.ef_orgn = b.ef_orgn And a.ef_year = b.ef_year And a.ef_iden = b.ef_iden And a.ef_srno = b.ef_srno "
                                                    Case Is = "efacp_ss"
                                                        y3 = "a.ef_orgn = b.ef_orgn And a.ef_year = b.ef_year And a.ef_iden = b.ef_iden And a.ef_srno = b.ef_srno And a.ef_sequ = b.ef_sequ "
                                                    Case "efdet_ss" To "efdet_sszzzz"
                                                        y3 = "a.ef_orgn = b.ef_orgn and a.ef_year = b.ef_year and a.ef_iden = b.ef_iden and a.ef_srno = b.ef_srno and a.ef_sequ=b.ef_sequ and a.ed_lwno=b.ed_lwno and a.ed_malw=b.ed_malw and a.ed_unsc=b.ed_unsc and a.ed_help=b.ed_help "
                                                    Case Is = "efpst_ss"
                                                        y3 = "a.ef_orgn = b.ef_orgn And a.ef_year = b.ef_year And a.ef_iden = b.ef_iden And a.ef_srno = b.ef_srno"
                                                    Case Is = "efrel_ss"
                                                        y3 = "a.ef_orgn = b.ef_orgn And a.ef_year = b.ef_year And a.ef_iden = b.ef_iden And a.ef_srno = b.ef_srno And a.ec_orgn = b.ec_orgn And a.ec_year = b.ec_year And a.ec_iden = b.ec_iden And a.ec_srno = b.ec_srno"
                                                    Case Is = "efacpd_ss"
                                                        y3 = "a.ef_orgn = b.ef_orgn And a.ef_year = b.ef_year And a.ef_iden = b.ef_iden And a.ef_srno = b.ef_srno And a.ef_sequ = b.ef_sequ And a.ef_sequd = b.ef_sequd"
                                                    Case Is = "tpmas_ss"
                                                        y3 = "a.tp_orgn = b.tp_orgn And a.tp_year = b.tp_year And a.tp_iden = b.tp_iden And a.tp_srno = b.tp_srno"
                                                    Case Is = "pbmas_ss"
                                                        y3 = "a.pb_orgn = b.pb_orgn And a.pb_year = b.pb_year And a.pb_iden = b.pb_iden And a.pb_srno = b.pb_srno"
                                                    Case "pbdet_ss" To "pbdet_sszzzzz"
                                                        y3 = "a.pb_orgn = b.pb_orgn And a.pb_year = b.pb_year And a.pb_iden = b.pb_iden And a.pb_srno = b.pb_srno And a.pb_exdt = b.pb_exdt And a.pb_exst = b.pb_exst"
                                                    Case Is = "pblwn_ss"
                                                        y3 = "a.pb_orgn = b.pb_orgn And a.pb_year = b.pb_year And a.pb_iden = b.pb_iden And a.pb_srno = b.pb_srno"
                                                    Case Is = "plmas_ss"
                                                        y3 = "a.tp_orgn = b.tp_orgn And a.tp_year = b.tp_year And a.tp_iden = b.tp_iden And a.tp_srno = b.tp_srno"
                                                    Case Is = "vpmas_ss"
                                                        y3 = "a.vp_orgn = b.vp_orgn And a.vp_year = b.vp_year And a.vp_iden = b.vp_iden And a.vp_srno = b.vp_srno And a.vp_type = b.vp_type And a.cs_orgn = b.cs_orgn And a.cs_year = b.cs_year And a.cs_iden = b.cs_iden And a.cs_srno = b.cs_srno"
                                                    Case Is = "jumas_ss"
                                                        y3 = "jumas_ss.ju_orgn = b.ju_orgn And a.ju_year = b.ju_year And a.ju_iden = b.ju_iden And a.ju_srno = b.ju_srno"
                                                    Case Is = "rpmas_ss"
                                                        y3 = "a.rp_iden = b.rp_iden And a.rp_srno = b.rp_srno And a.iv_orgn = b.iv_orgn And a.iv_year = b.iv_year And a.iv_iden = b.iv_iden And a.iv_srno = b.iv_srno And a.rp_apna = b.rp_apna"
                                                End Select
                                                ' y3 is never assigned for unlisted tables, so Len
                                                ' is 0 and the getKeyWhere key stays. Listed joins
                                                ' get "a." replaced by the target table name and an
                                                ' orgidno match added.
                                                If Len(y3) > 0 Then
                                                    b6 = getReplace(y3, "a.", gBCPTable & ".")
                                                    b6 = b6 & " and " & gBCPTable & ".orgidno=b.orgidno "

                                                End If
                                            End If
                                    End Select
                                End If
                                gBcpLog = gBcpLog + vbCrLf + "key:" + b6
                                If Len(b6) > 0 Then
                                    ' With bcpback set, target rows matching any staged row are
                                    ' copied into a new table named tmp<table>_<3 random chars>
                                    ' before they change.
                                    If getCmdAssignInt("bcpback") > 0 Then
                                        sql1 = "Select * into tmp" & gBCPTable & "_" & getRandom(3) & " from " & gBCPTable & cb & " where exists (Select * from " & tableFile1 & " b where " & b6 & " )"
                                        cnt = executeSql(gBcpDb, sql1)
                                    End If
                                    ' Target rows matching staged rows with sysseq1 % 10 >= 5 are
                                    ' deleted, and the count is added to gBcpDelCnt. Requiring y
                                    ' to be not null skips staged rows with no target match.
                                    If gBcpSeqFld > 0 Then
                                        sql1 = "delete " & gBCPTable & " from " & tableFile1 & " b left join " & gBCPTable & cb & " on " & b6
                                        sql1 = sql1 & " where  sysseq1 % 10 >=5 "
                                        If Len(y) > 0 Then sql1 = sql1 & " and " & gBCPTable & "." & y & " is not null "
                                        gBcpDelCnt = gBcpDelCnt + executeSql(gBcpDb, sql1)
                                    End If
                                End If
                            End If

                            ' Delete-marker rows are then removed and sysseq1 dropped, so the
                            ' staging columns line up with the target for b.* and the SET list.
                            If gBcpSeqFld > 0 Then
                                sql1 = "delete from " & tableFile1 & " where  sysseq1 % 10 >=5 "
                                executeSql(gBcpDb, sql1)
                                sql1 = "alter table " & tableFile1 & " DROP column  sysseq1"
                                executeSql(gBcpDb, sql1)
                            End If
                            gBcpLog = gBcpLog + vbCrLf + "key22:" + sql1
                            If DupCnt < 10 AndAlso Len(b6) > 0 Then
                                cnt = 0
                                Dim sqlupdate As String
                                sqlupdate = gBcpUpdateSql
                                ' Without a preset gBcpUpdateSql, the SET list is built from the
                                ' target's columns, skipping any containing "sysseq". Columns id,
                                ' name and sysseq give ",t.id=b.id,t.name=b.name", and the Mid
                                ' below drops the leading comma.
                                If Len(sqlupdate) = 0 Then
                                    Dim odc As rtnTableCls
                                    Dim dt As DataTable
                                    Dim ss As String
                                    odc = tableOpenTable(gBcpDb, "select top 0 * from " & gBCPTable & " where 0 = 1", gBCPTable)
                                    dt = odc.table
                                    For i4 = 0 To dt.Columns.Count - 1
                                        ss = LCase(dt.Columns(i4).ColumnName)
                                        If InStr(ss, "sysseq") = 0 Then
                                            sqlupdate = sqlupdate & "," & gBCPTable & "." & ss & "=b." & ss
                                        End If
                                    Next
                                End If
                                sqlupdate = " set " & Mid(sqlupdate, 2)

                                ' Matched rows (y not null) are updated from staging, then
                                ' unmatched rows (y null) are inserted. cnt sums both counts.
                                sql1 = "update " & gBCPTable & " " & sqlupdate
                                sql1 = sql1 & "  from " & tableFile1 & " b left join " & gBCPTable & cb & " on " & b6
                                sql1 = sql1 & " where " & gBCPTable & "." & y & " Is Not null "

                                cnt = cnt + executeSql(gBcpDb, sql1)
                                sql1 = "insert into  " & gBCPTable & " select "
                                If DupCnt = 1 Then sql1 = sql1 & " distinct "
                                sql1 = sql1 & " b.* from " & tableFile1 & " b left join " & gBCPTable & cb & " on " & b6
                                sql1 = sql1 & " where " & gBCPTable & "." & y & " Is  null "
                                cnt = cnt + executeSql(gBcpDb, sql1)
                            Else
                                ' Without a key, or with DupCnt of 10 or more, all staged rows are
                                ' inserted with DISTINCT.
                                sql1 = "insert into " & gBCPTable
                                sql1 = sql1 & " Select distinct * from " & tableFile1
                                cnt = executeSql(gBcpDb, sql1)
                            End If
                            ' Staging tables named with tmp, temp or wrk are emptied and get
                            ' sysseq1 back, ready for the next batch.
                            If InStr(tableFile1, "tmp") > 0 OrElse InStr(tableFile1, "temp") > 0 _
                                OrElse InStr(tableFile1, "wrk") > 0 Then
                                executeSqlNoMsg(gBcpDb, "truncate table " & tableFile1)
                                If gBcpSeqFld > 0 Then executeSql(gBcpDb, "alter table " & tableFile1 & " add  sysseq1 int ")
                            End If
                            executeSql(gBcpDb, "checkpoint")
                            ' A negative count from the last statement is logged with the error
                            ' text, the key and the SQL.
                            If cnt < 0 Then
                                common.writeLog("BCP沒有正常完成2 錯誤(" & gBCPTable & ":" & common.ErrStr & ")" & b6 & ":" & sql1)

                            End If
                        End If
                    End If

                    ' Files are kept for inspection when either error flag is set. The mode-3
                    ' branch handles its own files and never reaches this.
                    If err_Omit = 0 AndAlso err_right = 0 Then
                        Kill(tableFile & ".fmt")
                        Kill(tableFile & ".txt*")
                        Kill(tableFile & ".log")
                    End If

            End Select 'bcp表格

            bcpClear()
        End If
        ' The next batch's file base is 6 random characters plus the first 10 characters of the
        ' table name, trimmed. "efmas_ss" gives "<random>efmas_ss".
        gBcpFile = getRandom(6) & Trim(Mid(gBCPTable & " ", 1, 10))
        ' Buffers and batch counters are reset on every path. gBcpErrCnt, gBcpTableTmpKey and
        ' gBcpOrgList keep their values across calls.
        gBcpSqlBuf.Clear()
        gBcpBuf.Clear()
        gBcpPreSql2.Clear()
        gBcpTotCnt = 0
        gBcpBlockCnt = 0
    End Sub

End Class
