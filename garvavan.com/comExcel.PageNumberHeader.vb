' Writes header and footer text onto one worksheet's PageSetup through the Excel interop object
' apExcel, with an optional font prefix and a page-number code. The first mode picks header,
' footer, or header text with the page number alone in the center footer. The second mode picks
' centered, left, right, or mirrored odd/even placement. The starting page number is tracked in
' xlsFirst and xlsFirstNm, so a call for another sheet in between sets it again. String
' comparisons here, including sheet names, ignore case.
Option Compare Text

Imports Microsoft.Office.Interop

Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The font prefix s uses Excel header codes: "Arial", bold and size 12 give
    ''' &amp;"Arial,粗體"&amp;12 followed by two spaces, because both the size step and the next line
    ''' append one. With no font settings, s stays empty.
    ''' </summary>
    Public Sub setSheetPageXls(ByVal lSheetName As String, ByVal lMode1 As Integer, ByVal lMode2 As Integer, ByVal lPage As Integer, ByVal lLeft As String, ByVal lRight As String, ByVal lFontName As String, ByVal lFontSize As Integer, ByVal lFontBold As Integer, ByVal lPrtpage As String)
        ' COM errors, such as an unknown sheet name, are skipped line by line, so a failing call
        ' leaves the page setup partly or wholly unchanged.
        On Error Resume Next
        Dim s As String = ""
        Dim rtn As Integer = lMode2
        If Len(lFontName) > 0 Then s = s & lFontName
        If lFontBold <> 0 Then s = s & ",粗體"
        If Len(s) > 0 Then s = "&""" & s & """"
        If lFontSize <> 0 Then s = s & "&" & Format(lFontSize, "") & " "
        If Len(s) > 0 Then s = s & " "
        ' An empty page argument falls back to &p, which Excel replaces with the current page
        ' number.
        If Len(lPrtpage) = 0 Then lPrtpage = "&p"
        Dim temppage As Object = apExcel.Sheets(lSheetName).PageSetup
        ' The starting page number is written only on the first call or when the sheet differs
        ' from the last one recorded, so repeated calls for the same sheet keep it.
        If xlsFirst = 0 OrElse xlsFirstNm <> lSheetName Then
            temppage.FirstPageNumber = lPage
            xlsFirstNm = lSheetName
            xlsFirst = 1
        End If
        Select Case lMode2
            ' Modes 4 and 5 mirror text between odd and even pages, so separate odd and even
            ' headers and footers are switched on.
            Case 4, 5
                temppage.OddAndEvenPagesHeaderFooter = True
                ' On the first sheet, the mirror side follows the parity of the starting page:
                ' mode 4 with FirstPageNumber 2 becomes 5, and mode 5 with 3 becomes 4.
                If apExcel.Sheets(1).name = lSheetName Then
                    Select Case lMode2
                        Case 4
                            If temppage.FirstPageNumber Mod 2 = 0 Then
                                rtn = 5
                            End If
                        Case 5
                            If temppage.FirstPageNumber Mod 2 = 1 Then
                                rtn = 4
                            End If
                    End Select
                End If
                ' Left and right headers on odd and even pages are cleared so that text from an
                ' earlier call does not remain on the opposite side; center headers and footers
                ' are left untouched.
                temppage.RightHeader = ""
                temppage.LeftHeader = ""
                temppage.EvenPage.LeftHeader.text = ""
                temppage.EvenPage.rightHeader.text = ""
        End Select

        Select Case lMode1
            Case 1 '置頭
                Select Case rtn
                    Case 0, 1  '雙頁
                        temppage.CenterHeader = s & lLeft & lPrtpage
                        temppage.EvenPage.CenterHeader.text = s & lLeft & lPrtpage
                    Case 2    '單頁
                        temppage.LeftHeader = s & lPrtpage & lLeft
                        temppage.EvenPage.LeftHeader.text = s & lPrtpage & lLeft
                    Case 3    '右邊
                        temppage.RightHeader = s & lRight & lPrtpage
                        temppage.EvenPage.rightHeader.text = s & lRight & lPrtpage
                    ' Odd pages get the left text and page on the right, and even pages get the
                    ' page and right text on the left; case 5 swaps these sides.
                    Case 4
                        temppage.RightHeader = s & lLeft & lPrtpage
                        temppage.EvenPage.LeftHeader.text = s & lPrtpage & lRight
                    Case 5
                        temppage.LeftHeader = s & lPrtpage & lRight
                        temppage.EvenPage.rightHeader.text = s & lLeft & lPrtpage
                End Select
            Case 2 '置尾
                Select Case rtn
                    Case 0, 1    '雙頁
                        temppage.CenterFooter = s & lLeft & lPrtpage
                        temppage.EvenPage.Centerfooter.text = s & lLeft & lPrtpage
                    Case 2    '單頁
                        temppage.LeftFooter = s & lPrtpage & lLeft
                        temppage.EvenPage.LeftFooter.text = s & lPrtpage & lLeft
                    Case 3    '右邊
                        temppage.RightFooter = s & lRight & lPrtpage
                        temppage.EvenPage.RightFooter.text = s & lRight & lPrtpage
                    Case 4
                        temppage.RightFooter = s & lLeft & lPrtpage
                        temppage.EvenPage.LeftFooter.text = s & lPrtpage & lRight
                    Case 5
                        temppage.LeftFooter = s & lPrtpage & lRight
                        temppage.EvenPage.RightFooter.text = s & lLeft & lPrtpage
                End Select
            ' Mode 3 puts the text without a page number in the header, and puts the page code
            ' alone in the center footer on odd and even pages.
            Case 3
                Select Case rtn
                    Case 0, 1
                        temppage.CenterHeader = s & lLeft
                        temppage.EvenPage.CenterHeader.text = s & lLeft
                    Case 2
                        temppage.LeftHeader = s & lLeft
                        temppage.EvenPage.LeftHeader.text = s & lLeft
                    Case 3
                        temppage.RightHeader = s & lRight
                        temppage.EvenPage.rightHeader.text = s & lRight
                    Case 4
                        temppage.RightHeader = s & lLeft
                        temppage.EvenPage.LeftHeader.text = s & lRight
                    Case 5
                        temppage.LeftHeader = s & lRight
                        temppage.EvenPage.rightHeader.text = s & lLeft
                End Select
                temppage.Centerfooter = s & lPrtpage
                temppage.EvenPage.Centerfooter.text = s & lPrtpage
        End Select
        ' Drops the reference to the PageSetup COM object.
        temppage = Nothing
    End Sub

    ''' <summary>
    ''' Forwards to the nine-argument form with an empty font name and zero size and bold.
    ''' </summary>
    Public Sub setSheetHeader(ByVal lType As Integer, ByVal lPageMode1 As Integer, ByVal lPageMode2 As Integer, ByVal lSheetName As String, ByVal lMark As String, ByVal lContent As String)
        setSheetHeader(lType, lPageMode1, lPageMode2, lSheetName, lMark, lContent, "", 0, 0)
    End Sub

    ''' <summary>
    ''' Builds the same font prefix as setSheetPageXls, except that no spaces follow the size code.
    ''' </summary>
    Public Sub setSheetHeaderSP(ByVal lType As Integer, ByVal lPageMode1 As Integer, ByVal lPageMode2 As Integer, ByVal lSheetName As String, ByVal lMark As String, ByVal lsouContent As String, ByVal lFontName As String, ByVal lFontSize As Integer, ByVal lFontBold As Integer)
        On Error Resume Next
        Dim s As String = ""
        If Len(lFontName) > 0 Then s = s & lFontName
        If lFontBold <> 0 Then s = s & ",粗體"
        If Len(s) > 0 Then s = "&""" & s & """"
        If lFontSize <> 0 Then s = s & "&" & Format(lFontSize, "")
    End Sub

End Class
