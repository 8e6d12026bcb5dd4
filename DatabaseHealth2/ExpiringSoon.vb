Imports DatabaseHealthComponents

Public Class ExpiringSoon

    ''' <summary>
    ''' Number of uses read from the settings at load; Load and FormClosing compare it with 25 and
    ''' 50 to decide whether an unlicensed user may leave the dialog.
    ''' </summary>
    Private m_useCount As Integer

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds the check value sent with a request: input length, then the literal "234", then the
    ''' sum of character codes. For example, "ab" gives length 2 and sum 97+98=195, so the result is
    ''' "2234195".
    ''' </summary>
    Private Function getChecksumHash(ByVal input As String) As String
        Dim i As Integer = input.Length
        Dim k As Integer = 0
        Dim s As String
        Try
            ' A character above code 255 makes Convert.ToByte throw, which ends the loop; the
            ' length and the partial sum are still returned.
            For j = 0 To input.Length - 1
                s = input.Substring(j, 1)
                k = k + Convert.ToByte(CChar(s))
            Next
        Catch ex As Exception

        End Try
        Return (i.ToString() & "234" & k.ToString)
    End Function

    Private Sub ExpiringSoon_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim mySettingsFile As New MyXmlSettingsFile

        ' A missing UseCount reads as 0, which keeps the Cancel button at its designer state.
        m_useCount = mySettingsFile.GetValueAsInt("UseCount", 0)
        ' Past 25 uses, Cancel is enabled only with a valid registration code. FormClosing relies
        ' on this disabled state to exit the application.
        If m_useCount > 25 Then
            If mySettingsFile.isRegistrationCodeValid Then
                Me.Cancel_Button.Enabled = True
            Else
                Me.Cancel_Button.Enabled = False
            End If
        End If

        ' The window title and the message pick one of three cases: valid code, no code stored, or
        ' a code that is stored but not valid. Cancel stays visible only in the valid case.
        If mySettingsFile.isRegistrationCodeValid Then
            Me.Text = "License Code is Valid"
            TextBox1.Text = "Your license code is fine. No need to update."
            Cancel_Button.Visible = True
        Else
            If mySettingsFile.isLicenseCodeEmpty Then
                Me.Text = "Registration required"
                TextBox1.Text = "Enter your name email address to use Database Health Monitor."

            Else
                Me.Text = "License Missing or Expiring Soon"
                TextBox1.Text = "Your license code is missing or expiring soon. Would you like to request a new license code?"

            End If
            Cancel_Button.Visible = False
        End If
        NewLicenseCodeTextBox.Text = "Enter the information above to request a new code. Your code will be saved and displayed here."

        ' The default of "" lets the length test below tell an expired stored code apart from no
        ' code at all.
        Dim myCurrentRegCode As String = mySettingsFile.GetSectionValue("Registration", "RegistrationCode", "")
        If mySettingsFile.isRegistrationCodeValid() Then
            CurrentLicenseCodeLabel.Text = "Current license code: " & myCurrentRegCode & "  is valid."
        Else
            If myCurrentRegCode.Length > 0 Then
                CurrentLicenseCodeLabel.Text = "Current license code: " & myCurrentRegCode & "  is expired."
            Else
                CurrentLicenseCodeLabel.Text = ""
            End If

        End If

        FirstNameTextBox.Text = mySettingsFile.GetSectionValue("Registration", "FirstName", "")
        LastNameTextBox.Text = mySettingsFile.GetSectionValue("Registration", "LastName", "")
        EmailTextBox.Text = mySettingsFile.GetSectionValue("Registration", "Email", "")
        RequestCodeButton.Visible = True

    End Sub
    Private Sub RequestCodeButton_Click(sender As Object, e As EventArgs) Handles RequestCodeButton.Click
        ' Stays True only when all four checks pass. Any failing field turns red, shows the shared
        ' status text and sets this to False, so nothing is sent.
        Dim errors As Boolean = True

        If FirstNameTextBox.Text.Length = 0 Then
            FirstNameTextBox.BackColor = Color.Red
            StatusLabel.Text = "Please enter your first name, last name, email address, and check the allow email checkbox."
            errors = False
        End If
        If LastNameTextBox.Text.Length = 0 Then
            LastNameTextBox.BackColor = Color.Red
            StatusLabel.Text = "Please enter your first name, last name, email address, and check the allow email checkbox."
            errors = False
        End If
        If EmailTextBox.Text.Length < 5 Or EmailTextBox.Text.IndexOf("@") < 1 Or EmailTextBox.Text.LastIndexOf(".") < EmailTextBox.Text.IndexOf("@") Then
            EmailTextBox.BackColor = Color.Red
            StatusLabel.Text = "Please enter your first name, last name, email address, and check the allow email checkbox."
            errors = False
        End If
        If CheckBox1.Checked = False Then
            CheckBox1.BackColor = Color.Red
            StatusLabel.Text = "Please enter your first name, last name, email address, and check the allow email checkbox."
            errors = False
        End If

        If errors Then
            Try
                StatusLabel.Text = ""
                Dim mySettingsFile As New MyXmlSettingsFile
                ' The code is generated locally from the email address. The server's reply is
                ' later compared with it to decide whether registration succeeded.
                Dim myRegistrationCode As String = mySettingsFile.generateVersion3Code(EmailTextBox.Text)

                ' The check covers the code and all three fields, joined in the same order as the
                ' query parameters.
                Dim myCheck As String = getChecksumHash(myRegistrationCode & FirstNameTextBox.Text & LastNameTextBox.Text & EmailTextBox.Text)

                Dim myWebClient As New System.Net.WebClient
                ' Every value is escaped with Uri.EscapeDataString so that "@", "&" or spaces in
                ' the names or email cannot break the query string.
                Dim myQuery As String = "?&reg=" & Uri.EscapeDataString(myRegistrationCode) & "&FirstName=" & Uri.EscapeDataString(FirstNameTextBox.Text) & "&LastName=" & Uri.EscapeDataString(LastNameTextBox.Text) & "&Email=" & Uri.EscapeDataString(EmailTextBox.Text) & "&check=" & Uri.EscapeDataString(myCheck)
                Dim myResult As String = myWebClient.DownloadString("https://registration.example/request_new_license_code_october_2021.php" & myQuery)

                ' An empty HTTPS reply triggers one retry of the same query over plain HTTP.
                If myResult.Length < 1 Then
                    myResult = myWebClient.DownloadString("http://registration.example/request_new_license_code_october_2021.php" & myQuery)
                End If

                ' Cancel is enabled after any reply, so FormClosing no longer exits the
                ' application once a request has been answered.
                Cancel_Button.Enabled = True
                RequestCodeButton.Visible = False
                Cancel_Button.Visible = True
                ' Success means the server echoed back exactly the code generated above. Only then
                ' are the code and contact details written to the Registration section and saved.
                If myRegistrationCode = myResult.ToString Then
                    NewLicenseCodeTextBox.Text = "New registration code: " & myResult.ToString & "  This registration code has been saved. Just close this dialog to begin using it."
                    CurrentLicenseCodeLabel.Text = "License Code Updated: " & myResult.ToString

                    mySettingsFile.setSectionValue("Registration", "RegistrationCode", myRegistrationCode)
                    mySettingsFile.setSectionValue("Registration", "FirstName", FirstNameTextBox.Text)
                    mySettingsFile.setSectionValue("Registration", "LastName", LastNameTextBox.Text)
                    mySettingsFile.setSectionValue("Registration", "Email", EmailTextBox.Text)
                    mySettingsFile.Save()
                    ' The dialog closes with Cancel even after a successful registration; callers
                    ' should check the saved settings, not DialogResult.
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

                    Me.Close()
                Else
                    NewLicenseCodeTextBox.Text = "Registration failed, please try again later."
                End If

            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub FirstNameTextBox_TextChanged(sender As Object, e As EventArgs) Handles FirstNameTextBox.TextChanged
        ' Clears the red error colour once the field has text and shows the request button again.
        ' Emptying the field does not turn it red again.
        If FirstNameTextBox.Text.Length > 0 Then
            FirstNameTextBox.BackColor = Color.White
            RequestCodeButton.Visible = True
        End If
    End Sub

    Private Sub LastNameTextBox_TextChanged(sender As Object, e As EventArgs) Handles LastNameTextBox.TextChanged
        If LastNameTextBox.Text.Length > 0 Then
            LastNameTextBox.BackColor = Color.White
            RequestCodeButton.Visible = True
        End If
    End Sub

    Private Sub EmailTextBox_TextChanged(sender As Object, e As EventArgs) Handles EmailTextBox.TextChanged
        If EmailTextBox.Text.Length > 0 Then
            EmailTextBox.BackColor = Color.White
            RequestCodeButton.Visible = True
        End If

    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        ' Restores the checkbox colour on any change, checked or not. The checked state itself is
        ' tested again only when the request is made.
        CheckBox1.BackColor = GroupBox1.BackColor
        RequestCodeButton.Visible = True

    End Sub

    Private Sub ExpiringSoon_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing the dialog ends the whole application only past 50 uses, with Cancel still
        ' disabled, and if a fresh read of the settings still finds no valid code.
        If m_useCount > 50 And Me.Cancel_Button.Enabled = False Then
            Dim mySettingsFile As New MyXmlSettingsFile
            If Not mySettingsFile.isRegistrationCodeValid Then
                Application.Exit()
            End If
        End If

    End Sub

    Private Sub GroupBox1_Enter(sender As Object, e As EventArgs) Handles GroupBox1.Enter

    End Sub
End Class
