Option Compare Text

Imports System.Text
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions


Partial Public Class comDB


    Public Shared Sub bcpFinish()
        bcpShell()
    End Sub

    ''' <summary>
    ''' Decodes a length-prefixed text form into a byte array in which every unit takes two bytes.
    ''' If the first character is a digit from 1 to 9, it gives how many of the following characters
    ''' hold the size. If it is 0 or not a digit, the first ten characters hold the size. Letters
    ''' and digits are written as they are. Ten prefix characters mark escaped values that take one
    ''' or two more characters.
    ''' </summary>
    Public Shared Function restoreXml(lOrgText As String) As Byte()
        Dim i As Integer
        Dim oRtn As Byte()
        Dim lLength As Integer
        Dim oVal As Byte()
        Dim s1, len1 As Integer
        Dim jj As Long
        Dim cc As Byte
        Dim mark As Boolean
        Dim wVal As Integer

        ' The ten escape prefixes are filled on the first call only, while slot 0 is still zero,
        ' and every later call reuses them.
        If gPreVal(0) = 0 Then
            gPreVal(0) = Asc("!")
            gPreVal(1) = Asc("#")
            gPreVal(2) = Asc("(")
            gPreVal(3) = Asc(")")
            gPreVal(4) = Asc("*")
            gPreVal(5) = Asc("@")
            gPreVal(6) = Asc("^")
            gPreVal(7) = Asc("{")
            gPreVal(8) = Asc("}")
            gPreVal(9) = Asc("~")

            '                                 0000000000111111111112222222222233333333334444444444555555555566666
            '                                 0123456789012345678901234567890123456789012345678901234567890123456
            For i = 0 To 62
                Select Case i
                    Case 0 To 9
                        gPostVal(i) = Asc("0") + i
                    Case 10 To 35
                        gPostVal(i) = Asc("A") + i - 10
                    Case Else
                        gPostVal(i) = Asc("a") + i - 36
                End Select
            Next i
        End If

        ' For "3012abc", len1 is 3, so the size is 12 and decoding starts at character 5. For
        ' "0000000012abc", the size is again 12, but decoding starts at character 11.
        len1 = Val(Mid(lOrgText, 1, 1))
        If len1 = 0 Then
            s1 = Val(Mid(lOrgText, 1, 10))
            jj = 11
        Else
            s1 = Val(Mid(lOrgText, 2, len1))
            jj = len1 + 2
        End If
        len1 = Len(lOrgText)
        ' A size of zero returns a two-byte array of zeros without reading the rest of the text.
        If s1 = 0 Then
            oVal = New Byte(1) {}
            Return oVal
        End If
        ' The array has s1 + 1 bytes, because the upper bound in VB is inclusive.
        oVal = New Byte(s1) {}
        lLength = 0
        ' jj now holds only the first position to decode. The For loop fixed its start when it
        ' began, so reusing jj as scratch below does not change the iteration.
        For i = jj To len1
            cc = Asc(Mid(lOrgText, i, 1))
            Select Case cc
                ' A plain letter or digit becomes the low byte of a unit. Stepping by two leaves
                ' the high byte zero.
                Case 48 To 57, 65 To 90, 97 To 122
                    oVal(lLength) = cc
                    lLength = lLength + 2
                Case Else
                    mark = False
                    ' The loop variable i is advanced by hand to consume the character after the
                    ' prefix. The outer loop then continues from the new position.
                    For wVal = 0 To 9
                        If cc = gPreVal(wVal) Then
                            i = i + 1
                            cc = Asc(Mid(lOrgText, i, 1))
                            ' The prefix index selects a block of 62, and the following character
                            ' adds its 0 to 61 value. For '#' (index 1) followed by 'B', the value
                            ' is 62 + 66 - 55 = 73.
                            jj = (wVal Mod 5) * 62 + cc
                            Select Case cc
                                Case 48 To 57
                                    jj = jj - 48
                                Case 65 To 90
                                    jj = jj - 55
                                Case 97 To 122
                                    jj = jj - 61
                            End Select
                            oVal(lLength) = jj
                            ' The first five prefixes give a whole unit whose high byte is zero.
                            ' The last five give only the low byte and set mark, so a second
                            ' prefix pair supplies the high byte.
                            If wVal <= 4 Then
                                Exit For
                            Else
                                mark = True
                                Exit For
                            End If
                        End If
                    Next wVal
                    ' This moves to the high byte of the current unit. A character that matches no
                    ' prefix writes nothing, so its unit stays as two zero bytes.
                    lLength = lLength + 1
                    If mark Then
                        i = i + 1
                        cc = Asc(Mid(lOrgText, i, 1))
                        For wVal = 0 To 9
                            If cc = gPreVal(wVal) Then
                                i = i + 1
                                cc = Asc(Mid(lOrgText, i, 1))
                                ' In the high-byte step the block index is the prefix index mod 6,
                                ' unlike the mod 5 used for the low byte.
                                jj = (wVal Mod 6) * 62 + cc
                                Select Case cc
                                    Case 48 To 57
                                        jj = jj - 48
                                    Case 65 To 90
                                        jj = jj - 55
                                    Case 97 To 122
                                        jj = jj - 61
                                End Select
                                oVal(lLength) = jj
                                Exit For
                            End If
                        Next wVal
                    End If
                    ' This finishes the two-byte unit, so every branch moves the output position
                    ' by exactly two.
                    lLength = lLength + 1
            End Select
        Next i
        oRtn = oVal
        Return oRtn
    End Function

    ''' <summary>
    ''' Removes the four program-file suffixes from an id by passing each one to getReplace in turn.
    ''' </summary>
    Public Shared Function getReplaceID(lPgmid As String) As String
        lPgmid = getReplace(lPgmid, ".exe", "")
        lPgmid = getReplace(lPgmid, ".dll", "")
        lPgmid = getReplace(lPgmid, ".ocx", "")
        lPgmid = getReplace(lPgmid, ".msi", "")
        Return lPgmid
    End Function

    'D_A001 notice fo sommysql and sqlite3,all new Parm

    Public Shared Function changeParm(lKind As Integer, lParm As String) As String
        Dim i As Integer
        Dim realParm As String
        Dim wIdx() As Integer
        Dim w As Integer
        Dim wPoint As Integer
        Dim sb As StringBuilder

        realParm = lParm
        On Error GoTo L0
        ' Kind 1 or below marks positions in the text with "@" for SQL. Any higher kind removes
        ' every "@" instead. Because of On Error GoTo L0 with Resume Next, a failing step is
        ' skipped and execution carries on.
        Select Case lKind
            Case Is <= 1 'sql
                sb = New StringBuilder(realParm.Length + 50)
                ' gDBWaf.search returns 1-based positions, and the copy below expects them in
                ' ascending order. Zero or negative entries are ignored.
                wIdx = gDBWaf.search(realParm)
                wPoint = 1
                For i = 0 To wIdx.Length - 1
                    If wIdx(i) > 0 Then
                        w += 1
                        ' Copies the text up to and including the reported position, then appends
                        ' "@". For "a?b" with position 2, the result is "a?@b".
                        If wIdx(i) > wPoint Then
                            sb.Append(realParm.Substring(wPoint - 1, wIdx(i) - wPoint + 1))
                        End If
                        sb.Append("@")
                        wPoint = wIdx(i) + 1
                    End If
                Next i
                If w > 0 Then
                    ' The tail after the last marked position is added only when at least one
                    ' position was used. Otherwise realParm is returned unchanged.
                    sb.Append(Mid(realParm, wPoint))
                    realParm = sb.ToString
                End If
            Case Else
                sb = New StringBuilder
                For Each ch As Char In realParm
                    If ch <> "@"c Then sb.Append(ch)
                Next

                realParm = sb.ToString
        End Select
        Return realParm
L0:
        Resume Next
    End Function

    ''' <summary>
    ''' Runs alterTable against database 1.
    ''' </summary>
    Public Shared Function alterTable(lType As Integer, lTable As String, lFldid As String, lAttr As Integer, lLength As Integer) As Integer
        Return alterTable(1, lType, lTable, lFldid, lAttr, lLength)
    End Function

    ''' <summary>
    ''' lType picks the action. Types 1, 2 and 11 check whether the column exists, and type 9 checks
    ''' whether the table exists. Types 1, 3, 11 and 13 add a column, and types 5 and 15 alter one.
    ''' Types 6 and 7 only build a column-definition fragment. Types 3, 5, 6 and 7 leave their SQL
    ''' in gString1 instead of running it.
    ''' </summary>
    Public Shared Function alterTable(lDB As Integer, lType As Integer, lTable As String, lFldid As String, lAttr As Integer, lLength As Integer) As Integer
        Dim wsql As String
        Dim whead As String
        Dim wadd As String
        Dim i As Integer
        Dim oTable As rtnTableCls
        Dim oxTable As DataTable
        Dim wret As Integer

        wret = DBshowMsg
        On Error Resume Next
        ' When the column already exists, types 1, 2 and 11 return -1 before anything is built.
        ' Type 2 returns 0 when the column is missing, so it acts as a pure existence test.
        Select Case lType
            Case 1, 2, 11
                lFldid = LCase(lFldid)
                oTable = tableOpenTable(lDB, "select top 1 * from " & lTable & " where 0=1 ", lTable)
                oxTable = oTable.table
                For i = 0 To oxTable.Columns.Count - 1
                    If lFldid = LCase(oxTable.Columns(i).ColumnName) Then
                        Return -1
                    End If
                Next
            Case 9
                ' Type 9 counts sysobjects rows with that name. It returns -1 if the table exists
                ' and 0 if it does not.
                oTable = tableOpenTable(lDB, "select count(*) from sysobjects With(nolock) where name='" & Replace(lTable, "'", "''") & "' ", lTable)
                If oTable.table.Rows(0).Item(0) > 0 Then
                    Return -1
                End If
                Return 0
        End Select
        If lType = 2 Then
            Return 0
        End If

        ' DBshowMsg is forced to 1 while the statements run and is restored from wret before the
        ' return.
        DBshowMsg = 1
        Select Case lType Mod 10
            Case 1, 3, 5, 6, 7
                Select Case lType
                    Case 1, 3, 11, 13
                        wsql = "alter table " & lTable & " add " & lFldid
                        whead = " null "
                        wadd = "update " & lTable & " set " & lFldid
                        ' Added columns are nullable. The follow-up update fills existing rows
                        ' with 0 for numeric attributes 1 to 7, or with a space for attributes 8
                        ' and 9.
                        Select Case lAttr
                            Case 1 To 7 '數字
                                wadd = wadd & "=0 " & " where " & lFldid & " is null "
                            Case 8, 9 ' char 變長char 
                                wadd = wadd & "=' ' where " & lFldid & " is null "
                            Case Else
                                wadd = ""
                        End Select
                    Case 5, 15
                        wsql = "alter table " & lTable & " alter column " & lFldid
                        whead = " "
                    Case 6
                        wsql = lFldid
                        whead = ","
                    Case 7
                        wsql = lFldid
                        whead = ","
                        ' Type 7 builds a comma-terminated definition. Attributes 1 to 9 become
                        ' NOT NULL, so field qty with attribute 3 gives "qty int  not null, ".
                        Select Case lAttr
                            Case 1 To 9
                                whead = " not null, "
                        End Select
                End Select
                ' lAttr maps to a SQL Server type: 1 tinyint, 2 smallint, 3 int, 4 money, 5 and 6
                ' real, 7 float, 8 char or varchar, 9 nvarchar, 10 text, and 20 image.
                Select Case lAttr
                    Case 1
                        wsql = wsql & " tinyint " & whead
                    Case 2
                        wsql = wsql & " smallint " & whead
                    Case 3
                        wsql = wsql & " int " & whead
                    Case 4
                        wsql = wsql & " money " & whead
                    Case 5, 6
                        wsql = wsql & " real " & whead
                    Case 7
                        wsql = wsql & " float " & whead
                    Case 8  '字元
                        ' Lengths below 3 use fixed char, and zero or negative lengths become
                        ' char(1). Length 2 gives char(2), and length 30 gives varchar(30).
                        If lLength < 3 Then
                            If lLength <= 0 Then
                                lLength = 1
                            End If
                            wsql = wsql & " char(" & Format(lLength, "0") & ") " & whead
                        Else
                            wsql = wsql & " varchar(" & Format(lLength, "0") & ") " & whead
                        End If
                    Case 20
                        wsql = wsql & " image " & whead
                    Case 9
                        ' A length of 0 defaults to nvarchar(255).
                        If lLength = 0 Then
                            wsql = wsql & " nvarchar(255) " & whead
                        Else
                            wsql = wsql & " nvarchar(" & Format(lLength, "0") & ") " & whead
                        End If
                    Case 10
                        wsql = wsql & " text " & whead
                End Select
                ' Pending batched commands are committed first, so the schema change runs after
                ' them.
                Select Case lType
                    Case 1, 11, 13, 15, 16
                        executeSqlCommit()
                        executeSql(lDB, wsql)
                        ' Type 11 adds the column but skips the update that fills in default
                        ' values.
                        If Len(wadd) > 0 AndAlso lType <> 11 Then ' Sqlite3 can not set now
                            executeSql(lDB, wadd)
                        End If
                    Case 3
                        gString1 = wsql
                    Case 5
                        gString1 = wsql
                    Case 6
                        gString1 = wsql
                    Case 7
                        gString1 = wsql
                    Case Else
                        Exit Select
                End Select
            Case Else
                Exit Select
        End Select

        DBshowMsg = wret
        ' Every path that reaches this point returns -1, whether the SQL ran or was only stored in
        ' gString1.
        Return -1
    End Function

    ''' <summary>
    ''' Takes database 1's connection string, cuts it after its last "/", and appends lParm. So
    ''' "a/b/c" with "x" becomes "a/b/x", which is passed to apShell.
    ''' </summary>
    Public Shared Sub runWeb(lParm As String)
        Dim wAppn As String

        wAppn = DBSet(1).connect
        If InStrRev(wAppn, "/", -1, vbTextCompare) > 0 Then
            wAppn = Mid(wAppn, 1, InStrRev(wAppn, "/", -1, vbTextCompare))
        End If
        wAppn = wAppn & lParm
        apShell(wAppn)
    End Sub

    ''' <summary>
    ''' Uses database lSouDb's connection string as the source.
    ''' </summary>
    Public Shared Function bulkCopy(lKind As Integer, lSouDb As Integer, lDestDb As Integer, lDestTable As String, lSql As String) As Integer

        Return bulkCopy(lKind, DBSet(lSouDb).connect, lDestDb, "", lDestTable, lSql)
    End Function

    Public Shared Function bulkCopy(lKind As Integer, lSouConn As String, lDestDb As Integer, lDestTable As String, lSql As String) As Integer

        Return bulkCopy(lKind, lSouConn, lDestDb, "", lDestTable, lSql)
    End Function

    ''' <summary>
    ''' Streams the rows of lSql from the source connection into lDestTable. It returns -1 on
    ''' success and 0 on failure, with the message in DBErrMsg.
    ''' </summary>
    Public Shared Function bulkCopy(lKind As Integer, lSouConn As String, lDestDb As Integer, lDestConn As String, lDestTable As String, lSql As String) As Integer
        Dim wcn As SqlConnection
        Dim ocn As SqlConnection
        Dim i As Integer
        Dim rd As SqlDataReader

        Dim oBulkCopy As SqlBulkCopy
        Dim c1 As SqlCommand

        setDBMsg("")

        ' In mode 3 no direct connection is made. The arguments are packed into a text line and
        ' sent through webQuery command 96, and the reply is read as a number.
        i = DBSet(1).mode
        If i = 3 Then   'D_A190
            Dim js(0)() As Byte
            Dim parms(3) As String
            parms(1) = " kind=" & Format(lKind, "") & " souconn=[" & lSouConn & "] destdb=" & Format(lDestDb, "") & " destconn=[" & lDestConn & "]  table=[" & lDestTable & "] sql=[" & lSql & "] "
            parms(2) = ""
            parms(3) = ""
            Return Val(webQuery(lDestDb, 96, parms, js))
        End If

        wcn = New SqlConnection
        ocn = New SqlConnection
        Try
            wcn.ConnectionString = lSouConn
            ' With no destination connection string given, the one for lDestDb is used.
            If Len(lDestConn) = 0 Then
                lDestConn = DBSet(lDestDb).connect
            End If
            ocn.ConnectionString = lDestConn

            ' "$cr$" placeholders in the query become spaces before it runs.
            lSql = getReplace(lSql, "$cr$", " ")

            wcn.Open()
            ocn.Open()

            'stop-start D_B220
            c1 = New SqlCommand(lSql, wcn)
            ' Both the source query and the bulk write get 1800 seconds, or 30 minutes.
            c1.CommandTimeout = 1800
            rd = c1.ExecuteReader
            oBulkCopy = New SqlBulkCopy(ocn)

            oBulkCopy.BulkCopyTimeout = 1800

            ' Kind 1 empties the destination first. Kind 2 deletes only the destination rows that
            ' match the source query's where clause. Any other kind appends.
            Select Case lKind
                Case 1
                    executeSql(lDestDb, "truncate table " & lDestTable)
                Case 2
                    ' The where clause is cut from " where " up to " order " or " group ". So
                    ' "select a from t where x=1 order by a" deletes with "where x=1", and those
                    ' columns must exist in the destination.
                    Dim ss As String = lSql
                    If InStr(1, ss, " where ", vbTextCompare) > 0 Then
                        ss = Mid(ss, InStr(1, ss, " where ", vbTextCompare))
                    Else
                        ss = ""
                    End If
                    If InStr(1, ss, " order ", vbTextCompare) > 0 Then
                        ss = Mid(ss, 1, InStr(1, ss, " order ", vbTextCompare) - 1)
                    End If
                    If InStr(1, ss, " group ", vbTextCompare) > 0 Then
                        ss = Mid(ss, 1, InStr(1, ss, " group ", vbTextCompare) - 1)
                    End If
                    executeSql(lDestDb, "delete " & lDestTable & " " & ss)
                Case Else
                    Exit Select
            End Select

            oBulkCopy.DestinationTableName = lDestTable
            Try
                Try
                    Dim kTicks As Long
                    kTicks = Now.Ticks
                    oBulkCopy.WriteToServer(rd)
                    ' A timing line in tickBase units is logged only when sUnitMode is 17 and
                    ' sDate is within the set limit.
                    Select Case sUnitMode
                        Case 17
                            If sDate <= 1140115 Then
                                writeLog("bulkcopy: :" & Format((Now.Ticks - kTicks) / tickBase, "##,##0.0") & ">" & getSafeConn(lSouConn) & " >>" & getSafeConn(lDestConn) & ">" & lDestTable & " SQL:" & lSql)
                            End If
                    End Select
                Catch ex As Exception
                    ' A write failure returns 0 after logging both connections with the password
                    ' removed. The inner Finally still closes the reader.
                    DBErrMsg = ex.Message
                    writeLog("bulkcopy 錯誤2:" & ex.Message & "  > " & getSafeConn(lSouConn) & " >>" & getSafeConn(lDestConn) & ">" & lDestTable & " SQL:" & lSql)
                    Return 0
                End Try
            Finally  'D_B220
                rd.Close()
            End Try
        Catch ex As Exception
            DBErrMsg = ex.Message
            writeLog("bulkcopy: 錯誤3:" & ex.Message)
            Return 0
        Finally
            ' oBulkCopy is still Nothing when the failure happens before it is created, so it is
            ' closed only if it exists.
            If oBulkCopy IsNot Nothing Then oBulkCopy.Close()
            wcn.Dispose()
            ocn.Dispose()
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Used only for logging. It removes the Password key from the connection string and returns ""
    ''' when the string cannot be parsed.
    ''' </summary>
    Private Shared Function getSafeConn(lConn As String) As String
        Try
            Dim csb As New SqlConnectionStringBuilder(lConn)
            csb.Remove("Password")
            Return csb.ConnectionString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Throttles long webQuery loops. On every tenth count (9, 19, 29 and so on) it sleeps for a
    ''' fifth of lDelay, so a delay of 5 sleeps 1.
    ''' </summary>
    Public Shared Sub webQueryIdle(lTotCnt As Long, lDelay As Double)
        If lDelay <= 0 Then Return

        If lTotCnt Mod 10 = 9 Then
            setSleep(lDelay * 0.2)
        End If
    End Sub

    ''' <summary>
    ''' Inserts top(n) after each select so that a query returns at most lTop rows.
    ''' </summary>
    Public Shared Function getTop(lSql As String, lTop As Integer) As String  'D_A174
        Dim wSqlType As Integer
        Dim wSql As String
        Dim wPoint1 As Integer
        Dim wPoint2 As Integer

        ' A limit of 0 leaves the SQL unchanged, and a negative limit becomes top(0).
        If lTop = 0 Then
            Return lSql
        End If
        If lTop < 0 Then
            lTop = 0
        End If
        If InStr(1, lSql, "select ", vbTextCompare) = 0 Then
            Return lSql
        End If
        ' If "top" already appears with a space on either side anywhere in the text, the SQL is
        ' returned as it is.
        If InStr(1, lSql, " top", vbTextCompare) > 0 Then
            Return lSql
        End If
        If InStr(1, lSql, "top ", vbTextCompare) > 0 Then
            Return lSql
        End If
        wSql = Trim(lSql)
        wPoint1 = 1
        wPoint2 = 1
        ' Statements that contain update, insert or delete anywhere are not changed. Neither are
        ' those with "count(" from character 7 onward, since aggregates would be cut.
        If InStr(1, lSql, "update", vbTextCompare) = 0 AndAlso InStr(1, lSql, "insert", vbTextCompare) = 0 AndAlso InStr(1, lSql, "delete", vbTextCompare) = 0 Then
            If InStr(wPoint1 + 6, wSql, "count(", vbTextCompare) = 0 Then
                ' Each select, including those in subqueries, gets its own top. Stepping 15
                ' characters past the insertion keeps the search from finding the same select
                ' again.
                Do While InStr(wPoint1, wSql, "select", vbTextCompare) > 0
                    wPoint1 = InStr(wPoint1, wSql, "select", vbTextCompare)
                    wPoint2 = InStr(wPoint1 + 5, wSql, "distinct", vbTextCompare)
                    ' A distinct that starts within 20 characters of the select gets the top after
                    ' it. So "select distinct a" becomes "select distinct  top(5) a".
                    If wPoint2 > 0 AndAlso wPoint1 + 20 > wPoint2 Then
                        wSql = Mid(wSql, 1, wPoint2 + 8) & " top(" & Format(lTop, "0") & ") " & Mid(wSql, wPoint2 + 9)
                        wPoint1 = wPoint2 + 15
                    Else
                        ' The text is cut after the seven characters of "select ", so "select a
                        ' from t" with 5 becomes "select  top(5) a from t".
                        wSql = Mid(wSql, 1, wPoint1 + 6) & " top(" & Format(lTop, "0") & ") " & Mid(wSql, wPoint1 + 7)
                        wPoint1 = wPoint1 + 15
                    End If
                Loop
            End If
        End If
        Return Trim(wSql)
    End Function

    ''' <summary>
    ''' Builds a work-table name from a per-process prefix, a call counter and the first ten
    ''' characters of lSouTable. Names starting with tmp are the ones clearTempTableProc drops after
    ''' a day.
    ''' </summary>
    Public Shared Function getTmpTable(lSouTable As String) As String
        Dim DayOfNow As Integer

        ' During hours 0 and 23 the prefix is reset on every call, so each name gets a new prefix.
        ' The previous prefix is kept in gTmpPreP.
        DayOfNow = Now.Hour
        If DayOfNow = 0 OrElse DayOfNow = 23 Then
            gTmpPreP = gTmpPre
            gTmpPre = ""
        End If
        If Len(gTmpPre) = 0 Then
            getRandom(1) 'A20210317
            ' The prefix combines "tmp", the user id without "-", "." or "'", the hex of the clock
            ' ticks mod tickBaseM, and sUniqeCode.
            gTmpPre = "tmp" & getTmpId(sUserid) & Hex(Int(Now.Ticks Mod tickBaseM)) & sUniqeCode  'D_A162
            If getCmdAssignInt("AUTO") > 0 Then  'D_G105
                gTmpPre = gTmpPre & "sys"
            End If
            If sGenTempDB > 0 Then 'D_B162
                gTmpPre = "tempdb.." & gTmpPre
            End If
        End If
        sHMSCounter = sHMSCounter + 1
        ' The counter is padded to at least two digits, so counter 7 with "orders" ends in
        ' "07orders". The counter is shared with getTmpTableS.
        Return gTmpPre & Format(sHMSCounter Mod 100000, "00") & Trim(Mid(lSouTable & " ", 1, 10))
    End Function

    Public Shared Function getTmpId(lUid As String) As String
        'reStripe   "-" and "."
        If String.IsNullOrWhiteSpace(lUid) Then
            Return ""
        Else
            Return lUid.Replace("-", "").Replace(".", "").Replace("'", "") 'D_A162
        End If
    End Function

    ''' <summary>
    ''' Same as getTmpTable but with a "wrk" prefix, a separate prefix state and no "sys" suffix. It
    ''' shares the counter.
    ''' </summary>
    Public Shared Function getTmpTableS(lSouTable As String) As String  'D_A110 support SQLIte3 for table create with sys
        Dim DayOfNow As Integer

        DayOfNow = Now.Hour
        If DayOfNow = 0 OrElse DayOfNow = 23 Then
            gTmpPre2P = gTmpPre2
            gTmpPre2 = ""
        End If
        If Len(gTmpPre2) = 0 Then
            getRandom(1) 'D_B260
            gTmpPre2 = "wrk" & getTmpId(sUserid) & Hex(Int(Now.Ticks Mod tickBaseM)) & sUniqeCode     'D_A162
            If sGenTempDB > 0 Then 'D_B162
                gTmpPre2 = "tempdb.." & gTmpPre2
            End If
        End If
        sHMSCounter = sHMSCounter + 1
        Return gTmpPre2 & Format(sHMSCounter Mod 100000, "00") & Trim(Mid(lSouTable & " ", 1, 10))
    End Function

    ''' <summary>
    ''' Gives a getTmpTable name with "tmp" changed to "temp". Cleanup keeps names that start with
    ''' temp for 61 days.
    ''' </summary>
    Public Shared Function getTmpTable2() As String
        Return getTmpTableKeep(getTmpTable(""))
    End Function

    Public Shared Function getTmpTableKeep(lTemp As String) As String  'D_B175
        lTemp = getReplace(lTemp, "tmp", "temp")
        Return lTemp
    End Function

    ''' <summary>
    ''' Drops old tmp, wrk and temp user tables from each distinct SQL Server connection, and then
    ''' runs clearTempM02Proc.
    ''' </summary>
    Public Shared Sub clearTempTableProc()
        Dim wAutoDel As Integer
        Dim wCount As Integer

        ' It is skipped when the ncls command value is set, or when another run holds the marker
        ' row in stl06.
        If getCmdAssignInt("ncls") > 0 Then Return
        If Not lockOneTask(1) Then Return
        ' If sDate is not set yet, it is derived from the local date by the same 19110000 offset
        ' used elsewhere.
        If sDate <= 0 Then
            sDate = Format(Now, "yyyyMMdd") - 19110000
        End If

        Dim oTable As DataTable
        Dim ss As String
        Dim oRow As DataRow
        Dim wdb As Integer
        Dim i As Integer
        Dim j, oldDBSW, oldSshowMsg As Integer
        Dim wAutoDelDay As Integer = -1

        oldSshowMsg = sshowMsg

        On Error Resume Next
        oldDBSW = DBshowMsg
        DBshowMsg = 1

        ' wAutoDel limits how many tables one query returns. It is larger at night, and sUnitMode
        ' 1 uses its own limits.
        Select Case Now.Hour
            Case Is < 8, Is >= 21
                wAutoDel = 5000
            Case Else
                wAutoDel = 300
        End Select
        Select Case sUnitMode
            Case 1
                Select Case Now.Hour
                    Case Is >= 20
                        wAutoDel = 30000
                    Case Else
                        wAutoDel = 100
                End Select
        End Select
        ' tmp, wrk and temppgm tables normally go when created before yesterday. From 15:00, those
        ' created before today also go.
        Select Case Now.Hour
            Case Is >= 15
                wAutoDelDay = 0
        End Select
        ss = Format(Now, "HH:mm:ss")

        ' Databases 2 to 5 that share database 1's connection string are skipped, so no server is
        ' cleaned twice.
        For wdb = 1 To 5
            If wdb <> 1 Then
                If DBSet(1).connect = DBSet(wdb).connect Then Continue For
            End If
            Select Case DBSet(wdb).mode
                Case 1, 3
                    If InStr(1, DBSet(wdb).connect, "oracle", vbTextCompare) > 0 Then
                        Exit Select
                    End If
                    ' Pass 0 reads the current database's sysobjects. Later passes read tempdb's,
                    ' and the drops there use the tempdb.. prefix.
                    For j = 0 To sGenTempDB    'D_B162
                        ss = "select top (" & Format(wAutoDel, "0") & ") name,format(crdate,'yyyyMMdd') crdate from "
                        If j = 0 Then
                            ss = ss & " sysobjects "
                        Else
                            ss = ss & " tempdb..sysobjects "
                        End If
                        ss = ss & " with (nolock)  where type='U' and (name like 'tmp%' or name like 'wrk%' or name like 'temp%') "  'D_A160
                        ' getDateAdd returns the offset date, and adding 19110000 turns it into
                        ' yyyyMMdd for comparison with the formatted crdate.
                        ss = ss & " and (((name like 'tmp%' or name like 'wrk%' or name like 'temppgm%') and format(crdate,'yyyyMMdd')<" & Format(comDate.getDateAdd(sDate, wAutoDelDay) + 19110000, "0") & ") "  'D_A166   'D_B260
                        ss = ss & " or   ( name like 'temp%' and format(crdate,'yyyyMMdd')<" & Format(comDate.getDateAdd(sDate, -61) + 19110000, "0") & ")) "  'D_A166   'D_B260
                        ss = ss & " and name not like 'sys%'" 'D_B260
                        ' tmp tables come first, then wrk, then the rest, each oldest first. So
                        ' when wAutoDel caps the batch, the shortest-lived tables go first.
                        ss = ss & " order by case when  name like 'tmp%' then 1 when  name like 'wrk%' then 2 else 3 end,crdate  " 'befor drop work table

                        wCount = 0
                        If tableOpen(wdb, 70, ss, "sysobjects") <> 0 Then
                            oTable = tableGetSource(70)
                            i += oTable.Rows.Count
                            For Each oRow In oTable.Rows
                                ' Each returned name is checked again for tmp, temp or wrk before
                                ' it is dropped.
                                If InStr(1, oRow.Item(0), "temp", vbTextCompare) > 0 OrElse InStr(1, oRow.Item(0), "tmp", vbTextCompare) > 0 OrElse InStr(1, oRow.Item(0), "wrk", vbTextCompare) > 0 Then
                                    sshowMsg = 1
                                    executeSqlBatch(wdb, "drop table " & If(j > 0, "tempdb..", "") & "[" & oRow.Item(0) & "]")
                                    sshowMsg = oldSshowMsg
                                    wCount = wCount + 1
                                End If
                            Next
                        End If
                        sshowMsg = 1                             'D_A160
                        executeSqlCommit()
                        sshowMsg = oldSshowMsg
                    Next
                    ' Unless SPgmEndMark is positive, the loop stops after the first database it
                    ' cleaned.
                    If SPgmEndMark <= 0 Then Exit For
                Case Else
                    Exit Select
            End Select
        Next wdb

        clearTempM02Proc()
        ' This removes the marker row so that a later call can run again.
        lockOneTask(2)
        DBshowMsg = oldDBSW
    End Sub

    ''' <summary>
    ''' Kind 1 or below claims today's lockclear marker in stl06. It returns 0 if the marker already
    ''' exists, and otherwise deletes and re-inserts it and returns -1. Any other kind deletes the
    ''' markers for every date.
    ''' </summary>
    Public Shared Function lockOneTask(lKind As Integer) As Integer
        Select Case lKind
            Case Is <= 1
                If tableOpen(1, 61, "select * from stl06 where userid='' and pgmid='lockclear' and indates=" & Format(sDate, "0"), "stl06") = 0 Then
                    executeSql("delete stl06 where pgmid='lockclear' and userid='' and indates=" & Format(sDate, "0"))
                    ' sUserid is cleared during insertLog so that the row gets the empty userid
                    ' the check above searches for. It is restored afterwards.
                    Dim oldUser As String = sUserid
                    sUserid = ""
                    insertLog("lockclear", sDate, Format(Now, "HHmm"), 0, "")
                    sUserid = oldUser
                Else
                    Return 0
                End If
            Case Else
                executeSql("delete stl06 where pgmid='lockclear' and userid='' ")
        End Select
        Return -1
    End Function


End Class
