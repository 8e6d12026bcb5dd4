Imports System.Data.SqlClient

''' <summary>
''' Advice for a query whose cached plan was used only once: the query, and whether the server
''' keeps only a plan stub for such queries ("optimize for ad hoc workloads").
''' </summary>
Public Class OneTimeUseAdvisor

    Private m_dataSource As String
    Private m_databaseName As String
    Private m_query As String

    ''' <summary>
    ''' Used through the default instance; Load reads what is stored here.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal dataSource As String, ByVal databaseName As String, ByVal query As String) As DialogResult
        ' These are stored before MyBase.ShowDialog because the Load handler runs inside that call
        ' and reads them.
        m_dataSource = dataSource
        m_databaseName = databaseName
        m_query = query
        Return MyBase.ShowDialog()
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub OneTimeUseAdvisor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim helper As New StringHelper
        QueryTextBox.Text = helper.cleanUpTsqlForDisplay(m_query)
        ' Every branch below, the Catch included, replaces this text, so it ends up blank only if
        ' Load stops before the Try.
        AdHocLabel.Text = ""

        Dim database As New Database(m_dataSource, m_databaseName)
        ' Pooling=false makes Close end the physical connection instead of returning it to the
        ' pool.
        Dim conn As New SqlConnection(database.getFullDataSourceString() + ";Pooling=false;")
        Try
            conn.Open()
            ' The CAST turns value_in_use into an integer, so the check below sees 1 for on and
            ' any other number for off.
            Dim cmd As New SqlCommand("SELECT CAST(value_in_use AS INT) AS OptimizeForAdHoc FROM sys.configurations WHERE name = @configName; -- DatabaseHealth", conn)
            cmd.Parameters.Add("@configName", SqlDbType.NVarChar).Value = "optimize for ad hoc workloads"
            Dim value As Object = cmd.ExecuteScalar()
            ' ExecuteScalar gives Nothing when no row matches the setting name, and a DBNull value
            ' is treated the same way.
            If value Is Nothing OrElse IsDBNull(value) Then
                AdHocLabel.Text = "This server has no ""optimize for ad hoc workloads"" setting."
            ElseIf CInt(value) = 1 Then
                AdHocLabel.Text = """optimize for ad hoc workloads"" is on: a query run once keeps only a small plan stub in the cache."
            Else
                AdHocLabel.Text = """optimize for ad hoc workloads"" is off: turning it on keeps only a small plan stub for a query run once."
            End If
        Catch ex As Exception
            ' If the connection or the query fails, the label shows the error text instead of the
            ' setting.
            AdHocLabel.Text = ex.Message
        Finally
            ' This also runs when Open failed, and closing a connection that never opened does not
            ' throw.
            conn.Close()
        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://www.dbmonitor.example/One-Time-Use-Queries-Advisor")
    End Sub

End Class
