Imports System.IO
Imports sm_startup.My.MyProject
Imports smtp_stub

Public Class ContactInfoTests

    Private ReadOnly mail_dir As String = app_dir & "mail"

    Public Sub New()
        Environment.SetEnvironmentVariable("SM_MAIL_HOST", "localhost")
        If Directory.Exists(mail_dir) Then Directory.Delete(mail_dir, True)
    End Sub

    ''' <summary>
    ''' With a licence file read (sign-on refused: no licence server), Join opens ContactInfo and Add Me
    ''' sends the registration mail to the stand-in.
    ''' </summary>
    <Fact>
    Public Sub Join_AddMe_SendsTheRegistrationMail()
        Dim server As New SmtpStub(mail_dir)
        server.Start()
        Try
            Ui.Run(Sub()
                       Clean()
                       WriteLicence("Acme Gas")
                       Dim f = ShowStartUp()
                       ' The form only appears during the Join click, so this timer fills it in
                       ' from inside that click's message loop. Each tick, every 100 ms, checks
                       ' whether ContactInfo is visible yet; once it is, the timer stops itself
                       ' first, so the fields are filled and Add Me is pressed only once.
                       Dim fill As New Windows.Forms.Timer With {.Interval = 100}
                       AddHandler fill.Tick, Sub()
                                                 Dim c = Forms.ContactInfo
                                                 If Not c.Visible Then Return
                                                 fill.Stop()
                                                 c.dat_first.Text = "Ann"
                                                 c.dat_last.Text = "Lee"
                                                 c.dat_email.Text = "Ann@Example.ORG"
                                                 c.cmd_add.PerformClick()
                                             End Sub
                       fill.Start()
                       Dim seen = Boxes(Sub() f.cmd_join.PerformClick())
                       ' Only the user list box appears, so the send itself raised no error box.
                       Assert.Equal({"StationManager User List..."}, seen)
                       f.Close()
                   End Sub)
        Finally
            server.Stop()
        End Try
        ' Single throws unless exactly one message was received, so it also proves that one Add Me
        ' sends one mail.
        Dim mail As String = File.ReadAllText(Directory.GetFiles(mail_dir).Single())
        ' The sender's display name is built from the first and last names, but both the From and
        ' To addresses are the account itself. The user's own address appears only in Reply-To and
        ' in the body.
        Assert.Contains("From: ""Ann Lee"" <" & SmtpStub.account & ">", mail)
        Assert.Contains("To: " & SmtpStub.account, mail)
        Assert.Contains("Reply-To: ann@example.org", mail)
        Assert.Contains("User Name: Ann Lee", mail)
        Assert.Contains("Email Address: ann@example.org", mail)
        ' The licensee comes from the licence file written above, even though sign-on was refused
        ' because there is no licence server.
        Assert.Contains("Licensed To: Acme Gas", mail)
    End Sub

    ''' <summary>Each refused entry is reported and sends nothing; a send with no server gives -6.</summary>
    <Fact>
    Public Sub ComposeEmail_RefusesBadEntries_AndReportsNoServer()
        Dim server As New SmtpStub(mail_dir)
        server.Start()
        Try
            Ui.Run(Sub()
                       Dim c = Forms.ContactInfo
                       c.Show()
                       Dim result As Short
                       ' Each row holds first name, last name, email and the expected code. A last
                       ' name that is only a space counts as missing (-2), and an address whose
                       ' domain has no dot is refused (-3).
                       For Each t In {({"", "Lee", "ann@example.org", "-1"}), ({"Ann", " ", "ann@example.org", "-2"}),
                                      ({"Ann", "Lee", "ann@example", "-3"})}
                           c.dat_first.Text = t(0)
                           c.dat_last.Text = t(1)
                           c.dat_email.Text = t(2)
                           Assert.Equal({"StationManagerError..."}, Boxes(Sub() result = c.Compose_Email()))
                           Assert.Equal(CShort(t(3)), result)
                       Next
                       ' None of the refused entries reached the server.
                       Assert.Empty(Directory.GetFiles(mail_dir))
                       server.Stop()
                       c.dat_email.Text = "ann@example.org"
                       Assert.Equal({"Email Error..."}, Boxes(Sub() result = c.Compose_Email()))
                       Assert.Equal(-6S, result)
                       c.Close()
                   End Sub)
        Finally
            ' Stopping the server again here covers a failure in the loop above that ended the run
            ' before the stop inside the test.
            server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ValidEmail_Rules()
        ' Valid_Email is called on a form that is never shown.
        Dim c As New sm_startup.ContactInfo
        For Each good In {"ann@example.org", "a.b-c_d@mail.example.co.uk", "ann@[127.0.0.1]", "ann@example.museum"}
            Assert.True(c.Valid_Email(good), good)
        Next
        ' Nothing must give False rather than throw. The other bad cases are a missing @, a domain
        ' with no dot, a doubled @ and a space before the @.
        For Each bad In {"", Nothing, "ann", "ann@example", "ann@@example.org", "ann example@x.org"}
            Assert.False(c.Valid_Email(bad), bad)
        Next
    End Sub

End Class
