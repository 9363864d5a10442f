' Stand-in for SQL Server written for this project (TDS on SQLite), not Microsoft's server: T-SQL tokens and their rewriting to SQLite.
Imports System.Text
Imports System.Globalization

Namespace SqlStub

    Public Enum TK
        Word    ' keyword or plain identifier
        Ident   ' [x] or "x"
        Str     ' '...' or N'...' (Text holds the unescaped value)
        Num
        Param   ' @name (also @@name)
        Sym
        Raw     ' already SQLite text
    End Enum

    Public Class Tok
        Public Kind As TK
        Public Text As String
        Public Sub New(k As TK, t As String)
            Kind = k : Text = t
        End Sub
        Public Function Is_(ParamArray words As String()) As Boolean
            If Kind <> TK.Word Then Return False
            For Each w In words
                If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function
        Public Function IsSym(s As String) As Boolean
            Return Kind = TK.Sym AndAlso Text = s
        End Function
        ''' <summary>A name: plain word or bracketed identifier.</summary>
        Public ReadOnly Property IsName As Boolean
            Get
                Return Kind = TK.Word OrElse Kind = TK.Ident
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return Tsql.Render({Me})
        End Function
    End Class

    Public Class StubError
        Inherits Exception
        Public Number As Integer
        Public Sub New(number As Integer, msg As String)
            MyBase.New(msg)
            Me.Number = number
        End Sub
    End Class

    Public Module Tsql
        Public Const IsoFormat As String = "yyyy-MM-dd HH:mm:ss.fff"
        Public Const NowSql As String = "strftime('%Y-%m-%d %H:%M:%f','now','localtime')"

        Friend ReadOnly Hints As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "nolock", "readuncommitted", "readcommitted", "repeatableread", "serializable", "holdlock", "updlock",
            "rowlock", "paglock", "tablock", "tablockx", "xlock", "nowait", "readpast", "index", "forceseek", "noexpand", "fastfirstrow"}

        Private ReadOnly NotAlias As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "on", "where", "join", "left", "right", "inner", "outer", "full", "cross", "group", "order", "having", "union",
            "except", "intersect", "set", "from", "with", "option", "limit", "and", "or", "when", "then", "else", "end", "apply", "as"}

        ' ------------------------------------------------------------------ tokenizer

        Public Function Tokenize(sql As String) As List(Of Tok)
            Dim r As New List(Of Tok)
            Dim i = 0, n = sql.Length
            While i < n
                Dim c = sql(i)
                If Char.IsWhiteSpace(c) Then i += 1 : Continue While
                If c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                    While i < n AndAlso sql(i) <> ControlChars.Lf : i += 1 : End While
                    Continue While
                End If
                If c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                    Dim depth = 0
                    While i < n
                        If sql(i) = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then depth += 1 : i += 2 : Continue While
                        If sql(i) = "*"c AndAlso i + 1 < n AndAlso sql(i + 1) = "/"c Then
                            depth -= 1 : i += 2
                            If depth = 0 Then Exit While
                            Continue While
                        End If
                        i += 1
                    End While
                    Continue While
                End If
                If (c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c Then i += 1 : c = "'"c
                If c = "'"c Then
                    Dim sb As New StringBuilder()
                    i += 1
                    While i < n
                        If sql(i) = "'"c Then
                            If i + 1 < n AndAlso sql(i + 1) = "'"c Then sb.Append("'"c) : i += 2 : Continue While
                            i += 1 : Exit While
                        End If
                        sb.Append(sql(i)) : i += 1
                    End While
                    r.Add(New Tok(TK.Str, sb.ToString()))
                    Continue While
                End If
                If c = "["c OrElse c = """"c Then
                    Dim close = If(c = "["c, "]"c, """"c)
                    Dim sb As New StringBuilder()
                    i += 1
                    While i < n
                        If sql(i) = close Then
                            If i + 1 < n AndAlso sql(i + 1) = close Then sb.Append(close) : i += 2 : Continue While
                            i += 1 : Exit While
                        End If
                        sb.Append(sql(i)) : i += 1
                    End While
                    r.Add(New Tok(TK.Ident, sb.ToString()))
                    Continue While
                End If
                If c = "0"c AndAlso i + 1 < n AndAlso (sql(i + 1) = "x"c OrElse sql(i + 1) = "X"c) Then
                    Dim j = i + 2
                    While j < n AndAlso Uri.IsHexDigit(sql(j)) : j += 1 : End While
                    Dim hex = sql.Substring(i + 2, j - i - 2)
                    If hex.Length Mod 2 = 1 Then hex = "0" & hex
                    r.Add(New Tok(TK.Raw, "x'" & hex & "'"))
                    i = j : Continue While
                End If
                If Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                    Dim j = i
                    While j < n AndAlso (Char.IsDigit(sql(j)) OrElse sql(j) = "."c) : j += 1 : End While
                    If j < n AndAlso (sql(j) = "e"c OrElse sql(j) = "E"c) AndAlso j + 1 < n AndAlso (Char.IsDigit(sql(j + 1)) OrElse ((sql(j + 1) = "+"c OrElse sql(j + 1) = "-"c) AndAlso j + 2 < n AndAlso Char.IsDigit(sql(j + 2)))) Then
                        j += 2
                        While j < n AndAlso Char.IsDigit(sql(j)) : j += 1 : End While
                    End If
                    r.Add(New Tok(TK.Num, sql.Substring(i, j - i)))
                    i = j : Continue While
                End If
                If c = "@"c Then
                    Dim j = i + 1
                    While j < n AndAlso IsWordChar(sql(j)) : j += 1 : End While
                    r.Add(New Tok(TK.Param, sql.Substring(i, j - i)))
                    i = j : Continue While
                End If
                If Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                    Dim j = i + 1
                    While j < n AndAlso IsWordChar(sql(j)) : j += 1 : End While
                    r.Add(New Tok(TK.Word, sql.Substring(i, j - i)))
                    i = j : Continue While
                End If
                If i + 1 < n Then
                    Dim two = sql.Substring(i, 2)
                    If two = "<=" OrElse two = ">=" OrElse two = "<>" OrElse two = "!=" OrElse two = "||" OrElse two = "::" Then
                        r.Add(New Tok(TK.Sym, two)) : i += 2 : Continue While
                    End If
                    If two = "!<" Then r.Add(New Tok(TK.Sym, ">=")) : i += 2 : Continue While
                    If two = "!>" Then r.Add(New Tok(TK.Sym, "<=")) : i += 2 : Continue While
                End If
                r.Add(New Tok(TK.Sym, c.ToString()))
                i += 1
            End While
            Return r
        End Function

        Private Function IsWordChar(c As Char) As Boolean
            Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "$"c OrElse c = "#"c
        End Function

        Public Function Quote(name As String) As String
            Return """" & name.Replace("""", """""") & """"
        End Function

        Public Function Lit(s As String) As String
            Return "'" & s.Replace("'", "''") & "'"
        End Function

        Public Function Render(toks As IEnumerable(Of Tok)) As String
            Dim sb As New StringBuilder()
            Dim prev As Tok = Nothing
            For Each t In toks
                Dim s As String
                Select Case t.Kind
                    Case TK.Ident : s = Quote(t.Text)
                    Case TK.Str : s = Lit(t.Text)
                    Case Else : s = t.Text
                End Select
                Dim glue = prev IsNot Nothing AndAlso (t.IsSym(".") OrElse prev.IsSym(".") OrElse (t.IsSym("(") AndAlso prev.Kind = TK.Word))
                If sb.Length > 0 AndAlso Not glue Then sb.Append(" "c)
                sb.Append(s)
                prev = t
            Next
            Return sb.ToString()
        End Function

        ' ------------------------------------------------------------------ statement splitting

        Private ReadOnly Starters As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "insert", "update", "delete", "drop", "create", "alter", "truncate", "exec", "execute", "declare", "set", "print", "use", "commit", "rollback", "if", "begin", "select"}

        ''' <summary>Splits a batch into statements: on ';' and where a statement keyword starts a new statement.</summary>
        Public Function SplitStatements(toks As List(Of Tok)) As List(Of List(Of Tok))
            Dim res As New List(Of List(Of Tok))
            Dim cur As New List(Of Tok)
            Dim depth = 0, block = 0
            For i = 0 To toks.Count - 1
                Dim t = toks(i)
                If t.IsSym("(") Then depth += 1
                If t.IsSym(")") Then depth -= 1
                If depth = 0 AndAlso block = 0 AndAlso t.IsSym(";") Then
                    If cur.Count > 0 Then res.Add(cur)
                    cur = New List(Of Tok)
                    Continue For
                End If
                If depth = 0 AndAlso block = 0 AndAlso cur.Count > 0 AndAlso t.Kind = TK.Word AndAlso Starters.Contains(t.Text) AndAlso StartsNew(cur, t, If(i + 1 < toks.Count, toks(i + 1), Nothing)) Then
                    res.Add(cur)
                    cur = New List(Of Tok)
                End If
                If t.Is_("begin") AndAlso Not (i + 1 < toks.Count AndAlso toks(i + 1).Is_("tran", "transaction", "distributed")) Then block += 1
                If t.Is_("case") Then block += 1
                If t.Is_("end") AndAlso block > 0 Then block -= 1
                cur.Add(t)
            Next
            If cur.Count > 0 Then res.Add(cur)
            Return res
        End Function

        Private ReadOnly ObjectWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "table", "index", "view", "procedure", "proc", "function", "trigger", "unique", "clustered", "nonclustered", "database", "schema"}

        Private Function StartsNew(cur As List(Of Tok), t As Tok, nxt As Tok) As Boolean
            Dim first = cur(0)
            Dim prev = cur(cur.Count - 1)
            If first.Is_("if", "while", "else") Then Return False
            If prev.Is_("on", "for", "of", "after", "instead", "else", "then", "begin") OrElse prev.IsSym(",") Then Return False
            Dim isDdlWord = t.Is_("create", "alter", "drop")
            If isDdlWord AndAlso Not (nxt IsNot Nothing AndAlso nxt.Kind = TK.Word AndAlso ObjectWords.Contains(nxt.Text)) Then Return False
            If first.Is_("create", "alter") AndAlso t.Is_("select", "with") Then Return False
            If t.Is_("begin") Then Return nxt IsNot Nothing AndAlso nxt.Is_("tran", "transaction")
            If t.Is_("set") AndAlso first.Is_("update") Then Return False
            If t.Is_("select") Then
                If prev.Is_("union", "all", "except", "intersect", "as") Then Return False
                Return first.Is_("select", "update", "delete", "drop", "truncate", "set", "exec", "execute", "use", "commit", "rollback", "print", "begin")
            End If
            Return True
        End Function

        ' ------------------------------------------------------------------ helpers over token lists

        ''' <summary>Index of the matching ')' for the '(' at index i.</summary>
        Public Function MatchParen(t As List(Of Tok), i As Integer) As Integer
            Dim d = 0
            For j = i To t.Count - 1
                If t(j).IsSym("(") Then d += 1
                If t(j).IsSym(")") Then
                    d -= 1
                    If d = 0 Then Return j
                End If
            Next
            Throw New StubError(102, "Incorrect syntax: missing ')'.")
        End Function

        ''' <summary>First index >= start of a word at parenthesis depth 0 (relative to start), or -1.</summary>
        Public Function FindTop(t As List(Of Tok), start As Integer, ParamArray words As String()) As Integer
            Dim d = 0
            For j = start To t.Count - 1
                If t(j).IsSym("(") Then d += 1
                If t(j).IsSym(")") Then d -= 1
                If d < 0 Then Return -1
                If d = 0 AndAlso (t(j).Is_(words) OrElse (t(j).Kind = TK.Sym AndAlso Array.IndexOf(words, t(j).Text) >= 0)) Then Return j
            Next
            Return -1
        End Function

        ''' <summary>Reads a possibly qualified object name at i (db.dbo.x, tempdb..x, [x]) and returns its last part.</summary>
        Public Function ReadName(t As List(Of Tok), ByRef i As Integer) As String
            If i >= t.Count OrElse Not t(i).IsName Then Throw New StubError(102, "Incorrect syntax: object name expected.")
            Dim name = t(i).Text
            i += 1
            While i < t.Count AndAlso t(i).IsSym(".")
                i += 1
                If i < t.Count AndAlso t(i).IsName Then name = t(i).Text : i += 1
            End While
            Return name
        End Function

        Public Function Word(s As String) As Tok
            Return New Tok(TK.Word, s)
        End Function
        Public Function Sym(s As String) As Tok
            Return New Tok(TK.Sym, s)
        End Function
        Public Function RawTok(s As String) As Tok
            Return New Tok(TK.Raw, s)
        End Function
    End Module

    ''' <summary>Rewrites the T-SQL forms the program sends into SQLite.</summary>
    Public Class Rewriter
        Public ReadOnly ParamNames As New List(Of String)      ' supplied parameter for @p1, @p2, ...
        Public Supplied As Dictionary(Of String, Object)       ' sp_executesql parameters (lower-case names)
        Public TextColumn As Func(Of String, Boolean)          ' is this column name a character column everywhere?
        Public Session As SqlSession

        Public Function Rewrite(toks As List(Of Tok)) As String
            Return Render(RewriteToks(toks))
        End Function

        Public Function RewriteToks(toks As List(Of Tok)) As List(Of Tok)
            Dim t = New List(Of Tok)(toks)
            t = Names(t)
            t = RemoveHints(t)
            t = Functions(t)
            t = Concat(t)
            t = NumericCompare(t)
            t = Top(t)
            t = OffsetFetch(t)
            Return t
        End Function

        ''' <summary>dbo.x, db.dbo.x and tempdb..x become x.</summary>
        Private Function Names(t As List(Of Tok)) As List(Of Tok)
            Dim r As New List(Of Tok)
            Dim i = 0
            While i < t.Count
                If t(i).IsName AndAlso i + 2 < t.Count AndAlso t(i + 1).IsSym(".") AndAlso t(i + 2).IsSym(".") Then
                    i += 3 : Continue While                      ' x..y -> y
                End If
                If t(i).IsName AndAlso i + 4 < t.Count AndAlso t(i + 1).IsSym(".") AndAlso t(i + 2).Is_("dbo") AndAlso t(i + 3).IsSym(".") AndAlso t(i + 4).IsName Then
                    i += 4 : Continue While                      ' db.dbo.y -> y
                End If
                If t(i).Is_("dbo") AndAlso i + 2 < t.Count AndAlso t(i + 1).IsSym(".") AndAlso t(i + 2).IsName AndAlso (i = 0 OrElse Not t(i - 1).IsSym(".")) Then
                    i += 2 : Continue While                      ' dbo.y -> y
                End If
                r.Add(t(i)) : i += 1
            End While
            Return r
        End Function

        ''' <summary>Drops table hints "with (nolock)", "(nolock)" and query hints "option (...)".</summary>
        Private Function RemoveHints(t As List(Of Tok)) As List(Of Tok)
            Dim r As New List(Of Tok)
            Dim i = 0
            While i < t.Count
                ' Table hints such as nolock, updlock or index(...) are removed and have no effect
                ' here, unlike SQL Server, where they change locking, isolation or index choice;
                ' option (...) query hints are removed the same way without being applied.
                If t(i).Is_("with") AndAlso i + 2 < t.Count AndAlso t(i + 1).IsSym("(") AndAlso t(i + 2).Kind = TK.Word AndAlso Hints.Contains(t(i + 2).Text) Then
                    i = MatchParen(t, i + 1) + 1 : Continue While
                End If
                If t(i).IsSym("(") AndAlso i + 2 < t.Count AndAlso t(i + 1).Is_("nolock") AndAlso t(i + 2).IsSym(")") AndAlso i > 0 AndAlso t(i - 1).IsName Then
                    i += 3 : Continue While
                End If
                If t(i).Is_("option") AndAlso i + 1 < t.Count AndAlso t(i + 1).IsSym("(") Then
                    i = MatchParen(t, i + 1) + 1 : Continue While
                End If
                r.Add(t(i)) : i += 1
            End While
            Return r
        End Function

        Private Function Functions(t As List(Of Tok)) As List(Of Tok)
            Dim r As New List(Of Tok)
            Dim i = 0
            While i < t.Count
                Dim x = t(i)
                Dim call_ = x.Kind = TK.Word AndAlso i + 1 < t.Count AndAlso t(i + 1).IsSym("(") AndAlso Not (i > 0 AndAlso t(i - 1).IsSym("."))
                If x.Kind = TK.Param Then
                    r.Add(ParamTok(x.Text)) : i += 1 : Continue While
                End If
                If x.Is_("current_timestamp") Then r.Add(RawTok(NowSql)) : i += 1 : Continue While
                If Not call_ Then r.Add(x) : i += 1 : Continue While
                Dim close = MatchParen(t, i + 1)
                Select Case x.Text.ToLowerInvariant()
                    ' sysdatetime and sysutcdatetime get the same millisecond-precision text as
                    ' getdate and getutcdate here, whereas SQL Server's sysdatetime and
                    ' sysutcdatetime return datetime2(7) values with 100-nanosecond precision.
                    Case "getdate", "sysdatetime", "current_timestamp"
                        r.Add(RawTok(NowSql)) : i = close + 1 : Continue While
                    Case "getutcdate", "sysutcdatetime"
                        r.Add(RawTok("strftime('%Y-%m-%d %H:%M:%f','now')")) : i = close + 1 : Continue While
                    Case "isnull" : r.Add(Word("ifnull"))
                    Case "left" : r.Add(Word("tsql_left"))
                    Case "right" : r.Add(Word("tsql_right"))
                    Case "format" : r.Add(Word("tsql_format"))
                    ' ascii is mapped to unicode, so a character outside ASCII gives its Unicode
                    ' code point, whereas SQL Server's ascii gives the character's code in the
                    ' collation's code page.
                    Case "ascii", "unicode" : r.Add(Word("unicode"))
                    Case "count_big" : r.Add(Word("count"))
                    ' Both names become last_insert_rowid() and any argument is dropped. SQL
                    ' Server's ident_current returns the last identity value of the named table
                    ' from any session, not the last insert on this connection.
                    Case "scope_identity", "ident_current"
                        r.Add(RawTok("last_insert_rowid()")) : i = close + 1 : Continue While
                    ' Any argument is ignored and the session's database name is returned, whereas
                    ' SQL Server's db_name(id) returns the name of the database with that id.
                    Case "db_name"
                        r.Add(New Tok(TK.Str, Session.DbName)) : i = close + 1 : Continue While
                    ' These always give the fixed string 'dbo', whereas SQL Server returns the
                    ' actual user or login name of the session.
                    Case "user_name", "suser_sname", "suser_name", "system_user", "current_user"
                        r.Add(New Tok(TK.Str, "dbo")) : i = close + 1 : Continue While
                    ' Only the first argument is kept, so an object-type argument such as 'U' does
                    ' not filter the lookup. The lookup sees only tables, views and indexes, and
                    ' the result is a rowid from sqlite_master rather than a SQL Server object id.
                    Case "object_id"
                        Dim inner = RewriteToks(t.GetRange(i + 2, close - i - 2))
                        Dim comma = FindTop(inner, 0, ",")
                        Dim arg = If(comma >= 0, inner.GetRange(0, comma), inner)
                        r.Add(RawTok("(select rowid from sqlite_master where type in ('table','view','index') and name = tsql_objname(" & Render(arg) & ") collate nocase)"))
                        i = close + 1 : Continue While
                    Case "dateadd", "datediff", "datepart", "datename"
                        ' the first argument is a date part keyword: make it a string
                        r.Add(Word("tsql_" & x.Text.ToLowerInvariant())) : r.Add(Sym("("))
                        r.Add(New Tok(TK.Str, t(i + 2).Text))
                        Dim rest = Functions(t.GetRange(i + 3, close - i - 3))
                        r.AddRange(rest) : r.Add(Sym(")"))
                        i = close + 1 : Continue While
                    Case "convert", "try_convert"
                        Dim comma = FindTop(t, i + 2, ",")
                        If comma < 0 OrElse comma > close Then Throw New StubError(102, "Incorrect syntax near 'convert'.")
                        Dim typeName = TypeText(t.GetRange(i + 2, comma - i - 2))
                        r.Add(Word("tsql_convert")) : r.Add(Sym("(")) : r.Add(New Tok(TK.Str, typeName)) : r.Add(Sym(","))
                        r.AddRange(Functions(t.GetRange(comma + 1, close - comma - 1)))
                        r.Add(Sym(")"))
                        i = close + 1 : Continue While
                    Case "cast", "try_cast"
                        Dim asPos = FindTop(t, i + 2, "as")
                        If asPos < 0 OrElse asPos > close Then Throw New StubError(102, "Incorrect syntax near 'cast'.")
                        Dim typeName = TypeText(t.GetRange(asPos + 1, close - asPos - 1))
                        r.Add(Word("tsql_convert")) : r.Add(Sym("(")) : r.Add(New Tok(TK.Str, typeName)) : r.Add(Sym(","))
                        r.AddRange(Functions(t.GetRange(i + 2, asPos - i - 2)))
                        r.Add(Sym(")"))
                        i = close + 1 : Continue While
                    Case Else : r.Add(x)
                End Select
                i += 1
            End While
            Return r
        End Function

        Private Shared Function TypeText(toks As List(Of Tok)) As String
            Dim sb As New StringBuilder()
            For Each t In toks
                sb.Append(If(t.Kind = TK.Str, t.Text, t.Text))
            Next
            Return sb.ToString().ToLowerInvariant()
        End Function

        Private Function ParamTok(name As String) As Tok
            Dim low = name.ToLowerInvariant()
            Select Case low
                Case "@@rowcount" : Return RawTok("changes()")
                Case "@@identity" : Return RawTok("last_insert_rowid()")
                ' @@error is always 0 here; in SQL Server it holds the error number of the last
                ' statement.
                Case "@@error" : Return RawTok("0")
                ' @@trancount is only ever 1 or 0, following Session.InTran, whereas SQL Server
                ' counts each nested begin transaction.
                Case "@@trancount" : Return RawTok(If(Session.InTran, "1", "0"))
                Case "@@spid" : Return RawTok(Session.Spid.ToString())
                Case "@@version" : Return RawTok("('Microsoft SQL Server stand-in (sqlstub) on SQLite ' || sqlite_version())")
                Case "@@servername" : Return New Tok(TK.Str, SqlSession.ServerName)
            End Select
            If Supplied Is Nothing OrElse Not Supplied.ContainsKey(low) Then
                Throw New StubError(137, "Must declare the scalar variable """ & name & """.")
            End If
            Dim idx = ParamNames.IndexOf(low)
            If idx < 0 Then ParamNames.Add(low) : idx = ParamNames.Count - 1
            Return RawTok("@p" & (idx + 1).ToString())
        End Function

        ''' <summary>'+' between character operands becomes '||'.</summary>
        Private Function Concat(t As List(Of Tok)) As List(Of Tok)
            For i = 1 To t.Count - 2
                If t(i).IsSym("+") AndAlso (IsStringy(t, i - 1, False) OrElse IsStringy(t, i + 1, True)) Then t(i) = Sym("||")
            Next
            Return t
        End Function

        Private Shared ReadOnly StringFuncs As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "ltrim", "rtrim", "trim", "substring", "substr", "tsql_left", "tsql_right", "upper", "lower", "replace", "str",
            "space", "replicate", "char", "nchar", "tsql_format", "concat", "newid", "tsql_datename"}

        Private Function IsStringy(t As List(Of Tok), i As Integer, forward As Boolean) As Boolean
            Dim x = t(i)
            If x.Kind = TK.Str Then Return True
            If x.Kind = TK.Param AndAlso x.Text.StartsWith("@p") Then Return False
            If x.Kind = TK.Raw AndAlso x.Text.StartsWith("@p") Then
                Dim n = CInt(x.Text.Substring(2)) - 1
                Return n < ParamNames.Count AndAlso TypeOf Supplied(ParamNames(n)) Is String
            End If
            If forward Then
                ' skip qualifiers a.b -> b; a function call -> look at its name
                Dim j = i
                While j + 2 < t.Count AndAlso t(j).IsName AndAlso t(j + 1).IsSym(".") : j += 2 : End While
                If t(j).Kind = TK.Word AndAlso j + 1 < t.Count AndAlso t(j + 1).IsSym("(") Then Return IsStringCall(t, j)
                If t(j).IsName Then Return TextColumn IsNot Nothing AndAlso TextColumn(t(j).Text)
                Return False
            Else
                If x.IsSym(")") Then
                    ' find the '(' and the function name before it
                    Dim d = 0
                    For j = i To 0 Step -1
                        If t(j).IsSym(")") Then d += 1
                        If t(j).IsSym("(") Then
                            d -= 1
                            If d = 0 Then Return j > 0 AndAlso t(j - 1).Kind = TK.Word AndAlso IsStringCall(t, j - 1)
                        End If
                    Next
                    Return False
                End If
                If x.IsName Then Return TextColumn IsNot Nothing AndAlso TextColumn(x.Text)
                Return False
            End If
        End Function

        Private Shared Function IsStringCall(t As List(Of Tok), j As Integer) As Boolean
            If StringFuncs.Contains(t(j).Text) Then Return True
            If t(j).Is_("tsql_convert") AndAlso j + 2 < t.Count AndAlso t(j + 2).Kind = TK.Str Then
                Dim ty = t(j + 2).Text
                Return ty.Contains("char") OrElse ty.Contains("text")
            End If
            Return False
        End Function

        Private Shared ReadOnly CompareOps As String() = {"=", "<", ">", "<=", ">=", "<>", "!="}

        ''' <summary>A character function compared with a number is compared as a number (SQL Server converts the
        ''' character side; SQLite would rank any text above any number): format(d,'yyyyMMdd') &lt; 20240101.</summary>
        Private Function NumericCompare(t As List(Of Tok)) As List(Of Tok)
            Dim i = 0
            While i < t.Count
                If t(i).Kind = TK.Word AndAlso i + 1 < t.Count AndAlso t(i + 1).IsSym("(") AndAlso IsStringCall(t, i) Then
                    Dim close = MatchParen(t, i + 1)
                    Dim numAfter = close + 2 < t.Count AndAlso t(close + 1).Kind = TK.Sym AndAlso Array.IndexOf(CompareOps, t(close + 1).Text) >= 0 AndAlso t(close + 2).Kind = TK.Num
                    Dim numBefore = i >= 2 AndAlso t(i - 1).Kind = TK.Sym AndAlso Array.IndexOf(CompareOps, t(i - 1).Text) >= 0 AndAlso t(i - 2).Kind = TK.Num
                    If numAfter OrElse numBefore Then
                        t.Insert(close + 1, RawTok("AS NUMERIC)"))
                        t.Insert(i, RawTok("CAST("))
                        i = close + 3
                        Continue While
                    End If
                End If
                i += 1
            End While
            Return t
        End Function

        ''' <summary>select [distinct] top (n) ... becomes select [distinct] ... limit n.</summary>
        Private Function Top(t As List(Of Tok)) As List(Of Tok)
            Dim i = 0
            While i < t.Count
                If t(i).Is_("select") Then
                    Dim k = i + 1
                    If k < t.Count AndAlso t(k).Is_("distinct", "all") Then k += 1
                    If k < t.Count AndAlso t(k).Is_("top") Then
                        Dim limTok As List(Of Tok)
                        Dim after As Integer
                        If t(k + 1).IsSym("(") Then
                            Dim c = MatchParen(t, k + 1)
                            limTok = t.GetRange(k + 1, c - k)
                            after = c + 1
                        Else
                            limTok = New List(Of Tok) From {t(k + 1)}
                            after = k + 2
                        End If
                        ' The percent keyword is dropped, so top 10 percent limits the result to
                        ' 10 rows, whereas SQL Server returns 10 percent of the rows.
                        If after < t.Count AndAlso t(after).Is_("percent") Then after += 1
                        ' with ties is dropped as well, so extra rows that tie with the last row
                        ' on the order by are cut off; SQL Server would return them.
                        If after + 1 < t.Count AndAlso t(after).Is_("with") AndAlso t(after + 1).Is_("ties") Then after += 2
                        t.RemoveRange(k, after - k)
                        ' find the end of this select: a ')' closing its level, or the end
                        Dim d = 0, e = t.Count, unionAt = -1
                        For j = i + 1 To t.Count - 1
                            If t(j).IsSym("(") Then d += 1
                            If t(j).IsSym(")") Then
                                d -= 1
                                If d < 0 Then e = j : Exit For
                            End If
                            If d = 0 AndAlso unionAt < 0 AndAlso t(j).Is_("union", "except", "intersect") Then unionAt = j
                        Next
                        Dim lim As New List(Of Tok) From {Word("limit")}
                        lim.AddRange(limTok)
                        If unionAt >= 0 Then
                            ' the limit binds to the first select only: wrap it
                            t.InsertRange(unionAt, lim)
                            t.Insert(unionAt + lim.Count, Sym(")"))
                            t.InsertRange(i, {Word("select"), Sym("*"), Word("from"), Sym("(")})
                        Else
                            t.InsertRange(e, lim)
                        End If
                    End If
                End If
                i += 1
            End While
            Return t
        End Function

        ''' <summary>offset n rows fetch next m rows only becomes limit m offset n.</summary>
        Private Function OffsetFetch(t As List(Of Tok)) As List(Of Tok)
            For i = 0 To t.Count - 3
                If t(i).Is_("offset") AndAlso t(i + 2).Is_("rows", "row") AndAlso i > 0 Then
                    Dim off = t(i + 1)
                    Dim endAt = i + 3
                    Dim lim As Tok = RawTok("-1")
                    If endAt + 4 < t.Count AndAlso t(endAt).Is_("fetch") Then
                        lim = t(endAt + 2)
                        endAt += 5
                    End If
                    t.RemoveRange(i, endAt - i)
                    t.InsertRange(i, {Word("limit"), lim, Word("offset"), off})
                    Exit For
                End If
            Next
            Return t
        End Function
    End Class

End Namespace
