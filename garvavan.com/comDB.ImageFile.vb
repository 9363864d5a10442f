' Moves file contents in and out of DataRow fields and Base64 strings, builds SQL text and
' commands, and reads tag values from markup strings. imageFileSave can put a 12-byte length
' header in front of the stored bytes. The "#@" header stores the bytes as they are; the "#$"
' header also shifts byte values. imageFileGen reads that header, undoes the shift and writes the
' file back out. getSqlCommand opens a connection for the mode of a DBSet entry and returns a
' ready command. dropSqlTempTable uses executeSqlNoMsg to drop the target table of a SELECT INTO
' before it runs, and curExecSql, ErrStr and DBErrMsg carry the current SQL and error text between
' calls.
Option Compare Text
Imports System.Net.Mail
Imports Newtonsoft.Json
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Partial Public Class comDB 'Database 連結及命令執行
    ''' <summary>
    ''' Acts only on a SELECT … INTO statement whose text has no "temp" anywhere, has no
    ''' truncate/delete/insert in its first 15 characters, and contains " tmp" or " wrk". For
    ''' example, "select a into tmpx from b" drops [tmpx].
    ''' </summary>
    Shared Sub dropSqlTempTable(ByVal lDB As Integer, ByVal lSql As String) '删除sql中的暫存檔
        Dim wSpt() As String, wTable As String, I As Integer, wTmp As String
        If InStr(1, lSql, "select", vbTextCompare) = 0 Then Exit Sub
        If InStr(1, lSql, "temp", vbTextCompare) > 0 Then Exit Sub
        If InStr(1, Mid(lSql, 1, 15), "truncate", vbTextCompare) > 0 Then Exit Sub
        If InStr(1, Mid(lSql, 1, 15), "delete", vbTextCompare) > 0 Then Exit Sub
        If InStr(1, Mid(lSql, 1, 15), "insert", vbTextCompare) > 0 Then Exit Sub
        If InStr(1, lSql, " into ", vbTextCompare) = 0 Then Exit Sub
        If InStr(1, lSql, " tmp", vbTextCompare) = 0 Then
            If InStr(1, lSql, " wrk", vbTextCompare) = 0 Then Exit Sub
        End If
        ' Takes 50 characters starting at " into ", lowercases them and splits them on spaces, so
        ' "into tmpx from b" becomes "into","tmpx","from","b". The word after "into" is the table
        ' name.
        wSpt = Split(LCase(Trim(Mid(lSql, InStr(1, lSql, " into ", vbTextCompare), 50))), " ", , CompareMethod.Text)
        ' curExecSql is saved here and restored at the end, so after the drop runs it again holds
        ' the value it had on entry.
        wTmp = curExecSql & ""
        ' Stops one short of the last element so that wSpt(I + 1) always exists.
        For I = 0 To wSpt.Length - 2
            If InStr(wSpt(I), "into", vbTextCompare) > 0 Then
                If InStr(wSpt(I + 1), "tmp", vbTextCompare) > 0 OrElse
                   InStr(wSpt(I + 1), "wrk", vbTextCompare) > 0 Then
                    ' The table name is wrapped in brackets. The loop exits after the first match,
                    ' so at most one table is dropped per call.
                    executeSqlNoMsg(lDB, "drop table " & Replace("[" & wSpt(I + 1) & "]", "[tempdb..", "tempdb..["))
                    Exit For
                End If
            End If
        Next
        curExecSql = wTmp & ""
    End Sub

    ''' <summary>
    ''' Uses the global DBTimeOut as the command timeout.
    ''' </summary>
    Shared Function getSqlCommand(ByVal ldb As Integer, ByVal lSql As String) '讀取sql命令
        Return getSqlCommand(ldb, lSql, DBTimeOut)
    End Function

    ''' <summary>
    ''' All parameters are ByRef, so changes made here reach the caller: a timeout of zero or less
    ''' is replaced by DBTimeOut, and trailing semicolons are stripped from lSql. Mode 0 or 1
    ''' returns an SqlCommand, mode 2 an OleDbCommand, mode 3 the SQL text itself, and anything else
    ''' or any exception returns "". The connection is left open and stays reachable through the
    ''' command's Connection.
    ''' </summary>
    Shared Function getSqlCommand(ByRef ldb As Integer, ByRef lSql As String, ByRef lTimeOut As Integer) '讀取sql命令
        Dim wCommand As Object, wConnect As SqlConnection, wOleConnect As OleDbConnection '讀取資料
        ' ErrStr is cleared up front and set only by the Catch, so callers can test it after the
        ' call.
        ErrStr = ""
        Call dataBaseOpen(ldb)
        If lTimeOut <= 0 Then lTimeOut = DBTimeOut
        Try
            curExecSql = lSql & ""
            Select Case DBSet(ldb).mode
                Case 0, 1
                    ' Trailing semicolons are stripped only when "create" appears in the first 10
                    ' characters, so "create table x(a int);;" is sent without the two ";".
                    If InStr(1, Mid(lSql, 1, 10), "create", vbTextCompare) > 0 Then
                        Do While Mid(lSql, Len(lSql), 1) = ";"
                            lSql = Mid(lSql, 1, Len(lSql) - 1)
                        Loop
                    End If
                    wConnect = New SqlClient.SqlConnection(DBSet(ldb).connect)
                    wConnect.Open()
                    curExecSql = lSql & ""
                    wCommand = New SqlCommand(lSql, wConnect) With {
                        .CommandTimeout = lTimeOut
                    }
                    Return wCommand
                Case 2 'olddb
                    wOleConnect = New OleDbConnection(DBSet(ldb).connect)
                    wOleConnect.Open()
                    wCommand = New OleDbCommand(lSql, wOleConnect) With {
                        .CommandTimeout = lTimeOut
                    }
                    Return wCommand
                Case 3 'dbn
                    ' Mode 3 returns a String rather than a command, so callers have to check the
                    ' type of the returned Object.
                    Return lSql
                Case Else
            End Select
        Catch ex As Exception
            ' The failure is reported through showDBMessage, and ErrStr keeps the full exception
            ' text.
            Call showDBMessage("getSqlCommand Err:", ex.ToString)
            ErrStr = ex.ToString
            Return ""
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Paths containing "statisrun" use kind 2, which falls into Case Else and stores the raw bytes
    ''' with no header; all other paths use kind 1, which adds the "#@" header.
    ''' </summary>
    Shared Sub imageFileSave(ByVal lDataRow As DataRow, ByVal lFldid As String, ByVal lFile As String) '圖片存入Database
        If InStr(1, lFile, "statisrun", vbTextCompare) = 0 Then
            imageFileSave(1, lDataRow, lFldid, lFile)
        Else
            imageFileSave(2, lDataRow, lFldid, lFile)
        End If
    End Sub
    ''' <summary>
    ''' On Error Resume Next means failures after the file is opened do not stop the routine; only a
    ''' failure to open is checked.
    ''' </summary>
    Shared Sub imageFileSave(ByVal lKind As Integer, ByVal lDataRow As DataRow, ByVal lFldid As String, ByVal lFile As String) '圖片存入Database
        Dim wStream As System.IO.FileStream,
            wBinaryReader As System.IO.BinaryReader, wTmp() As Byte
        On Error Resume Next
        Err.Clear()
        wStream = New System.IO.FileStream(lFile, IO.FileMode.Open, IO.FileAccess.Read)
        DBErrMsg = ""
        ' If the open fails, DBErrMsg gets the error text, and a message box appears only when
        ' sshowMsg is 0.
        If Err.Number <> 0 Then
            DBErrMsg = Err.Description
            If sshowMsg = 0 Then MsgBox("請先關閉檔案才可儲存(" & lFile & ") " & Chr(13) & Chr(10) & Err.Description)
            Exit Sub
        End If
        wBinaryReader = New System.IO.BinaryReader(wStream)
        If wStream Is Nothing Then Exit Sub
        Dim wSendByte As Byte(), wBinaryByte As Byte(), wAllByte As Byte(), wASCII As System.Text.ASCIIEncoding
        wASCII = New System.Text.ASCIIEncoding
        ' When sUnitMode is 23, a file name containing "st" or "sd" (compared case-insensitively)
        ' switches to kind 3, whatever lKind was passed in.
        Select Case sUnitMode
            Case 23
                Dim wFileName As String
                wFileName = Dir(lFile)
                If InStr(1, wFileName, "st", vbTextCompare) > 0 OrElse InStr(1, wFileName, "sd", vbTextCompare) > 0 Then
                    lKind = 3
                End If
            Case Else
        End Select
        Select Case lKind
            Case 1
                ' The header is "#@" plus the length padded to 10 digits, which makes 12 ASCII
                ' bytes; a 345-byte file gets "#@0000000345". ReadBytes returns no more than the
                ' bytes left in the stream. ReDim(Length + 12) creates Length + 13 elements: the
                ' header, the data and one trailing zero byte.
                wSendByte = wASCII.GetBytes("#@" & Format(wStream.Length, "0000000000"))
                wBinaryByte = wBinaryReader.ReadBytes(wStream.Length * 4)
                ReDim wAllByte(wStream.Length + 12)
                Array.Copy(wSendByte, 0, wAllByte, 0, 12)
                Array.Copy(wBinaryByte, 0, wAllByte, 12, wBinaryByte.Length)
                lDataRow(lFldid) = wAllByte
            ' Kind 3 uses a "#$" header and maps byte values 1–125 up by 2 and 126–127 down to
            ' 1–2, while 0 and 128–255 stay as they are. For example, 65 becomes 67 and 127
            ' becomes 2. imageFileGen reverses this.
            Case 3
                wSendByte = wASCII.GetBytes("#$" & Format(wStream.Length, "0000000000"))
                wBinaryByte = wBinaryReader.ReadBytes(wStream.Length * 4)
                ReDim wAllByte(wStream.Length + 12)
                For I As Integer = 0 To wBinaryByte.Length - 1
                    Select Case wBinaryByte(I)
                        Case 1 To 125
                            wBinaryByte(I) += 2
                        Case 126 To 127
                            wBinaryByte(I) -= 125
                        Case Else
                    End Select
                Next
                Array.Copy(wSendByte, 0, wAllByte, 0, 12)
                Array.Copy(wBinaryByte, 0, wAllByte, 12, wBinaryByte.Length)
                lDataRow(lFldid) = wAllByte
            Case Else
                ' For .asp or .bat paths nothing is stored: comMail.SendLineMessage is sent the
                ' path, host name and address, and both readers are closed.
                If InStr(1, lFile, ".asp", vbTextCompare) > 0 OrElse InStr(1, lFile, ".bat", vbTextCompare) > 0 Then
                    comMail.SendLineMessage("<LINE_USER_ID>", "imageFileSave :" & lFile & ">" & System.Net.Dns.GetHostName() & " : " & common.GetMacIp() & ")")
                    wBinaryReader.Close()
                    wStream.Close()
                    Exit Sub
                End If
                ' Other kinds store the file bytes unchanged, with no header.
                wBinaryByte = wBinaryReader.ReadBytes(wStream.Length * 4)
                lDataRow(lFldid) = wBinaryByte
        End Select
        wBinaryReader.Close()
        wStream.Close()
    End Sub

    ''' <summary>
    ''' Overwrites lFile with the given bytes.
    ''' </summary>
    Shared Sub imageFileGen(ByVal lDataByte As Byte(), ByVal lFldid As String, ByVal lFile As String) '圖片顯示
        My.Computer.FileSystem.WriteAllBytes(lFile, lDataByte, False)
    End Sub
    ''' <summary>
    ''' Reverses imageFileSave. An empty field writes lFldid as the file's text. A text field
    ''' (getDataKeyType below 20) is written as Big5 text after any "#@" 12-character header is
    ''' removed. A byte field has its header parsed, is un-shifted if needed, and is written as
    ''' bytes.
    ''' </summary>
    Shared Sub imageFileGen(ByVal lDataRow As DataRow, ByVal lFldid As String, ByVal lFile As String) '顯示圖片和備份
        Dim wChar As String, wLen As Integer, wCnt As Integer, wTmp As String, wNum As String, I As Integer
        Dim wNextFile As Integer
        Dim wDataByte As Byte()
        On Error Resume Next
        wNextFile = FreeFile() ' File To write to Next free file number
        wChar = Dir(lFile)
        If lDataRow(lFldid).length > 0 Then
            ' Any existing file is deleted before the new content is written.
            If Len(Dir(lFile)) > 0 Then Kill(lFile)
            wLen = 0
            If getDataKeyType(lDataRow(lFldid)) < 20 Then
                wChar = Mid(lDataRow(lFldid), 1, 4)
                If wChar = "#@" Then
                    wChar = Mid(lDataRow(lFldid), 25)
                ElseIf Mid(wChar, 1, 2) = "#@" Then
                    wChar = Mid(lDataRow(lFldid), 13)
                Else
                    wChar = lDataRow(lFldid)
                End If
                My.Computer.FileSystem.WriteAllText(lFile, wChar, False, System.Text.Encoding.GetEncoding("Big5"))
            Else
                ' The first four characters of the bytes, decoded with the default encoding,
                ' decide whether a header is present.
                wChar = Mid(System.Text.Encoding.Default.GetString(CType(lDataRow(lFldid), Byte())), 1, 4)
                wCnt = lDataRow(lFldid).length
                ' A leading "#" marks a header. The code first assumes 24 header bytes, then scans
                ' characters 5–24 for length digits, skipping spaces and NULs. The first other
                ' character fixes the header length at 4 + I - 1, so a non-digit at I = 9 gives
                ' 12.
                If Mid(wChar, 1, 1) = "#" Then
                    wLen = 24
                    wTmp = Mid(System.Text.Encoding.Default.GetString(CType(lDataRow(lFldid), Byte())), 5, 20)
                    wNum = ""
                    ' Character codes, not Option Compare Text: under Mono that treats U+FFFD (a byte
                    ' the default encoding cannot decode) as equal to a space.
                    For I = 1 To Len(wTmp)
                        Select Case AscW(Mid(wTmp, I, 1))
                            Case 48 To 57
                                wNum &= Mid(wTmp, I, 1)
                            Case 32, 0
                            Case Else
                                wLen = 4 + I - 1
                                Exit For
                        End Select
                    Next
                    ' imageFileSave's field is its 12-byte header, the data and one spare byte, so
                    ' a length that fits the field's size marks that header, and digits that
                    ' start the data are not read into the length.
                    If wCnt - Val(Mid(wTmp, 1, 8)) = 13 OrElse wCnt - Val(Mid(wTmp, 1, 8)) = 12 Then wLen = 12 : wNum = Mid(wTmp, 1, 8)
                    ' Only the last eight of imageFileSave's ten digits are read. For a 345-byte
                    ' file the field holds 358 bytes, and Val("00000345") = 345 gives 358 - 345 =
                    ' 13. That sets wLen = 12 and wCnt = 345.
                    wCnt = Val(wNum)
                Else
                    ' Without a header, .asp and .bat targets are not written; the old file was
                    ' already deleted above.
                    If InStr(1, lFile, ".asp", vbTextCompare) > 0 OrElse InStr(1, lFile, ".bat", vbTextCompare) > 0 Then
                        Exit Sub
                    End If
                    wLen = 0
                End If
                ' Copies wCnt bytes that start after the header; in the example above this copies
                ' bytes 12 through 356 of the field.
                ReDim wDataByte(wCnt - 1)
                Array.Copy(lDataRow(lFldid), wLen, wDataByte, 0, wCnt)
                ' A "$" as the second character marks kind 3, so values 3–127 drop by 2 and 1–2
                ' rise by 125; for example, 67 goes back to 65 and 2 back to 127.
                If Mid(wChar, 2, 1) = "$" Then
                    For I = 0 To wDataByte.Length - 1
                        Select Case wDataByte(I)
                            Case 3 To 127
                                wDataByte(I) -= 2
                            Case 1 To 2
                                wDataByte(I) += 125
                        End Select
                    Next
                End If
                My.Computer.FileSystem.WriteAllBytes(lFile, wDataByte, False)
            End If
        Else
            My.Computer.FileSystem.WriteAllText(lFile, lFldid, False)
            Exit Sub
            Call showDBMessage("imageFileGen:" & Err.Description, "")
            Resume Next
        End If
    End Sub
    ''' <summary>
    ''' Reads the whole file and returns it as Base64. Errors do not propagate; the function returns
    ''' whatever wStr holds when it reaches the end.
    ''' </summary>
    Shared Function fileToBase64(ByVal lFile As String) As String '檔案轉Base64字串
        Dim wStream As System.IO.FileStream,
               wBinaryReader As System.IO.BinaryReader, wStr As String
        On Error Resume Next
        wStream = New System.IO.FileStream(lFile, IO.FileMode.Open, IO.FileAccess.Read)
        wBinaryReader = New System.IO.BinaryReader(wStream)
        wStr = Convert.ToBase64String(wBinaryReader.ReadBytes(wStream.Length * 2))
        wBinaryReader.Close()
        wStream.Close()
        Return wStr
    End Function
    ''' <summary>
    ''' Uses kind 0, which has no retry under another file name.
    ''' </summary>
    Shared Function base64ToFile(ByVal lSou As String, ByVal lFile As String) As String '將base64的字串,依照副檔名儲存
        Return base64ToFile(0, lSou, lFile)
    End Function
    ''' <summary>
    ''' Deletes any existing file first. A string that starts with "#" is treated as text: a "#@"
    ''' header is removed, the rest is written as ASCII and returned. Any other string is decoded
    ''' from Base64, written as bytes, and returned decoded with the default encoding.
    ''' </summary>
    Shared Function base64ToFile(ByVal lKind As Integer, ByVal lSou As String, ByVal lFile As String) As String '將base64的字串,依照副檔名儲存
        Dim wTmp() As Byte, wTmp1 As String
        Try
            If Len(Dir(lFile)) > 0 Then Kill(lFile)
            wTmp1 = Mid(lSou, 1, 4)
            If Mid(wTmp1, 1, 1) = "#" Then
                If wTmp1 = "#@" Then
                    wTmp1 = Mid(lSou, 25)
                ElseIf Mid(wTmp1, 1, 2) = "#@" Then
                    wTmp1 = Mid(lSou, 13)
                End If
                My.Computer.FileSystem.WriteAllText(lFile, wTmp1, False, System.Text.Encoding.ASCII)
                Return wTmp1
            End If
            wTmp = Convert.FromBase64String(lSou)
            My.Computer.FileSystem.WriteAllBytes(lFile, wTmp, False)
            Return System.Text.Encoding.Default.GetString(wTmp)
        Catch ex As Exception
            If lKind = 1 Then
                lFile = common.getReplace(lFile, ".", "(" & common.getRandom(10) & ").")
                Try
                    wTmp = Convert.FromBase64String(lSou)
                    My.Computer.FileSystem.WriteAllBytes(lFile, wTmp, False)
                Catch ex1 As Exception
                    common.sysStdMsg("E000", "base64ToFile: " & ex1.ToString)
                    Return ""
                End Try
            End If
            ' With kind 0 and sshowMsg equal to 0, any failure returns "".
            If lKind = 0 Then
                If sshowMsg = 0 Then
                    Return ""
                End If
            End If
            If wTmp Is Nothing Then Return ""
            Return System.Text.Encoding.Default.GetString(wTmp)
        End Try
    End Function

    ''' <summary>
    ''' Searches first for "&lt;tag&gt;" with "&lt;/tag&gt;", then for "&lt;tag " with " /&gt;",
    ''' then for " tag=". A lKind of 0 or 1 returns the value and sets lRtnPos just past it. A
    ''' larger lKind returns, as a string, how many times the matched opening appears between lPos1
    ''' and lPos2.
    ''' </summary>
    Shared Function sysGetXml(ByVal lKind As Integer, ByVal lOrgXml As String,
                             ByVal lTag As String, ByVal lPos1 As Integer,
                             ByVal lPos2 As Integer, ByRef lRtnPos As Integer) As String '查詢字串
        '0 以<xxx>~</xxx>並回傳整段 含避讓機制
        '0 加<!--eXpLaNaTiOn -->  為特殊處理
        '1 以<xxx>為自示~</xxx>並回傳整段 包括標tag
        '2 查詢<xxx 以代表存在
        '3 查詢 xxx= ; 資料存在的位置 以 ; 區分 回傳可以重複xxx= 並以逗號分隔
        Dim wSrhStr As String, wSrhStr1 As String, wVal As String, wPos1 As Integer, wPos2 As Integer, wLen As Integer, wTmp As String
        Dim wKind As Integer
        wKind = 1
        ' A position of 0 means the start or the end of the string, and lPos2 is clamped to the
        ' string length.
        If lPos1 = 0 Then lPos1 = 1
        If lPos2 = 0 Then lPos2 = Len(lOrgXml)
        If lPos2 > Len(lOrgXml) Then lPos2 = Len(lOrgXml)
        wSrhStr = "<" & lTag & ">"
        wSrhStr1 = "</" & lTag & ">"
        wPos1 = InStr(lPos1, lOrgXml, wSrhStr, CompareMethod.Binary)
        If wPos1 <= 0 Then
            wKind = 2
            wSrhStr = "<" & lTag & " "
            wSrhStr1 = " />"
            wPos1 = InStr(lPos1, lOrgXml, wSrhStr, CompareMethod.Binary)
            If wPos1 <= 0 Then
                wKind = 3
                wSrhStr = " " & lTag & "="
                wSrhStr1 = " "
                ' Searching " " & lOrgXml lets a name at the very start match, and because of the
                ' added space, wPos1 is the name's own position in lOrgXml.
                wPos1 = InStr(lPos1, " " & lOrgXml, wSrhStr, CompareMethod.Binary)
            End If
        End If
        If lKind <= 1 Then
            wLen = Len(lTag)
            wVal = ""
            If wPos1 > 0 Then
                lRtnPos = wPos1
                Select Case wKind
                    Case 1, 2
                        ' The closing search begins at wPos1 + 3 and ignores case, while the
                        ' opening search is case-sensitive.
                        wPos2 = InStr(wPos1 + 3, lOrgXml, wSrhStr1, vbTextCompare)
                        If wPos2 > 0 Then
                            ' The closing tag has to start at or before lPos2; otherwise an empty
                            ' value is returned and lRtnPos stays at the opening.
                            If lPos2 = 0 OrElse lPos2 >= wPos2 Then
                                ' For "<ab>xy</ab>", wPos1 = 1, wLen = 2 and wPos2 = 7, giving
                                ' start 5 and length 7 - 1 - 2 - 2 = 2, so the value is "xy". For
                                ' "<ab k=1 />" the same formula gives "k=1".
                                wVal = Mid(lOrgXml, wPos1 + wLen + 2, wPos2 - wPos1 - wLen - 2)
                                ' A leading or trailing two-character sRtnMark is removed, and a
                                ' value that starts with gXmlNull becomes empty.
                                If Mid(wVal, 1, 2) = sRtnMark Then
                                    wVal = Mid(wVal, 3)
                                End If
                                If rightText(wVal, 2) = sRtnMark Then
                                    wVal = Mid(wVal, 1, Len(wVal) - 2)
                                End If
                                If Mid(wVal, 1, 3) = gXmlNull Then wVal = ""
                                ' Adds the length of "</tag>", which is wLen + 3; for
                                ' "<ab>xy</ab>" this gives 12, one past the end of the string.
                                lRtnPos = wPos2 + wLen + 3
                                wVal = RTrim(wVal)
                            End If
                        End If
                    Case 3
                        ' The value comes from getCmdItem. lRtnPos moves past " tag=", the value
                        ' and one separator character.
                        wTmp = getCmdItem(lTag, lOrgXml)
                        lRtnPos = wPos1 + Len(wSrhStr) + Len(wTmp) + 1
                        wVal = wTmp
                    Case Else
                End Select
            Else
                ' When nothing is found, lRtnPos is set one past the end so that a caller's
                ' scanning loop stops.
                lRtnPos = Len(lOrgXml) + 1
            End If
            Return wVal
        End If

        ' In counting mode wLen is still 0, so each search resumes two characters after the last
        ' match. Mode 3's " tag=" is searched here without the leading space.
        Dim wLoop As Integer, wCnt As Integer
        wLoop = 0
        wPos1 = lPos1
        wCnt = 0
        Do
            wLoop = InStr(wPos1, lOrgXml, wSrhStr, CompareMethod.Binary)
            If wLoop <= 0 Then Exit Do
            If wLoop > lPos2 Then Exit Do
            wPos1 = wLoop + wLen + 2
            wCnt = wCnt + 1
        Loop
        Return Format(wCnt, "")
    End Function
    ''' <summary>
    ''' Type 0 replaces "+", "&amp;", "&lt;" and "&gt;" with "#…#" marker words. Type 1 returns the
    ''' text unchanged. Empty input and any other type return "".
    ''' </summary>
    Shared Function SysWebConvertText(ByVal LType As Integer, ByVal lOrgText As String) As String
        Dim wValue As String, wVal As String
        wVal = ""
        If Len(lOrgText) = 0 Then Return ""
        Select Case LType
            Case 0 '加slash
                wValue = lOrgText
                If InStr(wValue, "+", vbTextCompare) > 0 Then
                    wValue = Replace(wValue, "+", "#plus#", , -1, vbTextCompare)
                End If
                If InStr(wValue, "&", vbTextCompare) > 0 Then
                    wValue = Replace(wValue, "&", "#and#", , -1, vbTextCompare)
                End If
                If InStr(wValue, "<", vbTextCompare) > 0 Then
                    wValue = Replace(wValue, "<", "#gt#", , -1, vbTextCompare)
                End If
                If InStr(wValue, ">", vbTextCompare) > 0 Then
                    wValue = Replace(wValue, ">", "#lt#", , -1, vbTextCompare)
                End If
                wVal = wValue
            Case 1 '消除slash
                wVal = lOrgText
            Case Else
        End Select
        Return wVal
    End Function

    Shared Function getDefSqlParse(ByVal lType As Integer, ByVal lPre As String, ByVal lFld As String, ByVal lText As String) As String
        '將 filter['123','3333','@456@'] ==> [filter like '123%' or filter like '%333' or filter like '%4%5%6%']
        'lType 0:Start 1:End 2:Include 3:exact
        Dim wSpt As String, wSpt1 As String, wVal As String, wSql As String,
            I As Integer, J As Integer, K As Integer, wTextArk() As Integer, wCnt As Integer, wCkVal As Integer
        Dim wPos1, wPos2 As Integer
        ' The text is normalized before parsing: or becomes a comma, and becomes &, not becomes !,
        ' quotes and semicolons are removed, and ". " becomes a comma. "--" is turned into "@@"
        ' here and back into "-" after getDefSqlParseItem.
        lText = common.getReplace(lText, " or ", ",")
        lText = common.getReplace(lText, " and ", " & ")
        lText = common.getReplace(lText, " not ", " ! ")
        lText = Replace(lText, "'", "", , -1, vbTextCompare)
        lText = Replace(lText, Chr(34), "", , -1, vbTextCompare)
        lText = Replace(lText, ";", "", , -1, vbTextCompare)
        lText = Replace(lText, "--", "@@", , -1, vbTextCompare)
        lText = common.getReplace(lText, ". ", ",")
        ' With exactly one "&", a comma, none of ! % * -, and lType 0 or 1, the result is the
        ' numbers on the left that also appear on the right. For example, "1,2,3 & (2,3,4)"
        ' becomes "2,3".
        If InStr(lText, "&", vbTextCompare) > 0 AndAlso InStr(lText, ",", vbTextCompare) > 0 AndAlso
                InStr(lText, "!", vbTextCompare) = 0 AndAlso InStr(lText, "%", vbTextCompare) = 0 AndAlso
                InStr(lText, "*", vbTextCompare) = 0 AndAlso InStr(lText, "-", vbTextCompare) = 0 AndAlso
                lType <= 1 Then 'acc or acc or ...
            wPos1 = InStr(lText, "&", vbTextCompare)
            If InStr(wPos1 + 1, lText, "&", vbTextCompare) = 0 Then
                wPos1 = InStr(lText, "&", vbTextCompare)
                wSpt = Mid(lText, 1, wPos1 - 1) & ","
                wSpt1 = Mid(lText, wPos1 + 1) & ","
                Dim waa1() As Integer
                ' Slot 0 is unused, and the array grows by 10 each time wCnt reaches a multiple of
                ' 10.
                ReDim waa1(10)
                wPos1 = 1
                wSpt1 = common.getReplace(wSpt1, "(", "")
                wSpt1 = common.getReplace(wSpt1, ")", "")
                Do While InStr(wPos1, wSpt1, ",", vbTextCompare) > 0
                    wCnt = wCnt + 1
                    wPos2 = InStr(wPos1, wSpt1, ",", vbTextCompare)
                    waa1(wCnt) = Val(Mid(wSpt1, wPos1, wPos2 - wPos1))
                    wPos1 = wPos2 + 1
                    If wCnt Mod 10 = 0 Then
                        ReDim Preserve waa1(wCnt + 10)
                    End If
                Loop
                wPos1 = 1
                wVal = ""
                Do While InStr(wPos1, wSpt, ",", vbTextCompare) > 0
                    wPos2 = InStr(wPos1, wSpt, ",", vbTextCompare)
                    wCkVal = Val(Mid(wSpt, wPos1, wPos2 - wPos1))
                    wPos1 = wPos2 + 1
                    K = 0 'Not Found
                    For J = 1 To wCnt
                        If wCkVal = waa1(J) Then
                            K = -1 'Found
                            Exit For
                        End If
                    Next
                    ' K is -1 when a match was found, which If treats as True.
                    If K Then wVal &= "," & Format(wCkVal, "0")
                Loop
                If Len(wVal) > 0 Then wVal = Mid(wVal, 2)
            Else
                wVal = lText
            End If
        Else
            wVal = lText
        End If
        ' getDefSqlParseItem builds the SQL, and each "#big#" in it is replaced by two Chr(255)
        ' characters.
        wSql = getDefSqlParseItem(lType, lPre, lFld, wVal)
        wSql = common.getReplace(wSql, "#big#", Chr(255) & Chr(255))
        wSql = common.getReplace(wSql, "@@", "-")
        Return wSql
    End Function

    ''' <summary>
    ''' Returns 0 whatever the inputs are.
    ''' </summary>
    Shared Function SysCheckTable(ByVal lType As Integer, ByVal lTable As String) As Integer
        Return 0
    End Function
    ''' <summary>
    ''' Pending work is committed through executeSqlCommit before batchOn changes; an lMark of 0
    ''' turns batching off and any other value turns it on.
    ''' </summary>
    Shared Sub sqlBatch(ByVal lMark As Integer) '批次處理結束及設定
        executeSqlCommit()
        If lMark = 0 Then
            batchOn = 0
        Else
            batchOn = 1
        End If
    End Sub
    ''' <summary>
    ''' Passes 1 as the first argument to the two-argument executeSqlBatch.
    ''' </summary>
    Shared Sub executeSqlBatch(ByVal lSql As String)
        executeSqlBatch(1, lSql)
    End Sub
End Class
