' Form event handlers and routines for a transfer program that lets the user check or run a
' transfer over a year-month range and then launches the external program sd2200t for each
' requested item. Load fills the type, data-nature and year-month lists once. The Execute button
' runs sd1700_P100_Proc and, if gTrsFunId is non-empty afterwards, sd1700_P100_Transfer.
' Form-level state such as gRunForm, gShowMk, gTrsCommand and the selected check boxes is shared
' between these steps. Option Compare Text makes InStr and string comparisons case-insensitive.
Option Compare Text

Partial Public Class sd17000
    Inherits stdForm

    '執行模式 0:檢核 1:執行
    '0:一般 1:月統計項(y201707 統計)

    Private Sub sd17000_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The full initialisation runs only when no command string was passed in.
        If String.IsNullOrWhiteSpace(common.sCommand) Then
            pgmInit("sd1700t")
            showInit1()
            sd17000_SetInitValue(0)
            subCom.subInitM02()
        End If

        gOrgHeight = Height : gOrgWidth = Width
        gRunForm = Me
        username.Text = common.sUserName
        setMessage(0, "")
    End Sub

    Sub showInit1()
        ' gShowMk is set before the lists are filled, so later calls, including the one at the end
        ' of a transfer, do nothing unless the flag is reset.
        If gShowMk > 0 Then Exit Sub
        gShowMk = 1
        ftype.Items.Clear() : fclsid.Items.Clear() : fymf.Items.Clear() : fymt.Items.Clear()
        comCode.setCombo(6, ftype) '轉檔類別
        comCode.setCombo(9, fclsid) '資料性質
        ' A positive hdk command option hides and disables the disk controls.
        If Val(common.getCmdAssign("hdk")) > 0 Then
            fDisk.Visible = False : fDisk.Visible = False : fDiskClear.Visible = False
            fDisk.Enabled = False : fDiskClear.Enabled = False
        End If
        ' When no working date is set, the current date is used; the year is sDate divided by
        ' 10000 and the month is the two digits above the last two.
        If common.sDate = 0 Then
            common.sDate = common.getNowDate()
            common.sDateYY = Int(common.sDate / 10000)
            common.sDateMM = Int(common.sDate / 100) Mod 100
        End If

        gRunForm = Me
        Dim i As Integer, myy As Integer, mym As Integer
        ' Each year is given 13 slots (months 0 to 12), so the loop steps back 130 slots and
        ' yields 131 entries. For example, with year 100 and month 2 the loop starts at 1302 and
        ' adds 10002, 10001, 10000, then 9912, and so on.
        For i = (common.sDateYY * 13 + common.sDateMM) To (common.sDateYY * 13 + common.sDateMM) - 130 Step -1
            myy = Int(i / 13) : mym = i Mod 13
            fymf.Items.Add(Format(myy * 100 + mym))
            fymt.Items.Add(Format(myy * 100 + mym))
        Next i

        statusMsg.Text = "轉檔"
        ' In unit mode 9 the transfer-check option and FMinMk are hidden and disabled.
        Select Case common.sUnitMode
            Case 9
                fTransChk.Visible = False : FMinMk.Visible = False
                fTransChk.Enabled = False : FMinMk.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' Makes lPar the running form and, when sshowMsg is 0, shows this form modally, then shows
    ''' lPar again after the dialog closes. Errors are ignored.
    ''' </summary>
    Sub setShow(ByVal lPar As stdForm)
        On Error Resume Next
        cmdExe.Enabled = True
        gRunForm = lPar
        setMessage(0, "")
        If common.sshowMsg = 0 Then
            ShowDialog()
            If Not IsNothing(gRunForm) Then
                gRunForm.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Commits pending SQL and logs any commit error. It then ends the program when gRunFormMk is
    ''' 0; otherwise it only hides the form so setShow can show it again.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        '離開
        On Error Resume Next
        comDB.executeSqlCommit()
        If Len(common.ErrStr) > 0 Then common.sysStdMsg("E000", "sd1700 exit commit err::" & common.ErrStr)
        setMessage(3, "")
        gRunMark = 1
        If gRunFormMk = 0 Then
            common.sysPgmEnd()
        Else
            Me.Hide()
        End If
    End Sub

    Private Sub cmdExe_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExe.Click
        sd1700_P100_Proc()
        If Len(gTrsFunId) > 0 Then
            sd1700_P100_Transfer(gTrsFunId)
        End If
    End Sub

    Private Sub fChk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles fChk.CheckedChanged
        cmdExe.Text = "執行" : statusMsg.Text = "檢核"
    End Sub

    Private Sub fTrans_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles fTrans.CheckedChanged, fTransChk.CheckedChanged
        cmdExe.Text = "執行" : statusMsg.Text = "執行轉檔"
    End Sub

    Sub sd1700_P100_Transfer(ByVal lTrsFunid As String)
        Dim mym1 As Integer, mym2 As Integer
        Dim mvctl As String

        ' Nothing runs unless one of the transfer boxes is checked and an id list was given.
        If Not (fTrans.Checked Or fTransChk.Checked) Then Exit Sub
        If Len(lTrsFunid) = 0 Then Exit Sub
        Dim mgFunid As String, mgFunidR As String = ""
        ' Parsed entries are stored from index 1 upward; the array holds indices up to 10.
        Dim mgFunidx(10) As String, mgFunCnt As Integer, tsi As Integer, tci As Integer, tpi As Int32, tp2 As Int32

        If gRunForm Is Nothing Then gRunForm = Me

        comDB.executeSqlCommit()
        mgFunid = lTrsFunid
        If InStr(mgFunid, ";") = 0 Then
            mgFunCnt = 1 : mgFunidx(1) = lTrsFunid
        Else
            ' A trailing semicolon is added so the last segment is also found, and blank segments
            ' are skipped. For example, "12 CDMK=1;;15" yields "12 CDMK=1" and "15".
            tp2 = 1 : mgFunid = mgFunid + ";"
            While True
                tpi = InStr(tp2, mgFunid, ";")
                If tpi > 0 Then
                    lTrsFunid = Mid(mgFunid, tp2, tpi - tp2)
                    If Len(Trim(lTrsFunid)) > 0 Then
                        mgFunCnt = mgFunCnt + 1 : mgFunidx(mgFunCnt) = Trim(lTrsFunid)
                    End If
                    tp2 = tpi + 1
                Else
                    Exit While
                End If
            End While
        End If

        For tsi = 1 To mgFunCnt
            lTrsFunid = mgFunidx(tsi) : mgFunidR = ""
            ' The text after the first space is kept, with a leading space, as extra options. For
            ' example, "12 CDMK=1" gives id "12" and options " CDMK=1".
            If InStr(lTrsFunid, " ") > 0 Then
                mgFunidR = " " + Trim(Mid(lTrsFunid, InStr(lTrsFunid, " ") + 1))
                lTrsFunid = Trim(Mid(lTrsFunid, 1, InStr(lTrsFunid, " ") - 1))
            End If

            gGenSqlMark = 1
            If Not IsNothing(gRunForm) Then
                gRunForm.setMessage(2, gFunId + "統計項處理中, 請稍候 (" + Format(gType) + ":" + Format(lTrsFunid) + ")")
            Else
                setMessage(2, gFunId + "統計項處理中, 請稍候 (" + Format(gType) + ":" + Format(lTrsFunid) + ")")
            End If
            '傳決算年度
            mym1 = common.getValue(fymf.Text)
            mym2 = common.getValue(fymt.Text)
            ' When gYmFld is non-zero but its thousands-to-ten-thousands digits are zero, the
            ' month is dropped (10003 becomes 10000).
            If Not (Int((gYmFld Mod 100000) / 1000) > 0) AndAlso gYmFld <> 0 Then

                mym1 = Format(mym1 - (mym1 Mod 100))
                mym2 = Format(mym2 - (mym2 Mod 100))
            End If
            If mym2 = 0 Then mym2 = mym1
            ' Month mode widens the range to whole years, so 10003 to 10105 becomes 10000 to
            ' 10112.
            If gTrsMonMode > 0 Then
                mym1 = mym1 - (mym1 Mod 100)
                mym2 = mym2 - (mym2 Mod 100) + 12
            End If

            If mym2 = 0 Then mym2 = mym1
            ' An entry with a reversed range is skipped, not run.
            If mym1 > mym2 Then
                Continue For
            End If
            mvctl = " de=1 auto=1 ymf=" + Format(mym1, "0") + " ymt=" + Format(mym2, "0")
            ' The funid goes through Val, so a non-numeric id becomes 0.
            mvctl = mvctl + " type=" + Format(gType, "0") + " funid=" + Format(Val(lTrsFunid), "0")
            mvctl = mvctl + " m01=" + subCom.gM01 + " m02=" + subCom.gM02 + " m03=" + subCom.gM03
            mvctl = mvctl + " w01=" + subCom.gW01 + " w02=" + subCom.gW02 + " w03=" + subCom.gW03
            mvctl = mvctl + " m01t=" + subCom.gM01t + " m02t=" + subCom.gM02t + " m03t=" + subCom.gM03t

            ' The code pairs for slots 1 to 5 are added only when the entry's options ask for CDMK
            ' and both codtyp and codmk are set for that slot.
            If Val(common.getDecodeCmdItem("CDMK", mgFunidR)) > 0 Then
                For tci = 1 To 5
                    If common.getCmdAssignInt("codtyp" + Format(tci)) > 0 AndAlso Not String.IsNullOrWhiteSpace(common.getCmdAssign("codmk" + Format(tci))) Then
                        mvctl = mvctl + " codtyp" + Format(tci) + "=" + common.getCmdAssign("codtyp" + Format(tci)) + " codmk" + Format(tci) + "=" + common.getCmdAssign("codmk" + Format(tci))
                    End If
                Next tci
            End If
            If common.getCmdAssignInt("DAY") > 0 Then
                mvctl = mvctl + " day=" + Format(common.getCmdAssignInt("DAY"))
            End If

            ' gTrsCommand is added to every entry and is cleared only after the loop.
            mvctl = mvctl + mgFunidR + gTrsCommand
            If Len(common.getCmdAssign("ytyy")) > 0 Then
                mvctl = mvctl + " ytyy=" + common.getCmdAssign("ytyy")
            End If
            If Len(common.getCmdAssign("avgmk")) > 0 Then
                mvctl = mvctl + " avgmk=" + common.getCmdAssign("avgmk")
            End If

            If Len(common.getCmdAssign("ypdv")) > 0 Then
                mvctl = mvctl + " ypdv=" + common.getCmdAssign("ypdv")
            End If
            If Len(common.getCmdAssign("ystc")) > 0 Then
                mvctl = mvctl + " ystc=" + common.getCmdAssign("ystc")
            End If
            common.runAP(1, "sd2200t de=1 " + mvctl + " smsg=1 bcpmk=1 ")
        Next tsi
        gTrsCommand = ""
        If Not IsNothing(gRunForm) Then
            gRunForm.setMessage(3, gFunId + "轉統計項處理完成")
        End If
        setMessage(3, gFunId + "轉統計項處理完成")
        ' The form is shown again only when sshowMsg is 0.
        If common.sshowMsg = 0 Then
            showInit1()
            MyBase.Show()
        End If
    End Sub

    Sub sd1700_Main()
        subCom.gCodeAMax = 0
        subCom.setCodeValue()

        ' gProcMode becomes 1 for either transfer box and 0 for the check box; if none is checked,
        ' it keeps its previous value.
        If fTrans.Checked Or fTransChk.Checked Then
            gProcMode = 1
        ElseIf fChk.Checked Then
            gProcMode = 0
        End If
        gAvgMark = common.getCmdAssignInt("AVGMK")
        ' MARKLIST is upper-cased, and gProcMarkMk is 1 only when the list is non-empty.
        gProcMarkMk = 0 : gProcMarkList = UCase(common.getCmdAssign("MARKLIST"))
        If Len(gProcMarkList) > 0 Then
            gProcMarkMk = 1
        End If
    End Sub
End Class
