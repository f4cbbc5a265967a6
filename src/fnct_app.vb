' Validates a software license when the launcher starts and removes this machine's user-log entry
' when it closes, keeping all state in module-level fields shared by every routine. Startup_Open
' awaits Sign_On, which reads the binary local license through Local_Lic_IO and downloads server
' validation data into vld with Get_Vld_File. Sign_On then registers this machine in the server
' user log through User_Log_IO, saves the license back, and compares program files with the update
' server through Ck_File_Update and Get_App_Update. Sign_Off later removes the same log entry and
' rewrites the license. Routines report failure as negative Short codes and append detail to
' reject_msg, which Reject_IO writes to a local log; Sign_On must run first because it sets
' app_path, lic_folder and app_root and creates http_client. Option Compare Text makes the
' module's = and Select Case string comparisons case-insensitive.
Option Compare Text
Imports System.Globalization
Imports System.Collections
Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.IO.Compression

Module fnct_app
    'Global Variables
    Public app_path As String
    Public close_ok As Short
    ''' <summary>
    ''' Set to 1 when Sign_On reaches the end of its online path or Sign_Off rewrites the license,
    ''' and cleared on the offline and duplicate-instance paths; Sign_On appends the user-limit line
    ''' to the status text only while it is nonzero.
    ''' </summary>
    Public update_ftp As Short
    ''' <summary>
    ''' Get_Vld_File sets this to 1 before each request and to 0 when the request throws, so 0 means
    ''' the server could not be reached; Sign_On then skips the user-log step.
    ''' </summary>
    Public online_ok As Short
    ''' <summary>
    ''' Nonzero when a program update must be installed: Get_Vld_File sets it for an unrecognized
    ''' validation version, and Sign_On sets it when an update check fails. While it is set,
    ''' Startup_Open disables Continue and Sign_Off leaves the server user log alone; end_sub clears
    ''' it for codes -96, -97 and -99.
    ''' </summary>
    Public update_req As Short
    ''' <summary>
    ''' Server folder URL for this license's validation and user-log files, built by Sign_On from
    ''' the license root, prog_id and lic_cid and ending in a slash so file names can be appended.
    ''' </summary>
    Public lic_folder As String = ""
    Public lic_name As String = ""
    ''' <summary>
    ''' Numeric license folder id taken from lic.folder after a successful read; Sign_Off does
    ''' nothing while it is still empty.
    ''' </summary>
    Public lic_cid As String = ""
    Public xm_ck As Short = 0       'Deprecated
    Public Const xm_file As String = "appxm.ini"    'Deprecated
    Public ver_no_lic As String = ""
    Public ver_no_vld As String = ""
    Public ver_no_usr As String = ""
    ''' <summary>
    ''' Set to pid_sm21 when the local license version matches, then replaced by the first four
    ''' characters of the validation version once the server answers; it selects the server folders
    ''' and is sent as the pid request header.
    ''' </summary>
    Public prog_id As String = ""
    Public lic As Lic_Dat
    Public vld As Vld_Dat
    ''' <summary>
    ''' Entries sit at indices 1 through the count, leaving index 0 and the top slot empty, which is
    ''' why callers subtract 1 from GetUpperBound(0) to get the number of users.
    ''' </summary>
    Public usr() As Usr_Dat     'UBound = num_usr + 1
    ''' <summary>
    ''' Recorded only after the local license reads successfully; Startup_Open enables its join
    ''' button when contact_licensee is not empty.
    ''' </summary>
    Public contact_licensee As String
    Public contact_cid As String
    Public verno_reject As String = ""
    Public reject_msg As String = ""
    Public temp_ok As Short = 0
    ''' <summary>
    ''' Second line of the startup ini, loaded by Ini_IO(0) only when the first line equals
    ''' verno_lic_bin, and decoded by Valid_Access_Code into days of temporary access.
    ''' </summary>
    Public access_code As String = ""
    ''' <summary>
    ''' Version strings written into and compared with the leading line of the startup ini
    ''' (verno_lic_bin), the validation file (verno_vld) and the user log (verno_usr); Local_Lic_IO
    ''' reads the binary file against its own constant with the same text. A mismatch leaves
    ''' access_code empty, returns -99 from Get_Vld_File or returns -98 from User_Log_IO.
    ''' </summary>
    Public Const verno_lic_bin As String = "sm21.00"
    Public Const verno_lic_usr As String = "sm21.00"
    Public Const verno_vld As String = "sm21.0"
    Public Const verno_usr As String = "sm21.0"
    Public Const pid_sm21 As String = "sm21"
    ''' <summary>
    ''' Created by Sign_On with a 60-second timeout, cid and verno headers and a no-cache directive,
    ''' then shared by every download, upload and HEAD request in the module; Sign_Off disposes it.
    ''' </summary>
    Public http_client As HttpClient
    Public lic_root As String = ""
    ''' <summary>
    ''' Server folder holding update archives, set only when Get_Vld_File succeeds; Ck_File_Update
    ''' and Get_File_Update append archive names to it.
    ''' </summary>
    Public app_root As String = ""

    'Global Constants
    Public Const reject_file As String = "reject.log"
    Public Const usr_file As String = "usr_log.txt"
    ''' <summary>
    ''' Binary license file in app_path, read and written by Local_Lic_IO.
    ''' </summary>
    Public Const lic_file As String = "smlic.lic"
    ''' <summary>
    ''' Local copies of the validation and user-log files; Sign_On and Sign_Off delete them on entry
    ''' and exit so a copy left by an earlier run is not reused.
    ''' </summary>
    Public Const vld_file As String = "lic_valid.txt"
    Public Const opn_file As String = "lic_open.txt"
    ''' <summary>
    ''' Base URLs for license files, update archives and the handler that receives the rewritten
    ''' user log as multipart form data.
    ''' </summary>
    Public Const http_root_lic As String = "https://www.license-server.example/app_support/"
    Public Const http_root_upd As String = "https://www.license-server.example/app_support/"
    Public Const http_handler As String = "https://www.license-server.example/app_support/http_upload.aspx"
    ''' <summary>
    ''' Page opened by Show_Order.
    ''' </summary>
    Public Const http_order_pdf As String = "https://www.vendor.example"

    ''' <summary>
    ''' Process name Sign_On looks for to refuse a second running instance.
    ''' </summary>
    Public Const app_file As String = "statman"
    Public Const app_name As String = "StationManager"
    Public Const startup_exe As String = "sm_startup"
    ''' <summary>
    ''' Startup ini in app_path holding the version line and the temporary access code.
    ''' </summary>
    Public Const startup_ini As String = "sm_startup.ini"
    Public Const update_exe As String = "sm_update.exe"
    ''' <summary>
    ''' Archive name checked and downloaded from app_root for program updates; Unzip_File_Update
    ''' deletes it after extraction.
    ''' </summary>
    Public Const update_app As String = "app_update.zip"

    Public Const msg_ask_ok As MessageBoxButtons = MessageBoxButtons.OK
    Public Const msg_ask_yn As MessageBoxButtons = MessageBoxButtons.YesNo
    Public Const msg_icon_err As MessageBoxIcon = MessageBoxIcon.Error
    Public Const msg_icon_info As MessageBoxIcon = MessageBoxIcon.Information
    Public Const msg_icon_warn As MessageBoxIcon = MessageBoxIcon.Warning
    Public Const msg_rtrn_y As Short = 6
    ''' <summary>
    ''' Length of the evaluation period for the DEMONSTRATION license, counted from the modification
    ''' time of the uninstall file.
    ''' </summary>
    Public Const demo_days As Short = 10
    Public Const color_red As Long = 255

    'Procedures
    Sub Set_App_Wait(ByRef ACTION As Short)
        ' -1 shows the wait cursor and any other value restores the default.
        Select Case ACTION
            Case = -1
                Cursor.Current = Cursors.WaitCursor     'Start Wait Cursor
            Case Else
                Cursor.Current = Cursors.Default        'End Wait Cursor
        End Select
    End Sub

    ''' <summary>
    ''' Builds a string of CNT spaces; 0 or a negative count yields an empty string. Local_Lic_IO
    ''' relies on it to size a variable before FileGet, because in Binary mode FileGet fills a
    ''' variable-length string with as many characters as it already holds.
    ''' </summary>
    Function Init_Str(ByVal CNT As Short) As String
        Dim i As Short
        Init_Str = ""
        For i = 1 To CNT
            Init_Str = Init_Str + " "
        Next i
    End Function

    ''' <summary>
    ''' Reads (action 0) or writes (action 1) app_path &amp; lic_file through the passed structure;
    ''' any other action returns 0 and touches nothing. Record order: seven-character version text,
    ''' Short length then licensee text, folder and username as Long numbers, node_cnt as Integer,
    ''' Short length then datetime, Short length then expdate, offdays and status as Shorts, then
    ''' four Boolean option flags. Returns 0, -30 if the file is missing, -31 on a read error and
    ''' -33 on a write error, with the exception text in reject_msg.
    ''' </summary>
    Function Local_Lic_IO(ByVal action As Short, ByRef lic As Lic_Dat) As Short
        Dim i, lic_dat_len, lic_exp_date_len, lic_date_len As Short
        Dim ts_len As Long
        ' Version text the reader accepts; a file starting with anything else still returns 0 but
        ' leaves every later field of lic unset.
        Const verno_23_bin As String = "sm21.00"

        Local_Lic_IO = 0
        Select Case action
            Case = 0                                'Read Local License File From Disk
                If Not File.Exists(app_path & lic_file) Then
                    Local_Lic_IO = -30
                Else
                    Dim lic_ptr As Short
                    Try
                        lic_ptr = FreeFile()
                        FileSystem.FileOpen(lic_ptr, app_path & lic_file, OpenMode.Binary)
                        ' Seeding seven characters makes FileGet read exactly the seven-character
                        ' version prefix.
                        lic.verno = "sm21.00"
                        FileGet(lic_ptr, lic.verno, , False)
                        Select Case lic.verno
                            Case = verno_23_bin
                                ' Each text field is preceded by its Short length, which sizes the
                                ' buffer through Init_Str before the text itself is read.
                                FileGet(lic_ptr, lic_dat_len)
                                lic.licensee = fnct_app.Init_Str(lic_dat_len)
                                FileGet(lic_ptr, lic.licensee, , False)
                                ' Folder and username are stored as Long numbers and turned back
                                ' into text, so leading zeros are not kept: a folder written from
                                ' 0042 reads back as 42.
                                FileGet(lic_ptr, ts_len)
                                lic.folder = Format(ts_len)
                                FileGet(lic_ptr, ts_len)
                                lic.username = Format(ts_len)
                                FileGet(lic_ptr, lic.node_cnt)
                                FileGet(lic_ptr, lic_date_len)
                                lic.datetime = fnct_app.Init_Str(lic_date_len)
                                FileGet(lic_ptr, lic.datetime, , False)
                                ' Trim undoes the single space the writer stores for an empty
                                ' datetime.
                                lic.datetime = Trim(lic.datetime)
                                FileGet(lic_ptr, lic_exp_date_len)
                                lic.expdate = fnct_app.Init_Str(lic_exp_date_len)
                                FileGet(lic_ptr, lic.expdate, , False)
                                lic.expdate = Trim(lic.expdate)
                                FileGet(lic_ptr, lic.offdays)
                                FileGet(lic_ptr, lic.status)
                                ' The BitArray only serves as a Boolean holder; each flag is read
                                ' as a Boolean and stored in lic.opt as 1 for True or 0 for False.
                                Dim lbl_bt As BitArray = New BitArray(4)
                                ReDim lic.opt(lbl_bt.Count - 1)
                                For i = 0 To lbl_bt.Count - 1
                                    FileGet(lic_ptr, lbl_bt(i))
                                    lic.opt(i) = Convert.ToInt16(lbl_bt.Get(i))
                                Next i
                        End Select

                    Catch ex As Exception
                        Local_Lic_IO = -31
                        reject_msg = ex.GetBaseException().Message
                    Finally
                        ' Runs on every path, so the file number from FreeFile is released even
                        ' after a read error.
                        FileClose(lic_ptr)
                    End Try
                End If
            ' The version written is ver_no_lic, so the file reads back only while that field
            ' equals the reader's version text.
            Case = 1                                'Write Local License File
                Dim lic_ptr As Short
                Try
                    lic_ptr = FreeFile()
                    FileOpen(lic_ptr, app_path & lic_file, OpenMode.Binary)
                    FilePut(lic_ptr, ver_no_lic, , False)
                    lic_dat_len = Len(lic.licensee)
                    FilePut(lic_ptr, lic_dat_len)
                    FilePut(lic_ptr, lic.licensee, , False)
                    ' CLng requires folder and username to be numeric text; otherwise the write
                    ' stops with -33, leaving whatever bytes were already written.
                    ts_len = CLng(lic.folder)
                    FilePut(lic_ptr, ts_len)
                    ts_len = CLng(lic.username)
                    FilePut(lic_ptr, ts_len)
                    FilePut(lic_ptr, lic.node_cnt)
                    Dim ts_dt As String
                    ts_dt = lic.datetime
                    lic_date_len = Len(ts_dt)
                    ' An empty datetime is written as a single space with length 1; the reader
                    ' trims it back to an empty string.
                    If lic_date_len = 0 Then lic_date_len = (1) : ts_dt = (" ")
                    FilePut(lic_ptr, lic_date_len)
                    FilePut(lic_ptr, ts_dt, , False)
                    ' An empty expdate is written with length 0 and reads back as an empty string.
                    lic_exp_date_len = Len(lic.expdate)
                    FilePut(lic_ptr, lic_exp_date_len)
                    FilePut(lic_ptr, lic.expdate, , False)
                    FilePut(lic_ptr, lic.offdays)
                    FilePut(lic_ptr, lic.status)
                    ' lic.opt needs at least four elements; each value is converted to Boolean, so
                    ' any nonzero option is stored as True and reads back as 1, for example 2
                    ' becomes 1.
                    Dim lbl_bt As BitArray = New BitArray(4)
                    For i = 0 To lbl_bt.Count - 1
                        lbl_bt.Set(i, lic.opt(i))
                        FilePut(lic_ptr, lbl_bt(i))
                    Next i
                Catch ex As Exception
                    ' Unlike the read path, the write appends to reject_msg instead of replacing
                    ' it.
                    reject_msg = reject_msg & vbLf & ex.GetBaseException().Message
                    Local_Lic_IO = -33
                Finally
                    FileClose(lic_ptr)
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Runs when the launcher closes. It clears lic and usr, deletes the local validation and user
    ''' files, and drops the startup ini once Valid_Access_Code reports no remaining days. For
    ''' licenses other than DEMONSTRATION and TRAINING, unless xm_file holds a nonzero number, it
    ''' reads the local license, downloads the user log, removes the entry whose machine and name
    ''' match this machine and lic.username, uploads the rest, and saves the license with a blanked
    ''' datetime. Nothing happens while lic_cid is empty.
    ''' </summary>
    Sub Sign_Off()
        Dim lic_ptr, i, ts_cnt As Short
        Set_App_Wait(-1)                            'Start Wait Cursor
        'Set App Path
        app_path = My.Application.Info.DirectoryPath
        If Right(app_path, 1) <> "\" Then
            app_path = app_path & "\"
        End If
        lic = New Lic_Dat
        ReDim usr(-1)
        ts_cnt = 0
        contact_licensee = ""
        contact_cid = ""
        StartUp.lbl_msg.Text = "Closing StationManager..."
        System.Windows.Forms.Application.DoEvents()
        If lic_cid <> "" Then
            'Remove Server Validation File, User File And Expired Access File
            Try
                If File.Exists(app_path & vld_file) Then
                    File.Delete(app_path & vld_file)
                End If
                If File.Exists(app_path & usr_file) Then
                    File.Delete(app_path & usr_file)
                End If
                If File.Exists(app_path & startup_ini) Then
                    ' Valid_Access_Code returns -1 for an empty, unparsable or past access code,
                    ' and the ini is then removed; an exception from a short code is absorbed by
                    ' the surrounding Try.
                    Dim x As Short = Valid_Access_Code()
                    If x < 0 Then File.Delete(app_path & startup_ini)
                End If
            Catch : End Try
            Dim ts_name As String : ts_name = UCase(lic_name)
            If ts_name <> "DEMONSTRATION" And ts_name <> "TRAINING" Then
                'Check xm_file
                If File.Exists(app_path & xm_file) Then
                    Try
                        lic_ptr = FreeFile()
                        FileOpen(lic_ptr, app_path & xm_file, OpenMode.Input)
                        Input(lic_ptr, ts_cnt)
                        FileClose(lic_ptr)
                        If ts_cnt <> 0 Then GoTo clean_up
                    Catch : End Try
                End If
                ' Reloads the license from disk because lic was reset at the start of this
                ' routine.
                If Local_Lic_IO(0, lic) = 0 Then    'Create Updated Local License Information
                    Dim ts_cid As Long : ts_cid = CLng(lic_cid)
                    ' The server log is rewritten only when the download succeeded and no program
                    ' update is pending.
                    If Not (User_Log_IO(0) < 0 Or update_req <> 0) Then   'Added second clause 5/28/2023
                        'Create Updated User File
                        Dim ts_max As Short : ts_max = usr.GetUpperBound(0) - 1
                        Dim ts_mnm As String : ts_mnm = Environment.MachineName
                        Dim ts_unm As String : ts_unm = lic.username
                        Dim ts_usr As Short : ts_usr = 0
                        Dim ts_tmax As Short
                        For i = 1 To ts_max
                            ' lic.username holds the name field Sign_On wrote for this machine's
                            ' entry, so a match on both machine and name finds the entry to drop.
                            If usr(i).machine = ts_mnm And usr(i).name = ts_unm Then
                                ts_usr = i
                                Exit For
                            End If
                        Next i
                        ' When no entry matches, no local file is written, so the upload below
                        ' cannot open it and the license is left as it was.
                        If ts_usr <> 0 Then
                            ' New user count after removing this machine, kept at 0 or above.
                            ts_tmax = ts_max - 1
                            If ts_tmax < 0 Then ts_tmax = 0
                            Try
                                lic_ptr = FreeFile()
                                FileOpen(lic_ptr, app_path & usr_file, OpenMode.Output)
                                PrintLine(lic_ptr, verno_usr)
                                PrintLine(lic_ptr, lic.maxcnt)
                                ' The header line carries today's date in invariant MM/dd/yyyy
                                ' form; User_Log_IO skips this line when reading.
                                PrintLine(lic_ptr, Now.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture))
                                PrintLine(lic_ptr, ts_tmax)
                                ' Copies every entry except the matched one, keeping the machine,
                                ' name and datetime order that User_Log_IO reads.
                                For i = 1 To ts_max
                                    If i <> ts_usr Then
                                        PrintLine(lic_ptr, usr(i).machine)
                                        PrintLine(lic_ptr, usr(i).name)
                                        PrintLine(lic_ptr, usr(i).datetime)
                                    End If
                                Next i
                            Catch ex As Exception
                                reject_msg = ex.GetBaseException().Message
                                ' On a write failure the routine skips both the upload and the
                                ' license save.
                                GoTo clean_up
                            Finally
                                FileClose(lic_ptr)
                            End Try
                        End If
                        ' The license is saved only after the upload succeeds; User_Log_IO(1)
                        ' posts the local file written just above.
                        If User_Log_IO(1) >= 0 Then
                            ' A blank datetime is stored as a single space and trims to an empty
                            ' string on the next read, which Sign_On's offline branch treats as no
                            ' recorded sign-on.
                            lic.datetime = (" ")
                            If Local_Lic_IO(1, lic) = 0 Then
                                update_ftp = 1
                            End If
                        End If
                    End If
                End If
' Cleanup shared by the normal path and the early jumps: it discards the user array, disposes
' http_client and deletes the local copies again. Because the label sits inside the licensee
' check, DEMONSTRATION and TRAINING licenses skip it.
clean_up:
                'CleanUp
                Set_App_Wait(0)
                Try
                    usr = Nothing
                    ' Inside a Try because http_client is still Nothing if Sign_On stopped before
                    ' creating it.
                    http_client.Dispose()
                Catch : End Try
                Try     'Added for re-sign_on()
                    If File.Exists(app_path & vld_file) Then
                        File.Delete(app_path & vld_file)
                    End If
                    If File.Exists(app_path & usr_file) Then
                        File.Delete(app_path & usr_file)
                    End If
                Catch : End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens http_order_pdf through the Windows shell when lbl_str contains the sales contact
    ''' address, matched case-insensitively; shell errors are ignored. Sign_On places that address
    ''' in the demonstration and renewal messages.
    ''' </summary>
    Sub Show_Order(ByVal lbl_str As String)
        If InStr(1, lbl_str, "sales@vendor.example", vbTextCompare) Then
            Try
                Const SW_SHOW As Integer = 1
                fnct_win_api.ShellExecute(StartUp.Handle.ToInt32, "OPEN",
                http_order_pdf,
                    "", "", SW_SHOW)
            Catch : End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns -2, with the exception text in reject_msg, when opening hlp_path fails, and -3 when
    ''' it opens; the app_path parameter hides the module field inside this routine.
    ''' </summary>
    Function Update_Support(ByVal app_path As String) As Short
        'Check If Update To update_file Is Required - Notify User
        Update_Support = 0
        Dim ts_lin As String = ""
        Dim hlp_path As String = ""
        Dim file_ptr As Integer
        StartUp.lbl_msg.Text = "Checking Support Files For Updates..."
        System.Windows.Forms.Application.DoEvents()
        Try
            file_ptr = FreeFile()
            FileOpen(file_ptr, hlp_path, OpenMode.Input)
            Input(file_ptr, ts_lin)
        Catch ex As Exception
            reject_msg = ex.GetBaseException.Message
            Return -2        'Unable To Detect help_file
        Finally
            FileClose(file_ptr)
        End Try
        Return -3
    End Function

    ''' <summary>
    ''' Downloads lic_folder &amp; vld_file and fills vld from its lines in order: version,
    ''' licensee, user limit, node count, expiry date, status, offline days, base date, then one
    ''' option value per remaining line. Numeric lines are converted implicitly, so text that is not
    ''' a number throws and is reported like a connection failure. Returns 0, -99 for an
    ''' unrecognized version (also setting update_req), -2 for an HTTP error status and -1 for any
    ''' exception, which also clears online_ok.
    ''' </summary>
    Function Get_Vld_File() As Short
        Dim i As Short
        Get_Vld_File = 0
        online_ok = 1
        Try
            ' Blocking on .Result keeps the routine synchronous, so the calling UI thread waits up
            ' to the client's 60-second timeout.
            Using vld_resp = http_client.GetAsync(lic_folder & vld_file).Result
                If vld_resp.IsSuccessStatusCode Then
                    Using vld_strm = vld_resp.Content.ReadAsStreamAsync.Result
                        Using vld_reader = New StreamReader(vld_strm)
                            vld.verno = vld_reader.ReadLine
                            Select Case vld.verno
                                Case = verno_vld
                                    vld.licensee = vld_reader.ReadLine
                                    vld.limit = vld_reader.ReadLine
                                    vld.nodecnt = vld_reader.ReadLine
                                    vld.expdate = vld_reader.ReadLine
                                    vld.status = vld_reader.ReadLine
                                    vld.offdays = vld_reader.ReadLine
                                    vld.basedate = vld_reader.ReadLine
                                    ' vld.opt is sized to match lic.opt, so Local_Lic_IO must
                                    ' already have read the four flags; a fifth option line
                                    ' overruns the array and is caught as -1.
                                    ReDim vld.opt(lic.opt.Count - 1)
                                    i = 0
                                    Do While vld_reader.Peek() >= 0
                                        vld.opt(i) = vld_reader.ReadLine
                                        i += 1
                                    Loop
                                Case Else
                                    update_req = 1
                                    Get_Vld_File = -99
                            End Select
                        End Using
                    End Using
                Else
                    ' Status code, reason and request are appended so Reject_IO can log why the
                    ' server refused.
                    reject_msg = reject_msg & vbLf & "Server Error " & CInt(vld_resp.StatusCode) &
                    ": " & vld_resp.ReasonPhrase
                    reject_msg = reject_msg & vbLf & vld_resp.RequestMessage.ToString
                    Get_Vld_File = -2
                End If
            End Using
        Catch ex As Exception
            reject_msg = reject_msg & vbLf & ex.GetBaseException.Message
            Get_Vld_File = -1 'unable to create stream - probably offline
            online_ok = 0
        End Try
    End Function

    ''' <summary>
    ''' Action 0 downloads the server user log into usr and lic.maxcnt; action 1 uploads app_path
    ''' &amp; usr_file to http_handler. The log holds a version line, the highest user count, a date
    ''' line, the current count, then machine, name and datetime lines for each user. Returns 0, -98
    ''' for an unknown version, -13 or -19 for HTTP error statuses, and -12 or -18 when the request
    ''' or local file access throws.
    ''' </summary>
    Function User_Log_IO(ByVal action As Short) As Short
        Dim u As Short

        User_Log_IO = 0
        Select Case action
            Case 0      'Read User Log File
                Try
                    Using usr_resp = http_client.GetAsync(lic_folder & usr_file).Result
                        If usr_resp.IsSuccessStatusCode Then
                            Using usr_strm = usr_resp.Content.ReadAsStreamAsync.Result
                                Using usr_reader = New StreamReader(usr_strm, System.Text.Encoding.Default)
                                    If usr_reader.ReadLine() = verno_usr Then
                                        ' The highest-count and count lines are converted
                                        ' implicitly to Short, so non-numeric text throws and
                                        ' returns -12.
                                        lic.maxcnt = usr_reader.ReadLine()
                                        usr_reader.ReadLine()
                                        Dim usr_max As Short = usr_reader.ReadLine()
                                        ' Reserves a slot on each side: a count of 2 gives usr(0
                                        ' To 3) with users at 1 and 2, and a count of 0 gives
                                        ' bounds 0 to 1 with no users.
                                        ReDim usr(usr_max + 1)
                                        For u = 1 To usr_max
                                            ' If the file ends early, ReadLine returns Nothing and
                                            ' the field ends up Nothing despite the reset to an
                                            ' empty string.
                                            usr(u).machine = ""
                                            usr(u).machine = usr_reader.ReadLine
                                            usr(u).name = ""
                                            usr(u).name = usr_reader.ReadLine
                                            usr(u).datetime = ""
                                            usr(u).datetime = usr_reader.ReadLine
                                        Next u
                                    Else
                                        User_Log_IO = -98 'Unrecognized usr log version
                                    End If
                                End Using
                            End Using
                        Else
                            reject_msg = reject_msg & vbLf & "Server Error " & CInt(usr_resp.StatusCode) &
                                ": " & usr_resp.ReasonPhrase
                            reject_msg = reject_msg & vbLf & usr_resp.RequestMessage.ToString
                            User_Log_IO = -13 'Unable to Get usr log
                        End If
                    End Using
                Catch ex As Exception
                    reject_msg = reject_msg & vbLf & ex.GetBaseException.Message
                    User_Log_IO = -12 'Unable to Connect to usr log
                End Try
            Case = 1                           'Write User Log File
                Try
                    ' The local file must already have been written by Sign_On or Sign_Off; a
                    ' missing file throws on open and returns -18.
                    Using usr_strm As Stream = New FileStream(app_path & usr_file, FileMode.Open, FileAccess.Read)
                        Using usr_cont = New StreamContent(usr_strm)
                            Using formData = New MultipartFormDataContent
                                ' Sent under the form field name file, with usr_file as the file
                                ' name.
                                formData.Add(usr_cont, "file", usr_file)
                                Using usr_resp = http_client.PostAsync(http_handler, formData).Result
                                    If Not usr_resp.IsSuccessStatusCode Then
                                        reject_msg = reject_msg & vbLf & "Server Error " & CInt(usr_resp.StatusCode) &
                                        ": " & usr_resp.ReasonPhrase
                                        reject_msg = reject_msg & vbLf & usr_resp.RequestMessage.ToString
                                        User_Log_IO = -19 'Unable to Upload user log
                                    End If
                                End Using
                            End Using
                        End Using
                    End Using
                Catch ex As Exception
                    reject_msg = reject_msg & vbLf & ex.GetBaseException.Message
                    User_Log_IO = -18 'Unable to Connect to user log
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Sends a HEAD request for update_path &amp; update_file and compares the server's
    ''' Last-Modified time with the modification time of app_path &amp; local_file. Returns the
    ''' whole days by which the server file is newer, or 0 when it is not newer; -1 when the local
    ''' file is missing, -2 when its time cannot be read, -4 when the request throws and -5 when no
    ''' Last-Modified value comes back. A date that fails to parse only sets ts_days to -3, so the
    ''' function then returns 0.
    ''' </summary>
    Function Ck_File_Update(ByVal local_file As String, ByVal update_path As String, ByVal update_file As String) As Long
        'update_path: https..../upd_file_path.../
        Dim ts_dat_tim, ck_ver As String
        Dim ts_days As Long
        ck_ver = ""
        Dim request = New HttpRequestMessage(HttpMethod.Head, update_path & update_file)

        Ck_File_Update = 0
        If Not File.Exists(app_path & local_file) Then
            Ck_File_Update = -1     'OP file path not designated correctly - assumed downloaded
        Else
            Try
                ' The local time is converted to UTC and rendered with the invariant culture so
                ' Date.Parse below reads it back with the same culture.
                ts_dat_tim = FileDateTime(app_path & local_file).ToUniversalTime.ToString(CultureInfo.InvariantCulture)
            Catch ex As Exception
                reject_msg = ex.GetBaseException().Message
                Ck_File_Update = -2
                GoTo end_check
            End Try
            Dim response As HttpResponseMessage
            Try
                response = http_client.SendAsync(request).Result
            Catch ex As Exception
                reject_msg = ex.GetBaseException().Message
                Ck_File_Update = -4     'Unable to reach the update server
                GoTo end_check
            End Try
            Try
                ' GetValues throws when the header is absent, which is reported as -5.
                ck_ver = response.Content.Headers.GetValues("Last-Modified")(0)
            Catch ex As Exception
                reject_msg = ex.GetBaseException().Message
                Ck_File_Update = -5     'No Last-Modified header from the update server
                GoTo end_check
            Finally
                ' Finally disposes the response even when GoTo leaves the Try.
                response.Dispose()
            End Try
            Try
                ' DateDiff counts from the local file time to the server time, so only a server
                ' file newer by at least one day gives a positive result.
                ts_days = DateDiff(DateInterval.Day, Date.Parse(ts_dat_tim, CultureInfo.InvariantCulture, DateTimeStyles.None),
                    Date.Parse(ck_ver, CultureInfo.InvariantCulture, DateTimeStyles.None), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            Catch ex As Exception  'Invalid Date
                reject_msg = ex.GetBaseException().Message
                ts_days = -3
            End Try

        End If
end_check:
        ' Only a positive day count overrides the return value; the negative codes set earlier
        ' stay because ts_days is still 0 on those paths.
        If ts_days > 0 Then
            Ck_File_Update = ts_days  'Update Avaialable
        End If
        ' The request is created before any check so it can be disposed on every path, including
        ' the missing-file one.
        request.Dispose()
    End Function

    ''' <summary>
    ''' Returns 0 when the Release value under the .NET Framework 4 Full setup key, read through the
    ''' 32-bit registry view of HKLM, is at least 394254; -1 when the key or value is missing and -2
    ''' when it is lower.
    ''' </summary>
    Function Get_Dot_Net_Version() As Short
        Get_Dot_Net_Version = 0
        ' Opens the registry key for the .NET Framework entry.
        Dim ndpKey As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\"
        Using ndpK As Microsoft.Win32.RegistryKey =
              Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine,
               Microsoft.Win32.RegistryView.Registry32).OpenSubKey(ndpKey)

            If IsNothing(ndpK) OrElse IsNothing(ndpK.GetValue("Release")) Then
                Return -1
            End If
            If ndpK.GetValue("Release") < 394254 Then
                Return -2
            End If
        End Using
    End Function

    ''' <summary>
    ''' Appends a block to app_path &amp; reject_file: a dashed line, the current time, another
    ''' dashed line, the error code, err_msg and the accumulated reject_msg. Returns 0, or -1002
    ''' when the file cannot be opened or written.
    ''' </summary>
    Function Reject_IO(ByVal err_code As Short, ByVal err_msg As String) As Short
        Dim file_ptr As Short
        Dim time_stamp As String = ""
        Dim err_cd As String = "Error Code: " & err_code
        Set_App_Wait(-1)
        Reject_IO = 0

        ' An empty format selects the general pattern, so the invariant culture gives MM/dd/yyyy
        ' HH:mm:ss.
        time_stamp = Now.ToString("", CultureInfo.InvariantCulture)

        Try
            file_ptr = FreeFile()
            FileSystem.FileOpen(file_ptr, app_path & reject_file, OpenMode.Append)
            PrintLine(file_ptr, StrDup(20, "-"))
            PrintLine(file_ptr, time_stamp)
            PrintLine(file_ptr, StrDup(20, "-"))
            PrintLine(file_ptr, err_cd)
            PrintLine(file_ptr, err_msg)
            PrintLine(file_ptr, reject_msg)
        Catch ex As Exception
            Reject_IO = -1002
        Finally
            FileClose(file_ptr)
        End Try
    End Function

    ''' <summary>
    ''' Shows context_menu at a point 30 percent into sender's width and height, opening to the left
    ''' when it would pass the right edge of the screen holding that point. sender is late-bound and
    ''' must expose PointToScreen, Left, Top, Width and Height.
    ''' </summary>
    Sub Show_Context_Menu(ByVal context_menu As ContextMenuStrip, ByVal sender As Object)
        Dim show_dir As ToolStripDropDownDirection = ToolStripDropDownDirection.Default
        ' PointToScreen of (Left, Top) minus Left and Top gives the screen position of the
        ' control's origin; for a control 80 pixels wide the menu then starts 24 pixels in.
        Dim p As Point = sender.pointtoscreen(New Point(sender.left, sender.top))
        p.X = p.X - sender.left + sender.width * 0.3
        p.Y = p.Y - sender.top + sender.height * 0.3
        Dim bounds As Rectangle = Screen.GetBounds(p)
        ' Compares the menu's right edge, measured from the screen's left edge, with the screen
        ' width.
        If p.X - bounds.X + context_menu.Width > bounds.Width Then
            show_dir = ToolStripDropDownDirection.Left
        End If
        context_menu.Show(p, show_dir)
    End Sub

    ''' <summary>
    ''' Action 0 sets access_code to the second line when the first line equals verno_lic_bin, or to
    ''' an empty string otherwise; it returns -1 when the file is missing and -2 on a read error.
    ''' Action 1 writes the version line and access_code; a write error only sets reject_msg and
    ''' still returns 0.
    ''' </summary>
    Function Ini_IO(ByVal action As Short) As Short
        'Procedure Reads/Writes startup_ini File In sm_startup root (=app_path)
        Dim startup_ptr As Short
        Dim ts_str As String = ""
        Dim file_path As String = startup_ini
        Ini_IO = 0

        Select Case action
            Case = 0        'read
                If File.Exists(app_path & file_path) Then
                    Try
                        startup_ptr = FreeFile()
                        FileSystem.FileOpen(startup_ptr, app_path & file_path, OpenMode.Input)
                        If LineInput(startup_ptr) = verno_lic_bin Then
                            ts_str = LineInput(startup_ptr)
                        End If
                    Catch ex As Exception
                        reject_msg = ex.GetBaseException().Message
                        Ini_IO = -2
                    Finally
                        FileClose(startup_ptr)
                    End Try
                Else
                    Ini_IO = -1
                End If
                ' Assigned on every read outcome, so a missing or mismatched file clears any
                ' earlier code.
                access_code = ts_str
            Case = 1        'write
                Try
                    startup_ptr = FreeFile()
                    FileOpen(startup_ptr, app_path & file_path, OpenMode.Output)
                    PrintLine(startup_ptr, verno_lic_bin)
                    PrintLine(startup_ptr, access_code)
                Catch ex As Exception
                    reject_msg = ex.GetBaseException().Message
                Finally
                    FileClose(startup_ptr)
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Decodes access_code into an expiry date and returns DateDiff days from now to that date plus
    ''' 1, or -1 when the code is empty, not a valid date or already past. Character 2 gives the
    ''' month, characters 3 to 5 the year and 6 to 7 the day, each mapped through Alpha_Val and
    ''' joined as text. A code shorter than seven characters passes an empty string to Alpha_Val,
    ''' which throws out of this routine.
    ''' </summary>
    Function Valid_Access_Code() As Short
        'Decodes access_code and returns No Days Left
        Dim sd_str, y_str, m_str, d_str, dt_str As String
        Dim x As Long
        Valid_Access_Code = (-1)
        If (access_code <> "") Then
            Set_App_Wait(-1)
            m_str = Alpha_Val(Mid(access_code, 2, 1))
            ' Single-digit months are padded, so a month letter F, worth 5, becomes 05 for
            ' ParseExact.
            If Len(m_str) = 1 Then m_str = "0" & m_str
            ' The pieces are strings, so + concatenates them: day letters B and E give 14, and the
            ' three year pieces must together make four digits.
            y_str = Alpha_Val(Mid(access_code, 3, 1)) + Alpha_Val(Mid(access_code, 4, 1)) +
                Alpha_Val(Mid(access_code, 5, 1))
            d_str = Alpha_Val(Mid(access_code, 6, 1)) + Alpha_Val(Mid(access_code, 7, 1))
            dt_str = m_str & "/" & d_str & "/" & y_str
            ' ParseExact needs exactly two day digits and four year digits, so a piece worth 10 or
            ' more in a day position makes the code invalid and the result stays -1.
            If IsDate(dt_str) Then
                Try
                    sd_str = CStr(Date.ParseExact(dt_str, "MM/dd/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None))
                Catch
                    GoTo end_check
                End Try
                'then calc date difference
                Try
                    ' A date already past gives a negative value, leaving the return value at -1.
                    x = DateDiff(DateInterval.Day, Now, CDate(sd_str), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                Catch
                    x = -1
                End Try
                If x >= 0 Then
                    Valid_Access_Code = x
                End If
            End If
        End If
end_check:
        ' Restores the cursor on every path, including the parse-failure jump.
        Set_App_Wait(0)
    End Function

    ''' <summary>
    ''' Maps A to Z, in either case, to 0 through 25 as text, and passes anything else through CInt,
    ''' so a digit character returns itself while any other character or an empty string throws
    ''' InvalidCastException.
    ''' </summary>
    Function Alpha_Val(ByVal alpha_str) As String
        Select Case UCase(alpha_str)
            Case = "A"
                Alpha_Val = "0"
            Case = "B"
                Alpha_Val = "1"
            Case = "C"
                Alpha_Val = "2"
            Case = "D"
                Alpha_Val = "3"
            Case = "E"
                Alpha_Val = "4"
            Case = "F"
                Alpha_Val = "5"
            Case = "G"
                Alpha_Val = "6"
            Case = "H"
                Alpha_Val = "7"
            Case = "I"
                Alpha_Val = "8"
            Case = "J"
                Alpha_Val = "9"
            Case = "K"
                Alpha_Val = "10"
            Case = "L"
                Alpha_Val = "11"
            Case = "M"
                Alpha_Val = "12"
            Case = "N"
                Alpha_Val = "13"
            Case = "O"
                Alpha_Val = "14"
            Case = "P"
                Alpha_Val = "15"
            Case = "Q"
                Alpha_Val = "16"
            Case = "R"
                Alpha_Val = "17"
            Case = "S"
                Alpha_Val = "18"
            Case = "T"
                Alpha_Val = "19"
            Case = "U"
                Alpha_Val = "20"
            Case = "V"
                Alpha_Val = "21"
            Case = "W"
                Alpha_Val = "22"
            Case = "X"
                Alpha_Val = "23"
            Case = "Y"
                Alpha_Val = "24"
            Case = "Z"
                Alpha_Val = "25"
            Case Else
                Alpha_Val = CStr(CInt(alpha_str))
        End Select
    End Function

    ''' <summary>
    ''' Extracts every entry of app_path &amp; zip_file into file_path, keeping the previous copy of
    ''' each target as name.bak after deleting any older .bak. entry.Name drops folder paths, so all
    ''' files land directly in file_path. The first failing entry stops the loop with -23 and puts
    ''' its name and error in reject_msg; the archive is deleted after the loop even when an entry
    ''' failed.
    ''' </summary>
    Function Unzip_File_Update(ByVal zip_file As String,
        ByVal file_path As String) As Short
        Unzip_File_Update = 0
        Dim ts_pth As String = ""
        ' Update mode opens the archive for reading and writing even though entries are only read.
        Using archive As ZipArchive = ZipFile.Open(app_path & zip_file, ZipArchiveMode.Update)
            For Each entry As ZipArchiveEntry In archive.Entries
                Try
                    ts_pth = file_path & entry.Name
                    If File.Exists(ts_pth & ".bak") Then File.Delete(ts_pth & ".bak")
                    ' RenameFile takes a bare file name, so the backup stays beside the target.
                    If File.Exists(ts_pth) Then FileIO.FileSystem.RenameFile(ts_pth, entry.Name & ".bak")
                    entry.ExtractToFile(ts_pth, True)
                Catch ex As Exception
                    reject_msg = reject_msg & vbLf & entry.Name
                    reject_msg = reject_msg & vbLf & ex.GetBaseException.Message
                    Unzip_File_Update = -23
                    Exit For
                End Try
            Next
        End Using
        ' Runs after Using has closed the archive, since an open archive holds the file.
        File.Delete(app_path & zip_file)

    End Function

    'Start Sign_On
    Async Sub Startup_Open()
        ' Configures the start-up form from Sign_On's result: Tag 1 with Retry and the extra menu
        ' after a failure, Tag 0 with Continue after success. Continue stays disabled while
        ' update_req is set, and the join button is enabled once a license has been read.
        If Await Sign_On() < 0 Then
            StartUp.cmd_continue.Text = "&Retry..."
            StartUp.cmd_continue.Tag = 1
            StartUp.tt.SetToolTip(StartUp.cmd_continue, "Click To Retry License Validation")
            StartUp.CMD_CON_MEN.Visible = True
        Else
            StartUp.cmd_continue.Text = "&Continue..."
            StartUp.cmd_continue.Tag = 0
            StartUp.tt.SetToolTip(StartUp.cmd_continue, "Click To Start StationManager")
        End If
        If update_req <> 0 Then
            StartUp.cmd_continue.Enabled = False
            StartUp.cmd_close.Text = "&Close..."
        Else
            StartUp.cmd_continue.Enabled = True
            StartUp.cmd_close.Text = "Ca&ncel..."
        End If
        StartUp.cmd_close.Enabled = True
        If contact_licensee <> "" Then
            StartUp.cmd_join.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Validates the license at startup and returns 0 or a negative code, which end_sub maps to a
    ''' status message and logs through Reject_IO. It refuses a second running instance, reads
    ''' command-line flags, deletes stale local copies, loads access_code, reads the local license,
    ''' handles DEMONSTRATION and TRAINING locally, creates http_client and fetches validation data.
    ''' It then honours a temporary access code, checks subscription expiry, registers this machine
    ''' in the server user log, saves the license, and checks for updates. The labels join these
    ''' stages; end_sub1 skips cleanup and messages.
    ''' </summary>
    Async Function Sign_On() As Task(Of Short)
        Dim rtrn, cnt, i As Short
        Dim ts_str, update_str, ts_dt, ts_dtm, ts_overview As String
        Dim ts_date As Date
        Dim ts_lng As Long
        ' This local hides the module's xm_ck, so the value read from xm_file stays inside this
        ' routine.
        Dim xm_ck As Short = 0
        Dim lic_ptr As Short
        Dim update_prog_file As Short : update_prog_file = 0
        Dim update_zip_1 As Short : update_zip_1 = 0
        Dim update_zip_2 As Short : update_zip_2 = 0
        Dim ts_ck_update As Boolean = True
        Dim ts_exp As Long

        Set_App_Wait(-1)                            'Start Wait Cursor
        rtrn = 0
        'Set App Path
        app_path = My.Application.Info.DirectoryPath
        If Right(app_path, 1) <> "\" Then
            app_path = app_path & "\"
        End If
        'License Parameters - Contains Master License Info
        lic = New Lic_Dat
        vld = New Vld_Dat
        'Users() Parameters  Contains Clients Which Are Currently Logged On
        ReDim usr(-1)
        ts_overview = ""
        ts_str = ""
        lic_folder = ""
        Dim demo_ok As Short : demo_ok = 0
        contact_licensee = ""
        contact_cid = ""
        update_req = 0 : cnt = 0 : reject_msg = ""

        'Check For Instance Of StationManager
        Dim proc_array() As Process = System.Diagnostics.Process.GetProcessesByName(app_file)
        If UBound(proc_array) >= 0 Then
            MessageBox.Show("An Instance Of StationManager Is Already Running On This Machine...",
                             "StationManager Warning...",
                             MessageBoxButtons.OK, MessageBoxIcon.Warning)
            update_ftp = 0
            StartUp.Close()
            Return -35
        End If

        Dim appstart_arg() As String = System.Environment.GetCommandLineArgs

        'Test For Startup Arguments
        For i = 1 To UBound(appstart_arg)
            If appstart_arg(i) = "\no_up" Then
                ts_ck_update = False
            ElseIf appstart_arg(i) = "/no_up" Then
                ts_ck_update = False
            ElseIf appstart_arg(i) = "/noup" Then
                ts_ck_update = False
            End If
        Next i

        StartUp.lbl_msg.Text = "Validating License..."
        System.Windows.Forms.Application.DoEvents() '"Validating License..."
        'Delete Old Validation, User Files
        Try
            If File.Exists(app_path & vld_file) Then
                File.Delete(app_path & vld_file)
            End If
            If File.Exists(app_path & usr_file) Then
                File.Delete(app_path & usr_file)
            End If
        Catch : End Try

        'Load Access Code From startup_ini
        Ini_IO(0)

        'Load Lic_File To Get licensee
        rtrn = Local_Lic_IO(0, lic)
        ' A missing or unreadable license ends with -30 or -31.
        If rtrn <> 0 Then GoTo end_sub
        ver_no_lic = lic.verno
        lic_name = lic.licensee
        lic_cid = lic.folder
        contact_licensee = lic_name
        contact_cid = lic_cid
        'Trial license with expiration date
        Dim cid As Integer : cid = CLng(lic_cid)
        Select Case UCase(lic_name)
            Case = "DEMONSTRATION"
                demo_ok = 1
                Const uninstall_file As String = "uninstall\uninstall.xml"
                Dim ts_str_uninstall As String = Left(app_path, Len(app_path) - 4) & uninstall_file
                If Not File.Exists(ts_str_uninstall) Then       'File Path Not Set Up Correctly
                    rtrn = -100
                    GoTo end_sub
                End If
                Dim demo_file_dt_tm As Date = FileDateTime(ts_str_uninstall)
                ' Elapsed days run from the uninstall file's time; if the date conversion fails,
                ' 10 days are assumed, leaving 0 remaining.
                ts_dt = demo_file_dt_tm.ToUniversalTime
                Try
                    ts_lng = DateDiff(DateInterval.Day, CDate(ts_dt), Now(), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                Catch    'Probably CDate error
                    ts_lng = 10
                End Try
                ' Remaining days: with the file 3 days old, 10 - 3 gives 7 and the Else message
                ' shows 7 days.
                ts_lng = demo_days - ts_lng   'Remaining Demo Days
                Select Case ts_lng
                    Case < 0
                        ts_overview = "Demonstration License" & vbLf & "Evaluation Period Expired" & vbLf & vbLf &
                                        "Contact sales@vendor.example To Purchase..."
                    Case = 0
                        ts_overview = "Demonstration License" & vbLf & "Evaluation Period Expires Today" & vbLf & vbLf &
                                        "Contact sales@vendor.example To Purchase..."
                    Case = 1
                        ts_overview = "Demonstration License" & vbLf &
                            "Evaluation Period Expires Tomorrow" & vbLf & vbLf &
                                        "Contact sales@vendor.example To Purchase..."
                    Case Else
                        ts_overview = "Demonstration License" & vbLf &
                            "Evaluation Period Expires In " & Format(ts_lng, "") &
                                        " Days" & vbLf & vbLf & "Enjoy..."
                End Select
                StartUp.lbl_msg.Text = ""
                ' An expired demonstration returns -101, which has no message case at end_sub but
                ' is still logged.
                If ts_lng < 0 Then              'Demo_period_expired
                    rtrn = -101
                    GoTo end_sub
                End If
                ' A running demonstration jumps past the cleanup, status message and user count
                ' and returns 0.
                GoTo end_sub1
            Case = "TRAINING"
                demo_ok = 1
                ' Training licenses expire at lic.expdate, which must be in MM/dd/yyyy form; the
                ' days left plus 1 pick the message, and a negative count returns -101. This
                ' branch skips every server step.
                ts_dt = Date.ParseExact(lic.expdate, "MM/dd/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None)
                Try
                    ts_lng = DateDiff(DateInterval.Day, Now, CDate(ts_dt), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                Catch
                    ts_lng = -1
                End Try
                Select Case ts_lng
                    Case < 0
                        rtrn = -101
                        ts_overview = "Training License" & vbLf & "Expired" & vbLf
                    Case = 0
                        ts_overview = "Training License" & vbLf & "Expires Today" & vbLf
                    Case = 1
                        ts_overview = "Training License" & vbLf & "Expires Tomorrow" & vbLf
                    Case Else
                        ts_overview = "Training License" & vbLf & "Expires In " &
                            Format(ts_lng, "") & " Days" & vbLf
                End Select
                StartUp.lbl_msg.Text = ""
                GoTo end_sub
            Case Else
        End Select

        'Set Login Path And validation program
        If ver_no_lic = verno_lic_bin Then
            prog_id = pid_sm21
            ver_no_vld = verno_vld
        End If
        '{http_root_lic}{pid}/lic/{cid}/...
        lic_folder = http_root_lic & prog_id & "/lic/" & lic_cid & "/"

        'Open http link
        Try
            ' A fresh client is created on every sign-on; cid and verno go out as headers on each
            ' request, and NoCache asks caches not to answer with stored copies.
            http_client = New HttpClient
            http_client.Timeout = TimeSpan.FromSeconds(60)
            http_client.DefaultRequestHeaders.Add("cid", lic.folder)
            http_client.DefaultRequestHeaders.Add("verno", verno_lic_bin)
            http_client.DefaultRequestHeaders.CacheControl = New CacheControlHeaderValue
            http_client.DefaultRequestHeaders.CacheControl.NoCache = True
        Catch ex As Exception
            reject_msg = reject_msg & vbLf & ex.GetBaseException.Message
            rtrn = -100
            GoTo end_sub
        End Try

        'Validate License
        rtrn = Get_Vld_File() 'Validation file Is in license directory on server
        ' On success the server's offline days, expiry, status, node count and licensee replace
        ' the local values, and the program id and update folder follow the server version string.
        If rtrn >= 0 Then
            lic.offdays = vld.offdays
            lic.expdate = vld.expdate
            lic.status = vld.status
            lic.node_cnt = vld.nodecnt
            If vld.licensee <> lic.licensee Then
                lic.licensee = vld.licensee                         'Validation licensee name has priority
                lic_name = lic.licensee
            End If
            prog_id = Left(vld.verno, 4)
            ver_no_vld = vld.verno
            lic_folder = http_root_lic & prog_id & "/lic/" & lic_cid & "/"
            app_root = http_root_upd & prog_id & "/updates/app/"
        End If
        If verno_vld = verno_vld Then
            ver_no_lic = verno_lic_bin
            ver_no_usr = verno_usr
        End If
        ' The pid header is added only now because prog_id may have changed from the validation
        ' version.
        http_client.DefaultRequestHeaders.Add("pid", prog_id)

        ts_overview = "Licensed To: " & lic_name & vbLf
        StartUp.lbl_user.Text = ts_overview
        System.Windows.Forms.Application.DoEvents()

        'Check for temp access
        ts_lng = Valid_Access_Code()
        If ts_lng >= 0 Then
            ts_overview = ts_overview & "Temporary Access Granted" & vbLf
            Select Case ts_lng
                Case = 0
                    ts_overview = ts_overview & "Expires Today"
                Case = 1
                    ts_overview = ts_overview & "Expires Tomorrow"
                Case Else
                    ts_overview = ts_overview & "Expires In " &
                        Format(ts_lng, "") & " Days"
            End Select
            rtrn = 0
            GoTo end_sub
        End If

        ' With an update pending, the expiry and user-log steps are skipped and control goes
        ' straight to the update prompt.
        If update_req <> 0 Then GoTo chk_update
        'If license renewal is not problematic Then
        If prog_id = pid_sm21 Then
            ts_lng = lic.offdays + 1
        Else        'Check subscription expiration
            ts_lng = -1
            ' Days to the expiry date plus 1; a missing or unparsable expdate leaves -1, which
            ' counts as expired.
            If lic.expdate <> "" Then
                Try
                    Dim ts_exp_str As String = Date.ParseExact(lic.expdate, "MM/dd/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None)
                    ts_lng = DateDiff(DateInterval.Day, Now, CDate(ts_exp_str), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    ts_lng = ts_lng + 1
                Catch    'probably cdate error
                End Try
            End If

            Select Case ts_lng
                Case < 0
                    rtrn = -5                   'Subscription Expired
                    ' The license is saved before returning -5 so the server's expiry and status
                    ' persist locally.
                    Local_Lic_IO(1, lic)
                    GoTo end_sub
                Case = 0
                    ts_overview = ts_overview &
                        "Expires Today" & vbLf &
                        "Contact sales@vendor.example To Renew..." & vbLf
                Case = 1
                    ts_overview = ts_overview &
                        "Expires Tomorrow" & vbLf &
                        "Contact sales@vendor.example To Renew..." & vbLf
                Case Else
                    ts_overview = ts_overview &
                        "Expires In: " & Format(ts_lng, "") & " Days" & vbLf
            End Select
        End If

        'Get xm_file From app_path
        'As of version 2.1, vs07 --- xm_file Is no longer required, now replaced by sm_startup.ini file  05/25/2023
        If File.Exists(app_path & xm_file) Then
            Try
                lic_ptr = FreeFile()
                FileOpen(lic_ptr, app_path & xm_file, OpenMode.Input)
                Input(lic_ptr, xm_ck)
                FileClose(lic_ptr)
                If xm_ck <> 0 Then
                    rtrn = 0
                    GoTo On_Line_Error
                End If
            Catch : End Try
        End If
        'get usr_file
GoTr_Usr_File:
        ' Without a server connection the user log is skipped and the current rtrn is returned.
        If online_ok = 0 Then
            GoTo end_sub                  'usr_file is not required offline
        End If

        StartUp.lbl_msg.Text = "Updating User Log - Downloading File..."
        System.Windows.Forms.Application.DoEvents() '"Updating User Log - Downloading File..."
        ' A failed download ends sign-on unless an update is pending, in which case control falls
        ' through to chk_update.
        rtrn = User_Log_IO(0)
        If rtrn < 0 Then
            If (update_req = 0) Then GoTo end_sub
        Else
            ' cnt is the number of logged users, reported later in the user count.
            cnt = usr.GetUpperBound(0) - 1
            StartUp.lbl_msg.Text = "Updating User Log - Checking File..."
            System.Windows.Forms.Application.DoEvents() '"Updating User Log - Checking File..."
            Dim ts_mnm As String = Environment.MachineName
            ts_str = lic.username
            Dim ts_usr As Short = 0
            Dim ts_tmax As Short
            For i = 1 To cnt
                If usr(i).machine = ts_mnm And usr(i).name = ts_str Then
                    ts_usr = i
                    Exit For
                End If
            Next i
            ' A matching entry means this machine is already registered, so nothing is uploaded
            ' and only its sign-on time is shown.
            If ts_usr <> 0 Then
                ts_overview = ts_overview &
                    "Logged In Since: " & usr(ts_usr).datetime & vbLf
            Else
                'Check usage limits
                If vld.limit > 0 Then
                    If cnt >= vld.limit Then
                        rtrn = -6               'Max Users Exceeded
                        GoTo end_sub
                    End If
                End If
                ts_date = Now
                ' The new entry's name field is the tick count of the current time, which becomes
                ' lic.username and is what Sign_Off matches later.
                ts_lng = ts_date.Ticks
                ts_str = ts_lng.ToString
                ' Stored in MM/dd/yyyy form, the first pattern the offline branch tries when
                ' parsing it.
                lic.datetime = ts_date.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
                ts_tmax = cnt + 1
                ' maxcnt keeps the highest count seen: 3 listed users and a stored maxcnt of 2
                ' give a new count of 4, which replaces it.
                If ts_tmax > lic.maxcnt Then lic.maxcnt = ts_tmax
                'Write User_Log_File
                StartUp.lbl_msg.Text = "Updating User Log - Writing File..."
                System.Windows.Forms.Application.DoEvents() '"Updating User Log - Writing File..."
                Try
                    lic_ptr = FreeFile()
                    ' Writes the whole log again, existing entries first and this machine last, in
                    ' the order User_Log_IO reads.
                    FileOpen(lic_ptr, app_path & usr_file, OpenMode.Output)
                    PrintLine(lic_ptr, verno_usr)
                    PrintLine(lic_ptr, lic.maxcnt)
                    PrintLine(lic_ptr, ts_date)
                    PrintLine(lic_ptr, ts_tmax)
                    For i = 1 To cnt
                        PrintLine(lic_ptr, usr(i).machine)
                        PrintLine(lic_ptr, usr(i).name)
                        PrintLine(lic_ptr, usr(i).datetime)
                    Next i
                    PrintLine(lic_ptr, ts_mnm)
                    PrintLine(lic_ptr, ts_str)
                    PrintLine(lic_ptr, ts_date)
                    FileClose(lic_ptr)
                Catch ex As Exception
                    FileClose(lic_ptr)
                    reject_msg = reject_msg & vbLf & ex.GetBaseException().Message
                    rtrn = -17
                    GoTo end_sub
                End Try
                'Upload User_Log_File
                StartUp.lbl_msg.Text = "Updating User Log - Uploading File..."
                System.Windows.Forms.Application.DoEvents() '"Updating User Log - Uploading File..."
                ' Uploads the file just written; a failure returns -18 or -19.
                rtrn = User_Log_IO(1)
                If rtrn < 0 Then
                    GoTo end_sub         'Unable to store user file on server
                End If
            End If
            'UPDATE LIC FILE MAXCNT, USERNAME FIELDS
            StartUp.lbl_msg.Text = "Updating Local License File..."
            System.Windows.Forms.Application.DoEvents() '"Updating Local License File..."
            ' Option flags come from the validation data, so vld.opt must be at least as long as
            ' lic.opt.
            For i = 0 To lic.opt.Count - 1
                lic.opt(i) = vld.opt(i)
            Next i
            ' Either the new tick string or, for an existing entry, the value already in
            ' lic.username.
            lic.username = ts_str
            rtrn = Local_Lic_IO(1, lic)
            If rtrn <> 0 Then
                GoTo end_sub
            End If
        End If

' Program and startup files are checked separately; a positive day count marks an optional update,
' while any negative code, including a missing local file, makes the update required with -97 or
' -96.
chk_update:
        'Check for application updates - "sm21.exe" -- With option (from cmd line) to skip
        If ts_ck_update Then
            StartUp.lbl_msg.Text = "Checking Program Files For Updates..."
            System.Windows.Forms.Application.DoEvents() 'Checking Program Files For Updates...
            Dim ts_req As Long
            Set_App_Wait(-1)
            'Check For Updates
            ts_req = Ck_File_Update("statman.exe", app_root, update_app)
            If ts_req > 0 Then
                update_prog_file = 1
                update_zip_1 = 1
            ElseIf ts_req < 0 Then                 'Unable To Connect To Download Server - STop
                rtrn = -97
                update_prog_file = 1
                update_zip_1 = 1
                update_req = 1

            End If
            'sm_startup has its own updater
            ts_req = Ck_File_Update("sm_startup.exe", app_root, "sm_startup.zip")
            If ts_req > 0 Then
                update_prog_file = 2
                update_zip_2 = 1
            ElseIf ts_req < 0 Then 'Unable To Connect To Download Server - STop
                rtrn = -96
                update_prog_file = 1
                update_zip_2 = 1
                update_req = 1
            End If
            ' update_prog_file is nonzero when either check flagged something; the prompt wording
            ' depends on update_req, and declining leaves rtrn as the checks set it.
            If update_prog_file <> 0 Then

                If update_req Then update_str = "An Update For StationManager Is Required - Update Now..." Else _
                update_str = "An Update For StationManager Is Available - Update Now..."

                If MessageBox.Show(update_str, "Update Warning...", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                    StartUp.lbl_msg.Text = "Updating Program Files" & vbLf & "Please Wait..."
                    System.Windows.Forms.Application.DoEvents() 'Updating Program Files
                    'Update the Startup File
                    If update_zip_2 Then
                        rtrn = Await Get_File_Update("sm_startup.zip", app_root)
                        If rtrn < 0 Then GoTo end_sub
                        update_str = "An Update For The StationManager Startup File Has Been Downloaded. " &
                        "It Will Become Effective The Next Time StationManager Is Started..."
                        Call MessageBox.Show(update_str, "Update Warning...", msg_ask_ok, msg_icon_info)
                    End If
                    If update_zip_1 Then
                        rtrn = Await Get_App_Update(update_app, app_root)
                        If rtrn < 0 Then
                            GoTo end_sub
                        End If
                    End If
                End If
            End If
        End If
        'Finished Updating - Set Close End
        update_ftp = 1
        GoTo end_sub

        'Offline Licensing

On_Line_Error:
        ' Offline branch: lic.datetime holds the last online sign-on date, read from its first ten
        ' characters as MM/dd/yyyy or MM-dd-yyyy. Days left are offdays minus the days since then,
        ' capped at ts_lng: with offdays 14 and a sign-on 5 days ago the allowance is 9, or 4 if
        ' ts_lng is 4. An unreadable date returns -37.
        If lic.datetime <> "" Then
            Try
                Try
                    ts_dtm = Date.ParseExact(Left(lic.datetime, 10), "MM/dd/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None)
                Catch ex As Exception
                    Try
                        ts_dtm = Date.ParseExact(Left(lic.datetime, 10), "MM-dd-yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None)
                    Catch exi As Exception
                        reject_msg = reject_msg & vbLf & exi.GetBaseException.Message
                        rtrn = -37
                        GoTo end_sub
                    End Try
                End Try
                ts_exp = DateDiff(DateInterval.Day, CDate(ts_dtm), Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                ts_exp = lic.offdays - ts_exp
                If ts_lng < ts_exp Then ts_exp = ts_lng
                ' Offline use is not a completed online sign-on, so the user count is not shown.
                update_ftp = 0                              'No updating user log
                Select Case ts_exp
                    ' An expired allowance returns -34 and writes 0 to xm_file, so the next start
                    ' no longer takes this branch.
                    Case < 0
                        ts_overview = ts_overview &
                            "Offline License Expired" & vbLf
                        rtrn = -34                                  'offline_period_expired
                        xm_ck = 0
                        lic_ptr = FreeFile()
                        FileOpen(lic_ptr, app_path & xm_file, OpenMode.Output)
                        Print(lic_ptr, xm_ck)
                        FileClose(lic_ptr)
                    Case = 0
                        ts_overview = ts_overview &
                            "Using Offline License - Expires Today" & vbLf
                    Case = 1
                        ts_overview = ts_overview &
                            "Using Offline License - Expires Tomorrow" & vbLf
                    Case Else
                        ts_overview = ts_overview &
                            "Using Offline License - Expires In " &
                            Format(ts_exp, "") & " Days" & vbLf
                End Select
            Catch ex As Exception
                reject_msg = reject_msg & vbLf & ex.GetBaseException.Message
                rtrn = -37
                GoTo end_sub
            End Try
            ' When the validation download did succeed, the user-log step still runs.
            If online_ok Then
                GoTo GoTr_Usr_File
            End If
        Else    'no license -- write xm file
            ' With no recorded sign-on, xm_file is reset to 0 and the normal user-log step
            ' follows.
            xm_ck = 0
            lic_ptr = FreeFile()
            FileOpen(lic_ptr, app_path & xm_file, OpenMode.Output)
            Print(lic_ptr, xm_ck)
            FileClose(lic_ptr)
            GoTo GoTr_Usr_File
        End If
' Common exit: discards usr and removes the local copies, but keeps http_client for Sign_Off and
' the update downloads.
end_sub:
        'CleanUp
        Set_App_Wait(0)
        Try
            usr = Nothing
        Catch : End Try
        Try     'Added for re-sign_on()
            If File.Exists(app_path & vld_file) Then
                File.Delete(app_path & vld_file)
            End If
            If File.Exists(app_path & usr_file) Then
                File.Delete(app_path & usr_file)
            End If
        Catch : End Try
        update_str = ""
        ' Maps rtrn to the status line. Codes without a case here, such as -100, -101 and -33,
        ' leave update_str empty, so the previous text stays while Reject_IO still logs the code.
        Select Case rtrn
            Case 0
                ' A successful run that downloaded a required update asks for a restart and hides
                ' the user count with cnt = -1.
                If update_req Then
                    update_str = "Please Close This Window And Restart StationManager To Complete Update..."
                    cnt = -1
                Else
                    update_str = "Click Continue To Start Application..."
                End If
            Case = -1       'On-Line Type Errors
                update_str = "Unable To Connect To License Server" & vbLf &
                    "Check Your Internet Connection..."
            Case = -2
                update_str = "Unable To Access Validation File..."
            Case -9 To -7
                update_str = "Unable To Update Validation File..."
            Case = -5
                update_str = "Unable To Continue" & vbLf &
                    "Subscription Has Expired - Please Renew..."
            Case = -6
                update_str = "User Limit Exceeded" & vbLf &
                    "Try Again Later..."
            Case = -30
                update_str = "Unable To Detect Local License File..."
            Case = -31
                update_str = "Error Reading Local License File..."
            Case = -32
                update_str = "Mismatched License & Validation File..."
            Case = -34
                update_str = "An Internet Connection Is Required To Validate License..."
            Case -37 To -36
                update_str = "Error Reading Offline License File..."
            Case -13 To -12
                update_str = "Unable To Read User Log..."
            Case = -17
                update_str = "Unable To Update User Log..."
            Case -19 To -18
                update_str = "Unable To Upload User Log..."
            Case = -98
                update_str = "Unrecoginized User Log Version..."

            Case -23 To -20
                update_str = "Unable To Update Program File" & vbLf &
                    "Please Try Again Or Contact Support..."
            ' Clearing update_req lets Startup_Open enable its button, which the negative rtrn
            ' turns into Retry; cnt = -1 hides the user count.
            Case = -96
                update_str = "Unable To Start StationManager - Program File Update Is Required..."
                update_req = 0
                cnt = -1
            Case = -97
                update_str = "Unable To Start StationManager - Program File Update Is Required..."
                update_req = 0
                cnt = -1
            Case = -99
                update_str = "Unable To Start StationManager - Program File Update Is Required..."
                update_req = 0
                cnt = -1
            Case = -35
                update_str = "Unable To Start - Only One Instance Of StationManager Is Allowed Per Device"
        End Select

        If update_str <> "" Then
            StartUp.lbl_msg.Text = update_str
            System.Windows.Forms.Application.DoEvents()
        End If
        If rtrn < 0 Then
            Reject_IO(rtrn, update_str)
        End If

        ' The user count line appears only for non-demo licenses, when cnt is 0 or more and the
        ' online path completed; a negative limit reads as UnLimited, and Str puts a leading space
        ' before positive numbers.
        If demo_ok = 0 Then                               'Demo Is Not A User Limited License
            If cnt >= 0 Then                    'Notify User Of Current User Count
                Dim maxstr As String = ""
                If vld.limit >= 0 Then
                    maxstr = maxstr & "User Limit: " & Str(vld.limit)
                Else
                    maxstr = maxstr & "User Limit: UnLimited"
                End If
                maxstr = maxstr & "     Current Users: " & Str(cnt)
                If update_ftp <> 0 Then ts_overview = ts_overview & maxstr
            End If
        End If
' A running demonstration arrives here directly, skipping the cleanup and messages above.
end_sub1:
        StartUp.lbl_user.Text = ts_overview
        System.Windows.Forms.Application.DoEvents()
        Return rtrn
    End Function

    ''' <summary>
    ''' Downloads update_path &amp; file_name into app_path under the same name, overwriting any
    ''' earlier copy, then opens it as a zip and requires at least one entry. Returns 0, -20 for an
    ''' HTTP error status, -22 for an empty archive and -21 when the download or zip open throws,
    ''' including for a file that is not a zip. The downloaded file is left in place.
    ''' </summary>
    Async Function Get_File_Update(ByVal file_name As String, ByVal update_path As String) As Task(Of Short)
        'Update Progam File
        Dim rtrn As Short = 0
        Set_App_Wait(-1)
        Try
            ' .Result blocks until the response has been read; only the copy to disk is awaited.
            Using prg_response = http_client.GetAsync(update_path & file_name).Result
                If prg_response.IsSuccessStatusCode Then
                    Using prg_strm_down = New FileStream(app_path & file_name, FileMode.Create, FileAccess.Write)
                        Await prg_response.Content.CopyToAsync(prg_strm_down)
                    End Using
                Else
                    reject_msg = reject_msg & vbLf & "Server Error " & CInt(prg_response.StatusCode) &
                        ": " & prg_response.ReasonPhrase
                    reject_msg = reject_msg & vbLf & prg_response.RequestMessage.ToString
                    rtrn = -20
                End If
            End Using
            If rtrn = 0 Then
                Using archive = ZipFile.Open(app_path & file_name, ZipArchiveMode.Read)
                    ' An archive that opens but has no entries counts as a failed download.
                    If archive.Entries.Count <= 0 Then
                        reject_msg = reject_msg & vbLf & file_name
                        rtrn = -22
                    End If
                End Using
            End If
        Catch ex As Exception
            reject_msg = reject_msg & vbLf & file_name
            reject_msg = reject_msg & vbLf & ex.GetBaseException().Message
            rtrn = -21
        End Try
        Set_App_Wait(0)
        Return rtrn
    End Function

    ''' <summary>
    ''' Downloads and checks zip_file with Get_File_Update, then unpacks it into app_path through
    ''' Unzip_File_Update, which deletes the archive; the first negative code is returned.
    ''' </summary>
    Async Function Get_App_Update(ByVal zip_file As String, ByVal update_path As String) As Task(Of Short)
        Dim rtrn As Short = 0
        rtrn = Await Get_File_Update(zip_file, update_path)
        If rtrn >= 0 Then
            rtrn = Unzip_File_Update(zip_file, app_path)
        End If
        Return rtrn
    End Function

    ''' <summary>
    ''' Local license record read and written by Local_Lic_IO; folder and username hold numeric
    ''' text, opt holds four 0 or 1 flags, and maxcnt comes from the server user log, not from the
    ''' file.
    ''' </summary>
    Public Structure Lic_Dat
        Public verno As String
        Public folder As String
        Public licensee As String
        Public expdate As String
        Public datetime As String
        Public maxcnt As Short
        Public status As Short
        Public usr_info() As Usr_Dat
        Public node_cnt As Integer
        Public opt() As Short
        Public offdays As Short
        Public username As String
    End Structure

    ''' <summary>
    ''' One user-log entry: machine name, the name field Sign_On writes as a tick string, and the
    ''' sign-on date.
    ''' </summary>
    Public Structure Usr_Dat
        Public name As String
        Public machine As String
        Public datetime As String
        Public rejectcnt As Short
    End Structure

    ''' <summary>
    ''' Validation data in the order Get_Vld_File reads it; a limit above 0 caps users, a negative
    ''' limit is shown as unlimited, and opt is sized from lic.opt.
    ''' </summary>
    Public Structure Vld_Dat
        Public verno As String
        Public licensee As String
        Public limit As Short
        Public count As Short
        Public basedate As String
        Public expdate As String
        Public status As Short
        Public nodecnt As Integer
        Public offdays As Short
        Public opt() As Short
    End Structure

End Module
