Imports System.Data.SqlClient

''' <summary>
''' Shows a query (or script) to read and copy. Given a database and runQuery, the user may edit it
''' and run it there: the first result set goes to the grid, the outcome or error to the label.
''' Used through its default instance, so every ShowDialog starts from an empty result.
''' </summary>
Public Class genericShowQuery

    Private m_database As Database = Nothing

    Public Overloads Function ShowDialog(ByVal database As Database, ByVal query As String, ByVal title As String, ByVal runQuery As Boolean) As DialogResult
        m_database = database
        Text = title
        QueryTextBox.Text = query
        ResultGrid.DataSource = Nothing
        ResultLabel.Text = ""
        ' Only a caller that wants the query run gets the Run button and the result area.
        Run_Button.Visible = runQuery AndAlso database IsNot Nothing
        ResultGrid.Visible = Run_Button.Visible
        Return MyBase.ShowDialog()
    End Function

    Public Overloads Function ShowDialog(ByVal dataSource As String, ByVal databaseName As String, ByVal query As String, ByVal title As String, ByVal runQuery As Boolean) As DialogResult
        Return ShowDialog(New Database(dataSource, databaseName), query, title, runQuery)
    End Function

    Public Overloads Function ShowDialog(ByVal query As String, ByVal title As String) As DialogResult
        Return ShowDialog(CType(Nothing, Database), query, title, False)
    End Function

    Private Sub Run_Button_Click(sender As Object, e As EventArgs) Handles Run_Button.Click
        ResultGrid.DataSource = Nothing
        ResultLabel.Text = ""
        Dim connection As New SqlConnection(m_database.getFullDataSourceString() & ";Pooling=false;")
        Try
            connection.Open()
            Dim command As New SqlCommand(QueryTextBox.Text, connection)
            Dim q As New Query
            Dim reader As SqlDataReader = q.WrapExecuteReader(command, 90)
            ' WrapExecuteReader gives Nothing on a timeout.
            If reader Is Nothing Then
                ResultLabel.Text = "The query timed out."
            Else
                Dim table As New DataTable
                table.Load(reader)
                reader.Close()
                ResultGrid.DataSource = table
                If table.Columns.Count > 0 Then
                    ResultLabel.Text = table.Rows.Count & " row(s) returned."
                Else
                    ResultLabel.Text = "Query completed."
                End If
            End If
        Catch ex As SqlException
            ResultLabel.Text = ex.Errors(0).Message
        Catch ex As Exception
            ResultLabel.Text = ex.Message
        Finally
            connection.Close()
        End Try
    End Sub

    Private Sub Copy_Button_Click(sender As Object, e As EventArgs) Handles Copy_Button.Click
        Clipboard.SetText(QueryTextBox.Text)
    End Sub

    Private Sub Close_Button_Click(sender As Object, e As EventArgs) Handles Close_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
