' A modal picker dialog with tabs of source trees (organization, job, leg, point). Clicking a tree
' node copies it into a matching selection list, and double-clicking a list entry removes it.
' Selections are kept in selItem slots, and only slot 1 (organization) is built and loaded here.
' selectItem preloads selOrg from slot 1 and shows the dialog. cmdRtn writes selOrg back into slot
' 1 and sets rtnMode to 1, and cmdExit leaves it 0. The other methods work on the stored slots:
' keepData with checkDif, the tag save and restore, text parsing, and building SQL filter clauses.
Option Compare Text
Public Class sdSelCode
    ''' <summary>
    ''' Per-category selection state, indexed 0 to 15; the constructor creates only slot 1.
    ''' </summary>
    Public selItem(15) As TreeView.selItemCls
    Public curMark As Integer
    Public curMode As Integer
    Public SeqList As String = ""
    ''' <summary>
    ''' selectItem returns this: 1 after cmdRtn, 0 after cmdExit or any other close of the dialog.
    ''' </summary>
    Public rtnMode As Integer = 0
    Public Sub New(ByVal lKind As Integer)

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        selItem(1) = New TreeView.selItemCls
        ' Two-element arrays, so later code can index slot 1 before any selection is loaded.
        selItem(1).name = New String(1) {}
        selItem(1).id = New String(1) {}
        selItem(1).insMk = New Integer(1) {}
        jobRange.Text = Trim(common.getCmdAssign("JOB"))

        ' Len of Nothing is 0, so a Nothing unit id becomes an empty string before it is passed to
        ' renew.
        If Len(common.sUnit_id) = 0 Then common.sUnit_id = ""

        ' Bit test against 17. For example, lKind 17 takes the inner branch with sUnit_id, 16
        ' takes the else branch with sOrgan_Id, and 2 skips both and disposes the organization
        ' tab.
        If lKind And (1 Or 16) Then
            ' sel = 1 marks slot 1 as active; selectItem and cmdRtn check it before touching
            ' selOrg.
            selItem(1).sel = 1
            If lKind And 1 Then
                Dim lSql As String = "select orgid,chiname,'1' from stc01 "
                lSql &= " order by orgid"
                ' Both branches run the same stc01 query and differ only in the id passed as the
                ' second argument.
                treeOrg.renew(1, common.sUnit_id, lSql)
            Else
                Dim lSql As String = "select orgid,chiname,'1' from stc01 order by orgid"
                treeOrg.renew(1, common.sOrgan_Id, lSql)
            End If
        Else
            ' Disposing the tab page removes it from TabControl1, so no organization picker is
            ' shown.
            TabOrg.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' The three wrappers run setItemVal kinds 0, 1 and 2 on slot 1.
    ''' </summary>
    Sub setclear()
        setItemVal(0, selItem(1))
    End Sub
    Sub setTag()
        setItemVal(1, selItem(1))
    End Sub
    Sub setinit()
        setItemVal(2, selItem(1))
    End Sub
    ''' <summary>
    ''' lKind 1 copies the current picks into the tag fields, 2 restores them from the tag fields,
    ''' and 0 and 3 clear the tag fields. The copy loops run from 0 to max-1.
    ''' </summary>
    Sub setItemVal(ByVal lKind As Integer, ByVal lObj As TreeView.selItemCls)
        Dim I As Integer
        Select Case lKind
            Case 1
                lObj.tagMax = lObj.max
                lObj.tagText = lObj.text
                ' ReDim discards the old tag arrays and sizes them max+1, leaving one spare
                ' element.
                ReDim lObj.tagId(lObj.max)
                ReDim lObj.tagName(lObj.max)
                For I = 0 To lObj.max - 1
                    lObj.tagId(I) = lObj.id(I)
                    lObj.tagName(I) = lObj.name(I)
                Next
            Case 2
                lObj.max = lObj.tagMax
                lObj.text = lObj.tagText
                ' After a clear, tagMax is 0, so a restore leaves max 0 and one-element id and
                ' name arrays.
                ReDim lObj.id(lObj.max)
                ReDim lObj.name(lObj.max)
                For I = 0 To lObj.max - 1
                    lObj.id(I) = lObj.tagId(I)
                    lObj.name(I) = lObj.tagName(I)
                Next
            Case 0, 3
                lObj.tagMax = 0
                lObj.tagText = ""
                ReDim lObj.tagId(1)
                ReDim lObj.tagName(1)
        End Select
    End Sub
    Public Sub caSelCode_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Bit 1 brings the organization tab to the front before the dialog opens.
    ''' </summary>
    Function selectItem(ByVal lKind As Integer) As Integer
        If lKind And 1 Then TabControl1.SelectedTab = TabOrg
        Return selectItem()
    End Function
    Function selectItem() As Integer
        ' Reset first, so closing the window without cmdRtn reports 0.
        rtnMode = 0
        If selItem(1).sel = 1 Then
            selOrg.renew(10, selItem(1).id, selItem(1).name)
        End If
        ' When sshowMsg is nonzero the dialog is skipped and 0 is returned.
        If common.sshowMsg = 0 Then Me.ShowDialog()
        selectItem = rtnMode
    End Function
    ''' <summary>
    ''' Snapshot of the current ids that checkDif later compares against; call it before the user
    ''' edits the selection.
    ''' </summary>
    Public Sub keepData()
        Dim I As Integer
        With selItem(1)
            .oldMax = .max
            ReDim .oldId(.max)
            For I = 0 To .max - 1
                .oldId(I) = .id(I)
            Next
        End With
    End Sub
    ''' <summary>
    ''' Compares id with oldId. insMk(I) is 0 for an unchanged id at the same position, 2 for an id
    ''' found elsewhere in the old list, 1 for a new one. The result lists kept ids, quoted when
    ''' lKind is 1 with quotes doubled. Example: old A,B and new B,C give B with mark 2 and C with
    ''' mark 1, returning 'B'. Comparisons ignore case because of Option Compare Text.
    ''' </summary>
    Function checkDif(ByVal lKind As Integer, ByVal lObj As TreeView.selItemCls) As String
        Dim I, J As Integer
        Dim lList, lStr As String
        Dim loldMk, lMax As Integer
        lList = "" : lStr = "" : If lKind = 1 Then lStr = "'"
        With lObj
            ' Uses the larger count so insMk also covers positions that were removed; those stay 0
            ' from the ReDim.
            lMax = .max : If lMax < .oldMax Then lMax = .oldMax
            ReDim .insMk(lMax)
            For I = 0 To lMax - 1
                If I < .max Then
                    .insMk(I) = 1
                    If I < .oldMax Then
                        If .id(I) = .oldId(I) Then
                            .insMk(I) = 0
                            lList &= "," & lStr & Replace(.oldId(I), "'", "''") & lStr
                        Else
                            loldMk = 0
                            For J = 0 To .oldMax - 1
                                If .id(I) = .oldId(J) Then loldMk = 1 : Exit For
                            Next
                            If loldMk = 1 Then .insMk(I) = 2 : lList &= "," & lStr & Replace(.id(I), "'", "''") & lStr
                        End If
                    End If
                End If
            Next

        End With
        ' Drops the leading comma.
        If Len(lList) > 0 Then lList = Mid(lList, 2)
        checkDif = lList
    End Function
    Function getText(ByVal lKind As Integer) As String
        Return selItem(lKind).text
    End Function
    Private Sub searchOrgCmd_Click(sender As Object, e As EventArgs) Handles searchOrgCmd.Click
        treeOrg.search(searchOrg.Text)
    End Sub

    Private Sub treeOrg_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles treeOrg.AfterSelect
        ' Any organization node is accepted, with no digit check.
        selOrg.addItem(0, e.Node.Name, e.Node.Text)
    End Sub

    Private Sub selOrg_DoubleClick(sender As Object, e As EventArgs) Handles selOrg.DoubleClick
        If selOrg.SelectedNode IsNot Nothing Then selOrg.Nodes.Remove(selOrg.SelectedNode)
    End Sub

    Private Sub searchJobCmd_Click(sender As Object, e As EventArgs) Handles searchJobCmd.Click
        treeJob.search(searchJob.Text)
    End Sub

    Private Sub treeJob_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles treeJob.AfterSelect
        ' Only nodes whose Name starts with a digit are added, for example "12A" but not "A1". The
        ' leg and point handlers use the same rule.
        Dim cc As String = Mid(e.Node.Name, 1, 1)
        If cc >= "0" And cc <= "9" Then selJob.addItem(0, e.Node.Name, e.Node.Text)
    End Sub
    Private Sub seljob_DoubleClick(sender As Object, e As EventArgs) Handles selJob.DoubleClick
        If selJob.SelectedNode IsNot Nothing Then selJob.Nodes.Remove(selJob.SelectedNode)
    End Sub

    Private Sub searchLegCmd_Click(sender As Object, e As EventArgs) Handles searchLegCmd.Click
        treeLeg.search(searchLeg.Text)
    End Sub

    Private Sub treeLeg_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles treeLeg.AfterSelect
        Dim cc As String = Mid(e.Node.Name, 1, 1)
        If cc >= "0" And cc <= "9" Then selLeg.addItem(0, e.Node.Name, e.Node.Text)
    End Sub
    Private Sub selLeg_DoubleClick(sender As Object, e As EventArgs) Handles selLeg.DoubleClick
        If selLeg.SelectedNode IsNot Nothing Then selLeg.Nodes.Remove(selLeg.SelectedNode)
    End Sub
    Private Sub treePnt_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles treePnt.AfterSelect
        Dim cc As String = Mid(e.Node.Name, 1, 1)
        If cc >= "0" And cc <= "9" Then selPnt.addItem(0, e.Node.Name, e.Node.Text)
    End Sub
    Private Sub selPnt_DoubleClick(sender As Object, e As EventArgs) Handles selPnt.DoubleClick
        If selPnt.SelectedNode IsNot Nothing Then selPnt.Nodes.Remove(selPnt.SelectedNode)
    End Sub


    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        rtnMode = 0
        Me.Hide()
    End Sub

    Private Sub cmdRtn_Click(sender As Object, e As EventArgs) Handles cmdRtn.Click
        rtnMode = 1
        ' Writes the list back into slot 1 before hiding, so the caller can read it once
        ' selectItem returns 1.
        If selItem(1).sel = 1 Then selOrg.getTree(0, selItem(1))
        Me.Hide()
    End Sub
    Private Sub addPntCmd_Click(sender As Object, e As EventArgs) Handles addPntCmd.Click
        ' Adds the typed search text as an entry with id "0".
        selPnt.addItem(1, "0", searchPnt.Text)
    End Sub
    ''' <summary>
    ''' For lMode 1, each parsed entry is looked up with comCode.getCodeName, and only entries with
    ''' a non-empty result are kept: id takes the result and name the entry text. In other modes
    ''' nothing is kept and max ends at 0. Example: "A、B" where B has no code gives max 1.
    ''' </summary>
    Public Sub setDataText(ByVal lMode As Integer, ByVal lText As String, ByVal lUnit_id As String)
        Dim I, k, J As Integer
        Dim lid As String
        Dim lcode(10) As String
        ' Entries are split on "、". A trailing "、" is appended so the last entry is read, and the
        ' first blank entry ends the list. lcode grows as entries are read.
        If Len(lText) = 0 Then Exit Sub
        lText = lText & "、" : k = 1
        Do While True
            J = InStr(k, lText, "、")
            If J <= 0 Then Exit Do
            lid = Trim(Mid(lText, k, J - k))
            If Len(lid) <= 0 Then Exit Do
            ' Grows the array by one element per entry once the initial 11 are used.
            If I > UBound(lcode) Then ReDim Preserve lcode(I)
            lcode(I) = lid : I = I + 1
            k = J + 1
        Loop
        With selItem(lMode)
            .max = I
            ReDim .name(I)
            ReDim .id(I)
            I = 0
            For J = 0 To .max - 1
                lid = ""
                Select Case lMode
                    Case 1
                        lid = comCode.getCodeName(12, 24, lcode(J), 1, 0)
                End Select
                If Len(lid) > 0 Then
                    .id(I) = lid
                    .name(I) = lcode(J)
                    I += 1
                End If
            Next
            .max = I
        End With
    End Sub

    ''' <summary>
    ''' Builds "lOper lFldid in (...)" from the ids of slot lMode: quoted strings for mode 1,
    ''' setFormat "0" otherwise. Example: mode 1, ids A and O'B, with "and" and "x" gives "and x in
    ''' ('A','O''B' ) ". With no ids the result is empty; with an empty lFldid it is the bare list.
    ''' </summary>
    Public Function getSql(ByVal lMode As Integer, ByVal lOper As String, ByVal lFldid As String) As String
        Dim I As Integer
        Dim lStr As String
        Dim lsql As String = ""
        Dim lCnt As Integer = 0
        With selItem(lMode)
            '2017/9/22
            For I = 0 To .max - 1
                If lMode = 1 Then
                    lsql &= ",'" & Replace(.id(I), "'", "''") & "'"
                Else
                    lsql &= "," & common.setFormat(.id(I), "0")
                End If
            Next
        End With
        If Len(lsql) > 0 Then
            If lCnt = 0 Then
                lsql = Mid(lsql, 2)
                If Len(lFldid) > 0 Then
                    lStr = lOper & " " & lFldid & " in (" & lsql & " ) "
                Else
                    lStr = lsql
                End If
            Else
                lStr = lOper & " ( " & Mid(lsql, 4) & ") "
            End If

        Else
            lStr = ""
        End If
        getSql = lStr
    End Function

    ''' <summary>
    ''' Turns a numeric code into a clause matching the code and codes that extend it by two or more
    ''' digits. Example: 12 gives =12, 1200–1299, 120000–129999 and 120000000–129999999.
    ''' </summary>
    Public Function getJobSql(ByVal LOper As String, ByVal lFldid As String, ByVal lOrgVal As String) As String
        Dim lJobMcode As Integer
        Dim lJobList, lStr As String
        Dim I, J As Integer
        ' A non-positive or unparsable value skips the clause building.
        lJobMcode = common.getInt(lOrgVal)
        If lJobMcode > 0 Then
            lStr = ""
            I = lJobMcode : J = lJobMcode
            Select Case J
                Case 1 To 99
                    lStr &= LOper & " (" & lFldid & "=" & Format(lJobMcode, "0")
                    lStr &= " or  " & lFldid & " between " & Format(lJobMcode * 100, "0") & " and " & Format(lJobMcode * 100 + 99, "0")
                    lStr &= " or  " & lFldid & " between " & Format(lJobMcode * 10000, "0") & " and " & Format(lJobMcode * 10000 + 9999, "0")
                    lStr &= " or  " & lFldid & " between " & Format(lJobMcode * 10000000, "0") & " and " & Format(lJobMcode * 10000000 + 9999999, "0")
                    lStr &= ") "
                Case 100 To 9999
                    lStr &= LOper & " ("
                    If lJobMcode Mod 100 = 0 Then
                        I = lJobMcode + 99
                        lStr &= lFldid & " between " & Format(lJobMcode, "0") & " and " & Format(I, "0")
                    Else
                        lStr &= lFldid & "=" & Format(lJobMcode, "0")
                    End If
                    lStr &= " or  " & lFldid & " between " & Format(lJobMcode * 100, "0") & " and " & Format(I * 100 + 99, "0")
                    lStr &= " or  " & lFldid & " between " & Format(lJobMcode * 10000, "0") & " and " & Format(I * 10000 + 9999, "0")
                    lStr &= ") "
                ' Only one deeper level here. Example 120000 gives 120000–120099 or
                ' 12000000–12009999.
                Case 10000 To 999999
                    lStr &= LOper & " ("
                    If lJobMcode Mod 100 = 0 Then
                        I = lJobMcode + 99
                        lStr &= lFldid & " between " & Format(lJobMcode, "0") & " and " & Format(I, "0")
                    Else
                        lStr &= lFldid & "=" & Format(lJobMcode, "0")
                    End If
                    lStr &= " or  " & lFldid & " between " & Format(lJobMcode * 100, "0") & " and " & Format(I * 100 + 99, "0") & ") "
                ' No deeper levels; trailing zeros widen the match instead. 1234500 gives
                ' 1234500–1234599, and 1234560 gives 1234560–1234569.
                Case Else
                    lStr &= LOper & " ("
                    If lJobMcode Mod 100 = 0 Then
                        I = lJobMcode + 99
                        lStr &= lFldid & " between " & Format(lJobMcode, "0") & " and " & Format(I, "0")
                    ElseIf lJobMcode Mod 10 = 0 Then
                        I = lJobMcode + 9
                        lStr &= lFldid & " between " & Format(lJobMcode, "0") & " and " & Format(I, "0")
                    Else
                        lStr &= lFldid & "=" & Format(lJobMcode, "0")
                    End If
                    lStr &= " ) "
            End Select
        End If
        getJobSql = lStr
    End Function
    ''' <summary>
    ''' Each clear button empties only its own selection list; selItem stays unchanged until cmdRtn.
    ''' </summary>
    Private Sub clearorgcmd_Click(sender As Object, e As EventArgs) Handles clearorgcmd.Click
        selOrg.Nodes.Clear()
    End Sub

    Private Sub clearjobcmd_Click(sender As Object, e As EventArgs) Handles clearJobcmd.Click
        selJob.Nodes.Clear()
    End Sub

    Private Sub clearlegcmd_Click(sender As Object, e As EventArgs) Handles clearlegCmd.Click
        selLeg.Nodes.Clear()
    End Sub

    Private Sub clearpntcmd_Click(sender As Object, e As EventArgs) Handles clearpntCmd.Click
        selPnt.Nodes.Clear()
    End Sub
End Class
