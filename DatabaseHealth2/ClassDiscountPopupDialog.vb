''' <summary>
''' Shown once after the splash screen to trial users who have started the program more than five
''' times (MainForm's "ShowSplashScreen" mode). It offers a discount on the online training course
''' of the Help menu: Learn More, or a click on the picture, opens the course page; No Thanks
''' closes it.
''' </summary>
Public Class ClassDiscountPopupDialog

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click, PictureBox1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
        ' As for the other links, a failure to open the page is ignored.
        Try
            Process.Start("https://training.example/dbh-school")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
