Option Compare Text

Imports System.Management
Imports System.Text
Imports System.IO
Imports System.Convert
Imports System.Diagnostics.Process
Imports System.IO.Compression
Imports System.DirectoryServices.AccountManagement
Imports System.Security.Cryptography

Partial Public Class common
    Public Shared sDefXlsMk As Int32                    '動態增加欄位共用參數
    Public Shared sComputerIPS As String                'client端IP集合
    Public Shared sComputerIP2 As String   'client端IP
    Public Shared sQxeTime As Long                      '內部計時器       
    Public Shared sQxeChkTime As Long                   'item檢查計時器       
    Public Shared sCalrimexMode As Int32                   '是否為內部登入 (1 內部登入;2 B2B)
    Public Shared sErrStr As String                     '錯誤訊息
    Public Shared gSpcIP1, gSpcIP2 As String            '需跳過檢查的網段
    Public Shared sChkPrcAry() As String                '要檢查的Process 

    ''單位別模組訊息初始化(200000323訊息初始化增加)
    Public Shared Sub setCommUnit()
        If sUnitMode > 0 AndAlso comDB.dbOpen(1) > 0 Then Exit Sub
        If String.IsNullOrEmpty(comDB.DBSet(1).connect) Then Exit Sub        '未指定資料庫
        If InStr(1, comDB.DBSet(1).connect, "moj", 1) > 0 Then
            sUnitMode = 1
        ElseIf InStr(1, comDB.DBSet(1).connect, "dgbas", 1) > 0 Then
            sUnitMode = 21
            If InStr(1, comDB.DBSet(1).connect, "dgbasall", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "dgbassecure", 1) > 0 Then sUnitMode = 2
        ElseIf InStr(1, comDB.DBSet(1).connect, "edu", 1) > 0 Then
            sUnitMode = 3
        ElseIf InStr(1, comDB.DBSet(1).connect, "taipei", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "tsis_db", 1) > 0 Then
            sUnitMode = 5
        ElseIf InStr(1, comDB.DBSet(1).connect, "ncc", 1) > 0 Then
            sUnitMode = 6
        ElseIf InStr(1, comDB.DBSet(1).connect, "mof", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "njs", 1) > 0 Then  '單位別
            sUnitMode = 7
        ElseIf InStr(1, comDB.DBSet(1).connect, "hb0", 1) > 0 Then
            sUnitMode = 8
        ElseIf InStr(1, comDB.DBSet(1).connect, "mohw", 1) > 0 Then
            sUnitMode = 9
        ElseIf InStr(1, comDB.DBSet(1).connect, "epa", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "moenv", 1) > 0 _
            OrElse InStr(1, comDB.DBSet(1).connect, "10.0.99", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "10.0.98", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "10.0.1", 1) > 0 Then
            sUnitMode = 10
        ElseIf InStr(1, comDB.DBSet(1).connect, "cla", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "mol", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "172.31.50", 1) > 0 Then
            sUnitMode = 11
        ElseIf InStr(1, comDB.DBSet(1).connect, "micst", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "moiland", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "moi.", 1) > 0 Then  '單位別
            sUnitMode = 12
        ElseIf InStr(1, comDB.DBSet(1).connect, "mocsur", 1) > 0 Then
            sUnitMode = 13
        ElseIf InStr(1, comDB.DBSet(1).connect, "mocins", 1) > 0 Then
            sUnitMode = 14
        ElseIf InStr(1, comDB.DBSet(1).connect, "vacrs", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "10.0.5.102", 1) > 0 Then
            sUnitMode = 15
        ElseIf InStr(1, comDB.DBSet(1).connect, "bli", 1) > 0 Then
            sUnitMode = 16
            SQueryPlus += SQueryMark
        ElseIf InStr(1, comDB.DBSet(1).connect, "bom", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "bank", 1) > 0 Then
            sUnitMode = 17
        ElseIf InStr(1, comDB.DBSet(1).connect, "exam", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "163.29.132", 1) > 0 Then
            sUnitMode = 37
        ElseIf InStr(1, comDB.DBSet(1).connect, "mop", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "statisdb", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "mocs.", 1) > 0 Then
            sUnitMode = 19
        ElseIf InStr(1, comDB.DBSet(1).connect, "210.69.104", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "172.18.11", 1) > 0 Then
            sUnitMode = 19
        ElseIf InStr(1, comDB.DBSet(1).connect, "nfa", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "10.102.1.40", 1) > 0 Then
            sUnitMode = 20
        ElseIf InStr(1, comDB.DBSet(1).connect, "power", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "arape", 1) > 0 Then
            sUnitMode = 22
        ElseIf InStr(1, comDB.DBSet(1).connect, "audit", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "172.30.32", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "172.18.0", 1) > 0 OrElse
            InStr(1, comDB.DBSet(1).connect, "statsdb", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "dbsrvlab", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "exam", 1) > 0 Then
            sUnitMode = 25
        ElseIf InStr(1, comDB.DBSet(1).connect, "ticc", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "tcdd", 1) > 0 Then
            sUnitMode = 30
        ElseIf InStr(1, comDB.DBSet(1).connect, "actdb", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "fsc", 1) > 0 Then
            sUnitMode = 38
        ElseIf InStr(1, comDB.DBSet(1).connect, "cpami", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "nlma", 1) > 0 Then
            sUnitMode = 23
        ElseIf InStr(1, comDB.DBSet(1).connect, "cy.gov", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "cydb", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "10.10.7", 1) > 0 Then
            sUnitMode = 32
        ElseIf InStr(1, comDB.DBSet(1).connect, "mocdb", 1) > 0 Then
            sUnitMode = 31
        ElseIf InStr(1, comDB.DBSet(1).connect, "twport", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "10.30.66.", 1) > 0 Then
            sUnitMode = 33
        ElseIf InStr(1, comDB.DBSet(1).connect, "npa", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "172.27.31.85", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "172.20.68.85", 1) > 0 OrElse InStr(1, comDB.DBSet(1).connect, "172.16.3.64", 1) > 0 Then
            sUnitMode = 35
        ElseIf InStr(1, comDB.DBSet(1).connect, "tcpd", 1) > 0 Then
            sUnitMode = 36
        Else
            sUnitMode = 999
        End If
        setTimeTick(0)
        If getCmdAssignInt(getQxeEncode(2, "~|46118sXWABvFS6vuQ2jf6UvItWA==")) > 0 Then sCalrimexMode = 1
        If comIO.getFileLen(getQxeEncode(2, "~|3275YtgcoZqoc+yGK4dxAV/wEdVGlJiw71oxG1KUIoLNg58dxfvcGt4OEdgm8c6UKQTETTZJc8iLUWEkiIoO4KWfhA==")) > 0 Then sCalrimexMode = 2
        If getCmdAssignInt("bom") > 0 Then sUnitMode = 17
        If getCmdAssignInt("umode") > 0 Then sUnitMode = getCmdAssignInt("umode")
        Select Case sUnitMode
            Case 22, 37
                sDefXlsMk = 1
        End Select
    End Sub

    ''全部模組初始化
    Public Shared Sub setCommInit()
        Dim tatble As comDB.rtnTableCls
        Dim SQL, Title As String
        Dim Response As Int32
        On Error GoTo ErrTrap
        setTimeTick(1)
        setCommUnit()
        sLogOutMk = 0   '正常離開時，登入資訊不需刪除
        If sUnitMode = 2 Then   '此單位的delmark改為1才刪除筆數
            If getCmdAssignInt("INQ") = 0 Then sCommand = sCommand & " INQ=1 "
        End If
        If getCmdAssignInt("LOGOUT") <> 0 Then sLogOutMk = getCmdAssignInt("LOGOUT")   '正常離開時，登入資訊不需刪除
        gLoginMk = 1                          '優先使用站台參數功能
        '檢查是否為登入後使用系統 2017.06.27 
        If gAutoMark = 0 AndAlso InStr(sComputerIPS, gSpcIP1) = 0 AndAlso InStr(sComputerIPS, gSpcIP2) = 0 AndAlso getCmdAssignInt(SQueryNm) = 0 AndAlso getCmdAssignInt("upwd") = 0 AndAlso snoLog = 0 Then
            Select Case LCase(Mid(gPgmId, 1, 2))
                Case "sd"
                    Select Case gPgmId
                        Case "sd8c00t", "statiscontrol", "statisctrl", "sdss" To "SDSzzz"
                        Case Else
                            tatble = comDB.tableOpenTableDup(1, "select * From " & gd10 & " where userid='" & Replace(sUserid, "'", "''") & "' and status=0 ", "std10")
                            If IsNothing(tatble.table) = False Then
                                If tatble.table.Rows.Count = 0 Then
                                    Select Case sUnitMode
                                        Case 2
                                        Case Else
                                            Title = "非合法使用者，本功能將自動結束 (" & sUserid & ")"
                                            Response = 1
                                    End Select
                                End If
                            End If
                    End Select

                    Select Case sUnitMode
                        Case 1, 5, 6, 12, 13, 14, 16
                        Case Else
                            If Len(sorgUserid) = 0 Then sorgUserid = sUserid   'user_agent改為原始gotac登入者userid 2020.09.09
                            SQL = "select userid from " & sLogFile & " where  pgmid like '%login%' "
                            SQL = SQL & " and (userid=N'" & Replace(sUserid, "'", "''") & "' or user_agent=N'" & Replace(sUserid, "'", "''") & "'  or  userid=N'" & Replace(sorgUserid, "'", "''") & "' or user_agent=N'" & Replace(sorgUserid, "'", "''") & "' ) "
                            SQL = SQL & " and indates=" & Format(sDate, "0") & " and intimes>0  "
                            If Not comDB.tableOpenNoErr(1, 71, SQL, "") Then
                                If comDB.alterTable(9, gd10, "userid", 8, 60) <> 0 Then
                                    Title = "非正常登入，本功能將自動結束 ! (請重新登入系統後再執行) " & sCommand
                                    Response = 1
                                End If
                            End If

                    End Select
                    setTimeTick(0)
            End Select
        End If
        If gAutoMark = 0 Then
            Select Case comDB.DBSet(1).mode
                Case 3
                    RunProxy()
            End Select
        End If
        '將指令中的 scer=1234567890123456789 或  s=  1234567890 更換
        sCommand = getReplace(sCommand, " scer=" & sServerCer, " s=" & Mid(sServerCer & " ", 1, 15))
        sOrgCommand = getReplace(sOrgCommand, " scer=" & sServerCer, " s=" & Mid(sServerCer & " ", 1, 15))   '原始命令參限
        If Response > 0 Then
            comMail.insertMail(0, "support@mail.example", Title, Format(Response, "") & ">" & sUserid & ":" & gPgmId & ": " & sServerCer & ">" & getCmdAssign("scer") & ">" & hideParm(sCommand) & ">" & sComputerIP, "")
            Select Case Response
                Case 1
                    If curForm IsNot Nothing Then curForm.frmTimer.Enabled = False
                    writeLog(Title)
                    MsgBox(Title)
                    sysPgmEnd()
                Case 2
            End Select
        End If
        setTimeTick(0)
        Exit Sub
ErrTrap:
        sErrStr = Err.Description
        Resume Next
    End Sub

    ''將Base64傳來的資料轉為中文
    Public Shared Function getHtmlText(lSou As String) As String
        If String.IsNullOrEmpty(lSou) Then Return ""
        lSou = getReplace(lSou, "$$", "&")
        If lSou.IndexOf("&") >= 0 Then lSou = lSou.Replace("&amp;", "&").Replace("&lt;", "<").Replace("&gt;", ">")
        lSou = setChangeUnicode(lSou)
        Return lSou
    End Function

    '依lTag分割字串，雙引號內的lTag不分割
    Public Shared Sub getSplit(ByRef lSou As String, ByRef lTag As String, ByRef lRtn() As String)
        Dim ix, i1, i2 As Int32
        Dim sbSql As New StringBuilder
        Dim sTmp As String
        Dim Mark As Int32
        lSou = getReplace(lSou, "$cr2$", "$cr$")
        For ix = 1 To Len(lSou)
            sTmp = Mid(lSou, ix, 1)
            If sTmp = """" Then
                If Mark = 0 Then
                    Mark = 1
                Else
                    Mark = 0
                End If
            ElseIf sTmp = lTag Then
                If Mark = 0 Then
                    sbSql.Append(Mid(lSou, ix, 1))
                Else
                    sbSql.Append("$#")
                    i2 += 1
                End If
            Else
                sbSql.Append(Mid(lSou, ix, 1))
            End If
        Next
        lRtn = Split(sbSql.ToString, lTag)
        If i2 > 0 Then
            For i1 = 0 To lRtn.Length - 1
                lRtn(i1) = Replace(lRtn(i1), "$#", lTag)
            Next
        End If
    End Sub

    ''IsNumeric允許空白，有空白時傳回true，因此先剔除空白後再檢查
    Public Shared Function isNumeric2(lSou As String) As Int32
        Return -CInt(IsNumeric(Replace(lSou, " ", "")))
    End Function

    Public Shared Function checkAPId(lFile As String) As Int32
        On Error Resume Next
        Dim sTmp As String
        sTmp = Dir(lFile)
        If InStr(1, sTmp, comDB.sPassParm(10)) > 0 OrElse InStr(1, sTmp, comDB.sPassParm(11)) > 0 OrElse
            InStr(1, sTmp, comDB.sPassParm(12)) > 0 OrElse InStr(1, sTmp, comDB.sPassParm(13)) > 0 OrElse InStr(1, sTmp, comDB.sPassParm(14)) > 0 OrElse
            InStr(1, sTmp, comDB.sPassParm(15)) > 0 Then Return -1
        Return 0
    End Function

    '取得介於 0 和 1 之間的亂數亂數
    Public Shared Function getRnd() As Single
        Return Rnd()
    End Function

    Public Shared Function getRnd2() As Double
        Dim randomBuffer As Byte() = New Byte(31) {}
        Using rng = RandomNumberGenerator.Create()
            rng.GetBytes(randomBuffer)
        End Using
        Return CSng(BitConverter.ToUInt32(randomBuffer, 0) / (UInt32.MaxValue + CSng(1)))
    End Function

    '執行 garvavanRunM ,一般來說gotac此時會自行析構
    Public Shared Sub RunProxy()
        Dim sFile, sPath, sRun As String
        On Error Resume Next
        If Val(getCmdAssign("menu")) <> 0 Then Exit Sub '如果執行的是statisRunM，不再執行
        sFile = downLoadFile(getWorkPath, "garvavanRunM.exe")       '20220128刪除curForm不再需要傳參數
        If (comIO.getFileLen(sFile) < 10000) Then Exit Sub
        If (Val(CStr(comIO.readFileText(getWorkPath & "garvavanRunM.exe.ver"))) > 20261006) Then Exit Sub
        sPath = Environment.GetFolderPath(Environment.SpecialFolder.Startup) & "\garvavanRun.exe"
        sRun = getWorkPath & "garvavanRun1.exe"
        If Not My.Computer.FileSystem.FileExists(sPath) OrElse Int(getFileVer(sFile) / 100) > Int(getFileVer(sPath) / 100) Then comIO.fileCopy2(sFile, sPath)
        If Not My.Computer.FileSystem.FileExists(sRun) OrElse getFileVer(sFile) > getFileVer(sRun) Then apShell(sFile, False)
    End Sub

    Public Shared Function getFileVer(lFile As String) As Double
        Dim aryTmp() As String
        Try
            aryTmp = Split(FileVersionInfo.GetVersionInfo(lFile).ProductVersion, ".")
            getFileVer = (Val(aryTmp(0)) * 100 + Val(aryTmp(1))) * 100 + Val(aryTmp(2))
        Catch ex As Exception
            getFileVer = 0
        End Try
    End Function

    #Const oVer_v1_16 = True
   #If oVer_v1_16 = True Then
    '將DATE長度的資料轉為 lLen
    Public Shared Function getRandomText(lLen As Int32, lSou As String) As String
        On Error Resume Next
        Dim ix As Int32
        Dim bSou As Byte()
        Dim SUI() As Int32
        ReDim SUI(lLen)    '原字串各位元組除47的餘數依lLen分組累加後存入 sUI
        bSou = System.Text.Encoding.Default.GetBytes(lSou & " ")
        Dim s1 As New System.Text.StringBuilder
        For ix = 0 To bSou.Length - 1
            SUI(ix Mod lLen) += bSou(ix) Mod 47
        Next
        For ix = 0 To lLen
            If SUI(ix) > 0 Then s1.Append(Hex(SUI(ix)))
        Next
        getRandomText = s1.ToString
    End Function

    '檢查installservice 是否被複製且不檢查process
    Public Shared Sub procCheck()
        Dim ix As Int32
        Dim sPathD As String
        On Error GoTo ErrOut
        comDB.setSleep(10)
        sPathD = LCase(Application.ExecutablePath)
        setTimeTick(1)
        Dim query As String
        query = getQxeEncode(2, "~|4227FIcA26FPlnJFVBZEF2ZUgbJNh9xhQx9kl6xI8AeG/ro8=")
        Dim pid As Integer = GetCurrentProcess.Id
        Dim parentPID As Integer = 0

        Using searcher As New ManagementObjectSearcher(
            getQxeEncode(2, "~|511F39z9ks6uRkPtRoVrzXl1uE2m8QaQ/OI5nZA8fuT9mn3P6w8kOhrazp7qpQQjQe/78InN1PGNa9/Aei2PGIHeKFiC+EplNjhyCkN0c1EPPepQtJeZfylDvL9Jj4ntD+0qfODvRcvs6UkzjypgpyTdUrQryO1tjRsKilfjc1/xUDD0g=") &
            Format(pid, "0"))
            For Each obj As ManagementObject In searcher.Get()

                parentPID = Convert.ToInt32(obj(query))
            Next
        End Using

        ' 尝试获取父进程对象
        If parentPID <> 0 Then
            Dim parentName As String = Process.GetProcessById(parentPID).ProcessName.ToLower()
            If Len(parentName) > 0 Then
                setTimeTick(0)
                Dim allowPName() As String = Split(getQxeEncode(2, "~|41426lqs08ydiOweo/npxCwmCKU5YkjtMC6Q5/ow66T7SUrt9KNYRbYifxEGAyROQyK7cUNgNWuoTN9sXhYvuYaJLiYh3JsnS+UczpJf6kCBj96obRXftoMd9iFsf2gGpt5f020IB1klzmii5/dLx8B2GBw=="), ";")
                Dim isvalid As Int32 = 0
                For ix = 0 To allowPName.Length - 1
                    If Len(allowPName(ix)) > 0 AndAlso parentName.IndexOf(allowPName(ix)) = 0 Then
                        isvalid = 1
                        Exit For
                    End If
                Next
                If isvalid = 0 Then sysPgmFail(1, "debug1150203:" & gPgmId & ">" & parentName)
            End If
        End If
CheckMore:
        comDB.setSleep(Rnd() * 120 + 15)
        If itemProcCheck(1) <> 0 Then sysPgmFail(0, "itemProcCheck:")
        GoTo CheckMore
ErrOut:
        Resume Next
    End Sub
   #End If
    ''判斷一般長時間等待，程式藥在這裡將時間hold住
    Public Shared Sub setTimeTick(lKind As Int32)
        Select Case lKind
            Case 0
                If sQxeTime < (Now.Ticks + comDB.tickBase + comDB.tickBase) Then sQxeTime = Now.Ticks + comDB.tickBase + comDB.tickBase
            Case 1
                sQxeTime = Now.Ticks + comDB.tickBaseTag
            Case Else
                sQxeTime = Now.Ticks + (comDB.tickBaseTag * 2)
        End Select
    End Sub

    ''避免程式中其他的process被更動，判斷itemProcCheck在這裡將時間hold住
    Public Shared Function itemProcCheck(lKind As Int32) As Int32
        If sQxeChkTime > Now.Ticks OrElse sChkPrcAry Is Nothing Then Return 0
        On Error Resume Next
        Dim ix As Int32
        Dim sTmp As String
        Dim rtn As Int32 = 0
        sQxeChkTime = Now.Ticks + comDB.tickBaseTag
        For Each proc As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses
            sTmp = proc.ProcessName.ToLower
            If Len(sTmp) > 0 Then
                For ix = 0 To sChkPrcAry.Length - 1
                    If Len(sChkPrcAry(ix)) > 0 AndAlso sTmp.IndexOf(sChkPrcAry(ix)) = 0 Then
                        comMail.SendLineMessage("LINE_USER_ID", "itemProcCheck:" & gPgmId & ":" & sTmp & ">" & sComputerIP2)
                        proc.Kill()
                        rtn = -1
                    End If
                Next
            End If
        Next
        Return rtn
    End Function

    Public Shared Function CompressString(input As String) As String
        Dim inputBytes As Byte() = Encoding.UTF8.GetBytes(input)
        Using compressedStream As New MemoryStream()
            Using zipStream As New GZipStream(compressedStream, CompressionMode.Compress, True)
                zipStream.Write(inputBytes, 0, inputBytes.Length)
            End Using
            Return Convert.ToBase64String(compressedStream.ToArray())
        End Using
    End Function
End Class
