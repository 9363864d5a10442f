' Holds the program's process-wide settings as Shared fields, plus the routines that fill several
' of them at startup and small user helpers. subInit runs first: in database mode 3 it sends one
' batched request, reads the marked reply into the client IP, the server date/time and the comDB
' table cache, then calls getCheckAssrit and subInitM02. subInitM02 resolves the stm/stw table
' names from command-line assignments and builds the hint strings used with stm02. setUserParm and
' getUserParm keep per-user, per-program values in stl09; getUserid and getTimeFormat format text.
' Option Compare Text makes the string comparisons in this file, such as the reply marks "IP" and
' "END", case-insensitive.
Option Compare Text
Imports System.Runtime.InteropServices

Partial Public Class subCom
        Public Shared sCommand2 As String = ""            '附加命令參數
        Public Shared SFrmt10 As String = "0000000000"    '10 位數格式
        Public Shared sLongMax As Long = 1000000000         '欄位代號上限
        Public Shared sFontSize2 As Single = 9              '預設字型大小
        Public Shared gMojUniCol As Collection
        Public Shared gMojIdCol As Collection
        Public Shared sFldAttr As Collection
        Public Shared gFldNmMk As Integer = 0                ' 0: mcode  1:mwrk
        Public Shared gCodeList As Collection                ' CodeName array
    Public Shared gFldRangeSqlCnt As Integer
    ''' <summary>
    ''' Declared with upper bound 10, so it has 11 slots, indexes 0 through 10.
    ''' </summary>
    Public Shared gFldRangeSql(10) As String
    Public Shared gFldClsId As Integer
    Public Shared gCodeMkList() As CodeMkType
    Public Shared gCodeMkCnt As Integer
    Public Shared gDefRptId As String
    Public Shared gComDefCol As Collection = New Collection
    Public Shared gComDefColLen As Collection = New Collection
    Public Shared gDDMark As Integer                'For Autodate '
    Public Shared gSubIndex As Integer                'For Autodate '
    Public Shared gComboIdx As Integer                'For Autodate '
    Public Shared gUnitParent As String = "" '抵部門單位代號
    Public Shared gUnitBelong As String = "" '所属部門單位代號
    Public Shared gUnitRange As String = "" '所属部門單位代號
    Public Shared sTypeAssStr As String = "" '性質限定
    Public Shared skindAssStr As String = "" '處理限定
    Public Shared sClsAssStr As String = "" '分類號限定
    Public Shared sClsAssID As String = ""
    Public Shared sOrgAssStr As String = "" '層級限定
    Public Shared sWrkAssStr As String = "" '可用單位限定
    Public Shared sWrkAssID As String = "" '可用單位限定
    Public Shared sFunAssStr As String = "" '功能許可限定
    Public Shared gMaintain As Integer = 0 '維護註記
    Public Shared sRptAssStr As String = "" '報表限定字串
    '報表顯示設定參數
    Public Shared sAudCode As Integer = 0 '成功訊息
    Public Shared sAudCodeMk As Integer = 0 '成功訊息
    ''' <summary>
    ''' Each of these four arrays has 11 slots, 0 to 10.
    ''' </summary>
    Public Shared sAudSendSql(10) As String '成功訊息
    Public Shared sAudSendDD(10) As Integer '成功訊息
    Public Shared sAudChkSql(10) As String '不通過訊息
    Public Shared sAudChkDD(10) As Integer
        Public Shared gRawYM As Integer
        Public Shared gL05List As String
        Public Shared gRawReadMark As Integer
        Public Shared gRawClsid As Integer
        Public Shared gRawCurTable As String
        Public Shared gRawSelTable As String
        Public Shared gRawSelMark As Integer
        Public Shared gRawTableList As String
        ''' <summary>
        ''' The only field here without Shared, so each subCom instance has its own copy while every
        ''' other field is shared by the whole process.
        ''' </summary>
        Private STermString As String
        Public Shared sGetIntFlag As Integer
        Public Shared sDateAddTo As Integer
        Public Shared gMaxLvl As Integer       '0..gMaxLvl
        Public Shared gMaxCnt As Integer
        Public Shared gCodeAFldSql As String
        Public Shared gCodeSpcMax As Integer
        Public Shared gCodeTermYM As Integer
        Public Shared gCodeAMax As Integer
        Public Shared gCodeYM, gCodeNmYM, gDefNmYM, gReReadDef As Integer
        ''' <summary>
        ''' Because gCodeMax is a constant, the arrays below get fixed sizes: the one-dimensional
        ''' ones run 0 to 5, gCodeDef is 0..5 by 0..1, and gCodeSpcSql is 0..1 by 0..5.
        ''' </summary>
        Public Const gCodeMax As Integer = 5
        Public Shared gCodeDef(gCodeMax, 1) As TypeCodeValue
        Public Shared gCodeCnt(gCodeMax) As Integer
        Public Shared gCodeItemCnt(gCodeMax) As Integer
        Public Shared gCodeItemList(gCodeMax) As String
        Public Shared gCodeFldid(gCodeMax) As Integer
        Public Shared gCodeAType(gCodeMax) As Integer
        Public Shared gCodeAValue(gCodeMax) As String
        Public Shared gCodeSpcSql(1, gCodeMax) As String
        Public Shared gAutoTrsMk As Integer = 0
        Public Shared gTableReadCombo As Integer = 1
        ''' <summary>
        ''' Upper bound 31 gives 32 slots, 0 through 31.
        ''' </summary>
        Public Shared sCnt(31) As Integer
        Public Shared sCommFont As TypeCommFont
        Public Shared gFullDate As Integer = 0
        Public Shared gValDtF As Integer
        Public Shared gMinValue As Double = 0.0000002
        Public Shared dateCompMk As Integer = 300
        Public Shared preKind As String
        Public Shared preLen As Integer
        Public Shared gBaseYY As Integer
        Public Shared gProtectYm(10) As Integer
        Public Shared gShape As Integer
        ''' <summary>
        ''' Declared without bounds, these arrays are Nothing until other code ReDims or assigns
        ''' them.
        ''' </summary>
        Public Shared pgmFld(), pgmCst(), pgmShp(), pgmLin() As TypeFld
        Public Shared pgmQry, pgmSsp, pgmCom As TypeFld                '80.03.12
        Public Shared pgmOpr, WrtCod() As TypeOprFld                   'F90.07.10
        Public Shared curKind As Integer
        Public Shared curFocus As Integer
        Public Shared curChange As Integer
        Public Shared changeType As Integer
        Public Shared gQuarMark As Integer
        Public Shared gLstYearMk As Integer
        Public Shared gCurYearMk As Integer
        Public Shared gYearLineMk As Integer
        Public Shared gYearLineMk2 As Integer
        Public Shared gTerm61Val As Integer
        Public Shared gCurTermMark As Integer
        Public Shared gYearDataMk As Integer
        Public Shared gYearDataMk2 As Integer
        Public Shared gDateFormat As Integer
        Public Shared gEngDateFormat As Integer
        Public Shared gMonMark As Integer
        Public Shared gDetMark As Integer
        Public Shared gPreMarkMk As Integer
        Public Shared gFirstPrtMark As Integer
        Public Shared gParsePrtMark As Integer
        Public Shared gParsePrtMon As Integer
        Public Shared gFirstYear As Integer
        Public Shared gValidYear As Integer
        Public Shared gTermBeginYY As Double
        Public Shared gLastTag As Integer
        Public Shared gEndMark As Integer
        Public Shared gXlsLineMk As Integer
        Public Shared sSpcodC() As TypeOprFld
        Public Shared sSpcodR() As TypeOprFld
        Public Shared sOper() As TypeCompute
        Public Shared gOptPath As String
        Public Shared gSqlPath As String
        Public Shared gMapPath As String
        Public Shared gSrtPath As String
        Public Shared gOptChk As String
        Public Shared gOptSou As String
        Public Shared gOptSou2 As String
        Public Shared gOptSql As String
        Public Shared gOptCod As String
        Public Shared gOptShp As String
        Public Shared gC19Mark As Integer
        Public Shared gC09ReadMk As Integer
        Public Shared gC09CodeKind As Integer
        Public Shared gC09CodeSubSql As String
        Public Shared gC09Fldid1 As String
        Public Shared gC09Fldid2 As String
        Public Shared gC09Mark As Integer
        Public Shared gComputeDiveMk As Integer
        Public Shared gComputePreMark As String
        Public Shared gComputePreMark2 As String
        Public Shared gComputePreMark2M As String
        Public Shared gComputePreMark3 As String
        Public Shared gComputeDiveMk2 As Integer
        Public Shared gComputeDiveMk3 As Integer
        Public Shared gComputeDiveMk4 As Integer
        Public Shared gComputeDiveMk5 As Integer
        Public Shared tmpOprFld As TypeOprFld
        Public Shared tmpFldid As Integer
        Public Shared gDashMark As String
        Public Shared gDashCMark As String
        Public Shared gDashMark2 As String
        Public Shared gShowFormula As Byte
        Public Shared gComputeSHowMk As Integer
        Public Shared gParseShowMark As Integer
        Public Shared gHeadSHowFldid As Integer
        Public Shared gMaxYM As Integer
        Public Shared gYYFormatMk As String
        Public Shared gHtmlYMF As Integer
        Public Shared gHtmlYM As Integer
        Public Shared gFunIdYm As Integer
        Public Shared gChkDateLmt As Integer
        Public Shared gChkDateTerm As Integer
        Public Shared gFunIdOpenYmList As String
        ''' <summary>
        ''' These three arrays start as Nothing and must be sized before any element is used.
        ''' </summary>
        Public Shared gFunidOpenYmUid() As String
        Public Shared gFunidOpenYmF() As Integer
        Public Shared gFunidOpenYmT() As Integer
        Public Shared gFunidOpenCnt As String
        Public Shared gFunIdDateF As Integer
        Public Shared gFunIdDateF2 As Integer
        Public Shared gM02With As String
        Public Shared gM02WithL As String
        Public Shared gTrsDate As Integer
        Public Shared sSetDate As Integer
        Public Shared gCstMapFrom() As String
        Public Shared gCstMapTo() As String
        Public Shared gCstMapCnt As Integer
        Public Shared sChiYear() As String
        Public Shared sChiMonth() As String
        Public Shared sChiMonth2() As String
        Public Shared sChiDay() As String
        Public Shared sEngYear() As String
        Public Shared sEngMonth() As String
        Public Shared sEngMonth2() As String
        Public Shared sEngDay() As String
        Public Shared gWrkFldid As Integer
        Public Shared gWrkFldNm As String
        Public Shared messageForm As garvavanMessage
        Public Shared gProcCount As Integer
        ''' <summary>
        ''' Default table names; subInitM02 replaces each one whose command-line assignment is
        ''' non-empty.
        ''' </summary>
        Public Shared gM01 As String = "stm01"
        Public Shared gM02 As String = "stm02"
        Public Shared gM03 As String = "stm03"
        Public Shared gW01 As String = "stw01"
        Public Shared gW02 As String = "stw02"
        Public Shared gW03 As String = "stw03"
        ''' <summary>
        ''' These start equal to the defaults above; subInitM02 copies an overridden gM0x into its
        ''' gM0xt, and an explicit m0xt assignment then replaces that.
        ''' </summary>
        Public Shared gM01t As String = "stm01"
        Public Shared gM02t As String = "stm02"
        Public Shared gM03t As String = "stm03"
        ''' <summary>
        ''' Each of these has 11 by 3 slots (0..10, 0..2); gCstSouCnt has one slot for each value of
        ''' the second index.
        ''' </summary>
        Public Shared gCstSou(10, 2) As String
        Public Shared gCstSouLen(10, 2) As Integer
        Public Shared gCstRepl(10, 2) As String
        Public Shared gCstSouCnt(2) As Integer
        Public Shared sLogDbIdx As Integer = 1
        Public Shared gWrkCode(5) As Integer
        Public Shared gWrkCodeVal(5) As Integer
        Public Shared gWrkCodeNm(5) As String
        Public Shared gDateType As Integer = 2
        Public Shared fldDesc As String = ""
        Public Shared msgconetent As String = ""
        Public Shared gHisSql As String = ""
        Public Shared gHisOth As Integer = 0
        Public Shared gHisPre As String = ""
        Public Shared gHisPost As String = ""

        ''' <summary>
        ''' Startup loader: clears the comDB state, fills shared values from the server when DB set
        ''' 1 is in mode 3, then always runs getCheckAssrit and subInitM02, in that order.
        ''' </summary>
        Public Shared Sub subInit()
            ' lText separates the statements in the batch, so all three queries travel in one
            ' string.
            Dim sText As String = "", lText As String = ";;;;;"
            comDB.dataBaseClear()
            ' Message display stays on through the whole routine, including the two calls at the
            ' end, and is turned off only on the last line.
            comDB.DBshowMsg = 1
            If (True) Then
                Dim lDBMode As Integer
                lDBMode = comDB.DBSet(1).mode
                ' Other modes skip the batch entirely, so IP, date and the table cache are not set
                ' here for them.
                If lDBMode = 3 Then
                    sText = sText & "select type, briefnm,cname,ename From stc03 where type>0 order by type" & lText
                    sText = sText & "select * From stc13  order by clsid" & lText
                    ' Doubling each single quote keeps the user id inside the SQL string literal.
                    sText = sText & "select * From std10 where userid='" & Replace(common.sUserid, "'", "''") & "' and status=0 " & lText

                    Dim sSql(2) As String
                    Dim lData As String
                    Dim bData(0)() As Byte
                    Dim result As String
                    sSql(1) = sText
                    ' One request with code 68 carries the whole batch in sSql(1); the trimmed
                    ' reply is handed to comText and read back section by section below.
                    result = comDB.webQuery(1, 68, sSql, bData)
                    result = Trim(result)
                    comText.memoTextStart(1, result)
                    Dim lCodeMk As String
                    Dim lSeek As Integer
                    Dim LSetDate As Integer
                    Dim lCodeText As String
                    ' Each pass reads one marked section into lData; an empty mark or "END" ends
                    ' the loop, and unknown marks are ignored.
                    While (True)
                        lSeek = 1
                        lCodeMk = comText.memoGetMark(lSeek, lData)
                        If lCodeMk = "" OrElse lCodeMk = "END" Then Exit While
                        If lCodeMk = "IP" Then
                            ' The server's value is used only when no IP is known yet, and a
                            ' non-empty "ip" command-line assignment overrides it.
                            If Len(common.sComputerIP) = 0 Then
                                common.sComputerIP = lData
                                If Len(common.getCmdAssign("ip")) > 0 Then
                                    common.sComputerIP = common.getCmdAssign("ip")
                                End If
                            End If
                        ElseIf lCodeMk = "DATETIME" Then
                            ' The value is date digits followed by six time digits: dividing by
                            ' 1000000 and taking Int keeps the date, minus 19110000 gives sDate,
                            ' and Mod 1000000 keeps the time, e.g. a trailing 143000 gives
                            ' LSetDate 143000.
                            common.sDate = CInt(Int(Val(lData) / 1000000) - 19110000)
                            LSetDate = Val(lData) Mod 1000000
                            common.sServerDate = common.sDate
                            common.sClientDate = common.getNowDate
                            Dim nowdateTime As DateTime = DateTime.Now
                            common.sDateYY = common.sDate / 10000
                            common.sDateMM = (common.sDate / 100) Mod 100
                            ' Adding 19110000 back and formatting as "0000-00-00", with the time
                            ' as "00:00:00" (143000 becomes 14:30:00), gives text DateTime.Parse
                            ' accepts.
                            Dim parsedDateTime As DateTime = DateTime.Parse(Format(common.sDate + 19110000, "0000-00-00") & " " & Format(LSetDate, "00:00:00"))
                            Dim nowDateTime2 As DateTime = DateTime.Now
                            ' Seconds from local time to server time: positive when the server
                            ' clock is ahead of this machine.
                            common.sClientSecnds = (parsedDateTime - nowDateTime2).TotalSeconds
                        ElseIf lCodeMk = "SQL" Then
                            lData = Trim(lData)
                            ' The arrays are grown in steps of 20: gTblDupMax follows the count,
                            ' and each time it lands on a multiple of 20 the upper bound becomes
                            ' that count plus 20 (count 20 gives bound 40).
                            If comDB.gTblDupMax <= comDB.gTblDupCnt(0) Then
                                comDB.gTblDupMax = comDB.gTblDupCnt(0)
                                If comDB.gTblDupMax Mod 20 = 0 Then
                                    ReDim Preserve comDB.gTblDupSql(3, comDB.gTblDupMax + 20)
                                    ReDim Preserve comDB.gTblRtnTable(3, comDB.gTblDupMax + 20)
                                End If
                            End If
                            lCodeText = Trim(lData)
                            ' The statement is stored at the current count without advancing it,
                            ' so the next DATA section fills the same slot and lCodeText still
                            ' holds this text for it.
                            comDB.gTblDupSql(0, comDB.gTblDupCnt(0)) = lCodeText
                        ElseIf lCodeMk = "DATA" Then
                            ' A fresh DataSet per slot; webQueryAppend fills it and the table with
                            ' the generated id is taken back out of it.
                            comDB.gTblRtnTable(0, comDB.gTblDupCnt(0)) = New comDB.rtnTableCls
                            comDB.gTblRtnTable(0, comDB.gTblDupCnt(0)).ds = New System.Data.DataSet
                            Dim tableObj As New comDB.TableCls
                            Dim tableMax As Integer
                            ' The string from Format is converted to a number before the addition,
                            ' so a count of 3 gives 503 and the table id "tbl503".
                            tableMax = 500 + Format(comDB.gTblDupCnt(0), "")
                            With tableObj
                                .orgtbl = ""
                                .tableid = "tbl" & Format(tableMax, "")
                                .dbidx = 1
                                .dbMode = comDB.DBSet(1).mode
                                .sql = lCodeText
                                comDB.webQueryAppend(1, lData, comDB.gTblRtnTable(0, comDB.gTblDupCnt(0)).ds, tableObj, lCodeText, "")
                                comDB.gTblRtnTable(0, comDB.gTblDupCnt(0)).table = comDB.gTblRtnTable(0, comDB.gTblDupCnt(0)).ds.Tables(.tableid)
                                comDB.gTblRtnTable(0, comDB.gTblDupCnt(0)).tableId = .tableid
                                ' The count advances only here, after both the SQL text and its
                                ' data are stored.
                                comDB.gTblDupCnt(0) += 1
                            End With
                        End If
                    End While
                End If
            End If
            ' Runs in every mode, after any cached tables above are in place.
            getCheckAssrit()
            subInitM02()
            comDB.DBshowMsg = 0
        End Sub
        ''' <summary>
        ''' Applies command-line table-name overrides, sets gTrsDate, and builds the stm02 hints: by
        ''' default gM02With is nolock only and gM02WithL is empty.
        ''' </summary>
        Public Shared Sub subInitM02()
            If Len(common.getCmdAssign("m01")) > 0 Then
                gM01 = common.getCmdAssign("m01")
                gM01t = gM01
            End If
            If Len(common.getCmdAssign("m02")) > 0 Then
                gM02 = common.getCmdAssign("m02")
                gM02t = gM02
            End If
            If Len(common.getCmdAssign("m03")) > 0 Then
                gM03 = common.getCmdAssign("m03")
                gM03t = gM03
            End If
            If Len(common.getCmdAssign("w01")) > 0 Then
                gW01 = common.getCmdAssign("w01")
            End If
            If Len(common.getCmdAssign("w02")) > 0 Then
                gW02 = common.getCmdAssign("w02")
            End If
            If Len(common.getCmdAssign("w03")) > 0 Then
                gW03 = common.getCmdAssign("w03")
            End If
            ' Checked after m01, so an explicit m01t wins over the copy made from m01; the same
            ' holds for m02t and m03t.
            If Len(common.getCmdAssign("m01t")) > 0 Then
                gM01t = common.getCmdAssign("m01t")
            End If
            If Len(common.getCmdAssign("m02t")) > 0 Then
                gM02t = common.getCmdAssign("m02t")
            End If
            If Len(common.getCmdAssign("m03t")) > 0 Then
                gM03t = common.getCmdAssign("m03t")
            End If
            gTrsDate = getDateCompress()
            gM02With = " with (nolock) "
            gM02WithL = ""
            ' Only unit mode 19 looks for an index; every other mode keeps the defaults set just
            ' above.
            Select Case common.sUnitMode
                Case 19
                    ' sp_helpindex lists the table's indexes with the index name in the first
                    ' column, which is what lRow(0) reads.
                    If comDB.tableOpenNoErr(1, 91, "sp_helpindex stm02", "") Then
                        Dim lTable As DataTable
                        Dim lRow As DataRow
                        lTable = comDB.tableGetSource(91)
                        For Each lRow In lTable.Rows
                            If Len(lRow(0)) > 0 Then
                                ' The match is case-insensitive, so any index name containing
                                ' "pkey" in any case qualifies.
                                If InStr(1, lRow(0), "pkey", vbTextCompare) > 0 Then
                                    gM02With = " with (nolock,index=" & Trim(lRow(0)) & ") "
                                    gM02WithL = " with (index=" & Trim(lRow(0)) & ") "
                                    ' The first matching index wins; gM02With combines it with
                                    ' nolock, while gM02WithL carries the index alone.
                                    Exit For
                                End If
                            End If
                        Next
                    End If
            End Select

        End Sub
        ''' <summary>
        ''' Returns the id part of text like "id - name": everything before the first " -", trimmed;
        ''' without " -" the whole text is trimmed.
        ''' </summary>
        Public Shared Function getUserid(lUserid As String) As String
            ' A runtime error just moves on to the next statement, so the function still returns
            ' whatever lRtn holds at that point.
            On Error Resume Next
            Dim lPos As Integer, lRtn As String
            lPos = InStr(lUserid, " -")
            If lPos > 0 Then
                lRtn = Trim(Mid(lUserid, 1, lPos - 1))
            Else
                lRtn = Trim(Mid(lUserid, 1))
            End If
            If common.gUserMk > 0 Then
                Dim lCod As String
                lCod = comCode.getCodeName(12, 30, lRtn, 0, 1)
                If Len(lCod) = 0 Then lCod = comCode.getCodeName(12, 30, lRtn, 1, 0)
            End If
            Return (Trim(lRtn))
        End Function
        ''' <summary>
        ''' Same as the three-argument form, using the current program id.
        ''' </summary>
        Public Shared Sub setUserParm(lParm As String, lText As String)
            setUserParm(common.gPgmId, lParm, lText)
        End Sub
        ''' <summary>
        ''' Replaces the user's value by deleting any matching stl09 row first; an empty lText
        ''' leaves the row deleted, which clears the setting.
        ''' </summary>
        Public Shared Sub setUserParm(lPgmId As String, lParm As String, lText As String)
            Dim lTime As Integer
            lTime = comDB.getServerDateTime()

            comDB.executeSql("delete from stl09 where userid='" & Replace(common.sUserid, "'", "''") & "' and pgmid='" & Replace(lPgmId, "'", "''") & "' and parmid='" & Replace(Trim(lParm), "'", "''") & "' ")
            If Len(lText) > 0 Then
                ' Stamps the row with the session date sDate and the time just taken from the
                ' server.
                comDB.executeSql("insert into stl09 (userid,pgmid,parmid,parmval,transdate,transtime) values ( " & "'" & Replace(common.sUserid, "'", "''") & "'" & ",'" & Replace(lPgmId, "'", "''") & "'" & ",'" & Replace(Trim(lParm), "'", "''") & "'" & ",'" & Replace(Trim(lText), "'", "''") & "'" & "," & Format(common.sDate, "0") & "," & Format(lTime, "0") & ")")
            End If
        End Sub
        ''' <summary>
        ''' Same as the two-argument form, using the current program id.
        ''' </summary>
        Public Shared Function getUserParm(lParm As String) As String
            Return getUserParm(common.gPgmId, lParm)
        End Function

        ''' <summary>
        ''' Returns the stored value for this user, program and parameter, or an empty string when
        ''' the query does not open.
        ''' </summary>
        Public Shared Function getUserParm(lPgmId As String, lParm As String) As String
            Dim lQuery As String, lRtn As String = ""
            lQuery = "select * from  stl09 where userid='" & Replace(common.sUserid, "'", "''") & "' and pgmid='" & Replace(lPgmId, "'", "''") & "' and parmid='" & Replace(Trim(lParm), "'", "''") & "' "
            If comDB.tableOpen(1, 30, lQuery, "stl09") Then
                ' Only the first returned row is read, since the replace in setUserParm leaves at
                ' most one row per key.
                lRtn = Trim(comDB.tableGetSource(30).Rows(0)("parmval"))
            End If
            Return (lRtn)
        End Function

        ''' <summary>
        ''' Turns a count of minutes into hours and minutes, e.g. 135 gives 2 hours and 15 minutes,
        ''' "2時15分".
        ''' </summary>
        Public Shared Function getTimeFormat(LTime As Integer) As String
            Dim lHh As Integer, lMm As Integer
            lHh = Int(LTime / 60)
            lMm = LTime Mod 60
            Dim lDD As String
            ' Under 60 minutes no hour part is written; the padding stands in its place before the
            ' minutes, and the final Trim is applied to it.
            If lHh = 0 Then
                lDD = "  　"
            Else
                lDD = lDD & Format(lHh, "#0") & "時"
            End If
            Return (Trim(lDD & Format(lMm, "#0") & "分"))
        End Function
 End Class
