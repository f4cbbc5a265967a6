Option Compare Text

Imports System.Net.Mail
Imports System.Text.RegularExpressions

Public Class ContactInfo

#Region "Form Scope Variables..."
    Private tt As New ToolTip
#End Region

#Region "ToolTip Routines..."
    ''' <summary>
    ''' Closing without calling Compose_Email means no validation runs and nothing is sent.
    ''' </summary>
    Private Sub Cmd_Cancel_Click(sender As Object, e As EventArgs) Handles cmd_cancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The senders are typed as Object, so selectall is bound late at run time; selecting the whole
    ''' entry lets the user type over it in one go.
    ''' </summary>
    Private Sub Dat_DoubleClick(sender As Object, e As EventArgs) Handles dat_first.DoubleClick, dat_last.DoubleClick, dat_email.DoubleClick
        sender.selectall
    End Sub

    Private Sub Dat_GotFocus(sender As Object, e As EventArgs) Handles dat_first.GotFocus, dat_last.GotFocus, dat_email.GotFocus
        sender.selectall
    End Sub

    ''' <summary>
    ''' The form's single ToolTip instance gets one hint for each input control and button, set once
    ''' when the form loads.
    ''' </summary>
    Private Sub ContactInfo_Load(sender As Object, e As EventArgs) Handles Me.Load
        With tt
            .SetToolTip(cmd_cancel, "Click To Exit Without Submitting Contact Information")
            .SetToolTip(cmd_add, "Click To Submit Your Contact Informtation")
            .SetToolTip(dat_first, "Enter Your First Name")
            .SetToolTip(dat_last, "Enter Your Last Name")
            .SetToolTip(dat_email, "Enter Your Email Address")
        End With
    End Sub
#End Region

    Private Sub cmd_add_Click(sender As Object, e As EventArgs) Handles cmd_add.Click
        ' Compose_Email returns 0 on success and a negative code on any failure, so the form only
        ' closes and confirms after a successful send. On a validation failure the form stays open
        ' with focus on the bad field.
        If Compose_Email() >= 0 Then
            MsgBox("You Will Be Added To The User List - Thank You...", vbInformation + vbOKOnly,
                   "StationManager User List...")
            Me.Close()
        End If
    End Sub


    ''' <summary>
    ''' Returns -1 for a blank first name, -2 for a blank last name, -3 for an invalid address, -6
    ''' when sending fails, and 0 otherwise. The checks run in that order, so only the first problem
    ''' is reported.
    ''' </summary>
    Public Function Compose_Email() As Int16
        Dim NL As String = vbNewLine

        Dim rtrn As Short = 0

        Dim x_user_email As String = "news@calritec.example"
        Dim x_user_smtp_pw As String = "<SMTP_PASSWORD>"

        Dim x_mail_Host As String = If(Environment.GetEnvironmentVariable("SM_MAIL_HOST"), "smtp.office365.com")

        Dim x_mail_Subject As String = ""
        Dim x_mail_Msg As String = ""
        Dim x_mail_lic As String = ""

        Dim x_address_from As MailAddress
        Dim x_address_to As MailAddress
        Dim x_address_reply As String = ""

        Dim x_user_name As String = ""

        If String.IsNullOrWhiteSpace(dat_first.Text) Then
            MsgBox("Please Enter A First Name...", vbCritical + vbOKOnly, "StationManagerError...")
            dat_first.Focus()
            Return (-1)
        End If

        If String.IsNullOrWhiteSpace(dat_last.Text) Then
            MsgBox("Please Enter A Last Name...", vbCritical + vbOKOnly, "StationManagerError...")
            dat_last.Focus()
            Return (-2)
        End If

        ' For example, "Ann" and "Lee" give "Ann Lee". The parts are joined untrimmed and used
        ' both as the sender's display name and in the message body.
        x_user_name = dat_first.Text & " " & dat_last.Text

        x_address_reply = dat_email.Text.ToLower
        If Not Valid_Email(x_address_reply) Then
            MsgBox("A Valid Email Address Is Required...", vbCritical + vbOKOnly, "StationManagerError...")
            dat_email.Focus()
            Return (-3)
        End If

        ' This is paired with Set_App_Wait(0) below. The early validation returns happen before
        ' this call, and send errors are caught, so those paths never leave the wait state set.
        Set_App_Wait(-1)                                                                 'Set Wait Cursor...

        'Set EMAIL Routings...
        x_mail_lic = NL & NL
        x_mail_lic &= "User Name: " & x_user_name & NL
        x_mail_lic &= "Email Address: " & x_address_reply & NL
        x_mail_lic &= "Licensed To: " & lic.licensee & NL

        '...send license and support information...
        x_mail_Msg = "Please register the following user for the CALRITEC | StationManager mailing list."
        x_mail_Msg &= x_mail_lic

        ' The message goes from the account to itself, carrying the user's name as the display
        ' name. The user's own address appears only in Reply-To, so a reply reaches them.
        x_address_from = New MailAddress(x_user_email, x_user_name)
        x_address_to = New MailAddress(x_user_email)

        Dim mailmsg As New MailMessage(x_address_from, x_address_to)
        Dim smtper As SmtpClient

        mailmsg.Body = x_mail_Msg
        mailmsg.Subject = x_mail_Subject
        mailmsg.ReplyToList.Add(x_address_reply)

        smtper = New SmtpClient(x_mail_Host)

        smtper.UseDefaultCredentials = False
        smtper.Credentials = New System.Net.NetworkCredential(x_user_email, x_user_smtp_pw)
        ' On port 587, EnableSsl makes SmtpClient upgrade the connection with STARTTLS before it
        ' authenticates.
        smtper.Port = 587
        smtper.EnableSsl = True

        Try
            smtper.Send(mailmsg)
        Catch ex As Exception
            MsgBox("An Error Occurred - Check Internet Connection And Try Again...",
                   vbCritical + vbOKOnly, "Email Error...")
            ' Any exception from Send maps to -6, and rtrn stays 0 on success.
            rtrn = -6
        End Try
        mailmsg.Dispose()
        smtper.Dispose()

        Set_App_Wait(0)                                                                  'Reset The Wait Cursor...

        Return rtrn

    End Function

    Public Function Valid_Email(ByVal email As String) As Boolean
        Dim x_match As Boolean = False
        Dim x_Expression As String

        ' In VB, Nothing compares equal to "", so a null address takes the Else branch and never
        ' reaches Regex.IsMatch.
        If email <> "" Then

            x_Expression = "^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,}|[0-9]{1,3})(\]?)$"
            Try
                If Regex.IsMatch(email, x_Expression, RegexOptions.IgnoreCase) Then x_match = True
            Catch ex As Exception
                x_match = False
            End Try

        Else : x_match = False
        End If

        Return (x_match)

    End Function
End Class
