' Stand-in for SQL Server written for this project (TDS on SQLite), not Microsoft's server: TDS packets, tokens and value encoding.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Namespace SqlStub

    ''' <summary>One TDS message read from the client (all its packets joined).</summary>
    Public Class TdsMessage
        ''' <summary>
        ''' Implements the server side of the TDS wire protocol. TdsIn joins a client's packets into
        ''' one TdsMessage, stopping at the end-of-message status bit, and TdsReader walks that
        ''' payload as little-endian values. TdsOut buffers response tokens and rows in memory and
        ''' cuts them into packets of PacketSize. Callers write tokens, may call FinishLastDone to
        ''' clear DONE_MORE on the last DONE, and then call Send. FlushFull only sends whole
        ''' packets. After either call LastDoneStatusPos is reset, so a DONE written before it can
        ''' no longer be patched.
        ''' </summary>
        Public Type As Byte
        Public Status As Byte
        Public Data As Byte()
    End Class

    ''' <summary>The wire types the stand-in sends in COLMETADATA.</summary>
    Public Enum WireKind
        IntN
        Bit
        Flt
        Dec
        DateTime
        Guid
        NVarChar
        NChar
        VarBin
    End Enum

    ''' <summary>The type of one result column: wire kind plus size (bytes or chars, -1 for max).</summary>
    Public Class ColType
        Public Kind As WireKind
        Public Size As Integer          ' IntN/Flt: bytes; NVarChar/NChar: chars (-1 max); VarBin: bytes (-1 max)
        Public Precision As Byte = 18
        Public Scale As Byte
        Public Sub New(k As WireKind, Optional size As Integer = 0)
            Kind = k : Me.Size = size
        End Sub
    End Class

    ''' <summary>Response writer: collects tokens and sends them as type-4 packets no larger than the packet size.</summary>
    Public Class TdsOut
        Private ReadOnly _s As Stream
        Private _ms As New MemoryStream()
        Private _packetId As Byte = 1
        Public PacketSize As Integer = 4096
        Public LastDoneStatusPos As Long = -1

        Public Sub New(s As Stream)
            _s = s
        End Sub

        Public ReadOnly Property Length As Long
            Get
                Return _ms.Length
            End Get
        End Property

        Public Sub B(v As Integer)
            _ms.WriteByte(CByte(v And &HFF))
        End Sub
        Public Sub U16(v As Integer)
            B(v) : B(v >> 8)
        End Sub
        Public Sub I32(v As Integer)
            B(v) : B(v >> 8) : B(v >> 16) : B(v >> 24)
        End Sub
        Public Sub I64(v As Long)
            Raw(BitConverter.GetBytes(v))
        End Sub
        Public Sub Raw(b As Byte())
            _ms.Write(b, 0, b.Length)
        End Sub
        ''' <summary>B_VARCHAR: one-byte character count, then UTF-16.</summary>
        Public Sub BVarChar(s As String)
            If s Is Nothing Then s = ""
            If s.Length > 255 Then s = s.Substring(0, 255)
            B(s.Length) : Raw(Encoding.Unicode.GetBytes(s))
        End Sub
        ''' <summary>US_VARCHAR: two-byte character count, then UTF-16.</summary>
        Public Sub UsVarChar(s As String)
            If s Is Nothing Then s = ""
            If s.Length > 65535 Then s = s.Substring(0, 65535)
            U16(s.Length) : Raw(Encoding.Unicode.GetBytes(s))
        End Sub

        ''' <summary>Patches a byte already written (used to clear DONE_MORE on the last DONE).</summary>
        Public Sub PatchByte(pos As Long, v As Byte)
            Dim keep = _ms.Position
            _ms.Position = pos : _ms.WriteByte(v) : _ms.Position = keep
        End Sub
        Public Function ByteAt(pos As Long) As Byte
            Return _ms.GetBuffer()(CInt(pos))
        End Function

        ''' <summary>Sends every full packet collected so far (not the end of the message).</summary>
        Public Sub FlushFull()
            Dim body = PacketSize - 8
            If _ms.Length <= body * 4 Then Return
            Dim buf = _ms.ToArray()
            Dim sent = 0
            While buf.Length - sent > body
                SendPacket(4, 0, buf, sent, body)
                sent += body
            End While
            _ms = New MemoryStream()
            _ms.Write(buf, sent, buf.Length - sent)
            LastDoneStatusPos = -1
        End Sub

        ''' <summary>Sends everything as the end of the message.</summary>
        Public Sub Send(Optional type As Byte = 4)
            Dim buf = _ms.ToArray()
            Dim body = PacketSize - 8
            Dim sent = 0
            Do
                Dim n = Math.Min(body, buf.Length - sent)
                Dim last = sent + n >= buf.Length
                SendPacket(type, If(last, CByte(1), CByte(0)), buf, sent, n)
                sent += n
            Loop While sent < buf.Length
            _s.Flush()
            _ms = New MemoryStream()
            LastDoneStatusPos = -1
        End Sub

        Private Sub SendPacket(type As Byte, status As Byte, buf As Byte(), off As Integer, n As Integer)
            Dim h(7) As Byte
            h(0) = type : h(1) = status
            h(2) = CByte((n + 8) >> 8) : h(3) = CByte((n + 8) And &HFF)
            ' The two SPID bytes are always zero in this stub, whereas SQL Server puts the
            ' session's process id in the header of the packets it sends.
            h(4) = 0 : h(5) = 0 : h(6) = _packetId : h(7) = 0
            _packetId = CByte((_packetId + 1) And &HFF)
            _s.Write(h, 0, 8)
            If n > 0 Then _s.Write(buf, off, n)
        End Sub

        ' ---------- tokens ----------

        Public Const DONE_MORE As Integer = &H1
        Public Const DONE_ERROR As Integer = &H2
        Public Const DONE_COUNT As Integer = &H10
        Public Const DONE_ATTN As Integer = &H20

        ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF).</summary>
        Public Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
            B(token)
            LastDoneStatusPos = _ms.Position
            U16(status) : U16(curCmd) : I64(count)
        End Sub

        ''' <summary>Clears DONE_MORE on the last DONE written, making it the final one.</summary>
        Public Sub FinishLastDone()
            If LastDoneStatusPos >= 0 Then PatchByte(LastDoneStatusPos, CByte(ByteAt(LastDoneStatusPos) And Not DONE_MORE))
        End Sub

        ''' <summary>ERROR (0xAA) or INFO (0xAB) token.</summary>
        Public Sub Message(token As Integer, number As Integer, state As Integer, cls As Integer, text As String, server As String)
            Dim body As New TdsOut(Nothing)
            body.I32(number) : body.B(state) : body.B(cls)
            ' The line number is fixed at 1 and the procedure name is always empty, whereas SQL
            ' Server reports the line of the batch or procedure that raised the message.
            body.UsVarChar(text) : body.BVarChar(server) : body.BVarChar("") : body.I32(1)
            Dim bytes = body._ms.ToArray()
            B(token) : U16(bytes.Length) : Raw(bytes)
        End Sub

        Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
            Dim nv = Encoding.Unicode.GetBytes(newValue), ov = Encoding.Unicode.GetBytes(oldValue)
            B(&HE3) : U16(3 + nv.Length + ov.Length)
            B(type) : B(newValue.Length) : Raw(nv) : B(oldValue.Length) : Raw(ov)
        End Sub

        Public Sub EnvChangeBytes(type As Integer, newValue As Byte(), oldValue As Byte())
            B(&HE3) : U16(3 + newValue.Length + oldValue.Length)
            B(type) : B(newValue.Length) : Raw(newValue) : B(oldValue.Length) : Raw(oldValue)
        End Sub

        ' ---------- result sets ----------

        Public Shared ReadOnly Collation As Byte() = {&H4, &H4, &HD0, &H0, &H0}   ' Chinese_Taiwan_Stroke_CI_AS

        Public Sub ColMetadata(names As IList(Of String), types As IList(Of ColType))
            B(&H81) : U16(names.Count)
            For i = 0 To names.Count - 1
                Dim t = types(i)
                I32(0)              ' user type
                ' Every column gets the same nullable and updatable flags and user type 0, whereas
                ' SQL Server reports each column's own flags.
                U16(&H9)            ' nullable, updatable
                Select Case t.Kind
                    Case WireKind.IntN : B(&H26) : B(t.Size)
                    Case WireKind.Bit : B(&H68) : B(1)
                    Case WireKind.Flt : B(&H6D) : B(t.Size)
                    ' Decimal columns are always declared with length 17 and written with 17 bytes
                    ' whatever their precision, whereas SQL Server uses 5, 9, 13 or 17 bytes
                    ' depending on the precision.
                    Case WireKind.Dec : B(&H6A) : B(17) : B(t.Precision) : B(t.Scale)
                    Case WireKind.DateTime : B(&H6F) : B(8)
                    Case WireKind.Guid : B(&H24) : B(16)
                    Case WireKind.NVarChar : B(&HE7) : U16(If(t.Size < 0, &HFFFF, t.Size * 2)) : Raw(Collation)
                    Case WireKind.NChar : B(&HEF) : U16(t.Size * 2) : Raw(Collation)
                    Case WireKind.VarBin : B(&HA5) : U16(If(t.Size < 0, &HFFFF, t.Size))
                End Select
                BVarChar(names(i))
            Next
        End Sub

        ''' <summary>Writes one column value of a ROW token; v is already converted (see Values.ToWire).</summary>
        Public Sub Value(t As ColType, v As Object)
            Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
            Select Case t.Kind
                Case WireKind.IntN
                    If isNull Then B(0) : Return
                    Dim n = CLng(v)
                    B(t.Size)
                    Select Case t.Size
                        Case 1 : B(CInt(n And &HFF))
                        Case 2 : U16(CInt(n And &HFFFF))
                        Case 4 : I32(CInt(n))
                        Case Else : I64(n)
                    End Select
                Case WireKind.Bit
                    If isNull Then B(0) : Return
                    B(1) : B(If(CBool(v), 1, 0))
                Case WireKind.Flt
                    If isNull Then B(0) : Return
                    If t.Size = 4 Then
                        B(4) : Raw(BitConverter.GetBytes(CSng(v)))
                    Else
                        B(8) : Raw(BitConverter.GetBytes(CDbl(v)))
                    End If
                Case WireKind.Dec
                    If isNull Then B(0) : Return
                    Dim d = Decimal.Round(CDec(v), t.Scale, MidpointRounding.AwayFromZero)
                    Dim scaled = Decimal.Truncate(d * CDec(Math.Pow(10, t.Scale)))
                    Dim bits = Decimal.GetBits(scaled)
                    B(17) : B(If(scaled < 0, 0, 1))
                    I32(bits(0)) : I32(bits(1)) : I32(bits(2)) : I32(0)
                Case WireKind.DateTime
                    If isNull Then B(0) : Return
                    Dim dt = CDate(v)
                    ' Values earlier than the minimum of SQL Server's datetime type are silently
                    ' raised to that minimum here, whereas SQL Server rejects them.
                    If dt < New Date(1753, 1, 1) Then dt = New Date(1753, 1, 1)
                    Dim days = CInt((dt.Date - New Date(1900, 1, 1)).TotalDays)
                    Dim ticks = CLng(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3))
                    B(8) : I32(days) : I32(CInt(ticks))
                Case WireKind.Guid
                    If isNull Then B(0) : Return
                    B(16) : Raw(CType(v, Guid).ToByteArray())
                Case WireKind.NVarChar, WireKind.NChar
                    If t.Size < 0 Then
                        Plp(If(isNull, Nothing, Encoding.Unicode.GetBytes(CStr(v))))
                    ElseIf isNull Then
                        U16(&HFFFF)
                    Else
                        Dim bytes = Encoding.Unicode.GetBytes(CStr(v))
                        U16(bytes.Length) : Raw(bytes)
                    End If
                Case WireKind.VarBin
                    If t.Size < 0 Then
                        Plp(If(isNull, Nothing, CType(v, Byte())))
                    ElseIf isNull Then
                        U16(&HFFFF)
                    Else
                        Dim bytes = CType(v, Byte())
                        U16(bytes.Length) : Raw(bytes)
                    End If
            End Select
        End Sub

        ''' <summary>Partially length-prefixed value (for the max types).</summary>
        Private Sub Plp(bytes As Byte())
            If bytes Is Nothing Then I64(-1) : Return
            I64(bytes.Length)
            If bytes.Length > 0 Then I32(bytes.Length) : Raw(bytes)
            I32(0)
        End Sub
    End Class

    ''' <summary>Reads TDS messages from the client.</summary>
    Public Class TdsIn
        Private ReadOnly _s As Stream
        Public Sub New(s As Stream)
            _s = s
        End Sub

        Private Function ReadFully(buf As Byte(), n As Integer) As Boolean
            Dim got = 0
            While got < n
                Dim r = _s.Read(buf, got, n - got)
                If r <= 0 Then Return False
                got += r
            End While
            Return True
        End Function

        ''' <summary>Returns the next whole message, or Nothing when the client has gone.</summary>
        Public Function ReadMessage() As TdsMessage
            Dim ms As New MemoryStream()
            Dim m As New TdsMessage()
            Dim h(7) As Byte
            Do
                If Not ReadFully(h, 8) Then Return Nothing
                Dim len = (CInt(h(2)) << 8) Or h(3)
                If ms.Length = 0 Then m.Type = h(0) : m.Status = h(1)
                If len > 8 Then
                    Dim body(len - 9) As Byte
                    If Not ReadFully(body, len - 8) Then Return Nothing
                    ms.Write(body, 0, body.Length)
                End If
                If (h(1) And 1) <> 0 Then Exit Do
            Loop
            m.Data = ms.ToArray()
            Return m
        End Function
    End Class

    ''' <summary>Cursor over a request payload (little-endian values).</summary>
    Public Class TdsReader
        Public ReadOnly Data As Byte()
        Public Pos As Integer
        Public Sub New(d As Byte(), Optional start As Integer = 0)
            Data = d : Pos = start
        End Sub
        Public ReadOnly Property Remaining As Integer
            Get
                Return Data.Length - Pos
            End Get
        End Property
        Public Function B() As Integer
            Dim v = Data(Pos) : Pos += 1 : Return v
        End Function
        Public Function U16() As Integer
            Dim v = BitConverter.ToUInt16(Data, Pos) : Pos += 2 : Return v
        End Function
        Public Function I32() As Integer
            Dim v = BitConverter.ToInt32(Data, Pos) : Pos += 4 : Return v
        End Function
        Public Function U32() As UInteger
            Dim v = BitConverter.ToUInt32(Data, Pos) : Pos += 4 : Return v
        End Function
        Public Function I64() As Long
            Dim v = BitConverter.ToInt64(Data, Pos) : Pos += 8 : Return v
        End Function
        Public Function Bytes(n As Integer) As Byte()
            Dim r(n - 1) As Byte
            Array.Copy(Data, Pos, r, 0, n) : Pos += n : Return r
        End Function
        Public Function BVarChar() As String
            Dim n = B()
            Dim s = Encoding.Unicode.GetString(Data, Pos, n * 2) : Pos += n * 2 : Return s
        End Function
        ''' <summary>Skips ALL_HEADERS (TDS 7.2+) and returns the transaction descriptor found there.</summary>
        Public Function SkipAllHeaders() As Long
            Dim txn As Long = 0
            If Remaining < 4 Then Return 0
            Dim total = BitConverter.ToInt32(Data, Pos)
            If total < 4 OrElse total > Remaining Then Return 0
            Dim p = Pos + 4
            While p + 6 <= Pos + total
                Dim hl = BitConverter.ToInt32(Data, p)
                Dim ht = BitConverter.ToUInt16(Data, p + 4)
                If ht = 2 AndAlso hl >= 14 Then txn = BitConverter.ToInt64(Data, p + 6)
                If hl <= 0 Then Exit While
                p += hl
            End While
            Pos += total
            Return txn
        End Function
        ''' <summary>Reads a partially length-prefixed value (Nothing for NULL).</summary>
        Public Function Plp() As Byte()
            Dim total = I64()
            If total = -1 Then Return Nothing
            Dim ms As New MemoryStream()
            Do
                Dim n = I32()
                If n = 0 Then Exit Do
                ms.Write(Data, Pos, n) : Pos += n
            Loop
            Return ms.ToArray()
        End Function
    End Class

End Namespace
