'Stand-in for the licence mailbox's SMTP server, which is not to be had here. On localhost port 587 it
'offers STARTTLS with the certificate named on its command line, then AUTH LOGIN, taking any log-in (it
'stands in for the mailbox and grants no licence), takes MAIL, RCPT and DATA, saves each message as a
'file in the folder named on its command line, and answers QUIT.
'Usage: mono SmtpServer.exe CERTIFICATE.pfx MAIL_FOLDER
Module SmtpServer

    Sub Main(ByVal args() As String)
        Dim certificate As New Security.Cryptography.X509Certificates.X509Certificate2(args(0), "")
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 587)

        listener.Start()
        Console.WriteLine("SMTP stand-in on localhost:587, saving into {0}", args(1))
        Do
            Using client As Net.Sockets.TcpClient = listener.AcceptTcpClient()
                Try
                    Serve(client.GetStream(), certificate, args(1))
                Catch ex As Exception
                    Console.WriteLine("Session ended: {0}", ex.Message)
                End Try
            End Using
        Loop
    End Sub

    Private Sub Serve(ByVal stream As IO.Stream, ByVal certificate As Security.Cryptography.X509Certificates.X509Certificate, ByVal folder As String)
        Dim reader As New IO.StreamReader(stream)
        Dim writer As New IO.StreamWriter(stream) With {.NewLine = vbCrLf, .AutoFlush = True}
        Dim secure As Boolean = False

        writer.WriteLine("220 localhost ESMTP")
        Do
            Dim line As String = reader.ReadLine()
            If line Is Nothing Then Return
            Select Case line.Split(" "c)(0).ToUpperInvariant()
                Case "EHLO", "HELO"
                    writer.WriteLine("250-localhost")
                    writer.WriteLine(If(secure, "250 AUTH LOGIN", "250 STARTTLS"))
                Case "STARTTLS"
                    writer.WriteLine("220 Ready to start TLS")
                    Dim tls As New Net.Security.SslStream(stream)
                    tls.AuthenticateAsServer(certificate)
                    reader = New IO.StreamReader(tls)
                    writer = New IO.StreamWriter(tls) With {.NewLine = vbCrLf, .AutoFlush = True}
                    secure = True
                Case "AUTH"
                    'User name, then password: any log-in is taken
                    writer.WriteLine("334 VXNlcm5hbWU6")
                    reader.ReadLine()
                    writer.WriteLine("334 UGFzc3dvcmQ6")
                    reader.ReadLine()
                    writer.WriteLine("235 Authentication successful")
                Case "MAIL", "RCPT", "RSET", "NOOP"
                    writer.WriteLine("250 OK")
                Case "DATA"
                    Dim message As New Text.StringBuilder
                    writer.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                    line = reader.ReadLine()
                    While line <> "."
                        message.AppendLine(If(line.StartsWith(".."), line.Substring(1), line))
                        line = reader.ReadLine()
                    End While
                    IO.File.WriteAllText(IO.Path.Combine(folder, Date.Now.Ticks & ".eml"), message.ToString())
                    writer.WriteLine("250 OK: saved")
                Case "QUIT"
                    writer.WriteLine("221 Bye")
                    Return
                Case Else
                    writer.WriteLine("502 Command not implemented")
            End Select
        Loop
    End Sub

End Module
