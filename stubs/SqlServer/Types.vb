' Stand-in for SQL Server written for this project (TDS on SQLite), not Microsoft's server: SQL Server DDL to SQLite, and SQL types of result columns.
Imports System.Text
Imports System.Text.RegularExpressions

Namespace SqlStub

    ''' <summary>CREATE TABLE / CREATE INDEX / column definitions. SQLite keeps the SQL Server type as the declared type.</summary>
    Public Module Ddl
        Public Function IsTextType(decl As String) As Boolean
            Dim d = If(decl, "").ToLowerInvariant()
            Return d.Contains("char") OrElse d.Contains("text") OrElse d = "sysname" OrElse d = "xml"
        End Function

        ''' <summary>create table name ( col type ..., [constraint x] primary key [clustered] (a, b) ) [on ...] [textimage_on ...]</summary>
        Public Function CreateTable(t As List(Of Tok)) As String
            Dim i = 1
            While Not t(i).Is_("table") : i += 1 : End While
            i += 1
            Dim name = ReadName(t, i)
            If i >= t.Count OrElse Not t(i).IsSym("(") Then Throw New StubError(102, "Incorrect syntax near '" & name & "'.")
            Dim close = MatchParen(t, i)
            Dim parts As New List(Of String)
            Dim d = 0, start = i + 1
            For j = i + 1 To close
                If t(j).IsSym("(") Then d += 1
                If t(j).IsSym(")") Then d -= 1
                If (d = 0 AndAlso t(j).IsSym(",")) OrElse j = close Then
                    Dim item = t.GetRange(start, j - start)
                    If item.Count > 0 Then
                        If item(0).Is_("constraint", "primary", "unique", "foreign", "check", "index") Then
                            Dim c = TableConstraint(item)
                            If c IsNot Nothing Then parts.Add(c)
                        Else
                            parts.Add(ColumnDef(item))
                        End If
                    End If
                    start = j + 1
                End If
            Next
            ' an IDENTITY column became INTEGER PRIMARY KEY: a table key on that column alone is dropped; a key on
            ' other columns wins, and the identity column stays a plain integer
            Dim idCol = parts.FindIndex(Function(p) p.Contains(" INTEGER PRIMARY KEY AUTOINCREMENT"))
            Dim pkAt = parts.FindIndex(Function(p) Regex.IsMatch(p, "^(constraint\s+\S+\s+)?primary\s+key", RegexOptions.IgnoreCase))
            If idCol >= 0 AndAlso pkAt >= 0 Then
                Dim idName = parts(idCol).Substring(0, parts(idCol).IndexOf(" INTEGER"))
                Dim keyCols = Regex.Match(parts(pkAt), "\((.*)\)").Groups(1).Value
                Dim only = Regex.Replace(keyCols, "(?i)\s+(asc|desc)\b", "").Replace(" ", "").Replace(ChrW(34), "")
                If String.Equals(only, idName, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(only, idName.Replace(ChrW(34), ""), StringComparison.OrdinalIgnoreCase) Then
                    parts.RemoveAt(pkAt)
                Else
                    parts(idCol) = parts(idCol).Replace(" INTEGER PRIMARY KEY AUTOINCREMENT", " int")
                End If
            End If
            Return "CREATE TABLE " & Quote(name) & " (" & String.Join(", ", parts) & ")"
        End Function

        Private Function TableConstraint(item As List(Of Tok)) As String
            If item(0).Is_("index") Then Return Nothing            ' inline index definitions (2014+): skipped
            Dim r As New List(Of Tok)
            Dim i = 0
            While i < item.Count
                Dim x = item(i)
                If x.Is_("clustered", "nonclustered") Then i += 1 : Continue While
                If x.Is_("with") AndAlso i + 1 < item.Count AndAlso item(i + 1).IsSym("(") Then i = MatchParen(item, i + 1) + 1 : Continue While
                If x.Is_("on") AndAlso i + 1 < item.Count AndAlso Not item(i + 1).Is_("delete", "update") Then i += 2 : Continue While
                r.Add(x) : i += 1
            End While
            Return Render(r)
        End Function

        ''' <summary>name type[(n|max)] [identity(..)] [null|not null] [constraint x] [default ...] [primary key] [collate ...]</summary>
        Public Function ColumnDef(item As List(Of Tok)) As String
            Dim sb As New StringBuilder()
            Dim i = 0
            sb.Append(Quote(item(0).Text))
            i = 1
            ' computed column: name AS (expr)
            If i < item.Count AndAlso item(i).Is_("as") Then
                Return sb.Append(" AS ").Append(Render(item.GetRange(i + 1, item.Count - i - 1))).ToString()
            End If
            Dim typ As New StringBuilder()
            While i < item.Count AndAlso item(i).IsName AndAlso Not item(i).Is_("identity", "null", "not", "constraint", "default", "primary", "unique", "collate", "check", "references", "rowguidcol", "sparse", "foreign")
                If typ.Length > 0 Then typ.Append(" ")
                typ.Append(item(i).Text.ToLowerInvariant())
                i += 1
            End While
            If i < item.Count AndAlso item(i).IsSym("(") Then
                Dim c = MatchParen(item, i)
                Dim args = Render(item.GetRange(i + 1, c - i - 1)).Replace(" ", "")
                If args.Equals("max", StringComparison.OrdinalIgnoreCase) Then args = "2147483647"
                typ.Append("(").Append(args).Append(")")
                i = c + 1
            End If
            Dim ty = typ.ToString()
            If ty = "" Then ty = "sql_variant"
            Dim isIdentity = False, tail As New List(Of Tok)
            While i < item.Count
                Dim x = item(i)
                If x.Is_("identity") Then
                    isIdentity = True
                    i += 1
                    If i < item.Count AndAlso item(i).IsSym("(") Then i = MatchParen(item, i) + 1
                    Continue While
                End If
                If x.Is_("clustered", "nonclustered", "rowguidcol", "sparse", "filestream") Then i += 1 : Continue While
                If x.Is_("collate") Then i += 2 : Continue While
                If x.Is_("default") AndAlso i + 1 < item.Count Then
                    ' default value: a literal, or an expression in parentheses
                    tail.Add(x)
                    Dim v = item(i + 1)
                    If v.IsSym("(") Then
                        Dim c = MatchParen(item, i + 1)
                        tail.Add(RawTok("(" & DefaultExpr(item.GetRange(i + 2, c - i - 2)) & ")"))
                        i = c + 1
                    ElseIf v.Kind = TK.Word AndAlso i + 2 < item.Count AndAlso item(i + 2).IsSym("(") Then
                        Dim c = MatchParen(item, i + 2)
                        tail.Add(RawTok("(" & DefaultExpr(item.GetRange(i + 1, c - i)) & ")"))
                        i = c + 1
                    ElseIf v.IsSym("-") AndAlso i + 2 < item.Count Then
                        tail.Add(RawTok("-" & item(i + 2).Text)) : i += 3
                    Else
                        tail.Add(v) : i += 2
                    End If
                    Continue While
                End If
                tail.Add(x) : i += 1
            End While
            If isIdentity Then
                ' SQLite numbers rows itself only for INTEGER PRIMARY KEY
                Dim tailSql = Render(tail)
                tailSql = Regex.Replace(tailSql, "\bprimary\s+key\b", "", RegexOptions.IgnoreCase)
                Return sb.Append(" INTEGER PRIMARY KEY AUTOINCREMENT ").Append(tailSql).ToString().TrimEnd()
            End If
            sb.Append(" ").Append(ty)
            If IsTextType(ty) Then sb.Append(" COLLATE TSQL")
            If tail.Count > 0 Then sb.Append(" ").Append(Render(tail))
            Return sb.ToString()
        End Function

        Private Function DefaultExpr(toks As List(Of Tok)) As String
            Dim rw As New Rewriter()
            Return rw.Rewrite(toks)
        End Function

        ''' <summary>create [unique] [clustered|nonclustered] index ix on t (cols) — SQLite names are per database, so the name gets the table in front.</summary>
        Public Function CreateIndex(t As List(Of Tok)) As String
            Dim unique = False
            Dim i = 1
            While Not t(i).Is_("index")
                If t(i).Is_("unique") Then unique = True
                i += 1
            End While
            i += 1
            Dim ix = t(i).Text : i += 1
            If Not t(i).Is_("on") Then Throw New StubError(102, "Incorrect syntax near '" & ix & "'.")
            i += 1
            Dim tbl = ReadName(t, i)
            If i >= t.Count OrElse Not t(i).IsSym("(") Then Throw New StubError(102, "Incorrect syntax near '" & tbl & "'.")
            Dim c = MatchParen(t, i)
            Return "CREATE " & If(unique, "UNIQUE ", "") & "INDEX " & Quote(tbl & "__" & ix) & " ON " & Quote(tbl) & " " & Render(t.GetRange(i, c - i + 1))
        End Function
    End Module

    ''' <summary>SQL types of result columns: from the declared type when there is one, else from the values.</summary>
    Public Module TypeMap
        Private ReadOnly DeclRx As New Regex("^\s*([a-z_][a-z0-9_ ]*?)\s*(?:\(\s*(-?\w+)\s*(?:,\s*(\d+)\s*)?\))?\s*$", RegexOptions.Compiled)

        Public Function Decide(decl As String, rows As List(Of Object()), col As Integer) As ColType
            Dim t = FromDecl(decl)
            If t Is Nothing Then t = FromValues(rows, col)
            ' widen to what the values need
            Select Case t.Kind
                Case WireKind.IntN
                    For Each r In rows
                        Dim d As Double
                        If Not Conv.IsNull(r(col)) AndAlso ToDouble(r(col), d) Then
                            If t.Size = 1 AndAlso (d < 0 OrElse d > 255) Then t.Size = 2
                            If t.Size = 2 AndAlso (d < Short.MinValue OrElse d > Short.MaxValue) Then t.Size = 4
                            If t.Size = 4 AndAlso (d < Integer.MinValue OrElse d > Integer.MaxValue) Then t.Size = 8
                        End If
                    Next
                Case WireKind.NVarChar, WireKind.NChar
                    If t.Size >= 0 Then
                        For Each r In rows
                            If Not Conv.IsNull(r(col)) AndAlso TypeOf r(col) IsNot DateTime Then
                                Dim s = ToText(r(col))
                                If s IsNot Nothing AndAlso s.Length > t.Size Then t = New ColType(WireKind.NVarChar, If(s.Length > 4000, -1, 4000)) : Exit For
                            End If
                        Next
                    End If
                Case WireKind.VarBin
                    If t.Size >= 0 Then
                        For Each r In rows
                            If TypeOf r(col) Is Byte() AndAlso CType(r(col), Byte()).Length > t.Size Then t.Size = -1 : Exit For
                        Next
                    End If
            End Select
            Return t
        End Function

        Public Function FromDecl(decl As String) As ColType
            If String.IsNullOrWhiteSpace(decl) Then Return Nothing
            Dim m = DeclRx.Match(decl.ToLowerInvariant())
            If Not m.Success Then Return Nothing
            Dim b = m.Groups(1).Value.Trim()
            Dim n = -2
            If m.Groups(2).Success Then
                Dim a = m.Groups(2).Value
                n = If(a = "max", -1, If(Integer.TryParse(a, n), n, -1))
            End If
            Dim s = If(m.Groups(3).Success, Integer.Parse(m.Groups(3).Value), 0)
            Select Case b
                Case "bigint" : Return New ColType(WireKind.IntN, 8)
                Case "smallint" : Return New ColType(WireKind.IntN, 2)
                Case "tinyint" : Return New ColType(WireKind.IntN, 1)
                Case "int", "integer" : Return New ColType(WireKind.IntN, 4)
                Case "bit", "boolean" : Return New ColType(WireKind.Bit, 1)
                Case "float", "double", "double precision" : Return New ColType(WireKind.Flt, 8)
                Case "real" : Return New ColType(WireKind.Flt, 4)
                Case "decimal", "numeric", "dec"
                    Dim p = If(n > 0, Math.Min(n, 38), 18)
                    Return New ColType(WireKind.Dec) With {.Precision = CByte(p), .Scale = CByte(Math.Min(s, p))}
                Case "money" : Return New ColType(WireKind.Dec) With {.Precision = 19, .Scale = 4}
                Case "smallmoney" : Return New ColType(WireKind.Dec) With {.Precision = 10, .Scale = 4}
                Case "datetime", "smalldatetime", "date", "datetime2", "timestamp without time zone" : Return New ColType(WireKind.DateTime, 8)
                Case "uniqueidentifier" : Return New ColType(WireKind.Guid, 16)
                Case "image", "blob" : Return New ColType(WireKind.VarBin, -1)
                Case "varbinary", "binary", "timestamp", "rowversion"
                    If b = "timestamp" OrElse b = "rowversion" Then Return New ColType(WireKind.VarBin, 8)
                    Return New ColType(WireKind.VarBin, If(n = -2, 1, If(n < 0 OrElse n > 8000, -1, n)))
                Case "char", "nchar"
                    Dim len = If(n = -2, 1, n)
                    If len < 0 OrElse len > 4000 Then Return New ColType(WireKind.NVarChar, -1)
                    Return New ColType(WireKind.NChar, len)
                Case "varchar", "nvarchar", "character varying"
                    Dim len = If(n = -2, 1, n)
                    Return New ColType(WireKind.NVarChar, If(len < 0 OrElse len > 4000, -1, len))
                Case "sysname" : Return New ColType(WireKind.NVarChar, 128)
                Case "text", "ntext", "clob", "xml" : Return New ColType(WireKind.NVarChar, -1)
                Case "time" : Return New ColType(WireKind.NVarChar, 16)
            End Select
            Return Nothing
        End Function

        Public Function FromValues(rows As List(Of Object()), col As Integer) As ColType
            Dim ints = 0, reals = 0, texts = 0, blobs = 0, dates = 0, isoTexts = 0, others = 0, maxLen = 0
            For Each r In rows
                Dim v = r(col)
                If Conv.IsNull(v) Then Continue For
                Select Case True
                    Case TypeOf v Is Long, TypeOf v Is Integer, TypeOf v Is Short, TypeOf v Is Byte, TypeOf v Is Boolean : ints += 1
                    Case TypeOf v Is Double, TypeOf v Is Single, TypeOf v Is Decimal : reals += 1
                    Case TypeOf v Is String
                        texts += 1
                        maxLen = Math.Max(maxLen, CStr(v).Length)
                        If IsoDateRx.IsMatch(CStr(v)) Then isoTexts += 1
                    Case TypeOf v Is Byte() : blobs += 1
                    Case TypeOf v Is DateTime : dates += 1
                    Case Else : others += 1
                End Select
            Next
            If texts > 0 AndAlso texts = isoTexts AndAlso ints + reals + blobs + others = 0 Then Return New ColType(WireKind.DateTime, 8)
            If texts > 0 OrElse others > 0 Then Return New ColType(WireKind.NVarChar, If(maxLen > 4000, -1, 4000))
            If blobs > 0 Then Return New ColType(WireKind.VarBin, -1)
            If dates > 0 Then Return New ColType(WireKind.DateTime, 8)
            If reals > 0 Then Return New ColType(WireKind.Flt, 8)
            Return New ColType(WireKind.IntN, 4)
        End Function

        ''' <summary>Converts a SQLite value to what the wire type writes; DBNull when it does not convert.</summary>
        Public Function ToWire(t As ColType, v As Object) As Object
            If Conv.IsNull(v) Then Return DBNull.Value
            Dim d As Double
            Try
                Select Case t.Kind
                    Case WireKind.IntN
                        If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then Return Convert.ToInt64(v)
                        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
                        If TypeOf v Is Decimal Then Return CLng(Decimal.Truncate(CDec(v)))
                        If ToDouble(v, d) Then Return CLng(Math.Truncate(d))
                        Return DBNull.Value
                    Case WireKind.Bit
                        If TypeOf v Is Boolean Then Return v
                        If ToDouble(v, d) Then Return d <> 0
                        If TypeOf v Is String Then Return String.Equals(CStr(v).Trim(), "true", StringComparison.OrdinalIgnoreCase)
                        Return DBNull.Value
                    Case WireKind.Flt
                        If ToDouble(v, d) Then Return d
                        Return DBNull.Value
                    Case WireKind.Dec
                        If TypeOf v Is Decimal Then Return v
                        If ToDouble(v, d) Then Return CDec(d)
                        Return DBNull.Value
                    Case WireKind.DateTime
                        Dim dt As DateTime
                        If ToDate(v, dt) Then Return dt
                        Return DBNull.Value
                    Case WireKind.Guid
                        If TypeOf v Is Guid Then Return v
                        If TypeOf v Is Byte() AndAlso CType(v, Byte()).Length = 16 Then Return New Guid(CType(v, Byte()))
                        Dim g As Guid
                        If Guid.TryParse(ToText(v), g) Then Return g
                        Return DBNull.Value
                    Case WireKind.NVarChar
                        Return ToText(v)
                    Case WireKind.NChar
                        Dim s = ToText(v)
                        Return If(s.Length < t.Size, s.PadRight(t.Size), s)
                    Case WireKind.VarBin
                        If TypeOf v Is Byte() Then Return v
                        If TypeOf v Is String Then Return Encoding.Unicode.GetBytes(CStr(v))
                        If TypeOf v Is Long Then
                            Dim b = BitConverter.GetBytes(CLng(v)) : Array.Reverse(b) : Return b
                        End If
                        Return DBNull.Value
                End Select
            Catch
                Return DBNull.Value
            End Try
            Return v
        End Function
    End Module

End Namespace
