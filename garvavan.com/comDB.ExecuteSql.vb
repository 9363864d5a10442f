Option Compare Text
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Text.Encoding
Imports System.Security.Cryptography
Imports System.Text

Partial Public Class comDB

  ''' <summary>
  ''' Changed columns are found by comparing lData with gOldData and written into one UPDATE.
  ''' Numbers (getDataType 0..9) are written as literals, text and dates (10..19, 30..39) as quoted
  ''' strings, and binary types (20..29) as bound parameters. The function returns -1 when nothing
  ''' changed or the command ran, and 0 when the key is missing or executeCommand reports -1.
  ''' </summary>
  Public Shared Function tableUpdate(ByVal lDsIdx As Integer, _
     ByVal lTableId As String, _
     ByVal lData As DataRow, _
     ByVal gOldData As DataRow) As Integer
    Dim ddd As DataTable
    Dim Sql, TmpStr As String
    Dim i As Integer
    Dim DataType As Integer
    Dim ParmChar As String
    Dim TmpParms, DBIdx, rtn As Integer
    Dim Parms As String = ""
    Dim pUpd As Integer
    Dim Sql1 As String
    Dim MySql As SqlCommand
    Dim MyOldb As OleDbCommand

    ' Columns are matched by position, so index i must name the same column in ddd, lData and
    ' gOldData.
    ddd = DBSet(TblSet(lDsIdx).dbidx).DS.Tables(TblSet(lDsIdx).tableid)
    TmpParms = 0
    pUpd = 0
    DBIdx = TblSet(lDsIdx).dbidx
    rtn = 0
    ParmChar = preChar
    Dim cmdBuf As New StringBuilder

    ' Mode 2 prefixes quoted text with a plain quote, and other modes use preChar.
    Select Case DBSet(DBIdx).mode
      Case 2
        ParmChar = "'"
    End Select

    ' Batched statements still pending are committed before this update runs.
    executeSqlCommit()

    Sql = "update " & TblSet(lDsIdx).orgtbl
    For i = 0 To ddd.Columns.Count - 1
      ' Nulls and byte arrays go through Object.Equals. Two DBNull values count as equal, but two
      ' separate Byte() arrays with the same content count as changed, because arrays compare by
      ' reference.
      If IsDBNull(lData(i)) OrElse IsDBNull(gOldData(i)) OrElse TypeOf lData(i) Is Byte() OrElse TypeOf gOldData(i) Is Byte() Then
        If Object.Equals(lData(i), gOldData(i)) Then Continue For
      ElseIf lData(i) = gOldData(i) Then
        Continue For
      End If
      ' pUpd counts the changed columns. When it is zero, no UPDATE is sent.
      pUpd += 1
      ' Every assignment starts with a comma, and Mid$(Parms, 2) later removes the first one.
      cmdBuf.Append(",").Append(ddd.Columns(i).ColumnName).Append("=")
      DataType = getDataType(ddd.Columns(i).DataType)
      If DataType >= 0 And DataType <= 9 Then
        If IsDBNull(lData(i)) = True Then
          cmdBuf.Append("0")
        ElseIf Val(lData(i)) = 0 Then
          cmdBuf.Append("0")
        Else
          cmdBuf.Append(Format(getValue(lData(i)), ""))
        End If
      ElseIf DataType >= 10 And DataType <= 19 Or DataType >= 30 And DataType <= 39 Then
        If IsDBNull(lData(i)) = True Then
          cmdBuf.Append("' '")
        Else
          ' Text is trimmed and its single quotes are doubled, so O'Neil becomes 'O''Neil'. A
          ' value that is empty after trimming is written as a one-space literal.
          TmpStr = Trim(lData(i))
          TmpStr = getReplace(TmpStr, "'", "''")
          If Len(TmpStr) = 0 Then
            cmdBuf.Append("' '")
          ElseIf Len(TmpStr) < 256 Then
            cmdBuf.Append(ParmChar).Append(TmpStr).Append("'")
          Else
            cmdBuf.Append(ParmChar).Append(TmpStr).Append("'")
          End If
        End If
      ElseIf DataType >= 20 And DataType <= 29 Then
        ' Binary columns get a placeholder, "?" in mode 2 and "@name@" otherwise, and TmpParms
        ' counts them.
        Select Case DBSet(DBIdx).mode
          Case 2
            cmdBuf.Append("?")
            TmpParms = TmpParms + 1
          Case Else
            cmdBuf.Append("@").Append(ddd.Columns(i).ColumnName).Append("@")
            TmpParms = TmpParms + 1
        End Select
      End If

    Next
    Parms = cmdBuf.ToString

    If pUpd > 0 Then
      ' The key condition comes from gOldData. If it is empty, a message is shown and the function
      ' returns 0.
      Sql1 = getKeyWhere(1, lTableId, gOldData)
      If Len(Sql1) = 0 Then
        showDBMessage("資料鍵值未定義 (" & TblSet(lDsIdx).orgtbl & ")", "")
        tableUpdate = 0
        Exit Function
      End If
      ' For example, this gives "update tbl set a=1,b='x' where <key>".
      curExecSql = Sql & " set " & Mid$(Parms, 2) & " where " & Sql1

      ' getSqlCommand returns a SqlCommand for modes 0/1 and an OleDbCommand for mode 2. In mode 3
      ' the plain SQL text is kept in Sql.
      Select Case DBSet(DBIdx).mode
        Case 0, 1
          MySql = getSqlCommand(DBIdx, curExecSql)
        Case 2
          MyOldb = getSqlCommand(DBIdx, curExecSql)
        Case 3
          Sql = If(curExecSql, "")
      End Select

      ' Every column of types 20..29 is bound here. Modes 0/1 add an Image parameter named @name@,
      ' mode 2 adds an OleDb parameter by position, and mode 3 appends "|||@name@[" plus the
      ' encodeText value to the text.
      If TmpParms > 0 Then
        For i = 0 To ddd.Columns.Count - 1
          DataType = getDataType(ddd.Columns(i).DataType)
          If DataType >= 20 And DataType <= 29 Then
            Select Case DBSet(DBIdx).mode
              Case 0, 1
                TmpStr = "@" & ddd.Columns(i).ColumnName & "@"
                MySql.Parameters.Add(TmpStr, SqlDbType.Image)
                MySql.Parameters(TmpStr).Value = lData(i)
              Case 2
                MyOldb.Parameters.Add(New OleDbParameter(ddd.Columns(i).ColumnName, lData(i)))
              Case 3
                TmpStr = "@" & ddd.Columns(i).ColumnName & "@"
                If IsDBNull(lData(i)) = True Then
                  Sql = Sql & "|||" & TmpStr & "[" & encodeText(0, "")
                Else
                  Sql = Sql & "|||" & TmpStr & "[" & encodeText(0, lData(i))
                End If
            End Select
          End If
        Next
      End If
      Select Case DBSet(DBIdx).mode
        Case 0, 1
          rtn = executeCommand(TblSet(lDsIdx).dbidx, MySql)
        Case 2
          rtn = executeCommand(TblSet(lDsIdx).dbidx, MyOldb)
        Case 3
          curExecSql = If(Sql, "")
          ' In mode 3 with binary values, or when batching is off, pending batches are committed
          ' and the text runs through executeCommand. Otherwise executeSql runs it, its result is
          ' not checked, and rtn is set to 1.
          If batchOn = 0 Or TmpParms > 0 Then
            If TmpParms > 0 Then executeSqlCommit()
            rtn = executeCommand(TblSet(lDsIdx).dbidx, Sql)
          Else
            executeSql(TblSet(lDsIdx).dbidx, Sql)
            rtn = 1
          End If
      End Select
      ' Only -1 from executeCommand counts as failure, so an update that touched 0 rows still
      ' returns -1.
      If rtn < 0 Then
        tableUpdate = 0
      Else
        tableUpdate = -1
      End If
    Else
      tableUpdate = -1
    End If
  End Function

  ''' <summary>
  ''' lKey is the whole WHERE condition. An empty key deletes nothing and returns -1. Otherwise the
  ''' result is executeSql's row count, or -1 on failure.
  ''' </summary>
  Public Shared Function tableDelete(ByVal lDsIdx As Integer, _
                                      ByVal lKey As String) As Integer

    If Len(lKey) > 0 Then
      tableDelete = executeSql(TblSet(lDsIdx).dbidx, "delete from " & TblSet(lDsIdx).orgtbl & " where " & lKey)
    Else
      tableDelete = -1
    End If

  End Function

  ''' <summary>
  ''' Each ";"-separated statement runs through executeSql, and the results are summed, so a failed
  ''' piece adds -1. sshowMsg is 1 during the run and then restored.
  ''' </summary>
  Public Shared Function executeMultiSql(ByVal ldb As Integer, _
                              ByVal lsouSql As String) As Integer
    Dim oldShowMsg, rtn, oldidx, OneSemiPos, tmpLen As Integer
    Dim OneSql, newSql As String

    oldShowMsg = sshowMsg
    sshowMsg = 1

    oldidx = 1
    rtn = 0
    ' The added ";" ends the last statement like the others. For "a;;b", the pieces are "a", ""
    ' and "b", so two statements run.
    newSql = lsouSql & ";"

    Do While (True)
      OneSemiPos = InStr(oldidx, newSql, ";", CompareMethod.Text)
      If OneSemiPos > 0 Then
        OneSql = Trim(Mid(newSql, oldidx, OneSemiPos - oldidx))
      Else
        OneSql = Trim(Mid(newSql, oldidx))
      End If

      ' Pieces made only of spaces and line breaks are skipped.
      tmpLen = Len(Trim(getReplace(getReplace(OneSql, vbLf, ""), vbCr, "")))

      If tmpLen > 0 Then
        rtn += executeSql(ldb, OneSql)
      End If

      If OneSemiPos <= 0 Then Exit Do
      oldidx = OneSemiPos + 1
    Loop
    sshowMsg = oldShowMsg

    executeMultiSql = rtn
  End Function

  ''' <summary>
  ''' While this runs, sshowMsg is 2, which stops executeSql from writing its error log file. The
  ''' caller's value is restored afterwards.
  ''' </summary>
  Public Shared Function executeSqlNoMsg(ByVal ldb As Integer, _
                              ByVal lSql As String) As Integer
    Dim oldShowMsg As Integer

    oldShowMsg = sshowMsg
    sshowMsg = 2
    executeSqlNoMsg = executeSql(ldb, lSql)
    sshowMsg = oldShowMsg
  End Function

  Public Shared Function executeSql(ByVal ldb As Integer, _
                              ByVal lSql As String) As Integer

    executeSql = executeSql(ldb, lSql, DBTimeOut)
  End Function


  ''' <summary>
  ''' Empty SQL returns 0 without running. The text goes through getPreChangeSql first. Modes 0-2
  ''' run a command from getSqlCommand, mode 3 sends the text, and other modes return 0.
  ''' </summary>
  Public Shared Function executeSql(ByVal ldb As Integer, _
                                ByVal lSql As String, _
                                ByVal lTimeOut As Integer) As Integer
    Dim rtn As Integer

    If Len(lSql) = 0 Then Return 0

    rtn = 0

    ErrStr = ""
    dataBaseOpen(ldb)
    lSql = getPreChangeSql(lSql)
    Try

      ' Batched statements still pending run before this one.
      executeSqlCommit()

      curExecSql = If(lSql, "")
      Select Case DBSet(ldb).mode
        Case 0, 1, 2
          Return executeCommand(ldb, getSqlCommand(ldb, lSql, lTimeOut))
        Case 3
          Return executeCommand(ldb, lSql, lTimeOut)
      End Select
    Catch ex As Exception
      ' Failures of statements containing "drop " are neither logged nor kept in ErrStr, but still
      ' return -1. The log file is written only while sshowMsg is below 2.
      If InStr(1, lSql, "drop ", CompareMethod.Text) = 0 Then
        If sshowMsg < 2 Then
          writeFileText(getRandom(7) & ".log", lSql & sRtnMark & ex.ToString)
        End If
        ErrStr = ex.ToString & ":" & lSql
      End If
      rtn = -1
    End Try

    executeSql = rtn
  End Function

  ''' <summary>
  ''' A "select ... into tmp/temp/wrk&lt;name&gt;" statement becomes a truncate followed by "insert
  ''' into &lt;name&gt; select ...". Statements containing pivot, IDENTITY, drop, update, delete,
  ''' insert, create or truncate, or any statement while gconvertSql &gt; 0, go straight to
  ''' executeSql.
  ''' </summary>
  Public Shared Function executeSqlInto(ByVal lDB As Integer, ByVal lOrgSql As String) As Integer
    Dim oldSql, tmpSql, tmpTbl, tmpStr As String
    Dim p1, p2, p6 As Integer
    Dim ret, i As Integer
    Dim lData As DataTable

    oldSql = lOrgSql
    ' Any runtime error jumps to nextStep, which runs the statement as rewritten so far through
    ' executeSql.
    On Error GoTo nextStep
    oldSql = getReplace(oldSql, ",index=pkey", "")
    If gconvertSql > 0 Or InStr(1, oldSql, "pivot", CompareMethod.Text) > 0 Or InStr(1, oldSql, "IDENTITY", CompareMethod.Text) > 0 Or InStr(1, oldSql, "drop ", CompareMethod.Text) > 0 Or InStr(1, oldSql, "update ", CompareMethod.Text) > 0 Or InStr(1, oldSql, "delete ", CompareMethod.Text) > 0 Or InStr(1, oldSql, "insert ", CompareMethod.Text) > 0 Or InStr(1, oldSql, "create ", CompareMethod.Text) > 0 Or InStr(1, oldSql, "truncate ", CompareMethod.Text) > 0 Then
      Return executeSql(lDB, oldSql)
    End If

    ' Line breaks become spaces, and up to 10 passes shrink double spaces after "into", so the "
    ' into tmp" search can match.
    oldSql = getReplace(oldSql, vbCrLf, " ")
    oldSql = getReplace(oldSql, vbCr, " ")
    oldSql = getReplace(oldSql, vbLf, " ")
    For ret = 1 To 10
      If InStr(1, oldSql, "into  ", CompareMethod.Text) = 0 Then Exit For
      oldSql = getReplace(oldSql, "into  ", "into ")
    Next

    tmpSql = oldSql
    ' Only the text before the first "union" is checked for a second select or an into target.
    If InStr(1, tmpSql, "union", CompareMethod.Text) > 0 Then
      tmpSql = Mid(tmpSql, 1, InStr(1, tmpSql, "union", CompareMethod.Text) - 1)
    End If

    p1 = InStr(1, tmpSql, "select ", CompareMethod.Text)
    If p1 > 0 Then
      p2 = InStr(p1 + 5, tmpSql, "select ", CompareMethod.Text)
    End If

    p6 = InStr(1, tmpSql, " into tmp", CompareMethod.Text)
    If p6 = 0 Then p6 = InStr(1, tmpSql, " into temp", CompareMethod.Text)
    If p6 = 0 Then p6 = InStr(1, tmpSql, " into wrk", CompareMethod.Text)
    ' The original SQL runs unchanged when there is no select, no into target, the target comes
    ' before the select, or a second select appears.
    If p1 = 0 Or p6 = 0 Or p1 > p6 Or p2 > 0 Then Return executeSql(lDB, lOrgSql)

    tmpTbl = ""
    ' The name starts after " into", skips leading whitespace and ends at the next whitespace.
    ' "select a into tmpX from t" gives tmpX.
    For i = p6 + 5 To Len(oldSql)
      tmpStr = Mid(oldSql, i, 1)
      If tmpStr = " " Or tmpStr = vbLf Or tmpStr = vbCr Or tmpStr = vbTab Then
        If Len(tmpTbl) > 0 Then Exit For
      Else
        tmpTbl = tmpTbl + Mid(oldSql, i, 1)
      End If
    Next

    If InStr(tmpTbl, "--", CompareMethod.Text) > 0 Then
      tmpTbl = Mid(tmpTbl, 1, InStr(tmpTbl, "--", CompareMethod.Text) - 1)
    End If

    tmpTbl = Trim(tmpTbl)
    tmpSql = oldSql
    If InStr(1, tmpSql, "union", CompareMethod.Text) > 0 Then
      tmpSql = Mid(tmpSql, 1, InStr(1, tmpSql, "union", CompareMethod.Text) - 1)
    End If

    ' The SELECT INTO part before any union runs with messages off. If ErrStr is then set while
    ' sshowMsg is 0, the error is logged and -1 is returned.
    tmpSql = getTop(tmpSql, -1)
    ErrStr = ""
    executeSqlNoMsg(lDB, tmpSql)
    If Len(ErrStr) > 0 And sshowMsg = 0 Then
      writeFileText(getRandom(7) & ".log", oldSql & sRtnMark & ErrStr)
      Return -1
    End If

    ' The target is emptied and read back into slot 99 to learn its column types. If no table
    ' comes back, the function returns 0.
    executeSqlNoMsg(lDB, "truncate table " & tmpTbl)
    tableOpenNoErr(lDB, 99, "select * from " & tmpTbl, "")
    lData = tableGetSource(99)
    If lData Is Nothing Then
      Return 0
    End If
    ' Columns are made nullable through executeSqlBatch(2, ...). Type 1 becomes int, other types
    ' 0..9 become float, and 30 becomes datetime, checked before the 30..39 range. Types 10..19
    ' and 31..39 become nvarchar(255).
    For i = 0 To lData.Columns.Count - 1
      ret = getDataType(lData.Columns(i).DataType)
      If ret = 1 Then
        executeSqlBatch(2, "alter table " & tmpTbl & " alter column " & lData.Columns(i).ColumnName & " int null")
      ElseIf ret >= 0 And ret <= 9 Then
        executeSqlBatch(2, "alter table " & tmpTbl & " alter column " & lData.Columns(i).ColumnName & " float null")
      ElseIf ret = 30 Then
        executeSqlBatch(2, "alter table " & tmpTbl & " alter column " & lData.Columns(i).ColumnName & " datetime null")
      ElseIf ret >= 10 And ret <= 19 Or ret >= 30 And ret <= 39 Then
        executeSqlBatch(2, "alter table " & tmpTbl & " alter column " & lData.Columns(i).ColumnName & " nvarchar(255) null")
      End If
    Next

    ' "select a into tmpX from t" becomes "insert into tmpX select a from t", and any union parts
    ' are kept.
    oldSql = getReplace(oldSql, " into " & tmpTbl, "")
    oldSql = "insert into " & tmpTbl & " " & oldSql
    Return executeSqlNoMsg(lDB, oldSql)
nextStep:
    Return executeSql(lDB, oldSql)
  End Function

  Public Shared Function executeCommand(ldb As Integer, ByVal lcomm As Object) As Integer
    Return executeCommand(ldb, lcomm, "")
  End Function

  ''' <summary>
  ''' Modes 0-2 call ExecuteNonQuery on the command, and mode 3 sends the text through webQuery.
  ''' Errors are trapped with On Error Resume Next and deadlocks are retried. The result is the
  ''' affected count, or -1 on failure.
  ''' </summary>
  Public Shared Function executeCommand(ldb As Integer, ByVal lcomm As Object, ByVal lMsg As String) As Integer
    Dim TotalCount, LockCount As Integer
    Dim cmdstr, msgstr As String
    Dim tmpstr, tmps() As String

    Dim TmpLen, opos As Integer

    Dim putBufNum, i As Integer
    Dim lockStr As String
    Dim upLoadId As String
    Dim nowTickCnt As Long

    Dim waitTick As Long

    TotalCount = 0
    LockCount = 0
    nowTickCnt = Now.Ticks
    ' tmpstr holds curExecSql from entry. It is used for messages, for dropping temp tables, and
    ' for rebuilding a mode 3 command.
    tmpstr = (If(curExecSql, ""))
    ErrStr = ""
    On Error Resume Next
    Err.Clear()

    While (True)
      Select Case DBSet(ldb).mode
        Case 0, 1, 2
          TotalCount = lcomm.ExecuteNonQuery
        Case 3
          ReDim tmps(3)
          putBufNum = sXmlBuf
          Dim bytes(0)() As Byte
          ' Mode 3 text longer than sXmlBuf is sent in chunks of that size, so 2500 characters
          ' with a size of 1000 go out from 1, 1001 and 2001. Plain text uses codes 12 then 13,
          ' binary ("|||") text uses 80, then 81, then 11 under a random id, and short text is
          ' sent with code 10.
          If Len(lcomm.ToString) > putBufNum Then
            cmdstr = lcomm.ToString
            TmpLen = Len(cmdstr)
            If InStr(cmdstr, "|||", CompareMethod.Text) = 0 Then
              tmps(2) = getTmpId(sUserid) & sUniqeCode & Format(Now, "mfffffff")
              For i = 1 To TmpLen Step putBufNum
                tmps(1) = Mid(cmdstr, i, putBufNum)
                msgstr = webQuery(ldb, 12, tmps, bytes)
              Next
              tmps(1) = ""
              msgstr = webQuery(ldb, 13, tmps, bytes)
            Else
              Dim bytess(1)() As Byte

              upLoadId = getRandom(5)
              For i = 1 To TmpLen Step putBufNum
                tmps(1) = upLoadId
                tmps(3) = gWebTemp
                bytess(1) = Encoding.Default.GetBytes(Mid(cmdstr, i, putBufNum))
                If i = 1 Then
                  msgstr = webQuery(1, 80, tmps, bytess)
                Else
                  msgstr = webQuery(1, 81, tmps, bytess)
                End If

                setSleep(0.01)

                If Len(msgstr) = 0 Then
                  sysStdMsg("E000", "上傳檔案錯誤! (" & tmps(1) & ":" & tmps(2) & ")")
                End If
              Next
              bytess(1) = Encoding.Default.GetBytes("")
              tmps(1) = upLoadId
              tmps(3) = gWebTemp
              msgstr = webQuery(1, 11, tmps, bytess)
            End If
          Else
            tmps(1) = lcomm
            msgstr = webQuery(ldb, 10, tmps, bytes)
          End If

          ' A reply without "#err#" is the row count. A reply with it sets -1 and ErrStr, unless
          ' the text starts with drop, or the error item is empty once its label is removed, which
          ' counts as 0.
          opos = InStr(msgstr, "#err#", CompareMethod.Text)

          If opos = 0 Then
            TotalCount = CInt(getValue(msgstr))
          Else
            If InStr(1, Mid(curExecSql, 1, 10), "drop ", CompareMethod.Text) = 0 Then
              TotalCount = -1
              ErrStr = getCmdItem("#err#", msgstr)
              If Len(getReplace(ErrStr, "錯誤:", "")) = 0 Then
                TotalCount = 0
                ErrStr = ""
              End If
            End If
          End If

      End Select
      ' Without a trapped error, or when sLogMode is not 0, control goes to cleanup with the
      ' current count. Errors from drops, or from SQL with " stl07 " in its first 30 characters,
      ' are ignored.
      If Err.Number = 0 Then GoTo notHandle
      If sLogMode = 0 Then
        If InStr(1, Mid(tmpstr, 1, 10), "drop ", CompareMethod.Text) > 0 Then GoTo notHandle
        If InStr(1, Mid(tmpstr, 1, 30), " stl07 ", CompareMethod.Text) > 0 Then GoTo notHandle
        ErrStr = Err.Description
        ' Deadlocks are found by their message text. The check comes before the increment, so at
        ' most 6 retries run.
        If InStr(ErrStr, "死結", CompareMethod.Text) > 0 OrElse InStr(1, ErrStr, "deadlock", CompareMethod.Text) > 0 Then
          If LockCount > 5 Then Exit While
          gLockCnt += 1
          lockStr = ErrStr
          ErrStr = ""
          Err.Clear()
          LockCount = LockCount + 1
          lcomm.connection.close()
          ' The wait is twice the elapsed ticks divided by tickBase, capped at 300, plus 20 per
          ' retry. An elapsed value of 50 gives 120 on the first retry.
          waitTick = (Now.Ticks - nowTickCnt) / tickBase * 2
          If waitTick >= 300 Then waitTick = 300
          waitTick += LockCount * 20
          setSleep(waitTick)
          ' A temp table left by a SELECT INTO is dropped so that the retry can create it again.
          dropSqlTempTable(ldb, tmpstr)
          Select Case DBSet(ldb).mode
            Case 0, 1, 2
              If lcomm.connection.State <> ConnectionState.Open Then lcomm.connection.open()
            Case Else
              lcomm = getSqlCommand(ldb, tmpstr)
          End Select
        Else
          Exit While
        End If
      Else
        GoTo notHandle
      End If
    End While
    ' A non-deadlock error or exhausted retries end here. A given lMsg wraps ErrStr. Otherwise,
    ' when gSPLogMark is 0, the error is shown, then logged or mailed depending on sshowMsg.
    If Len(lMsg) > 0 Then
      ErrStr = lMsg & "(" & ErrStr & ")"
    ElseIf gSPLogMark = 0 Then
      showDBMessage("執行指令錯誤 :", ErrStr & ">" & tmpstr)
      If DBshowMsg = 0 And sshowMsg = 0 Then
        writeFileText(getRandom(7) & ".log", "執行指令錯誤 :" & ErrStr & ":" & Mid(tmpstr, 1, 32000))
        ' Truncation errors are mailed only while sPMailFirst(1) Mod 100 is 1, and each mail
        ' increments it.
        If sPMailFirst(1) Mod 100 = 1 AndAlso InStr(ErrStr, "被截斷", CompareMethod.Text) > 0 Then
          insertMail(0, sSmtpMail, sSmtpName, "support@vendor.example", "", "執行指令錯誤 :", "執行指令錯誤 :" & ErrStr & ">" & tmpstr & sRtnMark & ":" & gPgmId & ":" & hideParm(sCommand) & sRtnMark & getVer, "")
          sPMailFirst(1) += 1
        End If
      ElseIf sshowMsg = 3 Then
        ' With sshowMsg 3, sshowMsgCnt limits these mails to 30.
        If sshowMsgCnt < 30 Then
          sshowMsgCnt += 1
          insertMail(0, sSmtpMail, sSmtpName, _
                     "support@vendor.example", "", "執行指令錯誤 :", _
                     "執行指令錯誤 :" & ErrStr & ">" & tmpstr & Format(Now, "HH:mm:ss") & sRtnMark & ":" & _
                        gPgmId & ":" & hideParm(sCommand) & sRtnMark & getVer, "")
        End If
      End If
    End If
    ' Every failure path returns -1.
    TotalCount = -1
notHandle:
    ' For modes 0-2 the command's connection is closed on both success and failure. In mode 3
    ' lcomm is only text.
    Select Case DBSet(ldb).mode
      Case 0, 1, 2
        lcomm.connection.close()
    End Select

    ' Any deadlock retry sends a report with the retry count, elapsed time, final count and SQL.
    ' Statements containing "drop " are excluded.
    If LockCount > 0 AndAlso InStr(1, tmpstr, "drop ", CompareMethod.Text) = 0 AndAlso sLogMode = 0 Then
      insertMail(0, sSmtpMail, sSmtpName, "support@vendor.example", "", "deadlock (execute) ", sUserid & ":" & gPgmId & ":" & Format(LockCount, "") & " (" & Format((Now.Ticks - nowTickCnt) / tickBase, "#,##0.0") & " cnt:" & Format(TotalCount, "") & ") " & Format(Now, "HH:mm:ss") & lockStr & sRtnMark & tmpstr & sRtnMark & ErrStr & sRtnMark & ":" & gPgmId & ":" & hideParm(sCommand) & sRtnMark & getVer, "")
      Select Case sUnitMode
        Case 1
          If InStr(1, DBSet(1).connect, "agencydb1", CompareMethod.Text) > 0 Then
            insertMail(0, sUserMail, sUserName, "dba@agency.example", "", "deadlock (execute)", sUserid & ":" & gPgmId & ":" & Format(LockCount, "") & " (" & Format((Now.Ticks - nowTickCnt) / tickBase, "#,##0.0") & " cnt:" & Format(TotalCount, "") & ") " & Format(Now, "HH:mm:ss") & lockStr & sRtnMark & tmpstr & sRtnMark & ErrStr & sRtnMark & ":" & gPgmId & ":" & hideParm(sCommand) & sRtnMark & getVer, "")
          End If
      End Select
    End If

    Return TotalCount

  End Function


End Class
