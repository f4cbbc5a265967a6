' Opens StartUp on a test UI thread and follows each sign-on outcome. It checks the labels and
' button captions that sign-on leaves behind, the codes it writes to reject.log, and the programs
' it starts. Those programs are replaced by shell scripts that leave a file behind, so the tests
' can see that they ran and with which arguments.
Imports System.IO

Public Class StartUpTests

    <Fact>
    Public Sub SignOn_WithoutLicenceFile_OffersRetry()
        Ui.Run(Sub()
                   Clean()
                   Dim f = ShowStartUp()
                   Assert.Equal("&Retry...", f.cmd_continue.Text)
                   Assert.Equal("Unable To Detect Local License File...", f.lbl_msg.Text)
                   Assert.True(f.CMD_CON_MEN.Visible)
                   Assert.Contains("Error Code: -30", File.ReadAllText(app_dir & "reject.log"))
                   f.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub Retry_RunsSignOnAgain()
        Ui.Run(Sub()
                   Clean()
                   Dim f = ShowStartUp()
                   ' The licence is written only after the first sign-on has failed, so it is the
                   ' Retry click that reads it. WaitFor pumps messages until the rerun has set
                   ' lbl_user.
                   WriteLicence("TRAINING", expdate:="01/01/2020")
                   f.cmd_continue.PerformClick()
                   Assert.True(WaitFor(Function() f.lbl_user.Text = "Training License" & vbLf & "Expired" & vbLf))
                   Assert.Equal("&Retry...", f.cmd_continue.Text)
                   f.Close()
               End Sub)
    End Sub

    ''' <summary>Behind the check: a licence is read (sign-on refused), then Continue is set to start.</summary>
    <Fact>
    Public Sub Continue_StartsTheMainProgramAndCloses()
        Ui.Run(Sub()
                   Clean()
                   ' This script stands in for statman.exe and writes each argument it receives on
                   ' its own line.
                   WriteScript("statman.exe", "printf '%s\n' ""$@"" > " & app_dir & "args.txt")
                   WriteLicence("AcmeGas")
                   Dim f = ShowStartUp()
                   ' A Tag of 0 puts the button into its start mode, bypassing the refused
                   ' sign-on.
                   f.cmd_continue.Tag = 0
                   f.cmd_continue.PerformClick()
                   Assert.True(f.IsDisposed)
                   ' The licensee, written without a space, follows /-lic0 directly in one
                   ' argument, and the folder and node count from WriteLicence come next.
                   Assert.Equal({"/-lic0AcmeGas", "1234", "3", "99"}, File.ReadAllLines(app_dir & "args.txt"))
               End Sub)
    End Sub

    <Fact>
    Public Sub Cancel_SignsOffAndStartsTheUpdater()
        Ui.Run(Sub()
                   Clean()
                   WriteScript("sm_update.exe", "touch " & app_dir & "args.txt")
                   WriteLicence("Acme Gas")
                   Dim f = ShowStartUp()
                   For Each name In {"lic_valid.txt", "usr_log.txt"}
                       File.WriteAllText(app_dir & name, "")
                   Next
                   ' Writing the ini first gives Cancel a file to delete, so the check below on
                   ' sm_startup.ini means something.
                   sm_startup.access_code = "XBUAAAB"
                   sm_startup.Ini_IO(1)
                   f.cmd_close.PerformClick()
                   Assert.Equal("Closing StationManager...", f.lbl_msg.Text)
                   For Each name In {"lic_valid.txt", "usr_log.txt", "sm_startup.ini"}
                       Assert.False(File.Exists(app_dir & name), name)
                   Next
                   ' The updater runs as a separate process, so the test waits for the file its
                   ' script creates.
                   Assert.True(WaitFor(Function() File.Exists(app_dir & "args.txt")))
               End Sub)
    End Sub

    ''' <summary>Sign-on branches that refuse a licence file.</summary>
    <Fact>
    Public Sub SignOn_RefusesWithoutLicenceServer()
        Ui.Run(Sub()
                   Clean()
                   WriteLicence("Acme Gas")
                   Dim f = ShowStartUp()
                   Assert.Equal("Unable To Connect To License Server" & vbLf & "Check Your Internet Connection...", f.lbl_msg.Text)
                   ' The trailing CRLF makes sure the logged code is -1 itself and not a longer
                   ' code that starts with -1.
                   Assert.Contains("Error Code: -1" & vbCrLf, File.ReadAllText(app_dir & "reject.log"))
                   f.Close()

                   ' An offline licence (appxm.ini holding 1) whose days have run out.
                   Clean()
                   ' Five offline days counted from 01/01/2020 have long run out, which gives -34.
                   WriteLicence("Acme Gas", offdays:=5, datetime:="01/01/2020")
                   File.WriteAllText(app_dir & "appxm.ini", "1")
                   f = ShowStartUp()
                   Assert.Contains("Offline License Expired", f.lbl_user.Text)
                   Assert.Equal("An Internet Connection Is Required To Validate License...", f.lbl_msg.Text)
                   Assert.Contains("Error Code: -34", File.ReadAllText(app_dir & "reject.log"))
                   f.Close()
               End Sub)
    End Sub

End Class
