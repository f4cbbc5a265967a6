Imports System.IO
Imports System.Threading

''' <summary>
''' Runs a test's WinForms work on a thread of its own: the program's default forms belong to the
''' thread that first touches them, so each test gets new ones. Message boxes that the program shows
''' are answered by a timer on that thread.
''' </summary>
Friend Module Ui

    ''' <summary>app_path as the program sets it: the folder of sm_startup.exe.</summary>
    Friend ReadOnly app_dir As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"

    Friend Sub Run(body As Action)
        Dim err As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    body()
                                Catch ex As Exception
                                    err = ex
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ''' <summary>Pumps the thread's messages until cond holds; False after 30 seconds.</summary>
    Friend Function WaitFor(cond As Func(Of Boolean)) As Boolean
        Dim limit As Date = Now.AddSeconds(30)
        Do Until cond()
            If Now > limit Then Return False
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>Runs body and closes each message box it shows with OK; returns their captions.</summary>
    Friend Function Boxes(body As Action) As List(Of String)
        Dim seen As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Using tm As New Windows.Forms.Timer With {.Interval = 50}
            AddHandler tm.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                        If f.GetType().Name = "MessageBoxForm" AndAlso answered.Add(f) Then
                                            seen.Add(f.Text)
                                            f.DialogResult = DialogResult.OK
                                        End If
                                    Next
                                End Sub
            tm.Start()
            body()
        End Using
        Return seen
    End Function

    ''' <summary>Shows the thread's default StartUp window and waits until its sign-on has ended.</summary>
    Friend Function ShowStartUp() As sm_startup.StartUp
        Dim f = sm_startup.My.MyProject.Forms.StartUp
        f.Show()
        Assert.True(WaitFor(Function() f.cmd_close.Enabled))
        Return f
    End Function

    ''' <summary>A click on a control that has no PerformClick, such as a Label.</summary>
    Friend Sub Click(c As Control)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>Writes an executable shell script beside the program, standing for one that it starts.</summary>
    Friend Sub WriteScript(name As String, body As String)
        File.WriteAllText(app_dir & name, "#!/bin/sh" & vbLf & body & vbLf)
        Diagnostics.Process.Start("chmod", "+x " & app_dir & name).WaitForExit()
    End Sub

    ''' <summary>Removes the files that sign-on reads and writes beside the program.</summary>
    Friend Sub Clean()
        For Each name In {"smlic.lic", "reject.log", "sm_startup.ini", "appxm.ini", "lic_valid.txt", "usr_log.txt",
                          "statman.exe", "sm_update.exe", "args.txt", "shell32.log"}
            File.Delete(app_dir & name)
        Next
    End Sub

    ''' <summary>Writes smlic.lic beside the program with the program's own Local_Lic_IO(1).</summary>
    Friend Sub WriteLicence(licensee As String, Optional expdate As String = "", Optional offdays As Short = 0,
                            Optional datetime As String = "")
        Dim lic As New sm_startup.Lic_Dat With {.licensee = licensee, .folder = "1234", .username = "0", .node_cnt = 3,
            .expdate = expdate, .offdays = offdays, .datetime = datetime, .opt = {0, 0, 0, 0}}
        sm_startup.app_path = app_dir
        sm_startup.ver_no_lic = sm_startup.verno_lic_bin
        Assert.Equal(0S, sm_startup.Local_Lic_IO(1, lic))
    End Sub

End Module
