' Keeps shared session state for the signed-in user and launches external programs, documents and
' URLs for the application. getUserName fills the user and organization fields from the user table
' named by gd10 and from stc01, then lets command assignments override the permission marks. runAP
' downloads a program and the matching garvavanCom.exe helper. It opens documents and URLs
' directly and passes anything else to apShell with its parameters. apShell builds the full
' command line, adding database and session parameters and possibly a parameter file, then
' dispatches by type to a web query, a stored list, Shell or Process.Start. Option Compare Text
' makes =, Select Case and every InStr without an explicit compare argument case-insensitive.
Option Compare Text

Partial Public Class common
    ''' <summary>
    ''' Appended together with sDate to the parameters whenever apShell writes them to a parameter
    ''' file.
    ''' </summary>
    Public Shared gShellPre As String
    '自動產生查詢代號
    Public Shared gAutoMark As Integer
    Public Shared sServerCer As String
    ''' <summary>
    ''' apShell sets this to 1 just before encoding a parameter file and leaves it at 20 afterwards.
    ''' </summary>
    Public Shared sQxeMode As Integer
    ''' <summary>
    ''' Set to 1 when the user table has a grpid column; getUserName never resets it to 0.
    ''' </summary>
    Public Shared sD10Grpid As Integer
    Public Shared gd10 As String = "std10"
    ''' <summary>
    ''' When above 0, the apShell(file, wait) overload skips .xls and .doc targets and returns 0.
    ''' </summary>
    Public Shared sshowMsg As Integer


    ''' <summary>
    ''' Reset to 0 at each apShell(type, program) call and then set from the launch result. It stays
    ''' 0 for web queries, type 29 and the Process.Start branch.
    ''' </summary>
    Public Shared gShellId As Integer
    ''' <summary>
    ''' Type 29 stores the built command line here instead of running it.
    ''' </summary>
    Public Shared gShellList As String

    ''' <summary>
    ''' Source of the bcpmk, smsg, autokey and adminkey values that apShell forwards to programs of
    ''' type below 10.
    ''' </summary>
    Public Shared sCommand As String
    Public Shared sQxeDef2 As String
    Public Shared sUnit_id As String
    Public Shared sUserid As String
    ''' <summary>
    ''' When it differs from sUserid, apShell adds it as ouid= for programs of type below 10.
    ''' </summary>
    Public Shared sorgUserid As String
    Public Shared sUserName As String
    Public Shared sUserTel As String
    Public Shared sUserMail As String
    Public Shared sOrgMail As String
    ''' <summary>
    ''' Stays "$" when no active user row is found, since it is reset before the lookup.
    ''' </summary>
    Public Shared sOrgPasWd As String
    Public Shared sUserOrg As String
    Public Shared sUserOrgBlg As String
    Public Shared sUserUpd As Integer
    Public Shared sSecMark As Integer
    Public Shared sSysMark As Integer
    Public Shared sDate As Integer
    ''' <summary>
    ''' Line break used between the parts of the error message in apShell.
    ''' </summary>
    Public Shared sRtnMark As String = vbCrLf
    Public Shared SQueryNm As String
    Public Shared SQueryMark As String
    ''' <summary>
    ''' With On Error Resume Next, a failing statement such as a missing column or a null value is
    ''' skipped and the rest still run. A bad row can therefore leave some fields at their reset
    ''' values.
    ''' </summary>
    Public Shared Sub getUserName()
        On Error Resume Next
        Dim SqlMsg As String
        Dim MyTb As DataTable
        Dim MyT1 As DataTable
        Dim a1 As Integer
        Dim tClass As comDB.rtnTableCls


        ' Clearing the fields first stops values from a previous user surviving a failed lookup.
        ' sUserOrg and sD10Grpid are not reset here.
        sUserOrgBlg = ""
        sUserName = ""
        sUserTel = ""
        sUnit_id = ""
        sUserMail = ""
        sOrgMail = ""

        sSecMark = 0
        sUserUpd = 0
        sSysMark = 0
        sOrgPasWd = "$"


        ' Only rows with status 0 match, and single quotes in the user id are doubled so the id
        ' stays one SQL literal.
        SqlMsg = "select * From " & gd10 & " where userid='" & Replace(sUserid, "'", "''") & "' and status=0 "

        tClass = comDB.tableOpenTableDup(1, SqlMsg, gd10)
        ' When the query returns no table, every field keeps its reset value and the UPDMK, SYSMK
        ' and SORGBLG overrides below are skipped too.
        If IsNothing(tClass.table) = False Then
            MyTb = tClass.table
            If MyTb.Rows.Count > 0 Then
                Dim MyR As DataRow
                ' Only the first matching row is used.
                MyR = MyTb.Rows(0)
                If MyTb.Columns.Contains("grpid") = True Then
                    sD10Grpid = 1
                End If
                sUserName = Trim(MyR.Item("username"))
                sUserTel = Trim(MyR.Item("tel"))
                ' updmk is read as one digit plus tens. With 5, sUserUpd is 5. With 13, sSysMark
                ' is 3 and sSecMark stays 0. With 25, sSysMark is 5 and sSecMark is Int(25/10)-1 =
                ' 1. With exactly 10, all three stay 0.
                If MyR.Item("updmk") < 10 Then
                    sUserUpd = Math.Abs(MyR.Item("updmk")) Mod 10
                End If
                If MyR.Item("updmk") > 10 Then
                    sSysMark = Math.Abs(MyR.Item("updmk")) Mod 10
                End If
                If MyR.Item("updmk") >= 20 Then
                    sSecMark = Int(Math.Abs(MyR.Item("updmk")) / 10) - 1
                End If
                sOrgPasWd = Trim(MyR.Item("pwd"))
                ' A preset sUserOrg is kept for the stc01 lookup, while sUnit_id always comes from
                ' the row.
                If Len(sUserOrg) = 0 Then
                    sUserOrg = Trim(MyR.Item("orgid"))
                End If
                sUnit_id = Trim(MyR.Item("orgid"))
                If sUnit_id = "0" Then sUnit_id = ""
                ' A positive NORG assignment clears both, so stc01 is then queried with an empty
                ' orgid.
                If Val(getCmdAssign("NORG")) > 0 Then
                    sUserOrg = ""
                    sUnit_id = ""
                End If
                sUserMail = Trim(MyR.Item("email"))
                If Len(sUserMail) = 0 Then
                    sUserMail = sUserid
                End If


                ' Result slot 100 is read only when this call returns nonzero. Both values come
                ' from row 0 of that source.
                a1 = comDB.tableOpenNoErr(1, 100, "select * from stc01 where orgid='" & Replace(sUserOrg, "'", "''") & "'", "")
                If a1 <> 0 Then
                    MyT1 = comDB.tableGetSource(100)
                    'blgorg=0:非局屬單位, 1:統計科, 2:二級單位, 3:編製單位
                    If MyT1.Columns.Contains("blgorg") = True Then
                        sUserOrgBlg = Trim(comDB.tableGetSource(100).Rows(0).Item("blgorg"))
                    End If
                    sOrgMail = Trim(comDB.tableGetSource(100).Rows(0).Item("ipmail"))
                End If

            End If

            ' Command assignments take precedence over the values derived from updmk and stc01.
            ' They apply even when no active user row matched, as long as the query returned a
            ' table.
            If Len(getCmdAssign("UPDMK")) > 0 Then
                sUserUpd = getCmdAssignInt("UPDMK")
            End If
            If Len(getCmdAssign("SYSMK")) > 0 Then
                sSysMark = getCmdAssignInt("SYSMK")
            End If
            If Len(getCmdAssign("SORGBLG")) > 0 Then
                sUserOrgBlg = getCmdAssign("SORGBLG")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Uses the program folder as the download target.
    ''' </summary>
    Public Overloads Shared Sub runAP(ByVal lType As Integer, ByVal lPgmParm As String)
        runAP(lType, lPgmParm, getExePath())
    End Sub
    ''' <summary>
    ''' Splits at the first space. For "rep.exe a=1 b=2", lPgmId is "rep.exe" and lParm is "a=1
    ''' b=2". Types 90 and above skip the download and forward the whole string unchanged.
    ''' </summary>
    Public Overloads Shared Sub runAP(ByVal lType As Integer, ByVal lPgmParm As String, ByVal lOutPath As String)
        Dim lOut As String
        Dim lPgmId As String
        Dim lParm As String
        lParm = ""
        lPgmId = lPgmParm
        If InStr(lPgmId, " ") > 0 Then
            lPgmId = Mid(lPgmParm, 1, InStr(lPgmParm, " ") - 1)
            lParm = Mid(lPgmParm, InStr(lPgmParm, " ") + 1)
        End If
        If lType < 90 Then
            ' The garvavanCom.exe variant matching a $ or # in the program id is fetched before the
            ' program itself.
            If lPgmId.Contains("$") Then
                downLoadFile(lOutPath, "$garvavanCom.exe")
            ElseIf lPgmId.Contains("#") Then
                downLoadFile(lOutPath, "#garvavanCom.exe")
            Else
                downLoadFile(lOutPath, "garvavanCom.exe")
            End If
            ' lOut is the local path returned for the downloaded program, and the launch uses this
            ' path.
            lOut = downLoadFile(lOutPath, lPgmId)
            ' URLs and files with the listed extensions are opened without their parameters. curl
            ' and cmd ids are excluded even when they contain http. ".od" covers all extensions
            ' that start with it.
            If InStr(1, lPgmId, "curl", CompareMethod.Text) = 0 AndAlso InStr(1, lPgmId, "cmd", CompareMethod.Text) = 0 Then
                If InStr(1, lPgmId, "http", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".xls", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".csv", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".pdf", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".ppt", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".doc", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".rtf", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".png", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".od", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".xml", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".sql", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".txt", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".log", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".zip", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".rar", CompareMethod.Text) > 0 OrElse InStr(1, lPgmId, ".7z", CompareMethod.Text) > 0 Then
                    apShell(lOut, False)
                    Exit Sub
                End If
            End If
            apShell(lType, lOut & " " & lParm)
        Else
            apShell(lType, lPgmParm)
        End If
    End Sub
    Public Overloads Shared Sub apShell(ByVal lType As Integer, ByVal lPgmId As String, ByVal lParm As String)
        apShell(lType, lPgmId & " " & lParm)
    End Sub
    ''' <summary>
    ''' Resolves, extends and launches a command line. lType chooses the path folder, whether
    ''' session parameters are added, and the launch method.
    ''' </summary>
    Public Overloads Shared Sub apShell(ByVal lType As Integer, ByVal lPgmId As String)
        Dim parm As String
        Dim shellParm As String
        Dim na As Integer
        Dim GetPgmName As String

        gShellId = 0
        On Error Resume Next
        '初始執行時間
        setTimeTick(0)
        ' When the program id contains the value decoded from this string, the failure is reported
        ' through sysPgmFail and nothing runs.
        If InStr(1, lPgmId, getQxeEncode(2, "~|6238E8FVeKqhPEFnPOt3oUPykDurEzIUJNYHywv890KaROApXs="), CompareMethod.Text) > 0 Then
            sysPgmFail(1, "shell:" & lPgmId)
            Exit Sub
        End If
        '偵測模式調整
        If lType > 90 Then
            If comDB.DBSet(1).mode = 1 Then
                lType = lType - 91
            End If
        End If

        ' parm keeps its leading space. "a.exe x=1" gives lPgmId "a.exe" and parm " x=1".
        If InStr(lPgmId, " ") > 0 Then
            parm = Mid(lPgmId, InStr(lPgmId, " "))
            lPgmId = Mid(lPgmId, 1, InStr(lPgmId, " ") - 1)
        End If
        ' A colon in the first 8 characters or a leading backslash (or slash) marks an absolute path or URL,
        ' which is used as given. Otherwise types below 10 and from 30 to 89 are taken from the
        ' program folder.
        If InStr(Mid(lPgmId, 1, 8), ":") > 0 OrElse Mid(lPgmId, 1, 1) = "\" OrElse Mid(lPgmId, 1, 1) = "/" Then
            GetPgmName = lPgmId
        ElseIf lType < 10 OrElse lType >= 30 AndAlso lType < 90 Then
            GetPgmName = getExePath() & lPgmId
        Else
            GetPgmName = lPgmId
        End If
        GetPgmName = Trim(GetPgmName)
        ' A space in the resolved name, for example one inside the program folder, splits it
        ' again. The remainder is put in front of parm.
        na = InStr(GetPgmName, " ")
        If na > 0 Then
            parm = Mid(GetPgmName, na) & parm
            GetPgmName = Mid(GetPgmName, 1, na - 1)
        End If
        ' The program path takes this system's folder separator, so that under Mono a program
        ' finds the libraries beside it (unchanged on Windows).
        GetPgmName = Replace(GetPgmName, "\", IO.Path.DirectorySeparatorChar)
        Dim pgmType As Integer
        Dim pgmFile As String
        ' The trailing space lets the space-delimited patterns match at the end of the string.
        ' These markers are stripped so they are not passed on.
        parm = getReplace(parm, " CLP=1 ", "") & " "
        parm = getReplace(parm, " ifile=", "") & " "
        parm = Trim(getReplace(parm, " uid= ", ""))
        ' For types below 10, each dbcon, dbmode, uid, xmlmax, dbconN, dbmodeN and dbapN (N from 1
        ' to 5) assigned to this process is inherited. An item is added only when the caller's
        ' parameters don't already name it, and the dbcon and dbap values are quoted.
        If lType < 10 Then
            Dim addParm As String
            Dim pgmUid As Integer
            addParm = ""
            If Len(getCmdAssign("dbcon")) > 0 Then
                If Len(getCmdItem("dbcon", parm)) = 0 Then
                    addParm = addParm & " dbcon='" & getCmdAssign("dbcon") & "' "
                End If
            End If
            If Len(getCmdAssign("dbmode")) > 0 Then
                If Len(getCmdItem("dbmode", parm)) = 0 Then
                    addParm = addParm & " dbmode=" & getCmdAssign("dbmode")
                End If
            End If
            If Len(getCmdAssign("uid")) > 0 Then
                If Len(getCmdItem("uid", parm)) = 0 Then
                    addParm = addParm & " uid=" & getCmdAssign("uid")
                End If
            End If
            If Len(getCmdAssign("xmlmax")) > 0 Then
                If Len(getCmdItem("xmlmax", parm)) = 0 Then
                    addParm = addParm & " xmlmax=" & getCmdAssign("xmlmax")
                End If
            End If
            For pgmUid = 1 To 5
                If Len(getCmdAssign("dbcon" & Format(pgmUid, ""))) > 0 Then
                    If Len(getCmdItem("dbcon" & Format(pgmUid, ""), parm)) = 0 Then
                        addParm = addParm & " dbcon" & Format(pgmUid, "") & "='" & getCmdAssign("dbcon" & Format(pgmUid, "")) & "' "
                    End If
                End If
                If Len(getCmdAssign("dbmode" & Format(pgmUid, ""))) > 0 Then
                    If Len(getCmdItem("dbmode" & Format(pgmUid, ""), parm)) = 0 Then
                        addParm = addParm & " dbmode" & Format(pgmUid, "") & "=" & getCmdAssign("dbmode" & Format(pgmUid, ""))
                    End If
                End If
                If Len(getCmdAssign("dbap" & Format(pgmUid, ""))) > 0 Then
                    If Len(getCmdItem("dbap" & Format(pgmUid, ""), parm)) = 0 Then
                        addParm = addParm & " dbap" & Format(pgmUid, "") & "='" & getCmdAssign("dbap" & Format(pgmUid, "")) & "' "
                    End If
                End If
            Next

            ' The gaps that remain are filled from the session and comDB.DBSet(1). Caller values
            ' therefore win over inherited assignments, and those win over these defaults.
            parm = " " & Trim(addParm & " " & parm)
            If Len(getCmdItem("uid", parm)) = 0 Then
                parm = parm & " uid=" & sUserid
            End If
            If sorgUserid <> sUserid Then
                If Len(getCmdItem("ouid", parm)) = 0 Then
                    parm = parm & " ouid=" & sorgUserid
                End If
            End If
            If Len(getCmdItem("dbmode", parm)) = 0 Then
                parm = parm & " dbmode=" & Format(comDB.DBSet(1).mode, "")
            End If
            If Len(getCmdItem("dbcon", parm)) = 0 Then
                parm = parm & " dbcon='" & comDB.DBSet(1).connect & "' "
            End If
            ' These four items are copied from sCommand only when present there and missing from
            ' parm.
            If Len(getCmdItem("bcpmk", sCommand)) > 0 AndAlso Len(getCmdItem("bcpmk", parm)) = 0 Then
                parm = parm & " bcpmk=" & getCmdItem("bcpmk", sCommand)
            End If
            If Len(getCmdItem("smsg", sCommand)) > 0 AndAlso Len(getCmdItem("smsg", parm)) = 0 Then
                parm = parm & " smsg=" & getCmdItem("smsg", sCommand)
            End If
            If Len(getCmdItem("autokey", sCommand)) > 0 AndAlso Len(getCmdItem("autokey", parm)) = 0 Then
                parm = parm & " autokey=" & getCmdItem("autokey", sCommand)
            End If
            If Len(getCmdItem("adminkey", sCommand)) > 0 AndAlso Len(getCmdItem("adminkey", parm)) = 0 Then
                parm = parm & " adminkey=" & getCmdItem("adminkey", sCommand)
            End If
        End If
        pgmType = 0
        ' Dir returns an empty string when the file is not found, so an unknown program keeps
        ' pgmType 0. Names starting with sd, dg, lg or le get type 1, and others containing garvavan
        ' get type 2.
        pgmFile = Dir(lPgmId)
        ' Dir is given the bare program id, not the resolved path GetPgmName.
        Select Case LCase(Mid(pgmFile, 1, 2))
            Case "sd", "dg", "lg", "le"
                pgmType = 1
        End Select
        If pgmType = 0 Then
            If InStr(1, Dir(lPgmId), "garvavan") > 0 Then
                pgmType = 2
            End If
        End If
        Dim SDFile As String
        Dim SDtmp As String
        '產生參數檔
        If Len(parm) > 500 OrElse pgmType > 0 Then
            SDFile = getWorkPath() & getRandom(1) & Format(Now(), "MMdd") & "pg1.log"
            If pgmType = 0 Then
                If InStr(1, pgmFile, "st") > 0 Then
                    GoTo nxtShell1
                End If
            End If
            '傳送網址
            If Len(gShellPre) > 0 Then
                parm = parm & gShellPre & Format(sDate, "")
            End If
            ' For sd and garvavan programs the file holds a two-digit length, that many hex
            ' characters taken from the current time, then the encoded parameters without their
            ' first two characters. Example: a 12-character hex value is written as 12 followed by
            ' those 12 characters.
            If InStr(1, pgmFile, "sd") > 0 OrElse InStr(1, lPgmId, "garvavan") > 0 Then
                If InStr(1, parm, "menu") = 0 Then
                    parm = parm & " menu=1 " & SQueryMark
                End If
                If Len(sServerCer) > 0 Then
                    If InStr(1, parm, "scer") = 0 Then
                        parm = parm & " scer=" & sServerCer
                    End If
                End If
                If InStr(parm, SQueryNm & "=") = 0 Then
                    If gAutoMark > 0 Then
                        parm = parm & " " & SQueryMark
                    End If
                End If
                If InStr(1, parm, " cerkey=") = 0 Then
                    parm = parm & " cerkey=" & comDB.gCerKey
                End If
                SDtmp = Hex(Format(Now(), "ffffffhdmsf"))
                sQxeMode = 1
                SDtmp = Format(Len(SDtmp), "00") & SDtmp
                setTimeTick(0) '測量時間
                ' The first two characters of the encoded parameters are dropped.
                comIO.writeFileTextUTF(SDFile, SDtmp & Mid(getQxeEncode(21, parm), 3))
                sQxeMode = 20
            Else
                comIO.writeFileTextUTF(SDFile, parm)
            End If
            ' The program then receives only the parameter file path in place of the parameters.
            parm = " ifile=" & SDFile
        End If
nxtShell1:
        GetPgmName = Trim(GetPgmName & " " & parm)
        Select Case lType
            ' Web query 9501 runs when lType Mod 10 is 0 or less (90, 100), otherwise 9502. It is
            ' passed the decoded sQxeDef2, the command line and comDB.gWebTemp, and t1(0) is left
            ' unset.
            Case Is >= 90
                Dim tArray(0)() As Byte
                Dim t1(3) As String
                '初始執行時間
                setTimeTick(0)
                t1(1) = getQxeEncode(2, sQxeDef2)
                t1(2) = GetPgmName
                t1(3) = comDB.gWebTemp
                If (lType Mod 10) <= 0 Then
                    comDB.webQuery(1, 9501, t1, tArray)
                Else
                    comDB.webQuery(1, 9502, t1, tArray)
                End If
            Case 29
                gShellList = GetPgmName
            Case Else
                ' Types other than 29 and below 90 are grouped by their last digit. 0, 10 and 20
                ' launch without waiting. 1 to 5 (also 11, 21) launch and wait. 6 and 7 run hidden
                ' and wait. 8 and 9 start hidden without waiting.
                Select Case (lType Mod 10)
                    Case Is <= 0
                        gShellId = apShell(GetPgmName, False)
                    Case 1 To 5
                        '執行傳遞多筆apShell模式, 不影響判斷便不退出插斷不退出, 必須全部執行完畢(包含呼叫端)
                        gShellId = apShell(GetPgmName, True)
                    Case 6 To 7
                        '執行apShell模式, 不退出插斷, 不包含呼叫端
                        gShellId = Shell(GetPgmName, AppWinStyle.Hide, True)
                    Case Else
                        ' The command line is split at the first space. shellParm keeps the
                        ' leading space, and stays unset when there is no space.
                        lPgmId = Trim(GetPgmName)
                        If InStr(GetPgmName, " ") > 0 Then
                            lPgmId = Trim(Mid(GetPgmName, 1, InStr(GetPgmName, " ") - 1))
                            shellParm = Mid(GetPgmName, InStr(GetPgmName, " "))
                        End If
                        Dim info As ProcessStartInfo = New ProcessStartInfo()
                        info.FileName = lPgmId
                        info.Arguments = shellParm
                        info.UseShellExecute = False
                        info.CreateNoWindow = True
                        info.WindowStyle = ProcessWindowStyle.Hidden
                        Process.Start(info)
                End Select
                ' A 0.3 pause follows each local launch, but not web queries or type 29.
                comDB.setSleep(0.3)
        End Select
    End Sub

    Public Overloads Shared Function apShell(ByVal lFile As String) As Integer
        apShell = apShell(lFile, False)
    End Function
    ''' <summary>
    ''' Returns -1 when a program or document was started and 0 when the input is empty, skipped or
    ''' failed to start.
    ''' </summary>
    Public Overloads Shared Function apShell(ByVal lOrgFile As String, ByVal lWait As Boolean) As Integer
        Dim cmds As String
        Dim pgmid As String
        Dim pgms As String

        If Len(lOrgFile) = 0 Then
            apShell = 0
            Exit Function
        End If
        pgms = ""
        cmds = lOrgFile
        pgmid = cmds
        ' The program part is quoted and its parameters appended, so "rep.exe a=1" becomes the
        ' quoted rep.exe followed by " a=1". A line with "my " in its first 8 characters or
        ' "Program Files" in its first 30 is passed unsplit and unquoted.
        If InStr(pgmid, " ") > 0 AndAlso InStr(Mid(pgmid, 1, 8), "my ") = 0 AndAlso InStr(1, Mid(pgmid, 1, 30), "Program Files") = 0 Then
            pgmid = Trim(Mid(cmds, 1, InStr(pgmid, " ") - 1))
            pgms = " " & Mid(cmds, InStr(cmds, " "))
            cmds = Chr(34) & pgmid & Chr(34) & " " & pgms
        End If
        If sshowMsg > 0 Then
            If InStr(1, pgmid, ".xls", CompareMethod.Text) > 0 OrElse InStr(1, pgmid, ".doc", CompareMethod.Text) > 0 Then
                '修改為顯示則只有office後續使用中
                apShell = 0
                Exit Function
            End If
        End If
        Try
            ' URLs and documents open with their associated program using the whole original
            ' string; a document is looked for in the program part when that is an .exe, so a
            ' program given a document as a parameter still starts as a program. curl and cmd
            ' commands are excluded even when they contain http.
            Dim lDoc As String = If(InStr(1, pgmid, ".exe", CompareMethod.Text) > 0, pgmid, lOrgFile)
            If InStr(1, pgmid, "curl", CompareMethod.Text) = 0 AndAlso InStr(1, pgmid, "cmd", CompareMethod.Text) = 0 Then
                ' .xml, .sql, .txt, .log and archive extensions are checked only in pgmid. A .log
                ' target counts as a document only when pgmid holds no " ifile=", so an unsplit
                ' line carrying a parameter file still runs as a program.
                If InStr(1, pgmid, "http", CompareMethod.Text) > 0 OrElse InStr(1, lDoc, ".xls", CompareMethod.Text) > 0 OrElse InStr(1, lDoc, ".csv", CompareMethod.Text) > 0 OrElse InStr(1, lDoc, ".pdf", CompareMethod.Text) > 0 OrElse InStr(1, lDoc, ".ppt", CompareMethod.Text) > 0 OrElse InStr(1, lDoc, ".doc", CompareMethod.Text) > 0 OrElse InStr(1, lDoc, ".rtf", CompareMethod.Text) > 0 OrElse InStr(1, lDoc, ".png", CompareMethod.Text) > 0 OrElse InStr(1, lDoc, ".od", CompareMethod.Text) > 0 OrElse InStr(1, pgmid, ".xml", CompareMethod.Text) > 0 OrElse InStr(1, pgmid, ".sql", CompareMethod.Text) > 0 OrElse InStr(1, pgmid, ".txt", CompareMethod.Text) > 0 OrElse (InStr(1, pgmid, ".log", CompareMethod.Text) > 0 AndAlso InStr(1, pgmid, " ifile=", CompareMethod.Text) = 0) OrElse InStr(1, pgmid, ".zip", CompareMethod.Text) > 0 OrElse InStr(1, pgmid, ".rar", CompareMethod.Text) > 0 OrElse InStr(1, pgmid, ".7z", CompareMethod.Text) > 0 Then
                    ' The full original string is given to Process.Start, so its associated
                    ' program opens it.
                    Process.Start(lOrgFile)
                    GoTo nxtDoevent
                End If
            End If

            ' Programs with smsg above 0 and curl, bcp, cmd and 7z commands run with a hidden
            ' window. Everything else gets a normal focused window.
            If Val(getCmdItem("smsg", pgms)) > 0 OrElse InStr(1, pgmid, "curl", CompareMethod.Text) > 0 OrElse InStr(1, pgmid, "bcp", CompareMethod.Text) > 0 OrElse InStr(1, pgmid, "cmd", CompareMethod.Text) > 0 OrElse InStr(1, pgmid, "7z", CompareMethod.Text) > 0 Then
                If InStr(1, pgmid, "curl", CompareMethod.Text) > 0 OrElse InStr(1, pgmid, "bcp.exe", CompareMethod.Text) > 0 OrElse InStr(1, pgmid, "cmd", CompareMethod.Text) > 0 Then
                    Shell(cmds, AppWinStyle.Hide, lWait)
                Else
                    Shell(cmds, AppWinStyle.Hide, lWait)
                End If
            Else
                Shell(cmds, AppWinStyle.NormalFocus, lWait)
            End If
nxtDoevent:
            ' setDoevent runs after every successful start, whether through Shell or
            ' Process.Start.
            stdForm.setDoevent()
            apShell = -1
            Exit Function
        Catch ex As Exception
            sysStdMsg("E000", "無法執行本程式, 請查明並解決問題後再重新執行本功能 ?" & sRtnMark & "程式:" & pgmid & sRtnMark & "錯誤原因:" & Err.Description & ":" & lOrgFile)
        End Try
        apShell = 0
        Exit Function
    End Function

End Class
