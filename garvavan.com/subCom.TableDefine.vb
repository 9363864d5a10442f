' Turns a table definition row into in-memory field, combo-list and relation definitions, and
' provides helpers that work from those definitions. readTableMainDefine looks up the str01 row by
' table id and passes it to getTableDefine. getTableDefine walks the tagged marks in the row's
' "content" memo to fill lFld, lCurDef and lRelDef. Inline combo lists go straight into codeAry
' slots; SQL-backed lists are registered in batch 1 and loaded only after the whole memo is
' parsed. getTablePos, setTablePreSql and getSmpSql then use the parsed lFld and lCurDef, and
' gComboIdx and codeAry are shared globals across every parse. Option Compare Text makes all
' string comparisons here, including the Select Case on mark kinds, case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Text
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Windows.Forms.DataVisualization.Charting


Partial Public Class subCom

    ''' <summary>
    ''' lType packs two values: the tens part becomes iTabType and the units digit becomes the mode,
    ''' so 11 gives iTabType 1 and mode 1, while 1 gives 0 and 1. Only mode 1 clears gOldDef and
    ''' lRelDef, builds combo lists and reads REL blocks. Fields are stored from index 1 up to
    ''' lFld.fldMax; index 0 only catches terms that appear before the first K.
    ''' </summary>
    Public Shared Sub getTableDefine(ByVal lType As Integer, ByVal lCurRow As DataRow, _
                                     ByRef lFld As gFldMainAtr, ByRef lCurDef() As gFldDefType, _
                                     ByRef gOldDef() As gFldDefType, ByRef lRelDef() As gFldRelType)

        Dim sMark As String, sTerm As String, sItem As String, lKind As String
        Dim sKind As String, sField As String
        Dim lTrmStr As String, lTrmStr2 As String, lTrmStr3 As String, iCnt As Integer

        Dim i As Integer, j As Integer, lCrtSt As Integer, lCrtSt2 As Integer, lRngSt As Integer, lCrtEd As Integer
        Dim IF2 As Integer, IF3 As Integer
        ' These three arrays run in parallel, one entry per SQL-backed combo: the field index, the
        ' codeAry slot and the query text. iCrtUseMax counts the entries and is the next free
        ' index.
        Dim sCrtSql(100) As String
        Dim aCrtCombox(100) As Integer
        Dim aCrtComboIdx(100) As Integer
        Dim iCrtUseMax As Integer = 0
        Dim sBuff As New StringBuilder()
        ' CInt rounds rather than truncates, so iTabType is the rounded value of lType/10.
        Dim iTabType As Integer = CInt(lType / 10)
        lType = lType Mod 10

        ' Any runtime error jumps to ErrResume, which resumes at the next statement. A bad column
        ' or term therefore leaves that value at its default and parsing continues.
        On Error GoTo ErrResume  'subCom.getTableDefine
        lFld = New gFldMainAtr
        With lFld
            .comboMax = 0
            .fldMax = 0
            .fldOldMax = 0
            .RelMax = 0

            ' trsDate and clsId are assigned from the row without conversion, while tableid and
            ' cname are trimmed.
            .tableId = Trim(lCurRow.Item("tableid"))
            .delMk = 0
            .smpMk = 0
            .smpMode = 0
            .genSmp = 1
            .preSql = ""
            .postSql = ""
            .rmk = ""
            .trsDate = lCurRow.Item("transdt")

            .clsId = lCurRow.Item("clsid")
            .cName = Trim(lCurRow.Item("cname"))
            .ymf = 0
            .ymt = 0
            .dupKey = 0
            .tabKey = ""

            ' gRawClsid is a global, so it always reflects the class id of the last row parsed by
            ' any caller.
            gRawClsid = .clsId
        End With

        ' ReDim without Preserve discards any earlier field definitions held by the caller's
        ' array. When iTabType is 0, gComboIdx restarts at 1, so the first increment later gives
        ' 2, which is lifted to 100.
        ReDim lCurDef(1)
        If lType = 1 Then
            ReDim gOldDef(1)
            ReDim lRelDef(1)
            If iTabType = 0 Then
                gComboIdx = 1
            End If
        End If

        ' lCrtSt is the position passed by reference to getTermStart and getDeFormatField while
        ' one FLD or REL mark is split into terms.
        lCrtSt = 2
        ' memoGetMark(3, ...) returns the next mark kind and puts its value in sMark. "END" or an
        ' empty kind stops the outer loop.
        Call memoStart(3, lCurRow, "content")
        lCurDef(0) = New gFldDefType
' The FLD term loop jumps back here on its own END. A REL mark in any mode other than 1 also comes
' here, so its payload is skipped.
Continue0:
        While True
            lKind = memoGetMark(3, sMark)
            Select Case lKind
                Case "END", ""
                    Exit While
                Case "C"
                    lFld.create = Val(sMark)
                Case "ALS"
                    lFld.alias1 = Trim(sMark)
                Case "CM"
                    lFld.clsMark = Val(sMark)
                Case "DLMK"
                    lFld.delMk = Val(sMark)
                Case "SMP"
                    lFld.smpMk = Val(sMark)
                Case "SMOD"
                    lFld.smpMode = Val(sMark)
                Case "YMF"
                    lFld.ymf = Val(sMark)
                Case "YMT"
                    lFld.ymt = Val(sMark)
                Case "GSMP"
                    lFld.genSmp = Val(sMark)
                Case "PSQL"
                    lFld.preSql = sMark
                Case "POSL"
                    lFld.postSql = sMark
                Case "RMK"
                    lFld.rmk = sMark
                Case "DKEY"
                    lFld.dupKey = Val(sMark)
                Case "TKEY"
                    ' An absent TKEY leaves tabKey empty; when present, it is stored trimmed with
                    ' one leading space.
                    lFld.tabKey = " " & Trim(sMark)
                Case "FLD"
                    Call getTermStart(lCrtSt, sMark)
                    While True
                        sKind = getDeFormatField(lCrtSt, sTerm)
                        Select Case sKind
                            ' K opens a new field. fldMax grows by one and the array keeps one
                            ' spare slot above it. The F, N, E, A, V, P, L, R, C and B terms that
                            ' follow all write into this newest field.
                            Case "K"
                                lFld.fldMax += 1
                                ReDim Preserve lCurDef(lFld.fldMax + 1)
                                lCurDef(lFld.fldMax) = New gFldDefType
                                With lCurDef(lFld.fldMax)
                                    .IsKey = Val(sTerm)
                                    .comboStr = ""
                                    .comboList = ""
                                    .chk = 0
                                End With
                            Case "F"
                                lCurDef(lFld.fldMax).fldId = Trim(LCase(sTerm))
                            Case "N"
                                lCurDef(lFld.fldMax).cName = Trim(sTerm)
                            Case "E"
                                lCurDef(lFld.fldMax).eName = Trim(sTerm)
                            Case "A"
                                lCurDef(lFld.fldMax).attr = Val(sTerm)
                            Case "V"
                                lCurDef(lFld.fldMax).chk = Val(sTerm)
                            Case "P"
                                lCurDef(lFld.fldMax).pos = Val(sTerm)
                            Case "L"
                                lCurDef(lFld.fldMax).llen = Val(sTerm)
                            Case "R"
                                lCurDef(lFld.fldMax).rmk = RTrim(sTerm)
                            ' How the code type is read depends on chk, so the V term must come
                            ' before C in the stream. With chk 5 the code type is used as an
                            ' existing codeAry slot number. With chk 2 or 4 a new slot is
                            ' allocated, but only in mode 1, when gTableReadCombo is positive and
                            ' the term is not blank.
                            Case "C"
                                lCurDef(lFld.fldMax).codeType = Trim(sTerm)
                                Select Case Val(lCurDef(lFld.fldMax).chk)
                                    Case 5
                                        lCurDef(lFld.fldMax).comboIdx = Val(lCurDef(lFld.fldMax).codeType)
                                    Case 2, 4
                                        If Len(Trim(sTerm)) > 0 AndAlso gTableReadCombo > 0 AndAlso lType = 1 Then
                                            gComboIdx = gComboIdx + 1
                                            ' Slot numbers below 30 are never handed out here.
                                            ' After a reset to 1, the first increment gives 2,
                                            ' which becomes 100, and the next allocation gets 101.
                                            If gComboIdx < 30 Then gComboIdx = 100
                                            lCurDef(lFld.fldMax).comboList = ""
                                            lCurDef(lFld.fldMax).comboStr = ""
                                            lCurDef(lFld.fldMax).comboIdx = gComboIdx

                                            Select Case lCurDef(lFld.fldMax).chk
                                                Case 2 ' Table
                                                    ' chk 2 lists the codes of stc19 for this numeric
                                                    ' code type, with the sum terms from stc09. If a
                                                    ' "fldId$" command assignment exists, getDefSqlParse
                                                    ' appends an extra condition on stc19.codemk. chk 4
                                                    ' uses the term text itself as the query.
                                                    lTrmStr = "select stc19.codemk,codenm,stc09.sumterm+stc09.sumterm2 sumterm,codelvl from stc19 with (nolock) "
                                                    lTrmStr = lTrmStr & " left join stc09 with(nolock) on stc19.codemk=stc09.codemk and stc19.codetype=stc09.codetype"
                                                    lTrmStr = lTrmStr & "  where stc19.codetype=" & Format(Val(lCurDef(lFld.fldMax).codeType), "0")

                                                    If Len(getCmdAssign(lCurDef(lFld.fldMax).fldId & "$")) > 0 Then
                                                        lTrmStr &= getDefSqlParse(0, " and ", "stc19.codemk", getCmdAssign(lCurDef(lFld.fldMax).fldId & "$"))
                                                    End If

                                                    lTrmStr = lTrmStr & " order by codeseq ,stc19.codemk"
                                                Case 4 ' sql
                                                    lTrmStr = sTerm
                                            End Select
                                            'replace
                                            If iCrtUseMax Mod 100 = 99 Then
                                                ReDim Preserve aCrtCombox(iCrtUseMax + 100)
                                                ReDim Preserve aCrtComboIdx(iCrtUseMax + 100)
                                                ReDim Preserve sCrtSql(iCrtUseMax + 100)
                                            End If

                                            ' The organisation and class placeholders are replaced
                                            ' before the query is both stored and registered, so
                                            ' the stored copy and the batched copy are the same
                                            ' text.
                                            lTrmStr2 = "%ORG%" : lTrmStr = getReplace(lTrmStr, lTrmStr2, sUserOrg)
                                            lTrmStr2 = "#ORG#" : lTrmStr = getReplace(lTrmStr, lTrmStr2, sUserOrg)
                                            lTrmStr2 = "#cls#" : lTrmStr3 = Format(gFldClsId, "0") : lTrmStr = getReplace(lTrmStr, lTrmStr2, lTrmStr3)
                                            aCrtCombox(iCrtUseMax) = lFld.fldMax : aCrtComboIdx(iCrtUseMax) = gComboIdx : sCrtSql(iCrtUseMax) = lTrmStr
                                            iCrtUseMax += 1
                                            ' The query is only registered in batch 1 here.
                                            ' tableOpenMultiTable(1) runs once after the whole
                                            ' memo is read, and the loop at the end fills each
                                            ' slot from its stored SQL.
                                            tableOpenMultiInsert(1, lTrmStr)
                                        End If
                                End Select
                            ' B holds an inline code list, built only in mode 1. A "fldId$"
                            ' assignment limits which codes are kept: "3-7" keeps codes whose
                            ' value is 3 to 7, and "5" keeps only 5. Without an assignment, every
                            ' code is kept.
                            Case "B"
                                If Len(Trim(sTerm)) > 0 AndAlso lType = 1 Then
                                    lCurDef(lFld.fldMax).comboList = sTerm

                                    iCnt = 0
                                    If Len(getCmdAssign(lCurDef(lFld.fldMax).fldId & "$")) > 0 Then
                                        iCnt = 1
                                        lTrmStr2 = getCmdAssign(lCurDef(lFld.fldMax).fldId & "$")
                                        lRngSt = Val(lTrmStr2)
                                        If InStr(lTrmStr2, "-") > 0 Then
                                            lCrtEd = Val(Mid(lTrmStr2, InStr(lTrmStr2, "-") + 1))
                                        Else
                                            lCrtEd = lRngSt
                                        End If
                                    End If
                                    gComboIdx = gComboIdx + 1
                                    If gComboIdx < 30 Then gComboIdx = 100

                                    lCurDef(lFld.fldMax).comboStr = ""
                                    lCurDef(lFld.fldMax).comboIdx = gComboIdx
                                    ' If the slot is beyond the tracked maximum, both the maximum
                                    ' and the array grow. For example, slot 100 with a codeAryMax
                                    ' of 100 gives codeAryMax 120 and an array bound of 140.
                                    If gComboIdx >= codeAryMax Then
                                        codeAryMax = gComboIdx + 20
                                        ReDim Preserve codeAry(codeAryMax + 20)
                                    End If
                                    If codeAry(gComboIdx) Is Nothing Then
                                        genCodeObj(gComboIdx)
                                    End If
                                    ' The slot is created if it is empty, then reset with reNew(5)
                                    ' so that a reused slot number starts with no items.
                                    codeAry(gComboIdx).reNew(5)
                                    Call getTermStart(lCrtSt2, sTerm)
                                    While True
                                        lTrmStr3 = getDeFormatField(lCrtSt2, sItem)
                                        Select Case lTrmStr3
                                            Case "C"
                                                lTrmStr = sItem
                                                ' IF2 is -1 when the current code is kept and 0 when
                                                ' it is out of range. It is set only by a C term, so
                                                ' the N, F, L, C2 and C3 terms of an item must
                                                ' follow its C.
                                                IF2 = -1
                                                If iCnt > 0 Then
                                                    If Val(sItem) < lRngSt OrElse _
                                                       Val(sItem) > lCrtEd Then
                                                        IF2 = 0
                                                    End If
                                                End If
                                                If IF2 <> 0 Then
                                                    ' comboStr is built as code, then "-name", then a
                                                    ' tab for each kept item.
                                                    lCurDef(lFld.fldMax).comboStr = lCurDef(lFld.fldMax).comboStr & RTrim(sItem)
                                                End If
                                            Case "N"
                                                If IF2 <> 0 Then
                                                    ' The display name drops "#1" to "#9". If the raw
                                                    ' name had any "#", it also drops "#", "%", "(" and
                                                    ' ")", while codeAry still gets the raw name. For
                                                    ' example, code "01" with name "A#2(x)" adds "01-Ax"
                                                    ' and a tab to comboStr.
                                                    sField = sItem
                                                    IF3 = 0
                                                    If InStr(sField, "#") > 0 Then IF3 = 1
                                                    For i = 1 To 9
                                                        lTrmStr2 = "#" & Format(i, "") : lTrmStr3 = ""
                                                        sItem = getReplace(sItem, lTrmStr2, lTrmStr3)
                                                    Next
                                                    If IF3 > 0 Then
                                                        lTrmStr3 = "#" : lTrmStr2 = "" : sItem = getReplace(sItem, lTrmStr3, lTrmStr2)
                                                        lTrmStr2 = "%" : lTrmStr3 = "" : sItem = getReplace(sItem, lTrmStr2, lTrmStr3)
                                                        lTrmStr3 = "(" : lTrmStr2 = "" : sItem = getReplace(sItem, lTrmStr3, lTrmStr2)
                                                        lTrmStr2 = ")" : lTrmStr3 = "" : sItem = getReplace(sItem, lTrmStr2, lTrmStr3)
                                                    End If
                                                    lCurDef(lFld.fldMax).comboStr = lCurDef(lFld.fldMax).comboStr & "-" & RTrim(sItem) & Chr(9)
                                                    codeAry(gComboIdx).addItem(0, lTrmStr, sField, "", "", "")
                                                End If
                                            Case "F"
                                                If IF2 <> 0 Then
                                                    ' F, L, C2 and C3 write columns 2 to 5 of the last
                                                    ' item added (count - 1). They only make sense after
                                                    ' that item's N term has added it.
                                                    codeAry(gComboIdx).value(2, codeAry(gComboIdx).count - 1) = sItem
                                                End If
                                            Case "L"
                                                If IF2 <> 0 Then
                                                    codeAry(gComboIdx).value(3, codeAry(gComboIdx).count - 1) = sItem
                                                End If
                                            Case "C2"
                                                If IF2 <> 0 Then
                                                    codeAry(gComboIdx).value(4, codeAry(gComboIdx).count - 1) = sItem
                                                End If
                                            Case "C3"
                                                If IF2 <> 0 Then
                                                    codeAry(gComboIdx).value(5, codeAry(gComboIdx).count - 1) = sItem
                                                End If
                                            Case "END", ""
                                                Exit While
                                        End Select
                                    End While
                                End If
                            ' The end of the field terms leaves both loops and resumes reading
                            ' top-level marks at Continue0.
                            Case "END", ""
                                GoTo Continue0
                        End Select
                    End While
                ' REL follows the same pattern as FLD. T opens a new relation, with one spare slot
                ' kept, and C, A, K, S and D fill the newest one.
                Case "REL"
                    If lType <> 1 Then GoTo Continue0

                    Call getTermStart(lCrtSt, sMark)
                    While True
                        lTrmStr3 = getDeFormatField(lCrtSt, sTerm)
                        Select Case lTrmStr3
                            Case "T"
                                lFld.RelMax = lFld.RelMax + 1
                                ReDim Preserve lRelDef(lFld.RelMax + 1)
                                lRelDef(lFld.RelMax) = New gFldRelType
                                With lRelDef(lFld.RelMax)
                                    .relTable = sTerm
                                End With
                            Case "C"
                                lRelDef(lFld.RelMax).cName = Trim(sTerm)
                            Case "A"
                                lRelDef(lFld.RelMax).relAlias = sTerm
                            Case "K"
                                lRelDef(lFld.RelMax).types = Val(sTerm)
                            Case "S"
                                lRelDef(lFld.RelMax).sqlStr = sTerm
                            Case "D"
                                lRelDef(lFld.RelMax).descs = Trim(sTerm)
                            Case "END", ""
                                Exit While
                        End Select
                    End While
            End Select
        End While
        ' All combo queries registered during the parse are opened here together, before any slot
        ' is filled from them.
        tableOpenMultiTable(1)

        ' Each queued slot is loaded by genCodeAry from its stored SQL. The field's comboStr is
        ' then rebuilt as "code-name" plus a tab per row, replacing the empty string set during
        ' the parse.
        For i = 0 To iCrtUseMax - 1
            sBuff.Clear()
            genCodeAry(aCrtComboIdx(i), sCrtSql(i))
            With codeAry(aCrtComboIdx(i))
                For j = 0 To .count - 1
                    sBuff.Append(Format(.value(0, j), "")).Append("-").Append(Trim(.value(1, j))).Append(Chr(9))
                Next
            End With
            lCurDef(aCrtCombox(i)).comboStr = sBuff.ToString()
        Next
        ' fldOldMax records how many fields this parse produced.
        lFld.fldOldMax = lFld.fldMax
        Exit Sub
ErrResume:
        Resume Next
    End Sub

    ''' <summary>
    ''' Fills the combo with std17 entries of type lKind2, each shown as "fileid-cname(XLS)". When
    ''' gPgmId is sdr700r (compared case-insensitively), only rows with an empty funid are listed.
    ''' sWrkAssStr is appended before the ORDER BY. lKind1 = 1 first adds the setCombo(16) items.
    ''' The typed text is saved first and restored afterwards, because Items.Clear would otherwise
    ''' lose it.
    ''' </summary>
    Public Shared Sub setReportListItem(ByVal lKind1 As Integer, ByVal lKind2 As Integer, ByRef lCombo As ComboBox)
        Dim lTrmStr As String, lSaveStr As String, sTmp5 As DataTable, sTmp4 As DataRow

        lTrmStr = "select fileid,cname from std17 with (nolock) where types=" & Format(lKind2, "0")

        If gPgmId = "sdr700r" Then
            lTrmStr = lTrmStr & " and funid='' "
        End If
        lTrmStr = lTrmStr & sWrkAssStr & " order by fileid"
        lSaveStr = lCombo.Text
        With lCombo
            .Items.Clear()
            If lKind1 = 1 Then
                Call setCombo(16, lCombo)
            End If
            Call tableOpen(1, 30, lTrmStr, "")
            sTmp5 = tableGetSource(30)
            For Each sTmp4 In sTmp5.Rows
                .Items.Add(Trim(sTmp4.Item("fileid")) & "-" & Trim(sTmp4.Item("cname")) & "(XLS)")
            Next
        End With
        lCombo.Text = lSaveStr
    End Sub

    ''' <summary>
    ''' Runs the table's preSql statements, with "&amp;table&amp;" replaced by the raw table name.
    ''' Mode 1 or lower needs clsId 4 or less and a Yes answer. Modes 2 and 12 need clsId exactly 4:
    ''' mode 2 asks first, while mode 12 skips the prompt because lRtn stays -1. Only the mode 2 and
    ''' 12 path records the run date.
    ''' </summary>
    Public Shared Sub setTablePreSql(ByVal lType As Integer, ByRef lFld As gFldMainAtr)
        Dim lTrmStr As String, lFieldStr As String, lPos As Integer, lPos2 As Integer, lRtn As Integer
        Dim lRawTable As String
        Dim lSaveMark As Integer
        Dim aSpet As String, bSpet As String

        Select Case lType
            Case Is <= 1
                If Len(Trim(lFld.preSql)) > 0 AndAlso lFld.clsId <= 4 Then
                    lRtn = MsgBox("是否要更新資料庫資料??", MsgBoxStyle.YesNo)
                    If lRtn = MsgBoxResult.Yes Then
                        Call sysStdMsg("P000", "更新資料庫資料中, 請稍候!")
                        aSpet = "&table&"
                        bSpet = getRawTable(lFld.tableId)
                        lTrmStr = getReplace(lFld.preSql, aSpet, bSpet)
                        ' The statements are split on ";" and blank pieces are skipped. For "a;b;"
                        ' the loop runs "a", then "b"; the empty remainder after the last ";" is
                        ' not run, and InStr returning 0 ends the loop.
                        lPos = 1
                        Do
                            lPos2 = InStr(lPos, lTrmStr, ";")
                            If lPos2 = 0 Then
                                lFieldStr = Mid(lTrmStr, lPos)
                            Else
                                lFieldStr = Mid(lTrmStr, lPos, lPos2 - lPos)
                                lPos = lPos2 + 1
                            End If
                            If Len(Trim(lFieldStr)) > 0 Then
                                Call executeSql(lFieldStr)
                            End If
                        Loop Until lPos2 = 0
                        Call sysStdMsg("P000", "更新資料庫資料完成")
                        Exit Sub
                    End If
                End If
            Case 2, 12
                If Len(Trim(lFld.preSql)) > 0 AndAlso lFld.clsId = 4 Then
                    lRtn = -1
                    ' gRawSelMark is cleared while getRawTable and the prompt run, then restored
                    ' before any SQL runs. The table name is resolved with the mark set to 0.
                    lSaveMark = gRawSelMark
                    gRawSelMark = 0
                    lRawTable = getRawTable(lFld.tableId)
                    If lType = 2 Then
                        lRtn = MsgBox("是否重新建立該資料檔??" & sRtnMark & sRtnMark & _
                                      " ( 檔案名稱 : " & lRawTable & sRtnMark & _
                                      " 上次產生日期:" & Format(lFld.trsDate, "#00/00/00 00時") & " )" & sRtnMark & sRtnMark & sRtnMark & _
                                      " << 產生可能需要較久之時間 >>", MsgBoxStyle.YesNo)
                        If lRtn <> MsgBoxResult.Yes Then lRtn = 0
                    End If
                    gRawSelMark = lSaveMark
                    If lRtn <> 0 Then
                        Call sysStdMsg("P000", "重新建立資料庫資料中, 請稍候! (檔案名稱:" & lRawTable & ")")
                        aSpet = "&table&"
                        lTrmStr = getReplace(lFld.preSql, aSpet, lRawTable)
                        lPos = 1
                        Do
                            lPos2 = InStr(lPos, lTrmStr, ";")
                            If lPos2 = 0 Then
                                lFieldStr = Mid(lTrmStr, lPos)
                            Else
                                lFieldStr = Mid(lTrmStr, lPos, lPos2 - lPos)
                                lPos = lPos2 + 1
                            End If
                            If Len(Trim(lFieldStr)) > 0 Then
                                Call executeSql(lFieldStr)
                            End If
                        Loop Until lPos2 = 0
                        ' After a rebuild, the date from sDate is stored in lFld.trsDate and in
                        ' str01.transdt for this table id, with apostrophes doubled inside the
                        ' literal.
                        lRtn = sDate : lFld.trsDate = lRtn
                        lFieldStr = "update str01 set transdt=" & Format(lRtn, "0") & _
                                        " where tableid='" & Replace(lFld.tableId, "'", "''") & "' "
                        Call executeSql(lFieldStr)
                        Call sysStdMsg("P000", "重新建立資料庫資料完成 (" & lRawTable & ")")
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Returns the highest end column, pos + llen - 1, over fields 1 to fldMax. Only when that is 0
    ''' does it lay the fields out one after another, starting at column 1, with a default length
    ''' per attr, and return the total width. For example, attrs 1 and 7 get pos 1 with length 5 and
    ''' pos 6 with length 30, and the result is 35.
    ''' </summary>
    Public Shared Function getTablePos(ByRef lFld As gFldMainAtr, ByRef lCurDef() As gFldDefType) As Integer
        Dim i As Integer, iPos As Integer

        getTablePos = 0
        For i = 1 To lFld.fldMax
            If (lCurDef(i).pos + lCurDef(i).llen - 1) > getTablePos Then getTablePos = lCurDef(i).pos + lCurDef(i).llen - 1
        Next
        iPos = 1
        If getTablePos = 0 Then
            For i = 1 To lFld.fldMax
                lCurDef(i).pos = iPos
                Select Case lCurDef(i).attr
                    Case 0, 2
                        lCurDef(i).llen = 10
                    Case 1
                        lCurDef(i).llen = 5
                    Case 3, 4
                        lCurDef(i).llen = 15
                    Case 5
                        lCurDef(i).llen = 3
                    Case 6
                        lCurDef(i).llen = 10
                    Case 7
                        lCurDef(i).llen = 30
                    Case 8
                        lCurDef(i).llen = 60
                    Case 9
                        lCurDef(i).llen = 255
                    Case Else
                        lCurDef(i).llen = 30
                End Select

                iPos = iPos + lCurDef(i).llen
                getTablePos = getTablePos + lCurDef(i).llen
            Next
        End If
    End Function

    ''' <summary>
    ''' Passes its arguments to readRelDef with fixed extra arguments 1 and "", and returns that
    ''' call's result.
    ''' </summary>
    Public Shared Function readRelDefine(ByVal lIdx As Integer, ByVal lcurRow As DataRow, ByRef lFld As gFldMainAtr, _
                                         ByRef lCurDef() As gFldDefType, ByRef gOldDef() As gFldDefType, _
                                         ByVal lRelDef() As gFldRelType, ByVal lComboStr() As String, ByVal lComIdx As Integer, _
                                         ByRef lFldStr As String, ByRef lOutStr As String, ByRef lGrid As DataGridView) As String
        readRelDefine = readRelDef(lIdx, lcurRow, lFld, lCurDef, gOldDef, lRelDef, lComboStr, lComIdx, lFldStr, lOutStr, 1, "", lGrid)
    End Function

    ''' <summary>
    ''' Reads the definition in mode 1. The tens part of the mode is 0, so gComboIdx is reset.
    ''' </summary>
    Public Shared Function readTableDefine(ByVal lTableStr As String, ByVal lcurRow As DataRow, ByRef lFld As gFldMainAtr, _
                                           ByRef lCurDef() As gFldDefType, _
                                           ByVal gOldDef() As gFldDefType, ByRef lRelDef() As gFldRelType) As Integer
        readTableDefine = readTableMainDefine(1, lTableStr, lFld, lCurDef, gOldDef, lRelDef)
    End Function

    ''' <summary>
    ''' Returns -1 when a str01 row exists for the table name and it was parsed, and 0 otherwise. On
    ''' the 0 path lFld is reset, but lCurDef and lRelDef are left as they were. The name's
    ''' apostrophes are doubled before it goes into the query.
    ''' </summary>
    Public Shared Function readTableMainDefine(ByVal lType As Integer, ByVal lTableStr As String, ByRef lFld As gFldMainAtr, _
                                           ByRef lCurDef() As gFldDefType, _
                                           ByRef gOldDef() As gFldDefType, ByRef lRelDef() As gFldRelType) As Integer
        Dim lTableName As String, lTrmStr As String
        Dim lDtaTb As DataTable
        Dim lDtaRow As DataRow
        ' Errors are ignored, so a failed lookup that leaves lDtaTb as Nothing takes the not-found
        ' path.
        On Error Resume Next
        lTableName = getText(lTableStr)
        lTrmStr = "Select * from str01 where tableid='" & Replace(lTableName, "'", "''") & "'"
        lDtaTb = tableOpenDup(0, 1, lTrmStr, "str01")
        If lDtaTb IsNot Nothing AndAlso lDtaTb.Rows.Count > 0 Then
            lDtaRow = lDtaTb.Rows(0)
            getTableDefine(lType, lDtaRow, lFld, lCurDef, gOldDef, lRelDef)
            readTableMainDefine = -1
        Else
            lFld = New gFldMainAtr
            readTableMainDefine = 0
        End If
    End Function

    ''' <summary>
    ''' Uses the combo's displayed text, so a leading numeric code such as "10" in "10-..." drives
    ''' the filter.
    ''' </summary>
    Public Shared Function getSmpSql(ByVal lCombo As ComboBox, ByVal lAlias1 As String, ByRef lFld As gFldMainAtr) As String
        Return getSmpSql(lCombo.Text, lAlias1, lFld)
    End Function

    ''' <summary>
    ''' The alias gets a trailing "." unless it already has one. With delMk set, the units digit of
    ''' the leading number adds "sdelmk=0" for 0 and "sdelmk&gt;0" for 1. With smpMk set, the tens
    ''' digit does the same for ssmpmk. For example, "10" gives sdelmk=0 and ssmpmk&gt;0, while "25"
    ''' adds neither clause.
    ''' </summary>
    Public Shared Function getSmpSql(ByVal lCombo As String, ByVal lAlias1 As String, ByRef lFld As gFldMainAtr) As String
        Dim lStr As String, lStr2 As String
        Dim lTmp5 As Double
        If Len(lAlias1) > 0 Then
            lStr2 = Trim(lAlias1)
            If InStr(lAlias1, ".") = 0 Then lStr2 = lStr2 & "."
        End If
        If lFld.delMk > 0 Then
            lTmp5 = Val(lCombo) Mod 10
            If lTmp5 = 0 Then
                lStr = lStr & " and " & lStr2 & "sdelmk=0 "
            ElseIf lTmp5 = 1 Then
                lStr = lStr & " and " & lStr2 & "sdelmk>0 "
            End If
        End If
        If lFld.smpMk > 0 Then
            lTmp5 = Int(Val(lCombo) / 10)
            If lTmp5 = 0 Then
                lStr = lStr & " and " & lStr2 & "ssmpmk=0 "
            ElseIf lTmp5 = 1 Then
                lStr = lStr & " and " & lStr2 & "ssmpmk>0 "
            End If
        End If
        Return lStr
    End Function

End Class
