' Declares the application's shared enums and provides Base64/GZip string decompression,
' single-file zip and unzip helpers, and short-lived codes. getSvrDynamicCer caches a key fetched
' from the message service in sQxeSvrKey until the tick in sQxeSvrTick passes. getDynamicCer keeps
' one code per slot in the parallel arrays gDynCer and gDynCerTime, and builds new codes from
' getCerRnd.
Imports System.Text
Imports System.IO
Imports System.Drawing.Imaging
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Management

Partial Public Class common
    '暫存HASH PIN
    Public Shared sQxeSvrKey As String
    ''' <summary>
    ''' Expiry time in DateTime ticks (100 ns units); zero until the first fetch, so the first call
    ''' always queries the server.
    ''' </summary>
    Public Shared sQxeSvrTick As Long
    ''' <summary>
    ''' Slot-indexed codes; gDynCerTime holds each slot's expiry at the same index.
    ''' </summary>
    Public Shared gDynCer() As String
    Public Shared gDynCerTime() As Long
    Public Shared sQxeSvrTag As Long

    Enum msg
        Normal = 0
        Wait = 1
        Process = 2
        Complete = 3
        CompleteErr = 5
        Message = 6
        StartWait = 8
        Err = 9
    End Enum

    Enum chartype
        Chinese = 1
        English = 2
        Numeric = 3
    End Enum

    '單位類別
    Enum unitType
        ''' <summary>
        ''' Values are explicit and not in declaration order, so reordering members leaves their
        ''' numbers unchanged.
        ''' </summary>
        dgbas = 21
        twport = 33
        npa = 35
        tcpd = 36
        edu = 3
        exam = 18
        micst = 12
        hb01 = 8
        ticc = 30
        bom = 17
        cpa = 23
        mocsur = 13
        fsc = 38
        mop = 19
        epa = 10
        mocins = 14
        moj = 1
        mocdb = 31
        vacrs = 15
        taipei = 5
        ncc = 6
        dgbasall = 2 '全國
        mohw = 9
        nfa = 20
        test = 37 '公開測式用資料庫
        taiPower = 22
        bli = 16
        audit = 25
        mof = 7
        cla = 11
        cy = 32
        other = 999 '其他不是定位單位
    End Enum
    '資料庫連線別 (comDB.DBSet 索引)
    Enum DB
        msg = 6 '訊息服務
    End Enum
    '企業單位別 (與 sUnitMode 比較)
    Enum eUnit
        draviria_w = 101
        ZALRAVEX = 102
        draviriass = 103
        solar_sapphire = 104
        solar_silicon = 105
        components = 106
        solar_ingot = 107
    End Enum
    '系統模式別 (與 sUnitMode 比較)
    Enum sysUnitMode
        web = 201
        smart = 202
        web_SD = 203
        web_webCase = 204
    End Enum

    ''' <summary>
    ''' After Exe = 0 the members number consecutively, so Upd is 5, Set1 is 8 and U10 is 40.
    ''' </summary>
    Enum CmdMode
        Exe = 0
        Hlp
        Lis
        Dsp
        Ins
        Upd
        Del
        Out
        Set1
        Cls
        Ext
        Prv
        Nxt
        Upp
        Dnp
        Prt
        Win
        Grp
        Fil
        Def
        Aux
        Fst
        Lst
        Pck
        Wrd
        Log
        R06
        R07
        R08
        Acs
        Sav
        U01
        U02
        U03
        U04
        U05
        U06
        U07
        U08
        U09
        U10
    End Enum
    Public Class cmdBoxListCls
        Public cmdObj() As Button
        Public kind() As Integer
        Public cnt As Integer
    End Class

    ''' <summary>
    ''' Expects Base64 text of GZip-compressed UTF-8 bytes; invalid Base64 or GZip data throws,
    ''' because there is no handler here.
    ''' </summary>
    Public Shared Function DecompressString(input As String) As String
        ' Convert the base64 string back to byte array
        Dim compressedBytes As Byte() = Convert.FromBase64String(input)

        ' Decompress the byte array using GZip
        Using inputStream As New MemoryStream(compressedBytes)
            Using gzipStream As New GZipStream(inputStream, CompressionMode.Decompress)
                Using outputStream As New MemoryStream()
                    gzipStream.CopyTo(outputStream)
                    Return Encoding.UTF8.GetString(outputStream.ToArray())
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Deletes any existing "&lt;inputFile&gt;.zip" and writes a new archive whose single entry is
    ''' named after the file; if inputFile is missing the archive is empty but its path is still
    ''' returned.
    ''' </summary>
    Public Shared Function compressFile(ByVal inputFile As String) As String
        On Error GoTo err
        Dim zipfile As String = inputFile & ".zip"
        getPath(zipfile)
        If File.Exists(zipfile) Then
            killFile(zipfile)
        End If
        ' Create the zip file
        Using zipToOpen As New FileStream(zipfile, FileMode.Create)
            Using archive As New ZipArchive(zipToOpen, ZipArchiveMode.Update)
                ' Add the file to the archive
                If File.Exists(inputFile) Then
                    archive.CreateEntryFromFile(inputFile, Path.GetFileName(inputFile))
                End If
            End Using
        End Using
        Return zipfile
' Reached only on error: shows a message box and returns an empty string.
err:

        MsgBox("compressFile:" & inputFile & ":" & Err.Description)
        Return ""
    End Function

    ''' <summary>
    ''' Extracts into the directory from getPath and returns the name with ".zip" removed, even if
    ''' the archive did not exist.
    ''' </summary>
    Public Shared Function deCompressFile(ByVal inputFile As String) As String
        On Error GoTo err
        Dim fPath = getPath(inputFile)

        Dim newf = getReplace(inputFile, ".zip", "")
        ' ExtractToDirectory throws if a target file already exists, so the old copy is deleted
        ' first.
        If File.Exists(newf) Then
            killFile(newf)
        End If


        ' Extract the zip file
        If File.Exists(inputFile) Then
            ZipFile.ExtractToDirectory(inputFile, fPath)
        End If
        Return newf
err:

        MsgBox("compressFile:" & inputFile & ":" & Err.Description)
        Return ""
    End Function
    Public Shared Function getSvrDynamicCer() As String

        ' Refetches only after expiry; sQxeSvrTag sets the lifetime in ticks.
        If sQxeSvrTick < Now.Ticks Then
            sQxeSvrKey = webQueryText(DBSet(DB.msg).connect & "?sys=65&uid=" & sUserid, "")

            sQxeSvrTick = Now.Ticks + sQxeSvrTag
        End If
        Return sQxeSvrKey
    End Function

    Public Shared Function getDynamicCer(ByVal lKey As String) As String
        Dim k As Integer
        Dim isKey As Integer
        isKey = 0
        ' A key longer than six characters names its slot from character 7 on; for example,
        ' "ABCDEF012" gives k = 12 and returns "ABCDEF" plus slot 12's code. An index past the
        ' array falls back to slot 0.
        If Len(lKey) > 6 Then
            k = Val(Mid(lKey, 7))
            If k >= gDynCerTime.Length Then
                k = 0
            End If
            isKey = 1
        Else
            ' Shorter keys pick a slot from the minute and tick, from 1 up to 59*15 + 29 + 1 =
            ' 915.
            k = Now.Minute * 15 + Now.Ticks Mod 30 + 1
        End If
        If gDynCerTime(k) < Now.Ticks Then
            ' Slot index, zero-padded, plus six hex digits; for k = 7 and a random value of 0.5,
            ' 500000000 is 1DCD6500 in hex, giving "0071DCD65".
            gDynCer(k) = Format(k, "000") & Mid(Hex(getCerRnd() * 1000000000), 1, 6)
            gDynCerTime(k) = Now.Ticks + tickBaseCer
        End If
        If isKey = 0 Then
            getDynamicCer = gDynCer(k)
        Else
            getDynamicCer = Mid(lKey, 1, 6) & gDynCer(k)
        End If

    End Function

    Private Shared Function getCerRnd() As Double
        Dim b(7) As Byte
        Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            rng.GetBytes(b)
        End Using
        ' Keeps the top 53 random bits and divides by 2^53, giving a value in [0, 1).
        Return (BitConverter.ToUInt64(b, 0) >> 11) / 9007199254740992.0
    End Function

End Class
