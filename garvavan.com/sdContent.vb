' Implements a rich-text editor dialog for multi-level numbered paragraphs, and a cache of one
' record's text items and attachments stored in table aam02. Text enters through editContent and
' copyContent, which load content1 and call formatContent to colour paired markers and set each
' line's hanging indent from its label. insertPar, movePar and cmdReNum edit those labels using
' the parNum table, which is filled on Load. readData fills curData and the attachment arrays and
' contentCopy snapshots them into the org* arrays; contentWrite compares the two sets to choose
' which rows to insert, update, delete or renumber, so a read must come before a write. setComKey
' and updateComKey carry a change of record key across the related tables.
Option Compare Text
Partial Public Class sdContent
    ''' <summary>
    ''' Label table indexed (level, number): level 0 to 7 picks the label style and number 1 to 25
    ''' the position, so parNum(1, 3) is "（三）". Column 0 and columns 26 to 30 are never filled and
    ''' stay Nothing.
    ''' </summary>
    Dim parNum(8, 30) As String
    ''' <summary>
    ''' Indent source of full-width spaces; insertPar takes the first (level - 1) * 2 of them, so a
    ''' deeper level gets a wider lead.
    ''' </summary>
    Dim PreDef As String = "　　　　　　　　　　　　　　　　　　　　"
    Dim SouLabel1, SouLabel2 As Label
    Dim SouContent1, SouContent2 As RichTextBox
    Dim rtnMark As Integer = 0
    ''' <summary>
    ''' Indexed by parKind.SelectedIndex; insertPar stores the next label position for that level
    ''' here.
    ''' </summary>
    Dim defSeq(10) As Integer
    ''' <summary>
    ''' defColor, defPre and defPost are parallel by index: index 0 is plain text (the default
    ''' colour, with no markers), and 1 to 6 are two-character open and close markers with their
    ''' colour. The colouring loops in formatContent and copyContent cover only indexes 1 to 4, and
    ''' setMark1_Click uses 1 to 3.
    ''' </summary>
    Public defColor() As System.Drawing.Color = {System.Drawing.Color.Blue, System.Drawing.Color.Red, System.Drawing.Color.DarkRed, System.Drawing.Color.OrangeRed, System.Drawing.Color.Red, System.Drawing.Color.Red, System.Drawing.Color.Red}
    Public defPre() As String = {"", "[[", "((", "[(", "{(", "{{", "<<"}
    Public defPost() As String = {"", "]]", "))", ")]", ")}", "}}", ">>"}
    Dim gPlus As Integer = 0
    Public unitObj As New sdSelCode(1)
    ''' <summary>
    ''' Number of text items per record; curData, orgData and curExist are used at indexes 1 to
    ''' conMax, and contentInit re-dimensions them to match.
    ''' </summary>
    Public conMax As Integer = 3
    ''' <summary>
    ''' Current text items by aam02 type. orgData holds the values last read or written, and
    ''' curExist is 1 where a row for that type is known to exist, which makes contentWrite update
    ''' it rather than insert it.
    ''' </summary>
    Public curData(5) As String
    Public orgData(5) As String
    Public curExist(5) As Integer
    Public curRtfMark As Integer
    ''' <summary>
    ''' Attachment list, 1-based: subFile holds full paths in the work folder, subText the base64
    ''' content, subMax the count, and subList the file names joined by "、". The subOrg* fields are
    ''' the snapshot taken by contentCopy.
    ''' </summary>
    Public subMax As Integer
    Public subList As String
    Public subText() As String
    Public subFile() As String
    Public subOrgMax As Integer
    Public subOrgText() As String
    Public subOrgFile() As String
    ''' <summary>
    ''' Record key saved by setComKey, used by updateComKey to find rows under the old key.
    ''' </summary>
    Public gOrgTerm As Integer
    Public gOrgSession As Integer
    Public gOrgSrl As Integer
    Public gOrgSeq As Integer
    Public gOrgUnit_Id As String
    Public gAttachForm As New sdAttach
    ''' <summary>
    ''' Set to 1 once table slot 66 has been opened; while it is 0, contentWrite opens the table
    ''' itself before it builds rows.
    ''' </summary>
    Public gTableOpen As Integer = 0
    ''' <summary>
    ''' Fonts for the three size buttons; the size also sets the per-character indent width in
    ''' insertPar and formatContent.
    ''' </summary>
    Public gDefFont1 As New Font("新細明體", 9)
    Public gDefFont2 As New Font("新細明體", 12)
    Public gDefFont3 As New Font("新細明體", 16)
    Dim gRtnContent As RichTextBox

    Public Sub New()
        InitializeComponent()
        ' cmdReNum has no Handles clause, so its handler is attached here.
        AddHandler cmdReNum.Click, AddressOf cmdReNum_Click
    End Sub

    ''' <summary>
    ''' Fills parNum: level 0 Chinese numerals, level 1 the same in parentheses, levels 2 and 3
    ''' full-width digits, levels 4 and 5 full-width capitals, levels 6 and 7 full-width small
    ''' letters, each plain with "、" or wrapped in "（）". It then selects "no numbering" and fills
    ''' the label list.
    ''' </summary>
    Private Sub caContent_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        i = 1
        parNum(0, i) = "一、"
        parNum(1, i) = "（一）"
        parNum(2, i) = "１、"
        parNum(3, i) = "（１）"
        parNum(4, i) = "Ａ、"
        parNum(5, i) = "（Ａ）"
        parNum(6, i) = "ａ、"
        parNum(7, i) = "（ａ）"
        i = 2
        parNum(0, i) = "二、"
        parNum(1, i) = "（二）"
        parNum(2, i) = "２、"
        parNum(3, i) = "（２）"
        parNum(4, i) = "Ｂ、"
        parNum(5, i) = "（Ｂ）"
        parNum(6, i) = "ｂ、"
        parNum(7, i) = "（ｂ）"
        i = 3
        parNum(0, i) = "三、"
        parNum(1, i) = "（三）"
        parNum(2, i) = "３、"
        parNum(3, i) = "（３）"
        parNum(4, i) = "Ｃ、"
        parNum(5, i) = "（Ｃ）"
        parNum(6, i) = "ｃ、"
        parNum(7, i) = "（ｃ）"
        i = 4
        parNum(0, i) = "四、"
        parNum(1, i) = "（四）"
        parNum(2, i) = "４、"
        parNum(3, i) = "（４）"
        parNum(4, i) = "Ｄ、"
        parNum(5, i) = "（Ｄ）"
        parNum(6, i) = "ｄ、"
        parNum(7, i) = "（ｄ）"
        i = 5
        parNum(0, i) = "五、"
        parNum(1, i) = "（五）"
        parNum(2, i) = "５、"
        parNum(3, i) = "（５）"
        parNum(4, i) = "Ｅ、"
        parNum(5, i) = "（Ｅ）"
        parNum(6, i) = "ｅ、"
        parNum(7, i) = "（ｅ）"
        i = 6
        parNum(0, i) = "六、"
        parNum(1, i) = "（六）"
        parNum(2, i) = "６、"
        parNum(3, i) = "（６）"
        parNum(4, i) = "Ｆ、"
        parNum(5, i) = "（Ｆ）"
        parNum(6, i) = "ｆ、"
        parNum(7, i) = "（ｆ）"
        i = 7
        parNum(0, i) = "七、"
        parNum(1, i) = "（七）"
        parNum(2, i) = "７、"
        parNum(3, i) = "（７）"
        parNum(4, i) = "Ｇ、"
        parNum(5, i) = "（Ｇ）"
        parNum(6, i) = "ｇ、"
        parNum(7, i) = "（ｇ）"
        i = 8
        parNum(0, i) = "八、"
        parNum(1, i) = "（八）"
        parNum(2, i) = "８、"
        parNum(3, i) = "（８）"
        parNum(4, i) = "Ｈ、"
        parNum(5, i) = "（Ｈ）"
        parNum(6, i) = "ｈ、"
        parNum(7, i) = "（ｈ）"
        i = 9
        parNum(0, i) = "九、"
        parNum(1, i) = "（九）"
        parNum(2, i) = "９、"
        parNum(3, i) = "（９）"
        parNum(4, i) = "Ｉ、"
        parNum(5, i) = "（Ｉ）"
        parNum(6, i) = "ｉ、"
        parNum(7, i) = "（ｉ）"
        i = 10
        parNum(0, i) = "十、"
        parNum(1, i) = "（十）"
        parNum(2, i) = "１０、"
        parNum(3, i) = "（１０）"
        parNum(4, i) = "Ｊ、"
        parNum(5, i) = "（Ｊ）"
        parNum(6, i) = "ｊ、"
        parNum(7, i) = "（ｊ）"
        i = 11
        parNum(0, i) = "十一、"
        parNum(1, i) = "（十一）"
        parNum(2, i) = "１１、"
        parNum(3, i) = "（１１）"
        parNum(4, i) = "Ｋ、"
        parNum(5, i) = "（Ｋ）"
        parNum(6, i) = "ｋ、"
        parNum(7, i) = "（ｋ）"
        i = 12
        parNum(0, i) = "十二、"
        parNum(1, i) = "（十二）"
        parNum(2, i) = "１２、"
        parNum(3, i) = "（１２）"
        parNum(4, i) = "Ｌ、"
        parNum(5, i) = "（Ｌ）"
        parNum(6, i) = "ｌ、"
        parNum(7, i) = "（ｌ）"
        i = 13
        parNum(0, i) = "十三、"
        parNum(1, i) = "（十三）"
        parNum(2, i) = "１３、"
        parNum(3, i) = "（１３）"
        parNum(4, i) = "Ｍ、"
        parNum(5, i) = "（Ｍ）"
        parNum(6, i) = "ｍ、"
        parNum(7, i) = "（ｍ）"
        i = 14
        parNum(0, i) = "十四、"
        parNum(1, i) = "（十四）"
        parNum(2, i) = "１４、"
        parNum(3, i) = "（１４）"
        parNum(4, i) = "Ｎ、"
        parNum(5, i) = "（Ｎ）"
        parNum(6, i) = "ｎ、"
        parNum(7, i) = "（ｎ）"
        i = 15
        parNum(0, i) = "十五、"
        parNum(1, i) = "（十五）"
        parNum(2, i) = "１５、"
        parNum(3, i) = "（１５）"
        parNum(4, i) = "Ｏ、"
        parNum(5, i) = "（Ｏ）"
        parNum(6, i) = "ｏ、"
        parNum(7, i) = "（ｏ）"
        i = 16
        parNum(0, i) = "十六、"
        parNum(1, i) = "（十六）"
        parNum(2, i) = "１６、"
        parNum(3, i) = "（１６）"
        parNum(4, i) = "Ｐ、"
        parNum(5, i) = "（Ｐ）"
        parNum(6, i) = "ｐ、"
        parNum(7, i) = "（ｐ）"
        i = 17
        parNum(0, i) = "十七、"
        parNum(1, i) = "（十七）"
        parNum(2, i) = "１７、"
        parNum(3, i) = "（１７）"
        parNum(4, i) = "Ｑ、"
        parNum(5, i) = "（Ｑ）"
        parNum(6, i) = "ｑ、"
        parNum(7, i) = "（ｑ）"
        i = 18
        parNum(0, i) = "十八、"
        parNum(1, i) = "（十八）"
        parNum(2, i) = "１８、"
        parNum(3, i) = "（１８）"
        parNum(4, i) = "Ｒ、"
        parNum(5, i) = "（Ｒ）"
        parNum(6, i) = "ｒ、"
        parNum(7, i) = "（ｒ）"
        i = 19
        parNum(0, i) = "十九、"
        parNum(1, i) = "（十九）"
        parNum(2, i) = "１９、"
        parNum(3, i) = "（１９）"
        parNum(4, i) = "Ｓ、"
        parNum(5, i) = "（Ｓ）"
        parNum(6, i) = "ｓ、"
        parNum(7, i) = "（ｓ）"
        i = 20
        parNum(0, i) = "二十、"
        parNum(1, i) = "（二十）"
        parNum(2, i) = "２０、"
        parNum(3, i) = "（２０）"
        parNum(4, i) = "Ｔ、"
        parNum(5, i) = "（Ｔ）"
        parNum(6, i) = "ｔ、"
        parNum(7, i) = "（ｔ）"
        i = 21
        parNum(0, i) = "二十一、"
        parNum(1, i) = "（二十一）"
        parNum(2, i) = "２１、"
        parNum(3, i) = "（２１）"
        parNum(4, i) = "Ｕ、"
        parNum(5, i) = "（Ｕ）"
        parNum(6, i) = "ｕ、"
        parNum(7, i) = "（ｕ）"
        i = 22
        parNum(0, i) = "二十二、"
        parNum(1, i) = "（二十二）"
        parNum(2, i) = "２２、"
        parNum(3, i) = "（２２）"
        parNum(4, i) = "Ｖ、"
        parNum(5, i) = "（Ｖ）"
        parNum(6, i) = "ｖ、"
        parNum(7, i) = "（ｖ）"
        i = 23
        parNum(0, i) = "二十三、"
        parNum(1, i) = "（二十三）"
        parNum(2, i) = "２３、"
        parNum(3, i) = "（２３）"
        parNum(4, i) = "Ｗ、"
        parNum(5, i) = "（Ｗ）"
        parNum(6, i) = "ｗ、"
        parNum(7, i) = "（ｗ）"
        i = 24
        parNum(0, i) = "二十四、"
        parNum(1, i) = "（二十四）"
        parNum(2, i) = "２４、"
        parNum(3, i) = "（２４）"
        parNum(4, i) = "Ｘ、"
        parNum(5, i) = "（Ｘ）"
        parNum(6, i) = "ｘ、"
        parNum(7, i) = "（ｘ）"
        i = 25
        parNum(0, i) = "二十五、"
        parNum(1, i) = "（二十五）"
        parNum(2, i) = "２５、"
        parNum(3, i) = "（２５）"
        parNum(4, i) = "Ｙ、"
        parNum(5, i) = "（Ｙ）"
        parNum(6, i) = "ｙ、"
        parNum(7, i) = "（ｙ）"
        ' Selecting index 0 also raises SelectedIndexChanged, which calls setParSeq, so the
        ' explicit call below refills the list a second time.
        parKind.SelectedIndex = 0
        setParSeq()
        parSeq.SelectedIndex = 0
    End Sub

    Private Sub symbol1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles symbol1.Click, symbol2.Click, symbol3.Click, symbol4.Click, symbol5.Click, symbol6.Click, symbol7.Click, symbol8.Click, symbol9.Click, symbol10.Click, symbol11.Click, symbol12.Click, symbol13.Click, symbol14.Click
        ' Each symbol label carries the text it inserts in its Tag; the text replaces the current
        ' selection at the caret.
        content1.SelectedText = CType(sender, Label).Tag
    End Sub

    Private Sub parKind_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles parKind.SelectedIndexChanged
        setParSeq()
    End Sub

    ''' <summary>
    ''' parKind index j &gt; 0 lists the 25 labels of level j - 1. Index 0, meaning no numbering,
    ''' gets two empty items so that SelectedIndex 0 is valid and the step forward in insertPar
    ''' stays in range.
    ''' </summary>
    Public Sub setParSeq()
        Dim i, j As Integer
        j = parKind.SelectedIndex
        parSeq.Items.Clear()
        If j > 0 Then
            For i = 1 To 25
                parSeq.Items.Add(parNum(j - 1, i))
            Next
        Else
            parSeq.Items.Add("")
            parSeq.Items.Add("")
        End If
        parSeq.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' lKind 1 makes insertPar put in the line-break mark before the label.
    ''' </summary>
    Private Sub parSeqGen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        insertPar(1)
    End Sub

    ''' <summary>
    ''' Inserts a paragraph label at the caret and sets its hanging indent. With a level chosen, it
    ''' writes the indent and the listed label and then steps the list forward. With no level, it
    ''' works out the next label from the line above the caret. lKind &gt; 0 first inserts sRtnMark;
    ''' lKind 0 is the Enter-key path, where the line break is already in place.
    ''' </summary>
    Public Sub insertPar(ByVal lKind As Integer)
        Dim tmpStr As String = ""
        Dim tmpStr2 As String
        Dim i, j, idx, k As Integer
        Dim MaxTot, curTot, newValue As Single
        Dim kd As Integer = 0
        ' Each character is taken to be 1.3 times the font size wide. At size 12 that is 15.6,
        ' which the indent lengths below are multiplied by.
        MaxTot = content1.Font.Size * 1.3
        If lKind > 0 Then content1.SelectedText = sRtnMark

        j = parKind.SelectedIndex
        If j > 0 Then
            Select Case j
                Case 0, 1 : tmpStr = ""
                ' Level 1 gets no lead and level 3 gets 4 full-width spaces. With label "（二）" at
                ' level 2 the hanging indent is (2 + 3) * 15.6 = 78 at size 12, so wrapped lines
                ' align after the label.
                Case Else : tmpStr = Mid(PreDef, 1, (j - 1) * 2)
            End Select
            content1.SelectedText = tmpStr & parSeq.Text
            content1.SelectionHangingIndent = (Len(tmpStr) + Len(parSeq.Text)) * MaxTot
            ' The list stops at its last item, so after the 25th label the same label is inserted
            ' again.
            If parSeq.SelectedIndex < parSeq.Items.Count - 1 Then
                parSeq.SelectedIndex += 1
            End If
            defSeq(j) = parSeq.SelectedIndex
        Else
            ' The automatic path needs an empty label and a caret past the start of the text.
            If Len(tmpStr & parSeq.Text) = 0 AndAlso content1.SelectionStart > 0 Then
                Dim lPosi As Integer
                Dim lKindSeq As Integer = 0
                Dim lPrvLine As String = Mid(content1.Text, 1, 20)
                ' Mid is 1-based and SelectionStart 0-based, so the scan starts two characters
                ' before the caret. This skips the line feed that content1_KeyPress has just
                ' inserted and finds the break that opens the line above. If none is found, the
                ' first 20 characters of the text are used.
                For lPosi = content1.SelectionStart - 1 To 1 Step -1
                    If Mid(content1.Text, lPosi, 1) = vbLf Then
                        lPrvLine = Mid(content1.Text, lPosi + 1, 20)
                        Exit For
                    End If
                Next
                ' Keeps only the previous line, up to and including its line feed.
                If InStr(lPrvLine, vbLf, vbTextCompare) > 0 Then
                    lPrvLine = Mid(lPrvLine, 1, InStr(lPrvLine, vbLf, vbTextCompare))
                End If
                ' The length removed by Trim is taken as the previous line's indent and copied
                ' unchanged onto the new line.
                lKindSeq = Len(lPrvLine) - Len(Trim(lPrvLine))
                If lKindSeq > 0 Then tmpStr = Mid(lPrvLine, 1, lKindSeq)
                ' Level lPosi is searched in the first lPosi * 2 + 6 characters of the previous
                ' line; wider levels get more room because their indent is longer. Numbers are
                ' tried from 25 down, so "十一、" matches before "一、" can match inside it.
                ' IgnoreWidth lets "1、" match "１、".
                For lPosi = 0 To 7
                    Dim tStr As String = Mid(lPrvLine, 1, (lPosi) * 2 + 6)
                    For lKindSeq = 25 To 1 Step -1
                        If System.Globalization.CultureInfo.CurrentCulture.CompareInfo.IndexOf(tStr, parNum(lPosi, lKindSeq), System.Globalization.CompareOptions.IgnoreWidth) >= 0 Then
                            ' The label one position higher at the same level is appended; for
                            ' example "（三）" on the line above yields "（四）". After number 25 the
                            ' slot is Nothing, so no label is added.
                            tmpStr = tmpStr & parNum(lPosi, lKindSeq + 1)
                            kd = 1
                            Exit For
                        End If
                    Next
                    If kd > 0 Then Exit For
                Next
                content1.SelectedText = tmpStr
                content1.SelectionHangingIndent = Len(tmpStr) * MaxTot
            End If
        End If
        content1.Focus()
    End Sub

    ''' <summary>
    ''' btnSize1 shares this handler; for it Enter only runs insertPar without adding a line feed.
    ''' </summary>
    Private Sub content1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles content1.KeyPress, btnSize1.KeyPress
        If e.KeyChar = Chr(13) Then
            ' The text box (Mono) puts the line break in after KeyPress; it is put in here first, so
            ' insertPar reads the line before it and the label starts the new line.
            If sender Is content1 Then content1.SelectedText = vbLf : e.Handled = True
            insertPar(0)
        End If
    End Sub

    ''' <summary>
    ''' The two label arguments and lContent1 are not read; only lContent2 is loaded into content1
    ''' and, when 傳回 is pressed, written back.
    ''' </summary>
    Public Sub editContent(ByVal lKind As Integer, ByVal lLabel1 As Label, ByRef lContent1 As RichTextBox, ByVal lLabel2 As Label, ByRef lContent2 As RichTextBox)
        parKind.SelectedIndex = 0
        setParSeq()
        rtnMark = 0
        setView(0)
        copyContent(lKind, content1, lContent2.Text)
        ' Nothing is shown when sshowMsg is set. cmdRtn and cmdExit only hide the form, which ends
        ' ShowDialog and keeps this instance for reuse. Only 傳回 sets rtnMark to 1, which copies
        ' the text back.
        If sshowMsg = 0 Then ShowDialog()
        If rtnMark = 1 Then lContent2.Text = content1.Text
    End Sub

    ''' <summary>
    ''' With On Error Resume Next a statement that raises an error is skipped, so a Nothing box
    ''' makes its own .Text lines fail silently and the method goes on. lKind 0 and 1 reload
    ''' content1 and show it modally with the return button. lKind 2 reloads and shows it modelessly
    ''' without that button. lKind 3 shows whatever content1 already holds, and larger values do
    ''' nothing.
    ''' </summary>
    Public Sub editContent(ByVal lKind As Integer, ByRef lContent2 As RichTextBox)
        On Error Resume Next
        If IsNothing(lContent2) Then lContent2.Text = ""
        If sshowMsg > 0 Then Exit Sub
        Select Case lKind
            Case Is <= 2
                parKind.SelectedIndex = 0
                setParSeq()
                rtnMark = 0
                setView(0)
                copyContent(lKind, content1, lContent2.Text)
        End Select
        Select Case lKind
            Case Is <= 1
                cmdRtn.Visible = True
                ShowDialog()
                If rtnMark = 1 Then lContent2.Text = content1.Text
            Case 2
                cmdRtn.Visible = False
                Me.Show()
                Me.Focus()
                setSleep(0.1)
            Case 3
                cmdRtn.Visible = False
                Me.Show()
                Me.Focus()
                setSleep(0.1)
        End Select
    End Sub

    ''' <summary>
    ''' Normalises line breaks, colours marker pairs and sets each line's hanging indent from its
    ''' label. lKind 3 also deletes the markers; lKind 5 or more skips the indent pass. Callers in
    ''' this class pass 1 or 2.
    ''' </summary>
    Public Sub formatContent(ByVal lKind As Integer, ByRef lContent1 As RichTextBox)
        If Len(lContent1.Text) = 0 Then Exit Sub
        Dim curP, curT, curF, tnext, curS As Integer
        Dim curCnt, MaxTot As Single
        Dim tmpStr, tmpStr1, tmpStr2 As String
        Dim kd As Integer = 0
        Dim curPosi, curLen As Integer
        Dim wLen As Integer
        tmpStr = lContent1.Text
        curPosi = lContent1.SelectionStart
        curLen = lContent1.SelectionLength
        ' Replacing Text drops all colouring, so the marker pass below must follow it.
        tmpStr = getReplace(tmpStr, sRtnMark, vbLf)
        tmpStr = getReplace(tmpStr, vbLf & vbLf, vbLf)
        lContent1.Text = tmpStr
        ' The appended carriage return is only in the scanned copy; it gives the last line an end
        ' character, so the line-end branch sets its indent too.
        tmpStr &= vbCr
        lContent1.SelectionStart = 1
        lContent1.SelectionLength = Len(lContent1.Text)
        MaxTot = lContent1.Font.Size * 1.3
        lContent1.ForeColor = defColor(0)
        lContent1.SelectionIndent = 0
        lContent1.SelectionHangingIndent = 0
        wLen = Len(lContent1.Text) + 1
        For curT = 1 To 4
            tnext = 0
            curF = 1
            Do While True
                ' Find returns -1 when the marker is absent, which is below tnext and ends the
                ' loop. The span length adds 2 for the closing marker's two characters.
                curF = lContent1.Find(defPre(curT), tnext, RichTextBoxFinds.None)
                If curF < tnext Then Exit Do
                curS = lContent1.Find(defPost(curT), curF + 1, RichTextBoxFinds.None)
                If curS <= curF Then Exit Do
                lContent1.SelectionStart = curF
                lContent1.SelectionLength = curS - curF + 2
                lContent1.SelectionColor = defColor(curT)
                If lKind = 3 Then
                    ' The closing marker is removed before the opening one, so curF still points
                    ' at the opening marker.
                    lContent1.SelectionStart = curS
                    lContent1.SelectionLength = 2
                    lContent1.SelectedText = ""
                    lContent1.SelectionStart = curF
                    lContent1.SelectionLength = 2
                    lContent1.SelectedText = ""
                End If
                tnext = curS + 2
            Loop
        Next
        If lKind < 5 Then
            tnext = 0
            curF = 0
            ' Scans tmpStr one line at a time, with tnext the 0-based start of the line. curT
            ' counts blanks before the first punctuation mark and curCnt the display width up to
            ' the current character. kd is 0 before any mark, 1 after a mark that did not qualify
            ' as a label, and 2 once a label has set the indent.
            Do
                curT = 0
                curCnt = 0
                kd = 0
                For curP = tnext To wLen
                    tmpStr2 = Mid(tmpStr, curP + 1, 1)
                    If tmpStr2 = "　" OrElse tmpStr2 = " " Then
                        If kd = 0 Then
                            curT = curT + 1
                            curCnt = curCnt + 1
                        End If
                    ElseIf tmpStr2 = vbCr OrElse tmpStr2 = vbLf Then
                        If kd < 2 Then
                            lContent1.SelectionStart = tnext
                            lContent1.SelectionHangingIndent = curT * MaxTot
                        End If
                        tnext = curP + 1
                        Exit For
                    ElseIf tmpStr2 = "、" OrElse tmpStr2 = "）" OrElse tmpStr2 = "." OrElse tmpStr2 = "‧" OrElse tmpStr2 = ")" OrElse tmpStr2 = ":" OrElse tmpStr2 = "：" OrElse tmpStr2 = "‧" Then
                        If (curCnt - curT) < 5 And kd = 0 Then
                            tmpStr1 = Mid(tmpStr, curP + 1, 1)
                            If tmpStr1 = "）" OrElse tmpStr1 = "：" OrElse tmpStr1 = "‧" Then
                                curCnt = curCnt + 1
                            ElseIf tmpStr1 = "." OrElse tmpStr1 = ":" OrElse tmpStr1 = ")" Then
                                curCnt = curCnt + 0.5
                            Else
                                curCnt = curCnt + 1
                            End If
                            lContent1.SelectionStart = tnext
                            lContent1.SelectionHangingIndent = curCnt * MaxTot
                            kd = 2
                        End If
                        If kd = 0 Then kd = 1
                    ElseIf (tmpStr2 >= "Ａ" AndAlso tmpStr2 <= "Ｚ") OrElse (tmpStr2 >= "ａ" AndAlso tmpStr2 <= "ｚ") OrElse (tmpStr2 >= "０" AndAlso tmpStr2 <= "９") OrElse tmpStr2 = "（" Then
                        curCnt = curCnt + 1
                    ElseIf (tmpStr2 >= "A" AndAlso tmpStr2 <= "Z") OrElse (tmpStr2 >= "a" AndAlso tmpStr2 <= "z") OrElse (tmpStr2 >= "0" AndAlso tmpStr2 <= "9") OrElse tmpStr2 = "(" Then
                        curCnt = curCnt + 0.5
                    Else
                        curCnt = curCnt + 1
                    End If
                Next
            Loop Until tnext + 1 >= wLen Or curP > wLen
            ' Restores a selection with length; with no selection the caret stays at the start of
            ' the last line indented.
            If curLen > 0 Then
                lContent1.SelectionStart = curPosi
                lContent1.SelectionLength = curLen
            End If
            lContent1.ForeColor = defColor(0)
        End If
    End Sub

    ''' <summary>
    ''' lKind is not used.
    ''' </summary>
    Public Sub copyContent(ByVal lKind As Integer, ByRef lContent1 As RichTextBox, ByVal lSou As String)
        copyContent(lContent1, lSou)
    End Sub

    ''' <summary>
    ''' Loads text into the box. It first resets numbering to "none" and clears rtnMark, so an
    ''' earlier 傳回 is not carried over. formatContent then rebuilds and recolours the text,
    ''' replacing the colouring done here.
    ''' </summary>
    Public Sub copyContent(ByRef lContent1 As RichTextBox, ByVal lSou As String)
        Dim tmpF, tmpS, tmpE, tmpSeq As Integer
        parKind.SelectedIndex = 0
        setParSeq()
        rtnMark = 0
        lContent1.Text = ""
        lContent1.ForeColor = defColor(0)
        lContent1.Text = lSou
        If Len(lSou) = 0 Then Exit Sub

        For tmpSeq = 1 To 4
            tmpS = 0
            tmpF = 1
            Do While True
                tmpF = lContent1.Find(defPre(tmpSeq), tmpS, RichTextBoxFinds.None)
                ' Unlike formatContent, a marker found exactly at the search start also ends the
                ' scan for that type.
                If tmpF <= tmpS Then Exit Do
                tmpE = lContent1.Find(defPost(tmpSeq), tmpF + 1, RichTextBoxFinds.None)
                If tmpE <= tmpF Then Exit Do
                lContent1.SelectionStart = tmpF
                lContent1.SelectionLength = tmpE - tmpF + 2
                lContent1.SelectionColor = defColor(tmpSeq)
                tmpS = tmpE + 2
            Loop
        Next
        lContent1.SelectionStart = 0
        formatContent(1, lContent1)
    End Sub

    Private Sub cmdRtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRtn.Click
        ' Hiding ends the ShowDialog in editContent, which reads rtnMark to decide whether to copy
        ' the text back.
        rtnMark = 1
        Me.Hide()
    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        rtnMark = 0
        Me.Hide()
    End Sub

    Private Sub parUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles parUp.Click
        movePar(1)
    End Sub

    Private Sub parDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles parDown.Click
        movePar(2)
    End Sub

    ''' <summary>
    ''' Inserts the listed label without a line break or indent, then steps the list forward within
    ''' its bounds.
    ''' </summary>
    Private Sub appendSeq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles appendSeq.Click
        content1.SelectedText = parSeq.Text
        If parSeq.SelectedIndex < parSeq.Items.Count - 1 Then
            parSeq.SelectedIndex += 1
        End If
        content1.Focus()
    End Sub

    Private Sub btnSize1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSize1.Click
        ' The font size drives MaxTot, so the view is reformatted to recompute every hanging
        ' indent.
        content1.Font = gDefFont1
        setView(1)
    End Sub

    Private Sub btnSize2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSize2.Click
        content1.Font = gDefFont2
        setView(1)
    End Sub

    Private Sub btnSize3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSize3.Click
        content1.Font = gDefFont3
        setView(1)
    End Sub

    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReFmt.Click
        setView(1)
    End Sub

    Private Sub parNumPrv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles parNumPrv.Click
        setNumValue(1)
    End Sub

    Private Sub parNumPost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles parNumPost.Click
        setNumValue(2)
    End Sub

    ''' <summary>
    ''' setMark1 wraps a code chosen through unitObj in the type-1 markers; it inserts only when
    ''' selectItem returns a positive value and the chosen text is not empty. setMark2 and setMark3
    ''' wrap the current selection in the type-2 or type-3 markers, colouring the result with that
    ''' type's colour.
    ''' </summary>
    Private Sub setMark1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles setMark1.Click, setMark2.Click, setMark3.Click
        Dim curK As Integer
        Dim tmpStr, curStr As String
        Dim tmpI, tmpC As Integer
        Select Case CType(sender, Label).Name
            Case "setMark1" : curK = 1
            Case "setMark2" : curK = 2
            Case Else : curK = 3
        End Select
        tmpI = content1.SelectionStart
        tmpC = content1.SelectionLength
        If curK = 1 Then
            If unitObj.selectItem(1) > 0 Then
                curStr = unitObj.selItem(1).text
                If Len(curStr) > 0 Then
                    tmpStr = defPre(1) & Trim(curStr) & defPost(1)
                    content1.SelectedText = tmpStr
                    content1.SelectionStart = tmpI
                    content1.SelectionLength = Len(tmpStr)
                    content1.SelectionColor = defColor(1)
                End If
            End If
        Else
            If Len(content1.SelectedText) > 0 Then
                tmpStr = content1.SelectedText
                ' Existing markers of the same type inside the selection are stripped first, so
                ' clicking again does not nest them.
                tmpStr = getReplace(tmpStr, defPre(curK), "")
                tmpStr = getReplace(tmpStr, defPost(curK), "")
                tmpStr = defPre(curK) & tmpStr & defPost(curK)
                content1.SelectedText = tmpStr
                content1.SelectionStart = tmpI
                content1.SelectionLength = Len(tmpStr)
                content1.SelectionColor = defColor(curK)
            End If
        End If
    End Sub

    ''' <summary>
    ''' ReDim without Preserve clears curData, curExist and orgData to slots 0 to 3, so the previous
    ''' snapshot is lost too; the attachment list is emptied to count 0.
    ''' </summary>
    Public Sub contentInit()
        Dim i As Integer
        ReDim curData(3)
        ReDim curExist(3)
        ReDim orgData(3)
        ReDim subText(1)
        ReDim subFile(1)
        subList = ""
        subMax = 0
        For i = 1 To conMax
            curData(i) = ""
            curExist(i) = 0
        Next
    End Sub

    ''' <summary>
    ''' Takes the baseline that contentWrite compares against. It must run after each read and after
    ''' each write, or unchanged items would be written again.
    ''' </summary>
    Public Sub contentCopy()
        Dim i As Integer
        subOrgMax = subMax
        ReDim subOrgText(subMax)
        ReDim subOrgFile(subMax)
        For i = 1 To conMax
            orgData(i) = curData(i)
        Next
        For i = 1 To subMax
            subOrgText(i) = subText(i)
            subOrgFile(i) = subFile(i)
        Next

    End Sub

    ''' <summary>
    ''' Returns the trimmed content of every aam02 row of one type for the key, joined in type_seq
    ''' order; it returns an empty string when the table cannot be opened. It also calls
    ''' contentInit, which clears the cached items and their snapshot.
    ''' </summary>
    Public Function readDataItem(ByVal lType As Integer, ByVal lTerm As Integer, ByVal lSession As Integer, ByVal lSrl As Integer, ByVal lSeq As Integer, ByVal lUnit_id As String) As String
        Dim tmpStr, tmpStr1 As String
        Dim objTable As DataTable
        Dim objR As DataRow
        Dim rtnStr As String = ""
        contentInit()
        tmpStr1 = "  term=" & setFormat(lTerm, "0") & " and session1=" & setFormat(lSession, "0") & _
        " and seq=" & setFormat(lSeq, "0") & " and srl=" & setFormat(lSrl, "0") & " and unit_id='" & Format(Replace(lUnit_id, "'", "''")) & "' "
        tmpStr = "select * from aam02 where " & tmpStr1 & " and type=" & Format(lType, "0") & " order by type,type_seq"
        If tableOpen(1, 66, tmpStr, "aam02") Then
            gTableOpen = 1
            objTable = tableGetSource(66)
            For Each objR In objTable.Rows
                rtnStr = rtnStr & Trim(objR.Item("content"))
            Next

        End If
        Return rtnStr
    End Function

    ''' <summary>
    ''' Loads text items of types 0 to conMax and, when lKind is 0, attachments stored as types
    ''' above 50. It then snapshots the result with contentCopy.
    ''' </summary>
    Public Sub readData(ByVal lKind As Integer, ByVal lTerm As Integer, ByVal lSession As Integer, ByVal lSrl As Integer, ByVal lSeq As Integer, ByVal lUnit_id As String)
        Dim tmpStr, tmpStr1 As String
        Dim objTable As DataTable
        Dim objR As DataRow
        Dim fName As String
        Dim curT As Integer
        contentInit()
        tmpStr1 = "  term=" & setFormat(lTerm, "0") & " and session1=" & setFormat(lSession, "0") & _
        " and seq=" & setFormat(lSeq, "0") & " and srl=" & setFormat(lSrl, "0") & " and unit_id='" & Format(Replace(lUnit_id, "'", "''")) & "' "
        tmpStr = "select * from aam02 where " & tmpStr1
        If lKind = 0 Then
            tmpStr = tmpStr & " and (type<=" & Format(conMax, "0") & " or type>50) "
        Else
            tmpStr = tmpStr & " and (type<=" & Format(conMax, "0") & " ) "
        End If
        tmpStr = tmpStr & " order by type,type_seq"
        Call tableOpen(1, 66, tmpStr, "aam02")
        gTableOpen = 1
        objTable = tableGetSource(66)
        For Each objR In objTable.Rows
            curT = objR.Item("type")
            Select Case curT
                ' Rows of one type are appended in type_seq order, so content split over several
                ' rows is rejoined; type 0 goes to slot 0, which the write loop never reads.
                Case 0 To 3
                    curData(curT) &= Trim(objR("content"))
                    curExist(curT) = 1
                Case Else
                    fName = ""
                    If Not IsDBNull(objR.Item("fname")) Then fName = Trim(objR("fname"))
                    ' Only the file name is kept from the stored fname, so the file is written
                    ' into the work folder. A blank name gets a random name ending in ".rtf".
                    fName = System.IO.Path.GetFileName(fName)
                    If Len(Trim(fName)) = 0 Then fName = getRandom(1) & ".rtf"
                    ' The slot comes from the type, so type 51 is attachment 1. Rows arrive
                    ' ordered by type, and each ReDim Preserve grows the arrays to the current
                    ' slot.
                    subMax = curT - 50
                    ReDim Preserve subFile(subMax)
                    ReDim Preserve subText(subMax)
                    subList &= "、" & fName
                    fName = getWorkPath() & fName
                    subFile(subMax) = fName
                    subText(subMax) = objR.Item("content")
                    ' The base64 content is decoded into the work-folder file so that the
                    ' attachment form can open it.
                    base64ToFile(subText(subMax), fName)
            End Select
        Next
        If Len(subList) > 0 Then
            subList = Mid(subList, 2)
        End If
        contentCopy()
    End Sub

    ''' <summary>
    ''' Adds attachments matched by organ_id rather than unit_id, across every unit. A file whose
    ''' work-folder path is already listed overwrites that entry; new names are appended. It calls
    ''' neither contentInit nor contentCopy, so entries added here are not in the snapshot that
    ''' contentWrite compares against.
    ''' </summary>
    Public Sub readDataSub(ByVal lKind As Integer, ByVal lTerm As Integer, ByVal lSession As Integer, ByVal lSrl As Integer, ByVal lSeq As Integer, ByVal lUnit_id As String)
        Dim tmpStr, tmpStr1 As String
        Dim objTable As DataTable
        Dim objR As DataRow
        Dim fName, fName1 As String
        Dim curT As Integer
        Dim i, curE As Integer
        tmpStr1 = "  term=" & setFormat(lTerm, "0") & " and session1=" & setFormat(lSession, "0") & _
        " and seq=" & setFormat(lSeq, "0") & " and srl=" & setFormat(lSrl, "0") & " and organ_id='" & Format(Replace(lUnit_id, "'", "''")) & "' "
        tmpStr = "select * from aam02 where " & tmpStr1
        tmpStr = tmpStr & " and (  type>50) "
        tmpStr = tmpStr & " order by unit_id, type,type_seq"
        Call tableOpen(1, 66, tmpStr, "aam02")
        gTableOpen = 1
        objTable = tableGetSource(66)
        For Each objR In objTable.Rows
            curT = objR.Item("type")
            fName = ""
            If Not IsDBNull(objR.Item("fname")) Then fName = Trim(objR("fname"))
            fName = System.IO.Path.GetFileName(fName)
            If Len(Trim(fName)) = 0 Then fName = getRandom(1) & ".rtf"
            fName1 = fName
            fName = getWorkPath() & fName
            curE = 0
            For i = 1 To subMax
                If fName = subFile(i) Then
                    curE = i
                    Exit For
                End If
            Next
            If curE = 0 Then
                subMax += 1
                ReDim Preserve subFile(subMax)
                ReDim Preserve subText(subMax)
                curE = subMax
                subList &= "、" & fName1
            End If
            subFile(curE) = fName
            subText(curE) = objR.Item("content")
            base64ToFile(subText(curE), fName)
        Next
        If Len(subList) > 0 Then
            subList = Mid(subList, 2)
        End If

    End Sub

    Public Sub contentSetItem(ByVal lIdx As Integer, ByVal lContent As RichTextBox)
        curData(lIdx) = lContent.Text
    End Sub

    Public Sub contentSetItem(ByVal lIdx As Integer, ByVal lContent As String)
        curData(lIdx) = lContent
    End Sub

    ''' <summary>
    ''' Writes changed text items and, when lKind is 0, synchronises the attachment rows, then makes
    ''' the written state the new snapshot. readData should have run first, so that curExist and the
    ''' subOrg arrays describe the stored rows.
    ''' </summary>
    Public Sub contentWrite(ByVal lKind As Integer, ByVal lTerm As Integer, ByVal lSession As Integer, ByVal lSrl As Integer, ByVal lSeq As Integer, ByVal lUnit_id As String, ByVal lOrgan_id As String)
        Dim tmpStr1, tmpSql As String
        Dim objTable As DataTable
        Dim objR As DataRow
        Dim curT, tmpi, curM As Integer
        tmpStr1 = "  term=" & setFormat(lTerm, "0") & " and session1=" & setFormat(lSession, "0") & _
        " and seq=" & setFormat(lSeq, "0") & " and srl=" & setFormat(lSrl, "0") & " and unit_id='" & Format(Replace(lUnit_id, "'", "''")) & "' "
        If gTableOpen = 0 Then
            ' This query selects nothing useful; it only gives slot 66 the table's columns, so
            ' NewRow below builds a row of the right shape.
            Call tableOpen(1, 66, "select * from aam02 where term=0 and session1=0 and seq=0", "aam02")
            gTableOpen = 1
        End If
        objTable = tableGetSource(66)
        If lTerm <= 7 Then
            tableDelete(66, tmpStr1 & " and type between 10 and 19 ")
        End If
        For curT = 1 To conMax
            If Len(curData(curT)) > 0 Then
                ' Ordinal comparison counts any change in case or width as a change, which Option
                ' Compare Text would otherwise ignore.
                If String.CompareOrdinal(orgData(curT), curData(curT)) <> 0 Then
                    objR = objTable.NewRow
                    objR("term") = lTerm
                    objR("session1") = lSession
                    objR("seq") = lSeq
                    objR("srl") = lSrl
                    objR("unit_id") = lUnit_id
                    objR("organ_id") = lOrgan_id
                    objR("type") = curT
                    objR("type_seq") = 1
                    objR("content") = curData(curT)
                    objR("post_mk") = 0
                    objR("fname") = ""
                    objR("user_id") = sUserid
                    objR("trans_date") = sDate
                    If curExist(curT) > 0 Then
                        tableUpdate(66, objR, tmpStr1 & " and type=" & Format(curT, ""))
                    Else
                        tableInsert(66, objR)
                    End If
                    curExist(curT) = 1
                End If
            Else
                ' An emptied item removes its stored row; curExist is cleared so that a later
                ' non-empty value is inserted again.
                If curExist(curT) > 0 Then
                    tableDelete(66, tmpStr1 & " and type=" & Format(curT, ""))
                    curExist(curT) = 0
                End If
            End If
        Next

        If lKind = 0 Then
            ' subText is rebuilt from the files on disk, so an attachment edited outside the
            ' program counts as changed. A listed file that no longer exists keeps Nothing here.
            ReDim subText(subMax)
            For curT = 1 To subMax
                If subFile(curT) Is Nothing Then subFile(curT) = ""
                If Len(subFile(curT)) > 0 And Len(Dir(subFile(curT))) > 0 Then
                    subText(curT) = fileToBase64(subFile(curT))
                End If
            Next
            ' Each original attachment whose path and content are not both found in the current
            ' list has its row deleted under its old type, 50 + its old slot.
            For curT = 1 To subOrgMax
                If subOrgFile(curT) Is Nothing Then subOrgFile(curT) = ""
                If Len(subOrgFile(curT)) > 0 Then
                    tmpi = 0
                    For curM = 1 To subMax
                        If subOrgFile(curT) = subFile(curM) And subOrgText(curT) = subText(curM) Then
                            tmpi = curM
                        End If
                    Next
                    If tmpi = 0 And Len(subOrgFile(curT)) > 0 Then
                        tableDelete(66, tmpStr1 & " and type=" & Format(50 + curT, "0"))
                    End If
                End If
            Next
            ' Attachments are renumbered in two steps to avoid type collisions. An unchanged
            ' attachment that moved slots goes from 50 + old slot to 150 + new slot, and a new one
            ' is inserted at 150 + slot. The final update subtracts 100, so when slots 1 and 2
            ' swap, rows 52 and 51 become 151 and 152, then 51 and 52. Unchanged ones at the same
            ' slot are left as they are.
            For curT = 1 To subMax
                tmpi = 0
                If Len(subFile(curT)) > 0 And Len(Dir(subFile(curT))) > 0 Then
                    tmpi = 0
                    For curM = 1 To subOrgMax
                        If subOrgFile(curM) = subFile(curT) And subOrgText(curM) = subText(curT) Then
                            tmpi = 1
                            If curT <> curM Then
                                tmpSql = "update aam02 set type=" & Format(curT + 150, "") & _
                                " where " & tmpStr1 & " and type=" & Format(50 + curM, "")
                                executeSql(1, tmpSql)
                            End If
                        End If
                    Next
                    If tmpi = 0 Then
                        objR = objTable.NewRow
                        objR("term") = lTerm
                        objR("session1") = lSession
                        objR("seq") = lSeq
                        objR("srl") = lSrl
                        objR("unit_id") = lUnit_id
                        objR("organ_id") = lOrgan_id
                        objR("type") = curT + 150
                        ' type_seq stores the file kind from getfileKind, and fname the bare file
                        ' name that Dir returns.
                        objR("type_seq") = getfileKind(subFile(curT))
                        objR("content") = subText(curT)
                        objR("fname") = Dir(subFile(curT))
                        objR("post_mk") = 0
                        objR("user_id") = sUserid
                        objR("trans_date") = sDate
                        tableInsert(66, objR)
                    End If
                End If
            Next
            tmpSql = "update aam02 set type=type-100 where " & tmpStr1 & " and type>=150 "
            executeSql(1, tmpSql)
        End If
        contentCopy()
    End Sub

    ''' <summary>
    ''' Must be called before the row's key fields are edited, because updateComKey finds rows by
    ''' the key saved here.
    ''' </summary>
    Public Sub setComKey(ByVal lKind As Integer, ByVal lRow As DataRow)
        gOrgTerm = lRow.Item("term")
        gOrgSession = lRow.Item("session1")
        gOrgSrl = lRow.Item("srl")
        gOrgSeq = lRow.Item("seq")
        gOrgUnit_Id = Trim(lRow.Item("unit_id"))
    End Sub

    ''' <summary>
    ''' When any key field differs from the saved key, the key is rewritten in every listed table
    ''' where the old key matches.
    ''' </summary>
    Public Sub updateComKey(ByVal lKind As Integer, ByVal lRow As DataRow)
        Dim tmpStr, tmpSet, tmpSql As String
        If gOrgTerm <> lRow.Item("term") Or _
            gOrgSession <> lRow.Item("session1") Or _
            gOrgSrl <> lRow.Item("srl") Or _
            gOrgSeq <> lRow.Item("seq") Or _
            gOrgUnit_Id <> Trim(lRow.Item("unit_id")) Then
            tmpStr = " where term=" & Format(gOrgTerm, "0")
            tmpStr &= " and session1=" & Format(gOrgSession, "0")
            tmpStr &= " and srl=" & Format(gOrgSrl, "0")
            tmpStr &= " and seq=" & Format(gOrgSeq, "0")
            tmpStr &= " and unit_id='" & Replace(gOrgUnit_Id, "'", "''") & "' "
            tmpSet = " set term=" & Format(lRow.Item("term"), "0")
            tmpSet &= ",session1=" & Format(lRow.Item("session1"), "0")
            tmpSet &= ",srl=" & Format(lRow.Item("srl"), "0")
            tmpSet &= ",seq=" & Format(lRow.Item("seq"), "0")
            tmpSet &= ",unit_id='" & Replace(Trim(lRow.Item("unit_id")), "'", "''") & "' "
            tmpSql = "update aam02 " & tmpSet & tmpStr
            executeSql(1, "update aam01 " & tmpSet & tmpStr)
            executeSql(1, "update aam02 " & tmpSet & tmpStr)
            executeSql(1, "update aam03 " & tmpSet & tmpStr)
            executeSql(1, "update aam10 " & tmpSet & tmpStr)
            executeSql(1, "update aam11 " & tmpSet & tmpStr)
            executeSql(1, "update aam12 " & tmpSet & tmpStr)
            executeSql(1, "update aam13 " & tmpSet & tmpStr)
            ' aam09 is matched without unit_id, so it is updated only when one of the four numeric
            ' key fields changed.
            If gOrgTerm <> lRow.Item("term") Or _
                gOrgSession <> lRow.Item("session1") Or _
                gOrgSrl <> lRow.Item("srl") Or _
                gOrgSeq <> lRow.Item("seq") Then
                tmpStr = " where term=" & Format(gOrgTerm, "0")
                tmpStr &= " and session1=" & Format(gOrgSession, "0")
                tmpStr &= " and srl=" & Format(gOrgSrl, "0")
                tmpStr &= " and seq=" & Format(gOrgSeq, "0")
                tmpSet = " set term=" & Format(lRow.Item("term"), "0")
                tmpSet &= ",session1=" & Format(lRow.Item("session1"), "0")
                tmpSet &= ",srl=" & Format(lRow.Item("srl"), "0")
                tmpSet &= ",seq=" & Format(lRow.Item("seq"), "0")
                executeSql(1, "update aam09 " & tmpSet & tmpStr)
            End If
        End If

    End Sub

    ''' <summary>
    ''' A negative return from the attachment form leaves the list as it was. Otherwise the form's
    ''' count becomes subMax and subList is rebuilt from the file names; Dir yields an empty entry
    ''' for a file that is missing.
    ''' </summary>
    Public Function attachShow(ByVal lKind As Integer) As String
        Dim i, tmpI As Integer
        tmpI = gAttachForm.attachShow(lKind, subFile)
        If tmpI >= 0 Then
            subMax = tmpI
            subList = ""
            ' Preserve keeps the content of the remaining slots; contentWrite reloads it from the
            ' files before it compares.
            ReDim Preserve subText(subMax)
            For i = 1 To subMax
                subList &= "、" & Dir(subFile(i))
            Next
            If Len(subList) > 0 Then
                subList = Mid(subList, 2)
            End If
        End If
        Return subList
    End Function

    ''' <summary>
    ''' lKind is not used; the view is always reformatted in mode 2, which keeps the markers and
    ''' sets the indents.
    ''' </summary>
    Public Sub setView(ByVal lKind As Integer)
        formatContent(2, content1)
    End Sub

    Private Sub content1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles content1.TextChanged

    End Sub
    ''' <summary> 段落編號: 1 上一個, 2 下一個 </summary>
    Public Sub setNumValue(ByVal lKind As Integer)
        ' The index never moves past either end of the list.
        If lKind = 1 AndAlso parSeq.SelectedIndex > 0 Then parSeq.SelectedIndex -= 1
        If lKind = 2 AndAlso parSeq.SelectedIndex < parSeq.Items.Count - 1 Then parSeq.SelectedIndex += 1
    End Sub

    ''' <summary> 游標所在段落: 1 上移, 2 下移 </summary>
    Public Sub movePar(ByVal lKind As Integer)
        ' Swaps the caret's line with the one above (1) or below (2), does nothing at the first or
        ' last line, places the caret at the moved line's new start, and reformats. Assigning
        ' Lines drops colouring, which formatContent restores.
        Dim lLines As New List(Of String)(content1.Lines)
        Dim lIdx As Integer = content1.GetLineFromCharIndex(content1.SelectionStart)
        Dim lTo As Integer = If(lKind = 1, lIdx - 1, lIdx + 1)
        If lTo < 0 OrElse lTo >= lLines.Count OrElse lIdx >= lLines.Count Then Exit Sub
        Dim lTmp As String = lLines(lIdx)
        lLines(lIdx) = lLines(lTo) : lLines(lTo) = lTmp
        content1.Lines = lLines.ToArray
        content1.SelectionStart = content1.GetFirstCharIndexFromLine(lTo)
        formatContent(2, content1)
    End Sub

    ''' <summary> 附件種類: 1 文件, 2 試算表, 3 pdf, 4 圖片, 9 其他 </summary>
    Public Function getfileKind(ByVal lFile As String) As Integer
        ' The extension is lowercased and Nothing becomes an empty string; a missing or unlisted
        ' extension returns 9.
        Select Case LCase(IO.Path.GetExtension(lFile & ""))
            Case ".doc", ".docx", ".odt", ".txt", ".rtf"
                Return 1
            Case ".xls", ".xlsx", ".ods", ".csv"
                Return 2
            Case ".pdf"
                Return 3
            Case ".jpg", ".jpeg", ".png", ".gif", ".bmp"
                Return 4
        End Select
        Return 9
    End Function

    ''' <summary> 重新編號: 各層段落依序套用 parNum 的編號 </summary>
    Private Sub cmdReNum_Click(sender As Object, e As EventArgs)
        ' Each line whose text, after leading half- and full-width spaces, starts with a parNum
        ' label gets the next number of that level, with its indent and the rest of the line kept.
        ' A counter restarts whenever a higher level appears: "一、", "（三）", "二、", "（五）" become
        ' "一、", "（一）", "二、", "（一）". A count above 25 reuses the 25th label.
        Dim lLines() As String = content1.Lines, lSeq(8) As Integer
        For i = 0 To lLines.Length - 1
            For lvl = 0 To 7
                For k = 1 To 25
                    If Len(parNum(lvl, k)) > 0 AndAlso lLines(i).TrimStart(" "c, "　"c).StartsWith(parNum(lvl, k)) Then
                        Dim lPre As String = lLines(i).Substring(0, lLines(i).Length - lLines(i).TrimStart(" "c, "　"c).Length)
                        lSeq(lvl) += 1
                        For j = lvl + 1 To 7 : lSeq(j) = 0 : Next
                        lLines(i) = lPre & parNum(lvl, Math.Min(lSeq(lvl), 25)) & lLines(i).TrimStart(" "c, "　"c).Substring(Len(parNum(lvl, k)))
                        ' Only the first matching level and label is replaced, and the search goes
                        ' on with the next line.
                        GoTo nextLine
                    End If
                Next
            Next
nextLine:
        Next
        content1.Lines = lLines
        formatContent(2, content1)
    End Sub
End Class
