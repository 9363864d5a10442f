' Serializes field-layout records (TypeFld) into compact format strings and copies them. It also
' converts the "!"-separated control-code strings kept in their fldStr to and from TypeOprFld
' arrays, and writes deduplicated rows to the stl05 log table. commCopyGetFld ties the middle part
' together: it copies a record with commCopy, parses fldStr with gridDeFormatAry, refreshes
' entries from getFldAttr, then rebuilds fldStr with gridFormatAry. commFormat and gridDeFormatAry
' keep shared state (sCommFont, tmpOprFld) across calls, so the result of a call depends on
' earlier calls. Option Compare Text makes the string equality tests and InStr here
' case-insensitive.
Option Compare Text
Imports garvavan.lib
Imports System.Text
Imports System.Management
Imports System.Drawing.Printing

Partial Public Class subCom


#Region "Form Comm Routine"

    'change -- 620)

    Public Shared Function commFormat(ByRef lArray As TypeFld) As String
        '--------------------------------------------------------------
        'Func : Create Format String for Save Variable
        'return -- Format String as String
        '--------------------------------------------------------- 11.03.19
        Dim lForm As _
    TypeFld = lArray
        ' TypeFld is a class (it is tested with Is Nothing), so lForm is the caller's object and
        ' the defaults filled in below are written back into it. The result starts with one shape
        ' character and four 5-character numbers, followed by tagged items from setStrFormat.
        Dim lStr As New StringBuilder()

        'int
        If sCommFont Is Nothing Then sCommFont = New TypeCommFont
        ' Negative positions and shape are clamped to 0, and a non-positive font size falls back
        ' to sFontSize2. Negative sizes are derived from the font size, e.g. a 4-character format
        ' at font size 10 gets height (4*10+200)/sysPrint.TwipUnit.
        With lForm
            If .fontSize <= 0 Then .fontSize = sFontSize2
            If .shape < 0 Then .shape = 0
            If .top < 0 Then .top = 0
            If .left < 0 Then .left = 0
            If .width < 0 Then .width = .fontSize * 20 / sysPrint.TwipUnit
            If .height < 0 Then .height = (Len(.format) * .fontSize + 200) / sysPrint.TwipUnit
            lStr.Append(setShape(.shape))
            ' "00.00" is cut to 5 characters so each number has a fixed width: 3.5 gives "03.50",
            ' but 123.456 gives "123.46", which is cut to "123.4".
            lStr.Append(Mid(Format$(.left, "00.00"), 1, 5))
            lStr.Append(Mid(Format$(.top, "00.00"), 1, 5))
            lStr.Append(Mid(Format$(.width, "00.00"), 1, 5))
            lStr.Append(Mid(Format$(.height, "00.00"), 1, 5))
            ' The "P" item is written on every call.
            lStr.Append(setStrFormat("P", "1"))
            'area
            If sCommFont.fontSize = .fontSize Then
            Else
                ' Font and format items are emitted only when they differ from the shared
                ' sCommFont, which is then updated. Each string therefore carries only changes
                ' against the previous call, and strings must be read back in the order they were
                ' produced. The first call after sCommFont is created writes every item that
                ' differs from a new TypeCommFont.
                lStr.Append(setStrFormat("S", .fontSize))
                sCommFont.fontSize = .fontSize
            End If
            If sCommFont.fontColor = .fColor Then
            Else
                lStr.Append(setStrFormat("C", .fColor))
                sCommFont.fontColor = .fColor
            End If
            If .fontBold = sCommFont.fontBold Then
            Else
                lStr.Append(setStrFormat("B", .fontBold))
                sCommFont.fontBold = .fontBold
            End If
            If .fontItalic = sCommFont.fontItalic Then
            Else
                lStr.Append(setStrFormat("I", .fontItalic))
                sCommFont.fontItalic = .fontItalic
            End If
            If .fontUnderline = sCommFont.fontUnderline Then
            Else
                lStr.Append(setStrFormat("U", .fontUnderline))
                sCommFont.fontUnderline = .fontUnderline
            End If
            If .fontName = sCommFont.fontName Then
            Else
                ' Under Option Compare Text, a font name that differs only in letter case counts
                ' as equal and is not emitted.
                lStr.Append(setStrFormat("N", .fontName))
                sCommFont.fontName = .fontName
            End If
            If .format = sCommFont.format Then
            Else
                lStr.Append(setStrFormat("F", .format))
                sCommFont.format = .format
            End If
            If .zeroMk Then
                ' Numeric and flag items are written only when non-zero, so a zero value and an
                ' absent item read the same.
                lStr.Append(setStrFormat("Z", .zeroMk))
            End If
            If .zeroMk2 Then
                lStr.Append(setStrFormat("Y", .zeroMk2))
            End If
            If .decimal1 Then
                lStr.Append(setStrFormat("D", .decimal1))
            End If
            If .length Then
                lStr.Append(setStrFormat("L", .length))
            End If
            If .attr Then
                lStr.Append(setStrFormat("A", .attr))
            End If
            If Len(.fldStr) > 0 Then
                ' String items are written only when non-empty.
                lStr.Append(setStrFormat("R", .fldStr))
            End If
            If Len(.fldName) > 0 Then
                lStr.Append(setStrFormat("M", .fldName))
            End If
            If Len(.fldOpt) > 0 Then
                lStr.Append(setStrFormat("O", .fldOpt))
            End If
            If Len(.fldTerm) > 0 Then
                lStr.Append(setStrFormat("T", .fldTerm))
            End If
            If .validf <> 0 Then
                lStr.Append(setStrFormat("VF", .validf))
            End If
            ' When sDate is below 990501 and validt reads as 9912, validt is replaced by 12712 in
            ' both the output and the caller's record.
            If sDate < 990501 AndAlso getValue(CStr(.validt)) = 9912 Then .validt = 12712
            If .validt <> 0 Then
                lStr.Append(setStrFormat("VT", .validt))
            End If
            If Len(.xmlTag) > 0 Then
                lStr.Append(setStrFormat("XML", .xmlTag))
            End If

        End With
        commFormat = lStr.ToString
    End Function

    ''' <summary>
    ''' Builds a new TypeFld from the listed fields of lSou, with enable always set to -1 whatever
    ''' the source holds. Because lSou is ByRef, a Nothing argument is replaced in the caller by a
    ''' new record.
    ''' </summary>
    Public Shared Function commCopy(ByRef lSou As TypeFld) As TypeFld
        '************************************************************
        'Func : area Copy
        '************************************************************
        Dim lDes As New TypeFld

        '----
        If lSou Is Nothing Then lSou = New TypeFld : lSou.enable = -1
        ' A source with no positive width or height is given a 100 by 100 box at 100,100, and this
        ' change is made on the caller's record as well.
        If lSou.width <= 0 AndAlso lSou.height <= 0 Then
            lSou.top = 100
            lSou.left = 100
            lSou.width = 100
            lSou.height = 100
        End If
        'copy
        With lSou
            lDes.enable = -1
            lDes.shape = .shape
            lDes.left = .left
            lDes.top = .top
            lDes.width = .width
            lDes.height = .height
            lDes.fColor = .fColor
            lDes.fontSize = .fontSize
            lDes.fontBold = .fontBold
            lDes.fontItalic = .fontItalic
            lDes.fontUnderline = .fontUnderline
            lDes.fontName = .fontName
            lDes.zeroMk = .zeroMk
            lDes.zeroMk2 = .zeroMk2
            lDes.decimal1 = .decimal1
            lDes.length = .length
            lDes.format = .format
            lDes.fldStr = .fldStr
            lDes.fldName = .fldName
            lDes.fldOpt = .fldOpt
            lDes.fldTerm = .fldTerm
            lDes.validf = .validf
            lDes.validt = .validt
            lDes.attr = .attr
            lDes.xmlTag = .xmlTag
        End With
        commCopy = lDes
    End Function

    ''' <summary>
    ''' Copies lAry and refreshes every control-code entry in its fldStr whose id is in the
    ''' 2xxxxxxxx range from getFldAttr. The first non-zero check range found among those entries is
    ''' returned through lChk.
    ''' </summary>
    Public Shared Function commCopyGetFld(ByRef lAry As TypeFld, ByRef lChk As typeChkFld) As TypeFld
        '************************************************************
        'Func : area Copy
        '************************************************************
        Dim lDes As TypeFld
        Dim lCnt, j As Integer
        Dim lOpr() As TypeOprFld
        Dim lFldInfor As FldType

        '----
        lDes = commCopy(lAry)
        ' lChk is always reset, so it ends at 0,0 when no entry supplies a range.
        If lChk Is Nothing Then lChk = New typeChkFld
        lChk.chkFrom = 0
        lChk.chkTo = 0
        ' lCnt starts at 0 here, so gridDeFormatAry fills entries from index 1 and returns how
        ' many it found.
        gridDeFormatAry(lOpr, lDes.fldStr, lCnt)
        For i As Integer = 1 To lCnt
            With lOpr(i)
                ' The upper bound is exclusive here, unlike the inclusive 200000000 To 299999999
                ' cases in gridDeFormatAry.
                If .fldId >= 200000000 AndAlso .fldId < 299999999 Then
                    lFldInfor = getFldAttr(.fldId)
                    For j = 1 To 5
                        lOpr(i).codeId(j) = lFldInfor.codeType(j)
                    Next
                    ' The copy's attr takes the field definition's attr, except that attr 4 leaves
                    ' an existing 40 or 41 unchanged. Because lDes.attr carries over between
                    ' iterations, later entries see the value set by earlier ones.
                    Select Case lFldInfor.attr
                        Case 4
                            Select Case lDes.attr
                                Case 40 To 41
                                Case Else
                                    lDes.attr = lFldInfor.attr
                            End Select
                        Case Else
                            lDes.attr = lFldInfor.attr
                    End Select
                    lOpr(i).attr = getTextAttr(lOpr(i).attr, CStr(lDes.attr))
                    lOpr(i).compYY = lFldInfor.autoCompyy
                    ' The range is taken from the first entry whose definition gives a non-zero
                    ' chkFrom or chkTo; later entries cannot overwrite it.
                    If lChk.chkFrom = 0 AndAlso lChk.chkTo = 0 Then
                        lChk.chkFrom = lFldInfor.chkFrom
                        lChk.chkTo = lFldInfor.chkTo
                    End If
                End If
            End With
        Next
        ' The original fldStr is used as the layout template, so the refreshed values land in the
        ' same positions.
        gridFormatAry(lOpr, lDes.fldStr, lCnt)
        commCopyGetFld = lDes
    End Function

    ''' <summary>
    ''' Inverse of setShape: a blank or leading digit is read with Val, and a letter maps to its
    ''' code minus 55, so "A" gives 10 and "C" gives 12.
    ''' </summary>
    Public Shared Function getShape(ByVal lShape$) As Integer
        '************************************************************
        'Function :Get Area Number
        'Arguments: lShape$   ---- Area Char
        'Return   : Area Number
        '************************************************************
        Select Case Mid$(lShape, 1, 1)
            Case "", " ", "0" To "9"
                getShape = Val(lShape)
            Case Else
                getShape = Asc(lShape) - 55
        End Select
    End Function
    ''' <summary>
    ''' 0 to 9 become a single digit and larger numbers a character, e.g. 10 gives "A" and 35 gives
    ''' "Z".
    ''' </summary>
    Public Shared Function setShape(ByVal lShape As Integer) As String
        '************************************************************
        'Function :set area Number
        'Arguments: lShape---- area Number
        'Return   : area Char
        '************************************************************
        Select Case lShape
            Case 0 To 9
                setShape = Format$(lShape, "0;0;0")
            Case Else
                setShape = Chr(lShape + 55)
        End Select
    End Function

    ''' <summary>
    ''' Parses control codes of the form head$$v10}v11}...!, where each entry ends with "!" and its
    ''' values are split by "}" or "|". Value position 10 is fldId, 11–15 codeId, 16–20 codeVal,
    ''' 21–25 codeIdx, 26 fldIdx, 27 attr and 28 compYY. Values past position 28 are skipped, though
    ''' the position still advances.
    ''' </summary>
    Public Shared Sub gridDeFormatAry(ByRef lArray() As TypeOprFld, ByVal lStr As String, ByRef lCnt As Integer)
        '************************************************************
        'Sub      : Control Code Format String to Array
        'Arguments: lArray() as TypeOprFld   ---- Control Code Format
        '           lstr   as string  ---- Area Number
        '           lCnt   as integer ---- Control Code Number
        '************************************************************
        Dim lLen As Integer
        Dim lPosi As Integer
        Dim lCode As String
        Dim lVal As String
        Dim lposi2 As Integer
        Dim lTmp As New StringBuilder
        Dim tmpFldId As Integer = 0

        On Error GoTo L1
        ' The incoming lCnt is the first index filled, but the ReDim below discards any earlier
        ' contents of lArray.
        lCnt += 1
        ReDim lArray(lCnt + 10)
        lLen = Len(lStr)
        lPosi = 0
        lposi2 = 10
        lTmp.Clear()
        lArray(lCnt) = New TypeOprFld
        ' tmpOprFld is shared across calls and holds the last field definition read. tmpFldId is
        ' local, so the first matching entry in each call always reloads it.
        If tmpOprFld Is Nothing Then
            tmpOprFld = New TypeOprFld
        End If
        Do While lPosi < lLen
            lPosi = lPosi + 1
            lVal = Mid$(lStr, lPosi, 1)
            Select Case lVal
                Case "$"
                    ' "$$" ends a head section: the text before it becomes the entry's head and
                    ' value counting restarts at position 10. A single "$" is kept as data.
                    If Mid$(lStr, lPosi + 1, 1) = "$" Then
                        lposi2 = 10
                        lArray(lCnt).head = lTmp.ToString
                        lTmp.Clear()
                        lPosi = lPosi + 1
                    Else
                        lTmp.Append(lVal)
                    End If
                Case "|", "}", "!"
                    ' A delimiter right after a character whose code is above 127 is kept as part
                    ' of the value and does not split it.
                    If Asc(Mid$(lStr, lPosi - 1, 1)) > 127 Then
                        lTmp.Append(lVal)
                    Else
                        lCode = lTmp.ToString
                        Select Case lposi2
                            Case 10
                                ' Ids are reduced modulo sLongMax before being stored.
                                lArray(lCnt).fldId = Val(lCode) Mod sLongMax
                            Case 11 To 15
                                Select Case lArray(lCnt).fldId
                                    Case 200000000 To 299999999
                                        If gReReadDef > 0 Then
                                            ' When definitions are re-read for 2xxxxxxxx ids,
                                            ' position 11 loads all five codeIds, compYY and
                                            ' merged attr from the definition, and the stored
                                            ' values at positions 12–15 are ignored. getFldAttr is
                                            ' called again only when the id differs from the
                                            ' previous lookup.
                                            If lposi2 = 11 Then
                                                If tmpFldId <> lArray(lCnt).fldId Then
                                                    tmpFldId = lArray(lCnt).fldId
                                                    Dim lFldInfor As FldType = getFldAttr(lArray(lCnt).fldId)
                                                    Dim j As Integer
                                                    For j = 1 To 5
                                                        tmpOprFld.codeId(j) = lFldInfor.codeType(j)
                                                    Next
                                                    tmpOprFld.attr = lFldInfor.attr
                                                    tmpOprFld.compYY = lFldInfor.autoCompyy
                                                End If
                                                lArray(lCnt).codeId(1) = tmpOprFld.codeId(1)
                                                lArray(lCnt).codeId(2) = tmpOprFld.codeId(2)
                                                lArray(lCnt).codeId(3) = tmpOprFld.codeId(3)
                                                lArray(lCnt).codeId(4) = tmpOprFld.codeId(4)
                                                lArray(lCnt).codeId(5) = tmpOprFld.codeId(5)
                                                lArray(lCnt).compYY = tmpOprFld.compYY
                                                lArray(lCnt).attr = getTextAttr(lArray(lCnt).attr, CStr(tmpOprFld.attr))
                                            End If
                                        Else
                                            lArray(lCnt).codeId(lposi2 - 10) = Val(lCode)
                                        End If
                                    Case Else
                                        lArray(lCnt).codeId(lposi2 - 10) = Val(lCode)
                                End Select
                            Case 16 To 20
                                lArray(lCnt).codeVal(lposi2 - 15) = Val(lCode)
                            Case 21 To 25
                                lArray(lCnt).codeIdx(lposi2 - 20) = Val(lCode)
                            Case 26
                                lArray(lCnt).fldIdx = Val(lCode)
                            Case 27
                                If gReReadDef > 0 Then
                                    Select Case lArray(lCnt).fldId
                                        Case 200000000 To 299999999
                                            ' For re-read 2xxxxxxxx ids, the stored attr is merged
                                            ' with the one already taken from the definition
                                            ' instead of replacing it.
                                            lArray(lCnt).attr = getTextAttr(Val(lCode), CStr(lArray(lCnt).attr))
                                        Case Else
                                            lArray(lCnt).attr = Val(lCode)
                                    End Select
                                Else
                                    lArray(lCnt).attr = Val(lCode)
                                End If
                            Case 28
                                If gReReadDef > 0 Then
                                    Select Case lArray(lCnt).fldId
                                        Case 200000000 To 299999999
                                        ' Re-read 2xxxxxxxx ids keep the compYY from the
                                        ' definition and ignore the stored one.
                                        Case Else
                                            lArray(lCnt).compYY = Val(lCode)
                                    End Select
                                Else
                                    lArray(lCnt).compYY = Val(lCode)
                                End If
                        End Select
                        lposi2 += 1
                        lTmp.Clear()
                        Select Case lVal
                            Case "!"
                                lposi2 = 10
                                lCnt += 1
                                lArray(lCnt) = New TypeOprFld
                                ' The array grows by ten whenever lCnt reaches 11, 21, 31 and so
                                ' on. Starting from 1 the bound is 11, and at lCnt 11 it becomes
                                ' 21, so the new slot always fits.
                                If lCnt Mod 10 = 1 Then ReDim Preserve lArray(lCnt + 10)
                        End Select
                    End If
                Case Else
                    lTmp.Append(lVal)
            End Select
        Loop
        ' The entry opened after the last "!" is not counted, so "5}1}!" yields lCnt 1. Text after
        ' the final "!" is parsed but not counted.
        If lCnt > 0 Then lCnt -= 1
        Exit Sub
L1:
        ' Any runtime error is reported through sysStdMsg, and parsing continues with the
        ' statement after the one that failed.
        Call sysStdMsg("E000", Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Rebuilds lStr by walking its current layout and replacing the value at each delimiter with
    ''' the matching field of lArray. Head text before "$$" is kept, and every value separator is
    ''' written as "}".
    ''' </summary>
    Public Shared Sub gridFormatAry(ByRef lArray() As TypeOprFld, ByRef lStr As String, ByRef lCnt As Integer)
        '************************************************************
        'Sub      : Control Code Format Array to String
        'Arguments: lArray() as TypeOprFld   ---- Control Code Format
        '           lstr   as string  ---- Area Number
        '           lCnt   as integer ---- Control Code Number
        '************************************************************
        Dim lLen As Integer
        Dim lposi As Integer
        Dim lVal As String
        Dim lTmp As New StringBuilder
        Dim lHead As New StringBuilder
        Dim lPosi2 As Integer

        ' Entries are always read from index 1, regardless of the lCnt passed in.
        lCnt = 1
        lLen = Len(lStr)
        lposi = 0
        lPosi2 = 10
        Do While lPosi < lLen
            lPosi = lPosi + 1
            lVal = Mid$(lStr, lPosi, 1)
            Select Case lVal
                Case "$"
                    If Mid$(lStr, lPosi + 1, 1) = "$" Then
                        ' Head text comes from lStr itself, not from the head field of lArray.
                        lTmp.Append(lHead.ToString).Append("$$")
                        lPosi2 = 10
                        lHead.Clear()
                        lPosi = lPosi + 1
                    Else
                        lHead.Append(lVal)
                    End If
                ' Text between delimiters is dropped, and the array value for that position is
                ' written instead. Positions past 28 write nothing, so their separators disappear.
                Case "}", "|"
                    Select Case lPosi2
                        Case 10
                            lTmp.Append(Format$(lArray(lCnt).fldId, "")).Append("}")
                        Case 11 To 15
                            lTmp.Append(Format$(lArray(lCnt).codeId(lPosi2 - 10), "")).Append("}")
                        Case 16 To 20
                            lTmp.Append(Format$(lArray(lCnt).codeVal(lPosi2 - 15), "")).Append("}")
                        Case 21 To 25
                            lTmp.Append(Format$(lArray(lCnt).codeIdx(lPosi2 - 20), "")).Append("}")
                        Case 26
                            lTmp.Append(Format$(lArray(lCnt).fldIdx, "")).Append("}")
                        Case 27 ' compare attr
                            lTmp.Append(Format$(lArray(lCnt).attr, "")).Append("}")
                        Case 28
                            lTmp.Append(Format$(lArray(lCnt).compYY, "")).Append("}")
                    End Select
                    lPosi2 += 1
                    lHead.Clear()
                ' "!" also writes the pending position's value with a "}" before it, then moves to
                ' the next entry.
                Case "!"
                    Select Case lPosi2
                        Case 10
                            lTmp.Append(Format$(lArray(lCnt).fldId, "")).Append("}")
                        Case 11 To 15
                            lTmp.Append(Format$(lArray(lCnt).codeId(lPosi2 - 10), "")).Append("}")
                        Case 16 To 20
                            lTmp.Append(Format$(lArray(lCnt).codeVal(lPosi2 - 15), "")).Append("}")
                        Case 21 To 25
                            lTmp.Append(Format$(lArray(lCnt).codeIdx(lPosi2 - 20), "")).Append("}")
                        Case 26
                            lTmp.Append(Format$(lArray(lCnt).fldIdx, "")).Append("}")
                        Case 27
                            lTmp.Append(Format$(lArray(lCnt).attr, "")).Append("}")
                        Case 28
                            lTmp.Append(Format$(lArray(lCnt).compYY, "")).Append("}")
                    End Select
                    lCnt = lCnt + 1
                    lPosi2 = 10
                    lTmp.Append("!")
                    lHead.Clear()
                Case Else
                    lHead.Append(lVal)
            End Select
        Loop
        ' Trailing spaces are trimmed, and lCnt ends as the number of "!" separators seen.
        lStr = RTrim(lTmp.ToString)
        If lCnt > 0 Then lCnt -= 1
    End Sub

#End Region

#Region "L05Log List"

    ''' <summary>
    ''' Inserts one stl05 row per distinct key during the session. lKinds does not affect the
    ''' output.
    ''' </summary>
    Public Shared Sub writeDBLog(ByVal lKinds As Integer, ByVal lOperMode As Integer, lType As Integer, lFunid As Long, lYY As Integer, lMM As Integer, lDD As Integer, lCode1 As Integer, lCode2 As Integer, lCode3 As Integer, lCode4 As Integer, lCode5 As Integer, lRecCnt As Integer)
        '************************************************************
        'Sub      : write L05 LOG
        '           avoid repeat
        'Arguments: lKinds      ---  1:self "" 2:Via123 3:Via 4:Tx,5 batchCall
        '           lOperMode   ---  1:query 2:update
        '************************************************************
        Dim lStr As String
        Dim lDbStr As String
        Dim lCnt As Integer

        ' The key joins the arguments without separators, together with sAudCode, sDate, the mode
        ' and the user. lCode5 and lRecCnt are not part of it, so calls that differ only in those
        ' are logged once.
        lStr = Format$(lType, "0") & Format$(lFunid, "0") & Format$(lYY, "0") & Format$(lMM, "0") & Format$(lDD, "0") & Format$(lCode1, "0") & Format$(lCode2, "0") & Format$(lCode3, "0") & Format$(lCode4, "0") & Format$(sAudCode, "0") & Format$(sDate, "00000000") & Format$(lOperMode, "0") & sUserid
        ' Duplicates are detected by substring search in the shared gL05List. Under Option Compare
        ' Text this search ignores letter case.
        If InStr(gL05List, lStr) > 0 Then
        Else
            ' Once the list passes 50000 characters it is cleared, so keys seen before that point
            ' can be logged again.
            If Len(gL05List) > 50000 Then gL05List = ""
            gL05List = gL05List & lStr
            ' The server time is read at insert time and stored as trstime.
            lCnt = comDB.getServerDateTime()
            lDbStr = "insert into stl05 (trsdt,trstime,userid,opermode,types,funid,yy,mm,dd,code1,code2,code3,code4,code5,reccnt) values ( "
            ' trsdt is sDate plus 19110000, written as eight digits.
            lDbStr = lDbStr & Format$((sDate + 19110000), "00000000")
            lDbStr = lDbStr & "," & Format$(lCnt, "0")
            ' Single quotes in the user id are doubled so the SQL string literal stays closed.
            lDbStr = lDbStr & ",'" & Replace(sUserid, "'", "''") & "'"
            lDbStr = lDbStr & "," & Format$(lOperMode, "0")
            lDbStr = lDbStr & "," & Format$(lType, "0")
            lDbStr = lDbStr & "," & Format$(lFunid, "0")
            lDbStr = lDbStr & "," & Format$(lYY, "0")
            lDbStr = lDbStr & "," & Format$(lMM, "0")
            lDbStr = lDbStr & "," & Format$(lDD, "0")
            lDbStr = lDbStr & "," & Format$(lCode1, "0")
            lDbStr = lDbStr & "," & Format$(lCode2, "0")
            lDbStr = lDbStr & "," & Format$(lCode3, "0")
            lDbStr = lDbStr & "," & Format$(lCode4, "0")
            lDbStr = lDbStr & "," & Format$(sAudCode, "0")
            lDbStr = lDbStr & "," & Format$(lRecCnt, "0") & " )"
            ' The insert runs on the log database index through executeSqlNoMsg.
            comDB.executeSqlNoMsg(sLogDbIdx, lDbStr)
        End If
    End Sub

#End Region

End Class
