Option Compare Text

Public Class StartUp

    ''' <summary>
    ''' One ToolTip instance lives as long as the form and holds the button tips set in Load.
    ''' </summary>
    Public tt As New ToolTip

    ''' <summary>
    ''' Runs after FormClosing has already called Sign_Off. It starts the updater without waiting,
    ''' and the empty Catch lets the window close even if sm_update.exe cannot be started.
    ''' </summary>
    Private Sub StartUp_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            Shell(app_path & update_exe, AppWinStyle.NormalFocus)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub StartUp_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' update_ftp is reset here because it is later written straight after "/-lic" in the
        ' arguments passed to statman.exe.
        close_ok = 0 'don't close
        update_ftp = 0

        ' A negative result stops the whole process with End, so no later setup in Load runs.
        If Get_Dot_Net_Version() < 0 Then
            MsgBox("StationManager Requires .NET Framework 4.6.1 Or Higher ...", vbCritical + vbOKOnly, "StationManager Error")
            End
        End If

        lbl_copyright.Text = " Copyright " & Chr(169) & " 2024  |  CALRITEC LLC  |  All Rights Reserved."

        With tt
            .SetToolTip(cmd_join, "Click To Submit Contact Information")
            .SetToolTip(cmd_close, "Click To Exit Without Starting StationManager")
            .SetToolTip(cmd_continue, "Click To Start StationManager")
        End With

    End Sub


    ''' <summary>
    ''' Shown fires after the window is first displayed, so Startup_Open runs with the form already
    ''' visible.
    ''' </summary>
    Private Sub StartUp_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        Startup_Open()

    End Sub

    Private Sub Cmd_Continue_Click(sender As Object, e As EventArgs) Handles cmd_continue.Click
        Dim opt As String = "0"
        Dim n As Short

        ' Any nonzero Tag sends the click back to Startup_Open instead of launching.
        If cmd_continue.Tag <> 0 Then
            Startup_Open()
            Exit Sub
        End If

        ' The form stays hidden while the Shell below waits for statman.exe.
        Me.Hide()

        For n = 0 To lic.opt.Count - 1
            If lic.opt(n) Then
                Select Case n
                    Case 0
                        opt = "1"
                    Case 1
                    Case 2
                    Case 3
                    Case Else
                End Select
            End If
        Next

        opt = "99"

        Try
            ' With Wait set to True and a timeout of -1, Shell returns 0 only once statman.exe has
            ' exited, and the form then closes. The arguments are update_ftp, licence name, cid,
            ' node count and opt, each followed by a line feed.
            If Shell(app_path & "statman.exe /-lic" & Format(update_ftp, "") & lic_name & vbLf & lic_cid & vbLf & Format(lic.node_cnt, "") & vbLf & opt & vbLf, AppWinStyle.NormalFocus, True, -1) = 0 Then
                Me.Close()
            End If
        Catch ex As Exception
            MessageBox.Show("Error Starting StationManager...", "Start Up Error...", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try
    End Sub

    Private Sub Cmd_Close_Click(sender As Object, e As EventArgs) Handles cmd_close.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' A single click on lbl_user passes the label's current text to Show_Order, while lbl_msg
    ''' needs a double click.
    ''' </summary>
    Private Sub Lbl_User_Click(sender As Object, e As EventArgs) Handles lbl_user.Click
        Show_Order(sender.text)
    End Sub

    Private Sub Cmd_Join_Click(sender As Object, e As EventArgs) Handles cmd_join.Click
        ContactInfo.ShowDialog()
    End Sub

    Private Sub Lbl_Msg_Click(sender As Object, e As EventArgs) Handles lbl_msg.DoubleClick
        Show_Order(sender.text)
    End Sub

    Private Sub CMD_CON_MEN_Click(sender As Object, e As EventArgs) Handles CMD_CON_MEN.Click
        Show_Context_Menu(CON_MEN, sender)
    End Sub

    Private Sub menu_access_code_Click(sender As Object, e As EventArgs) Handles menu_access_code.Click
        AccessCode.Show()
    End Sub

    Private Sub StartUp_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Sign_Off()
    End Sub
End Class
