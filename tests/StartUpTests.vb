Imports System.IO
Imports sm_startup.My.MyProject

Public Class StartUpTests

    <Fact>
    Public Sub SignOn_WithoutLicenceFile_OffersRetry()
        Ui.Run(Sub()
                   Clean()
                   Dim f = Forms.StartUp
                   f.Show()
                   Assert.True(WaitFor(Function() f.cmd_continue.Text = "&Retry..."))
                   Assert.Equal("Unable To Detect Local License File...", f.lbl_msg.Text)
                   Assert.True(f.CMD_CON_MEN.Visible)
                   Assert.Contains("Error Code: -30", File.ReadAllText(app_dir & "reject.log"))
                   f.Close()
               End Sub)
    End Sub

End Class
