Imports System.Reflection
Imports System.Windows.Forms

<Assembly: Watchdog>

' 測試監視: 一個測試過了 90 秒仍未結束 (多半停在沒有人關的對話視窗), 每 10 秒把最上層的視窗寫到標準錯誤輸出後關閉, 那個測試算失敗, 其餘測試照常執行.
' 計時器在測試的執行緒上, 對話視窗等候時照常觸發.
<AttributeUsage(AttributeTargets.Assembly)>
Public Class WatchdogAttribute
    Inherits Xunit.Sdk.BeforeAfterTestAttribute

    Private Shared sTest As String, sStart As Date, sClosed As String, sTimer As Timer

    Public Overrides Sub Before(lMethod As MethodInfo)
        sStart = Now : sClosed = "" : sTest = lMethod.DeclaringType.Name & "." & lMethod.Name
        If sTimer Is Nothing Then
            sTimer = New Timer With {.Interval = 10000}
            AddHandler sTimer.Tick, AddressOf Check
            sTimer.Start()
        End If
    End Sub

    Public Overrides Sub After(lMethod As MethodInfo)
        sTest = Nothing
        If sClosed <> "" Then Throw New TimeoutException("watchdog closed: " & sClosed)
    End Sub

    Private Shared Sub Check(sender As Object, e As EventArgs)
        If sTest Is Nothing OrElse (Now - sStart).TotalSeconds < 90 Then Return
        Dim lForm As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
        If lForm Is Nothing Then Return
        Dim lText As FieldInfo = lForm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        sClosed &= lForm.GetType.FullName & " """ & lForm.Text & """ " & If(lText Is Nothing, "", CStr(lText.GetValue(lForm))) & "; "
        Console.Error.WriteLine("watchdog: " & sTest & " still runs after 90 s: " & sClosed)
        lForm.Close()
    End Sub
End Class
