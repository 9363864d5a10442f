' Saves the workbook held in apExcel2 to a file, and can center the printed sheets of the apExcel
' workbook. saveSPFile runs a formula pass chosen by sUnitMode and draws the queued borders. It
' then calls setXlsObj and setTopPos before saveSPFile2 writes the file, while saveSpireFile calls
' only saveSPFile2.
Option Compare Text

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Spire.Xls

Imports System

Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

    Public Sub saveSPFile(ByVal lFile As String, ByVal lVer As Integer)
        Dim I As Integer
        Dim F() As String

        If Len(lFile) = 0 Then
            Exit Sub
        End If

        ' From here on, a failing step is skipped and the following steps, including the save,
        ' still run.
        On Error Resume Next

        Select Case sUnitMode
            Case eUnit.draviria_w, eUnit.ZALRAVEX, eUnit.draviriass, eUnit.solar_sapphire, eUnit.solar_silicon, eUnit.components, eUnit.solar_ingot
                ' For these units, a positive gxlsFormula uses mode 1; otherwise mode 3, except
                ' draviria_w, which gets no formula pass.
                Select Case gxlsFormula
                    Case Is > 0
                        spFileForumla(apExcel2, 1)
                    Case Else
                        If sUnitMode <> eUnit.draviria_w Then
                            spFileForumla(apExcel2, 3)
                        End If
                End Select

            Case Else
                spFileForumla(apExcel2, 1)
        End Select


        For I = 0 To gXlsLineCnt - 1
            ' Each queued entry holds six comma-separated fields; the second is passed as text,
            ' the others as numbers through Val.
            F = Split(gXlsLineList(I), ",")
            setBorder(Val(F(0)), F(1), Val(F(2)), Val(F(3)), Val(F(4)), Val(F(5)))
        Next
        ' Clearing the count stops a later save from drawing these borders again.
        gXlsLineCnt = 0

        setXlsObj(apExcel2)

        Call setTopPos()
        saveSPFile2(apExcel2, lFile, lVer)
        Exit Sub


        sysStdMsg("E00", "SaveSpFile :" & Err.Description)
        Resume Next
    End Sub

    Public Sub setXlsCenter()
        Dim L As Integer

        If gDefXlsCenter <= 0 Then
            Exit Sub
        End If

        If IsNothing(apExcel.Application) Then
            Exit Sub
        End If

        ' Sheets are indexed from 1 up to Count.
        For L = 1 To apExcel.Application.Sheets.Count
            apExcel.Application.Sheets(L).PageSetup.CenterHorizontally = True
        Next
    End Sub

    Public Sub saveSpireFile(ByVal lFile As String, ByVal lVer As Integer)
        saveSPFile2(apExcel2, lFile, lVer)

    End Sub


End Class
