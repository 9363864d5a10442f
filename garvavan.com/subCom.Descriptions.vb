Option Compare Text

Imports garvavan.com.common
Imports garvavan.com.comDB
Imports garvavan.com.comText

Partial Public Class subCom

    ''' <summary>
    ''' Field attributes are cached in the shared gWrk* arrays and reloaded only when the field id
    ''' changes. gWrkCode, gWrkCodeVal and gWrkCodeNm must already be sized to index 5. lNm is
    ''' filled at indexes 1 to 5.
    ''' </summary>
    Public Shared Function getCodeNm(ByVal lKind As Integer, ByVal lFldId As Integer, ByVal lVal1 As Integer, ByVal lVal2 As Integer, ByVal lVal3 As Integer, ByVal lVal4 As Integer, ByVal lVal5 As Integer, ByRef lNm() As String) As String
        Dim wI As Integer
        Dim wType As FldType = Nothing
        Dim wVal(5) As Integer
        ' gWrkFldid starts at 0, so a first call with field 0 loads nothing.
        If Not lFldId = gWrkFldid Then
            gWrkFldid = lFldId
            gWrkFldNm = Format(lFldId, "")
            wType = getFldAttr(lFldId)
            gWrkFldNm = wType.chiName
            For wI = 1 To 5
                gWrkCode(wI) = wType.codeType(wI)
                gWrkCodeNm(wI) = wType.codeNm(wI)
                gWrkCodeVal(wI) = 0
            Next
        End If
        wVal(1) = lVal1
        wVal(2) = lVal2
        wVal(3) = lVal3
        wVal(4) = lVal4
        wVal(5) = lVal5
        For wI = 1 To 5
            ' A value of zero or less gives the code type's own name instead of a value name.
            If wVal(wI) <= 0 Then
                lNm(wI) = gWrkCodeNm(wI)
            Else
                lNm(wI) = getCodeNm(lKind, gWrkCode(wI), wVal(wI))
            End If
            ' When gCodeNmYM is set, every name is mapped to that period's version, including the
            ' defaults.
            If gCodeNmYM > 0 Then
                lNm(wI) = getNewVersion(lNm(wI), gCodeNmYM)
            End If
        Next
        Return gWrkFldNm
    End Function
    Public Shared Function getCodeNm(ByVal lKind As Integer, ByVal lCodeId As Integer, ByVal lVal As Integer) As String
        getCodeNm = getCodeIdName(lCodeId, lVal)
        ' Kinds 0 and 1 return the raw code name, and higher kinds pass it through getTextName.
        If lKind > 1 Then
            getCodeNm = getTextName(getCodeNm)
        End If
    End Function

    ''' <summary>
    ''' A single message form is reused; clearMessage drops it so the next call creates a fresh one.
    ''' </summary>
    Public Shared Sub showMessage()
        On Error Resume Next
        If messageForm Is Nothing Then
            messageForm = New garvavanMessage
        End If
        messageForm.setFocus()
        readMessageCnt()
    End Sub
    ''' <summary>
    ''' 未讀訊息筆數 (gMessageReadCount): 上次讀取 (登入紀錄 msglog) 之後收到的訊息。
    ''' </summary>
    Public Shared Sub readMessageCnt()
        On Error Resume Next
        Dim lDt As DataTable
        If gMessageReadDate = 0 Then
            lDt = tableOpenParm(1, "select indates,intimes from " & sLogFile & " where userid=@p0 and pgmid='msglog'", sorgUserid)
            If lDt.Rows.Count > 0 Then
                gMessageReadDate = lDt.Rows(0)("indates")
                gMessageReadTime = lDt.Rows(0)("intimes")
            End If
        End If
        lDt = tableOpenParm(1, "select count(*) from stn11 where sendkind=1 and recmail in (@p0,@p1,@p2) and (senddt>@p3 or (senddt=@p3 and sendtime>@p4))",
                            sUserid & "", If(Len(sUserMail) > 0, sUserMail, sUserid & ""), If(Len(sOrgMail) > 0, sOrgMail, sUserid & ""), gMessageReadDate, gMessageReadTime)
        gMessageReadCount = Val(lDt.Rows(0)(0) & "")
    End Sub
    Public Shared Sub clearMessage()
        On Error Resume Next
        If Not IsNothing(messageForm) Then
            messageForm.Hide()
            messageForm = Nothing
        End If
    End Sub
    ''' <summary>
    ''' lKind chooses the output: 6 returns the update term, 9 returns revision notes only, and the
    ''' others add per-field descriptions. As side effects it fills fldDesc and msgconetent. Errors
    ''' are skipped silently.
    ''' </summary>
    Public Shared Function getRptDesc(ByVal lKind As Integer, ByVal lType As Integer, ByVal lFunid As Long, ByVal lRptname As String) As String
        Dim [wEnd] As Integer
        Dim wSql As String
        Dim wtext As String = ""
        Dim wMsg As String = ""
        Dim wCnt(5) As Integer
        Dim wSize(10) As Single
        Dim wI As Integer
        Dim wMark As String, wDesc As String
        Dim wDescOth As String
        Dim wRelText As String
        Dim wCntPre As Integer
        Dim wTypeDesc As Integer
        Dim wDt As DataTable, wDr As DataRow, wDr2 As DataRow
        Dim wUpdTerm As String
        Dim wField As String
        Dim wVer As Integer

        On Error Resume Next
        getRptDesc = ""
        Select Case lKind
            Case 0
                wTypeDesc = 1
            Case 1
                wTypeDesc = 0
            Case 2
                wTypeDesc = 1
            Case 3
                wTypeDesc = 1
            Case 6
                wTypeDesc = 1
            Case 7, 8, 9
            Case Else
        End Select
        fldDesc = ""
        msgconetent = ""
        wRelText = ""
        wMsg = ""
        wDescOth = ""
        wCntPre = 0
        wSql = "select * from stc20"
        wSql = wSql & " where 1=1 "
        ' For kind 9 with no extra filter, only hiskind 0 notes are read.
        If lKind = 9 Then
            If Len(gHisSql) = 0 Then
                wSql = wSql & " and hiskind=0 "
            End If
        End If
        If lKind = 6 Then
            wSql = wSql & " and hiskind=6 "
        Else
            wSql = wSql & " and hiskind<>6 "
        End If
        ' gHisSql is appended as-is, so it must be empty or begin with " and ".
        wSql = wSql & gHisSql
        ' Only notes numbered below 100 are read, so the band rows from 100 upward never appear as
        ' notes of their own.
        wSql = wSql & " and hisseq<100 "    '20210921
        ' A note counts only if stc21 holds a matching row of kind 3 for this report. That row
        ' either carries the same hisseq or falls in the band hisseq*100+100 to hisseq*100+199.
        ' For example, hisseq 4 matches 4 or 500 through 599.
        wSql = wSql & " and exists (select * from stc21 where stc20.hisdt=stc21.hisdt "
        '20230201
        wSql = wSql & " and (stc20.hisseq=stc21.hisseq or stc21.hisseq between stc20.hisseq * 100 + 100 "
        wSql = wSql & " and stc20.hisseq * 100 + 199 ) "
        '20230201
        wSql = wSql & " and kinds=3 and types=" & Format(lType, "0") & " and fldid=" & Format(lFunid, "0") & ") "
        wSql = wSql & " order by hisdt, hisseq"
        If tableOpen(1, 18, wSql, "stc20") Then
            wDt = tableGetSource(18)
            For Each wDr In wDt.Rows
                memoStart(2, wDr, "content1")
                Do While True
                    wI = 2
                    wMark = memoGetMark(wI, wDesc)
                    Select Case wMark
                        Case "END", ""
                            Exit Do
                        Case "DESC"
                            ' The same note text is printed once, even if several revisions repeat
                            ' it. Kept notes are numbered 1、2、… in date and sequence order.
                            If InStr(wDescOth, wDesc & "|") = 0 Then
                                wCntPre = wCntPre + 1
                                wDescOth = wDescOth & wDesc & "|"
                                ' Notes whose hiskind is above gHisOth are wrapped in gHisPre and
                                ' gHisPost.
                                If wDr.Item("hiskind") > gHisOth Then
                                    wDesc = gHisPre & wDesc & gHisPost
                                End If
                                wDesc = Format(wCntPre, "0") & "、" & wDesc & sRtnMark
                                wMsg = wMsg & wDesc
                            End If
                    End Select
                Loop
            Next
        End If

        If lKind = 9 Then
            textStart(2, wMsg, 63, 1)
            Do While textGet(2)
                wtext = wtext & gTextObj(2).curText & sRtnMark
            Loop
            msgconetent = "#@#" & wMsg
        Else
            wSql = "select *"
            wSql = wSql & " From std05"
            wSql = wSql & " where type=" & Format(lType, "0")
            wSql = wSql & " and rptid=" & Format(lFunid, "0")
            If Not tableOpen(1, 18, wSql, "std05") Then
                Return ""
            End If
            ' Only the first std05 row is used.
            wDr = tableGetSource(18).Rows(0)
            wUpdTerm = Trim(wDr.Item("updterm"))
            '20220914
            memoStart(3, wDr, "data")
            Do While True
                wI = 3
                wMark = memoGetMark(wI, wDesc)
                Select Case wMark
                    Case "END", ""
                        Exit Do
                    Case "HIS"
                        wMsg = wMsg & wDesc
                    Case "HISMK"
                        [wEnd] = Val(wDesc)
                    Case "UPDT"
                        wUpdTerm = wDesc
                End Select
            Loop
            '20220914

            If lKind = 6 Then
                Return wUpdTerm
            End If

            textStart(2, wMsg, 63, 1)
            Do While textGet(2)
                wtext = wtext & gTextObj(2).curText & sRtnMark
            Loop
            msgconetent = "#@#" & wMsg
            wField = ""
            If [wEnd] = 0 Then
                wSql = "select fldid,ver from std07"
                wSql = wSql & " where type=" & Format(lType, "0")
                wSql = wSql & " and rptid=" & Format(lFunid, "0")
                ' Rows come newest version first. The loop stops at the first lower version, so
                ' only fields of the latest version are kept. For example, versions 3,3,2 keep the
                ' two version-3 fields. wVer starts at 0, so the first row always sets it.
                wSql = wSql & " group by fldid,ver order by ver desc,fldid"
                If tableOpen(1, 18, wSql, "std07") Then
                    wDt = tableGetSource(18)
                    wField = ""
                    For Each wDr In wDt.Rows
                        If wDr.Item("ver") < wVer Then     '當期資料   20230207
                            Exit For
                        End If
                        wVer = wDr.Item("ver")   '當期資料   20230207
                        wField = wField & "," & Format(wDr.Item("fldid"), "0")
                    Next
                End If
            End If
            If Len(wField) > 2 Then
                wField = Mid(wField, 2)
                ' The union collects each listed field plus its nonzero code types that have a
                ' description, with duplicates removed and sorted by id.
                wSql = "select  fldid as fldid1 from stc07 where fldid in (" & wField & ")"
                wSql = wSql & " and descs > ' 0' "
                wSql = wSql & " union select  codetype1 as fldid1 from stc07 where fldid in (" & wField & ")"
                wSql = wSql & " and codetype1>0 and descs > ' 0' "
                wSql = wSql & " union select  codetype2 as fldid1 from stc07 where fldid in (" & wField & ")"
                wSql = wSql & " and codetype2>0 and descs > ' 0' "
                wSql = wSql & " union select  codetype3 as fldid1 from stc07 where fldid in (" & wField & ")"
                wSql = wSql & " and codetype3>0 and descs > ' 0' "
                wSql = wSql & " union select  codetype4 as fldid1 from stc07 where fldid in (" & wField & ")"
                wSql = wSql & " and codetype4>0 and descs > ' 0' "
                wSql = wSql & " union select  codetype5 as fldid1 from stc07 where fldid in (" & wField & ")"
                wSql = wSql & " and codetype5>0 and descs > ' 0' "
                wSql = wSql & " order by fldid1"
                If tableOpen(1, 18, wSql, "stc07") Then
                    wDt = tableGetSource(18)
                    For Each wDr In wDt.Rows
                        wSql = "select * from stc07"
                        wSql = wSql & " where fldid=" & Format(wDr.Item("fldid1"), "0")
                        wSql = wSql & " and descs > ' 0' "
                        ' Each field is read into slot 19, leaving the list in slot 18 being
                        ' walked.
                        If tableOpen(1, 19, wSql, "stc07") Then
                            wDr2 = tableGetSource(19).Rows(0)
                            wMsg = ""
                            wRelText = ""
                            memoStart(3, wDr2, "reltext")
                            Do While True
                                wI = 3
                                wMark = memoGetMark(wI, wDesc)
                                Select Case wMark
                                    Case "END", ""
                                        Exit Do
                                    Case "DESC"
                                        ' Per-field DESC text is included only for kinds that set
                                        ' wTypeDesc to 1, so kinds 1, 7, 8 and 9 skip it.
                                        If wTypeDesc = 1 Then
                                            wRelText = wRelText & "#@#" & wDesc
                                            textStart(2, wDesc, 63, 1)
                                            Do While textGet(2)
                                                wMsg = wMsg & gTextObj(2).curText & sRtnMark
                                            Loop
                                        End If
                                    Case "HDESC"
                                        ' Kind 1 gets the note text without the section heading.
                                        If lKind <> 1 Then
                                            '20230214
                                            wRelText = wRelText & "#@#統計記事說明：#@@"
                                            wMsg = wMsg & sRtnMark & "統計記事說明：" & sRtnMark
                                            '20230214
                                        End If
                                        wRelText = wRelText & wDesc
                                        textStart(2, wDesc, 63, 1)
                                        Do While textGet(2)
                                            wMsg = wMsg & gTextObj(2).curText & sRtnMark
                                        Loop
                                    ' With Option Compare Text these ranges are case-insensitive.
                                    ' Any mark sorting between the bounds matches, such as CODNM1
                                    ' or CODES2.
                                    Case "CODNM" To "CODNMZZZ"
                                        wRelText = wRelText & "#@#" & wDesc & "#@@"
                                        wMsg = wMsg & sRtnMark & "　" & wDesc & sRtnMark
                                    Case "CODES" To "CODESzzz"
                                        wRelText = wRelText & "#@#" & wDesc
                                        ' Code lists wrap at 59 columns, not 63, because each line
                                        ' gets a two-character full-width indent.
                                        textStart(2, wDesc, 59, 1)
                                        wMsg = wMsg & sRtnMark
                                        Do While textGet(2)
                                            wMsg = wMsg & "　　" & gTextObj(2).curText & sRtnMark
                                        Loop
                                End Select
                            Loop
                            ' A field is listed only if its notes produced some text.
                            If Len(wMsg) > 0 Then
                                wtext = wtext & sRtnMark & Trim(wDr2.Item("chiname")) & sRtnMark & wMsg
                                msgconetent = msgconetent & "#@#" & Trim(wDr2.Item("chiname")) & "#@@" & wRelText
                            End If
                        End If
                    Next
                End If ' Flds
            End If ' wEnd=0

        End If
        ' These loops compare the first two characters, so they rely on sRtnMark being exactly two
        ' characters long.
        Do While Mid(wtext, 1, 2) = sRtnMark
            wtext = Mid(wtext, 3)
        Loop
        Dim wTab As String = vbTab
        Dim wZero As String = ""
        wtext = getReplace(wtext, wTab, wZero)
        fldDesc = wtext
        ' The returned text comes from msgconetent. Both markers become line breaks, then doubled
        ' breaks are replaced and leading breaks trimmed. fldDesc instead keeps the 63-column
        ' wrapped text.
        wtext = msgconetent
        wZero = "#@#"
        wtext = getReplace(wtext, wZero, sRtnMark)
        wZero = "#@@"
        wtext = getReplace(wtext, wZero, sRtnMark)
        wZero = sRtnMark & sRtnMark
        wtext = getReplace(wtext, wZero, sRtnMark)
        Do While Mid(wtext, 1, 2) = sRtnMark
            wtext = Mid(wtext, 3)
        Loop
        Return wtext
    End Function
    Public Shared Function getFldDesc(ByVal lKind As Integer, ByVal lFldid As Integer, ByVal lFldName As String) As String
        Dim wI As Integer
        Dim wFldid(5) As Integer
        Dim wFld As String, wSql As String, wDesc1 As String, wDesc2 As String
        Dim wMark As String, wDesc As String
        Dim wDescOth As String
        Dim wWork As String, wRelFld As String
        Dim wDt As DataTable, wDr As DataRow, wDr1 As DataRow
        Dim wDt1 As DataTable
        Dim wCnt As Integer
        Select Case lKind
            Case 0
            Case 1
            Case 2
            Case 3
        End Select
        msgconetent = ""
        wDesc2 = ""
        wDt1 = tableOpenDup(0, 1, "select * from stc07 where fldid=" & Format(lFldid, "0"), "stc07")
        ' An unknown field returns an empty string.
        If wDt1.Rows.Count <= 0 Then
            Return ""
        End If
        wDr = wDt1.Rows(0)
        wRelFld = Trim(wDr.Item("relfldid"))
        wFldid(0) = lFldid
        wFld = Format(lFldid, "0")
        ' The history query covers the field and each of its nonzero code types.
        For wI = 1 To 5
            wFldid(wI) = wDr.Item("codetype" & Format(wI, ""))
            If wFldid(wI) > 0 Then
                wFld = wFld & "," & Format(wFldid(wI), "0")
            End If
        Next
        wWork = ""
        wDesc1 = ""
        wCnt = 0
        wSql = "select * from stc20 where fldcnt>0 and hisseq<100"     '20210921
        wSql = wSql & " and exists (select * from stc21 where stc20.hisdt=stc21.hisdt "
        '20230201
        wSql = wSql & " and (stc20.hisseq=stc21.hisseq or stc21.hisseq between stc20.hisseq * 100 + 100 "
        wSql = wSql & " and stc20.hisseq * 100 + 199 ) "
        '20230201
        wSql = wSql & " and kinds=1 and fldid in (" & wFld & ")) "

        wSql = wSql & gHisSql
        If lKind = 9 Then
            If Len(gHisSql) = 0 Then
                wSql = wSql & " and hiskind=0 "
            End If
        End If
        wSql = wSql & " order by hisdt, hisseq"
        If tableOpen(1, 18, wSql, "stc20") Then
            wDt = tableGetSource(18)
            For Each wDr1 In wDt.Rows()
                wDesc1 = ""
                memoStart(3, wDr1, "content1")
                Do While True
                    wI = 3
                    wMark = memoGetMark(wI, wDesc)
                    Select Case wMark
                        Case "END", ""
                            Exit Do
                        Case "DESC"
                            If InStr(wDescOth, wDesc & "|") = 0 Then
                                wCnt = wCnt + 1
                                wDescOth = wDescOth & wDesc & "|"
                                If wDr1.Item("hiskind") > gHisOth Then
                                    wDesc = gHisPre & wDesc & gHisPost
                                End If
                                wDesc = Format(wCnt, "0") & "、" & wDesc & sRtnMark
                                wWork = wWork & wDesc
                                wDesc1 = wDesc1 & wDesc
                            End If
                        Case Else
                    End Select
                Loop
            Next
        End If
        If Len(wWork) > 0 Then
            ' Kinds 1 and 9 get the notes without the history heading.
            Select Case lKind
                Case 1         '報表說明
                Case 9         '碁號選項說明
                Case Else
                    wWork = "#@#統計記事歷程：#@@" & wWork
                    If Len(wDesc1) > 0 Then
                        wDesc1 = wDesc1 & sRtnMark
                    End If
                    wDesc1 = "統計記事歷程：" & sRtnMark & wDesc1
            End Select
            msgconetent = msgconetent & wWork
        End If
        wDesc2 = msgconetent
        Dim wTab As String = vbTab
        Dim wZero As String = ""
        ' Unlike getRptDesc, tabs are removed from the returned text here.
        wDesc2 = getReplace(wDesc2, wTab, wZero)
        wZero = "#@#"
        wDesc2 = getReplace(wDesc2, wZero, sRtnMark)
        wZero = "#@@"
        wDesc2 = getReplace(wDesc2, wZero, sRtnMark)
        wZero = sRtnMark & sRtnMark
        wDesc2 = getReplace(wDesc2, wZero, sRtnMark)
        Do While Mid(wDesc2, 1, 2) = sRtnMark
            wDesc2 = Mid(wDesc2, 3)
        Loop
        Return wDesc2
    End Function
    Public Shared Function getRawTable(ByVal lTableid As String) As String
        Dim wStr As String
        Dim wDt As DataTable, wDr As DataRow
        ' The list is built once, wrapped in commas so ids match whole, as in ",abc,def,". If the
        ' query returns nothing, the list stays "," and is never retried.
        If Len(gRawTableList) = 0 Then
            wStr = "select tableid  from str01 where clsid between 1 and 3 "
            gRawTableList = ","
            If tableOpen(1, 30, wStr, "") Then
                wDt = tableGetSource(30)
                For Each wDr In wDt.Rows
                    gRawTableList = gRawTableList & Trim(wDr.Item("tableid")) & ","
                Next
            End If
        End If
        getRawTable = Trim(getText(lTableid))
        ' A leading "@" means the name is used as written, without the raw prefix.
        If Mid(getRawTable, 1, 1) = "@" Then
            getRawTable = Mid(getRawTable, 2)
        Else
            If InStr(1, gRawTableList, "," & getRawTable & ",") > 0 Then
                Select Case getRawTable
                    ' Listed ids that already start with raw are kept. Others get raw prepended
                    ' and are lowercased.
                    Case "raw" To "rawzzz"
                    Case Else
                        getRawTable = LCase("raw" & getRawTable)
                End Select
            End If
        End If
        ' Only the token %ym% is replaced, with gRawYM as five digits. For example, "rawabc%ym%"
        ' with 11203 gives "rawabc11203". When gRawYM is 0 or less, the token is removed.
        If InStr(getRawTable, "%") > 0 Then        '含ym
            If gRawYM <= 0 Then
                getRawTable = getReplace(getRawTable, "%ym%", "")
            Else
                getRawTable = getReplace(getRawTable, "%ym%", Format(gRawYM, "00000"))
            End If
        End If
    End Function
    Public Shared Function getSmpTable(ByVal lTableid As String) As String
        ' The smp suffix is added after period substitution.
        Return getRawTable(lTableid) & "smp"
    End Function
    Public Shared Sub getCommTableDefine()
        Dim wstr As String
        Dim wBuff As Text.StringBuilder
        Dim wMark As String, wfldx As String, wdesc As String
        Dim wi As Integer
        Dim wFld As String
        '20180723 共用table已定義好, 不重新讀入
        If gComDefCol.Count > 0 Then
            Exit Sub
        End If
        wBuff = New Text.StringBuilder
        gComDefCol.Clear()
        gComDefColLen.Clear()
        If tableOpen(1, 31, "select * from str01 where tableid='comdef'", "str01") Then
            Dim wDr As DataRow
            wDr = tableGetSource(31).Rows(0)
            memoStart(3, wDr, "content")
            Do While True
                wi = 3
                wMark = memoGetMark(wi, wdesc)
                Select Case wMark
                    Case "END", ""
                        Exit Do
                    Case "FLD"
                        getTermStart(5, wdesc)
                        Do While True
                            wstr = getDeFormatField(5, wfldx)
                            Select Case wstr
                                Case "F"
                                    ' Keys are the trimmed, lowercased field name. The following N
                                    ' and L entries attach to the most recent F.
                                    wFld = Trim(LCase(wfldx))
                                Case "N"   '漢字名
                                    '20180723
                                    If Not gComDefCol.Contains(wFld) Then
                                        gComDefCol.Add(wfldx, wFld)
                                    End If
                                    '20180723
                                Case "L"   '說明
                                    If Not gComDefColLen.Contains(wFld) Then
                                        gComDefColLen.Add(wfldx, wFld)
                                    End If
                                    '20180723
                                Case "A"   '代碼
                                Case "END"
                                    Exit Do
                                Case ""
                                    Exit Do
                            End Select
                        Loop
                End Select
            Loop
        End If
    End Sub

    Public Shared Function getFldidName(ByVal lFldid As String) As String
        Dim wLower As String

        wLower = LCase(lFldid)
        Select Case wLower
            ' Under Option Compare Text this is a string range, not a single letter. "amount"
            ' falls between "a" and "z" and is looked up, while "zip" sorts after "z" and is
            ' returned unchanged.
            Case "a" To "z"
                getCommTableDefine()
                If gComDefCol.Contains(wLower) Then
                    Return gComDefCol(wLower)
                End If
        End Select
        Return lFldid
    End Function

End Class
