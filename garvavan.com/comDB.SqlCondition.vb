Option Compare Text

Imports System.Data.SqlClient
Imports System.Text
Imports System.Net.Mail
Imports garvavan.ADO
Imports garvavan

Partial Public Class comDB


    ''' <summary>
    ''' Routes one statement for DB slot lDB. Mode 2 runs it at once, after flushing that slot's
    ''' buffer so earlier buffered statements still run first. Other modes buffer it only when
    ''' DBSqlBatchLen is above 100; a smaller limit sends it straight to executeSql. Buffered text
    ''' is joined with gSqlBatMark and flushed once the buffer grows past DBSqlBatchLen. For
    ''' example, with a limit of 4000, statements pile up until the text passes 4000 characters, and
    ''' then executeSqlCommit sends the whole buffer at once.
    ''' </summary>
    Public Shared Sub executeSqlBatch(ByVal lDB As Integer, ByVal lSql As String)
        ' Any error moves on to the next statement, so the caller never sees an exception from
        ' this routine.
        On Error Resume Next
        Select Case DBSet(lDB).mode

            Case 2
                executeSqlCommit(lDB)
                executeSql(lDB, lSql)
            Case Else
                If DBSqlBatchLen > 100 Then
                    ' Locks the shared buffer array, the same lock executeSqlCommit holds while it
                    ' copies and clears, so an append cannot land between that copy and the clear.
                    SyncLock gSqlBat
                        If gSqlBat(lDB) Is Nothing Then
                            gSqlBat(lDB) = New System.Text.StringBuilder
                        End If
                        gSqlBat(lDB).Append(lSql).Append(gSqlBatMark)
                    End SyncLock
                    ' The length is read outside the lock; executeSqlCommit takes the lock itself
                    ' when it copies the text.
                    If gSqlBat(lDB).Length > DBSqlBatchLen Then
                        executeSqlCommit(lDB)
                    End If
                Else
                    executeSql(lDB, lSql)
                End If
        End Select


    End Sub

    ''' <summary>
    ''' Resets common.ErrStr, then flushes buffer slots 1 through 5 in order. Each failing slot
    ''' overwrites ErrStr, so afterwards it holds only the last failure.
    ''' </summary>
    Public Shared Sub executeSqlCommit()
        On Error Resume Next
        common.ErrStr = ""
        For i = 1 To 5
            executeSqlCommit(i)
        Next
    End Sub

    ''' <summary>
    ''' Sends and clears the buffered text for one slot. It returns the count from executeCommand or
    ''' executeSql, or 0 when the buffer is empty or the send throws. A missing buffer is created
    ''' first so later appends have a target.
    ''' </summary>
    Public Shared Function executeSqlCommit(ByVal lDB As Integer) As Integer
        Dim xSql As String
        If gSqlBat(lDB) Is Nothing Then
            gSqlBat(lDB) = New System.Text.StringBuilder
        End If
        If gSqlBat(lDB).Length > 0 Then
            Dim lRtn As Integer = 0
            Try
                ' executeSqlSelf commits on its own thread while this one may append
                SyncLock gSqlBat
                    ' The copy and the Clear happen under one lock, so statements appended by
                    ' another thread are neither lost nor sent twice. The text passes through
                    ' getSqlInjection before it is sent.
                    xSql = getSqlInjection(gSqlBat(lDB).ToString())
                    gSqlBat(lDB).Clear()
                End SyncLock
                ' Concatenating with "" always gives curExecSql a string.
                common.curExecSql = xSql & ""

                ' Mode 3 sends the batch through executeCommand and every other mode through
                ' executeSql; mode 2 normally has nothing buffered, because executeSqlBatch
                ' bypasses the buffer for it.
                Select Case DBSet(lDB).mode
                    Case 3
                        lRtn = executeCommand(lDB, xSql)
                    Case Else
                        lRtn = executeSql(lDB, xSql)
                End Select

                ' Keeps a running total per slot and restarts it at the latest count once it
                ' passes one billion, which keeps it inside Integer range. For example,
                ' 999,999,990 plus 20 gives 1,000,000,010, so the total becomes 20.
                gBatSqlCnt(lDB) += lRtn
                If gBatSqlCnt(lDB) > 1000000000 Then
                    gBatSqlCnt(lDB) = lRtn
                End If
                Return lRtn


            Catch ex As Exception

                ' The buffer was already cleared, so a failed batch is not sent again; ErrStr
                ' keeps the exception text together with the SQL.
                common.ErrStr = ex.ToString & ":" & xSql
            End Try
        End If
        Return 0

    End Function

    ''' <summary>
    ''' Shorthand that runs the statement on DB slot 1.
    ''' </summary>
    Public Shared Function executeSql(ByVal lSql As String) As Integer

        Return executeSql(1, lSql)

    End Function


    ''' <summary>
    ''' Flushes every buffered slot on the calling thread, then runs lSql on DB slot 1 in a
    ''' low-priority background thread. The caller does not wait, and no result or error comes back.
    ''' </summary>
    Public Shared Sub executeSqlSelf(ByVal lSql As String)
        '20220919 异步执行sql
        'comDB.executeSql 放入线程异步执行
        '优点：不影响主业务，
        '缺点，异步的当前线程未判断
        Dim xThread As System.Threading.Thread
        executeSqlCommit()

        ' gExecuteSelfSql holds only the statement most recently handed off; each call overwrites
        ' it.
        gExecuteSelfSql = lSql
        xThread = New System.Threading.Thread(Sub() executeSqlSelfItem(lSql))
        ' A background thread does not keep the process alive, so the statement may not finish if
        ' the application exits first.
        xThread.IsBackground = True
        xThread.Priority = System.Threading.ThreadPriority.Lowest
        xThread.Start()

    End Sub
    ''' <summary>
    ''' Thread body: runs the statement, then flushes every slot, which includes anything other
    ''' threads buffered in the meantime. executeSqlCommit resets the shared common.ErrStr from this
    ''' thread.
    ''' </summary>
    Public Shared Sub executeSqlSelfItem(ByVal lSql As String)
        executeSql(lSql)
        executeSqlCommit()
    End Sub
    ''' <summary>
    ''' Turns a compact filter text into a SQL condition on lFld, returned as " lPre (cond) ", or ""
    ''' when nothing is parsed. Types 0 and 1 compare numbers; other types use N'' literals. Values
    ''' are separated by ",", which joins with or; "&amp;" joins the next value with and; "!" makes
    ''' the next value "and not"; "*" makes the next value an or-like match. "=", "&lt;" or "&gt;"
    ''' before a value set the comparison, "a-b" gives between, and "(a,b)" gives an in list. Trace
    ''' for type 0 and "1,3-5": "x=1 or x between 3 and 5".
    ''' </summary>
    Public Shared Function getDefSqlParseItem(ByVal lType As Integer, ByVal lPre As String, ByVal lFld As String, ByVal lText As String) As String
        Dim xWord, xLit, xWhere, xVal, xValc, xValc2, xClose As String
        Dim i, xi, xi2, xLen As Integer
        Dim xAndCnt As Integer
        Dim xbi As Integer

        xWord = ""
        xVal = ""
        xValc2 = ""
        xClose = ""
        xi = 0
        xi2 = 0
        xAndCnt = 0
        xWhere = ""
        xLit = ""
        xi = 0
        xbi = 0

        Select Case lType
            Case 0, 1
                ' For numeric types, a "%" or "[" in the text turns the field into varchar text
                ' through bigint and switches to text handling, so a value such as "12%" becomes a
                ' like pattern.
                If InStr(lText, "%") > 0 OrElse InStr(lText, "[") > 0 Then
                    lFld = "convert(varchar(20),convert(bigint," & lFld & ")) "
                    lType = 2
                ElseIf InStr(lText, "-") > 0 AndAlso InStr(lText, ",") = 0 Then
                    Dim xf As Double
                    Dim xt As Double
                    xf = common.getDouble(Mid(lText, 1, InStr(lText, "-") - 1))
                    xt = common.getDouble(Mid(lText, InStr(lText, "-") + 1))
                    If xf > 0 AndAlso xt = 0 Then
                        lText = Mid(lText, 1, InStr(lText, "-") - 1)
                    End If
                End If
        End Select


        ' The trailing comma makes the separator branch emit the last value; empty or blank text
        ' stays empty and the result is "".
        If Len(Trim(lText)) > 0 Then lText = Trim(lText) & ","

        lText = Trim(lText)
        xi = 0
        i = 0
        xi2 = 0
        For i = 1 To Len(lText)
            xValc = Mid(lText, i, 1)
            Select Case xValc


                ' The value read so far becomes the lower bound in xValc2, and xbi marks that a
                ' range is open.
                Case "-"
                    xValc2 = xVal
                    xVal = ""
                    xbi = 1
                    xi = 0
                ' "=", "<" and ">" only set xi; the comparison is written when the next separator
                ' emits the value.
                Case "="
                    xi = 1
                Case "<"
                    xi = 2
                Case ">"
                    xi = 3
                ' Spaces are dropped everywhere, so "1, 2" parses like "1,2" and spaces inside
                ' text values vanish.
                Case " "
                ' Looks for the next ")". If the part inside has no "-" or "&", it becomes one in
                ' list, or a like match for connectors 4 and 5. Setting i to xLen+1 also skips the
                ' character after ")", which is the separator. Example: "(1,2,3)" for type 0 gives
                ' "x in (1,2,3)". Otherwise the "(" is kept in xLit and the contents are parsed
                ' one character at a time.
                Case "("
                    xi = 0
                    xLit = "("
                    xLen = InStr(i, lText, ")")

                    If xLen > 0 Then
                        xWord = Mid(lText, i + 1, xLen - i - 1)
                        If InStr(xWord, "-") = 0 AndAlso InStr(xWord, "&") = 0 Then

                            Select Case xAndCnt
                                Case 0
                                    xWhere = xWhere & " or " & lFld & " in (" & getDefSqlInList(lType, xWord) & ") "

                                Case 1

                                    xi2 = xi2 + 1
                                    xWhere = xWhere & ") and not ( " & lFld & " in (" & getDefSqlInList(lType, xWord) & ") "

                                Case 2

                                    xi2 = xi2 + 1
                                    xWhere = xWhere & ") and (" & lFld & " in (" & getDefSqlInList(lType, xWord) & ") "

                                Case 4
                                    xi2 = xi2 + 1
                                    xWhere = xWhere & ") and " & lFld & getDefWord(10, xWord)
                                Case 5
                                    xi2 = xi2 + 1
                                    xWhere = xWhere & ") or (" & lFld & getDefWord(10, xWord)
                            End Select

                            If xAndCnt > 0 Then
                                xWhere = xWhere & ") "
                            End If
                            xWhere = xWhere & xClose
                            xLit = ""
                            xClose = ""
                            xValc2 = ""
                            xVal = ""
                            xAndCnt = 0
                            xbi = 0
                            i = xLen + 1

                        End If


                    End If
                ' The ")" is written after the next emitted clause, closing the "(" that xLit
                ' opened.
                Case ")"
                    xClose = ")"
                    xi = 0
                ' A separator first joins the pending value by the connector chosen by the
                ' previous separator, then writes its comparison, then picks the connector for the
                ' next value from this character.
                Case ",", "!", "&", "*"
                    Dim xTmp As String
                    ' The text before this clause is saved so that "!" and "*" can drop the clause
                    ' just written.
                    xTmp = xWhere
                    Select Case xAndCnt
                        Case 0
                            xWhere = xWhere & " or " & xLit & lFld
                        Case 1
                            ' Connectors other than plain or close the text so far with ")" and
                            ' count it in xi2, so the matching "(" can be added in front at the
                            ' end.
                            If Len(xWhere) > 0 Then
                                xWhere = xWhere & ") "
                                xi2 = xi2 + 1
                            End If
                            xWhere = xWhere & "and not (" & xLit & lFld
                        Case 2
                            If Len(xWhere) > 0 Then
                                xWhere = xWhere & ") "
                                xi2 = xi2 + 1
                            End If
                            xWhere = xWhere & "and  (" & xLit & lFld
                        Case 3
                            If Len(xWhere) > 0 Then
                                xWhere = xWhere & ") "
                                xi2 = xi2 + 1
                            End If
                            xWhere = xWhere & "and  (" & xLit & lFld
                        Case 4
                            If Len(xWhere) > 0 Then
                                xWhere = xWhere & ") "
                                xi2 = xi2 + 1
                            End If
                            xWhere = xWhere & " and  (" & xLit & lFld

                        Case 5
                            If Len(xWhere) > 0 Then
                                xWhere = xWhere & ") "
                                xi2 = xi2 + 1
                            End If
                            xWhere = xWhere & "  or  (" & xLit & lFld
                    End Select

                    ' A like match is used only for text types when the value holds "%"; numeric
                    ' types always compare through Val.
                    If InStr(xVal, "%") = 0 OrElse lType <= 1 Then

                        Select Case xi
                            Case 1
                                xWhere = xWhere & "=N'" & getDefSqlText(xVal) & "'"
                            Case 2
                                xWhere = xWhere & "<N'" & getDefSqlText(xVal) & "'"
                            Case 3
                                xWhere = xWhere & ">N'" & getDefSqlText(xVal) & "'"
                            Case Else

                                ' The range bounds are swapped so the lower bound (captured at
                                ' "-") is written first: "3-5" becomes "between 3 and 5".
                                If xbi > 0 Then
                                    xWhere = xWhere & " between "
                                    Dim xSwap As String
                                    xSwap = xValc2
                                    xValc2 = xVal
                                    xVal = xSwap
                                ElseIf xAndCnt <> 4 AndAlso xAndCnt <> 5 Then
                                    xWhere = xWhere & "="
                                End If
                                Select Case lType
                                    Case 0, 1
                                        ' Val of text that is not numeric is 0, so "abc" under
                                        ' type 0 becomes "=0".
                                        If Val(xVal) = 0 Then
                                            xWhere = xWhere & "0"
                                        Else
                                            xWhere = xWhere & Format(Val(xVal), "")
                                        End If

                                    Case Else
                                        If xAndCnt = 4 OrElse xAndCnt = 5 Then
                                            xWhere = xWhere & getDefWord(10, xVal)
                                        Else
                                            xWhere = xWhere & "N'" & getDefSqlText(xVal) & "'"
                                        End If
                                End Select

                                If xbi > 0 Then
                                    xWhere = xWhere & " and "
                                    Select Case lType
                                        Case 0, 1
                                            If Val(xValc2) = 0 Then
                                                xWhere = xWhere & "0"
                                            Else
                                                xWhere = xWhere & Format(Val(xValc2), "")
                                            End If

                                        Case Else
                                            xWhere = xWhere & "N'" & getDefSqlText(xValc2) & "'"
                                    End Select

                                    xbi = 0
                                End If
                        End Select

                    Else
                        xWhere = xWhere & " like N'" & getDefSqlText(xVal) & "'"
                    End If

                    ' Closes the "(" that a non-or connector opened for this clause.
                    If xAndCnt > 0 Then
                        xWhere = xWhere & ") "

                    End If
                    xWhere = xWhere & xClose

                    xi = 0
                    ' With "!", the clause just written is dropped while xbi is zero. With "*" it
                    ' is dropped when the value was empty. Trace for type 2 and "*abc": the empty
                    ' clause before "*" is removed, and "abc" becomes "(fld like N'%abc%')".
                    Select Case xValc
                        Case "!"
                            If xbi = 0 Then
                                xWhere = xTmp
                            End If
                            xAndCnt = 1
                        Case "*"
                            If Len(xVal) = 0 Then
                                xWhere = xTmp
                            End If
                            xAndCnt = 5
                        Case "&"
                            xAndCnt = 2
                        Case Else

                            xAndCnt = 0
                    End Select

                    xLit = ""
                    xClose = ""
                    xValc2 = ""
                    xVal = ""

                Case Else
                    xVal = xVal & Mid(lText, i, 1)
            End Select

        Next
        ' Trim plus Mid from 4 removes the first three characters of the leading connector, "or "
        ' or "and". Then xi2 opening parentheses are added in front to balance the ")" written
        ' before each later and, not or "or (" clause.
        If Len(xWhere) > 0 Then
            xWhere = Mid(Trim(xWhere), 4)
            If xi2 > 0 Then
                For i = 1 To xi2
                    xWhere = "(" & xWhere
                Next

            End If
            getDefSqlParseItem = " " & lPre & " (" & xWhere & ") "
        Else
            getDefSqlParseItem = ""
        End If


    End Function

    ''' <summary>
    ''' Doubles single quotes so the value fits inside an N'' literal; concatenating with "" turns
    ''' Nothing into "".
    ''' </summary>
    Private Shared Function getDefSqlText(ByVal lStr As String) As String
        Return Replace(lStr & "", "'", "''")
    End Function

    ''' <summary>
    ''' Builds the inside of an in list from comma-separated items. Each item is trimmed and
    ''' stripped of N'..' or '..' quotes, then written as a number for types 0 and 1 (non-numeric or
    ''' empty text gives 0) and as an N'' literal otherwise. Example: type 2 with "a,'b',N'c'" gives
    ''' "N'a',N'b',N'c'"; type 0 with "1, x" gives "1,0".
    ''' </summary>
    Private Shared Function getDefSqlInList(ByVal lType As Integer, ByVal lWord As String) As String
        Dim xSb As New System.Text.StringBuilder
        For Each xPart As String In lWord.Split(","c)
            Dim xItem As String = Trim(xPart)
            ' "N'ab'" has length 5, so Mid from 3 for 2 characters leaves "ab".
            If Len(xItem) >= 3 AndAlso Left(xItem, 2) = "N'" AndAlso Right(xItem, 1) = "'" Then
                xItem = Mid(xItem, 3, Len(xItem) - 3)
            ElseIf Len(xItem) >= 2 AndAlso Left(xItem, 1) = "'" AndAlso Right(xItem, 1) = "'" Then
                xItem = Mid(xItem, 2, Len(xItem) - 2)
            End If
            If xSb.Length > 0 Then xSb.Append(",")
            Select Case lType
                Case 0, 1
                    If Val(xItem) = 0 Then
                        xSb.Append("0")
                    Else
                        xSb.Append(Format(Val(xItem), ""))
                    End If
                Case Else
                    xSb.Append("N'").Append(getDefSqlText(xItem)).Append("'")
            End Select
        Next
        Return xSb.ToString()
    End Function

    ''' <summary>
    ''' Records a word pair under gAIWordKind only when both trimmed words are longer than one
    ''' character and differ.
    ''' </summary>
    Public Overloads Shared Sub setAIWordCount(ByVal lWord1 As String, ByVal lWord2 As String)


        lWord1 = Trim(lWord1)
        lWord2 = Trim(lWord2)
        If Len(lWord1) > 1 AndAlso Len(lWord2) > 1 AndAlso lWord1 <> lWord2 Then
            setAiSearchCnt(gAIWordKind, lWord1, lWord2)
        End If


    End Sub
    ''' <summary>
    ''' Skips the pair when either word is numeric; an empty word is not numeric, so it still
    ''' passes. When tableOpen on slot 91 returns nonzero, the row's cnt is raised through the
    ''' buffered batch; otherwise the row is inserted with cnt 1 at once. Because the insert runs at
    ''' once, a repeat call before the next flush finds the row and updates it instead of inserting
    ''' a duplicate.
    ''' </summary>
    Public Shared Sub setAiSearchCnt(ByVal lkind As Integer, ByVal lWord1 As String, ByVal lWord2 As String)
        Dim xSql As String
        If Not IsNumeric(lWord1) AndAlso Not IsNumeric(lWord2) Then
            lWord1 = Replace(lWord1, "'", "''")
            lWord2 = Replace(lWord2, "'", "''")
            xSql = "select kinds from stl29  where kinds=" & Format(lkind, "0") & " and word1=N'" & lWord1 & "'  and word2=N'" & lWord2 & "'"
            If tableOpen(1, 91, xSql, "stl29") <> 0 Then
                xSql = "update stl29 set cnt=cnt+1 where kinds=" & Format(lkind, "0") & " and word1=N'" & lWord1 & "'  and word2=N'" & lWord2 & "'"
                executeSqlBatch(xSql)
            Else
                xSql = "insert stl29 (kinds,word1,word2,cnt) values (" & Format(lkind, "0") & ",N'" & lWord1 & "',N'" & lWord2 & "',1) "
                executeSql(xSql)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Uses 100 as the minimum hit count.
    ''' </summary>
    Public Shared Function getAIWord(ByVal lWord1 As String, ByRef lRtn() As String) As Integer
        getAIWord = getAIWord(lWord1, lRtn, 100)
    End Function
    ''' <summary>
    ''' Puts the original word in lRtn(0) and fills lRtn(1) up to lRtn(10) with words paired with it
    ''' in stl29 in either direction. Only rows with cnt of at least lHitCnt count, and results are
    ''' ranked by total cnt, highest first. It returns how many were found, or 0 when the word is
    ''' empty, numeric or gAIWordMark is not positive. A lHitCnt of 0 is treated as 100.
    ''' </summary>
    Public Shared Function getAIWord(ByVal lWord1 As String, ByRef lRtn() As String, ByVal lHitCnt As Integer) As Integer

        Dim xSql As String
        Dim xDt As DataTable
        Dim xDr As DataRow
        Dim xi As Integer
        ' Eleven slots, 0 to 10; later slots may stay Nothing, which Len reads as 0.
        ReDim lRtn(10)
        lRtn(0) = lWord1

        If Len(lWord1) > 0 AndAlso gAIWordMark > 0 Then
            If lHitCnt = 0 Then lHitCnt = 100
            ' Quotes, semicolons, spaces and "%" are removed before the word is placed inside the
            ' like literals.
            lWord1 = common.getReplace(lWord1, "'", "")
            lWord1 = common.getReplace(lWord1, ";", "")
            lWord1 = common.getReplace(lWord1, " ", "")
            lWord1 = common.getReplace(lWord1, "%", "")
            If Not IsNumeric(lWord1) Then
                xi = 0
                xSql = "select top 10 word2,sum(cnt) from  ( "
                ' The second leg returns word1 under the word2 column, so partners from both
                ' directions are summed together by the outer group by.
                xSql = xSql & "select word2, cnt,1 kind2 from stl29 with(nolock) where kinds=" & Format(gAIWordKind, "0") & " and word1 like N'" & lWord1 & "' and cnt>=" & Format(lHitCnt, "0")
                xSql = xSql & " union select word1,cnt,2 kind2  from stl29 with(nolock) where kinds=" & Format(gAIWordKind, "0") & " and word2 like N'" & lWord1 & "' and cnt>=" & Format(lHitCnt, "0")

                xSql = xSql & " ) a group by word2 order by sum(cnt) desc  "
                ' The nonzero result of tableOpen is read as True here.
                If tableOpen(1, 91, xSql, "") Then
                    xDt = tableGetSource(91)

                    ' Grows the array to Rows.Count+1 slots; stopping at 10 matches the top 10
                    ' query.
                    ReDim Preserve lRtn(xDt.Rows.Count + 1)
                    For Each xDr In xDt.Rows
                        xi = xi + 1
                        lRtn(xi) = Trim(xDr(0))
                        If xi >= 10 Then
                            Exit For
                        End If

                    Next

                End If
                Return xi
            End If
        End If
        Return 0

    End Function

    ''' <summary>
    ''' Uses 5 as the minimum hit count.
    ''' </summary>
    Public Shared Function getAISearch(ByVal lWord1 As String) As String
        Return getAISearch(lWord1, 5)

    End Function
    ''' <summary>
    ''' Expands a comma-separated search list. For each non-empty term it records a kind 90 hit and
    ''' converts the term to Traditional Chinese when the result contains no "?". It also records
    ''' the pair with the previous term, then adds the term's associated words, or the term itself
    ''' when there are none. The result is a comma list without the leading comma; when gAIWordMark
    ''' is not positive the input comes back unchanged.
    ''' </summary>
    Public Shared Function getAISearch(ByVal lWord1 As String, ByVal lHitCnt As Integer) As String
        Dim xSql As String

        Dim xi, xi2 As Integer
        Dim xWord() As String
        Dim xRtn() As String
        If gAIWordMark > 0 Then
            xWord = lWord1.Split(",")
            xSql = ""
            For xi = 0 To xWord.Length - 1


                xWord(xi) = Trim(xWord(xi))

                If Len(xWord(xi)) > 0 Then
                    setAiSearchCnt(90, xWord(xi), "")
                    Dim je As String
                    ' When the converted text holds "?", the original term is kept, so a term that
                    ' itself contains "?" is never converted.
                    je = StrConv(xWord(xi), VbStrConv.TraditionalChinese, 1033)
                    If InStr(je, "?") = 0 Then
                        xWord(xi) = je
                    End If

                    If xi > 0 AndAlso Len(xWord(xi - 1)) > 0 Then
                        setAIWordCount(xWord(xi - 1), xWord(xi))
                    End If

                    ' lRtn(0) holds the term itself, so starting the loop at 0 keeps the term in
                    ' the output next to its associations.
                    If getAIWord(xWord(xi), xRtn, lHitCnt) > 0 Then
                        For xi2 = 0 To xRtn.Length - 1
                            ' The duplicate test is a substring match on ",word", so a word that
                            ' is a prefix of one already listed is skipped too, for example "ab"
                            ' after "abc".
                            If Len(xRtn(xi2)) > 0 AndAlso InStr(xSql, "," & xRtn(xi2)) = 0 Then

                                xSql = xSql & "," & xRtn(xi2)
                            End If
                        Next
                    Else
                        xSql = xSql & "," & xWord(xi)
                    End If


                End If

            Next
            getAISearch = Mid(xSql, 2)

        Else
            getAISearch = lWord1
        End If

    End Function
    ''' <summary>
    ''' Returns "" for blank input. When common.getValue(lVal) is 0, it runs lSqlTable filtered by
    ''' getDefWordSql on lId2 and turns the first column of the rows into "lFldid in (...)". With no
    ''' rows it gives "lFldid &lt; 0", which matches no non-negative id. Otherwise it passes lVal to
    ''' getDefSqlParse.
    ''' </summary>
    Public Shared Function getSqlSpcRange(ByVal lType As Integer, ByVal lPre As String, ByVal lFldid As String, ByVal lVal As String, ByVal lSqlTable As String, ByVal lId2 As String) As String
        'lPre = " and " or where
        Dim xSql As String
        Dim xVal As String
        Dim xKey As String
        Dim xVs As String
        Dim xDt As DataTable
        Dim xDr As DataRow
        xKey = ""
        xVs = ""
        If Len(Trim(lVal)) = 0 Then
            getSqlSpcRange = ""
            Exit Function
        End If

        If common.getValue(lVal) = 0 Then
            xSql = lSqlTable
            ' " where 1=1 " lets the added " and ..." filter be valid when lSqlTable has no where
            ' clause; the check ignores case.
            If InStr(1, lSqlTable, " where ", vbTextCompare) = 0 Then
                xSql = xSql & " where 1=1 "
            End If
            xSql = xSql & getDefWordSql(" and ", lId2, lVal)
            tableOpen(1, 15, xSql, lSqlTable)
            xDt = tableGetSource(15)
            For Each xDr In xDt.Rows
                xKey = xKey & "," & Format(xDr(0), "0")
            Next
            If Len(xKey) > 0 Then
                xVs = lPre & " " & lFldid & " in (" & Mid(xKey, 2) & ") "
            Else
                xVs = lPre & " " & lFldid & " < 0 "
            End If
        Else
            xVs = ""
            xVal = Trim(lVal)
            ' A dashed value with no comma whose upper part gives 0 is cut to its lower part:
            ' "12-" and "12-0" become "12", while "3-5" is kept.
            If InStr(xVal, "-") > 0 AndAlso InStr(xVal, ",") = 0 AndAlso common.getValue(Mid(xVal, InStr(xVal, "-") + 1)) = 0 Then
                xVal = Mid(xVal, 1, InStr(xVal, "-") - 1)
            End If
            xVs = xVs & getDefSqlParse(lType, lPre, lFldid, xVal)

        End If
        getSqlSpcRange = xVs
    End Function
    ''' <summary>
    ''' Builds a between range that covers every code sharing the given prefix. For type 11 with
    ''' lLen shorter than the code, the last lLen digits range over 0 and 9: "123456" with 2 gives
    ''' "between 123400 And 123499". Otherwise the code is padded to lLen digits, and trailing zeros
    ''' mark the free digits: type 1 with "1200" gives "between 1200 And 1299".
    ''' </summary>
    Public Shared Function getDefSqlRange(ByVal lType As Integer, ByVal lRptId As String, ByVal lLen As Integer) As String
        Dim xStr As String
        Dim i, xMax, xMin As Integer
        Dim xKey3 As Long

        If lType = 11 AndAlso lLen < Len(lRptId) Then
            xStr = Format(lRptId, "")
            getDefSqlRange = " between " & Mid(xStr, 1, Len(lRptId) - lLen) & Mid("000000000000", 1, lLen) & " And " &
            Mid(xStr, 1, Len(lRptId) - lLen) & Mid("999999999999", 1, lLen) & " "
        Else
            ' lLen falls back to the code length; for an empty code, Format gives "0" and type 1
            ' yields "between 0 And 9".
            If lLen = 0 Then lLen = Len(lRptId)
            xStr = Format(Val(lRptId), Mid("000000000000", 1, lLen))
            xMin = Len(xStr)
            If lLen = 0 Then lLen = xMin
            xMax = xMin
            ' Walks back over trailing zeros or spaces; xMax ends at the last significant digit, 2
            ' for "1200".
            For i = xMin To 1 Step -1
                If Mid(xStr, i, 1) <> "0" AndAlso Mid(xStr, i, 1) <> " " Then Exit For
                xMax = i - 1
            Next

            Select Case lType
                Case 1, 11
                    getDefSqlRange = " between " & Mid(xStr, 1, xMax) & Mid("000000000000", 1, lLen - xMax) & " And " &
                            Mid(xStr, 1, xMax) & Mid("999999999999", 1, lLen - xMax) & " "
                ' Whole hundreds become a hundred-wide range: 1500 gives "between 1500 And 1599",
                ' 1520 gives "=1520", and 0 or less gives ">=0".
                Case 21
                    xKey3 = Val(lRptId)
                    If xKey3 > 0 Then
                        If xMax >= 1 AndAlso xKey3 Mod 100 = 0 Then

                            getDefSqlRange = " between " &
                                Format(Int(xKey3 / 100) * 100, "0") & " And " &
                                Format(Int(xKey3 / 100) * 100 + 99, "0")
                        Else


                            getDefSqlRange = " =" & Format(xKey3, "0")
                        End If
                    Else

                        getDefSqlRange = " >=0 "
                    End If

                ' Same prefix range, but written as quoted strings: "1200" gives "between '1200'
                ' and '1299'".
                Case Else
                    getDefSqlRange = " between '" & Mid(xStr, 1, xMax) & Mid("000000000000", 1, lLen - xMax) & "' and '" &
                                Mid(xStr, 1, xMax) & Mid("999999999999", 1, lLen - xMax) & "' "
            End Select
        End If


    End Function
    ''' <summary>
    ''' Returns "" for an empty value so the caller can skip the filter; otherwise it returns the
    ''' field followed by the like pattern.
    ''' </summary>
    Public Shared Function getDefWord(ByVal lMode As Integer, ByVal lFldId As String, ByVal lStr As String) As String
        If Len(lStr) = 0 Then
            getDefWord = ""
        Else
            getDefWord = lFldId & getDefWord(lMode, lStr)
        End If
    End Function
    ''' <summary>
    ''' Removes single quotes, double quotes and semicolons, then builds a like pattern. Modes up to
    ''' 1 match anywhere in the trimmed value, 2 and 3 always use "*" wildcards, 4 to 9 match a
    ''' prefix, and 10 to 12 match anywhere without trimming. Other modes give "". When DB slot 1 is
    ''' in mode 2, "*" replaces "%" and the N prefix is left off.
    ''' </summary>
    Public Shared Function getDefWord(ByVal lMode As Integer, ByVal lStr As String) As String
        getDefWord = ""
        lStr = Replace(lStr, "'", "")
        lStr = Replace(lStr, """", "")
        lStr = Replace(lStr, ";", "")
        Select Case lMode
            Case Is <= 1


                If DBSet(1).mode = 2 Then

                    getDefWord = " like '*" & Trim(lStr) & "*'"
                Else

                    getDefWord = " like N'%" & Trim(lStr) & "%'"
                End If
            Case 2 To 3
                getDefWord = " like '*" & Trim(lStr) & "*'"
            Case 4 To 9
                If DBSet(1).mode = 2 Then

                    getDefWord = " like '" & lStr & "*'"
                Else

                    getDefWord = " like N'" & lStr & "%'"
                End If

            Case 10 To 12   '模糊查询包括
                If DBSet(1).mode = 2 Then

                    getDefWord = " like '*" & lStr & "*'"
                Else

                    getDefWord = " like N'%" & lStr & "%'"
                End If
        End Select

    End Function
    ''' <summary>
    ''' Forwards to getDefWordSqlAI with mode 0.
    ''' </summary>
    Public Overloads Shared Function getDefWordSql(ByVal lPre As String, ByVal lFld As String, ByVal lText As String) As String
        getDefWordSql = getDefWordSqlAI(0, lPre, lFld, lText)
    End Function
End Class
