' Stand-in for the SMTP server smtp.1and1.es:465 that AltaWeb mails through, so that it runs here.
' It listens on 127.0.0.1 with TLS from the connect, takes AUTH PLAIN and AUTH LOGIN against the
' accounts file (a "login;password" line each, read at each AUTH), and writes each message it
' accepts as one .eml file into the folder it is given.
' Usage: mono SmtpServer.exe certificate.pfx accounts.txt mailfolder [port]
Module Program
    ''' <summary>
    ''' Main fills these module fields once, before any session starts, then accepts loopback
    ''' connections forever, each handled by Serve on its own background thread. Serve keeps each
    ''' session's state: AUTH sets user, MAIL sets from and RCPT adds recipients. Each of MAIL, RCPT
    ''' and DATA is refused until the step before it has succeeded. DATA and RSET clear from and
    ''' recipients but keep user. Ask and Decode are used only in the AUTH exchanges.
    ''' </summary>
    Dim certificate As X509Certificate2
    Dim accounts As String
    Dim folder As String

    Sub Main(args As String())
        certificate = New X509Certificate2(args(0), "")
        accounts = args(1)
        folder = args(2)
        Directory.CreateDirectory(folder)
        Dim listener As New TcpListener(IPAddress.Loopback, If(args.Length > 3, CInt(args(3)), 465))
        listener.Start()
        Do
            Dim session As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
            session.Start(listener.AcceptTcpClient())
        Loop
    End Sub

    Sub Serve(client As Object)
        Try
            Using tls As New SslStream(client.GetStream())
                tls.AuthenticateAsServer(certificate)
                Dim reader As New StreamReader(tls, Encoding.UTF8)
                Dim writer As New StreamWriter(tls, New UTF8Encoding(False)) With {.AutoFlush = True, .NewLine = vbCrLf}
                Dim user As String = Nothing
                Dim from As String = Nothing
                Dim recipients As New List(Of String)
                writer.WriteLine("220 localhost ESMTP")
                Do
                    Dim line = reader.ReadLine()
                    If line Is Nothing Then Exit Do
                    Dim words = line.Split(" "c)
                    Select Case words(0).ToUpperInvariant()
                        Case "EHLO", "HELO"
                            writer.WriteLine("250-localhost" & vbCrLf & "250 AUTH PLAIN LOGIN")
                        Case "AUTH"
                            Dim login As String, password As String
                            If words(1).ToUpperInvariant() = "PLAIN" Then
                                Dim fields = Decode(If(words.Length > 2, words(2), Ask(reader, writer, "334 "))).Split(ChrW(0))
                                login = fields(1)
                                password = fields(2)
                            Else
                                login = Decode(If(words.Length > 2, words(2), Ask(reader, writer, "334 VXNlcm5hbWU6")))
                                password = Decode(Ask(reader, writer, "334 UGFzc3dvcmQ6"))
                            End If
                            If File.ReadAllLines(accounts).Contains(login & ";" & password) Then
                                user = login
                                writer.WriteLine("235 2.7.0 Authentication successful")
                            Else
                                writer.WriteLine("535 5.7.8 Authentication credentials invalid")
                            End If
                        Case "MAIL"
                            If user Is Nothing Then
                                writer.WriteLine("530 5.7.0 Authentication required")
                            Else
                                from = line
                                recipients.Clear()
                                writer.WriteLine("250 OK")
                            End If
                        Case "RCPT"
                            If from Is Nothing Then
                                writer.WriteLine("503 5.5.1 MAIL first")
                            Else
                                recipients.Add(line)
                                writer.WriteLine("250 OK")
                            End If
                        Case "DATA"
                            If recipients.Count = 0 Then
                                writer.WriteLine("503 5.5.1 RCPT first")
                            Else
                                writer.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                                Dim message As New StringBuilder()
                                line = reader.ReadLine()
                                While line <> "."
                                    message.Append(If(line.StartsWith("."), line.Substring(1), line)).Append(vbCrLf)
                                    line = reader.ReadLine()
                                End While
                                File.WriteAllText(Path.Combine(folder, DateTime.Now.Ticks & ".eml"), message.ToString())
                                from = Nothing
                                recipients.Clear()
                                writer.WriteLine("250 OK")
                            End If
                        Case "RSET"
                            from = Nothing
                            recipients.Clear()
                            writer.WriteLine("250 OK")
                        Case "NOOP"
                            writer.WriteLine("250 OK")
                        Case "QUIT"
                            writer.WriteLine("221 Bye")
                            Exit Do
                        Case Else
                            writer.WriteLine("502 5.5.2 Command not implemented")
                    End Select
                Loop
            End Using
        Catch ex As IOException
            ' the client went away
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        Finally
            client.Close()
        End Try
    End Sub

    Function Ask(reader As StreamReader, writer As StreamWriter, prompt As String) As String
        writer.WriteLine(prompt)
        Return reader.ReadLine()
    End Function

    Function Decode(base64 As String) As String
        Return Encoding.UTF8.GetString(Convert.FromBase64String(base64))
    End Function
End Module
