''' <summary>
''' Lists the users who ran reports in the last seven days, with each user's run count and latest
''' run time, busiest first. The window functions partitioned by UserName put the same count and
''' maximum on every execution row, and DISTINCT collapses those rows to one per user. No grid query
''' is set, so the list rows come from this same query.
''' </summary>
Public Class SsrsUsersReport
    Inherits AutomaticHorizontalBarListview

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)

        Try
            SetInitialParams(mainFormIn, database, False)
            setupControls()
            Dim pageName As String = "SSRS Report Users"
            Dim xmlSettings As New MyXmlSettingsFile
            setPageName(pageName)
            Dim tsql As String = ""
            tsql = <code><![CDATA[
SELECT DISTINCT l.UserName, 
       count(*) OVER(PARTITION BY l.UserName) as ReportsRunLast7Days,
	   max(l.TimeStart) OVER(PARTITION BY l.UserName) as LastReportRun
  FROM [ReportServer].[dbo].[ExecutionLog] (NOLOCK) AS l
 INNER JOIN [ReportServer].[dbo].[Catalog] (NOLOCK) AS c ON l.ReportID = C.ItemID
 WHERE c.Type = 2 -- Only show reports 1=folder, 2=Report, 3=Resource, 4=Linked Report, 5=Data Source
   AND l.TimeStart > getdate() - 7
 ORDER BY ReportsRunLast7Days DESC;
        ]]></code>.Value

            ' Applies the same database-name substitution, with "]" doubled.
            tsql = tsql.Replace("[ReportServer].[dbo].", "[" & Me.database.getDatabaseName().Replace("]", "]]") & "].[dbo].")
            setQuery(tsql)

            ' Show the data.
            showStackedBarPanelWithParamsForDatabase(3, 1, 0, 0, "No SSRS reports run in the last 7 days.", "")
            ' The display call takes columns 0 to 2 for the list, column 1 as the bar value, and
            ' the user name in column 0 as both tooltip and label. Resizing runs only when rows
            ' came back.
            If lv.Items.Count > 0 Then
                lv.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, 2, 3, -1, -1)
            End If
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub setupControls()
        Try
            mainForm.removeAllListViewsAndCharts()
            ' Headers follow Row with the query's three columns in their select order.
            lv.MakeColumnHeaders("Row", 60, HorizontalAlignment.Center,
                                  "User", 100, HorizontalAlignment.Center,
                                  "Reports Run Last 7 Days", 200, HorizontalAlignment.Center,
                                  "Last Run", 100, HorizontalAlignment.Center)

        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub
End Class
