' 測試資料: 程式庫 (stv01) 中的程式, 啟動時把命令列寫入 TMPDIR/sd9000t.txt
Module Program
    Sub Main()
        System.IO.File.WriteAllText(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "sd9000t.txt"), Environment.CommandLine)
    End Sub
End Module
