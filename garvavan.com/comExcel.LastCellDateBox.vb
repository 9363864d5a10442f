' Provides the last used row and column of apExcel2's first worksheet, a plain holder for cell
' style settings, and a left-aligned numBox variant that opens comDate's picker on click when
' enabled and reads its text as an integer.
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Security
Imports Spire.Xls
Imports Spire.Xls.Core
Imports garvavan.com.CustomSort
Imports Spire.Xls.Core.Spreadsheet
Partial Public Class comExcel
    Inherits System.Windows.Forms.Form

    Public Function getLastRow() As Integer
        ' Only worksheet 0 is read, so other sheets never affect the result.
        Return apExcel2.Worksheets(0).LastRow
    End Function

    Public Function getLastColumn() As Integer
        Return apExcel2.Worksheets(0).LastColumn
    End Function

    Public Class xlsCellType
        Public format As String
        Public fontname As String
        Public fontSize As Single
        Public fontBold As Integer
        Public fontItalic As Integer
        Public fontUnderline As Integer
        Public fontColor As Integer
        Public backColor As Integer
        Public mark As Integer(,)
        Public list As String
    End Class

End Class

Public Class dateBox
    Inherits numBox

    Public formatMk As String = ""

    Public Sub New()

        MyBase.New()
        Me.TextAlign = HorizontalAlignment.Left

    End Sub


    Private Sub dateBox_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        If Me.Enabled = True Then
            Call comDate.getDateForm(sender)
        End If
    End Sub

    Public Function value() As Integer
        ' The integer comes from common.getInt on the raw text; no date parsing happens here.
        value = common.getInt(Me.Text)
    End Function

End Class
