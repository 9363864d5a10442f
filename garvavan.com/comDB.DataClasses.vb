' Turns a JSON array of objects into CSV text, cuts a URL down to its scheme-and-host prefix, and
' declares field-only holder classes and a column-type enum for other comDB code. The two
' functions share no state. The nested classes carry no behaviour; they only group connection,
' table, reader and index settings.
Imports Newtonsoft.Json.Linq
Imports System.Text

Partial Public Class comDB

    '20220328
    Public Function JsonToCsv(ByVal lJsonString As String) As String
        Dim retvalue As String
        Dim sb As New StringBuilder()
        ' An empty array gives an empty string. Any element that is not a JObject makes the cast
        ' in the loop throw.
        Dim array As JArray = JArray.Parse(lJsonString)
        If array.Count = 0 Then
            retvalue = ""
        Else
            ' Column names come only from the first object, so properties that appear only in
            ' later objects are dropped. A missing property gives an empty quoted field through
            ' the ?. chain.
            Dim headers = (CType(array(0), JObject)).Properties.Select(Function(p) p.Name).ToList()
            sb.AppendLine(String.Join(",", headers))
            For Each jtoken As JObject In array
                ' Every value is quoted and inner quotes are doubled. For example,
                ' [{"a":1,"b":"x\"y"}] yields the header a,b and the row "1","x""y".
                Dim values() As String = headers.Select(Function(header) $"""{(jtoken(header))?.ToString()?.Replace("""", """""")}""").ToArray()
                sb.AppendLine(String.Join(",", values))
            Next
            retvalue = sb.ToString()
        End If
        Return retvalue
    End Function

    '** 20210615 取得域名
    Public Shared Function getDomain(ByVal lUrl As String) As String
        Dim retcd As String
        Dim rtnYsz As Integer
        rtnYsz = InStr(10, lUrl, "/", CompareMethod.Text)
        If rtnYsz <= 0 Then
            retcd = ""
        Else
            retcd = Mid(lUrl, 1, rtnYsz)
        End If
        Return retcd
    End Function

    '**--call by dbListen
    Public Class DBCls
        Public mode As Integer = 0
        Public connect As String = ""
        Public uid As String = ""
        Public pwd As String = ""
        Public DS As DataSet
        Public jspMk As Integer = 0
        Public DBNM As String '** 資料庫名稱   widen on 20200421 for MR20131012095249
        Public ServerNm As String
        Public holiday As Integer = 0
        Public timef As Integer = 0
        Public timet As Integer = 0
        Public domain As String '** 域名
    End Class

#Region "mrnorray"

#Region "common1"
    Public Class DBIdxCls
        Public table As String
        Public count As Integer = 0
        ''' <summary>
        ''' VB array bounds are inclusive, so keyfld and attr each hold 17 slots, from 0 to 16.
        ''' </summary>
        Public keyfld(16) As String
        Public keyName As String
        Public attr(16) As Integer
        Public mark As Integer
    End Class
    Public Enum dbType
        dbByte = 1
        dbInteger = 2
        dbBigInt = 3
        ''' <summary>
        ''' dbBigInt and dbLong share the value 3, so they compare equal.
        ''' </summary>
        dbLong = 3
        dbCurrency = 4
        dbSingle = 5
        dbFloat = 6
        dbDouble = 7
        dbChar = 8
        dbText = 9
        dbMemo = 10
        dbLongBinary = 20
    End Enum
#End Region
    Public Class rtnTableCls
        Public ds As DataSet
        Public table As DataTable
        Public tableId As String
        Public reOpen As Integer
        Public rowCount As Integer = 0
        Public dsIdx As Integer
        Public dbIdx As Integer
    End Class
    Public Class RowReader
        Public dbIdx As Integer
        Public conn As SqlClient.SqlConnection
        Public comm As New SqlClient.SqlCommand
        Public Table1 As DataTable
        Public Reader1 As SqlClient.SqlDataReader
        Public Reader2 As OleDb.OleDbDataReader
    End Class
    Public Class TableCls
        Public curPos As Integer = 0
        Public orgtbl As String
        Public tableid As String
        Public dbidx As Integer
        Public dbMode As Integer
        Public openmk As Integer
        Public sql As String
        Public conn1 As SqlClient.SqlConnection
        Public conn2 As OleDb.OleDbConnection
        Public reader1 As SqlClient.SqlDataAdapter
        Public reader2 As OleDb.OleDbDataAdapter
        Public curRow As DataRow
        Public curTable As DataTable
    End Class
#End Region

    Public Shared Sub setKeepConnect(ByVal lKind As Integer)
    End Sub

    Public Class XmlDataType
        Public table(3) As String
        Public tag(3, 20) As String
        Public pre(3, 20) As String
        Public post(3, 20) As String
        Public tagLen(3) As Integer
        Public fldid(50) As String
        Public fldLen As Integer
    End Class

End Class
