' Shows a modal dialog that takes a database and a query text, looks up matching rows through a
' SQL resource, and lists each row's byte size and text. The overloaded ShowDialog stores both
' inputs in fields. The Load handler then builds a wildcard search term from the query, runs the
' lookup on a non-pooled connection, and fills the list view and the savings label.
Imports System.Data.SqlClient
Imports DatabaseHealthComponents

Public Class NeedsParamsAdvisor

  Private m_query As String

  ''' <summary>
  ''' Both fields must be set before MyBase.ShowDialog, because the Load handler that reads them
  ''' runs inside that call.
  ''' </summary>
  Public Overloads Function ShowDialog(ByRef database As Database, ByVal query As String) As DialogResult

    m_query = query

    Me.database = database

    Return MyBase.ShowDialog()

  End Function

  Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
    Me.DialogResult = Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

  Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

  Private Sub NeedsParamsAdvisor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    Dim helper As StringHelper = New StringHelper

    QueryTextBox.Text = helper.cleanUpTsqlForDisplay(m_query)

    ListView1.Items.Clear()

    'we're going to match on the tsql text up to the first @?, since the parameters may change.
    Dim querySearchTerm As String = m_query
    ' Each literal '@?' becomes a '%' wildcard and one more '%' is appended, so "where id = '@?'"
    ' becomes "where id = %%".
    querySearchTerm = querySearchTerm.Replace("'@?'", "%")
    querySearchTerm = querySearchTerm + "%"

    ' Brackets get a backslash prefix so they are searched as literal characters.
    querySearchTerm = querySearchTerm.Replace("[", "\[")
    querySearchTerm = querySearchTerm.Replace("]", "\]")

    ' Pooling=false makes this open its own physical connection.
    Dim connstr As String = database.getFullDataSourceString() + ";Pooling=false;"
    Dim conn As SqlConnection = New SqlConnection(connstr)
    Try
    conn.Open()

    Dim cmd As SqlCommand = New SqlCommand(My.Resources.Resources.tsqlNeedsParamsMatch, conn)

    cmd.Parameters.Add("@queryToFind", SqlDbType.VarChar)
    cmd.Parameters("@queryToFind").Value = querySearchTerm

    Dim rdr As SqlDataReader = cmd.ExecuteReader()

    Dim rowCount As Integer = 0

    Dim totalBytesSaved As Long = 0

    While rdr.Read()
      rowCount = rowCount + 1

      Dim item As New ListViewItem

      item.Text = NumberFormatter.BytesAsString(rdr.Item(0))
      item.SubItems.Add(rdr.Item(1))
      ListView1.Items.Add(item)

      ' The first row's size is left out of the total; only later rows are summed.
      If rowCount > 1 Then
        totalBytesSaved += rdr.Item(0)
      End If

    End While

    rdr.Close()
    conn.Close()

    ListView1.View = View.Details
    ListView1.FullRowSelect = True

    ListView1.AutoResizeColumn(0, ColumnHeaderAutoResizeStyle.ColumnContent)
    ListView1.AutoResizeColumn(1, ColumnHeaderAutoResizeStyle.ColumnContent)

    savingsLabel.Text = ("Parameterizing the following query will save " + _
                          NumberFormatter.BytesAsString(totalBytesSaved) + _
                          " in the plan cache.")
    Finally
      ' Closing again here covers the path where an exception skipped the earlier Close.
      conn.Close()
    End Try

  End Sub

  Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
    System.Diagnostics.Process.Start("http://www.dbmonitor.example/Queries-Needing-Params-Advisor")
  End Sub

  Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
    System.Diagnostics.Process.Start("http://www.dbmonitor.example/Queries-Needing-Params-Advisor")
  End Sub

  Protected database As Database = Nothing

End Class
