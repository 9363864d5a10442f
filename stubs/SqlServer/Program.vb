' Stand-in for SQL Server written for this project (TDS on SQLite), not Microsoft's server: listener, login and request dispatch.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace SqlStub

    Public Module Program
        Public DbPath As String

        ''' <summary>mono sqlstub.exe [port] [sqlite-db-file] [schema.sql]</summary>
        Public Function Main(args As String()) As Integer
            Dim port = If(args.Length > 0, Integer.Parse(args(0)), 14330)
            DbPath = Path.GetFullPath(If(args.Length > 1, args(1), "sqlstub.db"))
            Dim schema = If(args.Length > 2, args(2), Nothing)
            FunctionSetup.RegisterAll()
            Dim isNew = Not File.Exists(DbPath)
            SqlSession.PrepareDatabase(DbPath)
            If isNew Then
                Try
                    Using s As New SqlSession(DbPath)
                        If schema IsNot Nothing Then LoadSchema(s, schema)
                    End Using
                Catch ex As Exception
                    Console.Error.WriteLine(ex.Message)
                    For Each f In {DbPath, DbPath & "-wal", DbPath & "-shm"}
                        If File.Exists(f) Then File.Delete(f)
                    Next
                    Return 1
                End Try
                Console.WriteLine("sqlstub: created " & DbPath & If(schema IsNot Nothing, " from " & schema, ""))
            End If
            Dim listener As New TcpListener(IPAddress.Loopback, port)
            listener.Start(128)
            Console.WriteLine("sqlstub: SQL Server stand-in (TDS on SQLite) listening on 127.0.0.1:" & port.ToString() & ", database " & DbPath)
            Do
                Dim client = listener.AcceptTcpClient()
                Dim th As New Thread(Sub() Serve(client)) With {.IsBackground = True}
                th.Start()
            Loop
        End Function

        ''' <summary>Runs the schema file (batches split on GO lines). A failed CREATE TABLE removes the new
        ''' database and stops; other failed statements are reported and skipped.</summary>
        Private Sub LoadSchema(s As SqlSession, file As String)
            Dim text = IO.File.ReadAllText(file)
            Dim batches = RegularExpressions.Regex.Split(text, "^\s*go\s*$", RegularExpressions.RegexOptions.Multiline Or RegularExpressions.RegexOptions.IgnoreCase)
            For Each b In batches
                If b.Trim() = "" Then Continue For
                s.ExecuteBatch(b, New TdsOut(Stream.Null), False, Nothing)
            Next
            Dim fatal = False
            For Each e In s.Errors
                Console.Error.WriteLine("sqlstub: schema " & file & ": " & e)
                If RegularExpressions.Regex.IsMatch(e, "^create\s+table", RegularExpressions.RegexOptions.IgnoreCase) Then fatal = True
            Next
            If fatal Then Throw New Exception("sqlstub: the schema " & file & " has a CREATE TABLE that failed")
        End Sub

        Private Sub Serve(client As TcpClient)
            client.NoDelay = True
            Try
                Using client
                    Dim conn As New TdsConnection(client.GetStream())
                    conn.Run()
                End Using
            Catch ex As IOException
            Catch ex As Exception
                Console.Error.WriteLine("sqlstub: connection ended: " & ex.ToString())
            End Try
        End Sub
    End Module

    ''' <summary>One client connection.</summary>
    Public Class TdsConnection
        Private ReadOnly _in As TdsIn
        Private ReadOnly _out As TdsOut
        Private _session As SqlSession
        Private _dbName As String
        Private _loggedIn As Boolean
        Private Shared ReadOnly Trace As Boolean = Environment.GetEnvironmentVariable("SQLSTUB_TRACE") = "1"

        Public Sub New(s As Stream)
            _in = New TdsIn(s)
            _out = New TdsOut(s)
        End Sub

        Public Sub Run()
            Try
                Do
                    Dim m = _in.ReadMessage()
                    If m Is Nothing Then Exit Do
                    If Trace Then Console.WriteLine("sqlstub: <- type " & m.Type.ToString() & " status " & m.Status.ToString() & " " & m.Data.Length.ToString() & " bytes")
                    If (m.Status And &H18) <> 0 AndAlso _session IsNot Nothing Then _session.Reset()
                    Select Case m.Type
                        Case 18 : PreLogin()
                        Case 16 : Login(m.Data)
                        Case 1 : Batch(m.Data)
                        Case 3 : Rpc(m.Data)
                        Case 14 : TransactionRequest(m.Data)
                        Case 6
                            _out.Done(&HFD, TdsOut.DONE_ATTN, 0, 0)
                            _out.Send()
                        Case Else
                            _out.Message(&HAA, 50000, 1, 20, "sqlstub: TDS packet type " & m.Type.ToString() & " is not supported.", SqlSession.ServerName)
                            _out.Done(&HFD, TdsOut.DONE_ERROR, 0, 0)
                            _out.Send()
                    End Select
                Loop
            Finally
                If _session IsNot Nothing Then _session.Dispose()
            End Try
        End Sub

        Private Sub PreLogin()
            ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS (off)
            Dim opts As New List(Of KeyValuePair(Of Byte, Byte())) From {
                New KeyValuePair(Of Byte, Byte())(0, New Byte() {13, 0, &HF, &HA1, 0, 0}),
                New KeyValuePair(Of Byte, Byte())(1, New Byte() {2}),
                New KeyValuePair(Of Byte, Byte())(2, New Byte() {0}),
                New KeyValuePair(Of Byte, Byte())(3, New Byte() {0, 0, 0, 0}),
                New KeyValuePair(Of Byte, Byte())(4, New Byte() {0})}
            Dim offset = opts.Count * 5 + 1
            For Each o In opts
                _out.B(o.Key) : _out.B(offset >> 8) : _out.B(offset) : _out.B(o.Value.Length >> 8) : _out.B(o.Value.Length)
                offset += o.Value.Length
            Next
            _out.B(&HFF)
            For Each o In opts : _out.Raw(o.Value) : Next
            _out.Send()
        End Sub

        Private Sub Login(d As Byte())
            Dim r As New TdsReader(d)
            Dim tdsVersion = BitConverter.ToUInt32(d, 4)
            Dim packetSize = BitConverter.ToInt32(d, 8)
            Dim db = LoginString(d, 68)
            If db = "" Then db = "master"
            ' SQLite is opened on the first request, so the login reply leaves at once (Mono's client reads it
            ' on a socket that may still be non-blocking, and fails if the reply is late)
            _dbName = db
            ' Any user name and password are accepted without a check, whereas SQL Server verifies
            ' the credentials and refuses a bad login with error 18456 instead of sending
            ' LOGINACK.
            _loggedIn = True
            If packetSize < 512 OrElse packetSize > 32767 Then packetSize = 4096
            _out.EnvChange(1, db, "master")
            _out.Message(&HAB, 5701, 2, 0, "Changed database context to '" & db & "'.", SqlSession.ServerName)
            _out.EnvChangeBytes(7, TdsOut.Collation, New Byte() {})
            _out.EnvChange(2, "us_english", "")
            ' LOGINACK: interface, TDS version (big-endian on the wire), program name and version
            Dim ack As New TdsOut(Nothing)
            Dim ackBody As New MemoryStream()
            Dim prog = Encoding.Unicode.GetBytes("Microsoft SQL Server")
            ackBody.WriteByte(1)
            Dim ver = BitConverter.GetBytes(If(tdsVersion >= &H74000004UI OrElse tdsVersion < &H70000000UI, &H74000004UI, tdsVersion))
            Array.Reverse(ver)
            ackBody.Write(ver, 0, 4)
            ackBody.WriteByte(20) : ackBody.Write(prog, 0, prog.Length)
            ackBody.Write(New Byte() {13, 0, &HF, &HA1}, 0, 4)
            _out.B(&HAD) : _out.U16(CInt(ackBody.Length)) : _out.Raw(ackBody.ToArray())
            _out.EnvChange(4, packetSize.ToString(), "4096")
            _out.Done(&HFD, 0, 0, 0)
            _out.Send()
            _out.PacketSize = packetSize
        End Sub

        Private Shared Function LoginString(d As Byte(), at As Integer) As String
            Dim off = BitConverter.ToUInt16(d, at), len = BitConverter.ToUInt16(d, at + 2)
            If len = 0 OrElse off + len * 2 > d.Length Then Return ""
            Return Encoding.Unicode.GetString(d, off, len * 2)
        End Function

        ''' <summary>False (after sending an error) when there is no login or the database cannot be opened.</summary>
        Private Function NeedLogin() As Boolean
            If _session IsNot Nothing Then Return False
            If Not _loggedIn Then
                _out.Message(&HAA, 18456, 1, 14, "Login first.", SqlSession.ServerName)
            Else
                Try
                    ' Every database name opens the same SQLite file at Program.DbPath, so a name
                    ' that does not exist still succeeds, whereas SQL Server answers error 4060
                    ' for an unknown database.
                    _session = New SqlSession(Program.DbPath) With {.DbName = _dbName}
                    Return False
                Catch ex As Exception
                    _out.Message(&HAA, 4060, 1, 11, "Cannot open database '" & _dbName & "' (" & ex.Message & ").", SqlSession.ServerName)
                End Try
            End If
            _out.Done(&HFD, TdsOut.DONE_ERROR, 0, 0)
            _out.Send()
            Return True
        End Function

        Private Sub Batch(d As Byte())
            If NeedLogin() Then Return
            Dim r As New TdsReader(d)
            r.SkipAllHeaders()
            Dim sql = Encoding.Unicode.GetString(d, r.Pos, d.Length - r.Pos)
            _session.ExecuteBatch(sql, _out, False, Nothing)
            _out.Send()
        End Sub

        Private Sub Rpc(d As Byte())
            If NeedLogin() Then Return
            Dim r As New TdsReader(d)
            r.SkipAllHeaders()
            Try
                While r.Remaining > 0
                    Dim nameLen = r.U16()
                    Dim name As String
                    If nameLen = &HFFFF Then
                        Dim id = r.U16()
                        ' Only ProcID 10 is mapped. The other well-known IDs that SQL Server
                        ' understands, such as sp_prepare, sp_execute and sp_prepexec, become a
                        ' procedure named "proc#" plus the number here instead.
                        name = If(id = 10, "sp_executesql", "proc#" & id.ToString())
                    Else
                        name = Encoding.Unicode.GetString(d, r.Pos, nameLen * 2) : r.Pos += nameLen * 2
                    End If
                    r.U16()  ' option flags
                    Dim prms As New List(Of KeyValuePair(Of String, Object))
                    While r.Remaining > 0 AndAlso d(r.Pos) <> &HFF AndAlso d(r.Pos) <> &H80 AndAlso d(r.Pos) <> &HFE
                        prms.Add(ParamReader.Read(r))
                    End While
                    Dim more = r.Remaining > 0
                    If more Then r.B()
                    RunRpc(name, prms)
                    ' The RETURNSTATUS token carries -6 after an error and 0 otherwise, not the
                    ' procedure's own RETURN value as SQL Server sends. No RETURNVALUE tokens come
                    ' back for output parameters.
                    _out.B(&H79) : _out.I32(If(_session.HadError, -6, 0))
                    _out.Done(&HFE, If(more, TdsOut.DONE_MORE, 0) Or If(_session.HadError, TdsOut.DONE_ERROR, 0), 0, 0)
                End While
            Catch ex As Exception
                _out.Message(&HAA, 8016, 1, 16, "sqlstub: the RPC request could not be read: " & ex.Message, SqlSession.ServerName)
                _out.Done(&HFE, TdsOut.DONE_ERROR, 0, 0)
            End Try
            _out.Send()
        End Sub

        Private Sub RunRpc(name As String, prms As List(Of KeyValuePair(Of String, Object)))
            Dim low = name.ToLowerInvariant()
            Dim dot = low.LastIndexOf("."c)
            If dot >= 0 Then low = low.Substring(dot + 1)
            low = low.Trim("["c, "]"c)
            If low = "sp_executesql" Then
                Dim stmt = If(prms.Count > 0, ToText(prms(0).Value), "")
                Dim dict As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For k = 2 To prms.Count - 1
                    Dim n = prms(k).Key.ToLowerInvariant()
                    If Not n.StartsWith("@") Then n = "@" & n
                    dict(n) = prms(k).Value
                Next
                _session.ExecuteBatch(stmt, _out, True, dict)
            Else
                ' a stored procedure called by name: its parameters in order
                Dim dict As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                ' Parameters are bound by position as @rpc0, @rpc1 and so on, and the names the
                ' client sent are dropped, whereas SQL Server binds named RPC parameters to the
                ' procedure by name.
                Dim sb As New StringBuilder("exec " & Tsql.Quote(low))
                For k = 0 To prms.Count - 1
                    Dim key = "@rpc" & k.ToString()
                    dict(key) = prms(k).Value
                    sb.Append(If(k = 0, " ", ", ")).Append(key)
                Next
                _session.ExecuteBatch(sb.ToString(), _out, True, dict)
            End If
        End Sub

        Private Sub TransactionRequest(d As Byte())
            If NeedLogin() Then Return
            Dim r As New TdsReader(d)
            r.SkipAllHeaders()
            Dim kind = r.U16()
            Try
                Select Case kind
                    Case 5      ' begin
                        _session.BeginTran()
                        _out.EnvChangeBytes(8, BitConverter.GetBytes(_session.TxnId), New Byte() {})
                    Case 7, 8   ' commit, rollback
                        Dim old = BitConverter.GetBytes(_session.TxnId)
                        If r.Remaining > 0 Then r.BVarChar()
                        Dim flags = If(r.Remaining > 0, r.B(), 0)
                        If kind = 7 Then _session.CommitTran() Else _session.RollbackTran()
                        _out.EnvChangeBytes(If(kind = 7, 9, 10), New Byte() {}, old)
                        If (flags And 1) <> 0 Then
                            _session.BeginTran()
                            _out.EnvChangeBytes(8, BitConverter.GetBytes(_session.TxnId), New Byte() {})
                        End If
                    ' SQL Server records a savepoint that a later rollback can return to. Here the
                    ' request is only acknowledged.
                    Case 9      ' save point: nothing to keep
                    Case Else
                        Throw New StubError(8501, "sqlstub: distributed transactions are not supported.")
                End Select
                _out.Done(&HFD, 0, 0, 0)
            Catch ex As Exception
                Dim n = If(TypeOf ex Is StubError, CType(ex, StubError).Number, 50000)
                _out.Message(&HAA, n, 1, 16, ex.Message, SqlSession.ServerName)
                _out.Done(&HFD, TdsOut.DONE_ERROR, 0, 0)
            End Try
            _out.Send()
        End Sub
    End Class

    ''' <summary>Reads one RPC parameter: name, status, TYPE_INFO and value.</summary>
    Public Module ParamReader
        Public Function Read(r As TdsReader) As KeyValuePair(Of String, Object)
            Dim name = r.BVarChar()
            r.B()   ' status flags
            Dim type = r.B()
            Dim v As Object = DBNull.Value
            Select Case type
                Case &H26, &H68, &H6D, &H6E, &H6F, &H24   ' INTN BITN FLTN MONEYN DATETIMN GUID
                    r.B()
                    Dim n = r.B()
                    If n > 0 Then v = Fixed(type, n, r)
                Case &H30, &H34, &H38, &H7F : v = Fixed(&H26, FixedLen(type), r)
                Case &H32 : v = r.B() <> 0
                Case &H3B, &H3E : v = Fixed(&H6D, If(type = &H3B, 4, 8), r)
                Case &H3C, &H7A : v = Fixed(&H6E, If(type = &H3C, 8, 4), r)
                Case &H3D, &H3A : v = Fixed(&H6F, If(type = &H3D, 8, 4), r)
                Case &H6A, &H6C, &H37, &H3F                  ' DECIMALN NUMERICN
                    r.B() : r.B() : Dim scale = r.B()
                    Dim n = r.B()
                    If n > 0 Then
                        Dim sign = r.B()
                        Dim mag = r.Bytes(n - 1)
                        Dim big = New Numerics.BigInteger(mag.Concat(New Byte() {0}).ToArray())
                        Dim dec = CDec(big) / CDec(Math.Pow(10, scale))
                        v = If(sign = 0, -dec, dec)
                    End If
                Case &H28                                    ' DATE
                    Dim n = r.B()
                    If n > 0 Then v = New DateTime(1, 1, 1).AddDays(r.B() Or (r.B() << 8) Or (r.B() << 16))
                Case &H29, &H2A, &H2B                        ' TIME DATETIME2 DATETIMEOFFSET
                    Dim scale = r.B()
                    Dim n = r.B()
                    If n > 0 Then
                        Dim tlen = n - If(type = &H29, 0, 3) - If(type = &H2B, 2, 0)
                        Dim tb = r.Bytes(tlen)
                        Dim units As Long = 0
                        For k = tlen - 1 To 0 Step -1 : units = (units << 8) Or tb(k) : Next
                        Dim ticks = units * CLng(Math.Pow(10, 7 - scale))
                        If type = &H29 Then
                            v = New DateTime(1900, 1, 1).AddTicks(ticks)
                        Else
                            Dim days = r.B() Or (r.B() << 8) Or (r.B() << 16)
                            v = New DateTime(1, 1, 1).AddDays(days).AddTicks(ticks)
                            If type = &H2B Then r.U16()
                        End If
                    End If
                Case &HE7, &HEF, &HA7, &HAF                  ' NVARCHAR NCHAR VARCHAR CHAR
                    Dim maxLen = r.U16()
                    Dim coll = r.Bytes(5)
                    Dim bytes As Byte()
                    If maxLen = &HFFFF Then
                        bytes = r.Plp()
                    Else
                        Dim n = r.U16()
                        bytes = If(n = &HFFFF, Nothing, r.Bytes(n))
                    End If
                    If bytes IsNot Nothing Then v = If(type = &HE7 OrElse type = &HEF, Encoding.Unicode.GetString(bytes), CollationEncoding(coll).GetString(bytes))
                Case &HA5, &HAD                              ' VARBINARY BINARY
                    Dim maxLen = r.U16()
                    If maxLen = &HFFFF Then
                        Dim b = r.Plp()
                        If b IsNot Nothing Then v = b
                    Else
                        Dim n = r.U16()
                        If n <> &HFFFF Then v = r.Bytes(n)
                    End If
                Case &H22, &H23, &H63                        ' IMAGE TEXT NTEXT
                    r.I32()
                    Dim coll As Byte() = Nothing
                    If type <> &H22 Then coll = r.Bytes(5)
                    Dim n = r.I32()
                    If n >= 0 Then
                        Dim b = r.Bytes(n)
                        v = If(type = &H22, CObj(b), If(type = &H63, Encoding.Unicode.GetString(b), CollationEncoding(coll).GetString(b)))
                    End If
                Case &HF1                                    ' XML
                    If r.B() <> 0 Then r.BVarChar() : r.BVarChar() : r.Pos += r.U16() * 2
                    Dim b = r.Plp()
                    If b IsNot Nothing Then v = Encoding.Unicode.GetString(b)
                ' Types not listed, such as sql_variant and table-valued parameters, raise error
                ' 8016 here, whereas SQL Server accepts both as RPC parameters.
                Case Else
                    Throw New StubError(8016, "parameter " & name & " has TDS type 0x" & type.ToString("X2") & ", which sqlstub does not read.")
            End Select
            Return New KeyValuePair(Of String, Object)(name, v)
        End Function

        Private Function FixedLen(type As Integer) As Integer
            Select Case type
                Case &H30 : Return 1
                Case &H34 : Return 2
                Case &H38 : Return 4
                Case Else : Return 8
            End Select
        End Function

        Private Function Fixed(type As Integer, n As Integer, r As TdsReader) As Object
            Select Case type
                Case &H26
                    Select Case n
                        Case 1 : Return CLng(r.B())
                        Case 2
                            Dim sh = BitConverter.ToInt16(r.Data, r.Pos) : r.Pos += 2 : Return CLng(sh)
                        Case 4 : Return CLng(r.I32())
                        Case Else : Return r.I64()
                    End Select
                Case &H68 : Return r.B() <> 0
                Case &H6D
                    If n = 4 Then
                        Dim f = BitConverter.ToSingle(r.Data, r.Pos) : r.Pos += 4 : Return CDbl(f)
                    End If
                    Dim x = BitConverter.ToDouble(r.Data, r.Pos) : r.Pos += 8 : Return x
                Case &H6E
                    If n = 4 Then Return CDec(r.I32()) / 10000D
                    Dim hi = CLng(r.I32()), lo = CLng(r.U32())
                    Return CDec((hi << 32) Or lo) / 10000D
                Case &H6F
                    If n = 4 Then
                        Dim days = r.U16(), mins = r.U16()
                        Return New DateTime(1900, 1, 1).AddDays(days).AddMinutes(mins)
                    End If
                    Dim dd = r.I32(), ticks = r.U32()
                    Return New DateTime(1900, 1, 1).AddDays(dd).AddMilliseconds(Math.Round(ticks / 0.3))
                Case &H24 : Return New Guid(r.Bytes(16))
            End Select
            r.Pos += n
            Return DBNull.Value
        End Function

        ''' <summary>Code page of a collation (for varchar parameters).</summary>
        Public Function CollationEncoding(coll As Byte()) As Encoding
            Try
                Dim lcid = CInt(coll(0)) Or (CInt(coll(1)) << 8) Or ((CInt(coll(2)) And &HF) << 16)
                ' Any nonzero sort ID is decoded as code page 1252, though SQL Server's sort-ID
                ' collations also use other code pages, such as 437 and 850.
                If coll(4) <> 0 Then Return Encoding.GetEncoding(1252)
                Return Encoding.GetEncoding(Globalization.CultureInfo.GetCultureInfo(lcid).TextInfo.ANSICodePage)
            Catch
                Return Encoding.GetEncoding(28591)
            End Try
        End Function
    End Module

End Namespace
