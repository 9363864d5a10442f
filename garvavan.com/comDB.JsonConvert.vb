' Holds shared database housekeeping and text helpers for comDB. These cover purging statistics
' rows and temp tables, a ring of database error messages, packing date text into integers,
' turning DataTable rows into JSON-style text, reporting server memory, queuing an output-file
' record and rewriting SQL text. The purge routines save DBshowMsg (and common.sshowMsg), set it
' to 1 while their statements run, then restore it. The error helpers share DBErrIdx and
' DBErrMsg2: getDBMsgIdx claims a slot, setDBMsg fills it and getDBMsg reads it. getJson passes
' every column name through changeJson, and genODSFile reuses the cached gODSTable as the template
' for each row.
Option Compare Text
Option Explicit On

Imports System.Data.SqlClient


Imports System.Data.OleDb
Imports System.Management


Partial Public Class comDB

    ''' <summary>
    ''' Runs only for the listed program ids, and only when the "ncls" command value is not
    ''' positive. It lists every table named like st[mw]02% into slot 70. It then deletes rows with
    ''' fldid above 1000000000 from each one in chunks.
    ''' </summary>
    Public Shared Sub clearTempM02Proc()
        Select Case common.gPgmId
            Case "sd1500m", "sd2100t", "sd2110t", "sd2200t", "sd2500t", "sd2600t", "sd1700t", "sdj100t", "sdg100m"
        Case Else
                Return
        End Select
        If common.getCmdAssignInt("ncls") > 0 Then
            Return
        End If
        ' From here any failing statement is skipped. If tableOpen fails, for example, lI stays 0,
        ' the delete loop runs zero times and DBshowMsg is still restored.
        On Error Resume Next
        Dim lTmpDB As Integer = DBshowMsg
        Dim lTable As DataTable
        Dim lRow As DataRow
        Dim lTableST(6) As String, lTableWT(6) As String
        Dim lSql As String
        Dim lMM As Integer
        Dim lI As Integer
        Dim lJ As Integer
        Dim lDel As Integer
        Dim lAllDel As Integer
        Dim lMM2 As Integer
        Dim lDelMax As Integer = 150
        Dim lstartTime As String = Format(Now, "HH:mm:ss")
        lSql = "select name from sysobjects where  name like 'st[mw]02%' order by 1 "
        If tableOpen(1, 70, lSql, "sysobjects") <> 0 Then
            lTable = tableGetSource(70)
            ' The array is resized to the row count plus one, so the initial size of 6 does not
            ' limit how many tables are handled.
            ReDim lTableST(lTable.Rows.Count + 1)
            lI = 0
            For Each lRow In lTable.Rows
                lTableST(lI) = Trim(lRow(0))
                lI += 1
            Next
        End If

        ' Between 20:00 and 06:59 each chunk is 1,000,000 rows, and the "auto" command raises the
        ' pass cap to 200. Otherwise a chunk is 200,000 rows with a cap of 100.
        lDelMax = 100
        Select Case Now.Hour
            Case 0 To 6, 20 To 23 '深夜
                lMM = 1000000
                If common.getCmdAssignInt("auto") > 0 Then
                    lDelMax = 200
                End If
            Case Else
                lMM = 200000
        End Select
        lAllDel = 0
        DBshowMsg = 1
        For lJ = 0 To lI - 1
            lMM2 = 0
            Do
                lSql = "delete top (" & Format(lMM, "0") & ") from " & lTableST(lJ) & " where fldid>1000000000 "
                lDel = executeSqlNoMsg(1, lSql)
                lAllDel += lDel
                ' A table is finished when a chunk deletes fewer rows than requested, the pass cap
                ' is passed or an error text is set. With a cap of 100, lMM2 is tested before it
                ' is incremented, so up to 102 chunks run: 20,400,000 rows by day.
                If lDel < lMM OrElse lMM2 > lDelMax OrElse Len(common.sErrStr) > 0 Then
                    Exit Do
                End If
                ' Pauses 10 ms between chunks.
                setSleep(0.01)
                lMM2 += 1
            Loop
        Next
        ' A summary mail with the row count and the start and end times is queued only when more
        ' than 3,000,000 rows were deleted in total.
        If lAllDel > 300 * 10000 Then
            comMail.insertMail(0, common.sSmtpMail, common.sSmtpName, "stats-admin@mail.example", "", "刪除暫存統計資料" & Format(lAllDel, ""), common.gPgmId & ":" & lstartTime & "  > " & Format(Now, "HH:mm:ss"), "")
        End If
        DBshowMsg = lTmpDB

    End Sub
    Public Shared Sub clearTempTable()
        clearTempTableProc()
    End Sub
    ''' <summary>
    ''' Cleans the temp tables for both prefixes on the same connection.
    ''' </summary>
    Public Shared Sub clearTempTable(ByVal lDB As Integer)
        clearTempTable(lDB, gTmpPre)
        clearTempTable(lDB, gTmpPreP)
    End Sub
    Public Shared Sub clearTempTable(ByVal lDB As Integer, ByVal lPre As String)
        Dim lTable As DataTable
        Dim lSql As String
        Dim lOld As Integer
        Dim lOldm As Integer
        Dim lRow As DataRow
        ' Prefixes shorter than 8 characters, mode 2 connections and connection strings containing
        ' "oracle" (in any case) return without dropping anything.
        If Len(lPre) < 8 OrElse DBSet(lDB).mode = 2 OrElse InStr(1, DBSet(lDB).connect, "oracle", CompareMethod.Text) > 0 Then
            Return
        End If
        On Error Resume Next
        ' Single quotes in the prefix are doubled. A user table matches only if its name starts
        ' with the prefix and also starts with tmp or temppgm.
        lSql = "Select name from sysobjects With(nolock) where type='U' and name like '" + Replace(lPre, "'", "''") + "%' and (name like 'tmp%' or name like 'temppgm%' ) "

        ' When sGenTempDB is positive, matching tempdb tables are added, wrk% names included, each
        ' returned as "tempdb..name".
        If common.sGenTempDB > 0 Then
            lSql += " union Select 'tempdb..'+name from tempdb..sysobjects With(nolock) where type='U' and name like '" + Replace(lPre, "'", "''") + "%' and (name like 'tmp%' or name like 'temppgm%' or name like 'wrk%' ) "
        End If

        If tableOpen(lDB, 70, lSql, "sysobjects") = 0 Then
            Return
        End If
        lOld = common.sshowMsg
        lOldm = DBshowMsg
        DBshowMsg = 1
        common.sshowMsg = 1
        lTable = tableGetSource(70)
        For Each lRow In lTable.Rows
            ' The name is bracketed, and the tempdb form is moved outside the brackets. "tmpAB"
            ' becomes "[tmpAB]" and "tempdb..tmpAB" becomes "tempdb..[tmpAB]". Every drop goes
            ' through executeSqlBatch, followed by a single executeSqlCommit.
            executeSqlBatch(lDB, "drop table " & Replace("[" & lRow(0) & "]", "[tempdb..", "tempdb..["))
        Next
        executeSqlCommit()
        common.sshowMsg = lOld
        DBshowMsg = lOldm
    End Sub
    ''' <summary>
    ''' Takes seconds and sleeps in milliseconds, so 0.01 gives 10 ms. Zero returns immediately.
    ''' </summary>
    Public Shared Sub setSleep(ByVal lSS As Double)
        If lSS <> 0 Then
            System.Threading.Thread.Sleep(CInt(lSS * 1000))
        End If
    End Sub
    ''' <summary>
    ''' Folds hours and minutes into seconds: (0, 1, 2.5) gives 62.5 seconds, or 62500 ms.
    ''' </summary>
    Public Shared Sub setSleep(ByVal lHH As Integer, ByVal lMM As Integer, ByVal lSS As Double)
        setSleep(lHH * 3600 + lMM * 60 + lSS)
    End Sub
    ''' <summary>
    ''' Cleans an error text and stores it in DBErrMsg2(lIdx), or in DBErrMsg when lIdx is 0 or
    ''' less. It drops everything up to the first colon. It cuts just before "System.Data.", and the
    ''' "-3" also drops the two characters in front of it: "abc  System.Data.X" gives "abc". It cuts
    ''' at "於", then removes CR/LF and trims.
    ''' </summary>
    Public Shared Function setDBMsg(ByVal lIdx As Integer, ByVal lErr As String) As String
        Dim lMsg As String
        If lIdx > DBErrMsg2.Length Then Return lErr
        lMsg = lErr
        If Len(lErr) > 0 Then
            If InStr(lMsg, ":", CompareMethod.Text) > 0 Then
                lMsg = Mid(lMsg, InStr(lMsg, ":", CompareMethod.Text) + 1)
            End If
            If InStr(lMsg, "System.Data.", CompareMethod.Text) > 0 Then
                lMsg = Mid(lMsg, 1, InStr(lMsg, "System.Data.", CompareMethod.Text) - 3)
            End If
            If InStr(lMsg, "於", CompareMethod.Text) > 0 Then
                lMsg = Mid(lMsg, 1, InStr(lMsg, "於", CompareMethod.Text) - 1)
            End If
            lMsg = Trim(lMsg.Replace(vbCr, "").Replace(vbLf, ""))

        End If
        If lIdx > 0 Then
            DBErrMsg2(lIdx) = lMsg
        Else
            DBErrMsg = lMsg
        End If
        Return lMsg
    End Function

    ''' <summary>
    ''' Writes into the slot currently selected by DBErrIdx.
    ''' </summary>
    Public Shared Function setDBMsg(ByVal lErr As String) As String
        Return setDBMsg(DBErrIdx, lErr)
    End Function

    Public Shared Function getDBMsg() As String
        Return getDBMsg(DBErrIdx)
    End Function

    Public Shared Function getDBMsg(ByVal lIdx As Integer) As String
        If lIdx > 0 Then
            getDBMsg = DBErrMsg2(lIdx)
        Else
            getDBMsg = DBErrMsg
        End If
    End Function

    ''' <summary>
    ''' Advances the message slot around a ring of 1 to 299: 299 moves to 1, so slot 0 is never
    ''' chosen here. The new slot is cleared.
    ''' </summary>
    Public Shared Sub setDBMsgIdx()
        DBErrIdx += 1
        If DBErrIdx >= 300 Then DBErrIdx = 1
        DBErrMsg2(DBErrIdx) = ""
    End Sub

    ''' <summary>
    ''' Each call claims and clears a fresh slot, then returns its index for later setDBMsg and
    ''' getDBMsg calls.
    ''' </summary>
    Public Shared Function getDBMsgIdx() As Integer
        setDBMsgIdx()
        Return DBErrIdx
    End Function
    ''' <summary>
    ''' Turns date text into an integer date, time or both. Numeric text is used as-is.
    ''' Slash-separated dates with a year over 100 at either end are parsed. Any other text has its
    ''' separators, AM/PM markers and spaces stripped and is read with Val. The range step below
    ''' then decides how the number splits.
    ''' </summary>
    Public Shared Function getDateToInt(ByVal lKind As Integer, ByVal lSouDate As String) As Int64
        On Error Resume Next
        Dim lVal As Double = 0
        Dim lDate As Int64 = 0
        Dim lTime As Int64 = 0
        Dim lIsDate As Integer
        Dim lTmp() As String
        Dim lDate2 As DateTime
        Dim lS1, lS2, lS3 As String
        If IsNumeric(lSouDate) Then
            lVal = Val(lSouDate)
        Else
            lIsDate = 0
            If IsDate(lSouDate) Then
                lTmp = lSouDate.Split("/")
                If lTmp.Length >= 3 Then
                    If lTmp(0) > 100 OrElse lTmp(2) > 100 Then
                        lIsDate = 1
                    End If
                End If
            End If
            If lIsDate > 0 Then
                lDate2 = Convert.ToDateTime(lSouDate)
                ' Years above 1911 are stored minus 1911: 2024/03/05 gives 113*10000 + 3*100 + 5 =
                ' 1130305.
                If lDate2.Year > 1911 Then
                    lVal = (lDate2.Year - 1911) * 10000
                Else
                    lVal = (lDate2.Year) * 10000
                End If
                lVal = lVal + lDate2.Month * 100 + lDate2.Day
                ' Kinds 1 or less and 3 keep just the date. Other kinds append HHmmss, so 14:30:00
                ' gives 1130305143000.
                Select Case lKind
                    Case Is <= 1, 3
                    Case Else
                        lVal = lVal * 1000000 + lDate2.Hour * 10000 + lDate2.Minute * 100 + _
                        lDate2.Second
                End Select
            Else
                ' "2024-03-05 14:30:00" fails the slash test and reaches this branch. It becomes
                ' 20240305143000 once the dashes, colons and space are removed.
                lS1 = lSouDate
                lS2 = "-" : lS3 = ""
                lS1 = common.getReplace(lS1, lS2, lS3)
                lS2 = "/" : lS3 = ""
                lS1 = common.getReplace(lS1, lS2, lS3)
                lS2 = ":" : lS3 = ""
                lS1 = common.getReplace(lS1, lS2, lS3)
                lS2 = "上午" : lS3 = ""
                lS1 = common.getReplace(lS1, lS2, lS3)
                lS2 = "下午" : lS3 = ""
                lS1 = common.getReplace(lS1, lS2, lS3)
                lS2 = "AM" : lS3 = ""
                lS1 = common.getReplace(lS1, lS2, lS3)
                lS2 = "PM" : lS3 = ""
                lS1 = common.getReplace(lS1, lS2, lS3)
                lS2 = " " : lS3 = ""
                lS1 = common.getReplace(lS1, lS2, lS3)
                lVal = Val(lS1)
            End If
        End If
        ' The first matching range wins, and values outside every range leave date and time at 0.
        ' 20240305 falls in the third range and becomes 1130305. In the 14-digit range,
        ' 20240305143000 splits into date 20240305, reduced to 1130305, and time 143000.
        Select Case lVal
            Case 0 To 1281231
                lDate = lVal
            Case 1000000000 To 25612319999
                lDate = lVal / 10000
                lTime = lVal Mod 10000
            Case 19110000 To 25990000
                lDate = lVal - 19110000
            Case 19110000000000 To 25990000000000
                lDate = Int(lVal / 1000000)
                If lDate > 19110000 Then
                    lDate = lDate - 19110000
                End If
                lTime = lVal Mod 1000000
            Case 800000000000 To 2561231245959
                lDate = Int(lVal / 1000000)
                lTime = lVal Mod 1000000
        End Select
        ' Kind 2 returns only the time. Kinds above 3 return date*1000000 + time.
        Select Case lKind
            Case Is <= 1
                getDateToInt = lDate
            Case 2
                getDateToInt = lTime
            Case 3
                getDateToInt = lDate + 191100
            Case Else
                getDateToInt = (lDate * 1000000.0 + lTime)
        End Select

    End Function
    ''' <summary>
    ''' Emits each row as {"col":"value",...} followed by "} |$" with no outer array. Nulls become
    ''' empty strings. Every value is right-trimmed, cleaned by getJsonText and quoted as text.
    ''' Column names are used unchanged.
    ''' </summary>
    Public Shared Function getJosin(ByVal lTable As DataTable) As String
        Dim lbuf As New Text.StringBuilder
        Dim lI As Integer
        Dim lVal As String
        For Each lRow As DataRow In lTable.Rows
            lbuf.Append("{")
            For lI = 0 To lTable.Columns.Count - 1
                If lI > 0 Then
                    lbuf.Append(",")
                End If
                If IsDBNull(lRow(lI)) Then
                    lVal = ""
                Else
                    lVal = RTrim(lRow(lI))
                End If
                lbuf.Append("""").Append(lTable.Columns(lI).ColumnName).Append(""":""") _
                .Append(getJsonText(lVal)).Append("""")
            Next
            lbuf.Append("} |$")
        Next
        Return lbuf.ToString

    End Function
    ''' <summary>
    ''' Swaps double quotes for apostrophes and removes LF, CR and tab, so a"b plus a newline gives
    ''' a'b.
    ''' </summary>
    Public Shared Function getJsonText(ByVal lText As String) As String
        Return lText.Replace("""", "'").Replace(vbLf, "").Replace(vbCr, "").Replace(vbTab, "")
    End Function
    ''' <summary>
    ''' Reads sys.dm_os_process_memory into slot 100 and returns "" if the query fails. Only
    ''' non-null positive columns are listed, each as name:value with digit grouping, so 1234567
    ''' shows as 1,234,567.
    ''' </summary>
    Public Shared Function getMemory(ByVal lDB As Integer) As String
        Dim lTable As DataTable
        Dim lColumn As Integer
        Dim lRow As DataRow
        Dim lsql As String = "select  * from sys.dm_os_process_memory"
        getMemory = ""
        If tableOpenNoErr(lDB, 100, lsql, "") = 0 Then
            Return ""
        End If
        lTable = tableGetSource(100)
        getMemory = "記憶體:"
        For Each lRow In lTable.Rows
            For lColumn = 0 To lTable.Columns.Count - 1
                If Not IsDBNull(lRow(lColumn)) AndAlso lRow(lColumn) > 0 _
                Then
                    getMemory = getMemory & lTable.Columns(lColumn).ColumnName _
                    & ":" & Format(lRow(lColumn), "##,###,##0") & "   "
                End If
            Next
        Next
    End Function
    Public Shared Sub logMemory(ByVal lDB As Integer)
        common.writeLog(getMemory(lDB))
    End Sub
    ''' <summary>
    ''' Uses the hidden-parameter form of the current command line as the parameter text.
    ''' </summary>
    Public Shared Sub genODSFile(ByVal lKind As Integer, ByVal lType As Integer, _
     ByVal lRptId As Int64, ByVal lCycle As Integer, _
     ByVal lYMF As Integer, ByVal lYMT As Integer, ByVal lOutFile As String)
        genODSFile(lKind, lType, lRptId, lCycle, lYMF, lYMT, lOutFile,
                   common.hideParm2(common.sCommand))
    End Sub
    Public Shared Sub genODSFile(ByVal lKind As Integer, ByVal lType As Integer, _
    ByVal lRptId As Int64, ByVal lCycle As Integer, _
    ByVal lYMF As Integer, ByVal lYMT As Integer, ByVal lOutFile As String, ByVal lSouParm As String)
        Dim lZipFile As String
        Dim lPos2 As Integer
        Dim lFile2 As String
        On Error GoTo L0
        ' The first call opens stl13 with a 1 = 0 filter, which gives its columns and no rows.
        ' That empty table is cached in gODSTable and supplies a new gODSRow on every call.
        If gODSTable Is Nothing Then
            tableOpen(1, 71, "select * from stl13 where kinds=0 and 1 = 0 ", "stl13")
            gODSTable = tableGetSource(71)
        End If
        gODSRow = gODSTable.NewRow
        gODSRow("kinds") = lKind
        gODSRow("types") = lType
        gODSRow("rptid") = lRptId
        gODSRow("cycle") = lCycle
        gODSRow("ymf") = lYMF
        gODSRow("ymt") = lYMT
        gODSRow("outmode") = 1
        gODSRow("trsdate") = common.sDate
        gODSRow("trstime") = Format(Now, "HHmmss")
        gODSRow("procmk") = 0
        gODSRow("fshtime") = 0
        gODSRow("pages") = 0
        ' Single quotes become double quotes before the text is cut to its first 200 characters
        ' for parm1.
        lSouParm = common.getReplace(lSouParm, "'", """")
        gODSRow("parm1") = Mid(lSouParm, 1, 200)
        ' lOutFile may be "zipfile,second". Only the part before the comma is checked on disk. If
        ' it exists, its content goes into outcontent and the stored name is cut down to the file
        ' name. "C:\out\a.zip,b.pdf" becomes "a.zip,b.pdf".
        lZipFile = lOutFile
        lPos2 = InStr(lZipFile, ",", CompareMethod.Text)
        If lPos2 > 0 Then
            lZipFile = Mid(lZipFile, 1, lPos2 - 1)
            lFile2 = Mid(lOutFile, lPos2 + 1)
        End If
        If Len(Dir(lZipFile)) > 0 Then
            imageFileSave(2, gODSRow, "outcontent", lZipFile)
            lZipFile = Dir(lZipFile)
        End If
        If Len(lFile2) > 0 Then
            lZipFile = lZipFile & "," & lFile2
        End If
        gODSRow("outfile") = lZipFile
        gODSRow("locname") = common.sComputerName
        gODSRow("sip") = common.sServerIP
        tableInsert(71, gODSRow)
        Exit Sub
' On any error a message box is shown and execution continues after the failing statement, so the
' row can still be inserted with some fields unset.
L0:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Uses kind 1: separator-delimited rows with no surrounding array.
    ''' </summary>
    Public Shared Function getJson(ByVal lTable As DataTable) As String
        Return getJson(1, lTable)
    End Function

    ''' <summary>
    ''' Kinds 1 and 11 end each row with "}  |$". Kinds 2, 12 and 13 build a [ ... ] array with
    ''' commas between rows and a newline after each one. Other kinds leave the row delimiters
    ''' unset, so nothing is added around rows. Kinds of 10 or more turn LF into &lt;br&gt;.
    ''' </summary>
    Public Shared Function getJson(ByVal lKind As Integer, ByVal lTable As DataTable) As String
        On Error GoTo L6
        If lTable Is Nothing Then
            common.writeLog("sys:getJson null table 錯誤")
            Return ""
        End If
        Dim lColumn As Integer
        Dim lVal As String
        Dim lbuf As New Text.StringBuilder

        Dim lCount As Integer = 0
        Dim lFType() As Integer
        Dim lRowL, lRowR As String

        ' Type codes 0 to 9 from getDataType count as numeric. Those values are written unquoted,
        ' and nulls become 0.
        ReDim lFType(lTable.Columns.Count + 1)
        For lColumn = 0 To lTable.Columns.Count - 1
            lFType(lColumn) = getDataType(lTable.Columns(lColumn).DataType)
        Next
        Select Case lKind
            Case 1, 11
                lRowL = "{" : lRowR = "}  |$"
            Case 2, 12, 13
                lRowL = "{" : lRowR = "}"
                lbuf.Append("[")
        End Select
        For Each lRow As DataRow In lTable.Rows
            lCount += 1
            Select Case lKind
                Case 1
                Case 2, 12, 13
                    If lCount > 1 Then
                        lbuf.Append(",")
                    End If
            End Select
            lbuf.Append(lRowL)
            For lColumn = 0 To lTable.Columns.Count - 1
                If lColumn > 0 Then
                    lbuf.Append(",")
                End If
                If IsDBNull(lRow(lColumn)) Then
                    Select Case lFType(lColumn)
                        Case 0 To 9
                            lVal = "0"
                        Case Else
                            lVal = ""
                    End Select
                Else
                    ' Code 2 keeps up to 14 decimals, while codes 0 to 9 other than 2 round to a
                    ' whole number. 12.345 stays 12.345 under code 2 and becomes 12 under code 5.
                    Select Case lFType(lColumn)
                        Case 2
                            lVal = Format(lRow(lColumn), "#0.##############")
                        Case 0 To 9
                            lVal = Format(lRow(lColumn), "#0")
                        Case Else
                            lVal = lRow(lColumn)
                            ' Unit mode 10 escapes embedded double quotes as \"; other modes
                            ' replace them with apostrophes.
                            Select Case common.sUnitMode
                                Case 10
                                    lVal = common.getReplace(lVal, """", "\""")
                                Case Else
                                    lVal = common.getReplace(lVal, """", "'")
                            End Select
                            Select Case lKind
                                Case Is < 10
                                    lVal = common.getReplace(lVal, vbTab, "")
                                    lVal = common.getReplace(lVal, vbLf, "")
                                    lVal = common.getReplace(lVal, vbCr, "")
                                Case Is >= 10
                                    lVal = common.getReplace(lVal, vbTab, "")
                                    lVal = common.getReplace(lVal, vbLf, "<br>")
                                    lVal = common.getReplace(lVal, vbCr, "")
                                    Select Case lKind
                                        Case 12
                                            ' Kind 12 turns multi-line text into paragraphs:
                                            ' "a<br>b" becomes "<p>a</p><p>b</p>".
                                            If InStr(1, lVal, "<br>", CompareMethod.Text) > 0 Then
                                                lVal = "<p>" + common.getReplace(lVal, "<br>", "</p><p>") + "</p>"
                                            End If
                                    End Select
                            End Select
                    End Select
                End If
                ' Column names pass through changeJson kind 3, so they lose brackets and
                ' punctuation and gain an x prefix if they start with a digit.
                lbuf.Append("""").Append(changeJson(3, lTable.Columns(lColumn).ColumnName)).Append(""":")
                Select Case lFType(lColumn)
                    Case 0 To 9
                        lbuf.Append(lVal)
                    Case Else
                        lbuf.Append("""").Append(lVal).Append("""")
                End Select
            Next
            lbuf.Append(lRowR)
            Select Case lKind
                Case 1
                Case 2, 12, 13
                    lbuf.AppendLine()
            End Select
        Next
        Select Case lKind
            Case 1
            Case 2, 12, 13
                lbuf.Append("]")
        End Select
        Return lbuf.ToString
' Any error skips the failing statement and carries on, so partial output can be returned.
L6:
        Resume Next
    End Function
    ''' <summary>
    ''' Rewrites text by kind. Kind 12 maps line breaks to &lt;br&gt;, and kind 31 strips quotes,
    ''' tabs and line breaks. All other kinds go through the per-character loop below, which ends by
    ''' trimming trailing underscores.
    ''' </summary>
    Public Shared Function changeJson(ByVal lKind As Integer, ByVal lSou As String) As String
        If String.IsNullOrEmpty(lSou) Then Return ""
        Select Case lKind
            Case 12
                lSou = common.getReplace(lSou, vbCrLf, "<br>")
                lSou = common.getReplace(lSou, vbCr, "<br>")
                lSou = common.getReplace(lSou, vbLf, "<br>")
                Return lSou
            Case 31
                lSou = common.getReplace(lSou, """", "")
                lSou = common.getReplace(lSou, vbTab, "")
                lSou = common.getReplace(lSou, vbLf, "")
                lSou = common.getReplace(lSou, vbCr, "")
                Return lSou
        End Select

        Dim arr = New System.Text.StringBuilder(lSou.Length * 2)
        Dim removeParameter As Boolean = (lKind = 2 OrElse lKind = 3)
        Dim changeNonLetterDigit As Boolean = (lKind = 3 OrElse lKind = 5)
        Dim changeAlphabetDigit As Boolean = (lKind = 3)

        Dim inParameter As Boolean = False
        For i = 0 To lSou.Length - 1
            Dim chr As Char = lSou(i)
            ' Kinds 2 and 3 drop the bracket characters and everything between them.
            If removeParameter Then
                If chr = "["c Then
                    inParameter = True
                    Continue For
                ElseIf chr = "]"c Then
                    inParameter = False
                    Continue For
                ElseIf inParameter = True Then
                    Continue For
                End If
            End If

            Select Case chr
                Case "/"c, "="c, "?"c, "\"c
                    arr.Append("_")
                Case """"c
                    arr.Append("'"c)
                ' CR and LF are each replaced on their own, so a CRLF pair gives two <br>.
                Case vbLf, vbCr
                    arr.Append("<br>")
                Case Else
                    If changeNonLetterDigit Then
                        Select Case chr
                            Case "<"c, ">"c
                                Continue For
                        End Select
                        If chr = vbCr OrElse chr = vbLf Then
                            Continue For
                        End If
                    End If
                    ' Kind 3 maps spaces and punctuation to "_" and drops ")". "Amount (%) [x]"
                    ' becomes "Amount____", which the trailing trim turns into "Amount".
                    If changeAlphabetDigit Then
                        Select Case chr
                            Case " "c, "%"c, ","c, "."c, ":"c, ";"c, "‰"c, "、"c, "％"c, "("c
                                arr.Append("_")
                            Case ")"c
                                Continue For
                            Case Else
                                arr.Append(chr)
                        End Select
                    Else
                        arr.Append(chr)
                    End If
            End Select
        Next
        Dim tmp = arr.ToString()

        ' "1st/qty" becomes "1st_qty" and then "x1st_qty".
        If changeAlphabetDigit AndAlso tmp.Length > 0 Then
            Select Case tmp(0)
                Case "0"c To "9"c
                    '如果開頭是數字, 就要補上X
                    tmp = "x" & tmp
            End Select
        End If

        '去掉結尾底線
        Do While Not String.IsNullOrEmpty(tmp)
            If tmp.EndsWith("_") Then
                tmp = tmp.Substring(0, tmp.Length - 1)
            Else
                Exit Do
            End If
        Loop

        Return tmp
    End Function
    ''' <summary>
    ''' Returns the executable path with the contents of its .ver file, plus the .ver of
    ''' garvavanCom.exe found by putting that name in place of the file name. Errors are skipped.
    ''' </summary>
    Public Shared Function getVer() As String
        On Error GoTo L0
        getVer = Application.ExecutablePath & " :" & comIO.readFileText(Application.ExecutablePath & ".ver") & "  garvavanCom :" _
            & comIO.readFileText(common.getReplace(Application.ExecutablePath, Dir(Application.ExecutablePath), _
                                               "garvavanCom.exe") & ".ver")
        Exit Function
L0:
        Resume Next
    End Function

    Public Shared Function getPreChangeSql(ByVal lSql As String) As String
        Dim lS1, lS2, lSql2 As String
        ' For statements without insert, update or create that contain "index=", spaces before
        ' index=pkey are collapsed and ",index=pkey" is removed. "with (nolock, index=pkey)"
        ' becomes "with (nolock)".
        If InStr(1, lSql, "insert", CompareMethod.Text) = 0 AndAlso InStr(1, lSql, "update", CompareMethod.Text) = 0 AndAlso _
            InStr(1, lSql, "create", CompareMethod.Text) = 0 AndAlso InStr(1, lSql, "index=", CompareMethod.Text) > 0 Then
            lS1 = "  index=pkey" : lS2 = "index=pkey"
            lSql = common.getReplace(lSql, lS1, lS2)
            lS2 = " index=pkey" : lS1 = "index=pkey"
            lSql = common.getReplace(lSql, lS2, lS1)
            lS1 = ",index=pkey" : lS2 = ""
            lSql = common.getReplace(lSql, lS1, lS2)
        End If

        ' A copy is kept after the index step. The and-rewriting below is kept only if a dangling
        ' "and" is found; otherwise the copy is returned.
        If InStr(1, lSql, "and", CompareMethod.Text) = 0 Then
            Return lSql
        End If
        lSql2 = lSql
        ' Repeats until no double space sits before "and", shrinking longer runs first.
        Do
            If InStr(1, lSql, "  and", CompareMethod.Text) = 0 Then
                Exit Do
            End If
            lS2 = "      and" : lS1 = " and"
            lSql = common.getReplace(lSql, lS2, lS1)
            lS1 = "    and" : lS2 = " and"
            lSql = common.getReplace(lSql, lS1, lS2)
            lS2 = "  and" : lS1 = " and"
            lSql = common.getReplace(lSql, lS2, lS1)
        Loop
        ' Tabs become spaces, and lines starting with and, on, when or where get a leading space
        ' so the dangling-and checks can match them.
        lS1 = vbTab : lS2 = " "
        lSql = common.getReplace(lSql, lS1, lS2)
        lS2 = vbCrLf & "and" : lS1 = vbCrLf & " and"
        lSql = common.getReplace(lSql, lS2, lS1)
        lS1 = vbLf & "and" : lS2 = vbLf & " and"
        lSql = common.getReplace(lSql, lS1, lS2)
        lS2 = vbCrLf & "on " : lS1 = vbCrLf & " on "
        lSql = common.getReplace(lSql, lS2, lS1)
        lS1 = vbLf & "on " : lS2 = vbLf & " on "
        lSql = common.getReplace(lSql, lS1, lS2)
        lS2 = vbCrLf & "when " : lS1 = vbCrLf & " when "
        lSql = common.getReplace(lSql, lS2, lS1)
        lS1 = vbLf & "when " : lS2 = vbLf & " when "
        lSql = common.getReplace(lSql, lS1, lS2)
        lS2 = vbCrLf & "where " : lS1 = vbCrLf & " where "
        lSql = common.getReplace(lSql, lS2, lS1)
        lS1 = vbLf & "where " : lS2 = vbLf & " where "
        lSql = common.getReplace(lSql, lS1, lS2)
        ' "where  and a=1" becomes "where and a=1" and then "where a=1".
        If InStr(1, lSql, " and and", CompareMethod.Text) > 0 OrElse InStr(1, lSql, " where and", CompareMethod.Text) > 0 OrElse _
            InStr(1, lSql, " on and", CompareMethod.Text) > 0 OrElse InStr(1, lSql, " when and ", _
                                                                           CompareMethod.Text) > 0 Then
            lS2 = "and and" : lS1 = "and "
            lSql = common.getReplace(lSql, lS2, lS1)
            lS1 = "where and" : lS2 = "where "
            lSql = common.getReplace(lSql, lS1, lS2)
            lS2 = " on and" : lS1 = " on "
            lSql = common.getReplace(lSql, lS2, lS1)
            lS1 = " when and" : lS2 = " when "
            lSql = common.getReplace(lSql, lS1, lS2)
            Return lSql
        Else
            Return lSql2
        End If
    End Function
End Class
