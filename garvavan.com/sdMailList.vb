' A mail-recipient picker dialog that loads units with mail addresses from table stc01 into
' treeOrg and collects picks in selOrg. selectMail is the entry point: it loads the tree once,
' seeds selOrg from a "、"-separated list of names, shows the dialog and returns the new list or
' the input unchanged. readMk, bitMk and rtnMode carry state between the handlers and selectMail.
Option Compare Text

Public Class sdMailList
    ''' <summary>
    ''' Set to 1 only by cmdRtn, and reset to 0 by selectMail and cmdExit, so selectMail returns the
    ''' picked text only after OK.
    ''' </summary>
    Public rtnMode As Integer = 0
    Public selItem As New TreeView.selItemCls
    Public readMk As Integer = 0
    ''' <summary>
    ''' Cleared by selectMail and raised on loading or on each tree click, so selAllorg reloads the
    ''' tree only after one of these.
    ''' </summary>
    Public bitMk As Integer = 0
    Public Overridable Sub lgmail1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Private Sub searchOrgCmd_Click(sender As System.Object, e As System.EventArgs) Handles searchOrgCmd.Click
        treeOrg.search(searchOrg.Text)
    End Sub

    Private Sub treeOrg_NodeMouseClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles treeOrg.NodeMouseClick
        ' Only nodes carrying "(address)" are picked, so multi-address parent nodes are never
        ' added; each click counts, even on the selected node, but not the tree's own selection.
        ' Repeats are found by text: names written back by selectMail carry no unit id.
        If e.Button = MouseButtons.Left And InStr(e.Node.Text, "(") > 0 Then
            selOrg.addItem(1, e.Node.Name, e.Node.Text)
        End If
        bitMk += 1
    End Sub

    Private Sub selOrg_DoubleClick(sender As Object, e As System.EventArgs) Handles selOrg.DoubleClick
        If selOrg.SelectedNode IsNot Nothing Then
            selOrg.Nodes.Remove(selOrg.SelectedNode)
        End If

    End Sub

    Private Sub selAllorg_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles selAllorg.CheckedChanged
        If bitMk > 0 Then
            readMailTree()
        End If
    End Sub

    Private Sub cmdRtn_Click(sender As System.Object, e As System.EventArgs) Handles cmdRtn.Click
        rtnMode = 1
        selOrg.getTree(0, selItem)
        ' Ending the dialog (as Hide does, but Mono then leaves the caller disabled) keeps the form
        ' and its loaded tree for reuse; readMk then skips reloading.
        DialogResult = DialogResult.OK
    End Sub

    Public Function selectMail(lRecNm As String) As String
        ' Appending a trailing "、" lets the loop below take the last name like the rest.
        Dim oldi As Integer = 1, i As Integer, lb1 As String = lRecNm & "、", j As Integer = 0
        bitMk = 0
        rtnMode = 0
        If readMk = 0 Then
            readMailTree()
            bitMk = 1
        End If
        ' One slot for each "、", so every name has its place.
        selItem.max = UBound(Split(lb1, "、"))
        ReDim selItem.name(selItem.max), selItem.id(selItem.max)
        While InStr(oldi, lb1, "、") > 0
            i = InStr(oldi, lb1, "、")
            If i <= 0 Then
                Exit While
            End If
            Dim lb2 As String = Mid(lb1, oldi, i - oldi)
            If Len(lb2) > 0 Then
                selItem.id(j) = lb2
                selItem.name(j) = lb2
                selItem.text = selItem.text & "、" & lb2
                j += 1
            End If
            oldi = i + 1
        End While

        ' j counts only the non-empty names, so empty runs such as "A、、B" leave no gaps in the
        ' arrays.
        selItem.max = j
        ReDim Preserve selItem.name(selItem.max)
        ReDim Preserve selItem.id(selItem.max)
        selOrg.renew(10, selItem.id, selItem.name)
        ' With sshowMsg nonzero no dialog is shown, rtnMode stays 0, and the input comes back
        ' unchanged.
        If common.sshowMsg = 0 Then
            ShowDialog()
        End If
        If rtnMode = 1 Then
            selectMail = selItem.text
        Else
            selectMail = lRecNm
        End If

    End Function

    Public Sub readMailTree()
        readMk = 1
        Dim lsql1 As String
        ' The caller's own unit is excluded; quotes in its id are doubled to keep the literal
        ' intact.
        lsql1 = "select orgid,chiname,'' as parorgid,ipmail  from stc01 where ipmail>' 0' and orgid <>'" & Replace(common.sUnit_id, "'", "''") & "' "
        If selAllorg.Checked = False Then
            If Len(subCom.gUnitRange) > 0 Then
                ' gUnitRange is appended as is after "in", so it must already be a SQL list.
                lsql1 = lsql1 & " and orgid in " & subCom.gUnitRange
            End If
        End If
        lsql1 = lsql1 & " order by orgid "
        Call comDB.tableOpen(1, 30, lsql1, "stc01")
        Dim da As DataTable = comDB.tableGetSource(30)
        ' Each row yields one node, plus one per address when it has several, so five slots per
        ' row are assumed to be enough.
        Dim lmax As Integer = da.Rows.Count * 5
        Dim lDepid(lmax), lrecNm(lmax), lparNm(lmax) As String
        Dim lrecNmNo As Integer = 0, lmnn1 As Integer, cn(20) As String, i As Integer, j As Integer, lb1 As String
        For Each r As DataRow In da.Rows
            i = 1
            lb1 = Trim(r("ipmail"))
            If Len(lb1) = 0 Then
                lb1 = Trim(r("orgid"))
            End If
            ' Each address ends in "|"; for example, "a|b" becomes "a|b|" with cn(1)="a",
            ' cn(2)="b", j=3 and cn(0)="a;b".
            lb1 = lb1 & "|"
            j = 1
            cn(0) = ""
            While True
                lmnn1 = InStr(i, lb1, "|")
                If lmnn1 <= 0 Then
                    Exit While
                End If
                cn(j) = Mid(lb1, i, lmnn1 - i)
                i = lmnn1 + 1
                ' A ":" in the next segment (before its "|") moves the start past it, dropping the
                ' text before it.
                lmnn1 = InStr(i, lb1, ":")
                If lmnn1 > 0 AndAlso lmnn1 < InStr(i, lb1, "|") Then
                    i = lmnn1 + 1
                End If
                If Len(cn(j)) > 0 Then
                    cn(0) = cn(0) & cn(j) & ";"
                    j += 1
                End If
            End While
            If Len(cn(0)) > 0 Then
                cn(0) = Mid(cn(0), 1, Len(cn(0)) - 1)
            End If
            For i = 0 To j - 1
                If i = 0 Then
                    lDepid(lrecNmNo) = Trim(r("orgid"))
                    ' j=2 means a single address, so the unit's own node carries it as "name(a)".
                    ' With more addresses it becomes a bare parent, the form that
                    ' treeOrg_NodeMouseClick will not pick.
                    If j > 2 Then
                        lrecNm(lrecNmNo) = Trim(r("chiname"))
                    Else
                        lrecNm(lrecNmNo) = Trim(r("chiname")) & "(" & cn(i) & ")"
                    End If
                    lparNm(lrecNmNo) = Trim(r("parorgid"))
                    lrecNmNo += 1
                Else
                    If j > 2 Then
                        ' Child ids are the orgid plus a two-digit index, such as orgid01 and
                        ' orgid02, each under the unit's orgid.
                        lDepid(lrecNmNo) = Trim(r("orgid")) & Format(i, "00")
                        lrecNm(lrecNmNo) = Trim(r("chiname")) & "(" & cn(i) & ")"
                        lparNm(lrecNmNo) = Trim(r("orgid"))
                        lrecNmNo += 1
                    End If
                End If
            Next
        Next
        ' With no entries, the arrays keep their one initial empty slot.
        If lrecNmNo > 0 Then
            ReDim Preserve lDepid(lrecNmNo - 1)
            ReDim Preserve lrecNm(lrecNmNo - 1)
            ReDim Preserve lparNm(lrecNmNo - 1)
        End If
        treeOrg.renew(0, common.sUnit_id, lDepid, lrecNm, lparNm)
    End Sub

    Private Sub cmdExit_Click(sender As System.Object, e As System.EventArgs) Handles cmdExit.Click
        ' Leaving rtnMode at 0 makes selectMail return its original argument.
        rtnMode = 0
        DialogResult = DialogResult.Cancel
    End Sub
End Class
