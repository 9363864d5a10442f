Option Compare Text

Partial Public Class common
    Public Shared gErrMsg As String
    Public Shared gV01File As String = "stv01"

    ''' <summary>
    ''' Finds each occurrence of a marker whose closing character is the last character of lSouParm,
    ''' and replaces that span with lSouRepl. Options written inside the span as
    ''' "|key:value|key:value" are first applied to the replacement through getReplace. Example:
    ''' lSouParm "[P]" and lSour "x [P|a:1] y" give the span "[P|a:1]" and the pair a→1. Because
    ''' lSour is ByRef, the caller's variable also ends up holding the rewritten text.
    ''' </summary>
    Public Shared Function getParmReplace(ByRef lSour As String, ByRef lSouParm As String, ByRef lSouRepl As String) As String
        ' Runtime errors skip to the next statement, so a failing step leaves lSour as far as it
        ' got.
        On Error Resume Next

        Dim lHavParm As String = ""
        If String.IsNullOrWhiteSpace(lSouParm) Then Return lSour '空白時,直接返回
        ' The marker is split into its opening text (all but the last character) and its closing
        ' character. Example: "[P]" gives "[P" and "]".
        Dim lVal As String = Mid(lSouParm, 1, Len(lSouParm) - 1)
        Dim lVal2 As String = Mid(lSouParm, Len(lSouParm))

        Do While InStr(lSour, lVal, vbTextCompare) > 0

            Dim lPS As String = ""
            Dim lLS As String = ""
            Dim lPL As String = ""
            Dim lLL As String = ""

            lPS = InStr(lSour, lVal, vbTextCompare)
            ' The closing character is searched only after the opening text, so a closing
            ' character inside the opening text is not matched.
            lLS = InStr(lPS + Len(lVal), lSour, lVal2, vbTextCompare)
            ' An opening text with no closing character after it ends the loop and leaves the rest
            ' of the text as it is.
            If lLS <= 0 Then Exit Do
            lHavParm = Mid(lSour, CInt(lPS), lLS - lPS + 1)

            Dim lVal1 As String = lSouRepl
            ' Text after the first "|" up to the closing character is read as option items. The
            ' last character is dropped and a "|" is added so that each item ends with "|".
            ' Example: "[P|a:1]" yields "a:1|".
            If InStr(lHavParm, "|", vbTextCompare) > 0 Then
                lLL = Mid(lHavParm, InStr(lHavParm, "|", vbTextCompare) + 1)
                lLL = Mid(lLL, 1, Len(lLL) - 1) + "|"

                Do While InStr(lLL, "|", vbTextCompare) > 0
                    lPL = Mid(lLL, 1, InStr(lLL, "|", vbTextCompare) - 1)
                    lLL = Mid(lLL, InStr(lLL, "|", vbTextCompare) + 1)
                    ' Items without a colon are ignored. Keys and values are trimmed before they
                    ' are applied to the replacement copy.
                    If InStr(lPL, ":", vbTextCompare) > 0 Then
                        lPS = Trim(Mid(lPL, 1, InStr(lPL, ":", vbTextCompare) - 1))
                        lLS = Trim(Mid(lPL, InStr(lPL, ":", vbTextCompare) + 1))
                        lVal1 = getReplace(lVal1, lPS, lLS)
                    End If
                Loop
            Else
                ' Without options, only the bare marker is replaced. A span such as "[Px]" for the
                ' marker "[P]" then no longer matches, and the check below stops the loop instead
                ' of letting it repeat.
                lHavParm = lSouParm
            End If

            If InStr(lSour, lHavParm, vbTextCompare) = 0 Then Exit Do
            ' The whole span is replaced, including its options. The loop then looks for the next
            ' occurrence in the rewritten text.
            lSour = getReplace(lSour, lHavParm, lVal1)
        Loop

        Return lSour
    End Function

    ''' <summary>
    ''' Builds a length-prefixed field: "{", the length of the mark, the digit count of the value
    ''' length, the upper-cased mark, the value length, then the value. Example: mark "ab" and value
    ''' "hi" become "hi " with length 3, giving "{21AB3hi ".
    ''' </summary>
    Public Shared Function setStrFormat(lMark As String, lStr As Object) As String

        Dim lLen, lLen1, lLen2 As Integer
        Dim lVal As String
        Dim lSb As New System.Text.StringBuilder()

        ' Nothing and DBNull are both treated as an empty value.
        If IsNothing(lStr) OrElse IsDBNull(lStr) Then lStr = ""
        lVal = Mid(CType(lStr, String), 1)
        Try
            ' ToString covers values that are not strings. If it fails, the value becomes empty.
            ' Trailing blanks are trimmed before the length is counted.
            lVal = lStr.ToString().TrimEnd()
        Catch ex As Exception
            lVal = ""
        End Try
        If lVal.Contains(vbLf) Then
            ' CRLF is first collapsed to LF so it is not doubled, then every LF becomes CRLF. Line
            ' breaks therefore count as two characters in the length.
            lVal = lVal.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        End If

        ' The added space is counted in the length, so an empty value still gives length 1.
        lVal &= " "
        lLen = Len(lVal)

        lMark = UCase(lMark)
        lLen1 = Len(lMark)
        lLen2 = Len(Format(lLen, ""))
        lSb.Append("{").Append(Format(lLen1, "0")).Append(Format(lLen2, "0")).Append(lMark).Append(Format(lLen, "")).Append(lVal)
        Return lSb.ToString()
    End Function

    ''' <summary>
    ''' Returns the text before the first "-", with quotes removed and right-trimmed. Example:
    ''' "A01-Name" gives "A01", and "-Name" gives "".
    ''' </summary>
    Public Shared Function getText2(lVal As String) As String
        If String.IsNullOrEmpty(lVal) Then Return ""
        Dim lStr As String = Trim(lVal)
        If lStr.IndexOf("-") >= 0 Then lStr = Mid(lStr, 1, InStr(lStr, "-", vbTextCompare) - 1)
        lStr = getReplace(lStr, "'", "")
        getText2 = RTrim(lStr)
    End Function

    ''' <summary>
    ''' Like getText2, but a "-" directly followed by a letter or digit is kept as part of the code.
    ''' In that case the cut is at the second "-", if there is one.
    ''' </summary>
    Public Shared Function getText3(lVal As String) As String
        If String.IsNullOrEmpty(lVal) Then Return ""
        Dim lStr As String = Trim(lVal)
        If lStr.IndexOf("-") >= 0 Then
            Dim lLft As String = LCase(Mid(lStr, InStr(lStr, "-", vbTextCompare) + 1, 1))
            ' The character is lower-cased first, so upper-case letters also count as letters
            ' here.
            If (lLft >= "0" AndAlso lLft <= "9") OrElse (lLft >= "a" AndAlso lLft <= "z") Then
                If InStr(InStr(lStr, "-", vbTextCompare) + 1, lStr, "-", vbTextCompare) > 0 Then
                    lStr = Mid(lStr, 1, InStr(InStr(lStr, "-", vbTextCompare) + 1, lStr, "-", vbTextCompare) - 1)
                End If
            Else
                lStr = Mid(lStr, 1, InStr(lStr, "-", vbTextCompare) - 1)
            End If
            ' A range whose two sides are equal collapses to one side. Example: "2020-2020-Total"
            ' is cut to "2020-2020" and then becomes "2020".
            If lStr.IndexOf("-") >= 0 Then
                Dim leng As Integer = InStr(lStr, "-", vbTextCompare)
                Dim lyy As String = Trim(Mid(lStr, 1, leng - 1))
                Dim lmm As String = Trim(Mid(lStr, leng + 1))
                If lyy = lmm Then lStr = lyy
            End If
        End If
        lStr = getReplace(lStr, "'", "")
        getText3 = RTrim(lStr)
    End Function

    Public Shared Function getText(lVal As String) As String
        If String.IsNullOrEmpty(lVal) Then Return ""
        Return Trim(getText2(lVal))
    End Function

    ''' <summary>
    ''' Returns everything after the first "-", untrimmed on the left. Example: "A01-Name" gives
    ''' "Name". Text without "-" is returned whole.
    ''' </summary>
    Public Shared Function getTextName(lText As String) As String
        If String.IsNullOrEmpty(lText) Then Return ""
        If lText.IndexOf("-") >= 0 Then lText = Mid(lText, InStr(lText, "-", vbTextCompare) + 1)
        getTextName = RTrim(lText)
    End Function

    Public Shared Function getDouble(lVal As String) As Double
        If String.IsNullOrEmpty(lVal) Then Return 0
        ' getValuePlus with type 0 stops at the first stray character, and Val reads the resulting
        ' numeric string.
        getDouble = Val(getValuePlus(0, lVal))
    End Function

    Public Shared Function getLong(lVal As String) As Long
        If String.IsNullOrEmpty(lVal) Then Return 0
        getLong = Val(getValuePlus(0, lVal))
    End Function

    Public Shared Function getInt(lVal As String) As Integer
        If String.IsNullOrEmpty(lVal) Then Return 0
        ' Val yields a Double. The Mod brings values at or beyond 2^31 back into range before the
        ' implicit conversion to Integer, so 2147483650 gives 2.
        getInt = Val(getValuePlus(0, lVal)) Mod 2147483648
    End Function

    Public Shared Function getValue(lVal As String) As String
        If String.IsNullOrEmpty(lVal) Then Return "0"
        getValue = getValuePlus(0, lVal)
    End Function

    ''' <summary>
    ''' Passes through to the string overload of getValuePlus, which also reports any letter found
    ''' before or after the number through the ByRef marks.
    ''' </summary>
    Public Shared Function getValue(lStr As String, ByRef lPMk As String, ByRef lLMk As String) As String
        Return getValuePlus(lStr, lPMk, lLMk)
    End Function

    ''' <summary>
    ''' Turns loosely formatted text into a numeric string. Blank input gives "0". Parentheses mean
    ''' a negative number, ", " cuts off the rest, and a value that is numeric without commas and
    ''' spaces is returned at once. Date-like text goes to comDB.getDateToInt. Everything else is
    ''' narrowed from full-width and scanned by ProcessType3 (type 3) or ExtractNumeric. On any
    ''' error the result is Val of the raw input.
    ''' </summary>
    Public Shared Function getValuePlus(lType As Integer, lField2 As String) As String
        On Error GoTo L0

        If String.IsNullOrWhiteSpace(lField2) Then Return "0"

        Dim lField As String = lField2.Trim()

        '先处理括号表示负数的情况
        If lField.StartsWith("(") AndAlso lField.EndsWith(")") Then
            ' "(1,234)" becomes "-1,234" and then "-1234" in the separator-free check below.
            lField = "-" & lField.Substring(1, lField.Length - 2)
        End If

        '分隔符号
        Dim lPosSpace As Integer = lField.IndexOf(", ")
        If lPosSpace >= 0 Then
            lField = lField.Substring(0, lPosSpace)
        End If

        '处理千分位分隔符的情况 - 先移除逗号和空格,再判断是否为数字
        Dim lNoSeparators As String = lField.Replace(" ", "").Replace(",", "")
        If IsNumeric(lNoSeparators) Then
            Return CDbl(lNoSeparators).ToString()
        End If

        '日期
        If Not lField.Contains(",") AndAlso (lField.Contains("-") OrElse lField.Contains("/")) Then
            ' Only a "-" or "/" with a time marker, or a repeated separator, is taken as a date. A
            ' single separator, as in "5-3", falls through to ExtractNumeric, which gives "5".
            Dim lHasTime As Boolean = lField.Contains(":") OrElse lField.Contains("午") OrElse lField.Contains("AM") OrElse lField.Contains("PM")
            Dim lHasMultipleSep As Boolean = (lField.IndexOf("-") <> lField.LastIndexOf("-") OrElse lField.IndexOf("/") <> lField.LastIndexOf("/"))
            If lHasTime OrElse lHasMultipleSep Then
                Return comDB.getDateToInt(1, lField).ToString()
            End If
        End If

        '全型數字
        lField = StrConv(lField, vbNarrow)

        If lType = 3 Then
            Return ProcessType3(lField)
        Else
            Return ExtractNumeric(lField, lType)
        End If

L0:
        Return Val(lField2)
    End Function

    ''' <summary>
    ''' Collects digits and "." and skips separators and symbols. A "-" or "(" puts one minus in
    ''' front. With type 0 this happens only before any digit, and a second sign stops the scan. Any
    ''' other character stops types below 5 and is skipped from 5 up. Example with type 0:
    ''' "$1,234.5kg" gives "1234.5". With type 1, "1-2" gives "-12".
    ''' </summary>
    Private Shared Function ExtractNumeric(lField As String, lType As Integer) As String
        Dim lSb As New System.Text.StringBuilder()
        Dim lHasSign As Boolean = False

        On Error GoTo L0
        For i As Integer = 0 To lField.Length - 1
            Dim lChar As Char = lField(i)

            Select Case lChar
                Case "0"c To "9"c, "."c
                    lSb.Append(lChar)

                Case "-"c, "("c
                    If (lType = 0 AndAlso lSb.Length > 0) OrElse lHasSign Then
                        Exit For
                    Else
                        lSb.Insert(0, "-"c)
                        lHasSign = True
                    End If

                ' An E followed by numeric text keeps up to four characters from the E, and the
                ' scan then ends. Example: "1E5" gives 100000.
                Case "E"c, "e"c
                    If i + 1 >= lField.Length OrElse
                       Not IsNumeric(lField.Substring(i + 1, Math.Min(3, lField.Length - i - 1))) Then
                        Exit For
                    Else
                        lSb.Append(lField.Substring(i, Math.Min(4, lField.Length - i)))
                        Exit For
                    End If

                Case ","c, "/"c, ":"c ' 移除千分位、日期、時間分隔符

                Case "$"c, ")"c, "+"c, "_"c ' 移除貨幣符號、括號、加號、下底線

                Case " "c, "%"c ' 移除空白、百分比符號

                Case ControlChars.Lf, ControlChars.Cr ' 移除換行、回車

                Case Else
                    If (lType < 5) Then
                        Exit For ' 停止處理
                    End If
            End Select
        Next

        Return Val(lSb.ToString()).ToString()

L0:
        ' An error yields 0, converted to the string "0".
        Return 0
    End Function

    ''' <summary>
    ''' Skips leading blanks, including the full-width space. It drops leading zeros, stops at a
    ''' blank after digits, and keeps letters so the string overload of getValuePlus can read them
    ''' as marks. A sign seen before any digit makes the result negative. Example: "  007 A" gives
    ''' "7".
    ''' </summary>
    Private Shared Function ProcessType3(lField As String) As String
        Dim lSb As New System.Text.StringBuilder()
        Dim lHasSign As Boolean = False
        Dim lHasDigit As Boolean = False

        For Each lChar As Char In lField
            Select Case lChar
                Case " "c, ChrW(12288) ' 半形空白、全形空白
                    If Not lHasDigit Then
                        Continue For
                    Else
                        Exit For
                    End If

                Case "0"c
                    If lHasDigit Then lSb.Append(lChar)

                Case "1"c To "9"c, "."c
                    lHasDigit = True
                    lSb.Append(lChar)

                Case "-"c, "("c
                    If lHasDigit Then
                        Exit For
                    Else
                        lHasSign = True
                        ' Setting lHasDigit after a sign means zeros that follow are kept, and a
                        ' second sign ends the scan.
                        lHasDigit = True
                    End If

                Case ","c, "/"c ' 移除千分位與日期符號

                Case "%"c, ControlChars.Lf, ControlChars.Cr ' 移除百分比符號、換行、回車

                Case Else
                    lSb.Append(lChar)
            End Select
        Next

        Dim lStr As String = lSb.ToString()
        Dim lPMk As String = "", lLMk As String = ""

        Dim result As Double = Val(getValuePlus2(lStr, lPMk, lLMk))
        ' Math.Abs ensures the result is negative whether or not the parsed text already carried a
        ' minus.
        If lHasSign Then result = -Math.Abs(result)

        Return result.ToString()
    End Function

    Public Shared Function getValuePlus2(lStr As String, ByRef lPMk As String, ByRef lLMk As String) As String
        Return getValuePlus(lStr, lPMk, lLMk)
    End Function

    ''' <summary>
    ''' Separates the number from a leading and a trailing letter. lPMk receives the first letter
    ''' before the number, and lLMk the last letter after it. Both are " " when there is none, and
    ''' "" when the text is numeric or empty. Example: "a12" gives 12, with lPMk "a" and lLMk " ".
    ''' </summary>
    Public Shared Function getValuePlus(ByVal lStr As String, ByRef lPMk As String, ByRef lLMk As String) As String

        '取資料, 不可分隔, getvalue(ca001, plmk , lmk)
        Dim lLen As Integer
        Dim lPosS, lPosE As Integer
        Dim lVal As String
        Dim lLenV As Integer
        Dim lVai As Double

        If String.IsNullOrEmpty(lStr) Then
            lPMk = "" : lLMk = ""
            getValuePlus = "0"
            Return getValuePlus
        End If

        Dim lTemp As String = lStr.Replace(",", "").Replace(" ", "")
        If (IsNumeric(lTemp)) Then
            lPMk = "" : lLMk = ""
            getValuePlus = CDbl(lTemp).ToString()
            Return getValuePlus
        Else
            lStr = lStr.Trim()
            ' "..." is read as 0 with lPMk "u".
            If lStr = "..." Then
                lPMk = "u" : lLMk = ""
                getValuePlus = "0"
                Return getValuePlus
            End If

            ' 大寫,小寫
            lPMk = " " : lLMk = " "
            lLen = lStr.Length
            lPosS = -1 : lPosE = lLen

            For i As Integer = 0 To lLen - 1
                Dim c As Char = lStr(i)
                If (c >= "a"c AndAlso c <= "z"c) OrElse (c >= "A"c AndAlso c <= "Z"c) Then
                    lPMk = c.ToString() : lPosS = i : Exit For
                ElseIf c <> " "c AndAlso c <> vbLf AndAlso c <> vbCr Then
                    ' The first non-blank character that is not a letter sets lPosS one before
                    ' itself, so the value starts at that character.
                    lPosS = i - 1 : Exit For
                End If
            Next

            If lLen > 1 Then
                For i As Integer = lLen - 1 To lPosS + 1 Step -1
                    Dim c As Char = lStr(i)
                    If (c >= "a"c AndAlso c <= "z"c) OrElse (c >= "A"c AndAlso c <= "Z"c) Then
                        ' An upper-case E with at least two characters after it is kept with the
                        ' next two characters as part of the number, instead of being taken as the
                        ' trailing mark.
                        If c = "E"c AndAlso i + 2 < lLen Then
                            lPosE = i + 3
                        Else
                            lLMk = c.ToString() : lPosE = i
                        End If
                        Exit For
                    ElseIf c <> " "c AndAlso c <> vbLf AndAlso c <> vbCr Then
                        lPosE = i + 1 : Exit For
                    End If
                Next
            End If

            lLenV = lPosE - lPosS - 1
            ' When the marks leave nothing between them, as in "ab", the whole text is parsed, and
            ' getValue then returns 0.
            If lLenV <= 0 Then
                lVal = lStr
            Else
                lVal = lStr.Substring(lPosS + 1, lLenV).Trim()
            End If

            ' getValue reaches getValuePlus with type 0, never type 3, so this call does not come
            ' back through ProcessType3.
            lVai = getValue(lVal)

            ' When there is no leading mark and nothing is left between the marks, a trailing mark
            ' alone is moved to lPMk.
            If lVai = 0 AndAlso lVal.Length = 0 AndAlso String.IsNullOrWhiteSpace(lPMk) AndAlso Not String.IsNullOrWhiteSpace(lLMk) Then

                lPMk = lLMk : lLMk = " "
            End If

            getValuePlus = lVai.ToString()
            Return getValuePlus
        End If
    End Function

    ''' <summary>
    ''' A code starting with P shows the message on the current form's status label, and only while
    ''' that form is visible. A code starting with E either shows a message box or logs the message,
    ''' depending on the two show-message flags. Option Compare Text makes "p" and "e" match too.
    ''' Other codes do nothing.
    ''' </summary>
    Public Shared Sub sysStdMsg(lCode As String, lMessage As String)
        On Error Resume Next
        If Mid(lCode, 1, 1) = "P" Then
            If curForm Is Nothing OrElse Not curForm.Visible Then Return
            curForm.errMsg.Text = lMessage
        ElseIf Mid(lCode, 1, 1) = "E" Then
            If sshowMsg = 0 AndAlso comDB.DBshowMsg = 0 Then
                gErrMsg = lMessage
                comIO.writeFileText(getRandom(7) & ".log", lMessage & ":" & curSql & " >> " & comDB.getVer())
                ' The message is cut to 5000 characters. The title carries the program name and
                ' id, the current time and the application version.
                MsgBox(Mid(lMessage & " ", 1, 5000), MsgBoxStyle.OkOnly, gPgmNm & "(" & gPgmId & "/" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & " \ " & Format(My.Application.Info.Version.Major, "") & "." & Format(My.Application.Info.Version.Minor, "") & "." & Format(My.Application.Info.Version.Build, "") & ")")
            Else
                writeLog(lMessage)
            End If
        End If
    End Sub

    Public Shared Function downLoadFile(lPgmId As String) As String
        Return downLoadFile("", lPgmId)
    End Function

    ''' <summary>
    ''' Makes sure the local copy of a program or file matches the newest version in gV01File. It
    ''' writes the stored content to a .bak file and swaps it in. downFileMark ends as 2 when the
    ''' copy is current, 1 after a replacement, 9 when the swap left the .bak behind, and 0
    ''' otherwise. Returns the local path plus any text that followed the first space in lPgmId.
    ''' </summary>
    Public Shared Function downLoadFile(lSubPath As String, ByVal lPgmId As String) As String

        Dim lWhere, lWhere2 As String
        Dim lPath1, lPathId, lPathVer As String
        Dim lPgmId2 As String

        Dim lRow As DataRow
        Dim lType As Integer
        Dim lStr As String
        Dim lVer1, lVer2 As String

        lPathVer = ""
        lVer1 = ""

        On Error Resume Next
        If Not IsNothing(curForm) Then
            curForm.UseWaitCursor = True
            lStr = curForm.errMsg.Text
        End If

        ' 處理路徑設定
        downFileMark = 0
        ' An empty sub-path means the program folder. A path containing "\\" or ":" is used as
        ' given. Any other sub-path becomes a folder under the work path.
        If Len(lSubPath) = 0 Then
            lPath1 = getExePath()
        ElseIf lSubPath = getWorkPath() Then
            lPath1 = getWorkPath()
        ElseIf InStr(lSubPath, "\\", vbTextCompare) <> 0 OrElse InStr(lSubPath, ":", vbTextCompare) > 0 Then
            lPath1 = lSubPath
        Else
            lPath1 = getWorkPath() & lSubPath & "\"
        End If

        ' 處理特殊檔案名稱
        If InStr(lPgmId, " ", vbTextCompare) > 0 Then
            lWhere = Mid(lPgmId, InStr(lPgmId, " ", vbTextCompare))
            lPgmId = Trim(Mid(lPgmId, 1, InStr(lPgmId, " ", vbTextCompare)))
        End If

        ' 檢查檔案存放路徑
        If lPgmId.Contains("$") AndAlso Not lPgmId.Contains("$1") Then
            If Not lPath1.Contains("$1") Then
                lPath1 = lPath1 & "$1\"
            End If
        ElseIf lPgmId.Contains("#") AndAlso Not lPgmId.Contains("#1") Then
            If Not lPath1.Contains("#1") Then
                lPath1 = lPath1 & "#1\"
            End If
        End If

        ' 建立目標資料夾
        If Len(Dir(lPath1, vbNormal)) = 0 Then mkDir1(lPath1)
        ' A name without an extension is treated as an .exe.
        If InStr(lPgmId, ".", vbTextCompare) = 0 Then lPgmId = lPgmId & ".exe"
        lPgmId2 = lPgmId
        '如果都包含請優先使用$
        If lPgmId.Contains("$") Then
            lPgmId2 = getReplace(lPgmId, "$", "")
            lType = 1
        ElseIf lPgmId.Contains("#") Then
            lPgmId2 = getReplace(lPgmId, "#", "")
            lType = 2
        End If
        ' Only names without the three listed substrings are looked up in the table under their
        ' stripped name. The others keep the marker in the lookup.
        If lType > 0 AndAlso
            InStr(1, lPgmId, "melvobex", vbTextCompare) = 0 AndAlso
            InStr(1, lPgmId, "spire", vbTextCompare) = 0 AndAlso
            InStr(1, lPgmId, "syn", vbTextCompare) = 0 Then
            lPgmId = lPgmId2
        End If

        lPathId = lPath1 & lPgmId2

        ' 取得資料庫版本資訊
        sysStdMsg("P", "應用程式啟動中, 請稍候")
        ' The program is searched under its name, its name without ".exe", and its name with
        ' ".exe" added. Sorting ver descending makes Rows(0) the highest version.
        lWhere2 = "select ver from " & gV01File & " where pgmid='" & Replace(lPgmId, "'", "''") & "' or pgmid='" & Replace(getReplace(lPgmId, ".exe", ""), "'", "''") & "' or pgmid='" & Replace(lPgmId, "'", "''") & ".exe' order by ver desc"
        If comDB.tableOpenNoErr(1, 91, lWhere2, "") Then
            lRow = comDB.tableGetSource(91).Rows(0)
            lVer1 = "   " : lPathVer = Trim(lRow(0))
            ' Colons in both versions become dots before Val compares them as numbers. Example:
            ' "1:5" is compared as 1.5.
            lVer1 = comIO.readFileText(lPathId & ".ver") : lVer1 = Trim(getReplace(lVer1, ":", "."))
            lPathVer = Trim(getReplace(lPathVer, ":", "."))
            lVer2 = Trim(lRow(0))
            '                                       資料庫版本,               檔案存在
            If Val(lPathVer) <= Val(lVer1) AndAlso Len(Dir(lPathId, vbNormal)) > 0 Then
                downFileMark = 2
            Else ' 需要更新檔案
                sysStdMsg("P", "應用程式版本更新中, 請稍候")
                ' The new version goes to .verbak first and the old .ver is removed, so a .ver
                ' only reappears once the new file is in place. An interrupted update is therefore
                ' fetched again next time.
                Kill(lPathId & ".verbak")
                Kill(lPathId & ".bak*")
                comIO.writeFileText(lPathId & ".verbak", lPathVer)
                lWhere2 = "select content1 from " & gV01File & " where (pgmid='" & Replace(lPgmId, "'", "''") & "' or pgmid='" & Replace(getReplace(lPgmId, ".exe", ""), "'", "''") & "' or pgmid='" & Replace(lPgmId, "'", "''") & ".exe') and ver='" & Replace(lVer2, "'", "''") & "' "
                If sUnitMode = 11 Then
                    lWhere2 = lWhere2 & " And 8168=8168 "
                End If
                lWhere2 = lWhere2 & " order By ver "

                comDB.tableOpen(1, 91, lWhere2, "")
                lRow = comDB.tableGetSource(91).Rows(0)
                comDB.imageFileGen(lRow, "content1", lPathId & ".bak")
                comIO.killFile(lPathId & ".ver")
                ' 新版檔案存在
                If Len(Dir(lPathId & ".bak", vbNormal)) > 0 Then
                    Dim lLenth As Integer = comIO.getFileLen(lPathId & ".bak")
                    ' The downloaded file must be larger than a minimum size to count as complete:
                    ' 5000 bytes for .exe, 500 for .dll, and 20 otherwise.
                    Dim downLen As Integer = 20
                    If InStr(1, lPathId, ".exe", vbTextCompare) > 0 Then
                        downLen = 5000
                    End If
                    If InStr(1, lPathId, ".dll", vbTextCompare) > 0 Then
                        downLen = 500
                    End If
                    ' 新版檔案不是太小, 確定下載完成
                    If lLenth > downLen Then
                        comIO.killFile(lPathId)
                        ' A file that still has length after the delete is moved aside to .bak2 so
                        ' the new file can take its name.
                        If comIO.getFileLen(lPathId) > 0 Then
                            comIO.killFile(lPathId & ".bak2")
                            Rename(lPathId, lPathId & ".bak2")
                        End If
                        Rename(lPathId & ".verbak", lPathId & ".ver")
                        Rename(lPathId & ".bak", lPathId)
                        ' A .bak still present means the rename failed. Removing .ver forces
                        ' another attempt on the next call.
                        If Len(Dir(lPathId & ".bak", vbNormal)) > 0 Then
                            downFileMark = 9
                            comIO.killFile(lPathId & ".ver")
                        Else
                            downFileMark = 1
                            comIO.killFile(lPathId & ".bak*")
                        End If
                    End If
                End If
            End If
        Else
            ' With no version row, the path is kept only for the listed calling programs or the
            ' listed name prefixes. Otherwise the result is empty.
            Select Case LCase(gPgmId)
                Case "statiscontrol", "statiscntrl", "sdsql", "statismenu"
                Case Else
                    Select Case LCase(Mid(lPgmId2, 1, 2))
                        Case "sd", "st", "dg", "ch", "pg", "re", "lg", "aa", "td", "tc"
                        Case Else
                            lPathId = ""
                            lWhere = ""
                    End Select
            End Select
        End If

        If Not IsNothing(curForm) Then
            curForm.UseWaitCursor = False
            curForm.errMsg.Text = lStr
        End If
        setTimeTick(0)
        ' Trim removes the joining space when there were no arguments, so a cleared path gives an
        ' empty string.
        Return Trim(lPathId & " " & lWhere)
    End Function
End Class
