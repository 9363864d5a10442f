Option Compare Text
Imports System.Net

Partial Public Class comDB
    Public Shared ErrStr2 As String = ""                '最近一次回傳錯誤的SQL
    ''' <summary>
    ''' While this is above 0, executeSqlInto skips its rewrite and calls executeSql directly.
    ''' </summary>
    Public Shared gconvertSql As Integer                'SQL 一律轉換
    Public Shared gPgmId2 As String = ""                'web 查詢用程式代號
    Public Shared gString1, gString2 As String          '最近一次組成的SQL
    ''' <summary>
    ''' sysGetXml turns a value that starts with this marker into "".
    ''' </summary>
    Public Shared gXmlNull As String = "~@~"            'web 回傳空值標記
    Public Shared gXmlPrvTick As Long                   'web 查詢計時
    Public Shared sXmlVer As Integer                    'web 服務版本
    Public Shared sCompuerMip, sCompuerMip2 As String   'web 查詢附加電腦資訊
    Public Shared sComputerRnd As String = ""           '電腦亂數代號
    Public Shared sDateYM2 As Integer                   '上個月 (yyyMM)
    Public Shared sOpenSession(6) As Integer            '各連線 web 查詢次數
    ''' <summary>
    ''' executeCommand uses index 1 to limit the truncation error mail.
    ''' </summary>
    Public Shared sPMailFirst(6) As Integer             '錯誤通知次數
    Public Shared sQxeMark2 As Integer                  '解碼中
    Public Shared sServerDBCer(6) As String             '各連線伺服器序號
    ''' <summary>
    ''' executeCommand raises this for each mail it sends in sshowMsg mode 3, and stops at 30.
    ''' </summary>
    Public Shared sshowMsgCnt As Integer                '錯誤訊息顯示次數

    ''' <summary> 統計值清除的 set 子句 (lAlias: 資料表別名) </summary>
    Public Shared Function getDelM02Val(lAlias As String) As String
        ' "t" gives " set t.num=0 ", and an empty alias gives " set num=0 ".
        If Len(lAlias) > 0 Then lAlias &= "."
        Return " set " & lAlias & "num=0 "
    End Function

    ''' <summary> web 查詢使用 TLS 1.2 </summary>
    Public Shared Sub getSslPolicy()
        ' Or keeps the protocols already enabled and adds TLS 1.2.
        ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
    End Sub

    ''' <summary> 逾時秒數, 未設定時使用 DBTimeOut </summary>
    Public Shared Function getTimeOut(lTimeOut As Integer) As Integer
        If lTimeOut <= 0 Then Return DBTimeOut
        Return lTimeOut
    End Function

    Public Shared Function rightText(lSou As String, lLen As Integer) As String
        ' Appending "" turns Nothing into "", so the result is never Nothing.
        Return Right(lSou & "", lLen)
    End Function

    ''' <summary> 以參數 (@p0, @p1 ...) 查詢, 傳回資料表 </summary>
    Public Shared Function tableOpenParm(ByVal lDb As Integer, ByVal lSql As String, ParamArray lParm() As Object) As DataTable
        Dim lTable As New DataTable
        dataBaseOpen(lDb)
        ' This always uses SqlClient with DBSet's connection string, whatever the DBSet mode. The
        ' Using blocks close the connection even when an exception is thrown.
        Using lConn As New SqlClient.SqlConnection(DBSet(lDb).connect)
            Using lComm As New SqlClient.SqlCommand(lSql, lConn)
                For i = 0 To lParm.Length - 1
                    ' Parameters are named by position, so the first value is @p0. Nothing is sent
                    ' as DBNull.
                    lComm.Parameters.AddWithValue("@p" & Format(i, "0"), If(lParm(i), DBNull.Value))
                Next
                lConn.Open()
                Using lAdp As New SqlClient.SqlDataAdapter(lComm)
                    lAdp.Fill(lTable)
                End Using
            End Using
        End Using
        Return lTable
    End Function

    ''' <summary> 以參數 (@p0, @p1 ...) 執行, 傳回異動筆數 </summary>
    Public Shared Function executeParm(ByVal lDb As Integer, ByVal lSql As String, ParamArray lParm() As Object) As Integer
        dataBaseOpen(lDb)
        Using lConn As New SqlClient.SqlConnection(DBSet(lDb).connect)
            Using lComm As New SqlClient.SqlCommand(lSql, lConn)
                For i = 0 To lParm.Length - 1
                    lComm.Parameters.AddWithValue("@p" & Format(i, "0"), If(lParm(i), DBNull.Value))
                Next
                lConn.Open()
                ' This returns the affected row count. Exceptions are not caught here and pass to
                ' the caller.
                Return lComm.ExecuteNonQuery()
            End Using
        End Using
    End Function
End Class
