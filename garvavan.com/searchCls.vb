Option Compare Text
''' <summary>
''' 關鍵字比對 (comDB.gDBWaf / gSQLWaf 使用): Build 載入字詞, match 傳回第一個出現的字詞,
''' search 傳回各字詞出現的起始位置 (1 起算, 由小到大)。比對不分大小寫。
''' </summary>
Public Class searchCls
    Dim gWords() As String = {}

    Public Sub Build(lWords() As String)
        gWords = lWords
    End Sub

    Public Function match(lSou As String) As String
        If String.IsNullOrEmpty(lSou) Then Return ""
        For Each lWord As String In gWords
            ' Words are tried in gWords order, so the result is the first listed word found, not
            ' the one that occurs earliest in lSou.
            If lSou.IndexOf(lWord, StringComparison.OrdinalIgnoreCase) >= 0 Then Return lWord
        Next
        Return ""
    End Function

    Public Function search(lSou As String) As Integer()
        ' The SortedSet keeps one entry per position even when several words start at the same
        ' place.
        Dim lPos As New SortedSet(Of Integer), lI As Integer
        If String.IsNullOrEmpty(lSou) Then Return New Integer() {}
        For Each lWord As String In gWords
            lI = lSou.IndexOf(lWord, StringComparison.OrdinalIgnoreCase)
            Do While lI >= 0
                lPos.Add(lI + 1)
                ' The next search starts one character past the last hit, so overlapping hits
                ' count: "aa" in "aaa" gives 1 and 2.
                lI = lSou.IndexOf(lWord, lI + 1, StringComparison.OrdinalIgnoreCase)
            Loop
        Next
        Return lPos.ToArray
    End Function
End Class
