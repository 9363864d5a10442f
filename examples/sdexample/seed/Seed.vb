' 範例資料: 在 SQL Server 替代伺服器建立範例程式 (examples/sdexample) 所用的使用者、主目錄、程式庫
' 及各對話視窗讀取的資料, 並寫出登入畫面設定 statislist.xml (下載清單: 範例程式所需的程式庫檔)。
' 用法: seed.exe 埠 範例程式目錄 statislist.xml
Module Seed
    ''' <summary>
    ''' The current year is getNowDate divided by 10000. The figures are written for gYY - 1, the
    ''' year the example reads as sDateYY - 1, and the calendar for gYY.
    ''' </summary>
    Dim gYY As Integer

    ''' <summary>
    ''' The arguments are the server port, the folder holding the example's files and the path of
    ''' the XML to write; all three are read without checks.
    ''' </summary>
    Sub Main(lArgs() As String)
        Dim lDir As String = lArgs(1), lXml As New Text.StringBuilder
        ' Connection slot 1 points at the local server on the given port, and every exec below
        ' uses it.
        comDB.setDB(1, "Data Source=127.0.0.1," & lArgs(0) & ";Initial Catalog=garvavan;User ID=sa;Password=garvavan;Encrypt=false")
        gYY = Int(common.getNowDate() / 10000)

        ' 使用者及主目錄 (類型 80: 程式庫中的程式, 參數 job=)
        exec("delete from std10 where userid='demo'")
        ' The demo user belongs to A01 and starts at menu demo. pwd holds what getQxeEncode
        ' returns, and the counters and last-login fields start at 0.
        exec("insert into std10 (userid,username,pwd,adnm,orgid,email,status,updmk,startfunid,lmtdate,errcnt,lastlogindt,lastlogintime,lastip,cerkey,wrktext) values ('demo',@p0,@p1,'','A01','demo@mail.test',0,0,'demo',0,0,0,0,'','','')", "示範使用者", common.getQxeEncode(20, "Demo#2026"))
        ' Menu records end with ! and split their fields with |, and the first field is the entry
        ' type. This text opens with a type 10 entry, a type 70 entry and another type 10 entry.
        Dim lMenu As String = "10|sys|統計資料庫系統|||||||1||||!70|m2|範例程式|||||||2||||!10|q|範例程式|||||||0||||!"
        ' Each item is job|caption. The empty job gives a plain sdexample entry, and a job may
        ' carry further parameters, as print pjpg=1 does.
        For Each lItem As String In {"|表格", "print pjpg=1|報表輸出", "print prtcsv=1|報表輸出 CSV", "xls|表格輸出", "template|範本輸出", "xlsmain|範本維護",
                                     "chart|圖形", "kendo|圖形網頁", "search|定義查詢", "fldid|欄位選取", "date|日期選單", "selcode|機關選取",
                                     "content|內容編輯", "edit|文字編輯", "moveobj|版面框", "sd17000 ymf=" & Format(gYY - 1, "0") & "01 ymt=" & Format(gYY - 1, "0") & "12|檢核轉檔", "cer|憑證檢核", "help|操作說明", "info|系統資訊"}
            Dim lPart() As String = Split(lItem, "|")
            ' For print pjpg=1|報表輸出 this appends 80|sdexample job=print pjpg=1|報表輸出|||||||0||||!.
            ' With gYY 115, the sd17000 item carries ymf=11401 ymt=11412.
            lMenu &= "80|sdexample" & If(lPart(0) = "", "", " job=" & lPart(0)) & "|" & lPart(1) & "|||||||0||||!"
        Next
        ' A type 90 end entry closes the list.
        lMenu &= "90|end|結束|||||||0||||!"
        ' memo packs the menu under mark SSP, and replace removes the old demo row first, so
        ' reruns leave a single row.
        replace("std01", "funid='demo'", "insert into std01 (funid,content) values ('demo',@p0)", memo("SSP", lMenu))

        ' 程式庫: 範例程式及其所需檔案 (登入時依下載清單取得)
        exec("delete from stv01 where pgmid like 'sdexample%'")
        lXml.Append("<?xml version=""1.0"" encoding=""utf-8""?>").AppendLine().Append("<statislist>").AppendLine()
        ' The connection text keeps the $uid$ and $pwd$ placeholders, and uid and pwd follow in
        ' their own elements.
        lXml.Append("  <dbconfig><sys>統計資料庫系統</sys><mode>1</mode><con>Data Source=127.0.0.1,").Append(lArgs(0)).Append(";Initial Catalog=garvavan;User ID=$uid$;Password=$pwd$;Encrypt=false</con><subfile>garvavan</subfile><uid>sa</uid><pwd>garvavan</pwd></dbconfig>").AppendLine()
        ' Only .exe and .dll files, compared in lowercase, are stored; other files are skipped.
        For Each lFile As String In Directory.GetFiles(lDir)
            Dim lName As String = Path.GetFileName(lFile)
            Select Case LCase(Path.GetExtension(lName))
                Case ".exe", ".dll"
                    ' Deleting by name also clears stored files whose names do not start with
                    ' sdexample.
                    exec("delete from stv01 where pgmid=@p0", lName)
                    ' 新版號: 工作目錄中先前取得的檔案會換成這一版
                    exec("insert into stv01 (pgmid,ver,content1) values (@p0,@p1,@p2)", lName, Format(Now, "MMddHHmmss"), File.ReadAllBytes(lFile))
                    ' sdexample.exe is stored but left out of the download list, since type 80
                    ' menu entries fetch it when started. Every other stored file is listed.
                    If LCase(lName) <> "sdexample.exe" Then lXml.Append("  <download><pgmid>").Append(lName).Append("</pgmid></download>").AppendLine()
            End Select
        Next
        lXml.Append("</statislist>").AppendLine()
        ' The output file is overwritten on each run.
        File.WriteAllText(lArgs(2), lXml.ToString)

        ' 機關 (sdSelCode), 統計項目 (sdselFldid), 代碼 (comCode: 1 欄位種類, 6 報表類別, 7 性質, 9 資料性質, 28 圖形種類)
        exec("delete from stc01 where orgid in ('A01','A02','A03')")
        ' A01 is the demo user's organisation, which the content record below also uses.
        exec("insert into stc01 (orgid,chiname,ipmail,blgorg) values ('A01',@p0,'a01@mail.test',1),('A02',@p1,'a02@mail.test',2),('A03',@p2,'a03@mail.test',2)", "統計處", "經濟處", "社會處")
        exec("delete from stc07 where fldid in (200000001,200000002,200000003,300000001)")
        ' One parameterised insert serves all four items. @p3 and @p4 fill codetype1 and codenm1,
        ' @p5 fills the description, and the other columns are fixed.
        Dim lFld As String = "insert into stc07 (fldid,chiname,chiunit,attr,attr2,kinds,clsid,expressmk,autocompyy,autocode,chkfld,pointlen,codetype1,codetype2,codetype3,codetype4,codetype5,codenm1,codenm2,codenm3,codenm4,codenm5,relfldid,optexpress,fldformat,chkfrom,chkto,validyyf,validmmf,validyyt,validmmt,descs,transdate,reltext) values (@p0,@p1,@p2,1,0,1,1,0,0,0,0,0,@p3,0,0,0,0,@p4,'','','','','','','',0,0,0,0,0,0,@p5,0,'')"
        ' The first two items are classified by code type 300000001; the third has code type 0.
        exec(lFld, 200000001, "工業產值", "千元", 300000001, "行業別", "每月工業產值")
        exec(lFld, 200000002, "商業營業額", "千元", 300000001, "行業別", "每月商業營業額")
        exec(lFld, 200000003, "就業人數", "人", 0, "", "每月就業人數")
        ' 300000001 is an item here and also the codetype of the two class codes inserted into
        ' stc09.
        exec(lFld, 300000001, "行業別", "", 0, "", "行業分類")
        ' 進階檢核 (sd17000, chkfld 及 reltext): CT 檢核列 (模式|期數|來源|主來源|起值|迄值|說明; 模式 14: 大於起值為錯誤),
        ' CO 各列公式 (O), SO 來源 (S: 統計項 10 位, 分類對應 5 位 × 5, 條件)
        exec("update stc07 set chkfld=1, reltext=@p0 where fldid=200000003",
             memo("CT", "14|0|0|1|500|0|就業人數超過 500", "CO", memo("O", "S1"), "SO", memo("S", "200000003     0    0    0    0    0 and code1=0")))
        ' All the code types inserted below are cleared first.
        exec("delete from stc09 where codetype in (1,6,7,9,28,300000001)")
        For Each lCode As String In {"1|1|特定欄位", "1|2|統計項目", "1|3|複分類", "1|9|全部項目(含代碼名稱查詢)", "6|1|月報", "6|2|年報", "7|1|數值", "7|2|文字",
                                     "9|1|公務統計", "9|2|調查統計", "28|1|直條圖|10", "28|2|橫條圖|7", "28|3|折線圖|3", "28|4|圓形圖|17", "28|5|區域圖|13",
                                     "300000001|1|製造業", "300000001|2|服務業"}
            ' Appending | guarantees a fourth part: 1|1|特定欄位 gives an empty descs, and 28|1|直條圖|10
            ' gives descs 10.
            Dim lPart() As String = Split(lCode & "|", "|")
            ' The type and code are converted to integers, and the summary fields start empty or
            ' 0.
            exec("insert into stc09 (codetype,codemk,chiname,descs,summk,sumfrom,sumto,sumterm,sumterm2,procseq,showmk,trsdate) values (@p0,@p1,@p2,@p3,0,0,0,'','',0,0,0)", CInt(lPart(0)), CInt(lPart(1)), lPart(2), lPart(3))
        Next

        ' 統計數值: 去年各月 (範例程式的表格, 圖形, 報表)
        exec("delete from stm02 where fldid in (200000001,200000002,200000003)")
        For lFldid = 200000001 To 200000003
            For lMM = 1 To 12
                ' Mod binds tighter than +, so the value is (item - 200000000) * 100 + (mm * 7 Mod
                ' 30). Item 3 in June gives 300 + 12 = 312. Item 3 stays between 300 and 329,
                ' below the 500 limit, until the June update sets 999.
                exec("insert into stm02 (fldid,code1,code2,code3,code4,code5,yy,mm,dd,num,premk,postmk,transdate) values (@p0,0,0,0,0,0,@p1,@p2,0,@p3,'','',0)", lFldid, gYY - 1, lMM, (lFldid - 200000000) * 100 + lMM * 7 Mod 30)
            Next
        Next
        ' 違反檢核: 去年 6 月就業人數 999
        exec("update stm02 set num=999 where fldid=200000003 and yy=@p0 and mm=6", gYY - 1)

        ' 報表格式 (sdsearch, moveObj): 第 1 類報表 101, 102
        exec("delete from std06 where type=1 and rptid in (101,102)")
        ' Both reports are one page of CST, FLD and CST marks, and showLayout's ordering picks
        ' report 101.
        exec("insert into std06 (type,rptid,rptpage,ver,lastver,content) values (1,101,1,1,1,@p0),(1,102,1,1,1,@p1)",
             memo("CST", "工業產值統計表", "FLD", "200000001 工業產值", "CST", "單位: 千元"),
             memo("CST", "就業人數統計表", "FLD", "200000003 就業人數", "CST", "單位: 人"))
        exec("delete from std04 where type=1 and rptid in (101,102)")
        ' std04 gives the two reports their names.
        exec("insert into std04 (type,rptid,rptname,clsid) values (1,101,@p0,1),(1,102,@p1,1)", "工業產值統計表", "就業人數統計表")

        ' 行事曆 (std15 類 9: 13×31 位, 0 工作日, 2 假日, 3 無此日) 及圖形網頁樣板 (類 60 chartout)
        exec("delete from std15 where (kinds=9 and funid=@p0) or (kinds=60 and funid='chartout')", Format(gYY, "0"))
        ' The calendar is keyed by the current year's text, unlike the figures, which are for last
        ' year.
        exec("insert into std15 (kinds,funid,content1) values (9,@p0,@p1)", Format(gYY, "0"), dayMarks(gYY))
        ' The page template is stored under mark TXT.
        exec("insert into std15 (kinds,funid,content1) values (60,'chartout',@p0)", memo("TXT", kendoPage))

        ' Excel 範本 (std17 類 99, 檔案代號 11: DataGridView.Print 輸出種類 11; sdcomExcel 維護)
        exec("delete from std17 where types=99 and fileid='11'")
        ' The template bytes come from xlsTemplate, and fileid 11 is the kind the template job
        ' passes to Print.
        exec("insert into std17 (types,funid,fileid,cname,descs,clsid,wrkid,trsdt,trstime,trsuserid,filetype,content1) values (99,'','11',@p0,'',0,0,0,0,'',0,@p1)", "統計月報", xlsTemplate("統計月報"))

        ' 內容 (sdContent): 本單位 1-1-1-1 的說明
        exec("delete from aam02 where term=1 and session1=1 and seq=1 and srl=1 and unit_id='A01'")
        ' unit_id and organ_id are both A01, the demo user's organisation.
        exec("insert into aam02 (term,session1,seq,srl,unit_id,organ_id,type,type_seq,content,post_mk,fname,user_id,trans_date) values (1,1,1,1,'A01','A01',1,1,@p0,0,'','demo',0)",
             "一、工業產值資料說明" & vbCrLf & "（一）資料來源: 各機關按月填報。" & vbCrLf & "（二）單位: 千元。")
    End Sub

    Sub exec(lSql As String, ParamArray lParm() As Object)
        ' Parameters are bound in order as @p0, @p1 and so on, on connection slot 1.
        comDB.executeParm(1, lSql, lParm)
    End Sub

    Sub replace(lTable As String, lWhere As String, lSql As String, ParamArray lParm() As Object)
        ' lWhere is placed into the SQL as text, so it must be a complete condition; the insert
        ' then runs with the parameters.
        exec("delete from " & lTable & " where " & lWhere)
        exec(lSql, lParm)
    End Sub

    ''' <summary> 備註欄格式 (comText.memoWrite): 標記, 內容, 標記, 內容 ... </summary>
    Function memo(ParamArray lItems() As String) As String
        ' A throwaway table supplies a row with one content column for memoWrite to fill.
        Dim lDt As New DataTable
        lDt.Columns.Add("content", GetType(String))
        Dim lRow As DataRow = lDt.NewRow
        comText.memoWriteStart(3, lRow, "content")
        ' Items are taken in pairs, and with an odd count the last item is ignored; memo("O",
        ' "S1") writes one pair.
        For i = 0 To lItems.Length - 2 Step 2
            comText.memoWrite(3, lItems(i), lItems(i + 1))
        Next
        ' The empty mark ends the memo, and readers such as showLayout stop on it.
        comText.memoWrite(3, "", "")
        Return lRow("content")
    End Function

    ''' <summary> Excel 範本 (.xls): 工作表「報表」, A1 為標題 </summary>
    Function xlsTemplate(lTitle As String) As Byte()
        ' An HSSF workbook writes the older .xls format.
        Dim lBook As New NPOI.HSSF.UserModel.HSSFWorkbook
        ' Only cell A1 of sheet 報表 is set.
        lBook.CreateSheet("報表").CreateRow(0).CreateCell(0).SetCellValue(lTitle)
        Using lStream As New MemoryStream
            lBook.Write(lStream)
            ' ToArray returns the bytes before the Using block disposes the stream.
            Return lStream.ToArray
        End Using
    End Function

    ''' <summary> 民國 lYY 年行事曆: 週六日及 1/1, 2/28, 4/4, 10/10 為假日; 第 13 月為次年 1 月 </summary>
    Function dayMarks(lYY As Integer) As String
        ' Thirteen months of 31 characters give 403 marks, one per possible day.
        Dim lSb As New Text.StringBuilder
        For lMM = 1 To 13
            For lDD = 1 To 31
                ' lYY is offset by 1911 to a Gregorian year, and month 13 becomes January of the
                ' following year.
                Dim lY As Integer = lYY + 1911 + If(lMM = 13, 1, 0), lM As Integer = If(lMM = 13, 1, lMM)
                ' Days past the month's end get 3, such as February 30 and 31 or April 31.
                If lDD > Date.DaysInMonth(lY, lM) Then
                    lSb.Append("3")
                ElseIf New Date(lY, lM, lDD).DayOfWeek Mod 6 = 0 OrElse (lM = 1 AndAlso lDD = 1) OrElse (lM = 2 AndAlso lDD = 28) OrElse (lM = 4 AndAlso lDD = 4) OrElse (lM = 10 AndAlso lDD = 10) Then
                    ' DayOfWeek Mod 6 is 0 only for Sunday (0) and Saturday (6).
                    lSb.Append("2")
                Else
                    lSb.Append("0")
                End If
            Next
        Next
        Return lSb.ToString
    End Function

    ''' <summary> 圖形網頁樣板: sdcharts.getKendoHtml 填入 #title#, [gridCol], [gridData], [grpHead], [grpData], [pieData] </summary>
    Function kendoPage() As String
        ' Bars scale so the largest value is 180 high, and with max 0 every height is 0. Each bar
        ' is 12 wide, placed 14 apart from x 40, so the SVG is head × series × 14 + 60 wide.
        Return "<html><head><meta charset=""utf-8""><title>#title#</title></head><body><h3>#title#</h3>" &
            "<div id=""chart""></div><table id=""grid"" border=""1"" style=""border-collapse:collapse""></table><script>" &
            "var cols=[gridCol], rows=[gridData], head=[grpHead], ser=[grpData], pie=[pieData], mode=#mode#;" &
            "var max=0; ser.forEach(function(s){s.data.forEach(function(v){if(v>max)max=v;});});" &
            "var svg='<svg width=""'+(head.length*ser.length*14+60)+'"" height=""220"">', x=40;" &
            "head.forEach(function(h,j){ser.forEach(function(s,i){var v=s.data[j],hh=max?v*180/max:0;" &
            "svg+='<rect x=""'+x+'"" y=""'+(190-hh)+'"" width=""12"" height=""'+hh+'"" fill=""hsl('+(i*90)+',60%,50%)""><title>'+s.name+' '+h+': '+v+'</title></rect>';x+=14;});" &
            "svg+='<text x=""'+(x-ser.length*7)+'"" y=""210"" font-size=""10"" text-anchor=""middle"">'+h+'</text>';});" &
            "document.getElementById('chart').innerHTML=svg+'</svg>';" &
            "var t='<tr>'+cols.map(function(c){return '<th>'+c.title+'</th>';}).join('')+'</tr>';" &
            "rows.forEach(function(r){t+='<tr>'+cols.map(function(c){return '<td>'+r[c.field]+'</td>';}).join('')+'</tr>';});" &
            "document.getElementById('grid').innerHTML=t;</script></body></html>"
    End Function
End Module
