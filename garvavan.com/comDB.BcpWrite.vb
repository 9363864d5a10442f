' Builds a bcp format file from a DataTable's columns, then turns rows into delimited text lines
' that are buffered and added to a matching .txt file, using "[!]" between fields and "{!}" after
' the last field unless other markers are already set. Any row holding a string that cannot
' round-trip through Big5 goes out as a SQL INSERT instead of a text line. All state lives in
' shared g-prefixed fields, so bcpGenFile must run first to set the table, type codes, column map,
' markers and buffer. After that, bcpWriteRow or bcpWriteFile is called once per row. When enough
' blocks have been flushed, checkBcpShell and runBcpShell hand over to bcpShell.
Option Compare Text
Imports System.Data.SqlClient
Imports System.Text.Encoding
Imports System.Text
Imports System.Runtime.InteropServices
Partial Public Class comDB

    Public Shared Function bcpGenFile(ByVal lIdx As Integer, ByVal lTableNm As String, ByVal lSouFile As String, ByVal lSql As String) As String
        gBcpPreSql = lSql
        ' The pre-SQL runs here, before the table is opened, and runs again at the end of the
        ' DataTable overload.
        If Len(gBcpPreSql) > 0 Then executeSqlSelf(gBcpPreSql)

        If gBcpDb = 0 Then gBcpDb = 1
        ' The query returns no rows, so only the column schema is loaded into slot lIdx.
        tableOpen(gBcpDb, lIdx, "select top (0) * from " & lTableNm & " where 0=1", lTableNm)
        Return bcpGenFile(tableGetSource(lIdx), lTableNm, lSouFile)
    End Function

    Public Shared Function bcpGenFile(ByVal lTable As DataTable, ByVal lTableId As String, ByVal lSouFile As String) As String
        Dim I As Integer
        Dim vStr, vVerStr, lFmtFile As String

        Err.Clear()
        ' Errors are skipped from here on, so Kill on a missing .fmt or .txt file does not stop
        ' setup.
        On Error Resume Next
        bcpInit()
        If gBigEncode Is Nothing Then gBigEncode = System.Text.Encoding.GetEncoding("Big5")
        gBcpKey = ""
        gBcpPreSql2.Clear()

        gBcpDs = lTable
        gBCPTable = lTableId
        gBCPLen = 0
        gBcpInsert = Val(common.getCmdAssign("BCPINS"))

        Dim lVerStr, lFldTxt As String
        Dim lVerNo As Integer

        lVerStr = common.getCmdAssign("SQLVER")
        lFldTxt = common.getCmdAssign("SQLCHAR")
        ' Both assignments sit in the Then part of the first If, so the connection-string test
        ' runs only when SQLVER gives no version: no version gives "10.0", and a matching
        ' connection gives "11.0".
        If Val(lVerStr) = 0 Then lVerStr = "10.0" : If InStr(1, DBSet(1).connect, "fenrobex", vbTextCompare) > 0 OrElse InStr(1, DBSet(1).connect, "=sou", vbTextCompare) > 0 Then lVerStr = "11.0"
        lVerNo = Val(lVerStr)

        If Len(lFldTxt) = 0 Then lFldTxt = "SQLCHAR"

        lFmtFile = lSouFile
        ' With no file name given, a random 6-character prefix is joined to the first 10
        ' characters of the table id: "Orders" gives a prefix followed by "Orders".
        If Len(lFmtFile) = 0 Then lFmtFile = common.getRandom(6) & Trim(Mid(lTableId & " ", 1, 10))
        gBcpFile = lFmtFile

        Kill(lFmtFile & ".fmt")
        Kill(lFmtFile & ".txt")

        vVerStr = Format(lVerStr, "") & common.sRtnMark
        vVerStr = vVerStr & Format(gBcpDs.Columns.Count, "") & common.sRtnMark

        If Len(gBcpFldMk) = 0 Then gBcpFldMk = "[!]"
        If Len(gBcpEndMk) = 0 Then gBcpEndMk = "{!}"

        If Val(common.getCmdAssign("BCPBAT")) > 0 Then
            gBcpBatchSize = Val(common.getCmdAssign("BCPBAT"))
            ' With a batch size set, the row terminator must end in a newline, so "{!}" becomes
            ' "{!}" followed by vbNewLine.
            If InStr(gBcpEndMk, vbNewLine, vbTextCompare) > 0 = False Then gBcpEndMk = gBcpEndMk & vbNewLine
        End If

        gBcpFldCnt = gBcpDs.Columns.Count
        ReDim gBcpMapIdx(gBcpFldCnt)
        ReDim gBcpType(gBcpFldCnt)
        gBcpUpdateSql = ""
        For I = 0 To gBcpDs.Columns.Count - 1
            gBcpMapIdx(I) = I
            vVerStr = vVerStr & Format(I + 1, "") & vbTab & lFldTxt & vbTab
            vStr = LCase(gBcpDs.Columns(I).ColumnName)
            gBcpType(I) = getDataType(gBcpDs.Columns(I).DataType)
            ' Each column except any whose name contains "sysseq" adds a fragment such as
            ' ",orders.qty=b.qty" to the shared update text.
            If InStr(vStr, "sysseq", vbTextCompare) = 0 Then gBcpUpdateSql = gBcpUpdateSql & "," & gBCPTable & "." & vStr & "=b." & vStr
            ' Each format line holds host order, data type, prefix length 0, a data length, the
            ' terminator, server order and column name. gBCPLen adds an estimated row width per
            ' column: 5 for codes 0–9, 30 for 10–19, 500 for the rest.
            Select Case gBcpType(I)
                Case 0 To 9
                    vVerStr = vVerStr & "0" & vbTab & "30"
                    gBCPLen = gBCPLen + 5
                Case 10 To 19 'varchar 可使用 SQLCHAR
                    If gBcpDs.Columns(I).MaxLength > 0 Then
                        vVerStr = vVerStr & "0" & vbTab & Format(gBcpDs.Columns(I).MaxLength, "0")
                    Else
                        ' A string column with no MaxLength gets length 4000 if its name suggests
                        ' free text, else 255.
                        If InStr(vStr, "remark", vbTextCompare) > 0 _
                         OrElse InStr(vStr, "rmk", vbTextCompare) > 0 _
                         OrElse InStr(vStr, "reason", vbTextCompare) > 0 _
                         OrElse InStr(vStr, "desc", vbTextCompare) > 0 _
                         OrElse InStr(vStr, "content", vbTextCompare) > 0 _
                         OrElse InStr(vStr, "text", vbTextCompare) > 0 Then
                            vVerStr = vVerStr & "0" & vbTab & "4000"
                        Else
                            vVerStr = vVerStr & "0" & vbTab & "255"
                        End If
                    End If
                    gBCPLen = gBCPLen + 30
                Case Else
                    Select Case lVerNo
                        Case Is < 10
                            vVerStr = vVerStr & "0" & vbTab & "0"
                        Case Else
                            vVerStr = vVerStr & "0" & vbTab & "0"
                    End Select
                    gBCPLen = gBCPLen + 500
            End Select

            ' Only the last column gets the row terminator; every other column ends with the field
            ' marker.
            If I = gBcpDs.Columns.Count - 1 Then
                vVerStr = vVerStr & vbTab & """" & gBcpEndMk & """"
            Else
                vVerStr = vVerStr & vbTab & """" & gBcpFldMk & """"
            End If

            vVerStr = vVerStr & vbTab & Format(I + 1, "") & vbTab & gBcpDs.Columns(I).ColumnName
            If lVerNo >= 10 Then
                ' From version 10 on, an empty collation field "" ends each column line.
                vVerStr = vVerStr & vbTab & """"""
            End If
            vVerStr = vVerStr & common.sRtnMark
        Next

        gBcpFmtText = vVerStr
        comIO.writeFileText(1, lFmtFile & ".fmt", vVerStr, 0)
        gBcpTableTmp = gBCPTable
        gBcpTableTmpKey = 0
        gBcpUniCode = 0
        ' With gBCPDup set, rows are aimed at an empty copy of the target table made by SELECT
        ' INTO, with an extra sysseq1 column when gBcpSeqFld is nonzero.
        If gBCPDup > 0 Then
            gBcpTableTmp = getTmpTable(gBCPTable)
            If gBcpSeqFld = 0 Then
                executeSql(gBcpDb, "select top (0) * into " & gBcpTableTmp & " from " & gBCPTable & " with(nolock) where 1= 2")
            Else
                executeSql(gBcpDb, "select top (0) *,1000000000 sysseq1 into " & gBcpTableTmp & " from " & gBCPTable & " with(nolock) where 1= 2")
            End If

        End If

        ' Counters and the text buffer are reset here, so rows from an earlier run are never mixed
        ' into this file.
        ReDim gBcpAmt(gBcpFldCnt)
        gBcpUniCnt = 0
        gBcpTotCnt = 0
        gBcpErrCnt = 0
        gBcpBlockCnt = 0
        gBcpBuf = New System.Text.StringBuilder
        If Len(gBcpPreSql) > 0 Then executeSql(gBcpPreSql)
        Return gBcpFile
    End Function

    Public Shared Sub bcpClear()
        Err.Clear()
        On Error Resume Next
        ' Rows of the shared table are dropped only while gBcpWrite is set; setBcpKeep turns it
        ' off so they are kept.
        If gBcpWrite Then

            If Not IsNothing(gBcpDs) Then gBcpDs.Clear()
        End If
    End Sub

    Public Shared Sub bcpWriteRow(ByVal lRow As DataRow)
        Dim vFieldCnt As Integer
        Dim vBuf As New System.Text.StringBuilder(512)
        Dim vNoProc As Integer
        Dim vDataMark As Boolean
        vFieldCnt = gBcpFldCnt
        vNoProc = gBcpNoProc
        ' Text is built only when gBcpMark is positive and gBcpNoProc is zero; otherwise the loop
        ' appends nothing and the row goes down the insert path.
        vDataMark = gBcpMark > 0 AndAlso vNoProc = 0

        Try
            For I As Integer = 0 To vFieldCnt - 1
                Dim amt As Object = lRow(I)
                Dim isNullDB As Boolean = amt Is Nothing OrElse IsDBNull(amt)
                Dim fieldType As Integer = gBcpType(I)
                If vDataMark Then
                    ' Nulls are written as 0 for codes 0–9, 1911/1/1 for code 30 and a single
                    ' space for the rest, so no field is empty between markers.
                    If isNullDB = True Then
                        Select Case fieldType
                            Case 0 To 9
                                vBuf.Append("0")
                            Case 30
                                vBuf.Append("1911/1/1")
                            Case Else
                                vBuf.Append(" ")
                        End Select
                    Else
                        Select Case fieldType
                            Case 0 To 9
                                vBuf.Append(amt.ToString())
                            Case 30
                                ' DirectCast needs a real Date here. Any other value throws,
                                ' and the Catch below shows the error, as bcpWriteFile does.
                                vBuf.Append(DirectCast(amt, Date).ToString("yyyy/MM/dd"))
                            Case Else
                                Dim sAmt As String = amt.ToString().TrimEnd()
                                If sAmt.Length = 0 Then
                                    vBuf.Append(" ")
                                Else
                                    ' Quotes are kept as-is in the text-file value;
                                    ' bcpInsert doubles them only inside its SQL literal.
                                    vBuf.Append(sAmt)
                                    ' One string that Big5 cannot hold switches the whole row from
                                    ' the text file to a SQL insert.
                                    If vNoProc = 0 AndAlso checkUnicode(sAmt) <> 0 Then
                                        vNoProc = 1
                                    End If
                                End If
                        End Select
                    End If

                    If I = vFieldCnt - 1 Then
                        vBuf.Append(gBcpEndMk)
                    Else
                        vBuf.Append(gBcpFldMk)
                    End If
                End If
            Next
            ' Quick Function 運算: 要寫入, 沒有 Error 資料
            If gBcpMark = 1 AndAlso vNoProc = 0 Then
                If gBCPDup > 0 Then bcpInsert(2, lRow)
                bcpWrite(vBuf.ToString())
            Else
                ' For a non-Big5 row in duplicate mode, the existing row with the same key is
                ' deleted first, so the insert below replaces it. gBcpMark 2 runs the delete at
                ' once; other values batch it.
                If vNoProc = 1 AndAlso gBCPDup > 0 Then
                    Dim vWhere1 As String
                    vWhere1 = getKeyWhere(gBCPTable, lRow)
                    If vWhere1.Length > 0 Then
                        Dim SqlCmd As String = "DELETE " & gBCPTable & " WHERE " & vWhere1
                        If gBcpMark = 2 Then
                            executeSqlNoMsg(gBcpDb, SqlCmd)
                        Else
                            executeSqlBatch(gBcpDb, SqlCmd)
                        End If

                    End If
                End If
                bcpInsert(lRow)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Public Shared Sub bcpWriteFile()
        Dim vFieldCnt As Integer
        Dim vBuf As New System.Text.StringBuilder(512)
        Dim vNoProc As Integer

        vFieldCnt = gBcpFldCnt
        vNoProc = 0
        Try
            For I As Integer = 0 To vFieldCnt - 1
                ' Values come from the shared gBcpAmt array through the column map, not from a
                ' DataRow.
                Dim idx As Integer = gBcpMapIdx(I)
                Dim amt As Object = gBcpAmt(idx)
                Dim fieldType As Integer = gBcpType(I)
                Dim isNullDB As Boolean = amt Is Nothing OrElse IsDBNull(amt)
                ' Once a non-Big5 string is found, later fields are no longer appended, since the
                ' row goes to bcpInsert instead.
                If vNoProc = 0 Then
                    Select Case fieldType
                        Case 0 To 9
                            ' Nothing, DBNull and "0" all give the text "0" for codes 0–9.
                            If isNullDB = True OrElse amt.ToString() = "0" Then
                                vBuf.Append("0")
                            Else
                                vBuf.Append(amt.ToString())
                            End If
                        Case Else
                            Dim sAmt As String
                            If isNullDB Then
                                sAmt = " "
                            Else
                                sAmt = amt.ToString().TrimEnd()
                                If sAmt.Length = 0 Then
                                    sAmt = " "
                                ElseIf checkUnicode(sAmt) <> 0 Then
                                    vNoProc = 1
                                End If
                            End If
                            vBuf.Append(sAmt)
                    End Select

                    If I = vFieldCnt - 1 Then
                        vBuf.Append(gBcpEndMk)
                    Else
                        vBuf.Append(gBcpFldMk)
                    End If
                End If
            Next
            If vNoProc = 0 Then
                bcpWrite(vBuf.ToString())
            Else
                bcpInsert()
            End If
            ' The value array is cleared after a row is handled, so a field left unset for the
            ' next row is written as 0 or a space.
            Array.Clear(gBcpAmt, 0, gBcpAmt.Length)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Public Shared Sub bcpInsert()
        Dim I As Integer
        ' gBcpRow is rebuilt from gBcpAmt: codes 0–9 through getDouble, all other columns
        ' right-trimmed.
        gBcpRow = gBcpDs.NewRow()
        For I = 0 To gBcpFldCnt - 1
            Select Case gBcpType(I)
                Case 0 To 9
                    gBcpRow.Item(gBcpDs.Columns(I).ColumnName) = common.getDouble(gBcpAmt(gBcpMapIdx(I)))
                Case Else
                    gBcpRow.Item(gBcpDs.Columns(I).ColumnName) = RTrim(gBcpAmt(gBcpMapIdx(I)))
            End Select
        Next

        bcpInsert(gBcpRow)
    End Sub

    Public Shared Sub bcpInsert(ByVal lRow As DataRow)
        bcpInsert(1, lRow)
    End Sub

    Public Shared Sub bcpInsert(ByVal lKind As Integer, ByVal lRow As DataRow)
        Dim I As Integer
        Dim j As Integer
        Dim vValue As New System.Text.StringBuilder
        j = gBcpDs.Columns.Count - 1

        ' Both counters go up per inserted row. gBcpTotCnt is also raised by bcpWrite, so a row
        ' queued by bcpWriteRow in duplicate mode is counted twice.
        gBcpUniCnt = gBcpUniCnt + 1
        gBcpTotCnt = gBcpTotCnt + 1

        For I = 0 To j
            Select Case gBcpType(I)
                Case 0 To 9
                    ' Every value is added with a leading comma, which Mid(...,2) strips later:
                    ' ",0,N'ab'" becomes "0,N'ab'".
                    If IsDBNull(lRow(I)) OrElse Val(lRow(I)) = 0 Then
                        vValue.Append(",0")
                    Else
                        vValue.Append(",").Append(Format(common.getValue(CStr(lRow(I))), ""))
                    End If
                Case 10 To 29
                    ' Blank strings are sent as ' '. Others are trimmed and their quotes doubled,
                    ' so O'Neil becomes N'O''Neil'.
                    If IsDBNull(lRow(I)) OrElse Len(Trim(lRow(I))) = 0 Then
                        vValue.Append(",' '")
                    Else
                        ' The escaped value is built apart from the caller's row. The N
                        ' prefix keeps characters that Big5 cannot hold.
                        vValue.Append(",N'").Append(Trim(Replace(lRow(I), "'", "''"))).Append("'")
                    End If
                Case 30
                    If IsDBNull(lRow(I)) Then
                        vValue.Append(",'1911/1/1'")
                    Else
                        vValue.Append(",'").Append(CStr(Format(lRow(I), "yyyy/MM/dd"))).Append("'")
                    End If
            End Select
        Next

        ' When "tmpmoj" appears at position 12 or later in the temp table name, an alert mail is
        ' queued and the name is cut to start at that text.
        If InStr(12, gBcpTableTmp, "tmpmoj") > 0 Then
            comMail.insertMail(0, common.sSmtpMail, common.sSmtpName, "bcp.alert@mailhost.example", "", "bcpinsert Err", gBcpTableTmp & " >>" & Mid(gBcpTableTmp, InStr(10, gBcpTableTmp, "tmpmoj")) & " >>" & gTmpPre & " >>" & gTmpPreP, "")
            gBcpTableTmp = Mid(gBcpTableTmp, InStr(12, gBcpTableTmp, "tmpmoj"))
        End If

        Dim SqlCmd As String = "insert into " & gBcpTableTmp & " values (" & Mid(vValue.ToString, 2) & ")"
        ' Kind 1 runs the insert now, directly when gBcpMark is 2 and batched otherwise. Kind 2
        ' only appends it, with gSqlBatMark, to gBcpSqlBuf for later.
        If lKind <= 1 Then
            If gBcpMark = 2 Then
                executeSql(gBcpDb, SqlCmd)
            Else
                executeSqlBatch(gBcpDb, SqlCmd)
            End If
        Else
            gBcpSqlBuf.Append(SqlCmd).Append(gSqlBatMark).AppendLine()
        End If


    End Sub


    ''' <summary>
    ''' Encodes the text to Big5 and decodes it back. A character Big5 cannot hold comes back
    ''' changed, so the strings differ and True (-1) is returned.
    ''' </summary>
    Public Shared Function checkUnicode(ByVal lText As String) As Integer
        Dim unicodeBytes() As Byte
        Dim big5Bytes() As Byte
        Dim string1 As String

        ' The check is skipped when gCheckUnicode is off or the text contains "‧", and then
        ' returns 0.
        If Not gCheckUnicode OrElse InStr(lText, "‧") > 0 Then
            Return False
        End If
        unicodeBytes = System.Text.Encoding.Unicode.GetBytes(lText)
        big5Bytes = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, gBigEncode, unicodeBytes)
        string1 = gBigEncode.GetString(big5Bytes)
        ' Under Option Compare Text this comparison ignores case.
        If lText <> string1 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Sub setBcpKeep()
        gBcpWrite = 0
    End Sub

    Public Shared Sub bcpWrite(ByVal lRowText As String)
        gBcpTotCnt = gBcpTotCnt + 1
        ' Every 100th row clears the source table's rows through bcpClear, which keeps memory
        ' bounded during long runs.
        If gBcpTotCnt Mod 100 = 0 Then bcpClear()

        gBcpBuf.Append(lRowText)
        ' Once the buffer passes gBcpBufLen, it is added to the .txt file as one block and
        ' cleared, so no line is written twice.
        If gBcpBuf.Length > gBcpBufLen Then
            gBcpBlockCnt = gBcpBlockCnt + 1
            comIO.writeFileText(gBcpFileType, gBcpFile & ".txt", gBcpBuf.ToString, -1)
            gBcpBuf.Clear()
            ' After setBcpKeep, gBcpWrite stays off and checkBcpShell is not called from here,
            ' until runBcpShell or runBcpShell2 sets it again.
            If gBcpWrite Then checkBcpShell()
        End If
    End Sub

    Public Shared Sub checkBcpShell()
        ' After gBcpBlockMax flushed blocks, bcpShell runs, and the .txt file is written with
        ' empty text before more rows arrive.
        If gBcpBlockCnt >= gBcpBlockMax Then
            bcpShell()
            comIO.writeFileText(gBcpFileType, gBcpFile & ".txt", "", 0)
            gBcpBuf.Clear()
        End If
        gBcpWrite = True
    End Sub

    Public Shared Sub runBcpShell()
        ' Whatever is left in the buffer is written first, so the last partial block reaches the
        ' file before the block-count check.
        comIO.writeFileText(gBcpFileType, gBcpFile & ".txt", gBcpBuf.ToString, -1)
        gBcpBuf.Clear()

        If gBcpBlockCnt >= gBcpBlockMax Then
            bcpShell()
            comIO.writeFileText(gBcpFileType, gBcpFile & ".txt", "", 0)
        End If
        gBcpWrite = True
    End Sub

    Public Shared Sub runBcpShell2()
        ' This variant runs bcpShell only when the buffer still holds text; it does not write that
        ' text to the file first.
        If gBcpBuf.Length > 0 Then
            bcpShell()
            comIO.writeFileText(gBcpFileType, gBcpFile & ".txt", "", 0)
        End If
        gBcpWrite = True
    End Sub

    Public Shared Sub bcpShell(ByVal lTable As String, ByVal lBcpFile As String, ByVal lLen As Integer)
        On Error Resume Next
        gBCPLen = lLen
        ' The row count is estimated from file size over row width plus one: a 10,100-byte file
        ' with lLen 100 gives 100 rows. If the file is missing, the error is skipped and the count
        ' stays as it was.
        gBcpTotCnt = FileLen(lBcpFile & ".txt") / (lLen + 1)
        gBCPTable = lTable
        gBcpFile = lBcpFile
        bcpShell()
    End Sub


End Class
