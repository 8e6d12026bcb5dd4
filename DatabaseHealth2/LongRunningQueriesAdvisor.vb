''' <summary>
''' A modal dialog that shows one query's text and timing figures. The caller passes the values to
''' ShowDialog, which stores them in fields; the Load handler then copies them into the text box and
''' labels. OK and Cancel set the result returned to the caller, and the link and the picture both
''' open the same help page.
''' </summary>
Public Class LongRunningQueriesAdvisor

    Private m_query As String
    Private m_longestRunTime As Integer
    Private m_totalRunTime As Integer
    Private m_averageRunTime As Integer
    Private m_timesRun As Integer

    Public Shadows Function ShowDialog(ByVal datasourceString As String, ByVal database As String, ByVal query As String, ByVal totalRunTime As Integer, ByVal longestRunTime As Integer, ByVal averageRunTime As Integer, ByVal timesRun As Integer) As System.Windows.Forms.DialogResult
        m_query = query
        m_longestRunTime = longestRunTime
        m_totalRunTime = totalRunTime
        m_averageRunTime = averageRunTime
        m_timesRun = timesRun
        ' The fields must be set before this call, because Load runs during it and reads them.
        Return MyBase.ShowDialog()
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub LongRunningQueriesAdvisor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.QueryTextBox.Text = m_query
        ' Values are shown as given, with " ms" appended, so 1500 displays as "Total Run Time:
        ' 1500 ms".
        Me.TotalRunTimeLabel.Text = "Total Run Time: " & m_totalRunTime.ToString() & " ms"
        Me.LongestRunTimeLabel.Text = "Longest Run Time: " & m_longestRunTime.ToString() & " ms"
        Me.AverageRunTimeLabel.Text = "Average Run Time: " & m_averageRunTime.ToString() & " ms"
        Me.TimesRunLabel.Text = "Times Run: " & m_timesRun.ToString()

        ' The handler is attached at run time, so each Load adds it again.
        AddHandler Me.QueryTextBox.KeyDown, AddressOf TextBox_KeyDown

    End Sub

    Private Sub TextBox_KeyDown(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim tb As TextBox = CType(sender, TextBox)
        ' Modifiers must equal Control exactly, so Ctrl+A selects the whole query but Ctrl+Shift+A
        ' does not.
        If e.KeyCode = Keys.A AndAlso e.Modifiers = Keys.Control Then
            tb.SelectAll()
        End If
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://sqladvisor.example/Long-Running-Queries-Advisor")
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        ' The picture opens the same page as the link label.
        System.Diagnostics.Process.Start("http://sqladvisor.example/Long-Running-Queries-Advisor")
    End Sub
End Class
