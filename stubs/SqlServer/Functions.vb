' Stand-in for SQL Server written for this project (TDS on SQLite), not Microsoft's server: T-SQL functions, LIKE and collation inside SQLite.
Imports System.Collections.Concurrent
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace SqlStub

    Public Module Conv
        Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
        Private ReadOnly DateFormats As String() = {
            "yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd",
            "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss", "yyyy/MM/dd HH:mm:ss.FFFFFFF", "yyyy/MM/dd HH:mm:ss", "yyyy/MM/dd HH:mm",
            "yyyy/MM/dd", "yyyy/M/d", "yyyy/M/d H:mm:ss", "yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyy.MM.dd", "MM/dd/yyyy", "MM/dd/yyyy HH:mm:ss"}
        Public ReadOnly IsoDateRx As New Regex("^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}\.\d{3}$", RegexOptions.Compiled)

        Public Function IsNull(v As Object) As Boolean
            Return v Is Nothing OrElse TypeOf v Is DBNull
        End Function

        Public Function ToDate(v As Object, ByRef d As DateTime) As Boolean
            If IsNull(v) Then Return False
            If TypeOf v Is DateTime Then d = CDate(v) : Return True
            If TypeOf v Is String Then
                Dim s = CStr(v).Trim()
                If DateTime.TryParseExact(s, DateFormats, Inv, DateTimeStyles.AllowWhiteSpaces, d) Then Return True
                Return DateTime.TryParse(s, Inv, DateTimeStyles.AllowWhiteSpaces, d)
            End If
            Dim x As Double
            If ToDouble(v, x) Then
                Try
                    d = New DateTime(1900, 1, 1).AddDays(x) : Return True
                Catch
                End Try
            End If
            Return False
        End Function

        Public Function ToDouble(v As Object, ByRef d As Double) As Boolean
            If IsNull(v) Then Return False
            Select Case True
                Case TypeOf v Is Double, TypeOf v Is Single, TypeOf v Is Decimal, TypeOf v Is Long, TypeOf v Is Integer, TypeOf v Is Short, TypeOf v Is Byte
                    d = Convert.ToDouble(v, Inv) : Return True
                Case TypeOf v Is Boolean
                    d = If(CBool(v), 1, 0) : Return True
                Case TypeOf v Is String
                    Return Double.TryParse(CStr(v).Trim(), NumberStyles.Float Or NumberStyles.AllowThousands, Inv, d)
            End Select
            Return False
        End Function

        Public Function ToText(v As Object) As String
            If IsNull(v) Then Return Nothing
            Select Case True
                Case TypeOf v Is String : Return CStr(v)
                Case TypeOf v Is DateTime : Return CDate(v).ToString(IsoFormat, Inv)
                Case TypeOf v Is Double : Return CDbl(v).ToString("R", Inv)
                Case TypeOf v Is Single : Return CSng(v).ToString("R", Inv)
                Case TypeOf v Is Boolean : Return If(CBool(v), "1", "0")
                Case TypeOf v Is Byte() : Return Encoding.Unicode.GetString(CType(v, Byte()))
                Case TypeOf v Is Guid : Return CType(v, Guid).ToString().ToUpperInvariant()
                Case TypeOf v Is IFormattable : Return CType(v, IFormattable).ToString(Nothing, Inv)
            End Select
            Return v.ToString()
        End Function

        ''' <summary>T-SQL CONVERT/CAST to a SQL type name; Nothing when the value does not convert.</summary>
        Public Function ConvertTo(typeName As String, v As Object, style As Integer) As Object
            If IsNull(v) Then Return DBNull.Value
            Dim m = Regex.Match(typeName.ToLowerInvariant(), "^\s*([a-z0-9_ ]+?)\s*(?:\(\s*(\w+)\s*(?:,\s*(\d+)\s*)?\))?\s*$")
            Dim base = If(m.Success, m.Groups(1).Value, typeName.ToLowerInvariant())
            Dim len = -1
            If m.Success AndAlso m.Groups(2).Success AndAlso m.Groups(2).Value <> "max" Then len = Integer.Parse(m.Groups(2).Value)
            Dim scale = If(m.Success AndAlso m.Groups(3).Success, Integer.Parse(m.Groups(3).Value), 0)
            Dim d As Double, dt As DateTime
            Select Case base
                Case "int", "integer", "bigint", "smallint", "tinyint"
                    ' A string such as '1.5' converts to 1 here, and a non-numeric string gives
                    ' NULL, whereas SQL Server's CONVERT to int rejects both with a conversion
                    ' error.
                    If ToDouble(v, d) Then Return CLng(Math.Truncate(d))
                    Return DBNull.Value
                Case "float", "real", "double precision"
                    If ToDouble(v, d) Then Return d
                    Return DBNull.Value
                Case "decimal", "numeric", "money", "smallmoney", "dec"
                    If ToDouble(v, d) Then Return Math.Round(d, If(base.EndsWith("money"), 4, scale), MidpointRounding.AwayFromZero)
                    Return DBNull.Value
                Case "bit"
                    If ToDouble(v, d) Then Return If(d <> 0, 1L, 0L)
                    If TypeOf v Is String AndAlso String.Equals(CStr(v).Trim(), "true", StringComparison.OrdinalIgnoreCase) Then Return 1L
                    If TypeOf v Is String AndAlso String.Equals(CStr(v).Trim(), "false", StringComparison.OrdinalIgnoreCase) Then Return 0L
                    Return DBNull.Value
                Case "datetime", "smalldatetime", "datetime2", "date"
                    If TypeOf v Is String AndAlso style > 0 Then
                        Dim f = StyleFormat(style)
                        If f IsNot Nothing AndAlso DateTime.TryParseExact(CStr(v).Trim(), f, Inv, DateTimeStyles.AllowWhiteSpaces, dt) Then Return dt.ToString(IsoFormat, Inv)
                    End If
                    If ToDate(v, dt) Then Return If(base = "date", dt.Date, dt).ToString(IsoFormat, Inv)
                    Return DBNull.Value
                Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname"
                    Dim s As String
                    If TypeOf v Is String AndAlso IsoDateRx.IsMatch(CStr(v)) AndAlso style >= 0 Then
                        dt = DateTime.ParseExact(CStr(v), IsoFormat, Inv)
                        s = dt.ToString(If(StyleFormat(style), "MMM d yyyy h:mmtt"), Inv)
                    ElseIf TypeOf v Is Double Then
                        s = CDbl(v).ToString("0.#####", Inv)
                    Else
                        s = ToText(v)
                    End If
                    If len < 0 AndAlso Not m.Groups(2).Success Then len = 30
                    If len >= 0 AndAlso s.Length > len Then s = s.Substring(0, len)
                    If (base = "char" OrElse base = "nchar") AndAlso len > 0 Then s = s.PadRight(len)
                    Return s
                Case "uniqueidentifier"
                    Dim g As Guid
                    If Guid.TryParse(ToText(v), g) Then Return g.ToString().ToUpperInvariant()
                    Return DBNull.Value
                Case "varbinary", "binary", "image"
                    If TypeOf v Is Byte() Then Return v
                    Return Encoding.Unicode.GetBytes(ToText(v))
            End Select
            Return v
        End Function

        Public Function StyleFormat(style As Integer) As String
            Select Case style
                Case 1 : Return "MM/dd/yy"
                Case 101 : Return "MM/dd/yyyy"
                Case 2 : Return "yy.MM.dd"
                Case 102 : Return "yyyy.MM.dd"
                Case 3 : Return "dd/MM/yy"
                Case 103 : Return "dd/MM/yyyy"
                Case 104 : Return "dd.MM.yyyy"
                Case 105 : Return "dd-MM-yyyy"
                Case 108, 8 : Return "HH:mm:ss"
                Case 111 : Return "yyyy/MM/dd"
                Case 11 : Return "yy/MM/dd"
                Case 112 : Return "yyyyMMdd"
                Case 12 : Return "yyMMdd"
                Case 114 : Return "HH:mm:ss:fff"
                Case 120, 20 : Return "yyyy-MM-dd HH:mm:ss"
                Case 121, 21, 25 : Return "yyyy-MM-dd HH:mm:ss.fff"
                Case 126, 127 : Return "yyyy-MM-ddTHH:mm:ss.fff"
                Case 23 : Return "yyyy-MM-dd"
            End Select
            Return Nothing
        End Function

        ''' <summary>T-SQL LIKE pattern as a .NET regular expression (%, _, [set], [^set]; case-insensitive).</summary>
        Private ReadOnly LikeCache As New ConcurrentDictionary(Of String, Regex)

        Public Function LikeMatch(pattern As String, value As String, escape As Char?) As Boolean
            Dim key = If(escape.HasValue, escape.Value & ChrW(0), "") & pattern
            Dim rx As Regex = Nothing
            If Not LikeCache.TryGetValue(key, rx) Then
                Dim sb As New StringBuilder("^")
                Dim i = 0
                While i < pattern.Length
                    Dim c = pattern(i)
                    If escape.HasValue AndAlso c = escape.Value AndAlso i + 1 < pattern.Length Then
                        sb.Append(Regex.Escape(pattern(i + 1).ToString())) : i += 2 : Continue While
                    End If
                    Select Case c
                        Case "%"c : sb.Append(".*")
                        Case "_"c : sb.Append(".")
                        Case "["c
                            Dim j = pattern.IndexOf("]"c, i + 1)
                            If j < 0 Then
                                sb.Append("\[")
                            Else
                                Dim body = pattern.Substring(i + 1, j - i - 1)
                                Dim neg = body.StartsWith("^")
                                If neg Then body = body.Substring(1)
                                sb.Append("[").Append(If(neg, "^", "")).Append(body.Replace("\", "\\").Replace("[", "\[")).Append("]")
                                i = j
                            End If
                        Case Else : sb.Append(Regex.Escape(c.ToString()))
                    End Select
                    i += 1
                End While
                sb.Append("$")
                rx = New Regex(sb.ToString(), RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant)
                If LikeCache.Count > 5000 Then LikeCache.Clear()
                LikeCache(key) = rx
            End If
            Return rx.IsMatch(value)
        End Function
    End Module

    ' ---------------------------------------------------------------- collation: case-insensitive, trailing spaces ignored

    <SqliteFunction(Name:="TSQL", FuncType:=FunctionType.Collation)>
    Public Class TsqlCollation
        Inherits SqliteFunction
        Public Overrides Function Compare(a As String, b As String) As Integer
            Return String.Compare(a.TrimEnd(" "c), b.TrimEnd(" "c), StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    ' ---------------------------------------------------------------- LIKE with T-SQL patterns

    <SqliteFunction(Name:="like", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class FnLike
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If IsNull(args(0)) OrElse IsNull(args(1)) Then Return DBNull.Value
            Return If(LikeMatch(ToText(args(0)), ToText(args(1)), Nothing), 1L, 0L)
        End Function
    End Class

    <SqliteFunction(Name:="like", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Public Class FnLike3
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If IsNull(args(0)) OrElse IsNull(args(1)) Then Return DBNull.Value
            Dim esc = ToText(args(2))
            Return If(LikeMatch(ToText(args(0)), ToText(args(1)), If(String.IsNullOrEmpty(esc), CType(Nothing, Char?), esc(0))), 1L, 0L)
        End Function
    End Class

    ' ---------------------------------------------------------------- scalar functions

    ''' <summary>Base for the T-SQL scalar functions: NULL in, NULL out unless the function says otherwise.</summary>
    Public MustInherit Class TsqlFn
        Inherits SqliteFunction
        Protected Overridable ReadOnly Property NullIn As Boolean = True
        Public Overrides Function Invoke(args As Object()) As Object
            If NullIn AndAlso args.Length > 0 AndAlso IsNull(args(0)) Then Return DBNull.Value
            Try
                Dim r = Run(args)
                ' Any exception thrown inside Run comes back as NULL in this stub, where SQL
                ' Server would stop the statement with an error.
                Return If(r, DBNull.Value)
            Catch ex As Exception
                Return DBNull.Value
            End Try
        End Function
        Protected MustOverride Function Run(a As Object()) As Object
        Protected Shared Function Int(v As Object) As Integer
            Dim d As Double
            If ToDouble(v, d) Then Return CInt(Math.Truncate(d))
            Return 0
        End Function
    End Class

    <SqliteFunction(Name:="len", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class FnLen
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            Return CLng(ToText(a(0)).TrimEnd(" "c).Length)
        End Function
    End Class

    <SqliteFunction(Name:="datalength", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class FnDataLength
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            If TypeOf a(0) Is Byte() Then Return CLng(CType(a(0), Byte()).Length)
            ' Every string counts two bytes a character here, as for nvarchar, whereas SQL Server
            ' counts one byte a character for a single-byte varchar. Every value that is not
            ' binary, a string or a double gives 4, whereas SQL Server gives 8 for a bigint.
            If TypeOf a(0) Is String Then Return CLng(CStr(a(0)).Length * 2)
            If TypeOf a(0) Is Double Then Return 8L
            Return 4L
        End Function
    End Class

    <SqliteFunction(Name:="tsql_left", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class FnLeft
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            ' A negative length gives an empty string here, whereas SQL Server raises an invalid
            ' length error for LEFT.
            Dim s = ToText(a(0)), n = Math.Max(0, Int(a(1)))
            Return If(s.Length <= n, s, s.Substring(0, n))
        End Function
    End Class

    <SqliteFunction(Name:="tsql_right", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class FnRight
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            ' A negative length gives an empty string here, whereas SQL Server raises an invalid
            ' length error for RIGHT.
            Dim s = ToText(a(0)), n = Math.Max(0, Int(a(1)))
            Return If(s.Length <= n, s, s.Substring(s.Length - n))
        End Function
    End Class

    <SqliteFunction(Name:="charindex", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public Class FnCharIndex
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            If IsNull(a(1)) Then Return Nothing
            Dim start = If(a.Length > 2, Math.Max(1, Int(a(2))), 1)
            Dim s = ToText(a(1))
            If start > s.Length Then Return 0L
            Return CLng(s.IndexOf(ToText(a(0)), start - 1, StringComparison.OrdinalIgnoreCase) + 1)
        End Function
    End Class

    <SqliteFunction(Name:="isnumeric", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class FnIsNumeric
        Inherits TsqlFn
        Protected Overrides ReadOnly Property NullIn As Boolean = False
        Protected Overrides Function Run(a As Object()) As Object
            Dim d As Double
            ' Only text that Double.TryParse accepts counts as numeric here, so '$' or '+' on its
            ' own gives 0, whereas SQL Server's ISNUMERIC gives 1 for such currency and sign
            ' characters.
            Return If(ToDouble(a(0), d), 1L, 0L)
        End Function
    End Class

    <SqliteFunction(Name:="str", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public Class FnStr
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            Dim d As Double
            If Not ToDouble(a(0), d) Then Return Nothing
            Dim len = If(a.Length > 1, Int(a(1)), 10), dec = If(a.Length > 2, Int(a(2)), 0)
            Dim s = Math.Round(d, dec, MidpointRounding.AwayFromZero).ToString("F" & dec.ToString(), Inv)
            If s.Length > len Then Return New String("*"c, len)
            Return s.PadLeft(len)
        End Function
    End Class

    <SqliteFunction(Name:="space", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class FnSpace
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            ' A negative count gives an empty string here, whereas SQL Server's SPACE returns
            ' NULL.
            Return New String(" "c, Math.Max(0, Int(a(0))))
        End Function
    End Class

    <SqliteFunction(Name:="replicate", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class FnReplicate
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            Dim sb As New StringBuilder()
            ' A negative or NULL count runs the loop zero times and gives an empty string, whereas
            ' SQL Server's REPLICATE returns NULL in both cases.
            For i = 1 To Int(a(1)) : sb.Append(ToText(a(0))) : Next
            Return sb.ToString()
        End Function
    End Class

    <SqliteFunction(Name:="concat", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public Class FnConcat
        Inherits TsqlFn
        Protected Overrides ReadOnly Property NullIn As Boolean = False
        Protected Overrides Function Run(a As Object()) As Object
            Dim sb As New StringBuilder()
            For Each x In a
                If Not IsNull(x) Then sb.Append(ToText(x))
            Next
            Return sb.ToString()
        End Function
    End Class

    <SqliteFunction(Name:="newid", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Public Class FnNewId
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            Return Guid.NewGuid().ToString().ToUpperInvariant()
        End Function
    End Class

    <SqliteFunction(Name:="ceiling", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class FnCeiling
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            If TypeOf a(0) Is Long Then Return a(0)
            Dim d As Double
            Return If(ToDouble(a(0), d), CObj(Math.Ceiling(d)), Nothing)
        End Function
    End Class

    <SqliteFunction(Name:="floor", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class FnFloor
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            If TypeOf a(0) Is Long Then Return a(0)
            Dim d As Double
            Return If(ToDouble(a(0), d), CObj(Math.Floor(d)), Nothing)
        End Function
    End Class

    <SqliteFunction(Name:="power", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class FnPower
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            Dim x As Double, y As Double
            ' The result is always a double, so POWER(2, -2) gives 0.25 here, whereas SQL Server
            ' returns the type of the first argument and gives 0 for an integer base.
            If ToDouble(a(0), x) AndAlso ToDouble(a(1), y) Then Return Math.Pow(x, y)
            Return Nothing
        End Function
    End Class

    <SqliteFunction(Name:="year", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class FnYear
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            Dim d As DateTime
            Return If(ToDate(a(0), d), CObj(CLng(d.Year)), Nothing)
        End Function
    End Class

    <SqliteFunction(Name:="month", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class FnMonth
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            Dim d As DateTime
            Return If(ToDate(a(0), d), CObj(CLng(d.Month)), Nothing)
        End Function
    End Class

    <SqliteFunction(Name:="day", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class FnDay
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            Dim d As DateTime
            Return If(ToDate(a(0), d), CObj(CLng(d.Day)), Nothing)
        End Function
    End Class

    <SqliteFunction(Name:="tsql_format", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public Class FnFormat
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            ' Formatting always uses the invariant culture. A third, culture argument is accepted
            ' but ignored, whereas SQL Server's FORMAT applies it.
            Dim f = ToText(a(1))
            Dim d As DateTime, x As Double
            If TypeOf a(0) Is Long Then Return CLng(a(0)).ToString(f, Inv)
            If TypeOf a(0) Is Double Then Return CDbl(a(0)).ToString(f, Inv)
            If ToDate(a(0), d) Then Return d.ToString(f, Inv)
            If ToDouble(a(0), x) Then Return x.ToString(f, Inv)
            Return Nothing
        End Function
    End Class

    <SqliteFunction(Name:="tsql_convert", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public Class FnConvert
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            Try
                Dim style = 0
                If args.Length > 2 AndAlso Not IsNull(args(2)) Then style = CInt(Convert.ToInt64(args(2)))
                ' A conversion that fails gives NULL here, like TRY_CONVERT, whereas SQL Server's
                ' CONVERT and CAST raise an error.
                Return If(ConvertTo(ToText(args(0)), args(1), style), DBNull.Value)
            Catch
                Return DBNull.Value
            End Try
        End Function
    End Class

    <SqliteFunction(Name:="tsql_objname", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class FnObjName
        Inherits TsqlFn
        Protected Overrides Function Run(a As Object()) As Object
            Dim s = ToText(a(0))
            Dim p = s.LastIndexOf("."c)
            If p >= 0 Then s = s.Substring(p + 1)
            Return s.Trim("["c, "]"c, """"c)
        End Function
    End Class

    ''' <summary>Date parts for DATEADD/DATEDIFF/DATEPART.</summary>
    Public Module DateParts
        Public Function Norm(p As String) As String
            Select Case p.ToLowerInvariant()
                Case "year", "yy", "yyyy" : Return "year"
                Case "quarter", "qq", "q" : Return "quarter"
                Case "month", "mm", "m" : Return "month"
                Case "dayofyear", "dy", "y" : Return "dayofyear"
                Case "day", "dd", "d" : Return "day"
                Case "week", "wk", "ww" : Return "week"
                Case "weekday", "dw", "w" : Return "weekday"
                Case "hour", "hh" : Return "hour"
                Case "minute", "mi", "n" : Return "minute"
                Case "second", "ss", "s" : Return "second"
                Case "millisecond", "ms" : Return "millisecond"
            End Select
            Return p.ToLowerInvariant()
        End Function
    End Module

    <SqliteFunction(Name:="tsql_dateadd", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Public Class FnDateAdd
        Inherits TsqlFn
        Protected Overrides ReadOnly Property NullIn As Boolean = False
        Protected Overrides Function Run(a As Object()) As Object
            Dim d As DateTime, n As Double
            If Not ToDate(a(2), d) OrElse Not ToDouble(a(1), n) Then Return Nothing
            Dim k = CInt(Math.Truncate(n))
            ' A date part that is not listed leaves the date unchanged, whereas SQL Server rejects
            ' an invalid date part with an error.
            Select Case Norm(ToText(a(0)))
                Case "year" : d = d.AddYears(k)
                Case "quarter" : d = d.AddMonths(3 * k)
                Case "month" : d = d.AddMonths(k)
                Case "day", "dayofyear", "weekday" : d = d.AddDays(k)
                Case "week" : d = d.AddDays(7 * k)
                Case "hour" : d = d.AddHours(k)
                Case "minute" : d = d.AddMinutes(k)
                Case "second" : d = d.AddSeconds(k)
                Case "millisecond" : d = d.AddMilliseconds(k)
            End Select
            Return d.ToString(IsoFormat, Inv)
        End Function
    End Class

    <SqliteFunction(Name:="tsql_datediff", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Public Class FnDateDiff
        Inherits TsqlFn
        Protected Overrides ReadOnly Property NullIn As Boolean = False
        Protected Overrides Function Run(a As Object()) As Object
            Dim x As DateTime, y As DateTime
            If Not ToDate(a(1), x) OrElse Not ToDate(a(2), y) Then Return Nothing
            Select Case Norm(ToText(a(0)))
                Case "year" : Return CLng(y.Year - x.Year)
                Case "quarter" : Return CLng((y.Year - x.Year) * 4 + ((y.Month - 1) \ 3 - (x.Month - 1) \ 3))
                Case "month" : Return CLng((y.Year - x.Year) * 12 + y.Month - x.Month)
                Case "week" : Return CLng(Math.Floor((y.Date.AddDays(-CInt(y.DayOfWeek)) - x.Date.AddDays(-CInt(x.DayOfWeek))).TotalDays / 7))
                Case "hour" : Return CLng(Math.Floor((New DateTime(y.Year, y.Month, y.Day, y.Hour, 0, 0) - New DateTime(x.Year, x.Month, x.Day, x.Hour, 0, 0)).TotalHours))
                Case "minute" : Return CLng(Math.Floor((y.AddSeconds(-y.Second).AddMilliseconds(-y.Millisecond) - x.AddSeconds(-x.Second).AddMilliseconds(-x.Millisecond)).TotalMinutes))
                Case "second" : Return CLng(Math.Floor((y.AddMilliseconds(-y.Millisecond) - x.AddMilliseconds(-x.Millisecond)).TotalSeconds))
                Case "millisecond" : Return CLng((y - x).TotalMilliseconds)
                ' An unknown date part falls through to a count of days here, whereas SQL Server
                ' rejects it with an error.
                Case Else : Return CLng((y.Date - x.Date).TotalDays)
            End Select
        End Function
    End Class

    <SqliteFunction(Name:="tsql_datepart", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class FnDatePart
        Inherits TsqlFn
        Protected Overrides ReadOnly Property NullIn As Boolean = False
        Protected Overrides Function Run(a As Object()) As Object
            Dim d As DateTime
            If Not ToDate(a(1), d) Then Return Nothing
            Select Case Norm(ToText(a(0)))
                Case "year" : Return CLng(d.Year)
                Case "quarter" : Return CLng((d.Month - 1) \ 3 + 1)
                Case "month" : Return CLng(d.Month)
                Case "dayofyear" : Return CLng(d.DayOfYear)
                Case "day" : Return CLng(d.Day)
                Case "week" : Return CLng(Inv.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday))
                ' Sunday is always day 1 and weeks always start on Sunday here. In SQL Server this
                ' holds only while SET DATEFIRST is 7.
                Case "weekday" : Return CLng(CInt(d.DayOfWeek) + 1)
                Case "hour" : Return CLng(d.Hour)
                Case "minute" : Return CLng(d.Minute)
                Case "second" : Return CLng(d.Second)
                Case "millisecond" : Return CLng(d.Millisecond)
            End Select
            Return Nothing
        End Function
    End Class

    <SqliteFunction(Name:="tsql_datename", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class FnDateName
        Inherits TsqlFn
        Protected Overrides ReadOnly Property NullIn As Boolean = False
        Protected Overrides Function Run(a As Object()) As Object
            Dim d As DateTime
            If Not ToDate(a(1), d) Then Return Nothing
            Select Case Norm(ToText(a(0)))
                ' Month and weekday names are always English from the invariant culture here,
                ' whereas SQL Server's DATENAME uses the session language.
                Case "month" : Return d.ToString("MMMM", Inv)
                Case "weekday" : Return d.ToString("dddd", Inv)
            End Select
            Return New FnDatePart().Invoke(a).ToString()
        End Function
    End Class

    Public Module FunctionSetup
        Private _done As Boolean
        ''' <summary>Registers every function and the collation once, before the first connection opens.</summary>
        Public Sub RegisterAll()
            If _done Then Return
            _done = True
            For Each t In GetType(FunctionSetup).Assembly.GetTypes()
                If t.IsSubclassOf(GetType(SqliteFunction)) AndAlso Not t.IsAbstract AndAlso t.GetCustomAttributes(GetType(SqliteFunctionAttribute), False).Length > 0 Then
                    SqliteFunction.RegisterFunction(t)
                End If
            Next
        End Sub
    End Module

End Namespace
