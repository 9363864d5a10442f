Option Compare Text
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Partial Public Class common

    ''' <summary>
    ''' Provides text encryption and encoding helpers, plus work-directory and unique-name
    ''' utilities. getEncrypt and getDecrypt use Rijndael with the shared default key and IV arrays,
    ''' or with MD5 hashes of caller keys. getEncryptAes and getDecryptAes use ECB with a key built
    ''' from a SHA-256 hash; lKind picks the text encoding and Base64 form, and both calls must use
    ''' the same lKind. getWorkPath chooses and caches sWorkPath, which getRandom, getOutPath and
    ''' getDirPath build on. encodeText, decodeText and MultiReplace convert text through Base64
    ''' layouts or the gDBMapFrom/gDBMapTo table.
    ''' </summary>
    Public Shared gDefAESKey1 As Byte()
    ''' <summary>
    ''' Used as the IV, with gDefAESKey1 as the key, whenever getEncrypt or getDecrypt gets no
    ''' caller key.
    ''' </summary>
    Public Shared gDefAESKey2 As Byte()
    ''' <summary>
    ''' Chooses the encodeText layout when lKind is not 0 or 2: values of 1 or less produce layout
    ''' 1, larger values layout 2.
    ''' </summary>
    Public Shared sServerVer2 As Integer
    Public Shared gPgmId As String
    ''' <summary>
    ''' Counter advanced on every getRandom call; it is reseeded randomly when it is 0 or exceeds
    ''' 10,000,000.
    ''' </summary>
    Public Shared sHMSCounter As Integer
    Public Shared sWorkPath As String
    Public Shared sExePath As String
    Public Shared sOutPath As String
    ''' <summary>
    ''' Base name for temporary files, built once by getRandom; an empty value means it has not been
    ''' built yet.
    ''' </summary>
    Public Shared gTmpFile As String
    Public Shared sUniqeCode As String
    ''' <summary>
    ''' Parallel to gDBMapTo; decodeText replaces each gDBMapTo entry with the gDBMapFrom entry at
    ''' the same index, using only the first gDBMapCnt entries.
    ''' </summary>
    Public Shared gDBMapFrom As String()
    Public Shared gDBMapTo As String()
    Public Shared gDBMapCnt As Integer

    ' 加密相關清單 -----------------------------------
    Public Shared Function getEncrypt(ByVal lEncrypt As String, ByVal lKey As String) As String
        Dim lDest As String
        lDest = ""
        If Len(lEncrypt) = 0 Then Return ""
        Try

            'Create the managed encryption service provider
            Dim Des As New RijndaelManaged
            setEncryptInit()
            Dim encryptedData As Byte()
            'Convert the data to a byte array.
            Dim clearBytes As Byte()
            clearBytes = Encoding.Unicode.GetBytes(lEncrypt)

            'Get an encryptor.
            Dim encryptor As ICryptoTransform
            ' The default encryptor is created first and replaced only when a caller key is given.
            encryptor = Des.CreateEncryptor(gDefAESKey1, gDefAESKey2)

            'Encrypt the data.
            If Len(lKey) > 0 Then
                Dim MD5 As New MD5CryptoServiceProvider()
                Dim KeyA As Byte()
                Dim KeyB As Byte()
                KeyA = MD5.ComputeHash(Encoding.Unicode.GetBytes(lKey))
                KeyB = MD5.ComputeHash(Encoding.Unicode.GetBytes(lKey & "A" & lKey))
                encryptor = Des.CreateEncryptor(KeyA, KeyB)
            End If
            'Convert the encrypted stream to a printable string.
            encryptedData = encryptor.TransformFinalBlock(clearBytes, 0, clearBytes.Length)
            Return System.Convert.ToBase64String(encryptedData)
        Catch ex As System.Exception
            stdForm.setMessage(9, "getEncrypt:" & lDest & ":" & ex.ToString & ">" & lEncrypt)
        End Try
        Return ""
    End Function

    Public Shared Function getEncryptAes(lEncrypt As String, lKey As String) As String
        Return getEncryptAes(0, lEncrypt, lKey)
    End Function
    ' lKind>=1:utf-8 lKind=0 unicode
    Public Shared Function getEncryptAes(lKind As Integer, lEncrypt As String, lKey As String) As String
        Try
            If String.IsNullOrEmpty(lKey) Then
                If String.IsNullOrEmpty(sDesDefKey) Then
                    sDesDefKey = "DEFAULT_AES_KEY_PLACEHOLDER"
                End If
                lKey = sDesDefKey
            End If

            Dim lEnc As Encoding
            Select Case lKind
                Case 0
                    lEnc = Encoding.Unicode
                Case Else
                    lEnc = Encoding.UTF8
            End Select

            Using aesAlg As Aes = Aes.Create()

                Using sha256 As New SHA256CryptoServiceProvider()

                    ' The 32-byte key gets the first 16 hash bytes at offsets 0 to 15 and again at
                    ' 15 to 30, overwriting byte 15; byte 31 is never written and keeps its
                    ' initial zero. getDecryptAes builds the identical layout.
                    Dim keyBytes As Byte() = New Byte(31) {}

                    Dim hashBytes As Byte() = sha256.ComputeHash(lEnc.GetBytes(lKey))

                    Array.Copy(hashBytes, 0, keyBytes, 0, 16)
                    Array.Copy(hashBytes, 0, keyBytes, 15, 16)

                    aesAlg.Key = keyBytes
                    ' ECB takes no IV, so the same text and key always give the same output, and
                    ' decryption needs only the key.
                    aesAlg.Mode = CipherMode.ECB
                    aesAlg.Padding = PaddingMode.PKCS7

                    Using encryptor As ICryptoTransform = aesAlg.CreateEncryptor()

                        Dim textBytes As Byte() = lEnc.GetBytes(lEncrypt)
                        Dim encryptedBytes As Byte() = encryptor.TransformFinalBlock(textBytes, 0, textBytes.Length)
                        Select Case lKind
                            Case 0, 1
                                Return System.Convert.ToBase64String(encryptedBytes)
                            Case Else
                                Return ToUrlSafeBase64(encryptedBytes)
                        End Select
                    End Using

                End Using

            End Using
        Catch ex As Exception

        End Try

        Return lEncrypt

    End Function

    Public Shared Function getDecryptAes(ByVal lEncrypt As String, lKey As String) As String
        Return getDecryptAes(0, lEncrypt, lKey)
    End Function

    ''' <summary>
    ''' Mirrors getEncryptAes with the same key derivation, encoding and Base64 form chosen by
    ''' lKind. Any failure returns the input unchanged, so text that was never encrypted comes back
    ''' as it is.
    ''' </summary>
    Public Shared Function getDecryptAes(lKind As Integer, ByVal lEncrypt As String, lKey As String) As String
        Try

            If String.IsNullOrEmpty(lKey) Then
                If String.IsNullOrEmpty(sDesDefKey) Then
                    sDesDefKey = "DEFAULT_AES_KEY_PLACEHOLDER"
                End If
                lKey = sDesDefKey
            End If

            Dim lEnc As Encoding
            Select Case lKind
                Case 0
                    lEnc = Encoding.Unicode
                Case Else
                    lEnc = Encoding.UTF8
            End Select


            Using aesAlg As Aes = Aes.Create()
                Using sha256 As New SHA256CryptoServiceProvider()

                    Dim keyBytes As Byte() = New Byte(31) {}

                    Dim hashBytes As Byte() = sha256.ComputeHash(lEnc.GetBytes(lKey))

                    Array.Copy(hashBytes, 0, keyBytes, 0, 16)
                    Array.Copy(hashBytes, 0, keyBytes, 15, 16)

                    aesAlg.Key = keyBytes
                    aesAlg.Mode = CipherMode.ECB
                    aesAlg.Padding = PaddingMode.PKCS7

                    Using decryptor As ICryptoTransform = aesAlg.CreateDecryptor()
                        Dim encryptedBytes As Byte()
                        Select Case lKind
                            Case 0, 1
                                encryptedBytes = System.Convert.FromBase64String(lEncrypt)
                            Case Else
                                encryptedBytes = FromUrlSafeBase64(lEncrypt)

                        End Select

                        Dim resultBytes As Byte() = decryptor.TransformFinalBlock(encryptedBytes, 0, encryptedBytes.Length)
                        Return lEnc.GetString(resultBytes)
                    End Using

                End Using

            End Using
        Catch ex As Exception
            Return lEncrypt
        End Try

    End Function

    ''' <summary>
    ''' Derives the second key as key &amp; "A" &amp; key, the same rule getEncrypt uses for its IV.
    ''' </summary>
    Public Shared Function getDecrypt(ByVal lDecrypt As String, lKey As String) As String
        Return getDecrypt(lDecrypt, lKey, lKey & "A" & lKey)
    End Function

    ''' <summary>
    ''' An empty lKeyA uses the shared default arrays after setEncryptInit; otherwise MD5 of lKeyA
    ''' is the key and MD5 of lKeyB the IV. Invalid Base64 or a wrong key returns an empty string.
    ''' </summary>
    Public Shared Function getDecrypt(ByVal lDecrypt As String, lKeyA As String, lKeyB As String) As String
        Try

            'Create the managed encryption service provider
            Dim Des As New RijndaelManaged
            setEncryptInit()

            Dim encryptedData As Byte()
            'Convert the data to a byte array.
            Dim clearBytes As Byte()

            'Get a decryptor.
            Dim decryptor As ICryptoTransform
            decryptor = Des.CreateDecryptor(gDefAESKey1, gDefAESKey2)

            'Decrypt the data.
            encryptedData = System.Convert.FromBase64String(lDecrypt)
            If Len(lKeyA) > 0 Then
                Dim MD5 As New MD5CryptoServiceProvider()
                Dim KeyA As Byte()
                Dim KeyB As Byte()
                KeyA = MD5.ComputeHash(Encoding.Unicode.GetBytes(lKeyA))
                KeyB = MD5.ComputeHash(Encoding.Unicode.GetBytes(lKeyB))
                decryptor = Des.CreateDecryptor(KeyA, KeyB)
            End If
            'Convert the decrypted bytes to a string.
            clearBytes = decryptor.TransformFinalBlock(encryptedData, 0, encryptedData.Length)
            Return Encoding.Unicode.GetString(clearBytes)
        Catch ex As System.Exception
            Return ""
        End Try
    End Function

    ' 將一般 Base64 轉 URL-safe Base64
    Public Shared Function ToUrlSafeBase64(ldata() As Byte) As String
        ' Maps "+" to "-" and "/" to "_", and drops the trailing "=", so the output can sit in a
        ' URL or file name.
        Return Convert.ToBase64String(ldata) _
            .Replace("+", "-") _
            .Replace("/", "_") _
            .TrimEnd("="c)
    End Function

    ' 將 URL-safe Base64 轉回 byte[]
    Public Shared Function FromUrlSafeBase64(ltext As String) As Byte()
        ' 還原為標準 Base64
        ltext = ltext _
            .Replace("-", "+") _
            .Replace("_", "/")

        ' 補齊 = 缺失符號
        Select Case ltext.Length Mod 4
            ' Restores the padding removed by ToUrlSafeBase64: a length of 2 mod 4 needs "==" and
            ' 3 mod 4 needs "="; "QQ" becomes "QQ==", which decodes to one byte.
            Case 2 : ltext &= "==" ' 補 2 個 padding
            Case 3 : ltext &= "="  ' 補 1 個 padding
        End Select

        ' 還原 byte[]
        Return Convert.FromBase64String(ltext)
    End Function

    ''' <summary>
    ''' Decodes Base64 input with the SHA-256 of lKeyA as a 32-byte AES key and the MD5 of lKeyB as
    ''' the 16-byte IV, both over UTF-8, in the provider's default mode and padding. The plaintext
    ''' is read back as UTF-8, and any error returns an empty string.
    ''' </summary>
    Public Shared Function getDecryptUtf8(ByVal lDecrypt As String, lKeyA As String, lKeyB As String) As String
        Try
            Dim aes As New AesCryptoServiceProvider()
            Dim data As Byte() = Convert.FromBase64String(lDecrypt)
            Dim sha As New SHA256CryptoServiceProvider()
            Dim md5 As New MD5CryptoServiceProvider()
            ' 依協議用 SHA-256(key) 做為實際 AES key, MD5 產生 IV（16 bytes）
            Dim aesKey As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(lKeyA))
            Dim iv As Byte() = md5.ComputeHash(Encoding.UTF8.GetBytes(lKeyB))



            aes.Key = aesKey
            aes.IV = iv

            Dim decryptor = aes.CreateDecryptor()

            ' 使用記憶體串流與 CryptoStream 解密
            Dim memoryStream As New MemoryStream()
            Dim cryptoStream As New CryptoStream(memoryStream, decryptor, CryptoStreamMode.Write)
            cryptoStream.Write(data, 0, data.Length)
            ' FlushFinalBlock must run before the memory stream is read, or the last padded block
            ' is missing from the result.
            cryptoStream.FlushFinalBlock()
            Return Encoding.UTF8.GetString(memoryStream.ToArray())

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole file, encrypts it with the default arrays through getEncrypt, and writes the
    ''' Base64 text to lOutFile.
    ''' </summary>
    Public Shared Sub getEncryptFile(ByVal lInpFile As String, ByVal lOutFile As String, ByVal lKey As String)
        Dim txt As String
        txt = comIO.readFileTextBig(lInpFile, "")
        txt = getEncrypt(txt, "")
        comIO.writeFileText(lOutFile, txt)
    End Sub

    ''' <summary>
    ''' Reads Base64 text, decrypts it with the default arrays, and writes the result with
    ''' writeFileTextBig5; a failed decrypt writes an empty string.
    ''' </summary>
    Public Shared Sub getDecryptFile(ByVal lInpFile As String, ByVal lOutFile As String, ByVal lKey As String)
        Dim txt As String
        txt = comIO.readFileText(lInpFile)
        txt = getDecrypt(txt, "")
        comIO.writeFileTextBig5(lOutFile, txt)
    End Sub


    Public Shared Function getDeCode(lKind As Integer, ByVal lVal As String) As String
        Dim i, j As Integer, wcResult As String
        Dim wcStr As String
        Dim cntA, cntB As Integer
        wcStr = "H8EstMdAw7Gz01xkDeYlmWcgfV7hARSpqr5TU3vLyNX6781xkDeYlm123445WcgfV7hARS56756pqr567TU3vLyNXoB9C2bO4FPZau6nJIijKz01g69"
        If lKind <= 1 Then
            cntA = Int(getRnd() * 3) + 1
            cntB = Int(getRnd() * 2) + 1
            wcResult = "@P" & Format(cntA, "0") & Format(cntB, "0")
            For i = 1 To Len(lVal)
                For j = 1 To cntA
                    wcResult = wcResult & Mid(wcStr, Int(getRnd() * Len(wcStr)) + 1, 1)
                Next j
                wcResult = wcResult & Mid(lVal, i, 1)
                For j = 1 To cntB
                    wcResult = wcResult & Mid(wcStr, Int(getRnd() * Len(wcStr)) + 1, 1)
                Next j
            Next
            Return wcResult
        End If
        If Mid(lVal, 1, 2) <> "@P" Then
            Return lVal
        End If
        cntA = Val(Mid(lVal, 3, 1))
        cntB = Val(Mid(lVal, 4, 1))
        wcResult = ""
        i = 5 + cntA
        Do
            wcResult = wcResult & Mid(lVal, i, 1)
            i = i + (cntA + cntB + 1)
        Loop While (i < Len(lVal))
        Return wcResult
    End Function

    ''' <summary>
    ''' Turns "&amp;hXX;" hex escapes into "&amp;#xXX;" and then HTML-decodes the whole text;
    ''' "&amp;h41;" becomes "A". Text without any of the listed patterns is returned untouched,
    ''' without calling HtmlDecode.
    ''' </summary>
    Public Shared Function setChangeUnicode(lText As String) As String
        Dim lIsHex As Boolean
        Dim lIsSpecial As Boolean
        If String.IsNullOrEmpty(lText) Then
            Return lText
        End If

        ' 預先判斷是否有需要處理的 pattern
        lIsHex = lText.IndexOf("&h", StringComparison.OrdinalIgnoreCase) >= 0
        lIsSpecial = lText.IndexOf("&#", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                     lText.IndexOf("&amp;", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                     lText.IndexOf("&lt;", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                     lText.IndexOf("&gt;", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                     lText.IndexOf("&quot;", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                     lText.IndexOf("&apos;", StringComparison.OrdinalIgnoreCase) >= 0

        If Not lIsHex AndAlso Not lIsSpecial Then
            Return lText
        End If

        ' 處理 16 進位 Unicode
        If lIsHex Then
            lText = System.Text.RegularExpressions.Regex.Replace(lText, "&h([0-9a-fA-F]+);", "&#x$1;")
        End If

        ' 如果含有 HTML Entity 或是上面替換成功的 Unicode 格式，統一解碼
        If lIsSpecial OrElse lIsHex Then
            lText = System.Net.WebUtility.HtmlDecode(lText)
        End If

        Return lText
    End Function

    ''' <summary>
    ''' Returns a time- and counter-based name or code in the form chosen by lType. The first call
    ''' builds gTmpFile from the work path, the time, characters 3 to 6 of gPgmId and a random hex
    ''' part. Each call then advances sHMSCounter, so repeated calls within the same clock tick
    ''' still differ.
    ''' </summary>
    Public Shared Function getRandom(ByVal lType As Integer) As String
        If Len(gTmpFile) = 0 Then
            sUniqeCode = Mid(gPgmId, 3, 4) & Hex(getRnd2() * 100000 Mod 900000) & "g"
            If Len(sUniqeCode) = 0 Then
                sUniqeCode = "t"
            End If
            gTmpFile = getWorkPath() & "~tmp" & Format(Now, "ddH") & Hex(Format(Now, "HHmmssff")) & sUniqeCode
            Randomize()
        End If

        If sHMSCounter = 0 OrElse sHMSCounter > 10000000 Then
            sHMSCounter = getRnd2() * 500
        End If
        sHMSCounter = sHMSCounter + 1
        Dim cnt As Integer
        ' cnt is the counter times 10 plus the last digit of Now.Ticks; a counter of 42 and ticks
        ' ending in 7 give 427, so lType 2 returns "427".
        cnt = sHMSCounter * 10 + Now.Ticks Mod 10
        Select Case lType
            Case 1
                Return "~" & Format(Now, "MMddHHmmssf") & Format((cnt Mod 100), "")
            Case 2
                Return Format(cnt, "000")
            Case 3
                Return sUserid & Format(Now, "HHmmss") & Format(cnt Mod 1000, "")
            Case 5
                Return "~tmp" & Format(Now, "MMddHmsfff") + "r" + Format(cnt Mod 100, "")
            Case 6
                Return gTmpFile & Format(cnt, "000")
            Case 7
                Return gTmpFile & "t" & Format(cnt, "000")
            Case 8
                Return Format(sDate, "") + Format(Now, "HHmm") + Format((cnt Mod 1000), "")
            Case 9
                Return Format((cnt Mod 90000), "00000")
            Case 10
                Return Format(Now, "dHmsff") + Format((cnt Mod 1000), "")
            Case 11
                Return Format(Now.Ticks Mod 100000000, "") + Format(Now.Ticks / comDB.tickBase Mod 100000, "")
            Case 20
                Return "tmp" & Format(Now, "yyMMddHHmmss") + Format(cnt Mod 1000, "")
            Case 21
                Return Format(Now, "yyMMddHHmmss") + Format(cnt Mod 1000, "")
            Case 60
                Return getOutPath() & "~t" & Format(Now, "yyMMddHHmmss") + "_" + Format(cnt Mod 10000, "000")
            Case 80
                Dim cntC As String = ""
                Dim cnt1, cnt2, i As Integer
                ' Builds 12 characters: positions 5 and 10 are digits, positions where i mod 5
                ' equals 3 or a random 1 or 2 are upper-case letters, and the rest are lower-case.
                ' Some look-alike characters are then replaced.
                cnt1 = Now.Ticks Mod 2 + 1
                For i = 1 To 12
                    cnt2 = i Mod 5
                    If cnt2 = 0 Then
                        cntC = cntC & Chr(Int(getRnd() * 10) + 48)
                    ElseIf cnt2 = cnt1 OrElse cnt2 = 3 Then
                        cntC = cntC & Chr(Int(getRnd() * 26) + 65)
                    Else
                        cntC = cntC & Chr(Int(getRnd() * 26) + 97)
                    End If
                Next
                ' L 不明顯
                cntC = getReplace(cntC, "1", "L")
                cntC = getReplace(cntC, "o", "Q")
                cntC = getReplace(cntC, "0", "8")
                Return cntC
            Case Else
                Return Format(Now, "MMddHHmmssfff")
        End Select
    End Function

    ''' <summary>
    ''' Type 9 gives a five-digit string from cnt mod 90000, so the result lies between 0 and 89999.
    ''' </summary>
    Public Shared Function getRandomInt() As Integer
        Return Val(getRandom(9))
    End Function

    ''' <summary>
    ''' Trims the path, falls back to the default work path when empty, and appends a backslash
    ''' unless it already ends with a backslash or slash.
    ''' </summary>
    Public Shared Function getWorkPath(ByVal lPath As String) As String
        Dim lLast As String

        lPath = Trim(lPath)
        If Len(lPath) = 0 Then lPath = getWorkPath()
        lLast = Microsoft.VisualBasic.Mid(lPath, Len(lPath), 1)
        If lLast <> "\" And lLast <> "/" Then lPath = lPath + "\"
        Return lPath
    End Function

    ''' <summary>
    ''' Creation errors are ignored; the caller learns of failure only when a later write fails.
    ''' </summary>
    Public Shared Sub mkDir1(ByVal lPath As String)
        Try
            Directory.CreateDirectory(lPath)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Computes sWorkPath once and caches it. C: and then D: are tried in turn; each must have over
    ''' 1,000,000,000 free bytes and accept a test file at least 5 bytes long in calrimexWork.
    ''' Otherwise the first entry of TEMP, or of TMP when TEMP is empty, is used with a backslash
    ''' added.
    ''' </summary>
    Public Shared Function getWorkPath() As String
        If Microsoft.VisualBasic.Len(sWorkPath) = 0 Then
            On Error Resume Next
            Dim lDir = "\calrimexWork\"
            Dim lFile = "calrimex.log"
            Dim lSize As Long = 0
            If lSize < 1000000000 Then
                lSize = getDiskFree("c:\")
                If lSize > 1000000000 Then
                    sWorkPath = "c:" & lDir
                    mkDir1(sWorkPath)
                    comIO.writeFileText(sWorkPath & lFile, Format(Now, ""))
                    ' A test file shorter than 5 bytes counts as a failed write, so the next
                    ' location is tried.
                    If comIO.getFileLen(sWorkPath & lFile) < 5 Then
                        lSize = 0
                    End If
                End If
            End If
            If lSize < 1000000000 Then
                lSize = getDiskFree("d:\")
                If lSize > 1000000000 Then
                    sWorkPath = "d:" & lDir
                    mkDir1(sWorkPath)
                    comIO.writeFileText(sWorkPath & lFile, Format(Now, ""))
                    If comIO.getFileLen(sWorkPath & lFile) < 5 Then
                        lSize = 0
                    End If
                End If
            End If
            If lSize < 1000000000 Then
                sWorkPath = Trim(Environ("TEMP"))
                If Len(Trim(sWorkPath)) = 0 Then
                    sWorkPath = Trim(Environ("TMP"))
                End If
                ' Keeps only the first entry when the variable holds a semicolon-separated list.
                If InStr(sWorkPath, ";") > 0 Then
                    sWorkPath = Trim(Microsoft.VisualBasic.Mid(sWorkPath, 1, InStr(sWorkPath, ";") - 1))
                End If
                sWorkPath = sWorkPath & "\"
            End If
        End If

        Return sWorkPath
    End Function

    ''' <summary>
    ''' Returns 0 on any failure, so a missing drive is simply skipped by getWorkPath.
    ''' </summary>
    Public Shared Function getDiskFree(ByVal lDrive As String) As Long
        Try
            Return My.Computer.FileSystem.GetDriveInfo(lDrive).TotalFreeSpace
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Unattended runs use sOutPath, filled from getWorkPath on first use. Otherwise the path is
    ''' the printer outpath setting, or sWorkPath when that is empty, plus any OUTPLUS text, passed
    ''' through getDirPath.
    ''' </summary>
    Public Shared Function getOutPath() As String
        Dim lVal As String
        If gAutoMark > 0 Then
            If Microsoft.VisualBasic.Len(sOutPath) = 0 Then sOutPath = getWorkPath()
            getOutPath = sOutPath
        Else
            lVal = getPgmValue(6, "printer", "outpath")
            If Microsoft.VisualBasic.Len(lVal) = 0 Then lVal = sWorkPath
            If Len(getCmdAssign("OUTPLUS")) > 0 Then
                lVal = lVal + getCmdAssign("OUTPLUS")
            End If
            getOutPath = getDirPath(lVal)
        End If
    End Function
    ''' <summary>
    ''' Cached after the first call as the startup folder with a trailing backslash.
    ''' </summary>
    Public Shared Function getExePath() As String
        If Len(sExePath) = 0 Then sExePath = Application.StartupPath + "\"
        Return sExePath
    End Function

    ''' <summary>
    ''' Like getWorkPath(lPath), but only a backslash counts as a separator, so "c:/out/" becomes
    ''' "c:/out/\".
    ''' </summary>
    Public Shared Function getDirPath(ByVal lPath As String) As String
        Dim lLast As String

        lPath = Trim(lPath)
        If Len(lPath) = 0 Then lPath = getWorkPath()
        lLast = Microsoft.VisualBasic.Mid(lPath, Len(lPath), 1)
        If lLast <> "\" Then lPath = lPath + "\"
        Return lPath
    End Function

    ''' <summary>
    ''' Converts the string to UTF-16 bytes and delegates to the byte overload; empty text gives an
    ''' empty string.
    ''' </summary>
    Public Shared Function encodeText(lKind As Integer, ByRef lSou As String) As String
        If Len(lSou) = 0 Then
            Return ""
        End If
        Dim lSource() As Byte
        Dim enc As New System.Text.UnicodeEncoding
        lSource = enc.GetBytes(lSou)
        encodeText = encodeText(lKind, lSource)
    End Function

    ''' <summary>
    ''' lKind 0 returns plain Base64. Otherwise the output is a format digit, the Base64 of the
    ''' 9-digit getCerVal value in UTF-16, and a random capital letter. Layout 1 adds the Base64 of
    ''' the data. Layout 2, chosen by lKind 2 or sServerVer2 above 1, turns each Base64 character
    ''' into its code minus 30, so "A" gives "35" and "z" gives "92".
    ''' </summary>
    Public Shared Function encodeText(lKind As Integer, ByRef lSou() As Byte) As String
        Dim cerval As Integer
        Dim sVer, n, ii As Integer
        Dim enc As System.Text.UnicodeEncoding
        Dim sDest As String
        Dim lStream() As Byte
        Dim sb As System.Text.StringBuilder

        n = lKind
        If n = 0 Then
            encodeText = System.Convert.ToBase64String(lSou)
            Exit Function
        End If

        cerval = getCerVal(lSou)
        enc = New System.Text.UnicodeEncoding
        lStream = enc.GetBytes(Format(cerval, "000000000"))
        sVer = sServerVer2
        sb = New System.Text.StringBuilder
        If n = 2 Then
            sVer = n
        End If
        If sVer <= 1 Then
            sb.Append("1").
               Append(System.Convert.ToBase64String(lStream)).
               Append(Chr(getRnd() * 25 + 65)).
               Append(System.Convert.ToBase64String(lSou))
            Return sb.ToString
        End If
        sb.Append("2").
           Append(System.Convert.ToBase64String(lStream)).
           Append(Chr(getRnd() * 25 + 65))
        sDest = System.Convert.ToBase64String(lSou)
        lStream = enc.GetBytes(sDest)
        ' Stepping by 2 over UTF-16 bytes reads the low byte of each Base64 character; every
        ' Base64 character code is between 40 and 139, so each yields exactly two digits.
        For ii = 0 To lStream.Length - 1 Step 2
            If lStream(ii) < 40 Then
                sb.Append("0").Append(lStream(ii) - 30)
            ElseIf lStream(ii) < 140 Then
                sb.Append(lStream(ii) - 30)
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Clears lCerVal first. For lKind 1 or less, decodeStream produces the bytes, which are read
    ''' as UTF-16. Otherwise encodeInit runs and gDBMapTo entries are replaced by the matching
    ''' gDBMapFrom entries.
    ''' </summary>
    Public Shared Function decodeText(lKind As Integer, ByRef lSou As String, ByRef lCerVal As Integer) As String
        Dim lStream() As Byte

        lCerVal = 0
        If Len(lSou) = 0 Then
            decodeText = ""
            Exit Function
        End If
        If lKind <= 1 Then
            Dim enc As New System.Text.UnicodeEncoding
            lStream = decodeStream(lKind, lSou, lCerVal)
            decodeText = enc.GetString(lStream)
            Exit Function
        End If
        encodeInit()
        Return MultiReplace(lSou, gDBMapTo, gDBMapFrom, gDBMapCnt)
    End Function

    ''' <summary>
    ''' Appends one pair at lIdx and advances lIdx; a blank source value is ignored. Both arrays are
    ''' grown when lIdx reaches the length of lSou, so callers can start with small arrays.
    ''' </summary>
    Public Shared Sub setMultiReplace(ByRef lSou() As String, ByRef lDest() As String, lSou1 As String, lDest1 As String, ByRef lIdx As Integer)
        If String.IsNullOrWhiteSpace(lSou1) Then
            Exit Sub
        End If

        ' Check if array bounds need expansion
        If lSou.Length <= lIdx Then
            ' Increase array size by 10
            ReDim Preserve lSou(lSou.Length + 10)   ' Increase the size of lSou
            ReDim Preserve lDest(lSou.Length + 10)  ' Increase the size of lDest
        End If

        ' Now add the new values to both lSou and lDest
        lSou(lIdx) = lSou1           ' Add the source value
        lDest(lIdx) = lDest1         ' Add the destination value
        lIdx = lIdx + 1              ' Increment the index
    End Sub

    ''' <summary>
    ''' Replaces in one left-to-right pass, using only the first lIdx entries and stopping at the
    ''' first null or empty one. At each position the lowest-index match wins, and replaced text is
    ''' not scanned again: with from {"ab","a"} and to {"X","Y"}, "aab" becomes "YX". If an ordinal
    ''' pre-check finds no entry, the source is returned as it is.
    ''' </summary>
    Public Shared Function MultiReplace(source As String, fromList As String(), toList As String(), lIdx As Integer) As String
        Dim found As Boolean = False
        Dim sourceLen As Integer
        Dim result As System.Text.StringBuilder
        Dim index_ As Integer

        If String.IsNullOrWhiteSpace(source) Then
            Return ""  ' Return empty if source is null, empty, or whitespace
        End If

        Dim minLength As Integer = fromList.Length - 1
        If minLength > lIdx - 1 Then
            minLength = lIdx - 1
        End If

        ' Handle potential null values in the fromList array
        For i As Integer = 0 To minLength
            If fromList(i) Is Nothing OrElse fromList(i).Length = 0 Then
                minLength = i - 1  ' Adjust minLength if fromList contains null values
                Exit For
            End If
        Next

        ' Quick check to see if any replacement is needed
        For i As Integer = 0 To minLength
            If fromList(i).Length > 0 AndAlso source.IndexOf(fromList(i), StringComparison.Ordinal) <> -1 Then
                found = True
                Exit For
            End If
        Next

        ' If no replacement is needed, return the original string
        If Not found Then Return source

        sourceLen = source.Length
        result = New System.Text.StringBuilder(sourceLen)
        index_ = 0 ' Use index_ to keep track of the current position in the source string

        ' Loop through the source string and replace occurrences
        While index_ < sourceLen
            Dim replaced As Boolean = False
            ' Check if any "from" value matches the current substring in the source string
            For i As Integer = 0 To minLength
                Dim from As String = fromList(i)
                ' Ensure fromValue is not empty before comparing
                If from.Length > 0 AndAlso index_ + from.Length <= sourceLen AndAlso
                String.Compare(source, index_, from, 0, from.Length) = 0 Then
                    ' If match found, append the corresponding "to" value and skip the length of fromValue
                    result.Append(toList(i))
                    index_ += from.Length
                    replaced = True
                    Exit For
                End If
            Next

            ' If no replacement, append the current character and move to the next position
            If Not replaced Then
                result.Append(source(index_))
                index_ += 1
            End If
        End While

        Return result.ToString()
    End Function

    ''' <summary>
    ''' Fallback key for getEncryptAes and getDecryptAes, filled with a built-in default the first
    ''' time either needs it while empty.
    ''' </summary>
    Public Shared sDesDefKey As String
End Class
