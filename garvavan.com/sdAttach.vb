''' <summary>
''' A dialog that keeps a list of attachment file paths in a tree. attachShow loads the caller's
''' list into the tree, shows the form modally, and, if OK was pressed, writes the tree's names back
''' into the caller's array. Add picks files through OpenFileDialog1, Delete removes the selected
''' node, and double-clicking opens the selected file. The buttons set rtnVal, which attachShow
''' reads after ShowDialog returns.
''' </summary>
Public Class sdAttach
    Public rtnVal As Integer
    Public subItem As New TreeView.selItemCls

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        rtnVal = 0
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub cmdRtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRtn.Click
        ' Ending the dialog keeps the form and its tree readable after ShowDialog returns (Hide
        ' would too, but Mono then leaves the caller disabled).
        rtnVal = 1
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub addBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addBtn.Click
        OpenFileDialog1.Multiselect = True
        OpenFileDialog1.ShowDialog()

    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk

        For Each fname As String In OpenFileDialog1.FileNames
            If Len(fname) > 0 Then
                ' 5242880 is 5 × 1024 × 1024 bytes. Oversized files are reported and skipped,
                ' while the other selected files are still added.
                If getFileLen(fname) > 5242880 Then
                    sysStdMsg("E000", "上傳檔案不可超過5M (" & fname & ")")
                Else
                    Me.treeAttach.addItem(0, fname, fname)
                End If
            End If
        Next

    End Sub

    Public Function attachShow(ByVal lKind As Integer, ByRef lSubList() As String) As Integer
        On Error Resume Next

        Dim i As Integer
        Dim lsmx As Integer
        Dim csName() As String
        Dim csNo() As String

        ' The arrays are sized lsmx + 1, because the ReDim bound is inclusive.
        lsmx = lSubList.Length

        ReDim csNo(lsmx)
        ReDim csName(lsmx)

        For i = 0 To lsmx - 1
            csNo(i) = lSubList(i)
            csName(i) = ""
        Next i
        treeAttach.renew(0, "", csNo, csNo, csName)

        rtnVal = 0
        ' When sshowMsg is nonzero the dialog is not shown, so rtnVal stays 0 and the function
        ' returns -1.
        If sshowMsg = 0 Then Me.ShowDialog()

        If rtnVal > 0 Then
            treeAttach.getTree(0, subItem)

            lsmx = subItem.max
            ' ReDim discards the old contents and leaves slot 0 empty, with names in 1..max. For
            ' example, three nodes give slots 0..3, and the function returns 3.
            ReDim lSubList(subItem.max)

            For i = 1 To subItem.max
                lSubList(i) = subItem.name(i - 1)
            Next
        Else
            lsmx = -1
        End If

        Return lsmx
    End Function

    Private Sub treeAttach_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles treeAttach.DoubleClick
        If treeAttach.SelectedNode Is Nothing Then Exit Sub
        Dim cfn As String
        cfn = treeAttach.SelectedNode.Text

        ' When getFileLen reports at most 10 for the text as given, a non-empty file of that name
        ' under getWorkPath() is opened instead.
        If getFileLen(cfn) <= 10 Then
            If getFileLen(getWorkPath() & cfn) > 0 Then cfn = getWorkPath() & cfn
        End If
        apShell(cfn)


    End Sub

    Private Sub delBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles delBtn.Click
        If treeAttach.SelectedNode Is Nothing Then Exit Sub
        treeAttach.Nodes.Remove(treeAttach.SelectedNode)

    End Sub
End Class
