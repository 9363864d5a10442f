' Shared helpers for local files, FTP transfers and cached query results. Text files are read and
' written as Big5 or UTF-8, and callers can hold several files open at once through numbered slots
' in shared reader and writer arrays: open a slot, read or write it, then close it. Query results
' are cached in files whose names hash the connection details and SQL, and the whole cache is
' cleared once per process when newer rows appear in two tables. Option Compare Text makes string
' comparisons and InStr calls in this class case-insensitive, including the table-name checks and
' the encoding-name test.
Option Compare Text
Imports System.IO
Imports System.Net
Imports System.Text

Public Class comIO
    ''' <summary>
    ''' Open readers and writers, indexed by a slot number the caller chooses; the Max fields record
    ''' the highest slot each array has been sized for.
    ''' </summary>
    Public Shared gReadStream() As StreamReader
    Public Shared gWriteStream() As StreamWriter
    ''' <summary>
    ''' Error text from the last failed FTP upload; it is cleared at the start of each upload.
    ''' </summary>
    Public Shared gFptMsg As String
    Public Shared gReadMax As Integer = 0
    Public Shared gWriteMax As Integer = 0
    Public Shared gKeepDate As Integer = 0               '檢核必定為當日
    Public Shared gKeepDate2 As Integer = 0              '檢核僅檢核下次不檢
    ''' <summary>
    ''' When greater than zero, getDataFile skips the cache and returns an empty string.
    ''' </summary>
    Public Shared gNoCheckDupMk As Integer = 0           '檢核重覆檔案
    ''' <summary>
    ''' Tables to exclude from checkDupTable; each entry needs a leading comma, as in
    ''' ",tableA,tableB".
    ''' </summary>
    Public Shared gNoCheckTable As String = ""
    ''' <summary>
    ''' Path prefix shared by all cache files; it stays empty until the first getDataFileCer call
    ''' sets it.
    ''' </summary>
    Public Shared gDupPreFile As String = ""
    ''' <summary>
    ''' Number of characters readFileData returns per call.
    ''' </summary>
    Public Shared gReadLen As Integer = 8000

    Public Shared Sub killFile(lFile As String)
        ' Errors are suppressed, so a locked or missing file is simply left alone.
        On Error Resume Next
        ' VB Kill accepts wildcards, so a pattern deletes every matching file once Dir shows at
        ' least one exists.
        If InStr(lFile, "*") > 0 Then
            If Len(Dir(lFile)) > 0 Then Kill(lFile)
        Else
            If My.Computer.FileSystem.FileExists(lFile) Then
                ' Clearing the attributes first lets a read-only file be deleted.
                SetAttr(lFile, vbNormal)
                Kill(lFile)
            End If
        End If
    End Sub

    Public Shared Function getFileLen(lFile As String) As Integer
        ' Wraps lengths of 2^31 bytes or more into the Integer range; for example, 3,000,000,000
        ' bytes gives 852,516,352.
        Return getFileLenB(lFile) Mod 2147483648.0
    End Function

    Public Shared Function getFileLenB(lFile As String) As Long
        ' Returns 0 for a missing file or any error, so callers cannot tell an empty file from an
        ' unreadable one.
        Try
            If My.Computer.FileSystem.FileExists(lFile) Then
                getFileLenB = My.Computer.FileSystem.GetFileInfo(lFile).Length
            Else
                getFileLenB = 0
            End If
        Catch ex As Exception
            getFileLenB = 0
        End Try
    End Function

    Public Shared Function getFileTime(lFile As String) As Long
        If My.Computer.FileSystem.FileExists(lFile) = True Then
            Try
                ' The formatted string converts to a 14-digit number, so a later write time always
                ' compares greater; 0 means missing or unreadable.
                getFileTime = Format(My.Computer.FileSystem.GetFileInfo(lFile).LastWriteTime, "yyyyMMddHHmmss")
            Catch ex As Exception
                getFileTime = 0
            End Try
        Else
            getFileTime = 0
        End If
    End Function

    ''' <summary>
    ''' Appends one timestamped line, with the IP in parentheses when one is given, as UTF-8. It has
    ''' no error handling, so write failures reach the caller. The True result converts to -1.
    ''' </summary>
    Public Shared Function writeErrLog(ByVal lFile As String, ByVal lIp As String, lText As String) As Integer
        Dim lStr As String

        lStr = Format(Now, "yyyyMMdd HH:mm:ss ")
        If Len(lIp) > 0 Then lStr = lStr & "(" & lIp & ") "
        lStr = lStr & lText & common.sRtnMark
        If Len(lFile) = 0 Then
            ' With no file given, it writes to a daily log in the work path whose name carries the
            ' current date.
            lFile = common.getWorkPath() + "weblog_" + Format(Now, "yyyyMMdd") + "lg.txt"
        End If
        My.Computer.FileSystem.WriteAllText(lFile, lStr, True, System.Text.Encoding.UTF8)
        Return True
    End Function

    Public Shared Function writeFileText(lFile As String, lText As String) As Integer
        Return writeFileText(1, lFile, lText, 0)
    End Function

    Public Shared Function writeFileTextBig5(lFile As String, lText As String) As Integer
        ' Same call as writeFileText; kind 1 selects Big5.
        Return writeFileText(1, lFile, lText, 0)
    End Function

    Public Shared Function writeFileTextUTF(lFile As String, lText As String) As Integer
        Return writeFileText(8, lFile, lText, 0)
    End Function

    ''' <summary>
    ''' lKind picks the encoding: 1 or less is Big5, 8 is UTF-8 with a byte-order mark, 7 is UTF-8
    ''' without one, and anything else takes the stream path below. A nonzero lAppend appends.
    ''' Success returns True (-1) and any exception returns False (0).
    ''' </summary>
    Public Shared Function writeFileText(lKind As Integer, lFile As String, lText As String, lAppend As Integer) As Integer
        Try
            Select Case lKind
                Case Is <= 1
                    My.Computer.FileSystem.WriteAllText(lFile, lText, lAppend, System.Text.Encoding.GetEncoding("Big5"))
                Case 8
                    My.Computer.FileSystem.WriteAllText(lFile, lText, lAppend, System.Text.Encoding.UTF8)
                Case 7
                    Dim MyEncoder As New UTF8Encoding(False)
                    My.Computer.FileSystem.WriteAllText(lFile, lText, lAppend, MyEncoder)
                Case Else
                    Dim ut8 As System.Text.Encoding = System.Text.Encoding.GetEncoding("Big5")
                    ' The old file is deleted first, so opening in append mode here still produces
                    ' a new file.
                    If IO.File.Exists(lFile) Then IO.File.Delete(lFile)
                    Dim fs As New IO.StreamWriter(lFile, True, ut8)
                    ' Converting through Big5 bytes and back swaps characters Big5 cannot encode
                    ' for the encoding's fallback before the text is written.
                    Dim rz As Byte() = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, ut8, System.Text.Encoding.Unicode.GetBytes(lText))
                    Dim rzstring As String = ut8.GetString(rz)
                    fs.Write(rzstring)
                    fs.Flush()
                    fs.Close()
            End Select
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string for a missing file, an empty file or a read error; ReadAllText picks
    ''' the encoding from a byte-order mark when the file has one.
    ''' </summary>
    Public Shared Function readFileText(lFile As String) As String
        readFileText = ""
        Try
            If getFileLenB(lFile) > 0 Then
                readFileText = My.Computer.FileSystem.ReadAllText(lFile)
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Only a read failure returns lErrText; a missing or empty file still returns an empty string.
    ''' </summary>
    Public Shared Function readFileText(lFile As String, lErrText As String) As String
        Dim lStr As String
        readFileText = ""
        Try
            If getFileLenB(lFile) > 0 Then
                readFileText = My.Computer.FileSystem.ReadAllText(lFile)
            End If
        Catch ex As Exception
            readFileText = lErrText
        End Try
    End Function

    Public Shared Function readFileTextAuto(lFile As String, lInText As String) As String
        readFileTextAuto = ""
        Try
            If getFileLenB(lFile) > 0 Then
                ' The reader falls back to the system default encoding unless a byte-order mark
                ' says otherwise. After one Read, CurrentEncoding reports "big5" only when the
                ' file has no mark and the system default is Big5; such a file is then read as
                ' Big5.
                Dim sr As New System.IO.StreamReader(lFile, System.Text.Encoding.Default, True)
                sr.Read()
                If sr.CurrentEncoding.BodyName = "big5" Then
                    readFileTextAuto = My.Computer.FileSystem.ReadAllText(lFile, System.Text.Encoding.GetEncoding("Big5"))
                Else
                    readFileTextAuto = My.Computer.FileSystem.ReadAllText(lFile)
                End If
                sr.Close()
            End If
        Catch ex As Exception
            readFileTextAuto = ""
        End Try
    End Function

    Public Shared Function readFileTextBig(lFile As String, lInText As String) As String
        readFileTextBig = ""
        Try
            If getFileLenB(lFile) > 0 Then
                readFileTextBig = My.Computer.FileSystem.ReadAllText(lFile, System.Text.Encoding.GetEncoding("Big5"))
            End If
        Catch ex As Exception
            readFileTextBig = lInText
        End Try
    End Function

    Public Shared Function readFileOpenUTF(lIdx As Integer, lFile As String) As Integer
        Return readFileOpen(2, lIdx, lFile)
    End Function

    ''' <summary>
    ''' Probes the file like readFileTextAuto, then opens its slot as Big5 (kind 3) or UTF-8 (kind
    ''' 2). The probe constructor throws on a missing file, so that error reaches the caller instead
    ''' of the retry loop.
    ''' </summary>
    Public Shared Function readFileOpen(lIdx As Integer, lFile As String) As Integer
        Dim sr As New System.IO.StreamReader(lFile, System.Text.Encoding.Default, True)
        sr.Read()
        Dim lBig As Boolean = (sr.CurrentEncoding.BodyName = "big5")
        sr.Close()
        If lBig Then
            Return readFileOpen(3, lIdx, lFile)
        Else
            Return readFileOpen(2, lIdx, lFile)
        End If
    End Function

    Public Shared Function readFileOpenBig(lIdx As Integer, lFile As String) As Integer
        Return readFileOpen(3, lIdx, lFile)
    End Function

    ''' <summary>
    ''' Kind 1 or less uses the default reader, 2 uses UTF-8 and anything higher uses Big5. The
    ''' stream is stored in gReadStream(lIdx) for readFileLine or readFileData, and readFileClose
    ''' must release it.
    ''' </summary>
    Public Shared Function readFileOpen(lKind As Integer, lIdx As Integer, lFile As String) As Integer
        Dim lI As Integer

        ' The array grows to lIdx+1, one slot beyond the requested index, and is never shrunk, so
        ' reopening a lower slot keeps the existing ones.
        If gReadMax < lIdx OrElse gReadStream Is Nothing Then
            gReadMax = lIdx
            ReDim Preserve gReadStream(gReadMax + 1)
        End If
        lI = 0
Loop1:
        Try
            Select Case lKind
                Case Is <= 1
                    gReadStream(lIdx) = My.Computer.FileSystem.OpenTextFileReader(lFile)
                Case 2
                    gReadStream(lIdx) = My.Computer.FileSystem.OpenTextFileReader(lFile, System.Text.Encoding.GetEncoding("utf-8"))
                Case Else
                    gReadStream(lIdx) = My.Computer.FileSystem.OpenTextFileReader(lFile, System.Text.Encoding.GetEncoding("Big5"))
            End Select
            Return True
        Catch ex As Exception
            ' There are up to three attempts, with a comDB.setSleep(5) pause after each failure;
            ' the last exception text is left in common.sErrStr.
            lI += 1
            comDB.setSleep(5)
            common.sErrStr = ex.ToString
            If lI > 2 Then Return False
            GoTo Loop1
        End Try
    End Function

    ''' <summary>
    ''' Returns False at end of stream, or when the slot was never opened (the null reference is
    ''' caught). Any 0x1F characters are removed from the line.
    ''' </summary>
    Public Shared Function readFileLine(lIdx As Integer, ByRef lLine As String) As Integer
        lLine = ""
        Try
            If gReadStream(lIdx).EndOfStream Then Return False
            lLine = gReadStream(lIdx).ReadLine()
            If InStr(lLine, ChrW(&H1F)) > 0 Then
                lLine = common.getReplace(lLine, ChrW(&H1F), "")
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads up to gReadLen characters at a time. When the stream is already at its end, the loop
    ''' never runs and the result is True with an empty lLine, so callers must stop on an empty
    ''' chunk. For example, 20,000 characters come back as 8000, 8000, 4000 and then "".
    ''' </summary>
    Public Shared Function readFileData(lIdx As Integer, ByRef lLine As String) As Integer
        Dim lSb As New StringBuilder
        Dim lI As Integer = 0
        lLine = ""
        Try
            Do While gReadStream(lIdx).EndOfStream = False AndAlso lI < gReadLen
                If gReadStream(lIdx).EndOfStream Then Return False
                lSb.Append(ChrW(gReadStream(lIdx).Read()))
                lI += 1
            Loop
            lLine = lSb.ToString()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Errors, including a slot that was never opened, are ignored.
    ''' </summary>
    Public Shared Sub readFileClose(lIdx As Integer)
        Try
            gReadStream(lIdx).Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sizes gWriteStream like readFileOpen. The False argument truncates any existing file.
    ''' Nothing reaches disk reliably until writeFileClose closes the slot.
    ''' </summary>
    Public Shared Function writeFileOpen(lIdx As Integer, lFile As String) As Integer
        If gWriteMax < lIdx OrElse gWriteStream Is Nothing Then
            gWriteMax = lIdx
            ReDim Preserve gWriteStream(gWriteMax + 1)
        End If
        Try
            gWriteStream(lIdx) = My.Computer.FileSystem.OpenTextFileWriter(lFile, False)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Sub writeFileLine(lIdx As Integer, ByRef lLine As String)
        Try
            ' Failures are ignored, so a slot that never opened loses its lines without notice.
            gWriteStream(lIdx).WriteLine(lLine)
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub writeFile(lIdx As Integer, ByRef lLine As String)
        Try
            gWriteStream(lIdx).Write(lLine)
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub writeFileClose(lIdx As Integer)
        Try
            gWriteStream(lIdx).Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds the cache file path for a query. On first use per process it fixes the prefix with
    ''' the current month, reads the last seen value from the marker file, and asks both tables for
    ''' anything newer. The descending order puts the larger result in row 0. For example, a stored
    ''' 500 queries transdate&gt;500 and trsdate&gt;500000.
    ''' </summary>
    Public Shared Function getDataFileCer(lSql As String) As String
        ' Any error is skipped, so a failed query still leaves a usable path.
        On Error Resume Next
        Dim lFile As String = ""
        Dim lSb As New System.Text.StringBuilder
        Dim lKey As String, lStr As String
        If Len(gDupPreFile) = 0 Then
            gDupPreFile = common.getWorkPath() + "~tmp" + Format(Now, "MM") + "sl"
            Dim lDateTmp As Double
            lDateTmp = Val(readFileText(common.getWorkPath() + "staitsdup.wrk"))
            lStr = "select max(transdate) t1 from stc07 where transdate>" + Format(lDateTmp, "0")
            lStr = lStr & " union select max(trsdate/1000) t1 from  stc09  where trsdate>" + Format(lDateTmp * 1000, "0") + " order by t1 desc "
            If comDB.tableOpenNoErr(1, 51, lStr, "") Then
                If Not IsDBNull(comDB.tableGetSource(51).Rows(0).Item(0)) Then
                    lDateTmp = comDB.tableGetSource(51).Rows(0).Item(0)
                    ' A newer value is saved and every file with this prefix is deleted, which
                    ' empties the cache once new rows exist.
                    If lDateTmp > 0 Then
                        writeFileText(common.getWorkPath() + "staitsdup.wrk", Format(lDateTmp))
                        If Len(Dir(gDupPreFile + "*.*")) > 0 Then Kill(gDupPreFile + "*.*")
                    End If
                End If
            End If
        End If
        If Not IsNothing(comDB.DBSet(1)) Then
            ' Connection 1's name and connect string are added to the key, so the same SQL on
            ' another database gets its own file; an unset key concatenates as empty.
            lKey = lKey & comDB.DBSet(1).DBNM & comDB.DBSet(1).connect
        End If
        lKey = common.getEncryptShaPlus(lKey & lSql)
        lFile = gDupPreFile & lKey
        ' The path is cut to 230 characters before ".dat" is added, so results never exceed 234
        ' characters.
        If Len(lFile) > 230 Then lFile = Mid(lFile, 1, 230)
        Return lFile & ".dat"
    End Function

    Public Shared Function getDataFile(lKind As Integer, lSql As String, lTable As String) As String
        If gNoCheckDupMk > 0 Then Return ""
        ' Returns the cached text, or an empty string when no cache file exists.
        getDataFile = readFileText(getDataFileCer(lSql))
    End Function

    Public Shared Sub setDataFile(lKind As Integer, lSql As String, lTable As String, lData As String)
        On Error GoTo L0
        Dim lFile As String
        lFile = getDataFileCer(lSql)
        ' The cache is written as UTF-8 with a byte-order mark; the error handler resumes after
        ' any failure, so writes are best effort.
        writeFileTextUTF(lFile, lData)
        Exit Sub
L0:
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns -1 for table names containing any listed fragment, and 0 for others or for names
    ''' excluded by gNoCheckTable. Matching is by substring without case, so "STC070" also counts as
    ''' "stc07".
    ''' </summary>
    Public Shared Function checkDupTable(lTable As String) As Integer
        If Len(gNoCheckTable) > 0 AndAlso InStr(gNoCheckTable, "," + lTable) > 0 Then Return 0
        If InStr(lTable, "stc0") > 0 Then
            If InStr(lTable, "stc01") > 0 OrElse InStr(lTable, "stc02") > 0 OrElse
                InStr(lTable, "stc03") > 0 OrElse InStr(lTable, "stc04") > 0 OrElse
                InStr(lTable, "stc06") > 0 OrElse InStr(lTable, "stc07") > 0 OrElse InStr(lTable, "stc09") > 0 OrElse InStr(lTable, "stc19") > 0 Then Return -1
        End If
        If InStr(lTable, "inc0") > 0 Then Return -1
        If InStr(lTable, "src0") > 0 Then Return -1
        If InStr(lTable, "mapcode") > 0 Then Return -1
        Return 0
    End Function

    Public Shared Function ftpUpload(lFtpUrl As String, lFptFile As String, lFtpUid As String, lFtpPwd As String) As Integer
        Return ftpUpload(lFtpUrl, lFptFile, lFptFile, lFtpUid, lFtpPwd, 0)
    End Function

    ''' <summary>
    ''' Dir returns only the file name of an existing local file matching lftpFileT; that name is
    ''' added to the URL, so a nonexistent target leaves the name empty. In lFptSSL, 10 or more
    ''' means active mode and a nonzero last digit means SSL: 11 gives active mode with SSL, and 1
    ''' gives passive mode with SSL.
    ''' </summary>
    Public Shared Function ftpUpload(lFtpUrl As String, lFptFile As String, lftpFileT As String, lFtpUid As String, lFtpPwd As String, lFptSSL As Integer) As Integer
        Dim lFile As String
        Dim encoding As System.Text.Encoding = System.Text.Encoding.Default
        Dim mystream As Stream         ' 宣告資料流

        lFile = Dir(lftpFileT)
        gFptMsg = ""
        If Len(lFtpUrl) > 0 Then lFtpUrl = lFtpUrl & "/"
        Try
            Dim reqFTP As FtpWebRequest
            Dim lPassive As String = ""
            reqFTP = FtpWebRequest.Create(lFtpUrl + lFile)
            reqFTP.Credentials = New NetworkCredential(lFtpUid, lFtpPwd)
            reqFTP.Method = WebRequestMethods.Ftp.UploadFile
            reqFTP.UsePassive = True
            If lFptSSL >= 10 Then
                reqFTP.UsePassive = False
            End If
            If lFptSSL Mod 10 > 0 Then
                reqFTP.EnableSsl = True
            End If
            ' The timeout is 360000 ms (six minutes). The whole local file is read into memory
            ' before the upload.
            reqFTP.Timeout = 360000
            Dim bytes() As Byte = System.IO.File.ReadAllBytes(lFptFile)
            Dim stream As Stream = reqFTP.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()
            stream.Dispose()
            Return True
        Catch ex As Exception
            ' The message includes the user name but masks the password; it is queued as mail and
            ' logged before False is returned.
            gFptMsg = "無法上傳檔案(" & lFtpUrl & ":" & lFptFile & ")" & ex.ToString & " u:" & lFtpUid & " p:***:" & Format(lFptSSL, "")
            comMail.insertMail(0, common.sSmtpMail, common.sSmtpName, "ftpalert@mail.example", "", "無法上傳檔案", gFptMsg, "")
            common.writeLog(gFptMsg)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Downloads one remote file as UTF-8 text, then saves it locally through writeFileText's
    ''' default Big5 path. With no local name given, a random one from common.getRandom is used.
    ''' lFptSSL works as in ftpUpload. Errors are only logged.
    ''' </summary>
    Public Shared Function ftpDownLoadFile(lFtpUrl As String, lFptFile As String, lPath As String, lFile As String, lFtpUid As String, lFtpPwd As String, lFptSSL As Integer) As String
        Dim encoding As System.Text.Encoding = System.Text.Encoding.Default
        Dim mystream As Stream         ' 宣告資料流

        If Len(lFtpUrl) > 0 Then lFtpUrl = lFtpUrl + "/"
        If Len(lPath) > 0 Then lPath = lPath + "\"
        common.mkDir1(lPath)
        If Len(lFile) = 0 Then lFile = common.getRandom(1)
        Dim response As FtpWebResponse = Nothing
        Try
            Dim reqFTP As FtpWebRequest
            reqFTP = FtpWebRequest.Create(lFtpUrl + lFptFile)
            reqFTP.Credentials = New NetworkCredential(lFtpUid, lFtpPwd)
            reqFTP.Credentials = New NetworkCredential(lFtpUid, lFtpPwd)
            reqFTP.Method = WebRequestMethods.Ftp.DownloadFile
            If lFptSSL >= 10 Then
                reqFTP.UsePassive = False
            End If
            If lFptSSL Mod 10 > 0 Then
                reqFTP.EnableSsl = True
            End If
            response = reqFTP.GetResponse()
            Dim reader As New StreamReader(response.GetResponseStream(), System.Text.Encoding.UTF8)
            Dim mystr As String
            mystr = reader.ReadToEnd()
            ' Any existing local copy is deleted before the new text is written.
            killFile(lPath + lFile)
            writeFileText(lPath + lFile, mystr)
            reader.Close()
            response.Close()
        Catch ex As Exception
            common.writeLog("無法下載檔案(" & lFtpUrl & ":" & lPath & ":" & lFile & ")" & ex.ToString)
        End Try
        ' The returned path is built from the local name lFile.
        Return lPath + lFile
    End Function

    ''' <summary>
    ''' Lists lDir on the server, then downloads each listed entry from the base URL into the local
    ''' folder lFptPath, saving it as Big5 text. On a listing failure it returns a two-element array
    ''' of empty entries.
    ''' </summary>
    Public Shared Function ftpDownLoad(lFtpUrl As String, lDir As String, lFptPath As String, lFtpUid As String, lFtpPwd As String) As String()
        Dim encoding As System.Text.Encoding = System.Text.Encoding.Default
        Dim mystream As Stream         ' 宣告資料流

        If Len(lFtpUrl) > 0 Then lFtpUrl = lFtpUrl + "/"
        If Len(lFptPath) > 0 Then lFptPath = lFptPath + "\"
        common.mkDir1(lFptPath)
        Dim response As FtpWebResponse = Nothing
        Dim mystr As String
        Dim lFiles() As String
        Dim lIdx As Integer
        Try
            Dim reqFTP As FtpWebRequest
            reqFTP = FtpWebRequest.Create(lFtpUrl + lDir)
            reqFTP.Credentials = New NetworkCredential(lFtpUid, lFtpPwd)
            reqFTP.Method = WebRequestMethods.Ftp.ListDirectory
            response = reqFTP.GetResponse()
            Dim reader As New StreamReader(response.GetResponseStream())
            mystr = reader.ReadToEnd()
            reader.Close()
            response.Close()
            ' CRLF and LF both become CR so one split handles every line-ending style.
            mystr = common.getReplace(mystr, vbCrLf, vbCr)
            mystr = common.getReplace(mystr, vbLf, vbCr)
            lFiles = mystr.Split(CChar(vbCr))
        Catch ex As Exception
            common.writeLog("無法下載檔案(" & lFtpUrl & ":" & lDir & ":" & lFptPath & ")" & ex.ToString)
            lFiles = New String(1) {}
            Return lFiles
        End Try
        ' The last split element is skipped; for a listing that ends with a line break, that
        ' element is the empty tail.
        For lIdx = 0 To lFiles.Length - 2
            If Len(lFiles(lIdx)) > 0 Then
                Try
                    Dim reqFTP As FtpWebRequest
                    reqFTP = FtpWebRequest.Create(lFtpUrl + lFiles(lIdx))
                    reqFTP.Credentials = New NetworkCredential(lFtpUid, lFtpPwd)
                    reqFTP.Method = WebRequestMethods.Ftp.DownloadFile
                    response = reqFTP.GetResponse()
                    Dim reader As New StreamReader(response.GetResponseStream(), System.Text.Encoding.UTF8)
                    mystr = reader.ReadToEnd()
                    ' Names that would resolve outside the local folder, such as "..\x.txt", are
                    ' logged rather than written.
                    If isInFolder(lFptPath, lFiles(lIdx)) Then
                        writeFileText(lFptPath + lFiles(lIdx), mystr)
                    Else
                        common.writeLog("無法下載檔案(" & lFtpUrl & ":" & lDir & ":" & lFptPath & ":" & lFiles(lIdx) & ")")
                    End If
                    reader.Close()
                    response.Close()
                Catch ex As Exception
                    common.writeLog("無法下載檔案(" & lFtpUrl & ":" & lDir & ":" & lFptPath & ")" & ex.ToString)
                End Try
            End If
        Next
        Return lFiles
    End Function

    ''' <summary>
    ''' Both paths are resolved to full form, and the target must start with the folder plus a
    ''' separator and be longer than it, so the folder itself does not count. With base "C:\in\",
    ''' "a.txt" passes and "..\a.txt" fails. Invalid paths return False.
    ''' </summary>
    Private Shared Function isInFolder(lBase As String, lName As String) As Boolean
        Try
            Dim lRoot As String = Path.GetFullPath(If(Len(lBase) > 0, lBase, "."))
            If Not lRoot.EndsWith(Path.DirectorySeparatorChar.ToString()) Then lRoot = lRoot & Path.DirectorySeparatorChar
            Dim lFull As String = Path.GetFullPath(lBase + lName)
            Return lFull.StartsWith(lRoot, StringComparison.OrdinalIgnoreCase) AndAlso lFull.Length > lRoot.Length
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function uploadFile(lKind As Integer, lOrgFile As String, lDestPath As String, lDestFile As String) As Integer
        Return uploadFile(1, lKind, lOrgFile, lDestPath, lDestFile)
    End Function

    ''' <summary>
    ''' Sends the file in chunks through comDB.webQuery: code 80 for the first chunk, 81 for the
    ''' rest. Slots 1 and 3 carry the destination name and path. The chunk size comes from
    ''' comDB.sXmlBuf, capped at twice the file length.
    ''' </summary>
    Public Shared Function uploadFile(lDB As Integer, lKind As Integer, lOrgFile As String, lDestPath As String, lDestFile As String) As Integer
        Dim lData2() As Byte
        Dim lBuffer As Integer, lSize As Integer, lPno As Integer, lCAr As String
        Dim lAr(3) As String
        Dim lStr As String, lFile As String

        lBuffer = comDB.sXmlBuf
        lFile = lOrgFile
        Dim fs As System.IO.FileStream = Nothing
        Try
            Dim lFirst As Boolean = True
            Dim lPath As String
            fs = New System.IO.FileStream(lOrgFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Dim br As New System.IO.BinaryReader(fs)
            Dim lData(1)() As Byte
            lSize = CInt(fs.Length * 2)
            If lBuffer > lSize OrElse lAr(2) = "1" Then lBuffer = lSize
            lAr(1) = lDestFile
            lAr(3) = lDestPath
            ' VB evaluates the For limit once, so setting lSize inside the loop does not change
            ' the iteration count. The limit is twice the file length: a 3000-byte file with
            ' 2000-byte chunks reads 2000, 1000 and then 0 bytes.
            For lPno = 0 To lSize - 1 Step lBuffer
                lSize = lBuffer
                lData(1) = br.ReadBytes(lSize)
                If lPno = 0 Then
                    lStr = comDB.webQuery(lDB, 80, lAr, lData)
                Else
                    lStr = comDB.webQuery(lDB, 81, lAr, lData)
                End If
                ' An empty reply is reported, but the remaining chunks are still sent.
                If Len(lStr) = 0 Then common.sysStdMsg("E000", "上傳檔案錯誤! (" & lDestFile & ":" & lStr & ")")
            Next
            br.Close()
            fs.Close()
            If lFile <> lOrgFile AndAlso Len(Dir(lOrgFile)) = 0 Then Rename(lFile, lOrgFile)
        Catch ex As Exception
            If fs IsNot Nothing Then fs.Close()
            common.writeLog("上傳檔案! (" & lStr & ">" & lDestFile & ":" & lStr & ")")
            common.sysStdMsg("E000", "上傳檔案錯誤! (" & lDestFile & ") >> " & ex.ToString)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Substring by display width: characters with code 255 or below count 1 and all others count
    ''' 2. startWidth picks the first character whose running width reaches it. Characters are then
    ''' taken until the width from that point reaches takeWidth, so a wide character crossing the
    ''' limit is included. For "ab中文", (3,3) returns "中文".
    ''' </summary>
    Public Shared Function midB(src As String, startWidth As Integer, takeWidth As Integer) As String
        If String.IsNullOrEmpty(src) Then Return ""
        Dim currentWidth As Integer = 0
        Dim startIndex As Integer = -1
        Dim endIndex As Integer = -1
        ' 依位元組寬度找起始字元
        For i As Integer = 0 To src.Length - 1
            Dim c As Char = src(i)
            currentWidth += If(AscW(c) <= 255, 1, 2)
            If currentWidth >= startWidth AndAlso startIndex = -1 Then
                startIndex = i
                Exit For
            End If
        Next
        ' 起點超出範圍
        If startIndex = -1 Then Return ""
        ' 再依位元組寬度找結束字元
        currentWidth = 0
        For i As Integer = startIndex To src.Length - 1
            Dim c As Char = src(i)
            currentWidth += If(AscW(c) <= 255, 1, 2)
            ' A takeWidth of 0 or less still returns the starting character, because its own width
            ' already meets the limit.
            If currentWidth >= takeWidth Then
                endIndex = i
                Exit For
            End If
        Next
        ' 若 takeWidth 超過剩餘長度，設為末尾
        If endIndex = -1 Then endIndex = src.Length - 1
        Return src.Substring(startIndex, endIndex - startIndex + 1)
    End Function

    ''' <summary>
    ''' Overwrites the destination; copy failures are ignored.
    ''' </summary>
    Public Shared Sub fileCopy2(ByRef lSouFile As String, ByRef lDestFile As String)
        Try
            FileIO.FileSystem.CopyFile(lSouFile, lDestFile, True)
        Catch ex As Exception
        End Try
    End Sub

End Class
