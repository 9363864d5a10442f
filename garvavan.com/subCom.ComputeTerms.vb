' Evaluates a tokenized arithmetic expression held in a 1-based string array and returns its
' numeric value, with a companion rounding helper. getTermComputeChar first rewrites the infix
' tokens into a prefix (operator-first) list of token indices, honouring parentheses but giving
' every binary operator the same precedence, so evaluation runs left to right. It then repeatedly
' sweeps that list, replacing each operator whose next two items are already values with its
' result, until a sweep changes nothing. Division and subtraction pass flags to each other across
' sweeps and set the ByRef lPreMk mark from shared settings that getCmdAssign loads once.
' getTermComputeExact does the decimal rounding used for per-operator precision and for the final
' stop point.
Option Compare Text

Partial Public Class subCom


    ''' <summary>
    ''' lStk holds tokens from index 1 to lStkCnt and is overwritten in place with intermediate
    ''' results, and lStkAtr is updated too, so the caller sees both arrays changed. With lType 0 or
    ''' 1 the operator symbols are flagged here; for other types the caller's lStkAtr must already
    ''' mark them with 1. "P" or "#P" followed by a numeric token is a directive, not an operand:
    ''' 0-8 set rounding digits, while 9, 81-83, 91-93 and 95 switch division, subtraction and zero
    ''' handling.
    ''' </summary>
    Public Shared Function getTermComputeChar(ByVal lType As Integer, ByVal lStk() As String, ByVal lStkAtr() As Integer, ByVal lStkCnt As Integer, ByRef lPreMk As String, ByRef lPostMk As String) As Double
        ' A runtime error jumps to L6, which reports it and resumes at the next statement, so
        ' evaluation carries on with whatever values were left.
        On Error GoTo L6
        Dim s, i, j, lNxtPos As Integer
        Dim lFormat, lKeyFormat, lNullBlank, lKeyItem As String
        Dim lTerm1, lTerm2 As Double
        Dim lStk2() As Integer
        Dim lStkAtr2() As Integer
        Dim lStkCnt3() As Integer
        Dim lStkCnt2, lStkFmtLen, lPtheis As Integer
        Dim lNxtFormat, lNxtKeyFormat As String
        Dim lNxtBlank As String
        Dim lComputePos As Integer
        Dim lDiveMk As Integer
        Dim lNegDiveMk, lCompare2M As Integer
        Dim lExpotMk As Integer
        Dim lNumLen As Integer
        Dim lExactWin As Integer
        Dim lExprStr As String

        Dim lLastAddMk As Integer
        Dim lShowEr As Integer
        Dim lLastAddKey As Integer
        Dim lNegToSmall As Integer
        Dim lDiveMk2 As Integer
        Dim lDiveMk3 As Integer

        ' 99 means no final rounding; a 0-8 directive within the first two tokens lowers it, and
        ' the return value is then rounded to that many decimals.
        Dim lStopPt As Integer = 99

        ' Zero means these globals have not been read yet; a zero RT4 setting is stored as -1 so
        ' the keys are not read again on every call. RT5 is read alongside it and left unadjusted.
        If gComputeDiveMk4 = 0 Then
            gComputeDiveMk4 = Val(getCmdAssign("RT4"))
            gComputeDiveMk5 = Val(getCmdAssign("RT5"))
            If gComputeDiveMk4 = 0 Then
                gComputeDiveMk4 = -1
            End If
        End If
        ' Same lazy load for the divide and subtract switches and the mark strings; gMinValue
        ' keeps its current value when MINVAL is empty.
        If gComputeDiveMk = 0 Then
            If Len(getCmdAssign("MINVAL")) > 0 Then
                gMinValue = Val(getCmdAssign("MINVAL"))
            End If
            gComputeDiveMk = Val(getCmdAssign("RT"))
            gComputeDiveMk2 = Val(getCmdAssign("RT2"))
            gComputeDiveMk3 = Val(getCmdAssign("RT3"))
            gComputePreMark = getCmdAssign("RTMK")
            gComputePreMark2 = getCmdAssign("RTMK2")
            gComputePreMark2M = getCmdAssign("RTMK2M")
            gComputePreMark3 = getCmdAssign("RTMK3")
            If gComputeDiveMk = 0 Then
                gComputeDiveMk = -1
            End If
            If gComputeDiveMk2 = 0 Then
                gComputeDiveMk2 = -1
            End If
            If gComputeDiveMk3 = 0 Then
                gComputeDiveMk3 = -1
            End If
        End If
        ' Local copies let the 81-83 and 91-93 directives override the switches for this call
        ' without changing the shared settings.
        lDiveMk = gComputeDiveMk
        lDiveMk2 = gComputeDiveMk2
        lDiveMk3 = gComputeDiveMk3
        lShowEr = 0
        On Error GoTo L6

        ' lStk3(depth) records how many prefix items had been emitted when the parenthesis at that
        ' depth opened, which is where operators inside it get inserted.
        Dim lStk3(lStkCnt + 1) As Integer
        ' Each prefix item is its token index written as a fixed-width decimal field, so the width
        ' must fit lStkCnt; the key format renders precision digits in the same width.
        Select Case lStkCnt
            Case Is < 100
                lFormat = "00"
                lKeyFormat = "00;-0;00"
                lNullBlank = "  "
                lStkFmtLen = 2
            Case Is < 1000
                lFormat = "000"
                lKeyFormat = "000;-00;000"
                lNullBlank = "   "
                lStkFmtLen = 3
            Case Is < 10000
                lFormat = "0000"
                lKeyFormat = "0000;-000;0000"
                lNullBlank = "    "
                lStkFmtLen = 4
        End Select
        lPtheis = 0
        lStkCnt2 = 0
        lLastAddMk = 0
        lKeyItem = ""
        lNxtKeyFormat = ""
        lNumLen = 0
        lNegDiveMk = 0
        lExpotMk = 0
        lNxtBlank = lNullBlank
        ' Builds lKeyItem (index fields in prefix order) and lNxtKeyFormat (a parallel field per
        ' item, blank or a precision digit). Operators go in front of everything emitted since
        ' their group opened; operands are appended. For a + b * c: a gives 01, + gives 0201, b
        ' gives 020103, * gives 04020103 and c gives 0402010305, i.e. * + a b c, so the value is
        ' (a+b)*c.
        For i = 1 To lStkCnt
            Select Case lType
                Case 0, 1
                    Select Case lStk(i)
                        ' Option Compare Text makes these string cases case-insensitive, so the #p
                        ' and p variants match the same tokens as #P and P.
                        Case "(", ")", "+", "-", "*", "/", "\", "&", "%", "#P", "#p", "!", "~", "P", "p"
                            lStkAtr(i) = 1
                    End Select
            End Select
            If lStkAtr(i) = 1 Then
                Select Case Format(lStk(i), "")
                    Case "("
                        lPtheis = lPtheis + 1
                        lStk3(lPtheis) = lStkCnt2
                    Case ")"
                        ' Parentheses themselves are dropped; depth is floored at 0, so an extra
                        ' closing parenthesis is ignored.
                        lPtheis = lPtheis - 1
                        If lPtheis < 0 Then
                            lPtheis = 0
                        End If
                    Case "+", "-", "&", "~"
                        If lPtheis > 0 Then
                            ' Splicing at lStk3(depth)*width places the operator before the first
                            ' item of its parenthesised group, e.g. a * (b + c) becomes * a + b c.
                            lKeyItem = Mid(lKeyItem, 1, lStk3(lPtheis) * lStkFmtLen) & Format(i, lFormat) & Mid(lKeyItem, lStk3(lPtheis) * lStkFmtLen + 1)
                            lNxtKeyFormat = Mid(lNxtKeyFormat, 1, lStk3(lPtheis) * lStkFmtLen) & lNxtBlank & Mid(lNxtKeyFormat, lStk3(lPtheis) * lStkFmtLen + 1)
                        Else
                            lKeyItem = Format(i, lFormat) & lKeyItem
                            lNxtKeyFormat = lNxtBlank & lNxtKeyFormat
                        End If
                        ' A pending precision applies to operands appended since the directive and
                        ' to this operator, then resets to blank.
                        lNxtBlank = lNullBlank
                        lStkCnt2 = lStkCnt2 + 1
                    Case "*", "/", "\", "%", "!"
                        If lPtheis > 0 Then
                            lKeyItem = Mid(lKeyItem, 1, lStk3(lPtheis) * lStkFmtLen) & Format(i, lFormat) & Mid(lKeyItem, lStk3(lPtheis) * lStkFmtLen + 1)
                            lNxtKeyFormat = Mid(lNxtKeyFormat, 1, lStk3(lPtheis) * lStkFmtLen) & lNxtBlank & Mid(lNxtKeyFormat, lStk3(lPtheis) * lStkFmtLen + 1)
                        Else
                            lKeyItem = Format(i, lFormat) & lKeyItem
                            lNxtKeyFormat = lNxtBlank & lNxtKeyFormat
                        End If
                        lNxtBlank = lNullBlank
                        lStkCnt2 = lStkCnt2 + 1
                    ' Marks the next operand-type token as a directive value rather than an
                    ' operand.
                    Case "#P", "#p", "p", "P"
                        lNumLen = 1
                End Select
            Else
                If lNumLen > 0 Then
                    lNumLen = 0
                    ' Directive values are consumed here and never enter the prefix list; the
                    ' string token is compared numerically against these cases.
                    Select Case lStk(i)
                        Case 0 To 8
                            ' 0-8 becomes the precision field for the following items; within the
                            ' first two tokens it also sets the final stop point.
                            lNxtBlank = Format(Val(lStk(i)), lKeyFormat)
                            If i <= 2 Then
                                lStopPt = lStk(i)
                            End If
                        Case 9
                            ' Directive 9 makes a tiny-operand division give gMinValue instead of
                            ' 0 when the divisor is nonzero.
                            lNegDiveMk = -1
                        Case 81
                            ' 81-83 clear and 91-93 set the local subtract and divide switches; 95
                            ' forces any operation with a zero operand to give 0.
                            lDiveMk = 0
                        Case 82
                            lDiveMk2 = 0
                        Case 83
                            lDiveMk3 = 0
                        Case 91
                            lDiveMk = 1
                        Case 92
                            lDiveMk2 = 1
                        Case 93
                            lDiveMk3 = 1
                        Case 95
                            lExactWin = 1
                    End Select
                Else
                    ' Ordinary operands keep their input order at the end of the list.
                    lKeyItem = lKeyItem & Format(i, lFormat)
                    lNxtKeyFormat = lNxtKeyFormat & lNxtBlank
                    lStkCnt2 = lStkCnt2 + 1
                End If
            End If
        Next
        lExpotMk = 0
        ' Index 0 stays 0, and the two spare slots let the evaluation read positions i+1 and i+2
        ' past the last item.
        ReDim lStk2(lStkCnt2 + 2)
        ReDim lStkCnt3(lStkCnt2 + 2)
        ReDim lStkAtr2(lStkCnt2 + 2)
        lNegToSmall = 0
        For i = 1 To lStkCnt2

            ' Decodes field i back into a token index; a non-blank precision field marks the item
            ' and stores its digits in lStkCnt3.
            lStk2(i) = Val(Mid(lKeyItem, (i - 1) * lStkFmtLen + 1, lStkFmtLen))
            If Len(Trim(Mid(lNxtKeyFormat, (i - 1) * lStkFmtLen + 1, lStkFmtLen))) > 0 Then
                lStkAtr2(i) = 1
                lStkCnt3(i) = Val(Mid(lNxtKeyFormat, (i - 1) * lStkFmtLen + 1, lStkFmtLen))
            End If
            ' A division directly followed in prefix order by a subtraction (its dividend is a
            ' difference) makes each sweep start with lNxtPos set, so that division uses the
            ' divisor's magnitude unless RT4 is positive.
            If lStk(lStk2(i - 1)) = "/" AndAlso lStk(lStk2(i)) = "-" Then
                lNegToSmall = 1
            End If
        Next
        lNumLen = 0
        lExpotMk = 0
        ' Text of the prefix expression for the diagnostic message at the end.
        If gShowFormula > 0 Then
            lExprStr = ""
            For i = 1 To lStkCnt2
                lExprStr = lExprStr & Format(lStk(lStk2(i)), "") & "   "
            Next
        End If
' Each sweep reduces every operator whose two following items are values; lComputePos records
' whether anything was reduced.
L1:
        lComputePos = 0
        lNxtPos = lNegToSmall
        For i = 1 To lStkCnt2
            ' A reduced arithmetic operator keeps its flag, but its slot now holds a number, which
            ' matches none of the cases below and is read as an operand by the operator before it.
            If lStkAtr(lStk2(i)) = 1 Then
                If lStkAtr2(i) > 0 Then
                    ' Precision picked up here stays in force for later operators in this and
                    ' later sweeps until another marked operator replaces it.
                    lNumLen = lStkAtr2(i)
                    lExpotMk = lStkCnt3(i)
                End If
                lKeyItem = lStk(lStk2(i))
                Select Case lKeyItem
                    Case "&"
                        ' Concatenation accepts plain operands or numeric results; the joined text
                        ' is stored in the operator's slot, which becomes a plain operand.
                        If (lStkAtr(lStk2(i + 1)) = 0 OrElse IsNumeric(lStk(lStk2(i + 1)))) AndAlso (lStkAtr(lStk2(i + 2)) = 0 OrElse IsNumeric(lStk(lStk2(i + 2)))) Then
                            lStk(lStk2(i)) = Format(lStk(lStk2(i + 1)), "") & Format(lStk(lStk2(i + 2)), "")
                            lStkAtr(lStk2(i)) = 0
                            ' The two consumed items are zeroed and skipped by the compaction
                            ' below, and the sweep is marked for another pass.
                            lStk2(i + 1) = 0
                            lStk2(i + 2) = 0
                            j = i
                            lComputePos = -1
                            For s = i + 1 To lStkCnt2
                                If lStk2(s) <> 0 Then
                                    j = j + 1
                                    lStk2(j) = lStk2(s)
                                    lStkAtr2(j) = lStkAtr2(s)
                                    lStkCnt3(j) = lStkCnt3(s)
                                End If
                            Next
                            lStkCnt2 = lStkCnt2 - 2
                        End If
                    Case "*", "/", "+", "-", "\", "%", "!", "~"
                        ' Waits until both operands are numeric; nested operators are reduced
                        ' first and this one is retried on a later sweep.
                        If IsNumeric(lStk(lStk2(i + 1))) = True AndAlso IsNumeric(lStk(lStk2(i + 2))) = True Then
                            lTerm1 = Val(lStk(lStk2(i + 1)))
                            lTerm2 = Val(lStk(lStk2(i + 2)))
                            Select Case lStk(lStk2(i))
                                Case "*"
                                    lStk(lStk2(i)) = lTerm1 * lTerm2
                                Case "/"
                                    ' lShowEr 2 comes from a subtraction of two equal nonzero
                                    ' values directly after this division; the result becomes
                                    ' gMinValue and lLastAddKey records it for the sUnitMode 3
                                    ' check at the end.
                                    If lShowEr = 2 Then
                                        lLastAddKey = 2
                                        lStk(lStk2(i)) = gMinValue
                                    Else
                                        ' A dividend or divisor within gMinValue of zero, or a
                                        ' dividend taken from a flagged subtraction (lLastAddMk is
                                        ' the item right after this one), gives 0, or gMinValue
                                        ' when directive 9 is on and the divisor is nonzero.
                                        If Math.Abs(lTerm2) <= gMinValue OrElse Math.Abs(lTerm1) <= gMinValue OrElse (lShowEr = 1 AndAlso lLastAddMk = i + 1) Then
                                            If lTerm2 <> 0 AndAlso lNegDiveMk <> 0 Then
                                                lStk(lStk2(i)) = gMinValue
                                            Else
                                                lStk(lStk2(i)) = 0
                                            End If
                                            ' After a flagged subtraction, U, O and X marks are
                                            ' kept, Z is cleared and turns the result into -1 or
                                            ' 1, and any other mark is cleared.
                                            If lShowEr > 0 Then
                                                Select Case lPreMk
                                                    Case "U", "u", "O", "o", "X", "x"
                                                    Case "Z", "z"
                                                        lPreMk = ""
                                                        If Math.Abs(Val(lTerm2)) > 0 Then
                                                            lStk(lStk2(i)) = -1
                                                        Else
                                                            lStk(lStk2(i)) = 1
                                                        End If
                                                    Case Else
                                                        lPreMk = ""
                                                End Select
                                            End If
                                        Else
                                            ' After a subtraction in this sweep the divisor's sign
                                            ' is dropped unless RT4 is positive, e.g. 6 / -3 gives
                                            ' 2 instead of -2.
                                            If lNxtPos = 0 OrElse gComputeDiveMk4 > 0 Then
                                                lStk(lStk2(i)) = getTermComputeExact(lTerm1 / lTerm2, lNumLen, lExpotMk)
                                            Else
                                                lStk(lStk2(i)) = getTermComputeExact(lTerm1 / Math.Abs(lTerm2), lNumLen, lExpotMk)
                                            End If
                                        End If
                                    End If
                                    ' A zero divisor, a dividend equal to minus the divisor under
                                    ' directive 81, or a zero dividend with RT5 positive sets
                                    ' RTMK, overridden by RTMK2 for a nonzero dividend; an
                                    ' existing mark (anything above a space) is kept.
                                    If lTerm2 = 0 OrElse (lTerm1 = lTerm2 * -1 AndAlso lDiveMk = 0) OrElse (gComputeDiveMk5 > 0 AndAlso lTerm1 = 0) Then
                                        If lPreMk <= " " Then
                                            If Len(gComputePreMark) > 0 Then
                                                lPreMk = gComputePreMark
                                            End If
                                            If Len(gComputePreMark2) > 0 AndAlso lTerm1 <> 0 Then
                                                lPreMk = gComputePreMark2
                                            End If
                                        End If
                                    Else
                                        ' Otherwise a negative divisor with a nonzero dividend
                                        ' takes RTMK3, and a negative dividend over a positive
                                        ' divisor takes RTMK2 in sUnitMode 5, each only when no
                                        ' mark is set yet.
                                        If lTerm2 < 0 Then
                                            If lPreMk <= " " Then
                                                If lTerm1 <> 0 Then
                                                    lPreMk = gComputePreMark3
                                                End If
                                            End If
                                        ElseIf lTerm2 > 0 AndAlso lTerm1 < 0 Then
                                            Select Case sUnitMode
                                                Case 5
                                                    If lPreMk <= " " Then
                                                        lPreMk = gComputePreMark2
                                                    End If
                                            End Select
                                        End If
                                    End If
                                    ' RTMK2M applies after a sign-mismatch subtraction
                                    ' (lCompare2M) or when the divisor is not positive, provided
                                    ' one term is not positive and their magnitudes differ.
                                    If Len(gComputePreMark2M) > 0 AndAlso (lCompare2M > 0 OrElse CDbl(lStk(lStk2(i + 2))) <= 0) Then
                                        If lTerm1 <= 0 OrElse lTerm2 <= 0 Then
                                            If Math.Abs(lTerm1) <> Math.Abs(lTerm2) Then
                                                Select Case lStk(lStk2(i + 2))
                                                    ' Divisors of exactly 1000, 1000000 or 1000000000
                                                    ' never set RTMK2M here.
                                                    Case 1000, 1000000, 1000000000
                                                    Case Else
                                                        lPreMk = gComputePreMark2M
                                                End Select
                                            End If
                                        End If
                                    End If
                                    ' Under RT3 or directive 93 a gMinValue placeholder becomes 0;
                                    ' lNxtPos is then cleared, so only a division right after a
                                    ' subtraction drops the sign.
                                    If lDiveMk3 > 0 AndAlso CDbl(lStk(lStk2(i))) = gMinValue Then
                                        lStk(lStk2(i)) = 0
                                    End If
                                    lNxtPos = 0

                                Case "!"
                                    ' Same tiny-or-flagged operand test as division, giving 0, but
                                    ' here U, O, X and Z marks are all kept.
                                    If Math.Abs(Val(lTerm2)) <= gMinValue OrElse Math.Abs(Val(lTerm1)) <= gMinValue OrElse (lShowEr = 1 AndAlso lLastAddMk = i + 1) Then
                                        lStk(lStk2(i)) = 0
                                        If lShowEr > 0 Then
                                            Select Case lPreMk
                                                Case "U", "u", "O", "o", "X", "x", "Z", "z"
                                                Case Else
                                                    lPreMk = ""
                                            End Select
                                        End If
                                    Else
                                        If lShowEr = 2 Then
                                            lStk(lStk2(i)) = gMinValue
                                        Else
                                            ' Int floors the quotient; a non-integer quotient with
                                            ' a positive odd floor moves up by one, e.g. 7 ! 2 =
                                            ' 3.5 floors to 3 and becomes 4, while 5 ! 2 stays 2.
                                            ' Mod keeps the sign, so -5 ! 2 stays at -3.
                                            lStk(lStk2(i)) = Int(lTerm1 / lTerm2)
                                            If lStk(lStk2(i)) <> lTerm1 / lTerm2 Then
                                                If lStk(lStk2(i)) Mod 2 = 1 Then
                                                    lStk(lStk2(i)) = Val(lStk(lStk2(i))) + 1
                                                End If
                                            End If
                                        End If
                                    End If
                                Case "%"
                                    If Math.Abs(Val(lTerm2)) <= gMinValue Then
                                        lStk(lStk2(i)) = 0
                                    Else
                                        ' Floating Mod keeps the dividend's sign, e.g. 7.5 % 2 =
                                        ' 1.5 and -7 % 3 = -1.
                                        lStk(lStk2(i)) = lTerm1 Mod lTerm2
                                    End If
                                Case "\"
                                    If Math.Abs(Val(lTerm2)) <= gMinValue Then
                                        lStk(lStk2(i)) = 0
                                    Else
                                        ' Truncates the first term to lTerm2 decimals by flooring
                                        ' the scaled value, e.g. 3.14159 \ 2 gives Int(314.159) =
                                        ' 314, then 3.14; negatives move down, so -3.141 \ 2 gives
                                        ' -3.15.
                                        lStk(lStk2(i)) = Int(lTerm1 * 10 ^ lTerm2)
                                        lStk(lStk2(i)) = getTermComputeExact(Val(lStk(lStk2(i))) / (10 ^ lTerm2), lNumLen, lExpotMk)
                                    End If
                                Case "+"
                                    lStk(lStk2(i)) = lTerm1 + lTerm2
                                Case "~"
                                    ' A zero second term makes the result 0 rather than lTerm1.
                                    If lTerm2 <> 0 Then
                                        lStk(lStk2(i)) = lTerm1 - lTerm2
                                    Else
                                        lStk(lStk2(i)) = 0
                                    End If
                                Case "-"
                                    ' Records that a subtraction ran in this sweep for the next
                                    ' division's sign handling, and clears the previous flag.
                                    lNxtPos = 1
                                    lShowEr = 0

                                    ' RT2 positive flags a difference of opposite-signed terms and
                                    ' sets the RTMK2 mark; RT2 = 2 also flags two negative terms.
                                    ' lCompare2M then stays set for the rest of the call.
                                    If lDiveMk2 > 0 Then
                                        If (lTerm1 > 0 AndAlso lTerm2 < 0) OrElse (lTerm1 < 0 AndAlso lTerm2 > 0) Then
                                            lStk(lStk2(i)) = 0
                                            lShowEr = 1
                                            lCompare2M = 1
                                            lPreMk = gComputePreMark2
                                        End If
                                        If lDiveMk2 = 2 Then
                                            If lTerm1 < 0 AndAlso lTerm2 < 0 Then
                                                lStk(lStk2(i)) = 0
                                                lCompare2M = 1
                                                lShowEr = 1
                                            End If
                                        End If
                                    End If
                                    ' When RT is not positive, a subtraction with exactly one zero
                                    ' term is flagged.
                                    If lDiveMk <= 0 Then
                                        If lTerm1 = 0 OrElse lTerm2 = 0 Then
                                            If lTerm1 <> 0 OrElse lTerm2 <> 0 Then
                                                lStk(lStk2(i)) = 0
                                                lShowEr = 1
                                            End If
                                        End If
                                    End If
                                    ' Both later branches overwrite any 0 written above, so for
                                    ' flagged cases the effect is carried by lShowEr and
                                    ' lLastAddMk, which the next division reads. Equal nonzero
                                    ' terms right after a division give 0 and flag 2.
                                    If lTerm1 = lTerm2 AndAlso lTerm1 <> 0 AndAlso lStk(lStk2(i - 1)) = "/" Then
                                        lStk(lStk2(i)) = 0
                                        lShowEr = 2
                                    ElseIf lNumLen > 0 Then
                                        lStk(lStk2(i)) = getTermComputeExact(lTerm1 - lTerm2, lNumLen, lExpotMk)
                                    Else
                                        lStk(lStk2(i)) = lTerm1 - lTerm2
                                    End If
                                Case Else
                                    sysStdMsg("E000", "Error Compute Operator!")
                            End Select
                            ' A flag survives only while the reducing operator is a subtraction;
                            ' lLastAddMk keeps its position so the division just before it can
                            ' match it as i+1 on a later sweep.
                            If lShowEr > 0 Then
                                Select Case lKeyItem
                                    Case "-"
                                        lLastAddMk = i
                                    Case Else
                                        lShowEr = 0
                                        lLastAddMk = 0
                                End Select
                            End If
                            ' Directive 95 zeroes any result with a zero operand, after all the
                            ' operator rules.
                            If lExactWin = 1 Then
                                If lTerm1 = 0 OrElse lTerm2 = 0 Then
                                    lStk(lStk2(i)) = 0
                                End If
                            End If
                            ' Shifts the items after the two operands down by two, leaving the
                            ' result in the operator's place, and marks the sweep for another
                            ' pass.
                            j = i
                            lComputePos = -1
                            For s = i + 3 To lStkCnt2
                                j = j + 1
                                lStk2(j) = lStk2(s)
                                lStkAtr2(j) = lStkAtr2(s)
                                lStkCnt3(j) = lStkCnt3(s)
                            Next
                            lStkCnt2 = lStkCnt2 - 2
                        End If

                End Select
            End If
        Next
        ' Repeats until a full sweep reduces nothing; a well-formed expression leaves its value as
        ' the first item.
        If lComputePos <> 0 Then
            GoTo L1
        End If
        ' The diagnostic shows the prefix expression, the result and whether its magnitude is
        ' below gMinValue.
        If gShowFormula > 0 Then
            sysStdMsg("E000", lExprStr & sRtnMark & "=" & Format(lStk(lStk2(1)), "") & ":" & Format(gMinValue > Math.Abs(Val(lStk(lStk2(1)))), ""))
        End If
        ' After an equal-terms division in sUnitMode 3, a result equal to the gMinValue
        ' placeholder, or to 100 times it up to 1e-7 above, is turned into 0.
        If lLastAddKey = 2 Then
            Select Case sUnitMode
                Case 3
                    Select Case Val(lStk(lStk2(1)))
                        Case gMinValue, gMinValue * 100 To gMinValue * 100 + 0.0000001
                            lStk(lStk2(1)) = 0
                    End Select
            End Select
        End If
        ' With a stop point from a 0-8 directive the result is rounded to that many decimals;
        ' otherwise the first item is parsed as is.
        If lStk.Length > 0 Then
            If lStopPt < 9 Then
                Return getTermComputeExact(lStk(lStk2(1)), 1, lStopPt)
            Else
                Return Val(lStk(lStk2(1)))
            End If
        Else
            Return 0
        End If
L6:
        ' Reports the error description and resumes after the failing statement.
        sysStdMsg("E000", lNxtFormat & ">" & Err.Description)
        Resume Next
    End Function
    ''' <summary>
    ''' Returns lAmt rounded to lExact decimals, away from zero on ties, or unchanged when lExaMk is
    ''' 0 or negative; e.g. 0.125 with 2 decimals gives 0.13.
    ''' </summary>
    Public Shared Function getTermComputeExact(ByVal lAmt As Double, ByVal lExaMk As Integer, ByVal lExact As Integer) As Double
        Dim lRound As Double
        If lExaMk <= 0 Then
            lRound = lAmt
        Else
            ' A value with noise beyond nine decimals, such as 1/3, gets 1e-11 added before
            ' rounding, which lifts a value lying just below a rounding boundary; the nudge is
            ' positive for negative values too.
            If Math.Abs(lAmt - Math.Round(lAmt, 9)) > 0.00000000001 Then
                lAmt = lAmt + 0.00000000001
            End If
            lRound = Math.Round(lAmt, lExact, MidpointRounding.AwayFromZero)
        End If
        Return lRound
    End Function
End Class
