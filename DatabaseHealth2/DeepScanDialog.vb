''' <summary>
''' When the dialog loads, it reads issue definitions from an embedded XML resource and opens one
''' non-pooled SQL connection from the database's data source string. It then runs each Issue
''' element's text as a query and adds every returned row to the list view supplied by the caller,
''' marked "Deep Scan". The listViewQuickScan and database fields must be set before the dialog is
''' shown. The shared connection field is used by both the load loop and processDeepScanQuery, and
''' it is closed once all issues have run.
''' </summary>
Public Class DeepScanDialog
    Public listViewQuickScan As ListView
    Public database As Database = Nothing
    Private connection As System.Data.SqlClient.SqlConnection = Nothing
    Private xmldoc As System.Xml.XmlDocument = Nothing
    ''' <summary>
    ''' The first column is the list's count before the add, so row numbers carry on after existing
    ''' entries; a list holding 3 items gives the new row "3".
    ''' </summary>
    Private Sub AddRowToQuickScanList(ByVal message As String, Optional ByVal details As String = "", Optional ByVal issueID As String = "", Optional ByVal url As String = "http://sqlreview.example")

        Dim item As New ListViewItem

        Dim count As Integer = listViewQuickScan.Items.Count
        item.Text = count.ToString
        item.SubItems.Add("Deep Scan")
        item.SubItems.Add(message)
        item.SubItems.Add(url)
        item.SubItems.Add(issueID)
        item.SubItems.Add(details)

        listViewQuickScan.Items.Add(item)
    End Sub

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub DeepScanDialog_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ProcessingLabel.Visible = False
        ProcessingProgressBar.Visible = False
        xmldoc = New System.Xml.XmlDocument
        xmldoc.LoadXml(My.Resources.DeepScanQueries)
        ' DoEvents lets the form repaint before the blocking connection open and queries start.
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        ProcessingLabel.Visible = True
        ProcessingProgressBar.Visible = True
        RunDeepScanButton.Visible = False
        ' With pooling off, Close ends the physical connection rather than returning it to a pool.
        connection = New System.Data.SqlClient.SqlConnection(database.getFullDataSourceString & ";Pooling=false;")
        connection.Open()
        Dim issues As System.Xml.XmlNodeList
        issues = xmldoc.GetElementsByTagName("Issue")
        ' The maximum is count+1 and the bar starts at 1, so five issues take the value from 1 to
        ' 6, which fills the bar.
        ProcessingProgressBar.Maximum = issues.Count + 1
        ProcessingProgressBar.Value = 1
        Try
        For Each issue As System.Xml.XmlElement In issues
            Application.DoEvents()
            Dim name As String = issue.Attributes("Name").InnerText
            Dim id As String = issue.Attributes("IssueID").InnerText
            Dim query As String = issue.InnerText

            'strip out the "issue" prefix from the 'issue#' in the XML data
            id = id.Replace("issue", "")
            ' An IssueID of "issue12" arrives here as "12".
            processDeepScanQuery(name, id, query)
            Application.DoEvents()
            ProcessingProgressBar.Value += 1
        Next
        Finally
            ' The connection closes even when a query throws, but the exception still escapes, so
            ' the label is not set to complete.
            connection.Close()
        End Try
        ProcessingLabel.Text = "Processing: Complete"

    End Sub


    ''' <summary>
    ''' Each result row must supply the message, details and url in columns 0, 1 and 2.
    ''' </summary>
    Private Sub processDeepScanQuery(ByVal name As String, ByVal id As String, ByVal tsql As String)
        ProcessingLabel.Text = "Processing: " & name

        Application.DoEvents()
        Application.DoEvents()
        Dim command As New System.Data.SqlClient.SqlCommand(tsql, connection)
        Dim q As New Query
        Dim dr As System.Data.SqlClient.SqlDataReader

        dr = q.WrapExecuteReader(command, 90)
        Try
        While dr.Read
            AddRowToQuickScanList(dr.Item(0), dr.Item(1), id, dr.Item(2))
        End While
        Finally
            ' The reader is closed before the next issue's command runs on the same connection.
            dr.Close()
        End Try
    End Sub
   
End Class
