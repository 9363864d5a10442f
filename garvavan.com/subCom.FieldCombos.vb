' Fills field and table pick-lists in ComboBoxes, maps the chosen "id-name" text back to field
' definitions, and builds SQL fragments for table lists, deleted/sample filters, code hierarchies
' and field ranges. Field combos are built from lCurDef entries 1 to fldMax, and getFldidIdx
' reverses that text by matching it against fldId. getCodeItemSql keeps a shared cache in
' gCodeMkList/gCodeMkCnt, and getCodeItemSqlText calls it before reading the cache for "x-z"
' ranges. getFldRange resets and refills the shared gFldRangeSql/gFldRangeSqlCnt each time it
' runs, besides returning its own string. Option Compare Text makes "=", InStr and Like in this
' file case-insensitive.
Option Compare Text

Imports Spire.Xls
Imports Spire.Xls.Collections

Partial Public Class subCom

    ''' <summary>
    ''' Fills the placeholders of a SQL template: "&amp;tbl&amp;" gets the raw table name,
    ''' "&amp;tbla&amp;" gets the field set's alias1, and "&amp;tblp&amp;" gets the raw name with
    ''' every "smp" removed. "&amp;tbl&amp;" is replaced before "smp" is stripped, so it keeps the
    ''' full name; for example, a raw name "xsmp01" gives "xsmp01" for &amp;tbl&amp; and "x01" for
    ''' &amp;tblp&amp;.
    ''' </summary>
    Public Shared Function getSqlMap(lSql As String, lFld As gFldMainAtr) As String
        Dim tTab As String
        Dim mark As String
        Dim repl As String

        tTab = getRawTable(lFld.tableId)
        mark = "&tbl&"
        lSql = common.getReplace(lSql, mark, tTab)
        mark = "&tbla&"
        lSql = common.getReplace(lSql, mark, lFld.alias1)
        mark = "smp"
        repl = ""
        tTab = common.getReplace(tTab, mark, repl)
        repl = "&tblp&"
        lSql = common.getReplace(lSql, repl, tTab)
        Return lSql
    End Function

    ''' <summary>
    ''' Types 3 to 5 list plain "fldId-cName" items, and every other type prefixes them with "=";
    ''' type 5 lists only fields with attr of 4 or less. On Error Resume Next makes any failing
    ''' entry, such as an index past the array's end, be skipped silently.
    ''' </summary>
    Public Shared Sub setFldidCombo(lType As Integer, lFld As gFldMainAtr, lCurDef() As gFldDefType, ByRef lCombo As ComboBox)
        Dim j As Integer
        Dim tMark As String
        Dim tText As String
        On Error Resume Next
        Select Case lType
            Case 3 To 5
                tMark = ""
            Case Else
                tMark = "="
        End Select
        ' The text is saved before the list is cleared and restored afterwards, so the user's
        ' current entry survives the refill.
        tText = lCombo.Text
        lCombo.Items.Clear()
        For j = 1 To lFld.fldMax
            If lType <> 5 OrElse lCurDef(j).attr <= 4 Then
                lCombo.Items.Add(tMark & lCurDef(j).fldId & "-" & lCurDef(j).cName)
            End If
            ' Type 2 adds a second "=@" entry for each field that has a combo list (comboIdx > 0);
            ' getFldidIdx strips "=" and "@", so both entries resolve to the same field.
            Select Case lType
                Case 2
                    If lCurDef(j).comboIdx > 0 Then
                        lCombo.Items.Add("=@" & lCurDef(j).fldId & "-" & lCurDef(j).cName)
                    End If
            End Select
        Next

        lCombo.Text = tText
    End Sub
    ''' <summary>
    ''' Reduces "id-name" text to what common.getText extracts, unless the text contains "*" or
    ''' "&amp;". If the result contains "(", the original text is used instead. The alias is
    ''' prefixed only when the original text has no "."; for example, if getText yields "a01" and
    ''' the alias is "t", the result is "t.a01".
    ''' </summary>
    Public Shared Function getFldid(lFldid As String, lTabAlias As String) As String
        getFldid = lFldid
        If InStr(lFldid, "-") > 0 AndAlso InStr(lFldid, "*") = 0 AndAlso InStr(lFldid, "&") = 0 Then
            getFldid = common.getText(lFldid)
        End If
        If InStr(getFldid, "(") > 0 Then
            getFldid = lFldid
        End If
        If InStr(lFldid, ".") = 0 AndAlso Len(lTabAlias) > 0 Then
            getFldid = lTabAlias & "." & getFldid
        End If
    End Function
    ''' <summary>
    ''' Returns the 1-based index of the first definition whose fldId equals the normalised text, or
    ''' 0 when the text is empty or has no match. Normalising takes the getText part, trims and
    ''' lower-cases it, drops everything up to the first ".", and removes "=" and "@". Under Option
    ''' Compare Text the comparison ignores case.
    ''' </summary>
    Public Shared Function getFldidIdx(lFldid As String, lFld As gFldMainAtr, lCurDef() As gFldDefType) As Integer
        Dim myMark As String
        Dim tRepStr As String
        Dim tText As String
        Dim j As Integer

        tText = Trim(LCase(common.getText(lFldid)))
        ' Drops an alias prefix, so "t.a01" is matched as "a01".
        If InStr(tText, ".") > 0 Then
            tText = Mid(tText, InStr(tText, ".") + 1)
        End If
        myMark = "="
        tRepStr = ""
        tText = common.getReplace(tText, myMark, tRepStr)
        tRepStr = "@"
        myMark = ""
        tText = common.getReplace(tText, tRepStr, myMark)
        If Len(tText) = 0 Then
            getFldidIdx = 0
        Else
            For j = 1 To lFld.fldMax
                If tText = lCurDef(j).fldId Then
                    getFldidIdx = j
                    Exit Function
                End If
            Next
        End If
        getFldidIdx = 0
    End Function

    ''' <summary>
    ''' Types 3 to 7 return comboIdx, comboStr, IsKey, codeType and chk as text. An unknown field or
    ''' unknown type returns "0", the same text a numeric attribute with value 0 gives.
    ''' </summary>
    Public Shared Function getFldidAttr(lType As Integer, lFldid As String, lFld As gFldMainAtr, lCurDef() As gFldDefType) As String
        '0:cname
        '1:fldid-cname
        '2:attr
        Dim k As Integer

        k = getFldidIdx(lFldid, lFld, lCurDef)
        If k > 0 Then
            Select Case (lType)
                Case 0
                    getFldidAttr = lCurDef(k).cName
                Case 1
                    getFldidAttr = lCurDef(k).fldId & "-" & lCurDef(k).cName
                Case 2
                    getFldidAttr = Format(lCurDef(k).attr, "")
                Case 3
                    getFldidAttr = Format(lCurDef(k).comboIdx, "")
                Case 4
                    getFldidAttr = lCurDef(k).comboStr
                Case 5
                    getFldidAttr = Format(lCurDef(k).IsKey, "")
                Case 6
                    getFldidAttr = Format(lCurDef(k).codeType, "")
                Case 7
                    getFldidAttr = Format(lCurDef(k).chk, "")
                Case Else
                    getFldidAttr = 0
            End Select
        Else
            getFldidAttr = 0
        End If

    End Function
    Public Shared Sub setTableidCombo(lType As Integer, ByRef lCombo As ComboBox)
        Call setTableidCombo(lType, lCombo, "", "")
    End Sub
    ''' <summary>
    ''' Builds a query over str01. With radv unset or 0 it keeps wrkid below 100000; otherwise the
    ''' ceiling is radv times 100000, so radv=2 allows wrkid up to 200000. lSubSql is ANDed in
    ''' parentheses, type 2 limits clsid to 2 or 3, and type 8 drops ids containing "_" followed by
    ''' 100 to 159.
    ''' </summary>
    Public Shared Sub setTableidCombo(lType As Integer, ByRef lCombo As ComboBox, lWord As String, lSubSql As String)
        Dim tSql As String
        Dim tTab As DataTable
        Dim myRow As DataRow
        Dim mySqlIn As String
        Dim mytmp As String
        Dim mark As String
        Dim repl As String

        tSql = "select tableid,cname from str01 where 1=1 "
        If Val(getCmdAssign("radv")) = 0 Then
            tSql &= " and wrkid<100000"
        Else
            tSql &= " and wrkid<=" & Format(Val(getCmdAssign("radv")) * 100000, "0")

        End If
        If Len(lSubSql) > 0 Then
            tSql &= " and (" & lSubSql & ") "
        End If
        Select Case lType
            Case 2
                tSql &= " and clsid between 2 and 3 "
            Case 8
                tSql &= " and tableid not like '%[_][1][0-5][0-9]%' "
        End Select
        ' An explicit rtbl range (narrowed further by rtblnm) replaces the whole default exclusion
        ' block below.
        If Len(getCmdAssign("rtbl")) > 0 Then
            tSql &= getSqlRange(12, " and tableid ", getCmdAssign("rtbl"), "", "")
            If Len(getCmdAssign("rtblnm")) > 0 Then
                tSql &= getSqlRange(12, " and tableid+cname ", getCmdAssign("rtblnm"), "", "")
            End If
        Else
            ' The default excludes the code/data/jail/self/user prefixes, names containing a fixed
            ' term, and tps tables other than tpsc/tpse. This parenthesis stays open until ntbl
            ' exclusions and stbl additions have been appended.
            tSql &= " and ((tableid not like 'code%' and tableid not like 'data%' and tableid not like 'jail%' and tableid not like 'self%' and tableid not like 'user%'  "
            tSql &= " and tableid not like '%死刑%' and (tableid not like 'tps%' or tableid like 'tpsc%' or tableid like 'tpse%')) "
            mytmp = Trim(getCmdAssign("ntbl"))
            If Len(mytmp) > 0 Then
                ' A "%" is appended to each comma-separated ntbl prefix, so "ab,cd" becomes
                ' "ab%,cd%". In the range text, every " or " is then turned into " and " and every
                ' " like " into " not like ", which turns an inclusion list into exclusions.
                mark = mytmp & "%"
                repl = ","
                mytmp = "%,"
                mytmp = getReplace(mark, repl, mytmp)
                mySqlIn = getSqlRange(12, " and tableid ", mytmp, "", "")
                mark = " or "
                repl = " and "
                mySqlIn = getReplace(mySqlIn, mark, repl)
                repl = " like "
                mark = " not like "
                mySqlIn = getReplace(mySqlIn, repl, mark)
                tSql &= mySqlIn
            End If
            mytmp = Trim(getCmdAssign("stbl"))
            If Len(mytmp) > 0 Then
                ' stbl "ab,cd" becomes "ab%,cd%,". It is ORed inside the open parenthesis, so
                ' those tables are listed even when the default rules exclude them.
                mark = mytmp & ","
                repl = ","
                mytmp = "%,"
                mytmp = getReplace(mark, repl, mytmp)
                tSql &= getSqlRange(12, " or tableid ", mytmp, "", "")
            End If
            ' Closes the group opened in the default branch, so the OR from stbl cannot escape
            ' into the later AND conditions.
            tSql &= ") "
        End If
        If Len(Trim(lWord)) > 0 Then
            tSql &= getSqlRange(3, " and tableid+cname ", lWord, "", "")
        End If
        If Len(sWrkAssStr) > 0 Then
            tSql &= sWrkAssStr
        End If
        tSql &= " order by tableid "
        ' The result is read through slot 73, and each row is listed as trimmed "tableid-cname".
        Call tableOpen(1, 73, tSql, "")
        tTab = tableGetSource(73)
        lCombo.Items.Clear()
        For Each myRow In tTab.Rows()
            lCombo.Items.Add(Trim(myRow.Item("tableid")) & "-" & Trim(myRow.Item("cname")))
        Next
    End Sub

    ''' <summary>
    ''' Decodes the codes offered by setSmpCombo. The ones digit filters sdelmk (0 gives =0, 1 gives
    ''' &gt;0, anything else no filter), and the tens digit filters ssmpmk the same way. Each filter
    ''' is applied only when the field set has that marker. For example, "12" adds no delete filter
    ''' and adds "ssmpmk&gt;0". A "." is appended to the alias if it lacks one; with no condition
    ''' the result is the unset (Nothing) string, which &amp; and Len treat as empty.
    ''' </summary>
    Public Shared Function getSmpRelSql(lCombo As ComboBox, lAlias1 As String, lFld As gFldRelType) As String
        Dim mySql As String
        Dim myAlias As String
        Dim myCut As Double

        If Len(lAlias1) > 0 Then
            myAlias = Trim(lAlias1)
            If InStr(lAlias1, ".") = 0 Then
                myAlias &= "."
            End If
        End If
        If lFld.delMk > 0 Then
            myCut = Val(lCombo?.Text) Mod 10
            If myCut = 0 Then
                mySql &= " and " & myAlias & "sdelmk=0 "
            ElseIf myCut = 1 Then
                mySql &= " and " & myAlias & "sdelmk>0 "
            End If
        End If
        If lFld.SmpMk > 0 Then
            myCut = Int(Val(lCombo?.Text) / 10)
            If myCut = 0 Then
                mySql &= " and " & myAlias & "ssmpmk=0 "
            ElseIf myCut = 1 Then
                mySql &= " and " & myAlias & "ssmpmk>0 "
            End If
        End If
        getSmpRelSql = mySql
    End Function

    Public Shared Sub setSmpCombo(ByRef lCombo As ComboBox, lFld As gFldMainAtr)
        Dim lText As String

        lText = lCombo.Text
        lCombo.Items.Clear()
        lCombo.Items.Add("0 -預設模式(母體)")
        ' AndAlso binds tighter than OrElse, so the full list appears when both markers are set,
        ' or when RelMax > 0 regardless of the markers.
        If lFld.delMk > 0 AndAlso lFld.smpMk > 0 OrElse lFld.RelMax > 0 Then
            lCombo.Items.Add("1 -已刪除資料(母體)")
            lCombo.Items.Add("2 -全部資料(母體)")

            lCombo.Items.Add("10-預設模式(非母體)")
            lCombo.Items.Add("11-已刪除資料(非母體)")
            lCombo.Items.Add("12-全部資料(非母體)")

            lCombo.Items.Add("20-預設模式")
            lCombo.Items.Add("21-已刪除資料")
            lCombo.Items.Add("22-全部資料")
        ElseIf lFld.delMk > 0 Then
            lCombo.Items.Add("1 -已刪除資料(母體)")
            lCombo.Items.Add("2 -全部資料(母體)")
        ElseIf lFld.smpMk > 0 Then
            lCombo.Items.Add("10-非母體")
            lCombo.Items.Add("20-全部資料")
        End If
        lCombo.Text = lText
    End Sub
    ''' <summary>
    ''' For chk 13, codeType names one or two columns of lCurRow, separated by a comma. A comma at
    ''' position 0 counts as no separator. With one column, only "%" in the code name is replaced by
    ''' its value.
    ''' </summary>
    Public Shared Function getRawName(ByRef lCurDef() As gFldDefType, ByVal lIdx As Integer, ByVal lCurRow As DataRow, lType As Integer, lMod As Integer, lVal As String, lPos1 As Integer, lPos2 As Integer) As String
        Dim tCodeName As String, tVal As String
        Dim myType As String
        Dim sepPos As Integer, csType1 As String, csType2 As String
        Dim fVal As String, sVal As String, i As Integer
        Dim esbParts(9) As String, sHashStr As String, esbL As Integer

        tCodeName = comCode.getCodeName(lType, lMod, lVal, lPos1, lPos2)
        If lCurDef(lIdx).chk <> 13 Then
            Return tCodeName
        End If
        ' Special handling of code13
        myType = lCurDef(lIdx).codeType
        sepPos = myType.IndexOf(","c)

        csType1 = If(sepPos > 0, myType.Substring(0, sepPos).Trim(), myType.Trim())
        csType2 = If(sepPos > 0, myType.Substring(sepPos + 1).Trim(), "")

        fVal = If(csType1.Length > 0, CStr(lCurRow(csType1)), "")
        sVal = If(csType2.Length > 0, CStr(lCurRow(csType2)), "")
        If csType2 = "" Then
            If csType1.Length > 0 Then tCodeName = tCodeName.Replace("%", fVal)
            Return tCodeName
        End If
        ' esbParts(n) is the second value left-padded with zeros to width n; padding never
        ' truncates, so "12345" stays unchanged for "#3".
        For i = 1 To 9
            esbParts(i) = sVal.PadLeft(i, "0"c)
        Next
        Dim sb As New Text.StringBuilder(tCodeName.Length * 2)
        esbL = tCodeName.Length - 1
        ' Rewrites the template character by character: "%" becomes the first value, "#n" (n from
        ' 1 to 9) the padded second value, and a "#" followed by anything else the unpadded second
        ' value. For example, "#3-%" with values "A" and "7" gives "007-A".
        For i = 0 To esbL
            Select Case tCodeName(i)
                Case "#"c
                    If i + 1 < tCodeName.Length Then
                        Dim digit As Integer = AscW(tCodeName(i + 1)) - AscW("0"c)
                        If digit >= 1 AndAlso digit <= 9 Then
                            sb.Append(esbParts(digit))
                            i += 1 ' skip digit
                            Continue For
                        End If
                    End If
                    sb.Append(sVal)
                Case "%"c
                    sb.Append(fVal)
                Case Else
                    sb.Append(tCodeName(i))
            End Select
        Next

        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Without a row there are no values to substitute, so for a chk 13 name containing "#" the
    ''' "#1" to "#9" markers are removed first, then lone "#", "%" and parentheses. Removing the
    ''' "#n" pairs first also removes their digits; "(#3)%" becomes "". Names with "%" but no "#"
    ''' are left unchanged.
    ''' </summary>
    Public Shared Function getRawName(ByRef lCurDef() As gFldDefType, ByVal lIdx As Integer, ByVal lType As Integer, lMod As Integer, lVal As String, lPos1 As Integer, lPos2 As Integer) As String
        Dim tCodeName As String

        tCodeName = comCode.getCodeName(lType, lMod, lVal, lPos1, lPos2)

        ' Special handling of code13
        If lCurDef(lIdx).chk = 13 AndAlso InStr(tCodeName, "#") > 0 Then
            For j = 1 To 9
                tCodeName = tCodeName.Replace("#" & Format(j, ""), "")
            Next
            tCodeName = tCodeName.Replace("#", "")
            tCodeName = tCodeName.Replace("%", "")
            tCodeName = tCodeName.Replace("(", "")
            tCodeName = tCodeName.Replace(")", "")

        End If
        Return tCodeName
    End Function

    ''' <summary>
    ''' Fills a temporary ComboBox through the ComboBox overload, so the grid column gets the same
    ''' entries; comCode.setCombo then copies them into the column.
    ''' </summary>
    Public Shared Sub setFldidCombo(lType As Integer, lFld As gFldMainAtr, lCurDef() As gFldDefType, ByRef lCombo As DataGridViewComboBoxColumn)
        Dim myList As ComboBox

        myList = New ComboBox
        Call setFldidCombo(lType, lFld, lCurDef, myList)

        comCode.setCombo(myList, lCombo)
    End Sub


    Public Shared Function readRelDef(lIdx As Integer, lcurRow As DataRow, lFld As gFldMainAtr, lCurDef() As gFldDefType, _
                               gOldDef() As gFldDefType, LRelDef() As gFldRelType, LComboStr() As String, _
              LComIdx As Integer, lFldStr As String, lOutStr As String, lSspType As Integer, lMaster As String, lGrid As DataGridView) As String
        Return ""
    End Function
    ''' <summary>
    ''' Returns the ym column of the first srs05 row for the given kinds, read through slot 50, or 0
    ''' when the query does not open.
    ''' </summary>
    Public Shared Function getSurYM(lKind As Integer) As Integer
        Dim myTab As DataTable
        Dim tSql As String

        tSql = "select * from srs05 where kinds=" & Format(lKind, "0")
        If tableOpen(1, 50, tSql, "srs05") Then
            myTab = tableGetSource(50)
            getSurYM = myTab.Rows(0)("ym")
        Else
            getSurYM = 0
        End If
    End Function
    ''' <summary>
    ''' When stc07 has no row for the field, a new row is created with zero and empty defaults and
    ''' returned without being added to the table, so callers can read these columns without null
    ''' checks.
    ''' </summary>
    Public Shared Function getFldTable(ByVal lFldid As Integer) As DataRow
        Dim tSql As String
        Dim myTab As DataTable
        Dim myRow As DataRow

        tSql = "select * from stc07 where fldid=" & Format(lFldid, "0")
        myTab = tableOpenDup(0, 1, tSql, "stc07")
        If myTab.Rows.Count > 0 Then
            getFldTable = myTab.Rows(0)
        Else
            myRow = myTab.NewRow
            myRow.Item("fldid") = 0
            myRow.Item("attr") = 0
            myRow.Item("autocode") = 0
            myRow.Item("validyyf") = 0
            myRow.Item("validmmf") = 0
            myRow.Item("validyyt") = 0
            myRow.Item("validmmt") = 0
            myRow.Item("chiname") = ""
            myRow.Item("fldformat") = ""
            myRow.Item("codenm1") = ""
            myRow.Item("codenm2") = ""
            myRow.Item("codenm3") = ""
            myRow.Item("codenm4") = ""
            myRow.Item("codenm5") = ""
            myRow.Item("codetype1") = 0
            myRow.Item("codetype2") = 0
            myRow.Item("codetype3") = 0
            myRow.Item("codetype4") = 0
            myRow.Item("codetype5") = 0
            getFldTable = myRow
        End If
    End Function

    ''' <summary>
    ''' Each comma-separated entry is either a single code, expanded to its descendants by
    ''' getCodeItemSql, or a range "x-z" that collects the descendant lists of every cached code
    ''' between x and z inclusive. For example, "3,5-7" gives 3's list followed by those of 5, 6 and
    ''' 7. Overlapping entries are not de-duplicated, and an empty result returns "0".
    ''' </summary>
    Public Shared Function getCodeItemSqlText(lCodeType As Integer, lCodeVal As String) As String
        Dim tAss() As String
        Dim i As Integer, j As Integer
        Dim mySb As New Text.StringBuilder
        Dim myId As Integer
        Dim x As Integer
        Dim z As Integer

        tAss = Split(lCodeVal, ",")
        With mySb
            For j = 0 To tAss.Length - 1
                If InStr(tAss(j), "-") > 0 Then
                    ' Called only to make sure this code type is loaded into gCodeMkList before
                    ' the cache is read directly below.
                    Call getCodeItemSql(lCodeType, 0)
                    With Split(tAss(j), "-")
                        x = Val(.GetValue(0))
                        z = Val(.GetValue(1))
                    End With
                    For i = 0 To subCom.gCodeMkCnt - 1
                        If lCodeType = subCom.gCodeMkList(i).codeType Then
                            myId = i
                            Exit For
                        End If
                    Next
                    With subCom.gCodeMkList(myId)
                        For i = 0 To .cnt - 1
                            If .codemk(i) >= x AndAlso .codemk(i) <= z Then
                                mySb.Append(",").Append(.sql(i))
                            End If
                        Next
                    End With

                Else
                    mySb.Append(",").Append(getCodeItemSql(lCodeType, Val(tAss(j))))
                End If
            Next
        End With
        If mySb.Length > 0 Then
            ' Drops the leading comma added before the first part.
            getCodeItemSqlText = Mid(mySb.ToString, 2)
        Else
            getCodeItemSqlText = "0"
        End If

    End Function

    ''' <summary>
    ''' Looks up or loads the code type in the shared cache, then returns the cached list for
    ''' lCodeVal, or lCodeVal itself as text when it is not in the list.
    ''' </summary>
    Public Shared Function getCodeItemSql(lCodeType As Integer, lCodeVal As Integer) As String
        Dim i As Integer
        Dim myId As Integer
        Dim myRow As DataRow
        Dim myTab As DataTable
        Dim j As Integer, myLvl As Integer
        Dim j1 As Integer
        Dim mySb As Text.StringBuilder

        myId = -1
        For i = 0 To subCom.gCodeMkCnt - 1
            If lCodeType = subCom.gCodeMkList(i).codeType Then
                myId = i
                Exit For
            End If
        Next
        If myId < 0 Then
            ' Once more than 50 types are cached, the whole cache is discarded and the array is
            ' shrunk to 11 slots. The array grows by 10 whenever the count reaches a multiple of
            ' 10.
            If subCom.gCodeMkCnt > 50 Then
                subCom.gCodeMkCnt = 0
                ReDim subCom.gCodeMkList(10)
            End If
            myId = subCom.gCodeMkCnt
            If subCom.gCodeMkCnt Mod 10 = 0 Then
                ReDim Preserve subCom.gCodeMkList(subCom.gCodeMkCnt + 10)
            End If
            subCom.gCodeMkList(myId) = New subCom.CodeMkType
            subCom.gCodeMkCnt += 1
            With subCom.gCodeMkList(myId)
                mySb = New Text.StringBuilder
                If tableOpen(1, 39, "select * from stc19 where codetype=" & Format(lCodeType, "0") & "  order by codeseq", "") Then
                    myTab = tableGetSource(39)
                    myLvl = myTab.Rows.Count
                    .codeType = lCodeType
                    .cnt = myLvl
                    ReDim .codemk(myLvl)
                    ReDim .codeLvl(myLvl)
                    ReDim .sql(myLvl)
                    j = 0
                    For Each myRow In myTab.Rows
                        .codemk(j) = myRow.Item("codemk")
                        .codeLvl(j) = myRow.Item("codelvl")
                        j += 1
                    Next
                    ' sql(i) lists codemk(i) followed by each later code with a deeper (greater)
                    ' level, stopping at the first code whose level is the same or shallower. For
                    ' example, codes 10, 11, 12, 20 with levels 1, 2, 2, 1 give "10,11,12", "11",
                    ' "12" and "20".
                    For i = 0 To myLvl - 1
                        j1 = .codeLvl(i)
                        mySb.Clear()
                        mySb.Append(.codemk(i))
                        For j = i + 1 To myLvl - 1
                            If j1 >= .codeLvl(j) Then
                                Exit For
                            Else
                                mySb.Append(",").Append(.codemk(j))
                            End If
                        Next
                        .sql(i) = mySb.ToString
                    Next
                End If
            End With
        End If
        With subCom.gCodeMkList(myId)
            For i = 0 To .cnt - 1
                If lCodeVal = .codemk(i) Then
                    getCodeItemSql = .sql(i)
                    Exit Function
                End If
            Next
        End With
        getCodeItemSql = Format(lCodeVal, "0")
    End Function
    ''' <summary>
    ''' With code filters active (gCodeAMax &gt; 0), each positive field id becomes " or (fldid=N
    ''' and codeX conditions)", with a condition for each of its five code types that has an
    ''' assigned value. Otherwise each id becomes ",N". Entries that are not positive numbers are
    ''' skipped.
    ''' </summary>
    Public Shared Function getFldRange(lFldList As String) As String
        Dim tRange As String
        Dim i As Integer
        Dim j As Integer
        Dim myDef As FldType

        ReDim gFldRangeSql(10)
        gFldRangeSqlCnt = 0

        If Len(lFldList) = 0 Then
            getFldRange = ""
            Exit Function
        End If
        tRange = ""
        Dim myAss() As String = lFldList.Split(","c)
        Dim myAll As New Text.StringBuilder
        With New Text.StringBuilder
            For i = 0 To myAss.Length - 1
                If Val(myAss(i)) > 0 Then
                    If gCodeAMax > 0 Then
                        myDef = getFldAttr(myAss(i))
                        .Append(" or (fldid=" & Format(Val(myAss(i)), "0"))
                        For j = 0 To 4
                            If myDef.codeType(j + 1) > 0 Then
                                For k = 1 To gCodeAMax
                                    If gCodeAType(k) = myDef.codeType(j + 1) Then
                                        .Append(getDefSqlParse(1, " and ", "code" & Format(j + 1, ""), gCodeAValue(k)))
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        .Append(")")
                    Else
                        .Append(",").Append(myAss(i))
                    End If
                    ' A chunk is flushed to gFldRangeSql every sixth list position. The position
                    ' counts skipped entries too, so a chunk can hold fewer than six ids.
                    ' Mid(...,4) strips the leading " or", and Mid(...,2) strips the leading ",".
                    If i Mod 6 = 5 Then
                        If gCodeAMax > 0 Then
                            myAll.Append(.ToString)
                            gFldRangeSql(gFldRangeSqlCnt) = " ( " & Mid(.ToString, 4) & ") "
                        Else
                            gFldRangeSql(gFldRangeSqlCnt) = " fldid in  ( " & Mid(.ToString, 2) & ") "
                        End If

                        gFldRangeSqlCnt += 1
                        If gFldRangeSqlCnt Mod 10 = 0 Then
                            ReDim Preserve gFldRangeSql(gFldRangeSqlCnt + 10)
                        End If

                        .Clear()
                    End If
                End If
            Next
            ' The remainder after the last full chunk becomes one more chunk. In code-filter mode
            ' the return value ORs every field together.
            If gCodeAMax > 0 Then
                myAll.Append(.ToString)
                If myAll.Length > 0 Then
                    tRange = " ( " & Mid(myAll.ToString, 4) & ") "
                End If
                If .Length > 0 Then
                    gFldRangeSql(gFldRangeSqlCnt) = " ( " & Mid(.ToString, 4) & ") "
                    gFldRangeSqlCnt += 1
                End If
            Else
                If Len(lFldList) > 0 Then
                    ' Without code filters, the return uses the raw list minus its first
                    ' character, so ",5,6" gives " fldid in (5,6)".
                    tRange = " fldid in (" & Mid(lFldList, 2) & ")"
                End If
                If .Length > 0 Then
                    gFldRangeSql(gFldRangeSqlCnt) = " fldid in  ( " & Mid(.ToString, 2) & ") "
                    gFldRangeSqlCnt += 1
                End If
            End If
        End With
        getFldRange = tRange
    End Function


    ''' <summary>
    ''' Adds lPlusMM months to a yyyymm-style value and carries into the year; month 0 is treated as
    ''' month 12 of the same year. For example, 511 plus 3 months gives 602, and 601 minus 1 gives
    ''' 512.
    ''' </summary>
    Public Shared Function getYM(lYM As Integer, lPlusMM As Integer) As Integer
        Dim tYY As Integer
        Dim tMM As Integer

        tYY = Int(lYM / 100)
        tMM = lYM Mod 100

        If tMM = 0 Then
            tMM = 12
        End If
        tMM += lPlusMM
        Do While tMM > 12
            tMM -= 12
            tYY += 1
        Loop
        Do While tMM <= 0
            tMM += 12
            tYY -= 1
        Loop
        getYM = tYY * 100 + tMM
    End Function
    ''' <summary>
    ''' A " / " suffix is split off first and re-appended unchanged, so hyphens inside it survive.
    ''' The rest is cut at its last ASCII "-" and then at its last full-width "－"; for example,
    ''' "Name-12 / x" gives "Name / x".
    ''' </summary>
    Public Shared Function getFldName(lKind As Integer, lName As String) As String
        Dim tSpecDef As String = ""

        If InStr(lName, " / ") > 0 Then
            tSpecDef = Mid(lName, InStr(lName, " / "))
            lName = Mid(lName, 1, InStr(lName, " / ") - 1)
        End If

        If InStr(lName, "-") > 0 Then
            lName = Mid(lName, 1, InStrRev(lName, "-") - 1)
        End If
        If InStr(lName, "－") > 0 Then
            lName = Mid(lName, 1, InStrRev(lName, "－") - 1)
        End If

        getFldName = Trim(lName) & tSpecDef
    End Function

End Class
