Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.WinFail2BanGUI.MainForm
        End Sub
    End Class
End Namespace
