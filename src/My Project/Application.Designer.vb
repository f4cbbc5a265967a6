Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.sm_startup.StartUp
        End Sub

    End Class

End Namespace
