' Shows the license text in a dialog and records acceptance in the XML settings file. Loading
' fills the text box and keeps OK disabled until the license check box is ticked. OK writes
' acceptance, the report-sending choice and the formatted application version, saves, then closes
' with OK. Cancel closes with Cancel and writes nothing.
Imports System.Windows.Forms

Public Class LicenseAgreement

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim settings As New MyXmlSettingsFile

        settings.SetValue("LicenseAgreementAccepted", "True")

        Try
            If SendReportsCheckBox.Checked Then
                settings.SetValue("SendReports", "True")
            Else
                settings.SetValue("SendReports", "False")
            End If
        Catch ex As Exception
            ' If storing the choice throws, the section is cleared and reset to False.
            settings.deleteSection("SendReports")
            settings.SetValue("SendReports", "False")
        End Try

        settings.SetValue("VersionAccepted", String.Format("Version {0}.{1:00}.{2}.{3}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision))
        settings.Save()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub LicenseAgreement_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Langauge As New stringLanguages
        Langauge.setLanguage("English")

        OK_Button.Enabled = False

        Dim LicenseText As String
        LicenseText = Langauge.Load("LicenseAgreement")

        ' Replacing CRLF with LF first, then every LF with CRLF, turns mixed endings into CRLF
        ' without doubling, so "a\r\nb\nc" becomes "a\r\nb\r\nc".
        LicenseTextBox.Text = LicenseText.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        Me.BringToFront()
    End Sub

    Private Sub LicenseCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles LicenseCheckBox.CheckedChanged
        If LicenseCheckBox.Checked Then
            OK_Button.Enabled = True
        Else
            OK_Button.Enabled = False
        End If

    End Sub


    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        System.Diagnostics.Process.Start("http://vendor.example/License-Agreement")
    End Sub

    Private Sub LicenseTextBox_TextChanged(sender As Object, e As EventArgs) Handles LicenseTextBox.TextChanged

    End Sub
End Class
