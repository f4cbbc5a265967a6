Option Compare Text

Public Class AccessCode

#Region "Form Scope Variables..."
    Private tt As New ToolTip
#End Region

    Private Sub Cmd_Cancel_Click(sender As Object, e As EventArgs) Handles cmd_cancel.Click
        Me.Close()
    End Sub

    Private Sub AccessCode_Load(sender As Object, e As EventArgs) Handles Me.Load
        With tt
            .SetToolTip(cmd_cancel, "Click To Exit Without Entering An Access Code")
            .SetToolTip(cmd_submit, "Click To Submit The Temporary Access Code")
            .SetToolTip(dat_code, "Enter Your Temporary Access Code")
        End With
    End Sub

    ''' <summary>
    ''' An accepted code is stored in startup_ini and sign-on runs again, as Retry does. A refused
    ''' code (Valid_Access_Code below 0, or a code too malformed to decode) leaves access_code as it
    ''' was and the form open.
    ''' </summary>
    Private Sub Cmd_Submit_Click(sender As Object, e As EventArgs) Handles cmd_submit.Click
        Dim old_code As String = access_code
        Dim x As Short = -1

        access_code = dat_code.Text
        Try
            x = Valid_Access_Code()
        Catch : End Try

        If x < 0 Then
            access_code = old_code
            MsgBox("Invalid Or Expired Temporary Access Code...", vbCritical + vbOKOnly, "Access Code Error...")
            dat_code.Focus()
            Exit Sub
        End If

        Ini_IO(1)
        Me.Close()
        Startup_Open()
    End Sub
End Class
