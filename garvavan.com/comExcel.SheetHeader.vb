' Writes page header and footer text into a worksheet's page setup in apExcel, and pastes text
' into cells with optional placeholder substitution. setSheetHeaderXls builds an Excel font code
' and turns the last number in the supplied text into the &P page-number code. It then either
' replaces a mark in all six header and footer sections or appends to one chosen section. The
' mark-aware pastData substitutes the mark inside the data, or pastes the data and then writes
' replacement data where setBaseCell succeeds. Option Compare Text makes the mark searches and
' comparisons case-insensitive.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Math
Imports Spire.Xls
Imports Spire.Xls.Core
Imports MSExcel = Microsoft.Office.Interop.Excel

Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lType 1 replaces lMark in every section and lType 2 appends to one section; any other lType
    ''' only adjusts FirstPageNumber.
    ''' </summary>
    Public Sub setSheetHeaderXls(ByVal lType As Integer, ByVal lPageMode1 As Integer, ByVal lPageMode2 As Integer, ByVal lSheetName As String, ByVal lMark As String, ByVal lsouContent As String, ByVal lFontName As String, ByVal lFontSize As Integer, ByVal lFontBold As Integer)

        ' lPageMode1:  0--共用不同, 1--共用相同, 2--首頁不同(位置待定)
        ' lPageMode2:  0--置中, 1--靠左, 2--靠右
        Dim lPoint As Integer
        ' Errors such as an unknown sheet name are skipped line by line, so none reaches the
        ' caller.
        On Error Resume Next

        Dim lParam As String

        Dim lStr As String

        Dim lPageNumber As String
        Dim lSiteS As Integer
        Dim i As Integer
        Dim lPageObj As Object

        lParam = ""
        ' Builds an Excel font code: for example, name Arial, bold and size 12 give
        ' &"Arial,粗體"&12, and all-empty inputs give an empty code.
        If Len(lFontName) > 0 Then lParam = lParam & lFontName
        If lFontBold <> 0 Then lParam = lParam & ",粗體"

        If Len(lParam) > 0 Then lParam = "&" & Chr(34) & lParam & Chr(34)
        If lFontSize <> 0 Then lParam = lParam & "&" & Trim(Format(lFontSize, ""))

        lPageNumber = lsouContent

        ' An empty sheet name targets the active sheet.
        With If(Len(lSheetName) > 0, apExcel.Worksheets(lSheetName), apExcel.ActiveSheet)


            ' lPageMode1:  0--共用不同, 1--共用相同, 2--首頁不同(位置待定)
            ' lPageMode2:  0--置中, 1--靠左, 2--靠右
            lPageObj = .PageSetup
            If Len(lPageNumber) > 0 Then
                lSiteS = 0
                lSiteS = 0
                ' Scans from the end for the rightmost run of digits. For "Page 12 of", lSiteS
                ' becomes 6, the space at 4 stops the scan with lPoint 4, Val("12 of") gives 12,
                ' and the text becomes "Page &P of" with numbering starting at 12.
                For i = Len(lPageNumber) To 1 Step -1
                    Select Case Mid(lPageNumber, i, 1)

                        Case "0" To "9"

                            If lSiteS = 0 Then lSiteS = i
                        Case Else
                            If lSiteS > 0 Then
                                lPoint = i

                                Exit For
                            End If

                    End Select

                Next
                ' lPoint stays 0 when there are no digits, or when the digit run starts the text,
                ' as in "5", which becomes just "&P".
                If lPoint = 0 Then
                    lStr = ""
                    lSheetName = lPageNumber
                Else
                    lStr = Mid(lPageNumber, 1, lPoint)

                    lSheetName = Mid(lPageNumber, lPoint + 1)
                End If

                lPoint = Val(lSheetName)
                If lSiteS = 0 Then
                    lSheetName = lPageNumber
                Else
                    lSheetName = Mid(lPageNumber, lSiteS + 1)
                End If

                ' A missing or zero number leaves the text literal.
                If lPoint > 0 Then
                    lPageNumber = lStr & "&P" & lSheetName

                    ' Only seeds the start page when it isn't already positive, so an existing
                    ' start number is kept.
                    If lPageObj.FirstPageNumber <= 0 Then

                        lPageObj.FirstPageNumber = lPoint

                    End If

                End If

            End If

            Select Case lType

                Case 1

                    ' Each of the six sections goes through getReplace with the font code and page
                    ' text.
                    lPageObj.LeftHeader = getReplace(lPageObj.LeftHeader, lMark, lParam & lPageNumber)

                    lPageObj.CenterHeader = getReplace(lPageObj.CenterHeader, lMark, lParam & lPageNumber)

                    lPageObj.RightHeader = getReplace(lPageObj.RightHeader, lMark, lParam & lPageNumber)

                    lPageObj.LeftFooter = getReplace(lPageObj.LeftFooter, lMark, lParam & lPageNumber)

                    lPageObj.CenterFooter = getReplace(lPageObj.CenterFooter, lMark, lParam & lPageNumber)

                    lPageObj.RightFooter = getReplace(lPageObj.RightFooter, lMark, lParam & lPageNumber)

                Case 2

                    ' lPageMode1 0 or 1 writes to the header and any other value to the footer; an
                    ' lPageMode2 outside 0–2 writes nothing.
                    Select Case lPageMode1

                        Case 0, 1

                            Select Case lPageMode2
                                Case 0

                                    ' The InStr guard stops repeat calls from appending twice;
                                    ' empty text matches at position 1, so nothing is appended.
                                    If InStr(lPageObj.CenterHeader, lPageNumber) = 0 Then lPageObj.CenterHeader = Trim(lPageObj.CenterHeader) & lParam & lPageNumber
                                Case 1

                                    If InStr(lPageObj.LeftHeader, lPageNumber) = 0 Then lPageObj.LeftHeader = Trim(lPageObj.LeftHeader) & lParam & lPageNumber
                                Case 2

                                    If InStr(lPageObj.RightHeader, lPageNumber) = 0 Then lPageObj.RightHeader = Trim(lPageObj.RightHeader) & lParam & lPageNumber

                            End Select

                        Case Else

                            Select Case lPageMode2

                                Case 0

                                    If InStr(lPageObj.CenterFooter, lPageNumber) = 0 Then lPageObj.CenterFooter = Trim(lPageObj.CenterFooter) & lParam & lPageNumber

                                Case 1

                                    If InStr(lPageObj.LeftFooter, lPageNumber) = 0 Then lPageObj.LeftFooter = Trim(lPageObj.LeftFooter) & lParam & lPageNumber

                                Case 2

                                    If InStr(lPageObj.RightFooter, lPageNumber) = 0 Then lPageObj.RightFooter = Trim(lPageObj.RightFooter) & lParam & lPageNumber
                            End Select

                    End Select

            End Select

        End With
        ' Releases the page setup reference.
        lPageObj = Nothing
    End Sub

    ''' <summary>
    ''' Returns the result of the last paste it makes, or 0 if none is made.
    ''' </summary>
    Public Function pastData(ByVal lKind As Integer, ByVal lSheetNm As String, ByVal lCol As Integer, ByVal lRow As Integer, ByVal lData As String, ByVal lMark As String, ByVal lMarkData As String) As Integer
        pastData = 0
        If lMark.Length > 0 Then
            If InStr(1, lData, lMark, CompareMethod.Text) > 0 Then
                lData = getReplace(lData, lMark, lMarkData)
                ' Five arguments select the overload below, not this function.
                pastData = pastData(lKind, lSheetNm, lCol, lRow, lData)
            Else
                ' The result of this paste is discarded; only a paste of lMarkData after
                ' setBaseCell succeeds sets the return value.
                pastData(lKind, lSheetNm, lCol, lRow, lData)
                If setBaseCell(1, lSheetNm, lCol, lRow, lMark) Then
                    pastData = pastData(lKind, lSheetNm, lCol, lRow, lMarkData)
                End If
            End If
            ' For this mark, every sheet of apExcel2 is also searched, and the result comes from
            ' the last sheet where setBaseCell succeeds.
            If lMark = "#[6]#" Then
                For j1 As Integer = 0 To apExcel2.Worksheets.Count - 1
                    lSheetNm = apExcel2.Worksheets.Item(j1).Name
                    If setBaseCell(1, lSheetNm, lCol, lRow, lMark) Then
                        pastData = pastData(lKind, lSheetNm, lCol, lRow, lMarkData)
                    End If
                Next
            End If
        Else
            ' Without a mark, the data is pasted unchanged.
            pastData = pastData(lKind, lSheetNm, lCol, lRow, lData)
        End If
    End Function

    ''' <summary>
    ''' Passes the same column and row twice to the seven-argument overload.
    ''' </summary>
    Public Function pastData(ByVal lKind As Integer, ByVal lSheetNm As String, ByRef lCol As Integer, ByRef lRow As Integer, ByRef lData As String) As Integer
        pastData = pastData(lKind, lSheetNm, lCol, lRow, lCol, lRow, lData)
    End Function

End Class
