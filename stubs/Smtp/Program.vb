' Stand-in for an SMTP server written for this project, not a mail server: it accepts every message sent to it
' on 127.0.0.1 (EHLO/HELO, STARTTLS, MAIL, RCPT, DATA, RSET, NOOP, QUIT) and keeps each one as a file in its folder.
' Nothing is relayed. STARTTLS uses the certificate smtpsink.pfx in the folder, made on the first start
' (smtpsink.crt beside it is the public part, for the clients' trust store: cert-sync --user smtpsink.crt).
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

Namespace SmtpSink

    Public Module Program
        Private ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)
        Private MailDir As String
        Private Cert As X509Certificate2
        Private Count As Integer

        ''' <summary>mono smtpsink.exe [port] [folder]</summary>
        Public Function Main(args As String()) As Integer
            Dim port = If(args.Length > 0, Integer.Parse(args(0)), 2525)
            MailDir = Path.GetFullPath(If(args.Length > 1, args(1), "mail"))
            Directory.CreateDirectory(MailDir)
            Cert = LoadCertificate(MailDir)
            Dim listener As New TcpListener(IPAddress.Loopback, port)
            listener.Start(32)
            Console.WriteLine("smtpsink: SMTP stand-in listening on 127.0.0.1:" & port.ToString() & ", messages kept in " & MailDir)
            Do
                Dim client = listener.AcceptTcpClient()
                Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
                t.Start()
            Loop
        End Function

        Private Sub Serve(client As TcpClient)
            Try
                Using client
                    Dim stream As Stream = client.GetStream()
                    Dim reader As New StreamReader(stream, Latin1, False)
                    Dim writer As New StreamWriter(stream, Latin1) With {.NewLine = vbCrLf, .AutoFlush = True}
                    Dim from As String = Nothing
                    Dim rcpts As New List(Of String)
                    writer.WriteLine("220 localhost SMTP stand-in ready")
                    Do
                        Dim line = reader.ReadLine()
                        If line Is Nothing Then Exit Do
                        ' Commands are matched on their first four letters only, so STARTTLS is
                        ' recognized as "STAR", and any longer word that begins with MAIL, RCPT or
                        ' DATA is taken as that command, whereas an SMTP server answers a command
                        ' it does not recognize with an error.
                        Dim verb = If(line.Length >= 4, line.Substring(0, 4).ToUpperInvariant(), line.ToUpperInvariant())
                        Select Case verb
                            Case "EHLO"
                                writer.WriteLine("250-localhost")
                                writer.WriteLine("250-STARTTLS")
                                ' The SIZE limit is advertised but Keep never measures the
                                ' message, so a larger message is still kept, unlike a server that
                                ' enforces the SIZE it announces.
                                writer.WriteLine("250 SIZE 52428800")
                            Case "HELO"
                                writer.WriteLine("250 localhost")
                            Case "STAR"
                                writer.WriteLine("220 ready to start TLS")
                                Dim ssl As New SslStream(stream, False)
                                ssl.AuthenticateAsServer(Cert, False, System.Security.Authentication.SslProtocols.Tls Or System.Security.Authentication.SslProtocols.Tls11 Or System.Security.Authentication.SslProtocols.Tls12, False)
                                stream = ssl
                                reader = New StreamReader(stream, Latin1, False)
                                writer = New StreamWriter(stream, Latin1) With {.NewLine = vbCrLf, .AutoFlush = True}
                                from = Nothing : rcpts.Clear()
                            Case "MAIL"
                                from = Address(line) : rcpts.Clear()
                                writer.WriteLine("250 sender ok")
                            Case "RCPT"
                                If from Is Nothing Then
                                    writer.WriteLine("503 MAIL first")
                                Else
                                    rcpts.Add(Address(line))
                                    writer.WriteLine("250 recipient ok")
                                End If
                            Case "DATA"
                                If rcpts.Count = 0 Then
                                    writer.WriteLine("503 RCPT first")
                                Else
                                    writer.WriteLine("354 end data with <CRLF>.<CRLF>")
                                    Dim name = Keep(from, rcpts, reader)
                                    writer.WriteLine("250 kept as " & name)
                                    from = Nothing : rcpts.Clear()
                                End If
                            Case "RSET"
                                from = Nothing : rcpts.Clear()
                                writer.WriteLine("250 ok")
                            Case "NOOP"
                                writer.WriteLine("250 ok")
                            Case "QUIT"
                                writer.WriteLine("221 bye")
                                Exit Do
                            Case Else
                                writer.WriteLine("502 command not implemented")
                        End Select
                    Loop
                End Using
            Catch ex As Exception
                Console.Error.WriteLine("smtpsink: " & ex.Message & If(ex.InnerException IsNot Nothing, " (" & ex.GetBaseException().Message & ")", ""))
            End Try
        End Sub

        Private Function Address(line As String) As String
            Dim i = line.IndexOf("<"c), j = line.IndexOf(">"c)
            If i >= 0 AndAlso j > i Then Return line.Substring(i + 1, j - i - 1)
            Return line.Substring(line.IndexOf(":"c) + 1).Trim()
        End Function

        ''' <summary>Reads the message up to the lone "." line and keeps it, with its envelope, as a .eml file (written whole, then renamed).</summary>
        Private Function Keep(from As String, rcpts As List(Of String), reader As StreamReader) As String
            Dim text As New StringBuilder()
            text.Append("X-Envelope-From: <" & from & ">" & vbCrLf)
            For Each r In rcpts
                text.Append("X-Envelope-To: <" & r & ">" & vbCrLf)
            Next
            Do
                Dim line = reader.ReadLine()
                ' A message whose stream ends before the lone "." line is still saved, whereas an
                ' SMTP server discards a DATA transaction that the connection cut off.
                If line Is Nothing OrElse line = "." Then Exit Do
                If line.StartsWith("..") Then line = line.Substring(1)
                text.Append(line & vbCrLf)
            Loop
            Dim name = DateTime.Now.ToString("yyyyMMddHHmmssfff") & "-" & Interlocked.Increment(Count).ToString("0000") & ".eml"
            File.WriteAllText(Path.Combine(MailDir, name & ".tmp"), text.ToString(), Latin1)
            File.Move(Path.Combine(MailDir, name & ".tmp"), Path.Combine(MailDir, name))
            Console.WriteLine("smtpsink: " & from & " -> " & String.Join(", ", rcpts) & " kept as " & name)
            Return name
        End Function

        ''' <summary>The folder's smtpsink.pfx, or a new self-signed one for localhost and 127.0.0.1 (with smtpsink.crt beside it).</summary>
        Private Function LoadCertificate(dir As String) As X509Certificate2
            Dim pfx = Path.Combine(dir, "smtpsink.pfx")
            If Not File.Exists(pfx) Then
                Dim rsa As New RSACryptoServiceProvider(2048)
                Dim b As New Mono.Security.X509.X509CertificateBuilder(3)
                Dim serial(15) As Byte
                RandomNumberGenerator.Create().GetBytes(serial)
                serial(0) = serial(0) And &H7F
                b.SerialNumber = serial
                b.IssuerName = "CN=localhost"
                b.SubjectName = "CN=localhost"
                b.NotBefore = DateTime.UtcNow.AddDays(-1)
                b.NotAfter = DateTime.UtcNow.AddYears(10)
                b.SubjectPublicKey = rsa
                b.Hash = "SHA256"
                b.Extensions.Add(New Mono.Security.X509.Extensions.BasicConstraintsExtension() With {.CertificateAuthority = True})
                b.Extensions.Add(New Mono.Security.X509.Extensions.SubjectAltNameExtension(Nothing, {"localhost"}, {"127.0.0.1"}, Nothing))
                Dim raw = b.Sign(rsa)
                Dim p12 As New Mono.Security.X509.PKCS12() With {.Password = "smtpsink"}
                p12.AddCertificate(New Mono.Security.X509.X509Certificate(raw))
                p12.AddPkcs8ShroudedKeyBag(rsa)
                p12.SaveToFile(pfx)
                File.WriteAllText(Path.Combine(dir, "smtpsink.crt"), "-----BEGIN CERTIFICATE-----" & vbLf &
                                  Convert.ToBase64String(raw, Base64FormattingOptions.InsertLineBreaks).Replace(vbCrLf, vbLf) & vbLf & "-----END CERTIFICATE-----" & vbLf)
            End If
            Return New X509Certificate2(pfx, "smtpsink", X509KeyStorageFlags.Exportable)
        End Function
    End Module

End Namespace
