' Serves update archives and licence-server files from an HttpListener on a free loopback port,
' and points both an update base address and lic_folder at it. The file table sets what each path
' returns: a stored entry comes back with a fixed Last-Modified header, and any other path gives
' 404. xUnit builds a new instance for each test and disposes it afterwards, so each test gets its
' own port and server thread, along with a fresh HttpClient in the shared http_client.
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports sm_startup

''' <summary>Update and licence-server downloads, behind the licence check, from a listener on 127.0.0.1.</summary>
Public Class UpdateTests
    Implements IDisposable

    Private ReadOnly listener As New HttpListener
    Private ReadOnly base As String
    Private ReadOnly files As New Dictionary(Of String, Byte())     ' a path that is not here gives 404
    ''' <summary>
    ''' 11 January 2026 at 12:00 UTC, so the day counts in the first test come out as whole days
    ''' plus a half.
    ''' </summary>
    Private ReadOnly last_modified As New Date(2026, 1, 11, 12, 0, 0, DateTimeKind.Utc)

    Public Sub New()
        ' Binding to port 0 lets the system choose a free port, which is then released for the
        ' HttpListener to use.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        base = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        listener.Prefixes.Add(base)
        listener.Start()
        Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
        app_path = app_dir
        ' Get_Vld_File and User_Log_IO download from lic_folder, so this makes them read from this
        ' listener.
        lic_folder = base
        http_client = New HttpClient
    End Sub

    Private Sub Serve()
        Try
            Do
                Dim ctx = listener.GetContext()
                Dim body As Byte() = Nothing
                ' Keys are stored without the leading slash, for example app_update.zip.
                If files.TryGetValue(ctx.Request.Url.AbsolutePath.TrimStart("/"c), body) Then
                    ' Format R is the RFC 1123 date form that HTTP headers use.
                    ctx.Response.AddHeader("Last-Modified", last_modified.ToString("R"))
                    ' A HEAD request gets the header but no body.
                    If ctx.Request.HttpMethod <> "HEAD" Then ctx.Response.OutputStream.Write(body, 0, body.Length)
                Else
                    ctx.Response.StatusCode = 404
                End If
                ' Closing sends the response, with the default status 200 unless 404 was set
                ' above.
                ctx.Response.Close()
            Loop
        Catch ex As Exception
            ' The listener was closed.
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the listener makes GetContext throw, which ends the Serve thread.
        listener.Close()
    End Sub

    ''' <summary>
    ''' The arguments come in pairs of entry name and text, and Zip() with no arguments gives an
    ''' empty archive. The archive has to be disposed before ToArray so that its closing directory
    ''' is written; leaveOpen True keeps the memory stream usable after that.
    ''' </summary>
    Private Shared Function Zip(ParamArray name_text() As String) As Byte()
        Using ms As New MemoryStream
            Using z As New ZipArchive(ms, ZipArchiveMode.Create, True)
                For i = 0 To name_text.Length - 1 Step 2
                    Using w As New StreamWriter(z.CreateEntry(name_text(i)).Open())
                        w.Write(name_text(i + 1))
                    End Using
                Next
            End Using
            Return ms.ToArray()
        End Using
    End Function

    Private Shared Function Lines(ParamArray text() As String) As Byte()
        ' Joins the lines with LF and adds a trailing LF after the last one.
        Return Encoding.ASCII.GetBytes(String.Join(vbLf, text) & vbLf)
    End Function

    <Fact>
    Public Sub CkFileUpdate_GivesTheDaysTheServerIsNewer()
        files("app_update.zip") = Zip()
        File.WriteAllText(app_dir & "prog.bin", "")
        File.SetLastWriteTimeUtc(app_dir & "prog.bin", New Date(2026, 1, 1, 0, 0, 0, DateTimeKind.Utc))
        ' From 1 January 00:00 to 11 January 12:00 is 10.5 days, and the result is 10, so only
        ' whole days are counted.
        Assert.Equal(10L, Ck_File_Update("prog.bin", base, "app_update.zip"))
        File.SetLastWriteTimeUtc(app_dir & "prog.bin", New Date(2026, 2, 1, 0, 0, 0, DateTimeKind.Utc))
        ' A local file newer than the server's copy gives 0, not a negative number.
        Assert.Equal(0L, Ck_File_Update("prog.bin", base, "app_update.zip"))
        Assert.Equal(-1L, Ck_File_Update("missing.bin", base, "app_update.zip"))
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            File.SetLastWriteTimeUtc(app_dir & "prog.bin", New Date(2025, 12, 30, 0, 0, 0, DateTimeKind.Utc))
            ' From 30 December to 11 January 12:00 is 12.5 days, giving 12 under a German culture
            ' too, so reading the header date does not depend on the current culture.
            Assert.Equal(12L, Ck_File_Update("prog.bin", base, "app_update.zip"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Async Function GetAppUpdate_UnpacksOverTheProgramFolderKeepingBak() As Task
        File.WriteAllText(app_dir & "data.txt", "old")
        ' Removing any leftover .bak makes sure the check below sees one made by this run.
        File.Delete(app_dir & "data.txt.bak")
        files("app_update.zip") = Zip("data.txt", "new")
        Assert.Equal(0S, Await Get_App_Update("app_update.zip", base))
        Assert.Equal("new", File.ReadAllText(app_dir & "data.txt"))
        Assert.Equal("old", File.ReadAllText(app_dir & "data.txt.bak"))
        Assert.False(File.Exists(app_dir & "app_update.zip"))
    End Function

    <Fact>
    Public Async Function GetFileUpdate_RefusesServerErrorsAndFilesThatAreNoZip() As Task
        File.Delete(app_dir & "upd.zip")
        ' With the path missing on the server (404), the result is -20.
        Assert.Equal(-20S, Await Get_File_Update("upd.zip", base))
        files("upd.zip") = Encoding.ASCII.GetBytes("not a zip")
        ' A body that is not a zip archive gives -21, and an empty archive gives -22.
        Assert.Equal(-21S, Await Get_File_Update("upd.zip", base))
        files("upd.zip") = Zip()
        Assert.Equal(-22S, Await Get_File_Update("upd.zip", base))
    End Function

    <Fact>
    Public Sub GetVldFile_And_UserLogIO_ReadTheServersFiles()
        ' lic and update_req are shared module state, so they are reset before the checks that
        ' depend on them.
        lic.opt = {0, 0, 0, 0}
        update_req = 0
        ' The version line comes first, followed by licensee, limit, node count and expiry date.
        ' The fields read here are offdays (7), the seventh line, and the four opt values, the
        ' last four lines.
        files("lic_valid.txt") = Lines("sm21.0", "Acme Gas", "5", "3", "12/31/2030", "1", "7", "01/01/2026", "1", "0", "1", "0")
        Assert.Equal(0S, Get_Vld_File())
        Assert.Equal(("Acme Gas", 5S, 3, "12/31/2030", 7S), (vld.licensee, vld.limit, vld.nodecnt, vld.expdate, vld.offdays))
        Assert.Equal({1S, 0S, 1S, 0S}, vld.opt)
        ' After the version line come maxcnt, a date and the user count, then a machine, name and
        ' date for each user. The users are stored from usr(1).
        files("usr_log.txt") = Lines("sm21.0", "4", "12/01/2026", "2", "PC1", "ann", "12/01/2026", "PC2", "bob", "12/02/2026")
        Assert.Equal(0S, User_Log_IO(0))
        Assert.Equal(4S, lic.maxcnt)
        Assert.Equal({"PC1", "ann", "PC2", "bob"}, {usr(1).machine, usr(1).name, usr(2).machine, usr(2).name})
        files("lic_valid.txt") = Lines("sm22.0")
        ' A version line that differs gives -99 and sets update_req to 1.
        Assert.Equal(-99S, Get_Vld_File())
        Assert.Equal(1S, update_req)
    End Sub

End Class
