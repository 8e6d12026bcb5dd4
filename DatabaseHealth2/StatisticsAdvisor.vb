''' <summary>
''' A dialog that shows a statistics recommendation for one index of a table and can run UPDATE
''' STATISTICS on it. The caller passes the database, table, index, recommendation code and row
''' count to the ShowDialog overload, which stores them in fields before the form opens. The Load
''' handler reads those fields to choose the message and which action controls to show. Clicking the
''' update button runs the statement, hides the actions and switches the message to the same text as
''' code 99.
''' </summary>
Public Class StatisticsAdvisor

    Protected database As Database = Nothing

    Private m_table As String = ""
    Private m_index As String = ""
    ''' <summary>
    ''' The default of -1 matches no case in the Load handler, so the message box keeps its designer
    ''' text.
    ''' </summary>
    Private m_recommendation As Integer = -1
    Private m_rows As Long

    ''' <summary>
    ''' The fields must be set before the base ShowDialog call, because the Load event that reads
    ''' them fires during that call.
    ''' </summary>
    Public Overloads Function ShowDialog(ByRef database As Database, ByVal table As String, ByVal index As String, ByVal recommendation As Integer, ByVal rows As Long) As DialogResult
        Me.database = database
        Me.m_rows = rows
        m_table = table
        m_index = index
        m_recommendation = recommendation

        Return ShowDialog()
    End Function

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub StatisticsAdvisor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        IndexName.Text = "[" & database.getDatabaseName() & "]." & m_index
        tableName.Text = m_table
        UpdateStatsButton.Visible = False
        CreateStatsButton.Visible = False
        AvailableActionsLabel.Visible = False

        ' An empty table takes precedence over any recommendation code.
        If m_rows = 0 Then
            RecommendationTextBox.Text = "No rows in the table.  Add some rows before you think about statistics."
        Else
            ' Only codes 0 and 1 show the label and update button; 2 and 99 set text only, and any
            ' other value leaves the text unchanged.
            Select Case m_recommendation
            Case 0 :
                RecommendationTextBox.Text = "No statistics available for one or more indexes.  Missing statistics may prevent the query optimizer from picking the right index to use. Strongly Recommend: UPDATE STATISTICS or CREATE STATISTICS."
                AvailableActionsLabel.Visible = True
                UpdateStatsButton.Visible = True
            Case 1 :
                RecommendationTextBox.Text = "Old statistics on one or more indexes, may cause incorrect usage of indexes, which may impact the performance of your queries. UPDATE STATISTICS."
                AvailableActionsLabel.Visible = True
                UpdateStatsButton.Visible = True
            Case 2 :
                RecommendationTextBox.Text = "There have been no rows added or removed since the statistics were last updated.  Nothing needed here."
            Case 99 :
                RecommendationTextBox.Text = "Looking Fine. Do Nothing with these statistics."
            End Select
        End If
    End Sub

    Private Sub UpdateStatsButton_Click(sender As Object, e As EventArgs) Handles UpdateStatsButton.Click
        ' Any "]" in the database or index name is doubled so the name stays inside its brackets,
        ' e.g. index a]b becomes [a]]b].
        database.ExecuteNonQuery("UPDATE STATISTICS [" & Replace(database.getDatabaseName(), "]", "]]") & "]." & m_table & " [" & Replace(m_index, "]", "]]") & "]", 30)
        UpdateStatsButton.Visible = False
        CreateStatsButton.Visible = False
        AvailableActionsLabel.Visible = False
        RecommendationTextBox.Text = "Looking Fine. Do Nothing with these statistics."
    End Sub

    Private Sub CreateStatsButton_Click(sender As Object, e As EventArgs) Handles CreateStatsButton.Click

    End Sub

    ''' <summary>
    ''' The link label and the picture box both open the same help page through this method.
    ''' </summary>
    Private Sub HelpLink()
        Process.Start("http://dbtool.example/Statistics-Advisor")
    End Sub
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        HelpLink()
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        HelpLink()
    End Sub
End Class
