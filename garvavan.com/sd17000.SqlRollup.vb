' Rolls up one field's rows for a single yy/mm/dd key into class totals. Source rows are copied
' into a temporary table, and one class is built per code column and code value from the gCodeDef
' definitions. Each class then gets a summed (or min/max) row that carries that code value in
' place of the ranged codes. Up to ten passes use batched count queries to find totals that no
' longer match their inputs and rebuild only those. The temporary table is then written back to
' the source, either incrementally or by replacing every total row.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.RegularExpressions
Imports garvavan.ToolBase
Imports Spire.Xls
Imports Spire.Pdf
Imports Spire.Pdf.Graphics
Imports garvavan.SXUTIL
Imports garvavan.ClassLib
Imports Microsoft.Win32
Imports System.Net.NetworkInformation
Imports System.Drawing.Imaging
Imports System.Net.Sockets
Imports Newtonsoft.Json.Linq
Imports System.Windows.Forms.DataVisualization.Charting
Imports CompareMethod = Microsoft.VisualBasic.CompareMethod

Partial Public Class sd17000
    Inherits stdForm

    ''' <summary>
    ''' lOrgFile names the source table and lYY, lMM and lDD select the date key; they are spliced
    ''' into SQL text through setFormat. Work is queued with executeSqlBatch and flushed by
    ''' executeSqlCommit, so statement order matters.
    ''' </summary>
    Public Sub SD1700_P410_ProcSql(ByVal lType As Integer, ByVal lOrgFile As String, ByVal lYY As String, ByVal lMM As String, ByVal lDD As String)
        ''lOrgFile 為from的來源檔案
        ''目前只有 lType=1  lType==2  應無效
        Dim lClassCnt As Integer
        Dim lClassVar(), lClassVal1(), lClassVal2() As Integer
        Dim L1, L2, L3, L4, I, j As Integer
        Dim lSqlCommandA, lSqlWhere, lSqlWhere1, lInsT1Sql, lSqlTransfer As String
        Dim lSqlCommandB(), lSqlCommandB2(), lInsSql(), lUpdSql(), lSqlCommand2(), lSqlCommand3() As String
        Dim lGroupByStr, lSelectStr, lSelectStr2, lNumStr, lJoinStr, lWhereStr As String
        Dim lInsSql2() As String
        Dim lQty1() As Integer
        Dim lIndexMark As Integer
        Dim lFldName, sqlstr, lM02Form, lCheckSql, lCheck2Sql, lCheck3Sql, lFunName, sqlmail As String
        Dim lSum() As String
        Dim mySqlStr As New System.Text.StringBuilder
        Dim mySqlStr2 As New System.Text.StringBuilder
        Dim mySqlStr3 As New System.Text.StringBuilder
        Dim mySqlStr2Code2 As String
        Dim mySqlStr3Code2 As String

        Dim ldt As DataTable
        Dim lrow1 As DataRow
        Dim lDeleteMark1 As Integer

        ' lFldName serves as a progress trail; letters and counters are appended at each stage and
        ' the trail is included in both error mails.
        lFunName = gFunId & "sd17000 "
        lM02Form = lOrgFile
        lDeleteMark1 = 0
        lFldName = "A" & Format(gWFldid, "")
        On Error Resume Next
        setProgress(gWCurVal)  ''進度
        ' With no code definitions in any of the five code columns there is nothing to group, so
        ' the method returns before touching the database.
        If gCodeCnt(1) = 0 AndAlso gCodeCnt(2) = 0 AndAlso gCodeCnt(3) = 0 AndAlso gCodeCnt(4) = 0 AndAlso gCodeCnt(5) = 0 Then
            Exit Sub
        End If
' errore2 resumes here after a null-reference error, once the temp table and lClassCnt have been
' reset.
tryAgain:
        L1 = Val(gWFldid)
        ' Commits whatever an earlier step left in the batch, so the copy below starts from
        ' committed data.
        executeSqlCommit()
        On Error GoTo errore
        ' Key filter reused by nearly every statement below; gCodeAFldSql is appended unchanged.
        lSqlWhere1 = " where fldid=" & Format(gWFldid, "0") & " and yy=" & setFormat(lYY, "0") & " and mm=" & setFormat(lMM, "0") & " and dd=" & setFormat(lDD, "0") & gCodeAFldSql

        ' Records that a temporary table is in use, which enables the write-back block at the end.
        lDeleteMark1 = 1
        lM02Form = getM02TmpFile()
nextTransfer:

        ' Only rows with transdate>0 are copied; rows with transdate=0 are the generated totals,
        ' which are rebuilt from scratch.
        lSqlCommandA = "insert into " & lM02Form & " select *  from " & lOrgFile & gM02WithL & lSqlWhere1 & " and transdate>0 "
        lSqlTransfer = lSqlCommandA
        L2 = executeSql(1, lSqlCommandA)
        ' A zero result is taken to mean nothing was copied for this key.
        If L2 = 0 Then
            Select Case Val(lMM)
                Case 0
                    If gYearMark > 0 Then
                        Exit Sub
                    End If
                    ' For a yearly key (mm=0) the count is redone with "mm=0" swapped for "mm>0",
                    ' so monthly rows keep the roll-up alive. For example, "... and mm=0 and dd=0"
                    ' becomes "... and mm>0 and dd=0".
                    lCheckSql = "select count(*)  from " & lOrgFile & gM02WithL & lSqlWhere1 & " and transdate>0 "
                    lCheck2Sql = "mm=0"
                    lCheck3Sql = "mm>0"
                    lSqlCommandA = getReplace(lCheckSql, lCheck2Sql, lCheck3Sql)
                    If tableOpen(1, 20, lSqlCommandA, lOrgFile) Then
                        lrow1 = tableGetSource(20).Rows(0)
                        If Not IsDBNull(lrow1(0)) Then
                            L2 = lrow1(0)
                        End If
                    End If
            End Select
        End If

        ' Still nothing to roll up: the existing total rows (transdate=0) for this key are marked
        ' with getDelM02Val's set clause and the method ends.
        If L2 = 0 Then
            lSqlCommandA = "update " & lOrgFile & getDelM02Val("") & lSqlWhere1 & " and transdate=0 "
            executeSqlBatch(1, lSqlCommandA)
            Exit Sub
        End If

        ' Groups the definitions into classes keyed by code column and codeVal, starting at level
        ' gMaxLvl and going down to 0, so higher-level classes get lower indexes. lSum collects
        ' each class's "from-to" ranges; for example, two code2 definitions with codeVal 7 and
        ' ranges 100-199 and 300-399 give one class with lSum "100-199,300-399".
        ReDim Preserve lSum(50), lClassVal2(50), lClassVal1(50)
        For I = gMaxLvl To 0 Step -1
            For L1 = 5 To 1 Step -1
                If gCodeCnt(L1) > 0 Then
                    For L2 = gCodeCnt(L1) To 1 Step -1
                        If gCodeDef(L1, L2).level = I Then
                            L3 = 0
                            For L4 = 1 To lClassCnt
                                If lClassVal1(L4) = L1 AndAlso lClassVal2(L4) = gCodeDef(L1, L2).codeVal Then
                                    L3 = L4
                                    lSum(L4) = lSum(L4) & "," & Format(gCodeDef(L1, L2).valFrom, "0") & "-" & Format(gCodeDef(L1, L2).valTo, "")
                                    Exit For
                                End If
                            Next
                            If L3 = 0 Then
                                lClassCnt = lClassCnt + 1
                                ' The arrays start at 51 slots (0..50) and grow by 50 each time
                                ' the count reaches a multiple of 50, so index lClassCnt always
                                ' exists before it is written.
                                If lClassCnt Mod 50 = 0 Then
                                    ReDim Preserve lSum(lClassCnt + 50), lClassVal2(lClassCnt + 50), lClassVal1(lClassCnt + 50)

                                End If
                                lSum(lClassCnt) = Format(gCodeDef(L1, L2).valFrom, "0") & "-" & Format(gCodeDef(L1, L2).valTo, "")
                                lClassVal2(lClassCnt) = gCodeDef(L1, L2).codeVal
                                lClassVal1(lClassCnt) = L1
                            End If
                        End If
                    Next
                End If
            Next
        Next
        ReDim lClassVar(lClassCnt)
        lFldName = lFldName & "c" & Format(lClassCnt, "")
        ' The aggregate used for both the inserted totals and the staleness check: a sum rounded
        ' to 8 places by default, or min or max.
        Select Case gWAttr
            Case 3 '合計
                lNumStr = "round(sum(num),8)"
            Case 5 'min
                lNumStr = "min(num)"
            Case 6
                lNumStr = "max(num)"
            Case Else
                lNumStr = "round(sum(num),8)"
        End Select

        ReDim lInsSql2(lClassCnt + 1), lSqlCommand3(lClassCnt + 1), lUpdSql(lClassCnt + 1), lInsSql(lClassCnt + 1)
        ReDim lSqlCommandB(lClassCnt + 1), lSqlCommandB2(lClassCnt + 1)
        ' lSqlCommand2 holds the batched count queries, one for every ten classes; lIndexMark
        ' counts how many are filled.
        ReDim lQty1(lClassCnt + 1), lSqlCommand2(lClassCnt)
        lIndexMark = 0
        mySqlStr.Clear()
        gString = ""

        For L1 = 1 To lClassCnt
            ' Range filter on the class's code column built from lSum by getDefSqlParse.
            lSqlWhere = getDefSqlParse(1, " and ", "code" & Format(lClassVal1(L1), "0"), lSum(L1))
            ''rowcnt
            lSqlCommandA = "select count(*) from " & lM02Form & lSqlWhere1 & lSqlWhere
            lSelectStr = "select " & setFormat(gWFldid, "0")
            lGroupByStr = ""

            lWhereStr = ""
            mySqlStr2Code2 = ""
            mySqlStr3Code2 = ""
            lJoinStr = ""

            mySqlStr2.Clear()
            mySqlStr3.Clear()
            lFldName = lFldName & "e" & Format(L1, "")
            ' For each of the five code columns, the class's own column is replaced by the
            ' constant codeVal and filtered by its ranges; the other columns pass through, are
            ' grouped on, and correlate the outer alias c with the inner alias b. For example,
            ' class code2=7 selects "fldid,code1,7,code3,code4,code5" and groups by code1, code3,
            ' code4 and code5.
            For L4 = 1 To 5
                If L4 = lClassVal1(L1) Then
                    lSelectStr = lSelectStr & "," & Format(lClassVal2(L1), "0")
                    lWhereStr = lWhereStr & getDefSqlParse(1, " and ", "code" & Format(lClassVal1(L1), "0"), lSum(L1))
                    mySqlStr2.Append(" and b.code").Append(Format(lClassVal1(L1), "0")).Append("=").Append(Format(lClassVal2(L1), "0"))
                    mySqlStr3.Append(getDefSqlParse(1, " and ", "b.code" & Format(lClassVal1(L1), "0"), lSum(L1)))
                    lJoinStr = lJoinStr & " and code" & Format(L4, "") & "=" & Format(lClassVal2(L1), "0")
                Else
                    lSelectStr = lSelectStr & ",code" & Format(L4, "0")
                    mySqlStr2.Append(" And c.code").Append(Format(L4, "0")).Append("=b.code").Append(Format(L4, "0"))
                    mySqlStr3.Append(" And c.code").Append(Format(L4, "0")).Append("=b.code").Append(Format(L4, "0"))
                    lGroupByStr = lGroupByStr & ",code" & Format(L4, "0")
                End If
            Next

            ' Picks out the class's existing total rows, those whose class column already equals
            ' codeVal.
            lSelectStr2 = " and code" & Format(lClassVal1(L1), "0") & "=" & Format(lClassVal2(L1), "0")
            mySqlStr2Code2 = mySqlStr2.ToString
            mySqlStr3Code2 = mySqlStr3.ToString

            ' Staleness rule for a total row c compared with the freshly computed x. With FMinMk
            ' checked, only a value above the aggregate counts as stale. Otherwise a value below
            ' it counts, and so does any difference once a negative input or a postmk flag is
            ' seen.
            If FMinMk.Checked Then
                lInsT1Sql = lSelectStr2 & " And c.num > x.sumnum"
            Else
                lInsT1Sql = lSelectStr2 & " And  (c.num<x.sumnum or ((x.minnum <0 or x.postmk1='1') and c.num<>x.sumnum)) "
            End If

            lSqlCommandB(L1) = lInsT1Sql
            ' For each total row c, the cross apply recomputes from in-range rows b that share c's
            ' other codes. It returns the aggregate, the sum of negative values, and a flag set
            ' when any input is negative or has postmk='1'.
            lSqlCommandB2(L1) = " cross apply (Select " & lNumStr & " sumnum, sum(case when num<0 then num else 0 end ) minnum,max(case when num<0 or postmk='1' then '1' else '' end ) postmk1 from " & lM02Form & " b " & lSqlWhere1 & mySqlStr3Code2 & ") x "

            ' Each class adds one "idx, count of stale totals" select to a union; Mid(...,7) later
            ' strips the leading " union".
            mySqlStr.Append(" union Select ").Append(Format(L1, "")).Append(" idx, count(*) cnt from ").Append(lM02Form).Append(" c ").Append(lSqlCommandB2(L1)).Append(lSqlWhere1).Append(lSqlCommandB(L1))

            ' Flushes every ten classes into one query; for example, 23 classes give queries for
            ' 1-10 and 11-20, and classes 21-23 are flushed after the loop.
            If L1 Mod 10 = 0 Then
                lSqlCommand2(lIndexMark) = Mid(mySqlStr.ToString, 7)
                lIndexMark += 1
                mySqlStr.Clear()
            End If

            ' Insert for the class total: premk ' ', postmk '1' when any input is negative or
            ' flagged, and transdate 0 so it is treated as a generated row.
            lInsSql(L1) = "insert into " & lM02Form & " ( fldid, code1, code2, code3, code4, code5, yy, mm, dd, num, premk, postmk,transdate )  "
            lInsSql(L1) = lInsSql(L1) & lSelectStr & "," & setFormat(lYY, "0") & "," & setFormat(lMM, "0") & "," & setFormat(lDD, "0")
            lInsSql(L1) = lInsSql(L1) & "," & lNumStr
            lInsSql(L1) = lInsSql(L1) & ",' ',max(case when num<0 or postmk='1' then '1' else '' end ) ,0  from " & lM02Form & " c " & lSqlWhere1

            lInsSql(L1) = lInsSql(L1) & lWhereStr

            ' Skips groups that already have a total row with this code value, so repeated passes
            ' do not duplicate totals.
            lInsSql(L1) = lInsSql(L1) & " and not exists (select * from " & lM02Form & " b " & lSqlWhere1 & mySqlStr2Code2 & ")"

            lInsSql(L1) = lInsSql(L1) & " group by " & Mid(lGroupByStr, 2)

            ' In update mode, each class's existing totals are removed from the temp table and the
            ' source's matching rows get transdate 0, so they are rebuilt in full by the passes.
            If gFUpdate Then '有合計金額時
                lUpdSql(L1) = "delete " & lM02Form
                lUpdSql(L1) = lUpdSql(L1) & lSqlWhere1
                lUpdSql(L1) = lUpdSql(L1) & lJoinStr
                ' This subquery is not correlated to the deleted row: a total row is deleted
                ' whenever any in-range row exists for the key.
                lUpdSql(L1) = lUpdSql(L1) & " and  exists (select * from " & lM02Form & " b " & lSqlWhere1 & lWhereStr & ")"

                lSqlCommand3(L1) = "update a set transdate=0  from " & lOrgFile & " a "
                lSqlCommand3(L1) = lSqlCommand3(L1) & lSqlWhere1 & lJoinStr & " and a.transdate>0 "
                lSqlCommand3(L1) = lSqlCommand3(L1) & " and  exists (select * from " & lM02Form & " b "
                ' The key filter is rewritten with getReplace to use alias b, column by column, so
                ' it applies to the subquery table rather than the updated source row a.
                lCheck2Sql = lSqlWhere1 & lWhereStr
                lCheck3Sql = "fldid"
                lCheckSql = "b.fldid"
                lCheck2Sql = getReplace(lCheck2Sql, lCheck3Sql, lCheckSql)
                lCheckSql = "code"
                lCheck3Sql = "b.code"
                lCheck2Sql = getReplace(lCheck2Sql, lCheckSql, lCheck3Sql)
                lCheck3Sql = "yy"
                lCheckSql = "b.yy"
                lCheck2Sql = getReplace(lCheck2Sql, lCheck3Sql, lCheckSql)
                lCheckSql = "mm"
                lCheck3Sql = "b.mm"
                lCheck2Sql = getReplace(lCheck2Sql, lCheckSql, lCheck3Sql)
                lCheck3Sql = "dd"
                lCheckSql = "b.dd"
                lCheck2Sql = getReplace(lCheck2Sql, lCheck3Sql, lCheckSql)
                ' Code columns not already in the rewritten filter (all but the class column, for
                ' example) are tied by a.codeN=b.codeN, which matches the source row to its own
                ' group.
                For L4 = 1 To 5
                    If InStr(lCheck2Sql, "code" & Format(L4, ""), CompareMethod.Text) = 0 Then
                        lCheck2Sql = lCheck2Sql & " and a.code" & Format(L4, "") & "=b.code" & Format(L4, "")
                    End If
                Next
                lCheck2Sql = lCheck2Sql & ")"
                lSqlCommand3(L1) = lSqlCommand3(L1) & lCheck2Sql
            End If
        Next L1

        ' The deletes and transdate resets are committed before the first pass so that the inserts
        ' see the cleared state.
        If gFUpdate Then
            For L1 = 1 To lClassCnt
                If Len(lUpdSql(L1)) > 0 Then
                    executeSqlBatch(1, lUpdSql(L1))
                    executeSqlBatch(1, lSqlCommand3(L1))
                End If
            Next
            executeSqlCommit()
        End If


        ' Queues the last partial group of fewer than ten classes.
        If mySqlStr.Length > 0 Then
            lSqlCommand2(lIndexMark) = Mid(mySqlStr.ToString, 7)
            lIndexMark += 1
        End If
rerun99:
        On Error GoTo errore2
        ' L2 now totals the batch count over every pass; it later decides whether the detailed
        ' comparison runs.
        L2 = 0
        lFldName = lFldName & "G "
        gBatSqlCnt(1) = 0
        ' Pass 1 runs every class insert. Later passes run the count queries and redo only classes
        ' flagged in lQty1, because a row inserted for one class can fall inside another class's
        ' range. The loop ends early once nothing is flagged or a pass changes nothing.
        For L1 = 1 To 10
            I = 0
            ' Clears the flags so that each pass reflects only the current counts.
            ReDim lQty1(lClassCnt + 1)
            If L1 > 1 Then
                If lIndexMark > 0 Then
                    For j = 0 To lIndexMark - 1
                        tableOpen(1, 16, lSqlCommand2(j), lM02Form)
                        ldt = tableGetSource(16)
                        For Each lrow1 In ldt.Rows
                            If Not IsDBNull(lrow1("cnt")) Then
                                If lrow1("cnt") > 0 Then
                                    lQty1(lrow1("idx")) = 1
                                    I = 1
                                End If
                            End If
                        Next
                    Next
                End If

            End If
            L3 = 0
            lFldName = "M" & Format(L1, "")
            If I > 0 OrElse L1 = 1 Then
                If L1 = 1 Then
                    If Not IsNothing(gRunForm) Then
                        gRunForm.setMessage(2, gFunId & "新增合計項目中, 請稍候 (" & Format(gWFldid, "0") & "/" & Format(lYY, "") & "/" & Format(lMM, "") & " : " & Format(lClassCnt, "") & ")")
                        setDoevent()
                    End If
                End If

                gBatSqlCnt(1) = 0
                L4 = 0
                For j = 1 To lClassCnt

                    If lQty1(j) > 0 OrElse L1 = 1 Then ''要轉入的筆數
                        If lQty1(j) > 0 Then
                            ' Stale totals are first marked with getDelM02Val's set clause,
                            ' restricted to fldid<1000000000, and also to transdate=0 unless in
                            ' update mode. The insert that follows then writes the class's totals
                            ' again.
                            lSqlCommandA = "update c " & getDelM02Val("c") & " from " & lM02Form & " c "
                            lSqlCommandA = lSqlCommandA & lSqlCommandB2(j) & lSqlWhere1
                            If Len(lInsSql2(j)) > 0 Then
                                lSqlCommandA = lSqlCommandA & "  and (" & lInsSql2(j) & ")"
                            End If
                            lSqlCommandA = lSqlCommandA & " and fldid<1000000000 " & lSqlCommandB(j)
                            If Not gFUpdate Then
                                lSqlCommandA = lSqlCommandA & " and transdate=0 "
                            End If
                            executeSqlBatch(1, lSqlCommandA)
                            L4 = 0
                        End If

                        executeSqlBatch(1, lInsSql(j))
                        L4 = L4 + Len(lInsSql(j))
                    End If
                Next
                ' L3 takes gBatSqlCnt(1) as left by the commit; a pass that leaves it at zero
                ' stops the loop.
                executeSqlCommit(1)
                L3 = L3 + gBatSqlCnt(1)
                L2 = L2 + L3
                gBatSqlCnt(1) = 0
                If L3 = 0 Then
                    Exit For
                End If
            Else
                Exit For
            End If
        Next

        ' Appends a timestamped summary of the key and total count to sqlmail.
        sqlmail = sqlmail & Format(Now, "HH:mm:ss") & " " & lSqlWhere1 & " >" & Format(L2, "")

        If lDeleteMark1 > 0 Then


            Dim lSum10 As String
            ' lSum10 is the join filter for the source/temp comparisons, built from the key filter
            ' by getM02Change.
            lSum10 = getM02Change(lSqlWhere1, "a")
            Dim la(6) As Integer
            ' sshowMsg is set to 2 for the write-back and restored afterwards.
            Dim lshowmsg3 As Integer = sshowMsg
            sshowMsg = 2
            ' The postmk flags were only needed for the staleness checks, so they are cleared
            ' before the rows are compared and copied back.
            executeSql("update " & lM02Form & " set postmk='' where postmk='1' ")
            ' The comparison only runs when more than 100 rows were touched; otherwise la stays
            ' zero and the full-replace branch is taken.
            If L2 > 100 Then
                If tableOpen(1, 61, "select count(*) from " & lM02Form & " where transdate=0 ", "") Then
                    la(6) = tableGetSource(61).Rows(0)(0)
                End If
                ' Counts the source totals: cnt1 is the total, cnt2 those equal to the temp value,
                ' cnt3 those missing from the temp table, and cnt4 those with a different value.
                lSqlCommandA = "select count(*) cnt1, sum(case when a.num=b.num then 1 else 0 end) cnt2,  sum(case when  b.num is null  then 1 else 0 end) cnt3 , sum(case when a.num<>b.num and b.num is not null  then 1 else 0 end) cnt4  From " & lOrgFile & " a with(nolock) left Join " & lM02Form & " b  "
                lSqlCommandA = lSqlCommandA & " on a.fldid=b.fldid and a.code1=b.code1 and a.code2=b.code2 and a.code3=b.code3 and a.code4=b.code4 and a.code5=b.code5 and a.yy=b.yy and a.mm=b.mm and a.dd=b.dd "
                lSqlCommandA = lSqlCommandA & lSum10 & " and a.transdate=0  "
                If tableOpen(1, 61, lSqlCommandA, "") Then
                    lrow1 = tableGetSource(61).Rows(0)
                    If Not IsDBNull(lrow1("cnt1")) Then
                        la(1) = lrow1("cnt1")
                    End If
                    If Not IsDBNull(lrow1("cnt2")) Then
                        la(2) = lrow1("cnt2")
                    End If
                    If Not IsDBNull(lrow1("cnt3")) Then
                        la(3) = lrow1("cnt3")
                    End If
                    If Not IsDBNull(lrow1("cnt4")) Then
                        la(4) = lrow1("cnt4")
                    End If
                End If
            End If
            sqlmail = sqlmail & " " & lSqlWhere1 & Format(la(1), "") & ":" & Format(la(2), "") & ":" & Format(la(3), "") & ":" & Format(la(4), "")
            ' Nothing is written when the source totals exactly match the temp totals in both
            ' count and value.
            If L2 > 100 AndAlso la(1) = la(6) AndAlso la(1) = la(2) AndAlso la(3) = 0 AndAlso la(4) = 0 Then

            Else
                ' Within the temp table, total rows that share a key with another row holding a
                ' different num are marked with getDelM02Val.
                lSqlCommandA = "update a " & getDelM02Val("a") & " from " & lM02Form & " a left join " & lM02Form & " b "
                lSqlCommandA = lSqlCommandA & " on a.fldid=b.fldid and a.code1=b.code1 and a.code2=b.code2 and a.code3=b.code3 and a.code4=b.code4 and a.code5=b.code5 and a.yy=b.yy and a.mm=b.mm and a.dd=b.dd and a.num<>b.num "
                lSqlCommandA = lSqlCommandA & " where a.transdate=0 and (b.num is not null ) and a.fldid<1000000000 "
                executeSqlBatch(1, lSqlCommandA)
                ' The incremental path is used when changes are small next to unchanged rows; the
                ' +1 avoids division by zero. For example, cnt2=1000, cnt3=50 and cnt4=100 gives
                ' 150/1001≈0.15, which is below 0.6.
                If L2 > 100 AndAlso (la(3) + la(4)) / (la(2) + 1) < 0.6 Then

                    ' Source totals that have no counterpart in the temp table are marked.
                    If la(3) > 0 Then
                        lSqlCommandA = "update a " & getDelM02Val("a") & " from " & lOrgFile & " a  left Join " & lM02Form & " b  "
                        lSqlCommandA = lSqlCommandA & " on a.fldid=b.fldid and a.code1=b.code1 and a.code2=b.code2 and a.code3=b.code3 and a.code4=b.code4 and a.code5=b.code5 and a.yy=b.yy and a.mm=b.mm and a.dd=b.dd "
                        lSqlCommandA = lSqlCommandA & lSum10 & " and a.transdate=0 and ( b.num is null ) and a.fldid<1000000000 "
                        executeSqlBatch(1, lSqlCommandA)
                    End If

                    If la(4) > 0 Then '更新不同筆
                        lSqlCommandA = "update a set a.num=b.num From " & lOrgFile & " a  left Join " & lM02Form & " b  "
                        lSqlCommandA = lSqlCommandA & " on a.fldid=b.fldid and a.code1=b.code1 and a.code2=b.code2 and a.code3=b.code3 and a.code4=b.code4 and a.code5=b.code5 and a.yy=b.yy and a.mm=b.mm and a.dd=b.dd "
                        lSqlCommandA = lSqlCommandA & lSum10 & " and a.transdate=0 and (a.num<>b.num and b.num is not null ) and a.fldid<1000000000 "
                        executeSqlBatch(1, lSqlCommandA)
                    End If
                    ' Inserts temp rows whose key is not found in the source.
                    lSqlCommandA = "insert into " & lOrgFile & " select a.* from " & lM02Form & " a left join " & lOrgFile & " b "
                    lSqlCommandA = lSqlCommandA & " on a.fldid=b.fldid and a.code1=b.code1 and a.code2=b.code2 and a.code3=b.code3 and a.code4=b.code4 and a.code5=b.code5 and a.yy=b.yy and a.mm=b.mm and a.dd=b.dd "
                    lSqlCommandA = lSqlCommandA & lSum10 & "  and (b.num is null ) and a.fldid<1000000000 "
                    executeSqlBatch(1, lSqlCommandA)
                Else
                    ' Full replace: all source totals for the key are marked, then temp rows
                    ' missing from the source are inserted.
                    lSqlCommandA = "update " & lOrgFile & getDelM02Val("") & lSqlWhere1 & " and transdate=0  and fldid<1000000000"
                    executeSqlBatch(1, lSqlCommandA)
                    lSqlCommandA = "insert into " & lOrgFile & " select a.* from " & lM02Form & " a left join " & lOrgFile & " b "
                    lSqlCommandA = lSqlCommandA & " on a.fldid=b.fldid and a.code1=b.code1 and a.code2=b.code2 and a.code3=b.code3 and a.code4=b.code4 and a.code5=b.code5 and a.yy=b.yy and a.mm=b.mm and a.dd=b.dd "
                    lSqlCommandA = lSqlCommandA & lSum10 & "  and (b.num is null ) and a.fldid<1000000000 "
                    executeSqlBatch(1, lSqlCommandA)
                End If
            End If
            sshowMsg = lshowmsg3
        End If
        executeSqlCommit(1)
        Exit Sub
errore:
        ' After more than three errors gRunMark is set to 1 and the method stops. Otherwise the
        ' error is counted, mailed with the lFldName trail, and the method exits without retrying.
        If gProcErrCnt > 3 Then
            gRunMark = 1
            Exit Sub
        End If
        gProcErrCnt += 1
        insertMail(0, sSmtpMail, sSmtpName, "notice@mail.example", "", "sd1700t 轉檔 err " & lSqlWhere1 & ">>", "" & lFldName & ":" & Err.Description & ":" & sCommand & getVer() & ">" & sqlstr, "")
        Exit Sub
errore2:
        Dim lerrormsg2 As String
        Dim lerrormsg3 As Integer
        lerrormsg2 = Err.Description
        lerrormsg3 = 0
        If gProcErrCnt > 3 Then
            gRunMark = 1
            Exit Sub
        End If
        gProcErrCnt += 1
        ' lerrormsg3 is set when the message is the localized null-reference text, which triggers
        ' a full restart below.
        If InStr(lerrormsg2, "未將物件參考設定為物件的執行個體", CompareMethod.Text) > 0 Then
            lerrormsg3 = 1
        End If

        ' Long messages are cut to begin at the first "err", "錯誤" or "失敗" keyword, and cut to 150
        ' characters if still over 200.
        If Len(lerrormsg2) > 150 Then
            If InStr(1, lerrormsg2, "err", CompareMethod.Text) > 0 Then
                lerrormsg2 = Mid(lerrormsg2, InStr(1, lerrormsg2, "err", CompareMethod.Text))
            End If
            If InStr(1, lerrormsg2, "錯誤", CompareMethod.Text) > 0 Then
                lerrormsg2 = Mid(lerrormsg2, InStr(1, lerrormsg2, "錯誤", CompareMethod.Text))
            End If
            If InStr(1, lerrormsg2, "失敗", CompareMethod.Text) > 0 Then
                lerrormsg2 = Mid(lerrormsg2, InStr(1, lerrormsg2, "失敗", CompareMethod.Text))
            End If
            If Len(lerrormsg2) > 200 Then
                lerrormsg2 = Mid(lerrormsg2, 1, 150)
            End If
        End If
        If Len(lSqlCommandA) > 150 Then
            lSqlCommandA = Mid(lSqlCommandA, 1, 150)
        End If
        If Len(sqlstr) > 150 Then
            sqlstr = Mid(sqlstr, 1, 150)
        End If

        If Len(lSqlTransfer) > 150 Then
            lSqlTransfer = Mid(lSqlTransfer, 1, 150)
        End If


        insertMail(0, sSmtpMail, sSmtpName, "notice@mail.example", "", "sd1700t 轉檔 err2a " & lSqlWhere1 & ":" & Format(lerrormsg3, ""), gPgmId & " >>>" & lerrormsg2 & ">>>" & lFldName & ":" & hideParm(sCommand) & ":" & getVer(), "")
        ' After a null-reference error the temp table globals are cleared and a new temp table is
        ' requested. lClassCnt is reset because the class build appends to it. Any other error
        ' resumes at the next statement.
        If lerrormsg3 > 0 Then
            setSleep(10)
            gWTmpTable = "" : gTmpPre = "" : gTmpPre2 = ""
            lM02Form = getM02TmpFile()
            lClassCnt = 0
            Resume tryAgain
        End If
        Resume Next
    End Sub
End Class
