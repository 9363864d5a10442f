' Loads every row of table aac01 into the shared dataset, opening and closing a new connection on
' each call.
Imports System.Data.SqlClient
Public Class sysTable
    Public conn As SqlConnection
    Public comm As SqlCommand
    '数据阅读器
    Public reader As New SqlDataAdapter
    Public dataset As New DataSet
    Public Function openConnect() As Integer

        '连接数据库
        Dim MyConnection As New SqlConnection
        Try

            MyConnection.ConnectionString = "data source=dbserver.example;initial catalog=QUERYNET;user id=appuser;password=YOUR_PASSWORD"
            With MyConnection
                '打开数据库连接
                .Open()
                reader.SelectCommand = New SqlCommand("select * from aac01", MyConnection)
                ' Fill adds rows under the "aac01" table name in dataset, so a later call adds to
                ' the rows already held there.
                reader.Fill(dataset, "aac01")
                .Close()
            End With

        Catch ex As Exception
            MsgBox("error" & ex.ToString)
            Return 0
        Finally
            ' This also runs after the error return, so the connection is closed on both paths.
            MyConnection.Close()
        End Try


        ' Returns -1 when the table loaded; 0 is returned after an error was shown.
        Return -1

    End Function


End Class
