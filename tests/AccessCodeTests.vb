' Drives the AccessCode form the way a user reaches it, through StartUp's context button and its
' access code menu item. It submits each refused code and checks four things for each one: exactly
' one error box is shown, the form stays open with focus back on the entry box, access_code keeps
' its earlier value, and no ini file is written.
Imports System.IO
Imports sm_startup.My.MyProject

Public Class AccessCodeTests

    ''' <summary>
    ''' Empty, malformed and expired codes are refused through the form that the context menu opens.
    ''' </summary>
    <Fact>
    Public Sub RefusedCodes_KeepTheFormOpenAndWriteNothing()
        Ui.Run(Sub()
                   Clean()
                   Dim f = ShowStartUp()
                   f.CMD_CON_MEN.PerformClick()
                   f.menu_access_code.PerformClick()
                   Dim a = Forms.AccessCode
                   Assert.True(WaitFor(Function() a.Visible))
                   ' A known value set before submitting shows whether a refused submit puts the
                   ' old code back rather than leaving the typed text in access_code.
                   sm_startup.access_code = "before"
                   For Each code In {"", "hello", "XBUAAAB"}
                       a.dat_code.Text = code
                       Dim seen = Boxes(Sub() a.cmd_submit.PerformClick())
                       Assert.Equal({"Access Code Error..."}, seen)
                       Assert.True(a.Visible)
                       Assert.Same(a.dat_code, a.ActiveControl)
                       Assert.Equal("before", sm_startup.access_code)
                       ' Clean removed the ini beforehand, so the file can only appear if a
                       ' refused code still reached Ini_IO(1).
                       Assert.False(File.Exists(app_dir & "sm_startup.ini"))
                   Next
                   a.Close()
                   f.Close()
               End Sub)
    End Sub

End Class
