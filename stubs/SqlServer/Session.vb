' Stand-in for SQL Server written for this project (TDS on SQLite), not Microsoft's server: runs T-SQL statements on SQLite and writes TDS results.
Imports System.Data
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace SqlStub

    Public Class SqlSession
        Implements IDisposable

        Public Shared ServerName As String = "sqlstub"
        Private Shared _spidSeq As Integer = 50

        Public ReadOnly Conn As SqliteConnection
        ''' <summary>
        ''' Nothing in the shown code changes this, and USE is accepted without effect. The session
        ''' therefore keeps the same database name, unlike SQL Server, where USE switches the
        ''' current database.
        ''' </summary>
        Public DbName As String = "master"
        Public ReadOnly Spid As Integer
        Public NoCount As Boolean
        Public InTran As Boolean
        Public TxnId As Long

        Private _out As TdsOut
        Private _doneToken As Integer = &HFD
        Private _prms As Dictionary(Of String, Object)
        Private _textCols As Dictionary(Of String, Boolean)
        Private _abort As Boolean
        Private _curStmt As List(Of Tok)
        Public ReadOnly Errors As New List(Of String)       ' "statement -> message", kept for the schema load
        Private _hadError As Boolean

        Public Sub New(path As String)
            Spid = Threading.Interlocked.Increment(_spidSeq)
            Conn = New SqliteConnection("Data Source=" & path & ";Version=3;")
            Conn.Open()
            Exec("PRAGMA busy_timeout=30000")
            Exec("PRAGMA synchronous=NORMAL")
            ' This sysobjects view lists only tables and views. It offers only name, id, xtype,
            ' type, uid, parent_obj, crdate and refdate, with uid fixed at 1, parent_obj at 0 and
            ' refdate equal to crdate. SQL Server's sysobjects has more columns and also lists
            ' constraints, procedures and other objects.
            Exec("CREATE TEMP VIEW IF NOT EXISTS sysobjects AS SELECT m.name COLLATE TSQL AS name, m.rowid AS id, " &
                 "CASE m.type WHEN 'table' THEN 'U' ELSE 'V' END AS xtype, CASE m.type WHEN 'table' THEN 'U' ELSE 'V' END AS type, " &
                 "1 AS uid, 0 AS parent_obj, coalesce(o.crdate, '2000-01-01 00:00:00.000') AS crdate, coalesce(o.crdate, '2000-01-01 00:00:00.000') AS refdate " &
                 "FROM main.sqlite_master m LEFT JOIN main.tsql_objects o ON o.name = m.name " &
                 "WHERE m.type IN ('table','view') AND m.name NOT LIKE 'sqlite%' AND m.name <> 'tsql_objects'")
        End Sub

        ''' <summary>Once at start-up: WAL journal (readers and a writer side by side) and the creation-date table.</summary>
        Public Shared Sub PrepareDatabase(path As String)
            Using c As New SqliteConnection("Data Source=" & path & ";Version=3;")
                c.Open()
                For Each q As String In {"PRAGMA journal_mode=WAL", "CREATE TABLE IF NOT EXISTS tsql_objects (name TEXT PRIMARY KEY COLLATE NOCASE, crdate TEXT)"}
                    Using cmd = c.CreateCommand()
                        cmd.CommandText = q
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                Conn.Close()
            Catch
            End Try
        End Sub

        Private Sub Exec(sql As String)
            Using c = Conn.CreateCommand()
                c.CommandText = sql
                c.ExecuteNonQuery()
            End Using
        End Sub

        Private Function Scalar(sql As String, ParamArray args As Object()) As Object
            Using c = Conn.CreateCommand()
                c.CommandText = sql
                For i = 0 To args.Length - 1
                    c.Parameters.Add(New SqliteParameter("@a" & (i + 1).ToString(), args(i)))
                Next
                Return c.ExecuteScalar()
            End Using
        End Function

        ''' <summary>Connection reset asked by the client's pool.</summary>
        Public Sub Reset()
            ' Only an open transaction and NOCOUNT are reset here. SQL Server's connection reset
            ' also drops temporary tables and restores the other SET options and further session
            ' state.
            If InTran Then
                Try
                    Exec("ROLLBACK")
                Catch
                End Try
                InTran = False
            End If
            NoCount = False
        End Sub

        ' ================================================================== batches

        ''' <summary>Runs a batch (or the statement of sp_executesql when inProc) and writes its tokens.</summary>
        Public Sub ExecuteBatch(sql As String, out As TdsOut, inProc As Boolean, prms As Dictionary(Of String, Object))
            _out = out
            _doneToken = If(inProc, &HFF, &HFD)
            _prms = prms
            _abort = False
            _hadError = False
            Dim start = out.LastDoneStatusPos
            Dim stmts As List(Of List(Of Tok))
            Try
                stmts = SplitStatements(Tokenize(sql))
            Catch ex As Exception
                WriteError(ex)
                Return
            End Try
            RunList(stmts)
            If Not inProc Then
                If out.LastDoneStatusPos < 0 OrElse out.LastDoneStatusPos = start Then out.Done(&HFD, TdsOut.DONE_MORE, 0, 0)
                out.FinishLastDone()
            End If
        End Sub

        Public ReadOnly Property HadError As Boolean
            Get
                Return _hadError
            End Get
        End Property

        Private Sub RunList(stmts As List(Of List(Of Tok)))
            For Each s In stmts
                If _abort Then Exit For
                Try
                    _curStmt = s
                    RunStatement(s)
                Catch ex As Exception
                    WriteError(ex)
                End Try
            Next
        End Sub

        Private Sub Done(curCmd As Integer, count As Long, counted As Boolean)
            Dim st = TdsOut.DONE_MORE
            If counted AndAlso Not NoCount Then st = st Or TdsOut.DONE_COUNT
            _out.Done(_doneToken, st, curCmd, If(counted, count, 0))
        End Sub

        Private Sub WriteError(ex As Exception)
            ' Every error goes out with severity class 16 and state 1, whatever the failure, while
            ' SQL Server varies both by error.
            Dim number = 50000, msg = ex.Message, cls = 16
            If TypeOf ex Is StubError Then
                number = CType(ex, StubError).Number
            ElseIf TypeOf ex Is SqliteException Then
                msg = SqliteText(ex.Message)
                number = MapSqliteError(msg)
            Else
                Console.Error.WriteLine("sqlstub: " & ex.ToString())
            End If
            ' constraint violations end only the statement; anything else ends the batch
            If number <> 2627 AndAlso number <> 515 AndAlso number <> 547 Then _abort = True
            _hadError = True
            If _curStmt IsNot Nothing Then
                Dim text = Render(_curStmt)
                Errors.Add(If(text.Length > 120, text.Substring(0, 120) & "...", text) & " -> " & msg)
            End If
            _out.Message(&HAA, number, 1, cls, msg, ServerName)
            _out.Done(_doneToken, TdsOut.DONE_MORE Or TdsOut.DONE_ERROR, 0, 0)
        End Sub

        Private Shared Function SqliteText(m As String) As String
            Dim lines = m.Replace(ControlChars.Cr, "").Split(ControlChars.Lf)
            Dim t = lines(lines.Length - 1).Trim()
            Return If(t = "", m, t)
        End Function

        Private Shared Function MapSqliteError(ByRef msg As String) As Integer
            Dim m As Match
            m = Regex.Match(msg, "^no such table: (?:\w+\.)?(.+)$")
            If m.Success Then msg = "Invalid object name '" & m.Groups(1).Value & "'." : Return 208
            m = Regex.Match(msg, "^no such column: (.+)$")
            If m.Success Then msg = "Invalid column name '" & m.Groups(1).Value & "'." : Return 207
            m = Regex.Match(msg, "^(?:UNIQUE|PRIMARY KEY) constraint failed: (\w+)\.")
            ' Any UNIQUE failure is reported as 2627 with PRIMARY KEY wording. SQL Server gives
            ' 2627 naming the PRIMARY KEY or UNIQUE constraint, and 2601 for a unique index.
            If m.Success Then msg = "Violation of PRIMARY KEY constraint. Cannot insert duplicate key in object 'dbo." & m.Groups(1).Value & "'. (" & msg & ")" : Return 2627
            m = Regex.Match(msg, "^NOT NULL constraint failed: (\w+)\.(\w+)")
            If m.Success Then msg = "Cannot insert the value NULL into column '" & m.Groups(2).Value & "', table '" & m.Groups(1).Value & "'; column does not allow nulls. INSERT fails." : Return 515
            m = Regex.Match(msg, "^table ""?(\w+)""? already exists")
            If m.Success Then msg = "There is already an object named '" & m.Groups(1).Value & "' in the database." : Return 2714
            m = Regex.Match(msg, "^no such function: (\w+)")
            If m.Success Then msg = "'" & m.Groups(1).Value & "' is not a recognized built-in function name." : Return 195
            If msg.Contains("syntax error") Then msg = "Incorrect syntax (" & msg & ")." : Return 102
            If msg.Contains("FOREIGN KEY") OrElse msg.Contains("CHECK constraint") Then Return 547
            Return 50000
        End Function

        ' ================================================================== statements

        Private Function NewRewriter() As Rewriter
            Return New Rewriter() With {.Supplied = _prms, .TextColumn = AddressOf IsTextColumn, .Session = Me}
        End Function

        Private Sub RunStatement(t As List(Of Tok))
            If t.Count = 0 Then Return
            Dim first = t(0)
            If first.Kind <> TK.Word Then
                If first.IsSym("(") Then RunSql(t, &HC1) : Return
                Throw New StubError(102, "Incorrect syntax near '" & first.ToString() & "'.")
            End If
            Select Case first.Text.ToLowerInvariant()
                Case "set" : RunSet(t)
                ' These statements are accepted without effect: PRINT sends no message, WAITFOR
                ' does not wait and USE does not change the database. GRANT, REVOKE, DENY, DBCC
                ' and CHECKPOINT also do nothing, unlike SQL Server.
                Case "use", "print", "go", "waitfor", "dbcc", "checkpoint", "grant", "revoke", "deny", "raiserror"
                    ' RAISERROR always fails with number 50000 and severity 16 and ends the batch,
                    ' ignoring its own message, severity and arguments. In SQL Server a severity
                    ' of 10 or less only sends an informational message.
                    If first.Is_("raiserror") Then Throw New StubError(50000, "RAISERROR: " & Render(t))
                    Done(0, 0, False)
                Case "begin"
                    If t.Count > 1 AndAlso t(1).Is_("tran", "transaction") Then
                        BeginTran()
                        Done(&HD4, 0, False)
                    Else
                        Dim inner = t.GetRange(1, t.Count - 1)
                        If inner.Count > 0 AndAlso inner(inner.Count - 1).Is_("end") Then inner.RemoveAt(inner.Count - 1)
                        RunList(SplitStatements(inner))
                    End If
                Case "commit"
                    CommitTran()
                    Done(&HD5, 0, False)
                Case "rollback"
                    RollbackTran()
                    Done(&HD5, 0, False)
                ' SAVE TRANSACTION sets no savepoint here, and ROLLBACK below ignores any
                ' savepoint name and undoes the whole transaction. SQL Server rolls back only to
                ' the named savepoint.
                Case "save" : Done(0, 0, False)
                Case "if" : RunIf(t)
                Case "exec", "execute" : RunExec(t.GetRange(1, t.Count - 1))
                ' SQL Server supports local variables, but here any DECLARE fails with 50000 and
                ' ends the batch.
                Case "declare" : Throw New StubError(50000, "DECLARE of variables is not supported by the SQLite stand-in (sqlstub).")
                Case "truncate"
                    Dim i = 1
                    If t.Count > 1 AndAlso t(1).Is_("table") Then i = 2
                    Dim name = ReadName(t, i)
                    ' TRUNCATE runs as a plain DELETE. SQL Server's TRUNCATE TABLE also resets an
                    ' identity column's seed and refuses a table referenced by a foreign key.
                    Exec("DELETE FROM " & Quote(name))
                    Done(0, 0, False)
                Case "create" : RunCreate(t)
                Case "drop" : RunDrop(t)
                Case "alter" : RunAlter(t)
                Case "select"
                    Dim into = FindTop(t, 1, "into")
                    If into > 0 Then RunSelectInto(t, into) Else RunSql(t, &HC1)
                Case "with" : RunSql(t, &HC1)
                Case "insert" : RunInsert(t)
                Case "update" : RunUpdate(t)
                Case "delete" : RunDelete(t)
                Case Else
                    ' Other statements go to SQLite after rewriting. T-SQL forms that SQLite does
                    ' not know therefore fail with a SQLite error mapped through MapSqliteError,
                    ' instead of running as they would in SQL Server.
                    If first.Text.StartsWith("sp_", StringComparison.OrdinalIgnoreCase) Then RunExec(t) Else RunSql(t, 0)
            End Select
        End Sub

        Private Sub RunSet(t As List(Of Tok))
            If t.Count >= 3 AndAlso t(1).Is_("nocount") Then NoCount = t(2).Is_("on")
            ' Assigning a variable with SET always fails here, though SQL Server performs it. SET
            ' options other than NOCOUNT are accepted and ignored.
            If t.Count > 1 AndAlso t(1).Kind = TK.Param Then Throw New StubError(50000, "SET of variables is not supported by the SQLite stand-in (sqlstub).")
            Done(0, 0, False)
        End Sub

        ' ------------------------------------------------------------------ transactions

        Public Sub BeginTran()
            ' A nested BEGIN TRAN does nothing here, and the first COMMIT ends the whole
            ' transaction. SQL Server counts nesting in @@TRANCOUNT and commits only when the
            ' outermost COMMIT brings it to zero.
            If Not InTran Then
                Exec("BEGIN")
                InTran = True
                TxnId += 1
            End If
        End Sub
        Public Sub CommitTran()
            If Not InTran Then Throw New StubError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
            Exec("COMMIT")
            InTran = False
        End Sub
        Public Sub RollbackTran()
            If Not InTran Then Throw New StubError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
            Exec("ROLLBACK")
            InTran = False
        End Sub

        ' ------------------------------------------------------------------ IF / EXEC

        Private Shared ReadOnly BodyStarters As String() = {"select", "insert", "update", "delete", "drop", "create", "alter", "truncate", "exec", "execute", "begin", "set", "print", "return", "declare", "raiserror", "if"}

        Private Sub RunIf(t As List(Of Tok))
            Dim bodyAt = FindTop(t, 1, BodyStarters)
            ' "exists (select ...)" keeps its select inside parentheses, so the first top-level starter is the body
            If bodyAt < 0 Then Throw New StubError(102, "Incorrect syntax near 'IF'.")
            Dim cond = NewRewriter().Rewrite(t.GetRange(1, bodyAt - 1))
            Dim truth = Convert.ToInt64(ScalarWithParams("SELECT CASE WHEN " & cond & " THEN 1 ELSE 0 END")) = 1
            Dim rest = t.GetRange(bodyAt, t.Count - bodyAt)
            ' then-branch: a BEGIN...END block or one statement, up to a top-level ELSE
            Dim elseAt = -1, d = 0, blk = 0
            For j = 0 To rest.Count - 1
                If rest(j).IsSym("(") Then d += 1
                If rest(j).IsSym(")") Then d -= 1
                If rest(j).Is_("begin") AndAlso Not (j + 1 < rest.Count AndAlso rest(j + 1).Is_("tran", "transaction")) Then blk += 1
                If rest(j).Is_("case") Then blk += 1
                If rest(j).Is_("end") Then blk -= 1
                If d = 0 AndAlso blk = 0 AndAlso rest(j).Is_("else") Then elseAt = j : Exit For
            Next
            Dim branch As List(Of Tok)
            If truth Then
                branch = If(elseAt >= 0, rest.GetRange(0, elseAt), rest)
            ElseIf elseAt >= 0 Then
                branch = rest.GetRange(elseAt + 1, rest.Count - elseAt - 1)
            Else
                branch = New List(Of Tok)
            End If
            If branch.Count = 0 Then Done(0, 0, False) Else RunList(SplitStatements(branch))
        End Sub

        Private Function ScalarWithParams(sql As String) As Object
            Dim rw = NewRewriter()
            Using c = Conn.CreateCommand()
                c.CommandText = sql
                Return c.ExecuteScalar()
            End Using
        End Function

        Private Sub RunExec(t As List(Of Tok))
            If t.Count = 0 Then Throw New StubError(102, "Incorrect syntax near 'EXEC'.")
            Dim i = 0
            If t(0).Kind = TK.Param AndAlso i + 1 < t.Count AndAlso t(1).IsSym("=") Then i = 2     ' exec @rc = proc
            Dim name = ReadName(t, i).ToLowerInvariant()
            Dim args As New List(Of String)
            While i < t.Count
                If t(i).IsSym(",") Then i += 1 : Continue While
                If t(i).Kind = TK.Param AndAlso i + 1 < t.Count AndAlso t(i + 1).IsSym("=") Then i += 2 : Continue While
                args.Add(If(t(i).Kind = TK.Param AndAlso _prms IsNot Nothing AndAlso _prms.ContainsKey(t(i).Text.ToLowerInvariant()), ToText(_prms(t(i).Text.ToLowerInvariant())), t(i).Text))
                i += 1
                While i < t.Count AndAlso t(i).IsSym(".") AndAlso i + 1 < t.Count
                    args(args.Count - 1) = t(i + 1).Text : i += 2
                End While
            End While
            RunProc(name, args)
        End Sub

        ''' <summary>Named procedures the stand-in knows (answered from the database).</summary>
        Public Sub RunProc(name As String, args As List(Of String))
            ' Only sp_helpindex and sp_executesql are known here. Any other procedure fails with
            ' 2812, including the many system procedures SQL Server provides.
            Select Case name
                Case "sp_helpindex" : HelpIndex(If(args.Count > 0, args(0), ""))
                Case "sp_executesql"
                    If args.Count = 0 Then Throw New StubError(102, "sp_executesql needs a statement.")
                    ' Only the statement text is used, and the parameter definition and values
                    ' passed to sp_executesql are dropped. SQL Server binds them to the
                    ' statement's parameters.
                    RunList(SplitStatements(Tokenize(args(0))))
                Case Else
                    Throw New StubError(2812, "Could not find stored procedure '" & name & "'.")
            End Select
        End Sub

        ''' <summary>sp_helpindex: index_name, index_description, index_keys from the table's real keys.</summary>
        Private Sub HelpIndex(objName As String)
            Dim tbl = objName
            Dim p = tbl.LastIndexOf("."c)
            If p >= 0 Then tbl = tbl.Substring(p + 1)
            tbl = tbl.Trim("["c, "]"c, """"c, " "c)
            Dim real = Scalar("SELECT name FROM sqlite_master WHERE type='table' AND name=@a1 COLLATE NOCASE", tbl)
            If Conv.IsNull(real) Then Throw New StubError(15009, "The object '" & objName & "' does not exist in database '" & DbName & "' or is invalid for this operation.")
            tbl = CStr(real)
            Dim rows As New List(Of Object())
            ' primary key from the table's columns
            Dim pk As New SortedDictionary(Of Integer, String)
            Using c = Conn.CreateCommand()
                c.CommandText = "PRAGMA table_info(" & Quote(tbl) & ")"
                Using r = c.ExecuteReader()
                    While r.Read()
                        Dim k = Convert.ToInt32(r("pk"))
                        If k > 0 Then pk(k) = CStr(r("name"))
                    End While
                End Using
            End Using
            If pk.Count > 0 Then
                Dim ddl = CStr(Scalar("SELECT sql FROM sqlite_master WHERE type='table' AND name=@a1", tbl))
                Dim m = Regex.Match(ddl, "constraint\s+[\[""]?(\w+)[\]""]?\s+primary\s+key", RegexOptions.IgnoreCase)
                ' The primary key is always described as clustered, and every index as located on
                ' PRIMARY. In SQL Server a primary key can be nonclustered and indexes can sit on
                ' other filegroups.
                rows.Add({If(m.Success, m.Groups(1).Value, "PK__" & tbl), "clustered, unique, primary key located on PRIMARY", String.Join(", ", pk.Values)})
            End If
            Dim idx As New List(Of Object())
            Using c = Conn.CreateCommand()
                c.CommandText = "PRAGMA index_list(" & Quote(tbl) & ")"
                Using r = c.ExecuteReader()
                    While r.Read()
                        idx.Add({CStr(r("name")), Convert.ToInt32(r("unique")), CStr(r("origin"))})
                    End While
                End Using
            End Using
            idx.Reverse()   ' index_list lists the newest first
            Dim useq = 0
            For Each ix In idx
                Dim iname = CStr(ix(0)), uniq = CInt(ix(1)) = 1, origin = CStr(ix(2))
                If origin = "pk" Then Continue For
                Dim keys As New List(Of String)
                Using c = Conn.CreateCommand()
                    c.CommandText = "PRAGMA index_xinfo(" & Quote(iname) & ")"
                    Using r = c.ExecuteReader()
                        While r.Read()
                            If Convert.ToInt32(r("key")) = 1 AndAlso Not Conv.IsNull(r("name")) Then keys.Add(CStr(r("name")) & If(Convert.ToInt32(r("desc")) = 1, "(-)", ""))
                        End While
                    End Using
                End Using
                Dim shown = iname
                If shown.StartsWith(tbl & "__", StringComparison.OrdinalIgnoreCase) Then shown = shown.Substring(tbl.Length + 2)
                If origin = "u" Then useq += 1 : shown = "UQ__" & tbl & "__" & useq.ToString()
                Dim desc = "nonclustered" & If(uniq, ", unique", "") & If(origin = "u", ", unique key", "") & " located on PRIMARY"
                rows.Add({shown, desc, String.Join(", ", keys)})
            Next
            If rows.Count = 0 Then
                _out.Message(&HAB, 15472, 1, 10, "The object '" & objName & "' does not have any indexes, or you do not have permissions.", ServerName)
                Done(0, 0, False)
                Return
            End If
            Dim names = New List(Of String) From {"index_name", "index_description", "index_keys"}
            Dim types = New List(Of ColType) From {New ColType(WireKind.NVarChar, 128), New ColType(WireKind.NVarChar, 210), New ColType(WireKind.NVarChar, 2126)}
            WriteRows(names, types, rows)
            Done(&HC1, rows.Count, True)
        End Sub

        ' ------------------------------------------------------------------ DDL

        Private Sub RunCreate(t As List(Of Tok))
            Dim i = 1
            While i < t.Count AndAlso t(i).Is_("unique", "clustered", "nonclustered") : i += 1 : End While
            If i >= t.Count Then Throw New StubError(102, "Incorrect syntax near 'CREATE'.")
            If t(i).Is_("table") Then
                Exec(Ddl.CreateTable(t))
                AfterDdl()
                Done(0, 0, False)
            ElseIf t(i).Is_("index") Then
                Exec(Ddl.CreateIndex(t))
                Done(0, 0, False)
            ElseIf t(i).Is_("view") Then
                Dim j = i + 1
                Dim name = ReadName(t, j)
                If Not t(j).Is_("as") Then Throw New StubError(102, "Incorrect syntax near 'VIEW'.")
                Exec("CREATE VIEW " & Quote(name) & " AS " & NewRewriter().Rewrite(t.GetRange(j + 1, t.Count - j - 1)))
                AfterDdl()
                Done(0, 0, False)
            Else
                ' Only TABLE, INDEX and VIEW can be created here. SQL Server's CREATE PROCEDURE,
                ' FUNCTION, TRIGGER and other forms fail with 50000.
                Throw New StubError(50000, "CREATE " & t(i).Text.ToUpperInvariant() & " is not supported by the SQLite stand-in (sqlstub).")
            End If
        End Sub

        Private Sub RunDrop(t As List(Of Tok))
            If t.Count < 3 Then Throw New StubError(102, "Incorrect syntax near 'DROP'.")
            Dim kind = t(1).Text.ToLowerInvariant()
            Dim i = 2
            Dim ifExists = False
            If t(i).Is_("if") AndAlso i + 1 < t.Count AndAlso t(i + 1).Is_("exists") Then ifExists = True : i += 2
            Select Case kind
                Case "table", "view"
                    Do
                        Dim name = ReadName(t, i)
                        If Not ifExists AndAlso Conv.IsNull(Scalar("SELECT name FROM sqlite_master WHERE type=@a1 AND name=@a2 COLLATE NOCASE", kind, name)) Then
                            Throw New StubError(3701, "Cannot drop the " & kind & " '" & name & "', because it does not exist or you do not have permission.")
                        End If
                        Exec("DROP " & kind.ToUpperInvariant() & " IF EXISTS " & Quote(name))
                        If i < t.Count AndAlso t(i).IsSym(",") Then i += 1 Else Exit Do
                    Loop
                    AfterDdl()
                Case "index"
                    ' drop index t.ix | drop index ix on t
                    Dim a = t(i).Text
                    Dim tbl As String, ix As String
                    If i + 2 < t.Count AndAlso t(i + 1).IsSym(".") Then
                        tbl = a : ix = t(i + 2).Text
                    ElseIf i + 2 < t.Count AndAlso t(i + 1).Is_("on") Then
                        ix = a : Dim j = i + 2 : tbl = ReadName(t, j)
                    Else
                        Throw New StubError(159, "For DROP INDEX, you must give both the table and the index name.")
                    End If
                    Exec("DROP INDEX " & If(ifExists, "IF EXISTS ", "") & Quote(tbl & "__" & ix))
                Case Else
                    Throw New StubError(50000, "DROP " & kind.ToUpperInvariant() & " is not supported by the SQLite stand-in (sqlstub).")
            End Select
            Done(0, 0, False)
        End Sub

        Private Sub RunAlter(t As List(Of Tok))
            If t.Count < 4 OrElse Not t(1).Is_("table") Then Throw New StubError(50000, "Only ALTER TABLE is supported by the SQLite stand-in (sqlstub).")
            Dim i = 2
            Dim tbl = ReadName(t, i)
            If i >= t.Count Then Throw New StubError(102, "Incorrect syntax near '" & tbl & "'.")
            If t(i).Is_("with") AndAlso i + 1 < t.Count AndAlso t(i + 1).Is_("check", "nocheck") Then i += 2
            ' CHECK or NOCHECK CONSTRAINT is accepted with no effect, whereas SQL Server enables
            ' or disables checking of the named constraints.
            If t(i).Is_("check", "nocheck") Then Done(0, 0, False) : Return        ' (no)check constraint x: SQLite keeps none
            If t(i).Is_("add") AndAlso i + 1 < t.Count AndAlso t(i + 1).Is_("constraint", "primary", "foreign", "check", "unique", "default") Then
                ' FOREIGN KEY and CHECK constraints added this way are accepted but neither stored
                ' nor enforced, unlike in SQL Server.
                AlterAddConstraint(tbl, t, i + 1)
                AfterDdl()
                Done(0, 0, False)
                Return
            End If
            If t(i).Is_("add") Then
                i += 1
                If i < t.Count AndAlso t(i).Is_("column") Then i += 1
                ' add c1 type, c2 type ...
                Dim d = 0, start = i
                For j = i To t.Count
                    If j < t.Count AndAlso t(j).IsSym("(") Then d += 1
                    If j < t.Count AndAlso t(j).IsSym(")") Then d -= 1
                    If j = t.Count OrElse (d = 0 AndAlso t(j).IsSym(",")) Then
                        Dim col = t.GetRange(start, j - start)
                        If col.Count > 0 AndAlso col(0).Is_("constraint", "primary", "unique", "foreign", "check") Then
                            Throw New StubError(50000, "ALTER TABLE ADD CONSTRAINT is not supported by the SQLite stand-in (sqlstub).")
                        End If
                        Exec("ALTER TABLE " & Quote(tbl) & " ADD COLUMN " & Ddl.ColumnDef(col))
                        start = j + 1
                    End If
                Next
            ElseIf t(i).Is_("alter") AndAlso i + 2 < t.Count AndAlso t(i + 1).Is_("column") Then
                Dim colName = t(i + 2).Text
                Dim def = Ddl.ColumnDef(t.GetRange(i + 2, t.Count - i - 2))
                RebuildWithColumn(tbl, colName, def)
            ElseIf t(i).Is_("drop") Then
                i += 1
                If i < t.Count AndAlso t(i).Is_("column") Then i += 1
                Do
                    Exec("ALTER TABLE " & Quote(tbl) & " DROP COLUMN " & Quote(t(i).Text))
                    i += 1
                    If i < t.Count AndAlso t(i).IsSym(",") Then i += 1 Else Exit Do
                Loop
            Else
                Throw New StubError(50000, "This ALTER TABLE form is not supported by the SQLite stand-in (sqlstub).")
            End If
            AfterDdl()
            Done(0, 0, False)
        End Sub

        ''' <summary>ALTER COLUMN: rebuilds the table with the new column definition, keeping rows and indexes.</summary>
        Private Sub AlterAddConstraint(tbl As String, t As List(Of Tok), i As Integer)
            If t(i).Is_("constraint") Then i += 2
            While i < t.Count AndAlso t(i).Is_("clustered", "nonclustered") : i += 1 : End While
            If t(i).Is_("default") Then
                ' default (value) for column
                Dim forAt = FindTop(t, i + 1, "for")
                If forAt < 0 OrElse forAt + 1 >= t.Count Then Throw New StubError(102, "Incorrect syntax near 'DEFAULT'.")
                Dim value = New Rewriter() With {.Session = Me}.Rewrite(t.GetRange(i + 1, forAt - i - 1))
                RebuildWithColumn(tbl, t(forAt + 1).Text, Nothing, value)
            ElseIf t(i).Is_("primary") Then
                Dim open = i + 2
                While open < t.Count AndAlso Not t(open).IsSym("(") : open += 1 : End While
                Dim close = MatchParen(t, open)
                Dim cols As New List(Of String)
                For j = open + 1 To close - 1
                    If t(j).IsName AndAlso Not t(j).Is_("asc", "desc") Then cols.Add(t(j).Text)
                Next
                RebuildWithColumn(tbl, Nothing, Nothing, Nothing, cols)
            ElseIf t(i).Is_("unique") Then
                Dim open = i + 1
                While open < t.Count AndAlso Not t(open).IsSym("(") : open += 1 : End While
                Dim close = MatchParen(t, open)
                Exec("CREATE UNIQUE INDEX " & Quote(tbl & "__" & If(t(i - 1).IsName AndAlso i >= 2 AndAlso t(i - 2).Is_("constraint"), t(i - 1).Text, "uq" & Spid.ToString())) & " ON " & Quote(tbl) & " " & Render(t.GetRange(open, close - open + 1)))
            End If
            ' foreign key and check constraints: SQLite cannot add them to a table, and the stand-in does not need them
        End Sub

        Private Sub RebuildWithColumn(tbl As String, colName As String, newDef As String, Optional newDefault As String = Nothing, Optional newPk As List(Of String) = Nothing)
            Dim cols As New List(Of String), names As New List(Of String), pk As New SortedDictionary(Of Integer, String)
            Dim found = False
            Using c = Conn.CreateCommand()
                c.CommandText = "PRAGMA table_info(" & Quote(tbl) & ")"
                Using r = c.ExecuteReader()
                    While r.Read()
                        Dim n = CStr(r("name"))
                        names.Add(Quote(n))
                        If Convert.ToInt32(r("pk")) > 0 Then pk(Convert.ToInt32(r("pk"))) = Quote(n)
                        Dim isCol = colName IsNot Nothing AndAlso String.Equals(n, colName, StringComparison.OrdinalIgnoreCase)
                        If isCol Then found = True
                        If isCol AndAlso newDef IsNot Nothing Then
                            cols.Add(newDef)
                        Else
                            Dim ty = CStr(r("type"))
                            Dim def = Quote(n) & " " & ty & If(Ddl.IsTextType(ty), " COLLATE TSQL", "")
                            If Convert.ToInt32(r("notnull")) = 1 Then def &= " NOT NULL"
                            If isCol AndAlso newDefault IsNot Nothing Then
                                def &= " DEFAULT (" & newDefault & ")"
                            ElseIf Not Conv.IsNull(r("dflt_value")) Then
                                def &= " DEFAULT (" & CStr(r("dflt_value")) & ")"
                            End If
                            cols.Add(def)
                        End If
                    End While
                End Using
            End Using
            If colName IsNot Nothing AndAlso Not found Then Throw New StubError(4924, "ALTER TABLE failed because column '" & colName & "' does not exist in table '" & tbl & "'.")
            If newPk IsNot Nothing Then
                cols.Add("PRIMARY KEY (" & String.Join(", ", newPk.Select(Function(x) Quote(x))) & ")")
            ElseIf pk.Count > 0 Then
                cols.Add("PRIMARY KEY (" & String.Join(", ", pk.Values) & ")")
            End If
            Dim indexes As New List(Of String)
            Using c = Conn.CreateCommand()
                c.CommandText = "SELECT sql FROM sqlite_master WHERE type='index' AND tbl_name=@a1 AND sql IS NOT NULL"
                c.Parameters.Add(New SqliteParameter("@a1", tbl))
                Using r = c.ExecuteReader()
                    While r.Read() : indexes.Add(CStr(r(0))) : End While
                End Using
            End Using
            Dim tmp = "tsql_rebuild_" & tbl
            Dim own = Not InTran
            If own Then Exec("BEGIN")
            Try
                Exec("CREATE TABLE " & Quote(tmp) & " (" & String.Join(", ", cols) & ")")
                Exec("INSERT INTO " & Quote(tmp) & " (" & String.Join(", ", names) & ") SELECT " & String.Join(", ", names) & " FROM " & Quote(tbl))
                Exec("DROP TABLE " & Quote(tbl))
                Exec("ALTER TABLE " & Quote(tmp) & " RENAME TO " & Quote(tbl))
                For Each ix In indexes : Exec(ix) : Next
                If own Then Exec("COMMIT")
            Catch
                If own Then Exec("ROLLBACK")
                Throw
            End Try
        End Sub

        ''' <summary>After CREATE/DROP/ALTER: creation dates for sysobjects, and the character-column cache.</summary>
        Private Sub AfterDdl()
            Exec("INSERT OR IGNORE INTO tsql_objects (name, crdate) SELECT name, " & NowSql & " FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%'")
            Exec("DELETE FROM tsql_objects WHERE name NOT IN (SELECT name FROM sqlite_master WHERE type IN ('table','view'))")
            _textCols = Nothing
        End Sub

        ''' <summary>True when every table that has a column of this name declares it as a character type.</summary>
        Private Function IsTextColumn(name As String) As Boolean
            If _textCols Is Nothing Then
                Dim d As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
                Dim tables As New List(Of String)
                Using c = Conn.CreateCommand()
                    c.CommandText = "SELECT name FROM sqlite_master WHERE type='table'"
                    Using r = c.ExecuteReader()
                        While r.Read() : tables.Add(CStr(r(0))) : End While
                    End Using
                End Using
                For Each tb In tables
                    Using c = Conn.CreateCommand()
                        c.CommandText = "PRAGMA table_info(" & Quote(tb) & ")"
                        Using r = c.ExecuteReader()
                            While r.Read()
                                Dim n = CStr(r("name")), isText = Ddl.IsTextType(CStr(r("type")))
                                Dim prev As Boolean
                                d(n) = If(d.TryGetValue(n, prev), prev AndAlso isText, isText)
                            End While
                        End Using
                    End Using
                Next
                _textCols = d
            End If
            Dim v As Boolean
            Return _textCols.TryGetValue(name, v) AndAlso v
        End Function

        ' ------------------------------------------------------------------ DML

        Private Sub RunInsert(t As List(Of Tok))
            t = New List(Of Tok)(t)
            If t.Count > 1 AndAlso Not t(1).Is_("into") Then t.Insert(1, Word("into"))
            RunSql(t, &HC3)
        End Sub

        ''' <summary>delete [top (n)] [from] t [from ...] [where ...]</summary>
        Private Sub RunDelete(t As List(Of Tok))
            Dim i = 1
            Dim limit As List(Of Tok) = Nothing
            ReadTop(t, i, limit)
            If i < t.Count AndAlso t(i).Is_("from") Then i += 1
            Dim target = ReadName(t, i)
            Dim alias_ As String = Nothing
            If i < t.Count AndAlso t(i).IsName AndAlso Not t(i).Is_("where", "from", "option") Then alias_ = t(i).Text : i += 1
            Dim rest = t.GetRange(i, t.Count - i)
            Dim rw = NewRewriter()
            Dim sql As String
            If rest.Count > 0 AndAlso rest(0).Is_("from") Then
                ' delete X from <tables> where ... : delete the rows of X the join picks
                Dim realTable = target
                Dim ref = FromTableFor(rest, target)
                If ref IsNot Nothing Then realTable = ref
                sql = "DELETE FROM " & Quote(realTable) & " WHERE rowid IN (SELECT " & Quote(target) & ".rowid " & rw.Rewrite(rest) & If(limit IsNot Nothing, " LIMIT " & rw.Rewrite(limit), "") & ")"
            Else
                Dim where = rw.Rewrite(rest)
                If limit IsNot Nothing Then
                    Dim a = If(alias_, target)
                    sql = "DELETE FROM " & Quote(target) & " WHERE rowid IN (SELECT rowid FROM " & Quote(target) & If(alias_ IsNot Nothing, " AS " & Quote(alias_), "") & " " & where & " LIMIT " & rw.Rewrite(limit) & ")"
                Else
                    sql = "DELETE FROM " & Quote(target) & If(alias_ IsNot Nothing, " AS " & Quote(alias_), "") & " " & where
                End If
            End If
            RunRendered(sql, rw, &HC4)
        End Sub

        ''' <summary>update [top (n)] x set ... [from ...] [where ...]</summary>
        Private Sub RunUpdate(t As List(Of Tok))
            Dim i = 1
            Dim limit As List(Of Tok) = Nothing
            ReadTop(t, i, limit)
            Dim target = ReadName(t, i)
            If i >= t.Count OrElse Not t(i).Is_("set") Then Throw New StubError(102, "Incorrect syntax near '" & target & "'.")
            Dim fromAt = FindTop(t, i, "from")
            Dim whereAt = FindTop(t, i, "where")
            Dim rw = NewRewriter()
            Dim setEnd = If(fromAt > 0, fromAt, If(whereAt > 0, whereAt, t.Count))
            Dim setToks = StripSetQualifiers(t.GetRange(i + 1, setEnd - i - 1))
            Dim sql As String
            If fromAt > 0 Then
                Dim fromToks = t.GetRange(fromAt, If(whereAt > fromAt, whereAt, t.Count) - fromAt)
                Dim whereToks = If(whereAt > fromAt, t.GetRange(whereAt + 1, t.Count - whereAt - 1), New List(Of Tok))
                Dim at = -1, nameLen = 0, hasAlias = False
                Dim realTable = FromTableFor(fromToks, target, at, nameLen, hasAlias)
                If realTable Is Nothing Then
                    ' target not in FROM: SQLite's UPDATE ... FROM has the same meaning
                    sql = "UPDATE " & Quote(target) & " SET " & rw.Rewrite(setToks) & " " & rw.Rewrite(fromToks) & If(whereToks.Count > 0, " WHERE " & rw.Rewrite(whereToks), "")
                Else
                    ' target is a table (or alias) of FROM: its reference there becomes a subquery that carries
                    ' the rowid, and the updated row is matched by it
                    Dim sub_ = "(SELECT rowid AS tsql_rid, * FROM " & Quote(realTable) & ")" & If(hasAlias, "", " AS " & Quote(target))
                    fromToks = New List(Of Tok)(fromToks)
                    fromToks.RemoveRange(at, nameLen)
                    fromToks.Insert(at, RawTok(sub_))
                    Dim cond = "tsql_u.rowid = " & Quote(target) & ".tsql_rid"
                    If whereToks.Count > 0 Then cond &= " AND (" & rw.Rewrite(whereToks) & ")"
                    If limit IsNot Nothing Then cond &= " AND tsql_u.rowid IN (SELECT " & Quote(target) & ".tsql_rid " & rw.Rewrite(fromToks) & If(whereToks.Count > 0, " WHERE " & rw.Rewrite(whereToks), "") & " LIMIT " & rw.Rewrite(limit) & ")"
                    sql = "UPDATE " & Quote(realTable) & " AS tsql_u SET " & rw.Rewrite(setToks) & " " & rw.Rewrite(fromToks) & " WHERE " & cond
                End If
            Else
                Dim whereSql = If(whereAt > 0, " WHERE " & rw.Rewrite(t.GetRange(whereAt + 1, t.Count - whereAt - 1)), "")
                If limit IsNot Nothing Then
                    sql = "UPDATE " & Quote(target) & " SET " & rw.Rewrite(setToks) & " WHERE rowid IN (SELECT rowid FROM " & Quote(target) & whereSql & " LIMIT " & rw.Rewrite(limit) & ")"
                Else
                    sql = "UPDATE " & Quote(target) & " SET " & rw.Rewrite(setToks) & whereSql
                End If
            End If
            RunRendered(sql, rw, &HC5)
        End Sub

        Private Shared Sub ReadTop(t As List(Of Tok), ByRef i As Integer, ByRef limit As List(Of Tok))
            If i < t.Count AndAlso t(i).Is_("top") Then
                If t(i + 1).IsSym("(") Then
                    Dim c = MatchParen(t, i + 1)
                    limit = t.GetRange(i + 1, c - i)
                    i = c + 1
                Else
                    limit = New List(Of Tok) From {t(i + 1)}
                    i += 2
                End If
                ' PERCENT is skipped and the TOP value is used as a row count. So TOP (10) PERCENT
                ' touches at most 10 rows, not ten percent of them as in SQL Server.
                If i < t.Count AndAlso t(i).Is_("percent") Then i += 1
            End If
        End Sub

        ''' <summary>In "set a.x = ..., b = ..." the assigned columns lose their qualifier (SQLite wants bare names).</summary>
        Private Shared Function StripSetQualifiers(s As List(Of Tok)) As List(Of Tok)
            Dim r As New List(Of Tok)
            Dim d = 0, atStart = True
            Dim i = 0
            While i < s.Count
                If s(i).IsSym("(") Then d += 1
                If s(i).IsSym(")") Then d -= 1
                If atStart AndAlso d = 0 AndAlso i + 2 < s.Count AndAlso s(i).IsName AndAlso s(i + 1).IsSym(".") AndAlso s(i + 2).IsName Then
                    i += 2
                    Continue While
                End If
                atStart = d = 0 AndAlso s(i).IsSym(",")
                r.Add(s(i))
                i += 1
            End While
            Return r
        End Function

        ''' <summary>The real table behind name X in a FROM list (X as alias or as table name), or Nothing.</summary>
        Private Shared Function FromTableFor(fromToks As List(Of Tok), x As String) As String
            Dim at = -1, len = 0, hasAlias = False
            Return FromTableFor(fromToks, x, at, len, hasAlias)
        End Function

        Private Shared Function FromTableFor(fromToks As List(Of Tok), x As String, ByRef at As Integer, ByRef nameLen As Integer, ByRef hasAlias As Boolean) As String
            Dim d = 0
            For j = 0 To fromToks.Count - 1
                If fromToks(j).IsSym("(") Then d += 1
                If fromToks(j).IsSym(")") Then d -= 1
                If d <> 0 Then Continue For
                If fromToks(j).Is_("from", "join", "apply") OrElse fromToks(j).IsSym(",") Then
                    Dim k = j + 1
                    If k >= fromToks.Count OrElse Not fromToks(k).IsName Then Continue For
                    Dim tbl = ReadName(fromToks, k)
                    Dim nameEnd = k
                    Dim al As String = Nothing
                    If k < fromToks.Count AndAlso fromToks(k).Is_("as") Then k += 1
                    If k < fromToks.Count AndAlso fromToks(k).IsName AndAlso Not fromToks(k).Is_(NotAliasWords) Then al = fromToks(k).Text
                    If (al IsNot Nothing AndAlso String.Equals(al, x, StringComparison.OrdinalIgnoreCase)) OrElse
                       (al Is Nothing AndAlso String.Equals(tbl, x, StringComparison.OrdinalIgnoreCase)) Then
                        at = j + 1 : nameLen = nameEnd - j - 1 : hasAlias = al IsNot Nothing
                        Return tbl
                    End If
                End If
            Next
            Return Nothing
        End Function

        Private Shared ReadOnly NotAliasWords As String() = {"on", "where", "join", "left", "right", "inner", "outer", "full", "cross", "group", "order", "having", "union", "with", "option", "set"}

        ''' <summary>select ... into t from ...: creates t with the selected columns' SQL types, then fills it.</summary>
        Private Sub RunSelectInto(t As List(Of Tok), intoAt As Integer)
            Dim j = intoAt + 1
            Dim target = ReadName(t, j)
            Dim sel = New List(Of Tok)(t)
            sel.RemoveRange(intoAt, j - intoAt)
            Dim rw = NewRewriter()
            Dim sql = rw.Rewrite(sel)
            If Not Conv.IsNull(Scalar("SELECT name FROM sqlite_master WHERE name=@a1 COLLATE NOCASE", target)) Then
                Throw New StubError(2714, "There is already an object named '" & target & "' in the database.")
            End If
            Dim cols As New List(Of String)
            Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Using c = PrepareCommand(sql, rw)
                Using r = c.ExecuteReader()
                    Dim hasRow = r.Read()
                    For k = 0 To r.FieldCount - 1
                        Dim n = r.GetName(k)
                        ' Column names containing characters other than letters, digits, _, @, #,
                        ' $ and space are refused here. SQL Server accepts any delimited
                        ' identifier as a SELECT INTO column name.
                        If Not IsPlainName(n) Then Throw New StubError(1038, "An object or column name is missing or empty. For SELECT INTO statements, verify each column has a name.")
                        If Not seen.Add(n) Then Throw New StubError(2705, "Column names in each table must be unique. Column name '" & n & "' in table '" & target & "' is specified more than once.")
                        Dim decl = r.GetDataTypeName(k)
                        If String.IsNullOrEmpty(decl) AndAlso hasRow Then decl = SqlTypeOfValue(GetVal(r, k))
                        If decl Is Nothing Then decl = ""
                        cols.Add(Quote(n) & " " & decl & If(Ddl.IsTextType(decl), " COLLATE TSQL", ""))
                    Next
                End Using
            End Using
            Exec("CREATE TABLE " & Quote(target) & " (" & String.Join(", ", cols) & ")")
            AfterDdl()
            Using c = PrepareCommand("INSERT INTO " & Quote(target) & " " & sql, rw)
                Dim n = c.ExecuteNonQuery()
                Done(&HC1, n, True)
            End Using
        End Sub

        Private Shared Function SqlTypeOfValue(v As Object) As String
            If TypeOf v Is Long OrElse TypeOf v Is Integer Then
                Dim l = Convert.ToInt64(v)
                Return If(l > Integer.MaxValue OrElse l < Integer.MinValue, "bigint", "int")
            End If
            If TypeOf v Is Double Then Return "float"
            If TypeOf v Is Byte() Then Return "varbinary(2147483647)"
            If TypeOf v Is String Then Return If(IsoDateRx.IsMatch(CStr(v)), "datetime", "nvarchar(4000)")
            Return Nothing
        End Function

        Private Shared Function IsPlainName(n As String) As Boolean
            If String.IsNullOrEmpty(n) Then Return False
            For Each ch In n
                If Not (Char.IsLetterOrDigit(ch) OrElse ch = "_"c OrElse ch = "@"c OrElse ch = "#"c OrElse ch = "$"c OrElse ch = " "c) Then Return False
            Next
            Return True
        End Function

        ' ------------------------------------------------------------------ running SQL

        Private Sub RunSql(t As List(Of Tok), curCmd As Integer)
            Dim rw = NewRewriter()
            RunRendered(rw.Rewrite(t), rw, curCmd)
        End Sub

        Private Function PrepareCommand(sql As String, rw As Rewriter) As SqliteCommand
            Dim c = Conn.CreateCommand()
            c.CommandText = sql
            For k = 0 To rw.ParamNames.Count - 1
                c.Parameters.Add(New SqliteParameter("@p" & (k + 1).ToString(), ToSqliteValue(_prms(rw.ParamNames(k)))))
            Next
            Return c
        End Function

        Private Shared Function ToSqliteValue(v As Object) As Object
            If Conv.IsNull(v) Then Return DBNull.Value
            If TypeOf v Is DateTime Then Return CDate(v).ToString(IsoFormat, Inv)
            If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
            ' Decimal parameters become doubles, so digits beyond a double's precision are rounded
            ' away, unlike SQL Server's exact decimal.
            If TypeOf v Is Decimal Then Return CDbl(CDec(v))
            If TypeOf v Is Single Then Return CDbl(CSng(v))
            If TypeOf v Is Guid Then Return CType(v, Guid).ToString().ToUpperInvariant()
            If TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then Return Convert.ToInt64(v)
            Return v
        End Function

        Private Sub RunRendered(sql As String, rw As Rewriter, curCmd As Integer)
            Using c = PrepareCommand(sql, rw)
                Using r = c.ExecuteReader()
                    If r.FieldCount > 0 Then
                        Dim n = WriteResult(r)
                        Done(&HC1, n, True)
                    Else
                        Dim n = r.RecordsAffected
                        Done(curCmd, Math.Max(n, 0), curCmd = &HC3 OrElse curCmd = &HC4 OrElse curCmd = &HC5 OrElse curCmd = &HC1)
                    End If
                End Using
            End Using
        End Sub

        Private Shared Function GetVal(r As SqliteDataReader, i As Integer) As Object
            If r.IsDBNull(i) Then Return DBNull.Value
            Try
                Return r.GetValue(i)
            Catch
            End Try
            Try
                Return r.GetInt64(i)
            Catch
            End Try
            Try
                Return r.GetDouble(i)
            Catch
            End Try
            Try
                Return r.GetString(i)
            Catch
            End Try
            Return DBNull.Value
        End Function

        ''' <summary>Reads a SQLite result set, decides the SQL types of its columns and writes it.</summary>
        Private Function WriteResult(r As SqliteDataReader) As Integer
            Dim n = r.FieldCount
            Dim names As New List(Of String), decls As New List(Of String)
            For i = 0 To n - 1
                Dim nm = r.GetName(i)
                ' Column names with other characters are sent as empty names here, while SQL
                ' Server returns a delimited alias as written.
                names.Add(If(IsPlainName(nm), nm, ""))
                decls.Add(If(r.GetDataTypeName(i), ""))
            Next
            Dim rows As New List(Of Object())
            While r.Read()
                Dim row(n - 1) As Object
                For i = 0 To n - 1 : row(i) = GetVal(r, i) : Next
                rows.Add(row)
            End While
            Dim types As New List(Of ColType)
            For i = 0 To n - 1
                types.Add(TypeMap.Decide(decls(i), rows, i))
            Next
            WriteRows(names, types, rows)
            Return rows.Count
        End Function

        Private Sub WriteRows(names As List(Of String), types As List(Of ColType), rows As List(Of Object()))
            _out.ColMetadata(names, types)
            Dim k = 0
            For Each row In rows
                _out.B(&HD1)
                For i = 0 To names.Count - 1
                    _out.Value(types(i), TypeMap.ToWire(types(i), row(i)))
                Next
                k += 1
                If k Mod 256 = 0 Then _out.FlushFull()
            Next
        End Sub
    End Class

End Namespace
