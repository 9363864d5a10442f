' Thin subclasses of Windows Forms controls add list, tree and numeric-entry helpers on top of the
' standard controls. The ComboBox stores its item list as a "$"-terminated string: setInit fills
' the list from one, and getItem writes one back. The TreeView keeps rows in parallel arrays
' (keyId, parId, keynm, addmk), which renew fills and buildTree turns into nodes recursively.
' Check states move as comma-wrapped name lists through getTreeCheck and setTreeCheck. Option
' Compare Text makes every string "=" and range comparison here case-insensitive.
Option Compare Text

Public Class Label : Inherits System.Windows.Forms.Label
    Public Sub New()
    End Sub
End Class
Public Class ComboBox : Inherits System.Windows.Forms.ComboBox
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Shows lSou first, then swaps in the first item whose getValue result equals getValue(lSou);
    ''' with no match the text stays lSou.
    ''' </summary>
    Public Sub setItem(lSou As String)
        Dim lIdx, lValue As Integer

        lValue = getValue(lSou)
        Me.Text = lSou
        For lIdx = 0 To Me.Items.Count - 1
            If lValue = getValue(Me.Items(lIdx)) Then
                Me.Text = Me.Items(lIdx)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Works like setItem, but matches on the string returned by getText, so the comparison is
    ''' case-insensitive under Option Compare Text.
    ''' </summary>
    Public Sub setText(lSou As String)
        Dim lIdx As Integer, lValue As String

        lValue = getText(lSou)
        Me.Text = lSou
        For lIdx = 0 To Me.Items.Count - 1
            If lValue = getText(Me.Items(lIdx)) Then
                Me.Text = Me.Items(lIdx)
                Exit For
            End If
        Next

    End Sub

    Private Sub InitializeComponent()
        With Me
            .SuspendLayout()
            .FlatStyle = System.Windows.Forms.FlatStyle.Flat
            .Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        End With
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Blank text and text already in the list (matched case-insensitively) are ignored. Inserting
    ''' at index 1 keeps item 0, the empty entry that setInit adds, at the top; with exactly one
    ''' item, Insert(1) appends.
    ''' </summary>
    Public Sub addItem()
        If Len(Trim(Me.Text)) = 0 Then
            Exit Sub
        End If
        Dim lIdx As Integer
        For lIdx = 0 To Me.Items.Count - 1
            If Me.Items(lIdx) = Me.Text Then
                Exit Sub
            End If
        Next

        If Me.Items.Count > 0 Then
            Me.Items.Insert(1, Me.Text)
        Else
            Me.Items.Add(Me.Text)
        End If
    End Sub
    ''' <summary>
    ''' Parses "$"-terminated segments and skips empty ones; text after the last "$" is dropped. For
    ''' example, "A$$B$C" gives the items "", "A", "B" and the text "A". The old text is captured
    ''' before Clear and is kept only when lSou starts with "$".
    ''' </summary>
    Public Sub setInit(lSou As String)
        Dim lIdx, lPos As Integer
        Dim lSou1, lStr As String

        lIdx = 1
        lStr = Me.Text

        Me.Items.Clear()
        Me.Items.Add("")
        Do While InStr(lIdx, lSou, "$", CompareMethod.Text) > 0
            lPos = InStr(lIdx, lSou, "$", CompareMethod.Text)
            lSou1 = Mid(lSou, lIdx, lPos - lIdx)
            If Len(lSou1) > 0 Then
                Me.Items.Add(lSou1)
                If lIdx = 1 Then lStr = lSou1
            End If
            lIdx = lPos + 1
        Loop
        Me.Text = RTrim(lStr)
    End Sub
    ''' <summary>
    ''' Writes the setInit format with the current text first, followed by each non-blank item not
    ''' already present. For example, text "B" with items "", "A", "B" gives "B$A$". Wrapping both
    ''' sides in "$" makes IndexOf match whole segments, but IndexOf is case-sensitive, unlike "="
    ''' here.
    ''' </summary>
    Public Function getItem() As String
        Dim lIdx As Integer
        Dim lStr As String

        lStr = lStr & Me.Text & "$"
        For lIdx = 0 To Me.Items.Count - 1
            If Len(Trim(Me.Items(lIdx))) > 0 Then
                If ("$" & lStr).IndexOf("$" & Me.Items(lIdx) & "$") < 0 Then
                    lStr = lStr & Me.Items(lIdx) & "$"
                End If
            End If
        Next
        Return lStr
    End Function
    ''' <summary>
    ''' Errors are swallowed by On Error Resume Next. Select Case True takes the first true case: a
    ''' leading digit sets the text directly. Otherwise, when the text differs, the selection is
    ''' cleared and a non-empty value is appended without a duplicate check. An equal text changes
    ''' nothing.
    ''' </summary>
    Public Sub setValue(lItem As String)
        Dim lChar As String
        On Error Resume Next
        lChar = Mid(lItem, 1, 1)
        Select Case True
            Case lChar >= "0" And lChar <= "9"
                Me.Text = lItem
                If Val(Me.Text) = Val(lItem) Then
                    Me.Text = lItem
                End If
            Case Me.Text <> lItem
                Me.SelectedIndex = -1
                If Len(lItem) > 0 Then
                    Me.Items.Add(lItem)
                End If
                Me.Text = lItem
        End Select
    End Sub
End Class
Public Class checkBox : Inherits System.Windows.Forms.CheckBox

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.ResumeLayout(False)

    End Sub
End Class
Public Class MaskedTextBox : Inherits System.Windows.Forms.MaskedTextBox
End Class
Public Class listBox : Inherits System.Windows.Forms.ListBox
End Class
Public Class textBox : Inherits System.Windows.Forms.TextBox
End Class
Public Class Button : Inherits System.Windows.Forms.Button
End Class
Public Class RadioButton : Inherits System.Windows.Forms.RadioButton
End Class
''' <summary>
''' keyId, parId, keynm and addmk are parallel arrays holding rows 0 to keyMax-1. ReDim gives them
''' upper bound keyMax, one slot spare. addmk is set to 1 once a row becomes a node. addPlus = 1
''' enables the pass that places leftover rows in renew, and rightMk &gt; 0 enables right-click
''' toggling.
''' </summary>
Public Class TreeView : Inherits System.Windows.Forms.TreeView
    Public keyId() As String
    Public parId() As String
    Public keynm() As String
    Public addmk() As Integer
    Public keyList As String
    Public keyMax As Integer
    Public addCnt As Integer = 0
    Public kind As Integer = 0
    Public addPlus As Integer = 1
    Public rightMk As Integer = 1

    ''' <summary>
    ''' The query's columns are read as 0 = key, 1 = name and 2 = parent. Kind 0 formats keys and
    ''' parents with "0"; other kinds trim them as strings.
    ''' </summary>
    Public Sub renew(lKind As Integer, lParid As String, lSql As String)
        kind = lKind
        comDB.tableOpen(1, 30, lSql, "mocdb")
        Dim lTable = comDB.tableGetSource(30)   '取出資料集中關聯的記錄
        Dim lRow As DataRow
        Dim lIdx As Integer = 0
        Dim lOk As Integer = 0

        keyMax = 1
        keyMax = lTable.Rows.Count
        ReDim keyId(keyMax), keynm(keyMax), parId(keyMax), addmk(keyMax)

        For Each lRow In lTable.Rows
            Select Case kind
                Case 0
                    keyId(lIdx) = Format(lRow.Item(0), "0")
                    parId(lIdx) = Format(lRow.Item(2), "0")
                Case Else
                    keyId(lIdx) = Trim(CType(lRow(0), String))
                    parId(lIdx) = Trim(CType(lRow(2), String))
            End Select
            keynm(lIdx) = Trim(CType(lRow(1), String))
            addmk(lIdx) = 0
            lIdx += 1
        Next lRow

        For lIdx = 0 To keyMax - 1
            If parId(lIdx) = lParid Then
                lOk = 1
                Exit For
            End If
        Next lIdx
        ' If no row has lParid as its parent, the root becomes the parent of the last row read,
        ' since lRow still refers to it after the loop.
        If lOk = 0 And keyMax > 0 Then
            Select Case lKind
                Case 0
                    lParid = Format(lRow.Item(2), "0")
                Case Else
                    lParid = Trim(CType(lRow(2), String))
            End Select
        End If
        addCnt = 0
        Me.BeginUpdate()
        Me.Nodes.Clear()
        buildTree(lKind, Me.Nodes, lParid)
        ' Rows never reached from the root are added at top level by a kind-9 pass, for example
        ' rows whose parent chain leads elsewhere.
        If addCnt < keyMax And addPlus = 1 Then
            buildTree(9, Me.Nodes, lParid)
        End If
        Me.EndUpdate()

    End Sub
    ''' <summary>
    ''' Gives every row the parent "", so with root "" all rows become top-level nodes.
    ''' </summary>
    Public Sub renew(lKind As Integer, lkeyId() As String, lkeynm() As String)
        Dim lParkey(lkeyId.Length - 1) As String
        Dim lIdx As Integer

        For lIdx = 0 To lkeyId.Length - 1
            lParkey(lIdx) = ""
        Next
        renew(lKind, "", lkeyId, lkeynm, lParkey)
    End Sub
    ''' <summary>
    ''' lkeynm and lParkey must be at least as long as lkeyId. Unlike the SQL overload, the leftover
    ''' pass also requires more than one row.
    ''' </summary>
    Public Sub renew(lKind As Integer, lParid As String, lkeyId() As String, lkeynm() As String, lParkey() As String)
        Dim lIdx As Integer

        keyMax = lkeyId.Length
        ReDim keyId(keyMax), keynm(keyMax), parId(keyMax), addmk(keyMax)

        kind = lKind
        For lIdx = 0 To keyMax - 1
            keyId(lIdx) = lkeyId(lIdx)
            keynm(lIdx) = lkeynm(lIdx)
            parId(lIdx) = lParkey(lIdx)
            addmk(lIdx) = 0
        Next lIdx

        addCnt = 0
        Me.BeginUpdate()
        Me.Nodes.Clear()
        buildTree(lKind, Me.Nodes, lParid)
        If addCnt < keyMax And addPlus = 1 And keyMax > 1 Then
            buildTree(9, Me.Nodes, lParid)
        End If
        Me.EndUpdate()

    End Sub
    ''' <summary>
    ''' Clears the placement marks and rebuilds from the stored arrays under another root; the
    ''' leftover pass here ignores addPlus.
    ''' </summary>
    Public Sub reBuild(lKind As Integer, lParid As String)
        Dim lIdx As Integer
        For lIdx = 0 To keyMax - 1
            addmk(lIdx) = 0
        Next lIdx
        addCnt = 0
        Me.Nodes.Clear()
        Me.BeginUpdate()

        buildTree(lKind, Me.Nodes, lParid)
        If addCnt < keyMax Then
            buildTree(9, Me.Nodes, lParid)
        End If
        Me.EndUpdate()

    End Sub
    ''' <summary>
    ''' Kind 9 accepts every row whatever its parent, while other kinds accept only children of
    ''' lParid. Each added node recurses with kind 0 to attach that row's children. Because addmk is
    ''' set before recursing, no row is added twice, and a parent cycle stops instead of looping.
    ''' Rows with an empty key are skipped.
    ''' </summary>
    Public Sub buildTree(lKind As Integer, lNode As TreeNodeCollection, lParid As String)
        Dim lIdx As Integer
        For lIdx = 0 To keyMax - 1
            If lKind = 9 OrElse lParid = parId(lIdx) Then
                If addmk(lIdx) = 0 AndAlso Len(keyId(lIdx)) > 0 Then
                    Dim lNode1 As TreeNode
                    lNode1 = lNode.Add(keyId(lIdx), keynm(lIdx))
                    addmk(lIdx) = 1
                    addCnt += 1
                    If lKind < 10 Then buildTree(0, lNode1.Nodes, keyId(lIdx))
                End If
            End If
        Next lIdx
    End Sub

    ''' <summary>
    ''' For blank input, a fixed string is searched instead, so unless a node contains it the pass
    ''' only clears highlights.
    ''' </summary>
    Public Sub search(lId As String)
        If Len(Trim(lId)) = 0 Then
            searchItem(Me.Nodes, "@#S%^!QWs")
        Else
            searchItem(Me.Nodes, Trim(lId))
        End If
    End Sub

    ''' <summary>
    ''' Returns -1 when any node in this collection or below matches by name or text, otherwise 0.
    ''' Matches turn LightPink and are expanded, as are ancestors of matches. Children of a matching
    ''' node are not visited.
    ''' </summary>
    Public Function searchItem(lParNode As TreeNodeCollection, lParid As String) As Integer
        Dim lIdx As Integer
        Dim lRes As Integer = 0

        For lIdx = 0 To lParNode.Count - 1
            lParNode(lIdx).BackColor() = Drawing.Color.Empty
            If InStr(lParNode(lIdx).Name, lParid, CompareMethod.Text) > 0 OrElse
                    InStr(lParNode(lIdx).Text, lParid, CompareMethod.Text) > 0 Then
                lParNode(lIdx).BackColor() = Drawing.Color.LightPink
                If lParNode(lIdx).Nodes.Count > 0 Then
                    lParNode(lIdx).Expand()
                End If
                lRes = -1
            Else
                If 0 <> searchItem(lParNode(lIdx).Nodes, lParid) Then
                    lParNode(lIdx).Expand()
                    lRes = -1
                End If
            End If
        Next lIdx

        Return lRes
    End Function
    ''' <summary>
    ''' The check covers root nodes only: kind 0 compares keys, other kinds compare texts. The key
    ''' arrays are not updated.
    ''' </summary>
    Public Sub addItem(lKind As Integer, lId As String, lNm As String)
        Dim lIdx As Integer
        Dim lRes As Integer = 0

        ' The root node count bounds this check; keyMax keeps the row count that getName uses as
        ' its bound on the key arrays.
        Dim lMax As Integer = Me.Nodes.Count
        For lIdx = 0 To lMax - 1
            If lKind = 0 Then
                If lId = Me.Nodes(lIdx).Name Then
                    lRes = 1
                    Exit For
                End If
            Else
                If lNm = Me.Nodes(lIdx).Text Then
                    lRes = 1
                    Exit For
                End If
            End If
        Next lIdx
        If lRes = 0 Then
            Me.Nodes.Add(lId, lNm)
        End If
    End Sub
    ''' <summary>
    ''' Copies the ids and names of the root nodes into lObj and joins the names with "、". Mid drops
    ''' the leading separator, so "、A、B" becomes "A、B".
    ''' </summary>
    Public Function getTree(lKind As Integer, ByRef lObj As selItemCls) As String
        Dim lIdx As Integer

        lObj.max = Me.Nodes.Count
        ReDim lObj.name(lObj.max),
                lObj.id(lObj.max)

        lObj.text = ""
        For lIdx = 0 To lObj.max - 1
            lObj.id(lIdx) = Me.Nodes(lIdx).Name
            lObj.name(lIdx) = Me.Nodes(lIdx).Text
            lObj.text += "、" & lObj.name(lIdx)
        Next lIdx

        If Len(lObj.text) > 0 Then lObj.text = Mid(lObj.text, 2)

        Return lObj.text
    End Function
    ''' <summary>
    ''' Does a linear scan of the key arrays and returns "" when the key is absent.
    ''' </summary>
    Public Function getName(lId As String) As String
        Dim lIdx As Integer

        For lIdx = 0 To keyMax - 1
            If lId = keyId(lIdx) Then
                Return keynm(lIdx)
            End If
        Next lIdx
        Return ""
    End Function

    ''' <summary>
    ''' The constructor zeroes sel, chgmk and max; the arrays stay Nothing until something such as
    ''' getTree sizes them.
    ''' </summary>
    Public Class selItemCls
        Public sel As Integer
        Public chgmk As Integer
        Public max As Integer
        Public id() As String
        Public name() As String
        Public insMk() As Integer
        Public text As String
        Public text2 As String
        Public oldMax As Integer
        Public oldId() As String
        Public tagMax As Integer
        Public tagId() As String
        Public tagName() As String
        Public tagText As String

        Public Sub New()
            sel = 0
            chgmk = 0
            max = 0
        End Sub
    End Class
    ''' <summary>
    ''' Walks depth-first in pre-order and wraps each checked node name as ",name,", for example
    ''' ",a,,b,". This is the form setTreeCheck searches for.
    ''' </summary>
    Public Shared Function getTreeCheck(lNode As TreeNodeCollection) As String
        Dim lIdx As Integer
        Dim sb As New System.Text.StringBuilder

        For lIdx = 0 To lNode.Count - 1
            If lNode(lIdx).Checked Then
                sb.Append(",").Append(lNode(lIdx).Name).Append(",")
            End If

            sb.Append(getTreeCheck(lNode(lIdx).Nodes))
        Next

        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Only ever checks nodes, never unchecks them. A node is expanded when it or a descendant is
    ''' listed. The returned -1 is read as True by the recursive If.
    ''' </summary>
    Public Shared Function setTreeCheck(lNode As TreeNodeCollection, lList As String) As Integer
        Dim lIdx As Integer
        Dim lRes As Integer = 0

        For lIdx = 0 To lNode.Count - 1
            If InStr(lList, "," & lNode(lIdx).Name & ",", CompareMethod.Text) > 0 Then
                lNode(lIdx).Checked = True
                lNode(lIdx).Expand()
                lRes = -1
            End If
            If setTreeCheck(lNode(lIdx).Nodes, lList) Then
                lNode(lIdx).Expand()
                lRes = -1
            End If
        Next

        Return lRes

    End Function
    ''' <summary>
    ''' lCheck follows CInt(Boolean), so -1 means checked and 0 means unchecked. Kind 9 does nothing
    ''' if any node is already in the target state. Children are updated only for kind 1 or a
    ''' single-node level, and the overload then recurses with kind 1 through all deeper levels.
    ''' </summary>
    Public Shared Sub setNodeCheck(lKind As Integer, lNode As TreeNodeCollection, lCheck As Integer)
        Dim lIdx, lCnt As Integer

        If lKind = 9 Then
            lCnt = 0
            For lIdx = 0 To lNode.Count - 1
                If lCheck = CInt(lNode(lIdx).Checked) Then
                    lCnt += 1
                End If
            Next
            If lCnt > 0 Then Exit Sub
        End If

        For lIdx = 0 To lNode.Count - 1
            lNode(lIdx).Checked = lCheck
            If lKind = 1 Or lNode.Count <= 1 Then
                setNodeCheck(lNode(lIdx).Nodes, lCheck)
            End If
        Next
    End Sub
    Public Shared Sub setNodeCheck(lNode As TreeNodeCollection, lCheck As Integer)
        setNodeCheck(1, lNode, lCheck)
    End Sub
    ''' <summary>
    ''' A right-click on a node that has children toggles its check and copies the new state to
    ''' every descendant.
    ''' </summary>
    Public Sub codeTree_NodeMouseClick(sender As System.Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles Me.NodeMouseClick
        If Me.rightMk <= 0 Then Exit Sub
        If e.Node.Nodes.Count <= 0 Then Exit Sub
        If e.Button = Windows.Forms.MouseButtons.Right Then
            With e.Node
                .Checked = Not .Checked
                setNodeCheck(1, .Nodes, CInt(.Checked))
            End With
        End If
    End Sub
    ''' <summary>
    ''' Ctrl+F prompts for a search string. Cancel returns "", which does nothing.
    ''' </summary>
    Private Sub TreeView_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Control = True And e.KeyCode = Keys.F Then
            Dim str As String = InputBox("", "請輸入尋找字串", "")
            If Len(str) > 0 Then search(str)
        End If
    End Sub

End Class
Public Class webBrowser : Inherits System.Windows.Forms.WebBrowser
End Class
Public Class numBox : Inherits textBox
    ''' <summary>
    ''' Right alignment and IME off suit numeric entry.
    ''' </summary>
    Public Sub New()
        TextAlign = HorizontalAlignment.Right
        Me.ImeMode = Windows.Forms.ImeMode.Off
    End Sub

    Public replaceMk As Integer = 0

    Property replace As Integer
        Get
            Return replaceMk
        End Get
        Set(ByVal value As Integer)
            replaceMk = value
        End Set
    End Property

    Public formatMk As String = ""

    Property format As String
        Get
            Return formatMk
        End Get
        Set(ByVal value As String)
            formatMk = value
        End Set
    End Property


    Public isNumMk As Integer = 1
    ''' <summary>
    ''' Values of 0 or less turn off key filtering and formatting. Any value other than 1
    ''' left-aligns the text, and setting 1 again does not restore right alignment.
    ''' </summary>
    Property isNumeric As Integer
        Get
            Return isNumMk
        End Get
        Set(ByVal value As Integer)
            isNumMk = value
            If value <> 1 Then
                TextAlign = HorizontalAlignment.Left
            End If
        End Set
    End Property

    ''' <summary>
    ''' Keys that checkMaskField rejects, given the replace setting, are replaced by Chr(0).
    ''' </summary>
    Private Sub numBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If isNumMk <= 0 Then Exit Sub
        If Not checkMaskField(Me, replace, e.KeyChar) Then
            e.KeyChar = Chr(0)
        End If
    End Sub


    ''' <summary>
    ''' When a format is set, the text goes through getValue on entry and through setFormat with
    ''' formatMk on exit in LostFocus.
    ''' </summary>
    Private Sub NumBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        If isNumMk <= 0 Then Exit Sub
        If Len(formatMk) = 0 Then Exit Sub
        Text = getValue(Text)
    End Sub

    Private Sub NumBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        If isNumMk <= 0 Then Exit Sub
        If Len(formatMk) = 0 Then Exit Sub
        With Me
            .Text = setFormat(.Text, formatMk)
        End With
    End Sub
End Class
