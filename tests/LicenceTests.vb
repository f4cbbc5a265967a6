' Calls the program's licence, ini and access-code routines directly, with app_path pointed at the
' test folder. Each routine is checked for the codes it returns when its file is missing or
' unreadable, and for a correct round trip of what it writes.
Imports System.IO
Imports sm_startup

Public Class LicenceTests

    <Fact>
    Public Sub LocalLicIO_ReadsBackWhatItWrites_AndReportsMissingOrUnreadableFile()
        Clean()
        app_path = app_dir
        Dim lic As New Lic_Dat
        ' With no smlic.lic present, the result is -30, the same code that a sign-on with no
        ' licence file writes to reject.log.
        Assert.Equal(-30S, Local_Lic_IO(0, lic))
        WriteLicence("Acme Gas", expdate:="12/31/2030", offdays:=7, datetime:="06/01/2026")
        Assert.Equal(0S, Local_Lic_IO(0, lic))
        ' The folder, username and node count are the fixed values that WriteLicence always uses.
        Assert.Equal(("Acme Gas", "1234", "0", 3, "06/01/2026", "12/31/2030", 7S), (lic.licensee, lic.folder, lic.username,
                     lic.node_cnt, lic.datetime, lic.expdate, lic.offdays))
        Assert.Equal({0S, 0S, 0S, 0S}, lic.opt)
        ' Overwriting the file with short text makes it unreadable, which gives -31.
        File.WriteAllText(app_dir & "smlic.lic", "sm21.00x")
        Assert.Equal(-31S, Local_Lic_IO(0, lic))
    End Sub

    <Fact>
    Public Sub IniIO_ReadsBackTheStoredCode()
        Clean()
        app_path = app_dir
        access_code = "stale"
        ' With no ini file, the result is -1 and access_code is emptied, not left as it was.
        Assert.Equal(-1S, Ini_IO(0))
        Assert.Equal("", access_code)
        access_code = "XBUAAAB"
        Ini_IO(1)
        access_code = ""
        Assert.Equal(0S, Ini_IO(0))
        Assert.Equal("XBUAAAB", access_code)
    End Sub

    ''' <summary>Refused codes only: none, 01/01/2000 (past) and month 13.</summary>
    <Fact>
    Public Sub ValidAccessCode_RefusesEmptyPastAndImpossibleDates()
        For Each code In {"", "XBUAAAB", "XNUAAAB"}
            access_code = code
            Assert.Equal(-1S, Valid_Access_Code())
        Next
        ' Letters map case-insensitively to their place in the alphabet from 0, so a gives 0 and Z
        ' gives 25, while a digit comes back unchanged.
        Assert.Equal({"0", "25", "7"}, {Alpha_Val("a"), Alpha_Val("Z"), Alpha_Val("7")})
    End Sub

End Class
