Option Compare Text
''' <summary>
''' 代碼清單: 依類別取得代碼及名稱, 填入下拉選單。
''' 類別 24 為機關 (stc01), 30 為使用者 (std10), 其他類別取自代碼表 stc09 (codetype=類別)。
''' 每一筆代碼的欄位: 0 代碼, 1 名稱, 2 說明。
''' </summary>
Public Class comCode
    Public Enum cstMode
        fldRangeF = 200000000   '代碼欄位的欄位代號範圍
        fldRangeT = 299999999
    End Enum

    ''' <summary> 一組代碼: value(欄, 列) </summary>
    Public Class codeCls
        ''' <summary>
        ''' Column is the first index and row the second. Until reNew runs there is room for six
        ''' columns and one row.
        ''' </summary>
        Dim gValue(5, 0) As String
        Public count As Integer
        Public Sub reNew(lCols As Integer)
            ' Keeps at least six columns (upper bound 5) and 21 rows, and drops any old contents.
            ReDim gValue(Math.Max(lCols, 5), 20)
            count = 0
        End Sub
        Public Sub addItem(lKind As Integer, c0 As String, c1 As String, c2 As String, c3 As String, c4 As String, Optional c5 As String = "")
            ' Grows once all rows are used. With count 21 the new upper row bound is 62. Every
            ' column of the filled rows is copied across.
            If count > UBound(gValue, 2) Then
                Dim lNew(UBound(gValue, 1), count * 2 + 20) As String
                For i = 0 To UBound(gValue, 1) : For j = 0 To count - 1 : lNew(i, j) = gValue(i, j) : Next : Next
                gValue = lNew
            End If
            gValue(0, count) = c0 : gValue(1, count) = c1 : gValue(2, count) = c2
            gValue(3, count) = c3 : gValue(4, count) = c4 : gValue(5, count) = c5
            count += 1
        End Sub
        Default Public Property value(lCol As Integer, lRow As Integer) As String
            Get
                ' Appending "" turns unset cells into "", so callers never get Nothing.
                Return gValue(lCol, lRow) & ""
            End Get
            Set(v As String)
                gValue(lCol, lRow) = v
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Indexed by code kind, shared by every caller, and filled on first use by getCodeObj.
    ''' </summary>
    Public Shared codeAry(140) As codeCls
    Public Shared codeAryMax As Integer = 100

    Public Shared Sub genCodeObj(lIdx As Integer)
        codeAry(lIdx) = New codeCls
        codeAry(lIdx).reNew(5)
    End Sub

    ''' <summary> 以 SQL 結果 (代碼, 名稱, 說明) 建立代碼組 </summary>
    Public Shared Sub genCodeAry(lIdx As Integer, lSql As String, ParamArray lParm() As Object)
        Dim lDt As DataTable, lRow As DataRow, lCol(5) As String
        If codeAry(lIdx) Is Nothing Then genCodeObj(lIdx)
        ' Called even right after genCodeObj, so reloading a kind replaces its rows instead of
        ' adding to them.
        codeAry(lIdx).reNew(5)
        lDt = comDB.tableOpenParm(1, lSql, lParm)
        For Each lRow In lDt.Rows
            For i = 0 To 5
                ' Columns the query does not return are filled with "", so every row always has
                ' six values.
                lCol(i) = If(i < lDt.Columns.Count, Trim(lRow(i) & ""), "")
            Next
            codeAry(lIdx).addItem(0, lCol(0), lCol(1), lCol(2), lCol(3), lCol(4), lCol(5))
        Next
    End Sub

    ''' <summary> 類別 lKind 的代碼組 (第一次使用時讀取) </summary>
    Public Shared Function getCodeObj(lKind As Integer) As codeCls
        ' An empty set is treated like a missing one, so a kind with no rows is queried again on
        ' every call.
        If codeAry(lKind) Is Nothing OrElse codeAry(lKind).count = 0 Then
            Select Case lKind
                Case 24
                    genCodeAry(lKind, "select orgid,chiname,ipmail from stc01 order by orgid")
                Case 30
                    genCodeAry(lKind, "select userid,username,email from " & gd10 & " where status=0 order by userid")
                Case Else
                    genCodeAry(lKind, "select codemk,chiname,descs from stc09 where codetype=@p0 order by codemk", lKind)
            End Select
        End If
        Return codeAry(lKind)
    End Function

    ''' <summary> 下拉選單項目 "代碼-名稱" </summary>
    Public Shared Function genCodeAry(lKind As Integer) As Object()
        Dim lObj As codeCls = getCodeObj(lKind), lItems As New List(Of Object)
        For j = 0 To lObj.count - 1
            lItems.Add(lObj.value(0, j) & "-" & lObj.value(1, j))
        Next
        Return lItems.ToArray
    End Function

    Public Shared Sub setCombo(lKind As Integer, lCombo As System.Windows.Forms.ComboBox)
        ' Keeps the current text after the items are refilled.
        setCombo(lKind, lCombo, lCombo.Text)
    End Sub
    Public Shared Sub setCombo(lKind As Integer, lCombo As System.Windows.Forms.ComboBox, lText As String)
        lCombo.Items.Clear()
        lCombo.Items.AddRange(genCodeAry(lKind))
        lCombo.Text = lText
    End Sub
    Public Shared Sub setCombo(lCombo As System.Windows.Forms.ComboBox, lColumn As DataGridViewComboBoxColumn)
        lColumn.Items.Clear()
        For Each lItem As Object In lCombo.Items
            lColumn.Items.Add(lItem)
        Next
    End Sub

    ''' <summary> 選單中代碼為 lCode 的項目 </summary>
    Public Shared Function getCombo(lKind As Integer, lCombo As System.Windows.Forms.ComboBox, lCode As String) As String
        For Each lItem As Object In lCombo.Items
            ' Compares only the text before the first "-". "A01-Name" matches code "A01". With no
            ' match, lCode itself is returned.
            If Trim(Split(lItem & "", "-")(0)) = Trim(lCode) Then Return lItem
        Next
        Return lCode
    End Function

    ''' <summary>
    ''' 類別 lMod 中, 第 lPos1 欄等於 lVal 的代碼: lType 0 傳回 "代碼-名稱", 其他傳回第 lPos2 欄。
    ''' </summary>
    Public Shared Function getCodeName(lType As Integer, lMod As Integer, lVal As String) As String
        Return getCodeName(lType, lMod, lVal, 0, 1)
    End Function
    Public Shared Function getCodeName(lType As Integer, lMod As Integer, lVal As String, lPos1 As Integer, lPos2 As Integer) As String
        Dim lObj As codeCls = getCodeObj(lMod)
        lVal = Trim(lVal & "")
        ' For lType 0, input such as "A01-Name" is cut to "A01" before the search.
        If lType = 0 AndAlso InStr(lVal, "-") > 0 Then lVal = Trim(Split(lVal, "-")(0))
        For j = 0 To lObj.count - 1
            ' Option Compare Text makes this match ignore case. With no match, lType 0 returns the
            ' cut value and other types return "".
            If lObj.value(lPos1, j) = lVal Then
                If lType = 0 Then Return lObj.value(0, j) & "-" & lObj.value(1, j)
                Return lObj.value(lPos2, j)
            End If
        Next
        If lType = 0 Then Return lVal
        Return ""
    End Function
End Class
