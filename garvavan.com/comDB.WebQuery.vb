Option Compare Text

Imports System.IO
Imports System.Net
Imports System.Text

Partial Public Class comDB

    ''' <summary>
    ''' Turns free search text into a parenthesised SQL condition on field lFld, prefixed by lPre.
    ''' Text is split into terms joined by and/or/not. Each term also matches the related words that
    ''' getAIWord returns. When lKind &gt; 0, characters inside quoted literals can be widened into
    ''' bracket classes built from stl29 rows. Example: "cat+dog" with mode other than 0 gives lPre
    ''' + "( ( fld like N'%cat%')  and  ( fld like N'%dog%') ) ".
    ''' </summary>
    Public Shared Function getDefWordSqlAI(ByVal lKind As Integer, ByVal lPre As String, ByVal lFld As String, ByVal lText As String) As String
        Dim w As String
        Dim lWds() As String
        Dim k As Integer
        Dim t As String
        Dim i As Integer
        Dim j As Integer
        Dim jj As Integer
        Dim jjk As Integer
        Dim jk As Integer
        Dim p As String
        Dim p2(,) As String
        Dim m(), m2() As String
        Dim xc As New Collection()
        Dim str As String
        Dim lFld0 As String
        ' The real field name is kept in lFld0 while "#####" stands in for it while the string is
        ' built; the final getReplace swaps it back.
        lFld0 = lFld
        lFld = "#####"

        ' jj is the text length, forced to at least 1 so the p2 array and the scan loop have a
        ' valid upper bound for empty input.
        jj = Len(lText)
        If jj < 1 Then
            jj = 1
        End If
        ' Slots 1..99 of m2 hold term text, and m(i) holds the operator code written after term i.
        ' The codes are 1 = and, 2 = or, 3 = not; a slot never written falls through to no
        ' connector. The scan stops once a hundredth term would start.
        ReDim p2(100, jj)
        ReDim m(100)
        ReDim m2(100)
        getDefWordSqlAI = ""
        jk = 0
        jjk = 0
        ' A literal "**" is parked as "$$" so it is not turned into wildcards below; it is
        ' restored after the SQL is assembled.
        lText = Replace(lText, "**", "$$")
        lText = Replace(lText, "'", "")
        lText = Replace(lText, """", "")
        lText = Replace(lText, ";", "")
        lText = Replace(lText, "--", "")
        ' jjk counts characters in the current term; 0 means the next kept character opens a new
        ' term by advancing jk.
        jk = 0
        For i = 1 To jj
            p = Mid(lText, i, 1)
            ' Wildcards attach to the current term: "*" when DBSet(1).mode is 2, otherwise "%".
            If p = "%" OrElse p = "*" Then
                If comDB.DBSet(1).mode = 2 Then
                    m2(jk) += "*"
                Else
                    m2(jk) += "%"
                End If
            ElseIf p = "+" OrElse p = "&" Then
                m(jk) = "1"
                jjk = 0
            ElseIf p = "," OrElse p = "-" Then
                m(jk) = "2"
                jjk = 0
            ElseIf p >= "a" AndAlso p <= "z" Then
                str = ""
                If i > 1 Then str = Mid(lText, i - 1, 1)
                ' AND/OR/NOT count as keywords only at a word start (previous character not a
                ' letter) and only when followed by a space. The extra i += 3 or 2 plus the loop
                ' step skips the keyword and its space.
                If Not (str >= "a" AndAlso str <= "z") AndAlso UCase(Mid(lText, i, 4)) = "AND " Then
                    jjk = 0
                    ' AND/OR only set a connector when a non-blank term already exists, so a
                    ' leading keyword is dropped.
                    If jk > 0 AndAlso Len(Trim(m2(jk))) > 0 Then
                        m(jk) = "1"
                    End If
                    i += 3
                ElseIf Not (str >= "a" AndAlso str <= "z") AndAlso UCase(Mid(lText, i, 3)) = "OR " Then
                    jjk = 0
                    If jk > 0 AndAlso Len(Trim(m2(jk))) > 0 Then
                        m(jk) = "2"
                    End If
                    i += 2
                ElseIf Not (str >= "a" AndAlso str <= "z") AndAlso UCase(Mid(lText, i, 4)) = "NOT " Then
                    jjk = 0
                    m(jk) = "3"
                    i += 3
                Else
                    If jjk = 0 Then
                        jk = jk + 1
                    End If
                    If jk >= 100 Then
                        Exit For
                    End If
                    jjk += 1
                    m2(jk) += Mid(lText, i, 1)
                End If
            Else
                If jjk = 0 Then
                    jk = jk + 1
                End If
                If jk >= 100 Then
                    Exit For
                End If
                jjk += 1
                p2(jk, jjk) = Mid(lText, i, 1)
                m2(jk) += Mid(lText, i, 1)
                ' A "[" copies everything through the matching "]" into the term unchanged,
                ' keeping SQL character classes intact; i is moved to the "]" so the outer loop
                ' resumes after it.
                If Mid(lText, i, 1) = "[" Then
                    For j = i + 1 To jj
                        i = j
                        jjk += 1
                        p2(jk, jjk) = Mid(lText, j, 1)
                        m2(jk) += Mid(lText, j, 1)
                        If Mid(lText, j, 1) = "]" Then
                            Exit For
                        End If
                    Next
                End If
            End If
        Next
        p = ""
        ' Blank terms are skipped, and the connector comes from the slot of the preceding term.
        For i = 1 To jk
            If Len(Trim(m2(i))) > 0 Then
                If i > 1 Then
                    w = m(i - 1)
                    If w = "0" OrElse w = "1" Then
                        getDefWordSqlAI += " and "
                    ElseIf w = "2" Then
                        getDefWordSqlAI += " or "
                        ' For or-joined pairs with lKind > 0, the two neighbouring terms are
                        ' passed to setAIWordCount.
                        If lKind > 0 AndAlso i > 1 Then
                            setAIWordCount(m2(i - 1), m2(i))
                        End If
                    ElseIf w = "3" Then
                        getDefWordSqlAI += " and not "
                    End If
                End If
                If lKind > 0 Then
                    p += m2(i)
                End If
                ' k is the count returned by getAIWord; when non-zero, lWds(1..k) are added as
                ' extra "or ... like" alternatives inside the same parentheses.
                k = getAIWord(m2(i), lWds)
                If k = 0 Then
                    getDefWordSqlAI += " ( " + lFld + " like "
                    ' Mode 0 uses "*" wildcards with a plain literal; other modes use "%" with an
                    ' N'' Unicode literal.
                    If comDB.DBSet(1).mode = 0 Then
                        getDefWordSqlAI += "'*" + Trim(m2(i)) + "*'"
                    Else
                        getDefWordSqlAI += "N'%" + Trim(m2(i)) + "%'"
                    End If
                    getDefWordSqlAI += ") "
                Else
                    getDefWordSqlAI += " ( "
                    getDefWordSqlAI += lFld + " like "
                    If comDB.DBSet(1).mode = 0 Then
                        getDefWordSqlAI += "'*" + Trim(m2(i)) + "*'"
                    Else
                        getDefWordSqlAI += "N'%" + Trim(m2(i)) + "%'"
                    End If
                    For j = 1 To k
                        ' xc is shared by every term, so a related word is added at most once for
                        ' the whole query, even when several terms return it.
                        If xc.Contains(lWds(j)) = False Then
                            getDefWordSqlAI += " or " + lFld + " like "
                            If comDB.DBSet(1).mode = 0 Then
                                getDefWordSqlAI += "'*" + Trim(lWds(j)) + "*'"
                            Else
                                getDefWordSqlAI += "N'%" + Trim(lWds(j)) + "%'"
                            End If
                            xc.Add(lWds(j), lWds(j))
                        End If
                    Next
                    getDefWordSqlAI += ") "
                End If
            End If
        Next i
        getDefWordSqlAI = Replace(getDefWordSqlAI, "$$", "**")

        ' Collects the distinct characters of all term text into m(0..k-1), then only proceeds
        ' when there are at least two.
        If lKind > 0 AndAlso Len(p) > 0 Then
            t = ""
            ReDim m(Len(p) + 1)
            ReDim m2(Len(p) + 1)
            k = 0
            For i = 1 To Len(p)
                If InStr(t, Mid(p, i, 1)) = 0 Then
                    t += Mid(p, i, 1)
                    m(k) = Mid(p, i, 1)
                    k += 1
                End If
            Next
            If k > 1 Then
                ' Loads stl29 rows of kinds 5 whose word1 contains any of those characters. Each
                ' matching word1 is appended to m2(j) for every distinct character j it contains.
                If tableOpen(1, 69, "select * from stl29 where kinds=5 and word1 like N'%[" & p & "]%'", "stl29") <> 0 Then
                    Dim drf As DataTable = tableGetSource(69)
                    For Each dr1 As DataRow In drf.Rows
                        For j = 0 To k - 1
                            If InStr(1, dr1("word1"), m(j)) > 0 Then
                                m2(j) += Trim(dr1("word1"))
                            End If
                        Next
                    Next
                    t = ""
                    jjk = 0
                    ' jjk flips on each single quote, so only characters inside quoted literals
                    ' are rewritten. Example: if p is "ab" and one row has word1 "ac", m2(0) is
                    ' "ac", and 'a' inside a literal becomes "[ac]".
                    For i = 1 To Len(getDefWordSqlAI)
                        p = Mid(getDefWordSqlAI, i, 1)
                        If p = "'" Then jjk = 1 - jjk
                        str = p
                        For j = 0 To k - 1
                            If jjk = 1 AndAlso p = m(j) AndAlso Len(m2(j)) > 1 Then
                                str = "[" & m2(j) & "]"
                                Exit For
                            End If
                        Next
                        t += str
                    Next
                    getDefWordSqlAI = t
                End If
            End If
        End If

        ' An empty condition stays empty, without lPre or parentheses, so callers can append it
        ' unconditionally.
        If Len(getDefWordSqlAI) > 0 Then
            getDefWordSqlAI = lPre + "(" + getDefWordSqlAI + ") "
        End If
        getDefWordSqlAI = getReplace(getDefWordSqlAI, lFld, lFld0)
    End Function

    ''' <summary>
    ''' Builds a range condition " ... lPos " for column text lPre from a from/to pair, choosing
    ''' numeric, string or parsed forms by lType. Returns "" when both bounds are blank.
    ''' </summary>
    Public Shared Function getSqlRange(ByVal lType As Integer, ByVal lPre As String, ByVal lFrom As String, ByVal lTo As String, ByVal lPos As String) As String
        Dim lTmp1 As String = ""
        Dim lTmp2 As String = ""
        Dim w As String = ""
        Dim lFromV As String
        Dim lToV As String

        On Error GoTo GetSqlRangle_Error

        getSqlRange = ""
        If Len(Trim(lFrom)) = 0 AndAlso Len(Trim(lTo)) = 0 Then Exit Function
        lFromV = lFrom
        lToV = lTo
        Select Case lType
            ' For these types lPre is split at its first space: lTmp2 gets the first word padded
            ' with spaces, lTmp1 the rest. With no space, all of lPre goes to lTmp1. These parts
            ' feed getDefSqlParse and getDefWordSql.
            Case 3 To 6, 10 To 20, 22
                lPre = Trim(lPre)
                If InStr(lPre, " ") > 0 Then
                    lTmp2 = " " & Mid(lPre, 1, InStr(lPre, " ")) & " "
                    lTmp1 = Trim(Mid(lPre, InStr(lPre, " ")))
                Else
                    lTmp1 = lPre
                End If

        End Select
        lFrom = getReplace(lFrom, "##,", "%,")
        Select Case lType
            ' Numeric types. Below 10, a zero or blank upper bound becomes the lower bound, giving
            ' a single-value match. If only lTo is filled, it is moved into lFrom.
            Case 0, 1, 10, 11
                lFromV = getValue(lFrom)
                lToV = getValue(lTo)
                If Val(lToV) = 0 AndAlso lType < 10 Then lToV = lFromV
                If Val(lFromV) = 0 AndAlso Val(lToV) = 0 AndAlso Len(Trim(lTo)) > 0 AndAlso Len(Trim(lFrom)) = 0 Then
                    lFrom = lTo
                    lTo = ""
                End If
                If Val(lToV) > 0 OrElse (Len(Trim(lFrom)) > 0 AndAlso (Trim(lTo) <> "0" OrElse Trim(lFrom) <> "0") AndAlso lType < 10) Then
                    ' A reversed pair collapses to equality. Example: values 5 and 3 give "pre=5",
                    ' while 3 and 5 give "pre between 3 And 5".
                    If Val(lToV) >= Val(lFromV) Then
                        w = lPre + " between " & RTrim(lFromV) & " And " & RTrim(lToV)
                    Else
                        w = lPre + "=" & RTrim(lFromV)
                    End If
                ElseIf lType >= 10 Then
                    w = getDefSqlParse(lType Mod 10, lTmp2, lTmp1, lFrom)
                End If

            Case 2, 12, 22
                Dim lFromStr As String = RTrim(lFrom)
                Dim lToStr As String = RTrim(lTo)
                ' Quotes are stripped from string bounds before they are placed inside N''
                ' literals.
                lFromV = getReplace(lFromStr, "'", "")
                lToV = getReplace(lToStr, "'", "")
                If Len(lToV) = 0 AndAlso lType < 10 Then
                    lToV = lFromV
                End If
                If Len(lToV) > 0 Then
                    w = lPre & " between N'" & lFromV & "' and N'" & lToV & "' " & lPos
                ElseIf lType >= 10 Then
                    ' For type 22 with no upper bound, the from text becomes an open-ended span
                    ' before parsing. Example: "ab" becomes "ab-abzzz".
                    If lType = 22 AndAlso Len(lToV) = 0 Then
                        lFromV += "-" + lFromV + "zzz"
                    End If
                    w = getDefSqlParse(lType Mod 10, lTmp2, lTmp1, lFromV)
                End If

            Case 3
                w = getDefWordSql(lTmp2, lTmp1, lFrom)
        End Select
        If Len(w) > 0 Then
            w = " " & Trim(w) & lPos & " "
        End If

        getSqlRange = w

        Exit Function

' Errors are shown in a message box, and Resume Next continues with the statement after the
' failing one.
GetSqlRangle_Error:
        MsgBox("Gstsqlrangle:" + Err.Description)
        Resume Next

    End Function

    ''' <summary>
    ''' Short form that sends a POST (kind 1).
    ''' </summary>
    Public Shared Function webQuery(ByVal lUrl As String) As String
        Return webQuery(1, lUrl)
    End Function

    ''' <summary>
    ''' Fetches lUrl and returns the body decoded as UTF-8, or "" on any exception. lKind &lt;= 1
    ''' sends an empty-bodied POST; larger values send a GET.
    ''' </summary>
    Public Shared Function webQuery(ByVal lKind As Integer, ByVal lUrl As String) As String
        Dim request As HttpWebRequest
        Dim strReslut As String

        Try
            request = WebRequest.Create(lUrl)
            '  https://msdn.microsoft.com/zh-tw/library/system.security.cryptography.x509certificates.x509verificationflags(v=vs.110).aspx
            ' 檢查線上憑證是否在吊銷清單裡
            getSslPolicy()

            request.UseDefaultCredentials = True
            ' 如果 request.Proxy 為 null 會拋出 System.NullReferenceException
            If Not request.Proxy Is Nothing Then
                request.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials
            End If
            request.Credentials = CredentialCache.DefaultNetworkCredentials
            ' The Referer is derived from the target URL by getDomain, and Expect: 100-continue is
            ' turned off for both the service point and the header.
            request.Referer = getDomain(lUrl)
            request.ServicePoint.Expect100Continue = False
            request.Expect = ""

            If lKind <= 1 Then
                request.Method = "POST"
            Else
                request.Method = "GET"
            End If
            request.ContentType = "application/x-www-form-urlencoded"
            request.ContentLength = 0
            ' URLs containing "?sys=80" get a 5-second timeout instead of 60 seconds, matched
            ' without regard to case.
            If InStr(lUrl, "?sys=80", vbTextCompare) > 0 Then
                request.Timeout = 5000
            Else
                request.Timeout = 60000
            End If

            Using response As WebResponse = request.GetResponse()
                Using responseStream As New StreamReader(response.GetResponseStream(), System.Text.Encoding.UTF8)
                    strReslut = responseStream.ReadToEnd
                End Using
            End Using
            Return strReslut

        Catch ex As Exception
            ' Failures on "?sys=80" URLs are silent. Other failures set sErrStr only if it is
            ' still empty, so the first error message is kept, and are logged with gPgmFunid.
            If InStr(lUrl, "?sys=80", vbTextCompare) = 0 Then
                If Len(sErrStr) = 0 Then sErrStr = Err.Description
                writeLog("webQuery 錯誤:funid=" + gPgmFunid + ":" + Err.Description + ":" + lUrl)
            End If

        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Downloads lUrl with a GET and flattens simple HTML list and break markup into "$cr$"
    ''' markers. It rewrites "&amp;" as "$$" and writes the text as UTF-8 to lOutFile. It always
    ''' returns -1, and errors are only logged.
    ''' </summary>
    Public Shared Function webQueryXml(ByVal lUrl As String, ByVal lOutFile As String) As Integer
        Dim strReslut As String
        Dim aTxt(5) As String
        Dim i As Integer, k As Integer = 1
        Dim j As Integer
        Dim str As String
        Dim t1, t2 As String

        strReslut = webQuery(2, lUrl)

        On Error GoTo checkXml_Error
        ' The declared encoding is switched to utf-8 because the file is written as UTF-8 below.
        strReslut = getReplace(strReslut, "utf-16", "utf-8")

        If InStr(1, strReslut, "<br") > 0 Then
            strReslut = getReplace(strReslut, "<br>", "$cr$")
            strReslut = getReplace(strReslut, "<br/>", "$cr$")
            strReslut = getReplace(strReslut, "<br />", "$cr$")
        End If
        aTxt(0) = "ul"
        aTxt(1) = "ol"
        aTxt(2) = "li"
        ' Opening ul/ol/li tags are removed and closing tags become "$cr$". Tags carrying
        ' attributes are cut from "<tag " through the next ">"; the scan stops if no ">" follows.
        For i = 0 To 2
            t1 = "<" & aTxt(i) & ">"
            strReslut = getReplace(strReslut, t1, "")
            t1 = "</" & aTxt(i) & ">"
            strReslut = getReplace(strReslut, t1, "$cr$")
            k = 1
            t2 = "<" & aTxt(i) & " "
            Do While InStr(k, strReslut, t2) > 0
                k = InStr(k, strReslut, t2)
                j = InStr(k + 3, strReslut, ">")
                If j < 1 Then
                    Exit Do
                End If
                strReslut = Mid(strReslut, 1, k - 1) & Mid(strReslut, j + 1)
            Loop
        Next
        ' Three passes shrink marker runs. Example: four markers become two after the first
        ' replace, then one after the next.
        strReslut = getReplace(strReslut, "$cr$$cr$$cr$", "$cr$")
        strReslut = getReplace(strReslut, "$cr$$cr$", "$cr$")
        strReslut = getReplace(strReslut, "$cr$$cr$", "$cr$")
        ' Removes up to three ideographic spaces that follow an underscore.
        strReslut = getReplace(strReslut, "_　　　", "_")
        strReslut = getReplace(strReslut, "_　　", "_")
        strReslut = getReplace(strReslut, "_　", "_")
        strReslut = setChangeUnicode(strReslut)
        If InStr(strReslut, "&") > 0 Then
            Do While InStr(k, strReslut, "&") > 0
                k = InStr(k, strReslut, "&")
                j = InStr(k + 1, strReslut, ";")
                If j > k + 5 Then
                    str = Mid(strReslut, k, k + 5)
                    t1 = getReplace(str, "&", "$$")
                    strReslut = getReplace(strReslut, str, t1)
                End If
                k += 1
            Loop
        End If
        ' Every remaining "&" becomes "$$", so the output holds no raw ampersand.
        strReslut = getReplace(strReslut, "&", "$$")

        My.Computer.FileSystem.WriteAllText(lOutFile, strReslut, False, System.Text.Encoding.UTF8)

        Return -1   ' 每次傳回 true 值

' Errors set sErrStr only when empty, are logged, and Resume Next carries on, so a file may still
' be written.
checkXml_Error:
        If Len(sErrStr) = 0 Then sErrStr = Err.Description
        writeLog("sys:getXmlDB2 錯誤:" & Err.Description & "  > " & lUrl)
        Resume Next
    End Function

    ''' <summary>
    ''' Downloads lUrl with HttpWebRequest's default GET and saves the body to lOutFile as UTF-8
    ''' without a byte-order mark. Returns -1 on success and 0 on a WebException. Other exception
    ''' types are not caught here.
    ''' </summary>
    Public Shared Function webQuery(ByVal lUrl As String, ByVal lOutFile As String) As Integer
        Dim request As HttpWebRequest
        Dim strReslut As String

        Try

            request = WebRequest.Create(lUrl)
            getSslPolicy()
            request.UseDefaultCredentials = True
            request.Credentials = CredentialCache.DefaultCredentials
            If Not request.Proxy Is Nothing Then
                request.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials
            End If
            ' "sys=80" requests are cut off after 3 seconds, others after 30. The same limit also
            ' applies to reading the response stream.
            If InStr(lUrl, "sys=80") > 0 Then
                ' 對法規庫管請求3秒，否則會抓個半天
                request.Timeout = 3000
            Else
                request.Timeout = 30000

            End If
            request.ReadWriteTimeout = request.Timeout
            request.UserAgent = "Mozilla/5.0"
            request.Referer = getDomain(lUrl)

            request.ServicePoint.Expect100Continue = False
            request.Expect = ""
            request.KeepAlive = False
            Using response As HttpWebResponse = request.GetResponse()
                Using responseStream = New StreamReader(response.GetResponseStream(), System.Text.Encoding.UTF8, True)
                    strReslut = responseStream.ReadToEnd()
                End Using

                File.WriteAllText(lOutFile, strReslut, New UTF8Encoding(False))
            End Using
        Catch ex As WebException
            ' No response object means the request never got an HTTP reply, so only the status is
            ' logged.
            If ex.Response Is Nothing Then
                WriteLog("sys:webQuery 錯誤:診斷：企業防火牆、Proxy 或網路直接阻擋> " & ex.Message & "> " & ex.Status.ToString())
                Return 0
            End If
            ' An HTTP error reply is summarised from its status, server and headers. Its body is
            ' also read so the log shows what the server returned.
            Dim resp As HttpWebResponse = DirectCast(ex.Response, HttpWebResponse)
            Dim msg As String
            msg &= " Resp.StatusCode = " & CInt(resp.StatusCode)
            msg &= ", Resp.StatusDescription = " & resp.StatusDescription
            msg &= ", Resp.Server = " & resp.Server
            msg &= ", Resp.Headers = " & resp.Headers.ToString()
            msg &= ", ex.Message = " & ex.Message
            msg &= ", ex.Status = " & ex.Status.ToString()
            Dim reader As New StreamReader(resp.GetResponseStream())
            Dim bodyText As String = reader.ReadToEnd()
            ' Failures are classified for the log: timeout, DNS/connect/proxy failure, HTTP status
            ' groups (firewall-style blocks such as 403/406/417/429/503 vs. site errors such as
            ' 400/401/404/405/500), and everything else.
            Select Case ex.Status
                Case WebExceptionStatus.Timeout
                    ' Issue: Timeout
                    ' 現象：請求長時間沒有回應
                    ' 可能：網路異常、WAF 主動靜默丟包
                    WriteLog("sys:webQuery 錯誤:診斷：Timeout → 網路異常或 WAF 主動 Reset > " & bodyText & "> " & Format(lUrl) & ":" & msg)

                Case WebExceptionStatus.NameResolutionFailure, WebExceptionStatus.ConnectFailure, WebExceptionStatus.ProxyNameResolutionFailure
                    ' 情境
                    ' DNS 無法解析
                    ' 公司 / 校園防火牆封鎖
                    ' 較少是 WAF，多是網路層
                    WriteLog("sys:webQuery 錯誤:診斷：企業防火牆或 Proxy 阻擋 > " & bodyText & "> " & Format(lUrl) & ":" & msg)
                Case WebExceptionStatus.ProtocolError
                    Select Case resp.StatusCode
                        Case HttpStatusCode.Forbidden,
                             HttpStatusCode.NotAcceptable,
                             HttpStatusCode.ExpectationFailed,
                             CType(429, HttpStatusCode),
                             HttpStatusCode.ServiceUnavailable
                            ' WAF / Bot 阻擋（最常見）
                            WriteLog("sys:webQuery 錯誤:診斷：WAF 阻擋（StatusCode = " & CInt(resp.StatusCode) & "） " & bodyText & "> " & Format(lUrl) & ":" & msg)

                        Case HttpStatusCode.BadRequest,
                             HttpStatusCode.Unauthorized,
                             HttpStatusCode.NotFound,
                             HttpStatusCode.MethodNotAllowed,
                             HttpStatusCode.InternalServerError
                            ' 401 / 404 ≠ WAF
                            ' 多半是：帳號未登入、頁面下架、商品不存在
                            WriteLog("sys:webQuery 錯誤:診斷：網站本身錯誤（StatusCode = " & CInt(resp.StatusCode) & "） >" & bodyText & "> " & Format(lUrl) & ":" & msg)
                        Case Else
                            ' Issue: Other HTTP errors
                            ' 現象：結構化存在，但非 WAF
                            WriteLog("sys:webQuery 錯誤:診斷：其他 HTTP 錯誤（StatusCode = " & CInt(resp.StatusCode) & "） >" & bodyText & "> " & Format(lUrl) & ":" & msg)
                    End Select

                Case Else
                    WriteLog("sys:webQuery 錯誤:診斷：未分類錯誤（Status = " & ex.Status.ToString() & "）>" & bodyText & "> " & Format(lUrl) & ":" & msg)
            End Select
            ' The reader and error response are closed before returning 0.
            reader.Close()
            resp.Close()
            Return 0
        End Try
        Return -1   ' 每次傳回 true 值

    End Function

    ''' <summary>
    ''' Convenience overload that forwards to the three-argument webQueryData with content type
    ''' "application/octet-stream".
    ''' </summary>
    Public Shared Function webQueryData(ByVal lUrl As String, ByVal lOutFile As String) As Integer
        Return webQueryData(lUrl, lOutFile, "application/octet-stream")
    End Function

End Class
