Imports System.IO

Public Class OrderLinkTests

    ''' <summary>
    ''' A DEMONSTRATION licence whose uninstall file is 11 days old is refused with the sales address in
    ''' lbl_user; a click on it opens the order page through the shell, a click on other text does not.
    ''' </summary>
    <Fact>
    Public Sub ExpiredDemonstration_LblUserClickOpensOrderPage()
        Dim uninstall As String = Left(app_dir, app_dir.Length - 4) & "uninstall/uninstall.xml"
        Directory.CreateDirectory(Path.GetDirectoryName(uninstall))
        File.WriteAllText(uninstall, "<uninstall/>")
        File.SetLastWriteTime(uninstall, Now.AddDays(-11))
        Ui.Run(Sub()
                   Clean()
                   WriteLicence("DEMONSTRATION")
                   Dim f = ShowStartUp()
                   Assert.Contains("Evaluation Period Expired", f.lbl_user.Text)
                   Assert.Contains("sales@vendor.example", f.lbl_user.Text)
                   Click(f.lbl_user)
                   f.lbl_user.Text = "Licensed To: Acme Gas"
                   Click(f.lbl_user)
                   f.Close()
               End Sub)
        Assert.Equal({"OPEN https://www.vendor.example"}, File.ReadAllLines(app_dir & "shell32.log"))
    End Sub

End Class
