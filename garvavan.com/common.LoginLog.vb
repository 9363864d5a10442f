' Records program sessions, job runs and free-text messages in database tables, using shared
' fields of the common class as state between calls. setLogin builds a version-and-parameter
' summary once per run and passes it to insertLog. insertLog writes an open session row to the
' table named by sLogFile and keeps its in-time in sLogIntimes, which setLogout later uses to
' close that same row. insertProclog adds a job row to stl26 and returns its sequence, which
' updateProclog later uses to stamp begin or end and status. writeLog, writeSqlLog and
' writeScreenLog pass text to writeLogItem, which skips quickly repeated text, may queue an alert
' mail, and stores the text in stl07 in chunks; every writer that checks snoLog writes nothing
' while it is above zero.
Option Compare Text

Imports System.IO
Imports System.Text

Partial Public Class common

    ''' <summary>
    ''' SQL 指令
    ''' </summary>
    Public Shared curSql As String
    ''' <summary>
    ''' insertLog saves this before writing and puts the saved value back at the end, so after the
    ''' call it holds what it held before.
    ''' </summary>
    Public Shared curExecSql As String

    ''' <summary>
    ''' 電腦名稱
    ''' </summary>
    Public Shared sComputerName As String

    ''' <summary>
    '''電腦IP對應
    ''' </summary>
    Public Shared sComputerMacip As String

    ''' <summary>
    ''' 程式名稱
    ''' </summary>
    Public Shared gPgmNm As String

    ''' <summary>
    ''' 記錄檔流水號
    ''' </summary>
    Public Shared gLogSeq As Integer

    ''' <summary>
    ''' 記錄檔寫出的時間
    ''' </summary>
    Public Shared gPrvLogTick As Long

    ''' <summary>
    ''' 最後寫的資料
    ''' </summary>
    Public Shared gPrvLogText As String

    ''' <summary>
    ''' 記憶最後做sql 
    ''' </summary>
    Public Shared gPrvLogSql As String

    ''' <summary>
    ''' insertProclog reads these as the transaction date and time and as the optional begin and end
    ''' stamps of a job row. The first two are reset to 0 after each normal return, so the next call
    ''' falls back to today and the server time; the begin and end times are never reset here.
    ''' </summary>
    Public Shared gLogTrsDt As Integer
    Public Shared gLogTrsTime As Integer
    Public Shared gLogBgnTime As Integer
    Public Shared gLogendTime As Integer

    ''' <summary>
    ''' 是否為分組
    ''' </summary>
    Public Shared sAstOrg As Integer

    ''' <summary>
    ''' 改變使用者id
    ''' </summary>
    Public Shared gchgUserid As String

    ''' <summary>
    ''' 已登入記錄
    ''' </summary>
    Public Shared sLogFirst As Integer
    ''' <summary>
    ''' sLogIntimes holds the in-time of the last session row and is how setLogout finds that row.
    ''' When sLogOutMk is above 0, a login entry first closes this user's open rows for today.
    ''' </summary>
    Public Shared sLogIntimes As Integer
    Public Shared sLogOutMk As Integer
    ''' <summary>
    ''' 傳傳遞參數 spdt=2 背景自動執行
    ''' </summary>
    Public Shared gSPLogMark As Integer
    ''' <summary>
    ''' gPgmFunid and gPreLog are put in front of every stored message when it does not already
    ''' contain them. sLogCounter feeds the stl26 sequence, gLogProcMk is the procmk of new stl26
    ''' rows, and any snoLog above 0 turns all logging off.
    ''' </summary>
    Public Shared gPgmFunid As String
    Public Shared sLogCounter As Integer
    Public Shared gPreLog As String
    Public Shared gLogProcMk As Integer
    Public Shared snoLog As Integer


    ''' <summary>
    ''' 登入時間與 log file 路径
    ''' </summary>
    Public Shared sLoginDate As Integer
    Public Shared sLoginTime As Integer
    ''' <summary>
    ''' Names the session table that insertLog, setLogout and updateLog build their SQL against.
    ''' </summary>
    Public Shared sLogFile As String = "stl06"


    ''' <summary>
    ''' 執行
    ''' </summary>
    Public Shared Sub killFileProc(ByVal lDir As String, ByVal lDate As Double)
        ' Lists files under getWorkPath that match the pattern lDir and deletes each one whose
        ' time from comIO.getFileTime, divided by 1,000,000, is above 0 and below lDate. A
        ' quotient above 19110000 first has 19110000 taken off, so both forms of the value are
        ' compared in the same range.
        Dim lFile As String
        Dim lFtime As Double
        ' Any error moves on to the next statement, so one unreadable or locked file does not stop
        ' the scan.
        On Error GoTo lErr1
        lFile = Dir(getWorkPath + lDir)
        Do While Len(lFile) > 0
            lFtime = comIO.getFileTime(getWorkPath + lFile)
            lFtime = lFtime / 1000000
            If lFtime > 19110000 Then lFtime = lFtime - 19110000
            If lFtime > 0 Then
                If lFtime < lDate Then
                    If File.Exists(getWorkPath + lFile) Then
                        Kill(getWorkPath + lFile)
                    End If
                End If
            End If
            ' Dir with no argument returns the next match of the pattern from the first call, and
            ' an empty string ends the loop.
            lFile = Dir()
        Loop
        Exit Sub
lErr1:
        Resume Next
    End Sub

    ''' <summary>
    ''' 系統權限檢查
    ''' </summary>
    Public Shared Sub sysRightChk()
        ' When the execute right of the current level is 0 or less, all five rights are first set
        ' to 1. Any of AREX, ARIN, ARUP, ARDP or ARDE given on the command line then overrides its
        ' right, so a command line with AREX=0 takes away execute after the default; AORG is
        ' always read.
        sAstOrg = 0
        If sASTExe(sPgmLvl) <= 0 Then
            sASTExe(sPgmLvl) = 1
            sASTDsp(sPgmLvl) = 1
            sASTIns(sPgmLvl) = 1
            sASTUpd(sPgmLvl) = 1
            sASTDel(sPgmLvl) = 1
        End If
        If Len(getCmdAssign("AREX")) > 0 Then sASTExe(sPgmLvl) = getCmdAssignInt("AREX")
        If Len(getCmdAssign("ARIN")) > 0 Then sASTIns(sPgmLvl) = getCmdAssignInt("ARIN")
        If Len(getCmdAssign("ARUP")) > 0 Then sASTUpd(sPgmLvl) = getCmdAssignInt("ARUP")
        If Len(getCmdAssign("ARDP")) > 0 Then sASTDsp(sPgmLvl) = getCmdAssignInt("ARDP")
        If Len(getCmdAssign("ARDE")) > 0 Then sASTDel(sPgmLvl) = getCmdAssignInt("ARDE")
        sAstOrg = getCmdAssignInt("AORG")
    End Sub
    ''' <summary>
    ''' 登入記錄
    ''' </summary>
    Public Shared Sub setLogin()
        ' Writes the session row once per run: sLogFirst is set on the first call, and later calls
        ' or a set snoLog return at once. The stored text is "DB:" followed by the database mode
        ' and the trimmed contents of two .ver files, then the cleaned command line in
        ' parentheses.
        Dim lTmp As String
        Dim lPgmVer As String
        Dim I As Integer
        Dim x1 As String
        Dim x2 As String
        lTmp = sCommand
        ' Errors, such as a .ver file that cannot be read, resume at the next statement, so a
        ' session row is still attempted.
        On Error GoTo lErr1
        '== 判斷是否已登入
        If sLogFirst > 0 Or snoLog > 0 Then Exit Sub
        sLogFirst = 1
        x1 = System.Windows.Forms.Application.ExecutablePath
        x2 = Path.GetDirectoryName(x1) + "\"
        lPgmVer = String.Format("DB:{0}:{1}:{2}", comDB.DBSet(1).mode, comIO.readFileText(x1 + ".ver").Trim, comIO.readFileText(x2 + "melvoBex.exe.ver").Trim)
        ' Takes connection strings, database mode, user id and program name out of the copy of the
        ' command line before it is stored.
        lTmp = getReplace(lTmp, " dbcon='" + getCmdAssign("dbcon") + "'", "")
        lTmp = getReplace(lTmp, " dbmode=" + getCmdAssign("dbmode"), "")
        lTmp = getReplace(lTmp, " uid=" + getCmdAssign("uid"), "")
        lTmp = getReplace(lTmp, " pgmnm='" + getCmdAssign("pgmnm") + "'", "")
        lTmp = getReplace(lTmp, " dbcon='" + getCmdAssign("dbcon") + "'", "")
        ' Also takes out the numbered dbcon and dbap pairs 2 to 5.
        For I = 2 To 5
            lTmp = getReplace(lTmp, " dbcon" + Format(I) + "='" + getCmdAssign("dbcon" + Format(I)) + "'", "")
            lTmp = getReplace(lTmp, " dbap" + Format(I) + "='" + getCmdAssign("dbap" + Format(I)) + "'", "")
        Next
        lTmp = getReplace(lTmp, "de=1", "")
        lTmp = getReplace(lTmp, SQueryMark, "")
        lTmp = getReplace(lTmp, "ifiler=1", "")
        ' Keeps only the text before the first "crmk", so that assignment and everything after it
        ' are not stored.
        If InStr(lTmp, "crmk=", CompareMethod.Text) > 0 Then
            lTmp = Mid(lTmp, 1, InStr(lTmp, "crmk", CompareMethod.Text) - 1)
        End If
        ' Three passes shrink runs of spaces: five spaces become three, then two, then one.
        lTmp = getReplace(lTmp, "   ", " ")
        lTmp = getReplace(lTmp, "  ", " ")
        lTmp = getReplace(lTmp, "  ", " ")
        lTmp = Trim(getReplace(lTmp, "'", ""))
        ' When optplus is a non-zero number, only the version text is stored, without the
        ' parameters.
        If Val(getCmdAssign("optplus")) = 0 Then
            If Len(lTmp) > 0 Then lPgmVer = lPgmVer + " (" + lTmp + ")"
        End If
        lPgmVer = Mid(lPgmVer, 1, 200)
        ' The in-time comes from the server clock and the date from sDate; an out-time of 0 marks
        ' the row as still open.
        sLoginTime = comDB.getServerDateTime()
        sLoginDate = sDate
        insertLog(gPgmId, sLoginDate, sLoginTime, 0, lPgmVer)
        Exit Sub
lErr1:
        Resume Next
    End Sub

    ''' <summary>
    ''' 登入記錄
    ''' </summary>
    Public Shared Sub insertLog(ByRef lPgmid As String, _
                        ByVal lIndates As Integer, _
                        ByVal lInTimes As Integer, _
                        ByVal lOutTimes As Integer, _
                        ByVal lPgmVer As String)
        ' Writes one session row holding the user, program, in and out times, the version text
        ' with a check digit, the machine address, the machine and program names, and sorgUserid.
        Dim lTmp As String
        Dim lOldsql As String
        Dim lBuf() As Byte
        Dim lChksum As Integer
        Dim I As Integer
        If snoLog > 0 Then Exit Sub
        lOldsql = curExecSql
        If lOldsql Is Nothing Then lOldsql = ""
        Dim lSelSql As New StringBuilder
        ' sLogMode is set to 1 around these writes and put back to 0 after the insert.
        comDB.sLogMode = 1

        ' 為減低出錯機率只先結一個最新
        If (sLogOutMk > 0 AndAlso InStr(1, lPgmid, "login", CompareMethod.Text) > 0) Then
            ' Closes every row of this user dated sDate whose in-time is set and out-time is 0.
            ' The out-time is the local clock as HHmmss.
            lTmp = "update " + sLogFile + " set outtimes=" _
                    + Format(Now(), "HHmmss")
            lTmp = lTmp + " where indates=" + Format(sDate, "0") _
                    + " and intimes>0 and outtimes=0 "
            lTmp = lTmp + " and userid=N'" + Replace(sUserid, "'", "''") + "' "
            comDB.executeSqlNoMsg(1, lTmp)
        End If
        lPgmVer = Mid(lPgmVer, 1, 197)
        ' The check digit is the sum of the UTF-16 bytes mod 10: "AB" gives bytes 65, 0, 66, 0, a
        ' sum of 131, and the suffix "(1)".
        lBuf = System.Text.Encoding.Unicode.GetBytes(lPgmVer)
        lChksum = 0
        For I = 0 To lBuf.Length - 1
            lChksum += lBuf(I)
        Next
        lPgmVer = lPgmVer + "(" + Format(lChksum Mod 10) + ")"
        lSelSql.Append("insert into " + sLogFile + " (userid,pgmid,indates,intimes,outtimes ,pgmver,locip,locname,user_agent")
        lSelSql.Append(") values (")
        lSelSql.Append(" '").Append(Replace(sUserid, "'", "''")).Append("' ")
        lSelSql.Append(",'").Append(Replace(lPgmid, "'", "''")).Append("' ")
        lSelSql.Append(",").Append(Format(lIndates, "0"))
        lSelSql.Append(",").Append(Format(lInTimes, "0"))
        lSelSql.Append(",").Append(Format(lOutTimes, "0"))
        ' The version text is cut to 197 characters before the check suffix is added, so the
        ' suffix fits within this 200-character cut.
        lSelSql.Append(",'").Append(Mid(getDBReplace(lPgmVer), 1, 200)).Append("'")
        ' The MAC text is added after a colon only when the IP text does not already contain it.
        ' For an empty sComputerMacip, InStr returns 1, so only the IP is written.
        If (InStr(sComputerIP, sComputerMacip, CompareMethod.Text) = 0) Then
            lSelSql.Append(",N'").Append(Mid(getDBReplace(sComputerIP & ":" & sComputerMacip), 1, 200)).Append(" '")
        Else
            lSelSql.Append(",N'").Append(getDBReplace(sComputerIP)).Append(" '")
        End If
        ' The machine name and the program name without spaces are cut to 150 characters before
        ' the closing brace is added, so the brace is always written.
        lSelSql.Append(",N'").Append(Mid(getDBReplace(sComputerName & " nm={" & Replace(gPgmNm, " ", "")), 1, 150)).Append("}'")
        lSelSql.Append(",'").Append(getDBReplace(sorgUserid)).Append("'")
        lSelSql.Append(") ")
        ' Kept before the insert runs, so setLogout can match this row by in-time.
        sLogIntimes = lInTimes
        comDB.executeSqlNoMsg(1, lSelSql.ToString)
        comDB.sLogMode = 0
        curExecSql = lOldsql
    End Sub
    ''' <summary>
    ''' 登出記錄
    ''' </summary>
    Public Shared Sub setLogout()
        ' Closes only the row opened by this program's insertLog: same date, in-time sLogIntimes,
        ' user and program, and still open. When no session row was written, sLogIntimes is 0 and
        ' "intimes>0 and intimes=0" matches nothing.
        Dim lTmp As String
        If snoLog > 0 Then Exit Sub
        lTmp = "update " + sLogFile + " set outtimes=" _
                + Format(Now(), "HHmmss")
        lTmp = lTmp + " where indates=" + Format(sDate, "0") _
                + " and intimes>0 and outtimes=0 "
        lTmp = lTmp + " and intimes=" + Format(sLogIntimes, "0")
        lTmp = lTmp + " and userid=N'" + Replace(sUserid, "'", "''") + "' "
        lTmp = lTmp + " and pgmid=N'" + Replace(gPgmId, "'", "''") + "' "
        comDB.executeSqlNoMsg(1, lTmp)
    End Sub


    ''' <summary>
    ''' 更新登入記錄
    ''' </summary>
    Public Shared Sub updateLog(ByVal lKind As Integer, _
                        ByVal lPgmid As String, _
                        ByVal lIndates As Integer, _
                        ByVal lInTimes As Integer, _
                        ByVal lOutTimes As Integer)

        ' Sets the out-time of rows of sorgUserid, not sUserid. Kind 2 also rewrites the in date
        ' and time and matches by user and program only. Other kinds match the given in date and
        ' time exactly, and an empty lPgmid drops the program filter.
        Dim lTmp As String
        If snoLog > 0 Then Exit Sub
        lTmp = "update " + sLogFile + " set outtimes = " _
               + Format(lOutTimes, "0")
        If lKind = 2 Then
            lTmp = lTmp + ",indates=" + Format(lIndates, "0") _
                + ",intimes=" + Format(lInTimes, "0")
        End If
        lTmp = lTmp + " where  userid='" + Replace(sorgUserid, "'", "''") + "' "
        If Len(lPgmid) > 0 Then lTmp = lTmp + " and pgmid='" + Replace(lPgmid, "'", "''") + "' "
        If lKind <> 2 Then
            lTmp = lTmp + " and indates = " + Format(lIndates, "0")
            lTmp = lTmp + " and intimes = " + Format(lInTimes, "0")
        End If
        comDB.sLogMode = 1
        comDB.executeSqlNoMsg(1, lTmp)
        comDB.sLogMode = 0
    End Sub

    ''' <summary>
    ''' These overloads fill in kinds 1, an empty message and sorgUserid, then call the full version
    ''' below.
    ''' </summary>
    Public Shared Function insertProclog(ByVal lPgmId As String, _
                                    ByVal lFunid As String, _
                                    ByVal lYM As Integer, _
                                    ByVal lParm As String) As Long
        Return insertProclog(lPgmId, lFunid, lYM, 1, lParm)
    End Function
    Public Shared Function insertProclog(ByVal lPgmId As String, _
                                    ByVal lFunid As String, _
                                    ByVal lYM As Integer, _
                                    ByVal lKinds As Integer, _
                                    ByVal lParm As String) As Long
        Return insertProclog(lPgmId, lFunid, lYM, lKinds, lParm, "")
    End Function
    Public Shared Function insertProclog(ByVal lPgmId As String, _
                                    ByVal lFunid As String, _
                                    ByVal lYM As Integer, _
                                    ByVal lKinds As Integer, _
                                    ByVal lParm As String, _
                                    ByVal lMsg As String) As Long
        Return insertProclog(lPgmId, lFunid, lYM, lKinds, lParm, lMsg, sorgUserid)
    End Function

    ''' <summary>
    ''' 程式執行 log 檔製作
    ''' </summary>
    ''' <remarks>return seq 17 位數 timer + random 3</remarks>
    Public Shared Function insertProclog(ByVal lPgmId As String, _
                                    ByVal lFunid As String, _
                                    ByVal lYM As Integer, _
                                    ByVal lKinds As Integer, _
                                    ByVal lParm As String, _
                                    ByVal lMsg As String, _
                                    ByVal lUid As String) As Long
        ' Adds one job row to stl26 and returns its sequence for updateProclog. It returns -1 when
        ' the duplicate check stops the insert and 0 when the insert or any step fails.
        Dim lTmp As String
        Dim lTmp2 As String
        Dim lRec As DataTable
        Dim lRow As DataRow
        Dim lTime As Integer
        Dim lSeq As Long
        Dim lParmx As String
        Dim lNextPara As String
        On Error GoTo lErr1
        lTime = comDB.getServerDateTime
        lTmp2 = ""
        ' Searches the command line plus lParm for CODTYP1 to CODTYP5. Each one with a number
        ' above 0 and a non-blank CODMK of the same index is added to the stored parameters.
        lParmx = sCommand + " " + lParm
        lNextPara = ""
        Dim II As Integer
        For II = 1 To 5
            If Val(getCmdItem("CODTYP" + Format(II), lParmx)) > 0 Then
                If Not String.IsNullOrWhiteSpace(getCmdItem("CODMK" + Format(II), lParmx)) Then
                    lNextPara += " CODTYP" + Format(II) + "=" + getCmdItem("CODTYP" + Format(II), lParmx)
                    lNextPara += " CODMK" + Format(II) + "=" + getCmdItem("CODMK" + Format(II), lParmx)
                End If
            End If
        Next
        ' Single quotes in the parameters become double quotes and are removed from the function
        ' id, since both go between quotes in the check query.
        lParm = lParm.Replace("'", """")
        lFunid = lFunid.Replace("'", "")
        ' Looks for an open row (procmk 0 or 1) today with the same program, function, ym and
        ' kinds whose parameters contain lParm. For kinds 1 to 39, a non-zero result from
        ' tableOpen returns -1 without inserting; other kinds insert anyway.
        lTmp = "select * from stl26 with(nolock) where procmk<=1 and pgmid='" + Replace(lPgmId, "'", "''") + "'"
        lTmp = lTmp + " and funid='" + lFunid + "' and ym=" + Format(lYM) + " and kinds=" + Format(lKinds)
        lTmp = lTmp + " and procparm like '%" + Trim(lParm) + "%' "
        lTmp = lTmp + " and trsdt=" + setFormat(sDate, "0")
        If comDB.tableOpen(1, 69, lTmp, "stl26") <> 0 Then
            Select Case lKinds
                Case 1 To 39
                    Return -1
            End Select
        End If
        ' The new row is built from the table that tableOpen loaded into slot 69, so it has the
        ' columns of stl26.
        lRec = comDB.tableGetSource(69)
        ' The counter starts once at Ticks mod 50 and grows by one each call. The sequence is
        ' whole tenths of a second (Ticks / 1,000,000) mod 10^12, times 100, plus the counter:
        ' 123456 and a counter of 7 give 12345607.
        If sLogCounter = 0 Then sLogCounter = Now.Ticks Mod 50
        sLogCounter = sLogCounter + 1
        lSeq = (Int((Now.Ticks / 1000000)) Mod 1000000000000) * 100 + sLogCounter
        If gLogTrsDt = 0 Then gLogTrsDt = sDate
        If gLogTrsTime = 0 Then gLogTrsTime = lTime
        lRow = lRec.NewRow
        lRow.Item("seq1") = lSeq
        lRow.Item("procmk") = gLogProcMk
        lRow.Item("sendmk") = 0
        '** 或原來的使用者
        lRow.Item("userid") = lUid
        lRow.Item("pgmid") = lPgmId
        lRow.Item("procmsg") = lMsg
        lRow.Item("trsdt") = gLogTrsDt
        lRow.Item("trstime") = Format(gLogTrsTime, "0")
        lRow.Item("funid") = lFunid
        lRow.Item("ym") = lYM
        lRow.Item("kinds") = lKinds
        lRow.Item("begindt") = 0
        lRow.Item("begintime") = 0
        lRow.Item("enddt") = 0
        lRow.Item("endtime") = 0
        ' Begin and end stamps are written only when the caller has set them above 0; otherwise
        ' they stay 0.
        If gLogBgnTime > 0 Then
            lRow.Item("begindt") = gLogTrsDt
            lRow.Item("begintime") = gLogBgnTime
        End If
        If gLogendTime > 0 Then
            lRow.Item("enddt") = gLogTrsDt
            lRow.Item("endtime") = gLogendTime
        End If
        lRow.Item("procparm") = lParm + lNextPara
        lRow.Item("transdate") = sDate
        lRow.Item("transtime") = Format(lTime, "0")
        If Len(lTmp2) = 0 Then
            ' When the insert fails, a message is shown on stdForm and 0 is returned instead of
            ' the sequence.
            If (Not comDB.tableInsert(69, lRow)) <> 0 Then
                My.Forms.stdForm.setMessage(9, "資料無法新增(" + lPgmId + ":" + lParm + ")")
                lSeq = 0
            End If
        Else
            comDB.tableUpdate(69, lRow, lTmp2)
        End If
        gLogTrsDt = 0
        gLogTrsTime = 0
        Return lSeq
' Any error shows a message box and returns 0. The reset of gLogTrsDt and gLogTrsTime is skipped
' on this path.
lErr1:
        MsgBox(Err.Description)
        Return 0
    End Function

    ''' <summary>
    ''' 更新 procmk 
    ''' </summary>
    Public Shared Sub updateProclog(ByVal lKind As Integer, ByVal lSeq1 As Long, ByVal lMsg As String)
        ' Sets procmk of the row with this seq1. Kind 1 also stamps begin and kinds 2 and 5 stamp
        ' end, both with sDate and the server time; a non-empty message replaces procmsg.
        Dim lTmp As String
        Dim lTime As Integer
        lTime = comDB.getServerDateTime()
        lTmp = "update stl26 set procmk=" + Format(lKind, "0")
        Select Case lKind
            Case 1
                lTmp = lTmp + ",begindt=" + Format(sDate, "0")
                lTmp = lTmp + ",begintime=" + Format(lTime, "0")
            Case 2, 5
                lTmp = lTmp + ",enddt=" + Format(sDate, "0")
                lTmp = lTmp + ",endtime=" + Format(lTime, "0")
        End Select
        If Len(lMsg) > 0 Then
            lTmp = lTmp + ",procmsg=N'" + getReplace(lMsg, "'", "''") + "'"
        End If
        lTmp = lTmp + " where seq1=" + Format(lSeq1, "0")
        comDB.executeSql(lTmp)
        Return
    End Sub

    ''' <summary>
    ''' 取空白
    ''' </summary>
    Public Shared Function getSpace(ByVal lNum As Integer) As String
        ' Returns one ideographic space for each two of lNum, plus a leading ASCII space when lNum
        ' is odd. For example, 5 gives one ASCII space followed by two ideographic spaces, and 0
        ' or less gives "".
        Dim I As Integer
        Dim lTmp As String
        lTmp = ""
        If lNum <= 0 Then Return ""
        For I = 2 To lNum Step 2
            lTmp = lTmp + "　"
        Next
        If (lNum Mod 2 = 1) Then
            lTmp = " " + lTmp
        End If
        getSpace = lTmp
    End Function
    ''' <summary>
    ''' 寫Log檔
    ''' </summary>
    Public Shared Sub writeLog(ByVal lText As String)
        ' Text containing "password" is masked by hideParm first. The first call with
        ' comDB.gLogNum at 0 writes a header line with the computer name, IP, program and masked
        ' command line, then sets gLogNum to 1 so the header is written once.
        Dim lTmp As String
        If Len(lText) = 0 OrElse snoLog > 0 Then Exit Sub
        On Error GoTo lErr1
        If InStr(1, lText, "password", CompareMethod.Text) > 0 Then
            lText = hideParm(lText)
        End If
        If comDB.gLogNum = 0 Then
            lTmp = "電腦名稱:" + sComputerName + " " + sComputerIP + " " + gPgmId
            If Len(Trim(sCommand)) > 0 Then lTmp = lTmp + "傳遞參數 : " + hideParm(sCommand)
            Call writeLogItem(lTmp)
            comDB.gLogNum = 1
        End If
        writeLogItem(lText)
        Exit Sub
lErr1:
        Resume Next
    End Sub

    ''' <summary>
    ''' 寫入 sql log 
    ''' </summary>
    Public Shared Sub writeSqlLog(ByVal lPgmId As String, _
                             ByVal lUserid As String, _
                             ByVal lFunid As String, _
                             ByVal lDataCnt As Long, _
                             ByVal lTime As Double, _
                             ByVal lSql As String)
        ' Stores one line with the function, row count, time and the SQL text with its spaces
        ' shrunk. The program id is given as program#function when a function is given.
        Dim lStr As New StringBuilder
        Dim lPid As String
        lPid = lPgmId
        If Len(lFunid) > 0 Then lPid = lPid + "#" + lFunid
        '** 程式分析用
        lStr.Append(" 功能=").Append(lFunid)
        lStr.Append(" 筆數=").Append(lDataCnt)
        lStr.Append(" 時間=").Append(Format(lTime, "0.0#"))
        ' Counts from 1000 to 10000 get the thousands tag and counts from 100000 get the
        ' ten-thousands tag; 10001 to 99999 get none.
        Select Case lDataCnt
            Case Is >= 1000
                If lDataCnt >= 1000 AndAlso lDataCnt <= 10000 Then
                    lStr.Append(" 大量千筆 ")
                Else
                    If lDataCnt >= 100000 Then
                        lStr.Append(" 大量萬筆 ")
                    End If
                End If
        End Select
        ' Times from 60 to 300 get the minutes tag, and only times above 300 get the five-minute
        ' tag.
        Select Case lTime
            Case Is >= 60
                If lTime >= 60 AndAlso lTime <= 300 Then
                    lStr.Append(" 超時分 ")
                Else
                    If lTime >= 300 Then
                        lStr.Append(" 超時5分 ")
                    End If
                End If
        End Select
        lSql = getReplace(lSql, "     ", " ")
        lSql = getReplace(lSql, "   ", " ")
        lSql = getReplace(lSql, "  ", " ")
        lStr.Append(" 指令=[").Append(lSql).Append("] ")
        Call writeLogItem(1, lStr.ToString, lUserid, lPid)
    End Sub


    ''' <summary>
    ''' 寫入Log檔
    ''' </summary>
    Public Shared Sub writeLogItem(ByVal lText As String)
        ' Every overload ends in the four-argument version, filling in database 1, sorgUserid and
        ' gPgmId where they are not given.
        Call writeLogItem(1, lText, sorgUserid, gPgmId)
    End Sub

    Public Shared Sub writeLogItem(ByVal lText As String, ByVal lPgmId As String, ByVal lUserid As String)
        Call writeLogItem(1, lText, lUserid, lPgmId)
    End Sub

    ''' <summary>
    ''' The arguments 1, text and program id match the overload that takes an Integer first, so the
    ''' text is written as from sorgUserid.
    ''' </summary>
    Public Shared Sub writeLogItem(ByVal lText As String, ByVal lPgmId As String)
        Call writeLogItem(1, lText, lPgmId)
    End Sub
    Public Shared Sub writeLogItem(ByVal lDBIdx As Integer, ByVal lText As String, ByVal lPgmId As String)
        writeLogItem(lDBIdx, lText, sorgUserid, lPgmId)
    End Sub


    ''' <summary>
    ''' 寫入Log檔
    ''' </summary>
    Public Shared Sub writeLogItem(ByVal lDBIdx As Integer, ByVal lText As String, ByVal lUserid As String, ByVal lPgmId As String)
        ' Stores text in stl07, with gSPLogMark held at 1 while writing and put back to its entry
        ' value on every exit. A non-empty gchgUserid replaces the given user.
        If snoLog > 0 Then Exit Sub
        On Error GoTo lErr1
        Dim lTmp As String
        Dim lTmp2 As String
        Dim I As Integer
        Dim lTime As Integer
        Dim lPut As Integer
        Dim lRnd As Integer
        Dim lPrgid As String
        lPut = gSPLogMark
        lTime = comDB.getServerDateTime()
        lPrgid = "A"
        If lDBIdx = 0 Then lDBIdx = 1
        gSPLogMark = 1
        '轉換使用者
        If Len(gchgUserid) > 0 Then
            lUserid = gchgUserid
        End If
        ' In unit mode, text with a BCP, deadlock or "err:" marker queues an alert mail, unless
        ' the text is a response-time line. When curSql equals the last SQL alerted on, the call
        ' returns and nothing is stored.
        If sUnitMode = 1 AndAlso InStr(lText, "反應效率:", CompareMethod.Text) = 0 Then
            If InStr(lText, "BCP沒有正常完成", CompareMethod.Text) > 0 OrElse InStr(lText, "無法執行BCP指令", CompareMethod.Text) > 0 OrElse
                InStr(lText, "deadlock ", CompareMethod.Text) > 0 OrElse InStr(lText, "死結", CompareMethod.Text) > 0 OrElse
                InStr(lText, "err:", CompareMethod.Text) > 0 Then
                If gPrvLogSql = curSql Then gSPLogMark = lPut : Exit Sub
                gPrvLogSql = If(curSql, "")
                comMail.insertMail(0, "alerts@mailhost.example", gPreLog + " 處理有問題 (" + lPgmId + ")", lText + sRtnMark + " : " + curSql + "  :  " + gPgmId + ":" + hideParm(sCommand + ":" + comDB.DBSet(1).connect), "")
            End If
        End If
        ' The same text seen again before gPrvLogTick is dropped. Each write pushes that limit to
        ' the current ticks plus comDB.tickBaseTag. Option Compare Text makes this equality test
        ' ignore case.
        If gPrvLogText = lText Then
            If gPrvLogTick > Now.Ticks Then gSPLogMark = lPut : Exit Sub
        End If
        gPrvLogTick = Now.Ticks + comDB.tickBaseTag
        gPrvLogText = lText
        If sDate > 19110000 Then sDate = sDate - 19110000
        ' The server time gets two more digits from the local clock's hundredths: 123456 with "78"
        ' gives 12345678.
        lTime = lTime * 100 + Format(Now(), "ff")
        lTmp = "insert into stl07 (userid,pgmid,transdate,transtime,seq1,content1) values ("
        lTmp = lTmp + " '" + Replace(RTrim(lUserid), "'", "''") + "' "
        lTmp = lTmp + ",'" + Replace(RTrim(lPgmId), "'", "''") + "' "
        lTmp = lTmp + "," + Format(sDate, "0")
        lTmp = lTmp + "," + Format(lTime, "0")
        If Len(gPreLog) > 0 AndAlso InStr(lText, gPreLog, CompareMethod.Text) = 0 Then
            lText = gPreLog + lText
        End If
        If Len(gPgmFunid) > 0 AndAlso InStr(lText, gPgmFunid, CompareMethod.Text) = 0 Then
            lText = "(" + gPgmFunid + ")" + lText
        End If
        ' Double quotes are doubled, and a few words and sequences are changed before storing,
        ' such as "--" to "~~".
        lText = Replace(lText, """", """""")
        lText = Replace(lText, "--", "~~")
        lText = Replace(lText, "curl", "cu@rl")
        lText = Replace(lText, "system", "sys_tem")
        lText = Replace(lText, "socket", "sock_et")
        lText = Replace(lText, ".net", "n_et")

        ' seq1 is gLogSeq followed by one random digit: 42 and 7 give 427. gLogSeq starts from the
        ' current hundredths, is kept below 3000 before each message, and grows by one for each
        ' chunk.
        lRnd = Int(Rnd() * 10) Mod 10
        If gLogSeq = 0 Then gLogSeq = Format(Now(), "ff")
        gLogSeq = gLogSeq Mod 3000
        comDB.executeSqlCommit(lDBIdx)
        comDB.sLogMode = 1
        ' Each 4000-character piece becomes its own row, so 9000 characters give three rows: 1 to
        ' 4000, 4001 to 8000 and 8001 to 9000.
        For I = 1 To Len(lText) Step 4000
            gLogSeq = gLogSeq + 1
            lTmp2 = lTmp + "," + Format(gLogSeq)
            lTmp2 = lTmp2 + Format(lRnd, "0") + ",N'" + Replace(Mid(lText, I, 4000), "'", "''") + "')"
            comDB.executeSqlBatch(lDBIdx, lTmp2)
        Next
        comDB.executeSqlCommit(lDBIdx)
        comDB.sLogMode = 0
        gSPLogMark = lPut
        Exit Sub
lErr1:
        gSPLogMark = lPut
        comDB.sLogMode = 0
        comIO.writeFileText(getRandom(7) + ".log", "writelogitem:" + lPrgid + ">" + Err.Description)
    End Sub


    ''' <summary>
    ''' 取螢幕上資料
    ''' </summary>
    Public Shared Sub writeScreenLog(ByVal lForm As System.Windows.Forms.Form)
        ' Logs the form's title and name, then name:text for each direct child that is a textBox,
        ' numBox, ComboBox or checkBox. Controls inside containers are not visited.
        Dim lStr As New StringBuilder
        Dim I As Integer
        lStr.Append("螢幕相關值 : ").Append(lForm.Text).Append("(").Append(lForm.Name).Append(")")
        For I = 0 To lForm.Controls.Count - 1
            If TypeOf lForm.Controls(I) Is textBox OrElse _
               TypeOf lForm.Controls(I) Is numBox OrElse _
               TypeOf lForm.Controls(I) Is ComboBox Then
                lStr.Append(ControlChars.Tab).Append("#").Append(lForm.Controls(I).Name).Append(":").Append(lForm.Controls(I).Text).AppendLine()
            ElseIf TypeOf lForm.Controls(I) Is checkBox Then
                lStr.Append(ControlChars.Tab).Append("#").Append(lForm.Controls(I).Name).Append(":").Append(Format((CType(lForm.Controls(I), checkBox)).Text)).AppendLine()
            End If
        Next
        Call writeLog(lStr.ToString)
    End Sub
    ''' <summary>
    ''' 寫入交易補做資料
    ''' </summary>
    Public Shared Sub transInsertLog(ByVal lKind As Integer, ByVal lTrsMk As Integer, _
                                     ByVal lType As Integer, ByVal lFunid As Long, ByVal lOrgSql As String)
    End Sub

    ''' <summary>
    ''' 做需取代之內容
    ''' </summary>
    Public Shared Function getReplace(ByRef lSour As String, ByRef lOrg As String, ByRef lRepl As String) As String
        ' A source that is Nothing, empty or only whitespace returns "". Other text is replaced
        ' without regard to case.
        If String.IsNullOrWhiteSpace(lSour) Then Return ""
        getReplace = Replace(lSour, lOrg, lRepl, , , CompareMethod.Text)
    End Function

    Public Shared Sub getReplace2(ByRef lSour As String, ByRef lOrg As String, ByRef lRepl As String)
        ' Same replacement as getReplace, but done in place on the ByRef argument. A blank source
        ' is left unchanged.
        If Not String.IsNullOrWhiteSpace(lSour) Then lSour = Replace(lSour, lOrg, lRepl, , , CompareMethod.Text)
    End Sub
    Public Shared Function getDBReplace(ByRef lSour As String) As String
        ' Doubles single quotes, removes "--" and trims trailing whitespace: "a'b--c " becomes
        ' "a''bc". A blank source returns "".
        If String.IsNullOrWhiteSpace(lSour) Then Return ""
        getDBReplace = lSour.Replace("'", "''").Replace("--", "").TrimEnd
    End Function
End Class
