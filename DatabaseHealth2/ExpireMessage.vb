''' <summary>
''' Shows a notice that the running copy has expired and offers the download page. Load fills the
''' text box, and TextChanged rewrites any change to keep the notice fixed. OK and Cancel close the
''' form and return the choice through DialogResult. The link label, the plain label and clicks in
''' the text box each open the download page with Process.Start.
''' </summary>
Public Class ExpireMessage
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        ' The caller of ShowDialog reads this value to learn which button closed the form.
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://downloads.example/download")
    End Sub

    Private Sub ExpireMessage_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ExpireRichTextBox.Text = "You are using an expired version of Datbase Health Monitor.  You can continue to use this version, but it is suggested that you visit http://downloads.example/download to get an updated version with bug fixes and new features."
    End Sub

    ''' <summary>
    ''' Any click anywhere in the box opens the page, not only a click on the address.
    ''' </summary>
    Private Sub ExpireRichTextBox_MouseClick(sender As Object, e As MouseEventArgs) Handles ExpireRichTextBox.MouseClick
        System.Diagnostics.Process.Start("http://downloads.example/download")
    End Sub

    Private Sub ExpireRichTextBox_TextChanged(sender As Object, e As EventArgs) Handles ExpireRichTextBox.TextChanged
        ' Any edit, including typing by the user, is replaced by the same notice set in Load.
        ExpireRichTextBox.Text = "You are using an expired version of Datbase Health Monitor.  You can continue to use this version, but it is suggested that you visit http://downloads.example/download to get an updated version with bug fixes and new features."
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click
        System.Diagnostics.Process.Start("http://downloads.example/download")
    End Sub
End Class
