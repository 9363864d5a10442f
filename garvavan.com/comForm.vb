' Shared helpers for WinForms screens: Yes/No confirmations, moving focus with an optional prompt,
' message and clipboard dialogs, previous/next enable flags, and key filtering for masked text
' boxes. Most entry points do nothing when sshowMsg is nonzero, so dialogs can be suppressed
' globally. sKeyPressCnt decides whether leaving a record needs confirmation. checkMode and
' common.sLostFocus are flipped during focus changes and restored afterwards. Option Compare Text
' makes every string comparison here case-insensitive.
Option Compare Text

Public Class comForm
    Public Shared sPrvEnable, sNxtEnable As Boolean     '上一筆/下一筆可用

    Public Shared checkMode As Boolean = True

    Public Shared Sub initForm(ByVal lMode As Integer)
        sKeyPressCnt = 0
        checkMode = True
    End Sub

    Public Shared sKeyPressCnt As Integer = 0

    Public Shared Function getConfirmExit() As Integer
        Dim rtoValue As Boolean = True

        ' A prompt appears only when dialogs are enabled and at least one key press was counted.
        ' Otherwise the function returns True, which becomes -1 as an Integer.
        If (sshowMsg = 0 AndAlso sKeyPressCnt > 0) Then
            rtoValue = (getConfirmHead("資料有修改, 確定是否離開本筆資料?") <> 0)
        End If
        getConfirmExit = rtoValue
    End Function

#Region "std_form common"
    Public Shared Function getConfirmHead(ByVal lHead As String) As Integer
        Dim retCd As Boolean
        Dim iButtonPressed As MsgBoxResult

        retCd = True
        ' With dialogs suppressed, the answer is True, so callers proceed as if Yes was chosen.
        If sshowMsg = 0 Then

            iButtonPressed = MsgBox(lHead, MsgBoxStyle.YesNo)

            If iButtonPressed = vbYes Then
            Else
                retCd = False
            End If
        End If
        getConfirmHead = retCd
    End Function

    Public Shared Sub sysSetFocus(lField As System.Windows.Forms.Control)
        Call setFocus(lField, "")
    End Sub

    Public Shared Sub setFocus(lField As System.Windows.Forms.Control)
        Call setFocus(lField, "")
    End Sub

    Public Shared Sub sysSetFocus(lField As System.Windows.Forms.Control, ByVal lMsg As String)
        Call setFocus(lField, lMsg)
    End Sub

    Public Shared Sub setFocus(lField As System.Windows.Forms.Control, ByVal lMsg As String)
        Dim lLastLostFocus As Boolean
        Dim ans As MsgBoxResult

        ' common.sLostFocus acts as a re-entry guard. Focus events raised by lField.Focus() that
        ' call back in here return at once.
        If (common.sLostFocus <> 0 OrElse sshowMsg > 0) Then
            Exit Sub
        End If

        ' Resume Next lets execution reach the label, so checkMode and sLostFocus are always
        ' restored even if Focus fails.
        On Error Resume Next

        common.sLostFocus = True

        lLastLostFocus = checkMode
        ' checkMode stays False while focus moves and returns to its saved value at the end.
        ' Cancelling the prompt skips the Focus call.
        checkMode = False

        If (Len(lMsg) > 0 AndAlso sshowMsg = 0) Then
            ans = MsgBox(lMsg, MsgBoxStyle.OkCancel)
            If (ans <> vbOK) Then
                GoTo EXIT_PROC_set
            End If
        End If
        lField.Focus()
        GoTo EXIT_PROC_set

EXIT_PROC_set:
        If IsNothing(common.curForm) = False Then
            common.curForm.UseWaitCursor = False
        End If

        checkMode = lLastLostFocus
        common.sLostFocus = False
    End Sub

    Public Shared Function sysAssignFontName(ByVal lText As String, ByVal lFontName As String) As String
        Dim i As Integer
        Return setFontNamePlus(lText, lFontName, i)
    End Function

    '**--add for autoSelectFld()

    Public Shared Function SysTransKey(ByVal KeyCode As Integer, ByVal Shift As Integer) As Integer

        SysTransKey = -1
    End Function
#End Region

#Region "MsgBox"
    Public Shared Sub SysShowMsgBox(LMsg1 As String, lMsg2 As String, lScreen As String)
        Dim lMsg As String
        Dim Ans As MsgBoxResult

        If sshowMsg > 0 Then
            Exit Sub
        End If

        ' A 1000-character message is shown as its first 800 characters plus " ...". The clipboard
        ' still receives the full text.
        If (Len(LMsg1) > 900) Then
            lMsg = Mid(LMsg1, 1, 800) & " ..."
        Else
            lMsg = LMsg1
        End If

        ' The style flags add up to 2 + 1 = 3, which is YesNoCancel, with the third button as the
        ' default. That matches the Yes/No/Cancel wording of the prompt.
        Ans = MsgBox("<< 按'是'列印本資訊 , 按'否'複製本資訊至剪貼簿, 按'取消'結束本視窗 >> " & sRtnMark & sRtnMark & lMsg, MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.DefaultButton3 + MsgBoxStyle.OkCancel, "應用程式系統資訊")

        If (Ans = vbYes) Then
        ElseIf (Ans = vbNo) Then
            Clipboard.Clear()

            ' The clipboard gets LMsg1 only when both lMsg2 and lScreen are empty. Otherwise it
            ' gets lMsg2 followed by lScreen.
            If Len(lScreen) = 0 AndAlso Len(lMsg2) = 0 Then
                Clipboard.SetText(LMsg1)
            Else
                Clipboard.SetText(lMsg2 & lScreen)
            End If
        ElseIf (Ans = vbCancel) Then
        End If

    End Sub

    Public Shared Sub SysStdFormMsg(LForm As System.Windows.Forms.Form, lCode As String, lString As String)
        On Error Resume Next
        ' The counter is reset before the suppression check, so it is cleared even when no dialog
        ' is shown.
        sCmdMSgCnt = 0

        If sshowMsg > 0 Then
            Exit Sub
        End If

        ' Only codes starting with "E" (or "e", because of Option Compare Text) can show a box,
        ' and only when lString is non-empty.
        Select Case Left(lCode, 1)
            Case "P", "S"
                Exit Sub
            Case "W"
                Exit Sub
            Case "M"
                Exit Sub
            Case "E"
                If Len(lString) > 0 Then
                    MsgBox(lString, MsgBoxStyle.OkOnly, "訊息框")
                End If
        End Select
    End Sub

    Public Shared Sub SysSetMousePointer(ByVal lForm As System.Windows.Forms.Form, lMode As Integer)
        On Error Resume Next

        If sshowMsg > 0 Then
            Exit Sub
        End If

        ' A mode of 1 clears the wait cursor; any other value sets it.
        If (lMode = 1) Then
            lForm.UseWaitCursor = False
        Else
            lForm.UseWaitCursor = True
        End If
    End Sub

    Public Shared Sub SysSetMousePointer(ByVal LMode As Integer)
        On Error Resume Next

        If sshowMsg > 0 Then
            Exit Sub
        End If
    End Sub

#End Region

#Region "其它常用func/sub"
    Public Shared sCmdNum As Integer
    Public Shared sCmdText() As String
    Public Shared sCmdAutoSize As Integer
    Public Shared sCmdMode() As Integer
    Public Shared sCmdMsgTime As Integer
    Public Shared sCmdMsgMode As Integer
    Public Shared sCmdMsgSeq As Integer
    Public Shared sCmdMsgFun As Integer
    Public Shared sCmdCnt As Integer
    Public Shared sCmdXPos As Single
    Public Shared sCmdYPos As Single
    Public Shared sCmdIndex As Integer '** 20090313 sCmdIndex() From Integer
    Public Shared sCmdMSgCnt As Integer

    Public Shared Sub SysSetRecordKey()
        On Error Resume Next
    End Sub


    Public Shared Sub SysPrvNxtKey(ByVal LCurPos As Integer, ByVal lStartpos As Integer, lEndPos As Integer)
        ' The bounds are normalised on ByVal copies. A start of 0 or less becomes 1, and an end of
        ' 0, or -1 together with no start, becomes 9999. An end of -1 with a valid start collapses
        ' to that start. For example, cur 5 with (0, 0) enables both flags, while cur 1 with (1,
        ' -1) disables both.
        If lStartpos <= 0 Then
            If lEndPos = -1 Then
                lStartpos = 1
                lEndPos = 9999
            Else
                lStartpos = 1
            End If
        End If

        If lEndPos = 0 Then
            lEndPos = 9999
        End If
        If lEndPos = -1 Then
            lEndPos = lStartpos
        End If

        If LCurPos > lStartpos Then
            sPrvEnable = True
        Else
            sPrvEnable = 0
        End If

        If LCurPos < lEndPos Then
            sNxtEnable = True
        Else
            sNxtEnable = 0
        End If

        Call SysSetRecordKey()

    End Sub

    Public Shared Function SysMaskInput(KeyAscii As Integer) As Integer

        ' Control codes 1–9 and 14–31 pass through, such as 8 for backspace. Every other code,
        ' including 10–13 and all printable characters, returns 0.
        Select Case KeyAscii
            Case 1 To 9, 14 To 31
                SysMaskInput = KeyAscii
            Case Else
                SysMaskInput = 0
        End Select
    End Function

    Public Shared Function checkMaskField(LField As System.Windows.Forms.TextBox, ByVal lReplace As Integer, keyChar As Char) As Integer
        Dim charInt As Integer
        Dim selectStart As Integer
        Dim selectLen As Integer
        Dim lText As String

        charInt = AscW(keyChar)

        ' Codes 33–42 and 58–127 are rejected, along with LF and Enter. That leaves space, "+",
        ' ",", "-", ".", "/" and the digits 0–9.
        Select Case charInt
            Case Keys.LineFeed
                checkMaskField = False
                Exit Function
            Case Keys.Enter
                checkMaskField = False
                Exit Function
            Case 33 To 42, 58 To 127
                checkMaskField = False
                Exit Function
        End Select

        ' Code 3 (Ctrl+C) is accepted without changing the text.
        If (charInt = 3) Then
            checkMaskField = True
            Exit Function
        End If

        ' In replace mode the selection is removed, or one character at the caret when nothing is
        ' selected, so the typed key overwrites text. For example, "12345" with the caret at 2
        ' becomes "1245". With the caret at the end, the text is left unchanged.
        If (lReplace > 0) Then
            lText = LField.Text

            If (Len(lText) > 0) Then
                selectLen = LField.SelectionLength
                selectStart = LField.SelectionStart

                If (selectLen = 0) Then selectLen = 1

                If (selectStart = 0) Then
                    lText = Mid(lText, selectLen + 1, Len(lText) - selectLen)
                ElseIf (selectStart = 0) Then
                    If (Len(lText) > 0) Then
                        lText = Mid(lText, selectLen + 1, Len(lText) - 1)
                    End If
                Else
                    If (selectStart + selectLen <= Len(lText)) Then
                        lText = Mid(lText, 1, selectStart) & Mid(lText, (selectStart + selectLen) + 1, Len(lText) - selectStart - selectLen)
                    End If
                End If

                LField.Text = lText
                LField.SelectionStart = selectStart
            End If
        End If

        checkMaskField = True
    End Function

    Public Shared Sub SysFormHide()
    End Sub

    Public Shared Sub SysGetFormName(LForm As System.Windows.Forms.Form, lFormId As String)
    End Sub

    Public Shared Function SysGetMsgBox(LKind As String, lHead As String, ByVal lCaption As String) As Integer
    End Function


    Public Shared Sub SysFormAssignSetKey(LForm As System.Windows.Forms.Form, lKind As String, lMode As Integer, ByVal lSeq As Integer)
    End Sub
#End Region

End Class
