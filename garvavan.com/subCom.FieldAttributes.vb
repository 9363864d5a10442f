' Defines the record classes nested in subCom that carry field, layout, range and computation
' settings, plus four shared helpers. getFldAttr serves field attribute records from the shared
' sFldAttr Collection, keyed by the id as text. On a miss it loads a whole block of stc07 rows
' into that cache, and it caches a default record for ids the table lacks. getUniIdno converts
' between seal numbers and id strings through two shared Collections, querying ss_deinf at most
' once per call before it looks again. checkOpenYm rebuilds the shared open-month arrays from
' gFunIdOpenYmList on every call and tests a year-month range against them. Option Compare Text
' makes the string comparisons here ignore case.
Option Compare Text
Option Explicit On

Partial Public Class subCom
    Public Class FldType
        ''' <summary>
        ''' Set to 1 for records read from stc07; the default record that getFldAttr builds for an
        ''' unknown id leaves it 0.
        ''' </summary>
        Public exist As Integer

        Public fldid As Integer
        Public attr As Integer
        Public attr2 As Integer
        Public autoCompyy As Integer
        Public autoCode As Integer
        ''' <summary>
        ''' New Integer(5) gives indices 0 to 5, but getFldAttr fills only 1 to 5 from columns
        ''' codetype1 to codetype5, so index 0 stays 0.
        ''' </summary>
        Public codeType() As Integer = New Integer(5) {}
        Public validYYf As Integer
        Public validMMf As Integer
        Public validYYt As Integer
        Public validMMt As Integer
        Public chkFrom As Double
        Public chkTo As Double
        Public chiName As String
        ''' <summary>
        ''' Filled at indices 1 to 5 from columns codenm1 to codenm5; index 0 stays Nothing.
        ''' </summary>
        Public codeNm() As String = New String(5) {}

        Public chkFld As Integer
        Public pointLen As Integer
        Public relFldid As String
        Public optExpress As String
        Public fldFormat As String
        ''' <summary>
        ''' The 2 by 2 array declared here is replaced by the array that comGrid.setArrayDeFormat
        ''' returns when the field's reltext memo carries an SPSQL mark.
        ''' </summary>
        Public spcSql(1, 1) As String
        ''' <summary>
        ''' Set to the element count of spcSql divided by 3 and truncated, and only when spcSql is
        ''' loaded; otherwise it stays 0.
        ''' </summary>
        Public spcMax As Integer
        Public chiUnit As String
        Public descs As String
    End Class
    Public Class CodeMkType
        Public codeType As Integer
        Public cnt As Integer
        ''' <summary>
        ''' These arrays start as Nothing and must be sized before use.
        ''' </summary>
        Public codemk() As Integer
        Public codeLvl() As Integer
        Public sql() As String

    End Class
    Public Class gFldMainAtr
        Public tableId As String
        Public cName As String
        Public clsId As Integer
        Public alias1 As String
        Public fldMax As Integer
        Public fldOldMax As Integer
        Public RelMax As Integer
        Public comboMax As Integer
        Public comboType As Integer
        Public create As Integer
        Public clsMark As Integer
        Public delMk As Integer
        Public smpMk As Integer
        Public smpMode As Integer
        Public genSmp As Integer
        Public preSql As String
        Public postSql As String
        Public trsDate As Integer
        Public curIdx As Integer = 0
        Public rmk As String
        Public ymf As Integer
        Public ymt As Integer
        Public dupKey As Integer
        Public tabKey As String
    End Class
    Public Class typeChkFld
        Public chkfrom As Double
        Public chkto As Double
    End Class
    Public Class gFldDefType
        Public IsKey As Integer
        Public fldId As String
        Public cName As String
        Public eName As String
        Public attr As Integer
        Public chk As Integer
        Public codeType As String
        Public comboIdx As Integer
        Public comboList As String
        Public comboStr As String
        Public pos As Integer
        Public llen As Integer
        Public rmk As String
        Public fmt As String
    End Class
    Public Class gFldRelType
        Public relTable As String
        Public relAlias As String
        Public cName As String
        Public types As Integer
        Public sqlStr As String
        Public descs As String
        Public SmpMk As Integer
        Public delMk As Integer
        Public smpMode As Integer
    End Class
    Public Class wordCls
        Public unit_id As String
        Public wordid As Integer
        Public txt As String
    End Class
    Public Class TypeCodeValue
        Public codeVal As Integer
        ''' <summary>
        ''' A single As clause types both valFrom and valTo as Integer; the same holds for the
        ''' paired fields in TypeShape.
        ''' </summary>
        Public valFrom, valTo As Integer
        Public level As Integer
        Public idxVal As Integer
        Public idxFrom As Integer
        Public idxTo As Integer
    End Class
    Public Class TypeFld
        ''' <summary>
        ''' Defaults to -1, the numeric value of True in VB.
        ''' </summary>
        Public enable As Integer = -1
        Public shape As Byte
        Public left As Single = 10
        Public top As Single = 10
        Public width As Single = 20
        Public height As Single = 2
        Public fontSize As Single = 12
        Public fontBold As Integer
        Public fontItalic As Integer
        Public fColor As Integer
        Public fontUnderline As Integer
        Public fontName As String
        Public attr As Integer
        Public zeroMk As Integer
        Public zeroMk2 As Integer
        Public length As Integer
        Public decimal1 As Byte
        Public format As String = ""
        Public fldStr As String = ""
        Public fldOpt As String = ""
        Public fldTerm As String = ""
        Public fldName As String = ""
        Public validf As Integer
        Public validt As Integer
        Public showIdx As Integer
        Public xmlTag As String
    End Class
    Public Class TypeOprFld
        Public head As String = ""
        Public oper As String = ""
        Public fldId As Integer
        Public fldIdx As Integer
        ''' <summary>
        ''' Each of these arrays has six elements, indices 0 to 5.
        ''' </summary>
        Public codeId(5) As Integer
        Public codeVal(5) As Integer
        Public codeIdx(5) As Integer
        Public relIdx(5) As Integer
        Public attr As Byte
        Public compYY As Integer
    End Class
    Public Class TypeCommFont
        Public fontSize As Single
        Public fontBold As Integer
        Public fontItalic As Integer
        Public fontName As String
        Public fontColor As Integer
        Public fontUnderline As Integer
        Public fLen As Single
        Public format As String = ""
        Public charWidths As Integer
        Public charHeight As Integer
    End Class
    Public Class TypeSource
        Public fldIdux As Integer
        Public seq As Integer
        Public ymdTerm As String = ""
    End Class
    Public Class TypeCompute
        Public termNo As Integer
        Public termCnt As Integer
        ''' <summary>
        ''' Each array holds 13 entries, indices 0 to 12; typeterm holds the same four settings for
        ''' a single term.
        ''' </summary>
        Public preOper(12) As String
        Public procMk(12) As Integer
        Public procOpor(12) As Integer
        Public rightMk(12) As String
    End Class
    Public Class typeterm
        Public relIdx As Integer
        Public fldIdx As Integer
        Public sourIdx As Integer
        Public preOper As String
        Public procMk As Integer
        Public procOpor As Integer
        Public rightMk As String
    End Class
    Public Class TypeBaseRange
        Public dateFormat As String = ""
        Public fYY As Integer
        Public fMM As Integer
        Public fDD As Integer
        Public tYY As Integer
        Public tMM As Integer
        Public tDD As Integer
        Public dateF As Integer
        Public dateT As Integer
        Public valDateF As Integer
        Public valDateT As Integer
        Public years As Single
        Public months As Single
        Public days As Integer
        Public shift As Single
        Public yyMark As Integer
        Public code1 As Integer
    End Class
    Public Class TypeCode
        Public shape As Byte
        Public fldId As Integer
        Public attr As Integer
        Public pgmIdx As Integer
        Public codeVal As Integer
        Public fldOpt As String = ""
        Public spcMk As Integer
    End Class
    Public Class TypeCodeVal
        Public pgmIdx As Integer
        Public codeVal As Integer
        Public codeVal2 As Integer
        Public codeVal3 As Integer
        Public shift As Single
    End Class
    '---
    Public Class TypeOptSql
        Public shape As Byte
        Public fldId As Integer
        Public optSql As String
        Public codeId(5) As Integer
        Public codeIdx(5) As Integer
        Public fIdx As Integer
        Public tIdx As Integer
        Public attr As Integer
        Public relIdx As Integer
        Public compYY As Integer
    End Class
    Public Class TypeShape
        Public termIDx As Integer
        Public termAtr As Integer
        Public termStr As String
        Public codeAtr As Integer
        Public MFldId As Integer
        Public MFldSql As String
        Public cFLDID As Integer
        Public codeId As Integer
        Public Height As Single
        Public cstFrom, cstTo As Integer
        Public LinFrom, LinTo As Integer
        Public fldFrom, fldTo As Integer
        Public codFrom, codTo As Integer
        Public spcFrom, spcTo As Integer
        Public OptFrom, OptTo As Integer
        Public souFrom, souTo As Integer
        Public codValFrom, codValTo As Integer
        Public dateF, dateT As Integer
        Public BasDateCnt As Integer
        Public tmpDateCnt As Integer
        Public tmpCodCnt As Integer
        Public BasCodCnt As Integer
        Public codOptSql As String
        Public codOptSql2 As String
        Public codeTop As Single
    End Class
    Public Class TypeOptSource
        Public OptFldIdx As Integer
        Public codeVal(5) As Integer
    End Class

    '--------------------------------------
    Public Shared Function getFldAttr(lFldid As Integer) As FldType
        ' Returns the attribute record for a field id. On a cache miss it reads every stc07 row in
        ' a range around the id into sFldAttr, then looks the id up again. Ids the table lacks get
        ' a default record, which is cached too, so each id reaches the database at most once
        ' while the collection lives.
        Dim lsql As String
        Dim lfld7 As FldType
        Dim lMk As Integer
        Dim kk As Integer
        Dim lCodBs As Integer
        Dim lRs7 As DataTable
        Dim lDr As DataRow
        Dim lChar As String
        '---
        If sFldAttr Is Nothing Then
            sFldAttr = New Collection
        End If
        '***
        If sFldAttr.Contains(Format(lFldid, "")) = True Then
            lfld7 = CType(sFldAttr(Format(lFldid, "")), FldType)
            Return lfld7
        End If
        ' Worked example for id 12345: lCodBs drops the last two digits to give 12300. The query
        ' then runs from 12300 - 300 = 12000 up to 12300 + 999 = 13299.
        lCodBs = CInt(lFldid - lFldid Mod 100)
        ' With Resume Next, any failing statement is skipped; for example, a DBNull column that
        ' cannot be converted leaves that member at its default and the row is still cached.
        On Error GoTo Error_Handler
        '---
        lsql = "select * from stc07 where fldid between " + Format(lCodBs - lCodBs Mod 1000, "0") + " and " + Format(lCodBs + 999, "0") + " order by fldid "
        '---
        If comDB.tableOpen(1, 68, lsql, "stc07") <> 0 Then
            lRs7 = comDB.tableGetSource(68)
            lMk = 0
            ' The attr2 column is read only when the table has it and the value is not null;
            ' otherwise attr2 stays 0.
            If lRs7.Columns.Contains("attr2") = True Then
                lMk = 1
            End If
            For Each lDr In lRs7.Rows
                ' Rows already cached are skipped, so records handed out earlier keep their
                ' identity.
                If sFldAttr.Contains(Format(lDr("fldid"), "")) = False Then
                    lfld7 = New FldType
                    With lfld7
                        .fldid = lDr("fldid")
                        .exist = 1
                        .attr = lDr("attr")
                        If lMk > 0 Then
                            If Not IsDBNull(lDr("attr2")) Then
                                .attr2 = CInt(lDr("attr2"))
                            End If
                        End If
                        .autoCompyy = lDr("autocompyy")
                        .validYYf = lDr("validyyf")
                        .validMMf = lDr("validmmf")
                        .validYYt = lDr("validyyt")
                        .validMMt = lDr("validmmt")
                        .chkFrom = lDr("chkFrom")
                        .chkTo = lDr("chkTo")
                        .chkFld = lDr("chkfld")
                        .pointLen = lDr("pointlen")
                        ' RTrim removes trailing padding from the text columns.
                        .chiName = RTrim(lDr("chiname"))
                        .relFldid = RTrim(lDr("relfldid"))
                        .optExpress = RTrim(lDr("optexpress"))
                        .fldFormat = RTrim(lDr("fldformat"))
                        .chiUnit = RTrim(lDr("chiunit"))
                        .descs = RTrim(lDr("descs"))
                        '●●　特殊関係フィールドSQL読み込み
                        For kk = 1 To 5
                            .codeType(kk) = lDr("codetype" & Format(kk, ""))
                            .codeNm(kk) = RTrim(lDr("codenm" & Format(kk, "")))
                        Next
                        ' Only fields whose chkFld is at least 1000 scan the reltext memo through
                        ' comText slot 3. The loop stops at the first SPSQL mark after loading it,
                        ' or at END or an empty mark; any other mark moves on to the next one.
                        If .chkFld >= 1000 Then
                            comText.memoStart(3, lDr, "reltext")
                            Do
                                Select Case comText.memoGetMark(3, lChar)
                                    Case "SPSQL"
                                        .spcSql = comGrid.setArrayDeFormat(99, lChar)
                                        ' Example: a loaded array of 9 elements gives spcMax =
                                        ' Int(9 / 3) = 3.
                                        .spcMax = CInt(Int(.spcSql.Length / 3))
                                        Exit Do
                                    Case "END", ""
                                        Exit Do
                                End Select
                            Loop
                        End If
                    End With
                    If sFldAttr.Contains(Format(lDr("fldid"), "")) = False Then
                        sFldAttr.Add(lfld7, Format(lDr("fldid"), ""))
                    End If
                End If
            Next
        End If
        ' This second lookup finds the id if the block load just added it.
        If sFldAttr.Contains(Format(lFldid, "")) = True Then
            lfld7 = CType(sFldAttr(Format(lFldid, "")), FldType)
            Return lfld7
        End If
        ' Reached when stc07 has no row for the id or the query failed. The record has attr 1, an
        ' empty name and exist 0, and it is cached so the same id is not queried again.
        lfld7 = New FldType
        With lfld7
            .fldid = lFldid
            .chiName = ""
            .attr = 1
        End With
        sFldAttr.Add(lfld7, Format(lFldid, ""))
        Return lfld7
' Resume Next continues at the statement after the one that failed.
Error_Handler:
        Resume Next
    End Function
    ''' <summary>
    ''' Kinds below 10 take a seal number in lID and return its id (kind 1 or less) or its encoded
    ''' full name (kind 2). Kinds 10 to 19 take an id string and return its seal (10 or 11) or its
    ''' mapseal (12, falling back to the seal when mapseal is 0). Other kinds, and any lookup that
    ''' misses after one query, return lID as normalized by the first pass.
    ''' </summary>
    Public Shared Function getUniIdno(lKind As Integer, lID As String) As String
        Dim lsql As String
        Dim lDr As DataRow
        Dim lckId As String
        Dim lRs9 As DataTable
        Dim lCnt As Integer
        Dim lval() As String
        On Error GoTo Error_Handler
        lCnt = 0
Sonota:
        Select Case lKind
            ' Each gMojUniCol value is stored as "idno,encodedname", keyed by the seal formatted
            ' with "0".
            Case Is < 10  '住所、法人name ->法人id
                If gMojUniCol Is Nothing Then '法人idの検索collecttion
                    gMojUniCol = New Collection
                End If
                lID = common.setFormat(lID, "0")
                If gMojUniCol.Contains(lID) = True Then
                    ' Appending "," guarantees that lval has at least two elements. For example,
                    ' "A123" becomes "A123," and splits to "A123" and "", so lval(1) exists.
                    lval = Split(gMojUniCol(lID) & ",", ",")
                    Select Case lKind
                        Case Is <= 1
                            Return lval(0)
                        Case 2
                            Return lval(1)
                    End Select
                End If
            Case 10 To 19
                If gMojIdCol Is Nothing Then '法人idの検索collecttion
                    gMojIdCol = New Collection
                End If
                lID = Trim(lID)
                ' Each gMojIdCol value is "seal,mapseal", keyed by the trimmed id.
                If gMojIdCol.Contains(lID) = True Then
                    lval = Split(gMojIdCol(lID) & ",", ",")
                    Select Case lKind
                        Case 10 To 11
                            Return lval(0)
                        Case 12
                            ' Example: the value "5001,0" gives Val("0") = 0, so kind 12 returns
                            ' "5001".
                            If Val(lval(1)) = 0 Then
                                Return lval(0)
                            Else
                                Return lval(1)
                            End If
                    End Select
                End If
        End Select
        ' lCnt is 0 on the first pass and 1 after the query, so the second pass through Sonota
        ' always ends here if no value was returned.
        If lCnt > 0 Then
            Return lID
        End If
        lCnt = lCnt + 1
        Select Case lKind
            Case Is < 10
                lsql = "select de_seal,de_idno,de_fullname from ss_deinf with(nolock) where  de_seal=" + Format(Val(lID), "0")
                ' Rows with de_type 2 sort last. Because only the first row per key is added, any
                ' other type wins over type 2 for the same seal.
                lsql += " order by  case when de_type=2 then 9 else de_type end  "
                If comDB.tableOpen(4, 91, lsql, "") <> 0 Then
                    lRs9 = comDB.tableGetSource(91)
                    For Each lDr In lRs9.Rows
                        lckId = common.setFormat(lDr("de_seal"), "0")
                        If gMojUniCol.Contains(lckId) = False Then
                            gMojUniCol.Add(Trim(lDr("de_idno")) & "," & common.getPwdEncode(2, Trim(lDr("de_fullname"))), lckId)
                        End If
                    Next
                End If
            Case 10 To 19
                ' The search is a prefix match, with single quotes doubled, limited to seals below
                ' 800000000. Every id that extends the prefix is cached as well, so later calls
                ' for those ids hit without a query.
                lsql = "select de_seal,de_idno,mapseal from ss_deinf with(nolock) where de_seal<800000000 and de_idno like '" + Replace(lID, "'", "''") + "%' order by  case when de_type=2 then 9 else de_type end  "
                If comDB.tableOpen(4, 91, lsql, "") <> 0 Then
                    lRs9 = comDB.tableGetSource(91)
                    For Each lDr In lRs9.Rows
                        lckId = Trim(lDr("de_idno"))
                        If gMojIdCol.Contains(lckId) = False Then
                            gMojIdCol.Add(Format(lDr("de_seal"), "") + "," + Format(lDr("mapseal"), ""), lckId)
                        End If
                    Next
                End If
        End Select
        ' The jump reruns the cache lookup against the values just loaded.
        GoTo Sonota
' Resume Next continues at the statement after the one that failed.
Error_Handler:
        Resume Next
    End Function

    ''' <summary>
    ''' Returns -1 when the range lYMF to lYMT lies inside an open entry that applies to the current
    ''' user, and 0 otherwise, including when the list is empty. Entries are separated by ";" and
    ''' read "user:from-to", where the colon may be ASCII or full-width, the user part is optional,
    ''' and "-to" is optional. For example, "ab:202401-202403;202312" yields two entries.
    ''' </summary>
    Public Shared Function checkOpenYm(lYMF As Integer, lYMT As Integer) As Integer
        Dim ka() As String
        Dim l1 As Integer
        Dim lv() As String
        Dim lAppv, lAppf As String
        Dim ly1, ly2 As Integer
        On Error GoTo Error_Handler
        If Len(gFunIdOpenYmList) = 0 Then
            Return 0
        End If
        ka = gFunIdOpenYmList.Split(";")
        ' A zero end means a single month, so the range becomes lYMF to lYMF.
        If lYMT = 0 Then
            lYMT = lYMF
        End If
        ly1 = lYMF
        ly2 = lYMT
        ' Month 12 is shifted to month 00 of the same year; for example, 202412 becomes 202400.
        ' This lets the second test below match December against an entry written with month 00.
        If ly1 Mod 100 = 12 Then
            ly1 = ly1 - 12
        End If
        If ly2 Mod 100 = 12 Then
            ly2 = ly2 - 12
        End If

        gFunidOpenCnt = 0
        ' The arrays are sized from the raw entry count; gFunidOpenCnt counts only the slots
        ' actually filled.
        ReDim gFunidOpenYmUid(ka.Length + 1)
        ReDim gFunidOpenYmF(ka.Length + 1)
        ReDim gFunidOpenYmT(ka.Length + 1)
        For l1 = 0 To ka.Length - 1
            If Len(Trim(ka(l1))) > 0 Then
                If InStr(ka(l1), ":") > 0 Then
                    lv = ka(l1).Split(":")
                    lAppv = lv(0)
                    lAppf = lv(1)
                ElseIf InStr(ka(l1), "：") > 0 Then
                    lv = ka(l1).Split("：")
                    lAppv = lv(0)
                    lAppf = lv(1)
                Else
                    lAppv = ""
                    lAppf = ka(l1)
                End If
                If Len(lAppf) > 0 Then
                    Dim lSCol() As String
                    lSCol = lAppf.Split("-")
                    ' Entries whose from value is not positive are dropped. When "-to" is missing
                    ' or not positive, the entry covers only its from month.
                    If Val(lSCol(0)) > 0 Then
                        gFunidOpenYmUid(gFunidOpenCnt) = lAppv
                        gFunidOpenYmF(gFunidOpenCnt) = Val(lSCol(0))
                        gFunidOpenYmT(gFunidOpenCnt) = Val(lSCol(0))
                        If lSCol.Length > 1 AndAlso Val(lSCol(1)) > 0 Then
                            gFunidOpenYmT(gFunidOpenCnt) = Val(lSCol(1))
                        End If
                        gFunidOpenCnt += 1
                    End If
                End If
            End If
        Next
        ' An entry applies to everyone when its user part is empty. Otherwise the current user id
        ' must sort between the prefix and the prefix followed by "zzz", ignoring case; for
        ' example, "ab" covers "ab", "AB" and "ab01".
        For l1 = 0 To gFunidOpenCnt - 1
            If Len(gFunidOpenYmUid(l1)) = 0 OrElse (gFunidOpenYmUid(l1) <= common.sUserid AndAlso gFunidOpenYmUid(l1) & "zzz" >= common.sUserid) Then
                '両方一致する場合
                If gFunidOpenYmF(l1) <= lYMF AndAlso gFunidOpenYmT(l1) >= lYMT Then
                    Return -1
                ElseIf gFunidOpenYmF(l1) <= ly1 AndAlso gFunidOpenYmT(l1) >= ly2 Then
                    Return -1
                End If
            End If
        Next
        Return 0
' Resume Next continues at the statement after the one that failed.
Error_Handler:
        Resume Next
    End Function
    ''' <summary>
    ''' lfldAttr is compared as a number. "0" returns lattr unchanged, and "4" returns lattr only
    ''' when lattr is 40 to 49. Every other case returns lfldAttr converted to Integer; for example,
    ''' ("4", 45) gives 45 and ("4", 30) gives 4.
    ''' </summary>
    Public Shared Function getTextAttr(lattr As Integer, lfldAttr As String) As Integer
        Select Case lfldAttr
            Case 0 '指定値
                Return lattr
            Case 4
                Select Case lattr
                    Case 40 To 49
                        Return lattr
                End Select
        End Select
        Return lfldAttr
    End Function

End Class
