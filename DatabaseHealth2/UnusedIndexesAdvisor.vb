' Shows a dialog with advice on one index reported as unused. ShowDialog first stores the index's
' table, name, size and type. On load, the form puts those four values in labels and asks the
' server for its uptime over a new connection. It then picks the advice text from the uptime and
' the index type, and both clickable controls open the same help page.
Imports System.Data.SqlClient

Public Class UnusedIndexesAdvisor

    Protected database As Database = Nothing
    Private m_tableName, m_indexName, m_size, m_type As String

    ''' <summary>
    ''' Callers must use this overload rather than the base ShowDialog, because the Load handler
    ''' reads the database and the four fields that are set here before the form is shown.
    ''' </summary>
    Public Overloads Function ShowDialog(ByRef database As Database, ByVal indexName As String, ByVal tableName As String, ByVal size As String, ByVal type As String) As System.Windows.Forms.DialogResult
        Me.database = database
        m_tableName = tableName
        m_indexName = indexName
        m_size = size
        m_type = type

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

    Private Sub UnusedIndexesAdvisor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Set the 4 items at the top so they can be compared with those listed for the index.
        Label1.Text = "Table Name: " + m_tableName
        Label2.Text = "Index Name: " + m_indexName
        Label3.Text = "Index Size: " + m_size
        Label4.Text = "Index Type: " + m_type


        '-------------------------------------------
        'Check the amount of time the server has been up, if less than 24 hours do not offer advice.
        '-------------------------------------------
        Dim uptimeMinutes As Integer
        ' Pooling is turned off, so the Close below ends the physical connection instead of
        ' returning it to a pool.
        Dim dbconn As New SqlConnection(database.getFullDataSourceString + ";Pooling=false;")
        ' The nested Finally blocks close the reader and then the connection even if the query
        ' throws, though the exception still escapes Load.
        Try
            dbconn.Open()

            Dim uptimeCommand As New SqlCommand(My.Resources.tsqlServerUptime, dbconn)
            Dim uptimeReader As SqlDataReader
            uptimeReader = uptimeCommand.ExecuteReader()
            Try
                ' Each row overwrites the value, so the second column of the last row is used;
                ' with no rows, uptimeMinutes stays 0.
                While uptimeReader.Read()
                    uptimeMinutes = uptimeReader(1)
                End While
            Finally
                uptimeReader.Close()
            End Try
        Finally
            'Close the connection, we're done talking to the DBMS.
            dbconn.Close()
        End Try

        ' 1440 minutes is 24 hours, so an uptime of 1439 gets this message and 1440 goes on to the
        ' type checks; an empty result (0) also lands here.
        If (uptimeMinutes < 1440) Then
            AdviceTextBox.Text = "Your database was restarted in the last 24 hours, and has not been up long enough to offer advice.  It is dangerous to rely on the unused index statistics when your server has not been running for long.  Try again tomorrow." & vbCrLf & vbCrLf & "  * For more information click the link below."

            'This returns true if this index is a clustered index.
        ElseIf m_type = "CLUSTERED" Then
            AdviceTextBox.Text = "Considerations for an unused Clustered index." & vbCrLf & "  * Is there a NonClustered index with the same columns?" & vbCrLf & "  * Is the clustering on the right columns?" & vbCrLf & vbCrLf & "  * For more information click the link below."

        ElseIf m_type = "NONCLUSTERED" Then
            ' If the type matches neither string exactly, no branch runs and the advice box keeps
            ' its existing text.
            AdviceTextBox.Text = "Considerations for an unused NonClustered index." & vbCrLf & "  * Is there a duplicate index with the same columns?  See the duplicate indexes report." & vbCrLf & "  * If this index is not being used, could it just be dropped?" & vbCrLf & vbCrLf & "  * For more information click the link below."
        End If

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Process.Start hands the URL to the shell, which opens it in the default browser.
        System.Diagnostics.Process.Start("http://advisor-help.example/Unused-Indexes-Advisor")
    End Sub

    'This event handler occurs when the user clicks on the icon at top right of the form.
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        System.Diagnostics.Process.Start("http://advisor-help.example/Unused-Indexes-Advisor")
    End Sub

End Class
