Namespace My

    ' The application framework starts MainForm; MainForm shows SplashScreen2 itself.
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.DatabaseHealth2.MainForm
        End Sub

    End Class

End Namespace
