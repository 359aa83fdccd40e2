Namespace My

    'FormMain is the startup form of the application framework.
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.FormMain
        End Sub

    End Class

End Namespace
