' Stand-in for the mail server that ContactInfo.Compose_Email sends to (see the README): a small SMTP
' server on 127.0.0.1:587 that speaks what SmtpClient uses (EHLO, STARTTLS with the self-signed
' certificate for localhost beside it, AUTH LOGIN, MAIL, RCPT, DATA, QUIT). It accepts only the login
' of the account that Compose_Email names, and writes each message it receives to a file of its own.
' Usage: mono smtp_stub.exe [mail folder]
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

Public Class SmtpStub

    Public Const account As String = "news@calritec.example"
    Public Const password As String = "<SMTP_PASSWORD>"

    Private ReadOnly mail_folder As String
    Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 587)
    Private ReadOnly cert As New X509Certificate2(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "localhost.pfx"), "")

    Public Sub New(folder As String)
        mail_folder = folder
    End Sub

    Public Shared Sub Main(args As String())
        Dim stub As New SmtpStub(If(args.Length > 0, args(0), "mail"))
        stub.Start()
        Console.WriteLine("Mail stand-in on 127.0.0.1:587, messages in " & Path.GetFullPath(stub.mail_folder))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub Start()
        Directory.CreateDirectory(mail_folder)
        listener.Start()
        Dim t As New Thread(AddressOf Accept) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub [Stop]()
        listener.Stop()
    End Sub

    Private Sub Accept()
        Try
            Do
                Dim client = listener.AcceptTcpClient()
                ThreadPool.QueueUserWorkItem(Sub() Serve(client))
            Loop
        Catch ex As SocketException
            ' The listener was stopped.
        End Try
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim strm As Stream = client.GetStream()
        Dim reader As New StreamReader(strm, Encoding.ASCII)
        Dim writer As New StreamWriter(strm, Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
        Dim tls As Boolean = False, authed As Boolean = False
        Try
            writer.WriteLine("220 localhost stand-in ready")
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                Dim verb As String = line.Split(" "c)(0).ToUpperInvariant()
                Select Case verb
                    Case "EHLO", "HELO"
                        writer.WriteLine("250-localhost")
                        If Not tls Then writer.WriteLine("250-STARTTLS")
                        writer.WriteLine("250 AUTH LOGIN")
                    Case "STARTTLS"
                        writer.WriteLine("220 Ready to start TLS")
                        Dim ssl As New SslStream(strm)
                        ssl.AuthenticateAsServer(cert)
                        strm = ssl
                        tls = True
                        reader = New StreamReader(strm, Encoding.ASCII)
                        writer = New StreamWriter(strm, Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
                    ' Any AUTH line starts the LOGIN exchange, whatever mechanism it names, where
                    ' a server uses the mechanism the client names. The login is also refused
                    ' unless STARTTLS came first.
                    Case "AUTH"
                        writer.WriteLine("334 " & B64("Username:"))
                        Dim user As String = Unb64(reader.ReadLine())
                        writer.WriteLine("334 " & B64("Password:"))
                        authed = tls AndAlso user = account AndAlso Unb64(reader.ReadLine()) = password
                        writer.WriteLine(If(authed, "235 Authentication successful", "535 Authentication failed"))
                    Case "MAIL", "RCPT"
                        writer.WriteLine(If(authed, "250 OK", "530 Authentication required"))
                    Case "DATA"
                        writer.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                        Dim msg As New StringBuilder
                        Do
                            line = reader.ReadLine()
                            If line Is Nothing OrElse line = "." Then Exit Do
                            If line.StartsWith("..") Then line = line.Substring(1)
                            msg.Append(line).Append(vbCrLf)
                        Loop
                        File.WriteAllText(Path.Combine(mail_folder, Now.Ticks & ".eml"), msg.ToString())
                        writer.WriteLine("250 OK: queued")
                    Case "QUIT"
                        writer.WriteLine("221 Bye")
                        Exit Do
                    ' An unknown command gets 250 OK here, where an SMTP server answers a command
                    ' it does not recognise with a 500 error.
                    Case Else
                        writer.WriteLine("250 OK")
                End Select
            Loop
        Catch ex As Exception
            Console.WriteLine("Mail stand-in: " & ex.Message)
        Finally
            client.Close()
        End Try
    End Sub

    Private Shared Function B64(s As String) As String
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(s))
    End Function

    Private Shared Function Unb64(s As String) As String
        Try
            Return Encoding.UTF8.GetString(Convert.FromBase64String(s))
        Catch ex As FormatException
            Return ""
        End Try
    End Function

End Class
