Public Class SplashScreen2

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Label1.Text = "Version " & My.Resources.aVersion.Replace("%ver%", My.Application.Info.Version.Revision)

    End Sub

    Private Sub SplashScreen2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim mySettings As New MyXmlSettingsFile
        If mySettings.isRegistrationCodeValid Then
            Timer1.Interval = 1500
            UnregisteredLabel.Hide()
        Else
            Timer1.Interval = 7000
        End If
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' The timer is stopped before closing, so a close started by a click is not followed by a
    ''' later tick calling this routine again.
    ''' </summary>
    Private Sub CloseSplash()
        Timer1.Enabled = False
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        CloseSplash()
    End Sub

    Private Sub Panel1_Click(sender As Object, e As EventArgs) Handles Panel1.Click
        CloseSplash()
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        CloseSplash()
    End Sub

    Private Sub ApplicationTitle_Click(sender As Object, e As EventArgs)
        CloseSplash()
    End Sub

    Private Sub Version_Click(sender As Object, e As EventArgs)
        CloseSplash()
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click
        CloseSplash()
    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs)
        CloseSplash()
    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs)
        CloseSplash()
    End Sub


    Private Sub Copyright_Click(sender As Object, e As EventArgs) Handles Copyright.Click
        CloseSplash()
    End Sub

End Class
