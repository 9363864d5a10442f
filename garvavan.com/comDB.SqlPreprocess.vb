' Option Compare Text makes InStr and string equality here case-insensitive, so "SET ", "declare "
' and "dbo.gtMonAdd(" match in any case. getSqlselfVar turns SET lines for #, % or & variables
' into text substitutions and drops DECLARE lines. clearSqlInjection strips block comments (except
' in scripts that create or alter a function, procedure or view), removes &...& spans and #name#
' placeholders. Both finish in getFunConvert, which folds dbo.gtMonAdd calls with numeric
' arguments into a literal year-month number; gString and gString2 are written along the way.
Option Compare Text

Imports System.Text

Partial Public Class comDB

#Region "*** SQL Preprocess Method ***"

    ''' <summary>
    ''' The SQL is split on line feeds and each trimmed line is kept, dropped or turned into a
    ''' variable. The names and values go out through lParm and lVal, and lParmCnt holds how many
    ''' slots are used.
    ''' </summary>
    Public Shared Function getSqlselfVar(lSql As String, ByRef lParm() As String, ByRef lVal() As String, ByRef lParmCnt As Integer) As String
        Dim lNewSql As String
        Dim lSqlAry() As String
        Dim el, ec As Integer
        Dim lSb As New StringBuilder
        Dim lNewSqlSb As New StringBuilder

        lNewSql = lSql

        ' Fixed at 101 slots (indices 0 to 100), and lParmCnt is the next free one.
        ReDim lParm(100)
        ReDim lVal(100)

        lParmCnt = 0

        lSqlAry = Split(lSql, vbLf)

        For el = 0 To lSqlAry.Length - 1
            lSqlAry(el) = Trim(lSqlAry(el))

            'SET
            If LCase(Mid(lSqlAry(el), 1, 4)) = "set " Then
                If InStr(lSqlAry(el), "=") > 0 Then
                    If InStr(lSqlAry(el), "#") > 0 OrElse InStr(lSqlAry(el), "%") > 0 OrElse InStr(lSqlAry(el), "&") > 0 Then
                        lSqlAry(el) = Trim(Mid(lSqlAry(el), 5))

                        lParm(lParmCnt) = Trim(Mid(lSqlAry(el), 1, InStr(lSqlAry(el), "=") - 1))
                        lVal(lParmCnt) = Trim(Mid(lSqlAry(el), InStr(lSqlAry(el), "=") + 1))

                        lSb.Clear()

                        ' A SET line whose name has no #, % or & stays in the output as written, and
                        ' its slot is reused by the next variable.
                        If InStr(lParm(lParmCnt), "#") <= 0 AndAlso InStr(lParm(lParmCnt), "%") <= 0 AndAlso InStr(lParm(lParmCnt), "&") <= 0 Then
                            lNewSqlSb.AppendLine(Trim(Split(lSql, vbLf)(el)))
                            Continue For
                        End If

                        ' A quoted value keeps the text up to the next quote, so "SET #ym =
                        ' '202401'" stores 202401 without quotes. An unquoted value stops at the
                        ' first space or semicolon, so "5; x" stores 5.
                        If Mid(lVal(lParmCnt), 1, 1) = "'" Then
                            ec = Len(lVal(lParmCnt))
                            For ei = 2 To ec
                                If Mid(lVal(lParmCnt), ei, 1) = "'" Then Exit For
                                lSb.Append(Mid(lVal(lParmCnt), ei, 1))
                            Next
                        Else
                            ec = Len(lVal(lParmCnt))
                            For ei = 1 To ec
                                Select Case Mid(lVal(lParmCnt), ei, 1)
                                    Case " ", ";"
                                        Exit For
                                    Case Else
                                        lSb.Append(Mid(lVal(lParmCnt), ei, 1))
                                End Select
                            Next
                        End If

                        lVal(lParmCnt) = lSb.ToString
                        lParmCnt += 1
                        Continue For
                    End If
                End If
            End If

            'SELFDECLARE
            If LCase(Mid(lSqlAry(el), 1, 8)) = "declare " Then Continue For

            ' Other lines, including SET lines without "=" or without #, % or &, are kept trimmed,
            ' one per output line.
            lNewSqlSb.AppendLine(lSqlAry(el))
        Next

        lNewSql = lNewSqlSb.ToString

        ' Substitution is purely textual and runs in the order the SET lines appeared.
        For el = 0 To lParmCnt - 1
            lNewSql = getReplace(lNewSql, lParm(el), lVal(el))
        Next

        lNewSql = getFunConvert(lNewSql)

        Return lNewSql
    End Function

    ''' <summary>
    ''' Each call's month is the last two digits of the first argument plus the second argument. The
    ''' year is getInt of the first argument divided by 100. Month 11 plus 3 gives 14, which wraps
    ''' to 2 and adds one year. Month 1 minus 1 gives 0, which wraps to 12 and takes one year off.
    ''' </summary>
    Public Shared Function getFunConvert(lOrgSql As String) As String
        Dim lNewSql As String
        Dim s1 As String
        Dim si, ei As Integer
        Dim lMsg() As String
        Dim lUse As Integer
        Dim lYear As Integer
        Dim lMonth As Integer
        Dim lYearMonth As String

        lNewSql = lOrgSql
        If InStr(1, lOrgSql, "dbo.gtMonAdd(") <= 0 Then Return lNewSql

        gString = lOrgSql

        While InStr(1, lOrgSql, "dbo.gtMonAdd(") > 0
            si = InStr(1, lOrgSql, "dbo.gtMonAdd(")
            ' The call ends at the first ")" after its start, so a nested parenthesis in the
            ' arguments cuts it short there.
            ei = InStr(si + 10, lOrgSql, ")")
            s1 = Mid(lOrgSql, si, ei - si + 1)

            lMsg = Split(Mid(s1, InStr(s1, "(") + 1), ",")
            lMsg(0) = Trim(lMsg(0))
            gString2 = s1
            If InStr(lMsg(1), ")") > 0 Then lMsg(1) = Trim(Mid(lMsg(1), 1, InStr(lMsg(1), ")") - 1))

            lUse = 1
            If Not IsNumeric(lMsg(0)) Then lUse = 0
            If Not IsNumeric(lMsg(1)) Then lUse = 0

            ' A call with a non-numeric argument ends the loop, leaving it and every later call
            ' untouched.
            If lUse = 0 Then Exit While

            lYear = getInt(Val(lMsg(0)) / 100)
            lMonth = Val(lMsg(0)) Mod 100 + Val(lMsg(1))

            While lMonth > 12
                lMonth -= 12
                lYear += 1
            End While

            While lMonth <= 0
                lMonth += 12
                lYear -= 1
            End While

            lYearMonth = Format((lYear * 100) + lMonth, "0")
            ' Replacing the call text is what lets the loop move on; the same call is not found
            ' again.
            lOrgSql = getReplace(lOrgSql, s1, lYearMonth)
        End While

        Return lOrgSql
    End Function

    ''' <summary>
    ''' With lKind = 2, only injection cleanup and comment stripping run. Other kinds also remove
    ''' &amp;...&amp; spans and #name# placeholders and fold dbo.gtMonAdd calls.
    ''' </summary>
    Public Shared Function clearSqlInjection(lKind As Integer, lSql As String) As String
        Dim lNewSql As String
        Dim v As String
        Dim s1, s2 As String
        Dim lSi, lEi As Integer
        Dim i As Integer
        Dim lSp1 As Integer

        lSi = 1
        lEi = 1
        lSp1 = 0

        ' Scripts that define (create or alter) a function, procedure or view skip getSqlInjection
        ' and keep their comments.
        If System.Text.RegularExpressions.Regex.IsMatch(lSql, "\b(create|alter)\s+(function|procedure|view)\b",
                                                        System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
            lSp1 = 1
        End If

        If lSp1 = 0 Then
            lSql = getSqlInjection(lSql)

            lSi = 1

            While True
                lSi = InStr(lSi, lSql, "/*")
                If lSi <= 0 Then Exit While

                lEi = InStr(lSi + 2, lSql, "*/")

                If lEi <= lSi Then Exit While

                If lSp1 = 0 Then
                    If lSi <= 1 Then
                        lSql = Mid(lSql, lEi + 2)
                    Else
                        lSql = Mid(lSql, 1, lSi - 1) & " " & Mid(lSql, lEi + 2)
                    End If
                Else
                    v = Mid(lSql, lSi, lEi - lSi)
                    s1 = ";"
                    s2 = ","
                    s2 = getReplace(v, s1, s2)
                    If lSi <= 1 Then
                        lSql = s2 & Mid(lSql, lEi + 2)
                    Else
                        lSql = Mid(lSql, 1, lSi - 1) & s2 & Mid(lSql, lEi + 2)
                    End If
                End If

                lSi += 2
            End While
        End If

        If lKind = 2 Then
            lNewSql = lSql
            Return lNewSql
        End If

        lSi = 1

        ' Text from the first & through the next & is removed, so "a &x& b" becomes "a  b". The
        ' loop stops when there is no second & or two & are adjacent.
        While True
            lSi = 0
            lSi = InStr(lSql, "&")
            If lSi <= 0 Then Exit While

            lEi = InStr(lSi + 1, lSql, "&")
            If lEi <= lSi + 1 Then Exit While

            lSql = Mid(lSql, 1, lSi - 1) & Mid(lSql, lEi + 1)
        End While

        lSi = 1

        Do
            lSi = InStr(lSi, lSql, "#")
            If lSi <= 0 Then Exit Do

            lEi = InStr(lSi + 1, lSql, "#")
            If lEi <= 0 Then Exit Do

            ' Only pairs with one to eight characters between the # signs count. Otherwise the
            ' search resumes at the second #.
            If lEi > lSi + 1 AndAlso lEi < lSi + 10 Then
                s1 = Mid(lSql, lSi + 1, 1)

                ' A pair starting with #, 0, comma or period is treated as a numeric format mask
                ' and skipped past. Any other #name# is replaced by 0, so "#ym#" becomes "0".
                Select Case s1
                    Case "#", "0", ",", "."
                        For i = lSi + 2 To Len(lSql)
                            s2 = Mid(lSql, i + 1, 1)

                            Select Case s2
                                Case "#", "0", ",", "."
                                Case Else
                                    lSi = i + 2
                                    GoTo GoWhile
                            End Select
                        Next
                    Case Else
                        lSql = Mid(lSql, 1, lSi - 1) & "0" & Mid(lSql, lEi + 1)
                End Select
            Else
                lSi = lEi
            End If
GoWhile:
        Loop

        lNewSql = getFunConvert(lSql)

        Return lNewSql
    End Function

    public shared function tableGetSource(lDsIdx As Integer) as DataTable
        ' The table is looked up by TblSet(lDsIdx).tableid in the dataset of
        ' DBSet(TblSet(lDsIdx).dbidx).
        Return DBSet(TblSet(lDsIdx).dbidx).DS.Tables(TblSet(lDsIdx).tableid)
    End function
    'test되지않았음 '2020-07-13 14:10
    public shared function tableExists(lDsIdx As Integer) As Boolean
        try
            ' Any exception during the lookup yields False.
            Return Not IsNothing(DBSet(TblSet(lDsIdx).dbidx).DS.Tables(TblSet(lDsIdx).tableid))
        Catch ex as Exception
            Return False
        End Try
    End function

    ' WHERE 문 생성 
    Public Shared Function getKeyWhere(lMode As Integer, lTableid As String) As String
        ' Forwards to the three-argument overload with 1 as its first argument.
        Return getKeyWhere(1, lMode, lTableid)
    End Function

#End Region

End Class
