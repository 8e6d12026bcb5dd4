''' <summary>
''' Shows Reporting Services activity for the last 24 hours: an hourly chart of report executions
''' and a list of each execution. The constructor builds two queries against the selected catalog
''' database and stores them with setQuery and setGridQuery. The inherited display method then draws
''' the chart from the hourly query and fills the list from the detail query.
''' </summary>
Public Class SsrsRecentlyRunReports
    Inherits AutomaticStackedBarListview


    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)

        Try
            ' Runs first because setupControls and the query building below use mainForm and
            ' Me.database.
            SetInitialParams(mainFormIn, database, False)
            setupControls()

            ' Setup query
            Dim pageName As String = "SSRS Reports Run (last 24 hours)"
            Dim xmlSettings As New MyXmlSettingsFile
            setPageName(pageName)
            Dim tsql As String = ""
            ' datesCTE yields 25 hourly points, from the current hour back to 24 hours earlier,
            ' and the left join reports 0 for hours with no runs. Column 0 is the hour label, 1 is
            ' the count and 2 is the tooltip, matching the ordinals passed to the display call.
            tsql = <code><![CDATA[
;WITH datesCTE AS
(
	SELECT DATEADD(hour, DATEDIFF(hour, 0, getdate()), 0) as TheTime, 0 as depth
	UNION ALL
	SELECT DATEADD(hour, -1, TheTime), depth + 1
	FROM datesCTE
	WHERE depth < 24
),
usageCTE AS
(
	SELECT  DATEADD(hour, DATEDIFF(hour, 0, l.TimeStart), 0) as TruncatedToHour,
		   COUNT(*) as ReportsRun
	FROM [ReportServer].[dbo].[ExecutionLog] (NOLOCK) AS l
	INNER JOIN [ReportServer].[dbo].[Catalog] (NOLOCK) AS c ON l.ReportID = C.ItemID
	WHERE c.Type = 2 -- Only show reports 1=folder, 2=Report, 3=Resource, 4=Linked Report, 5=Data Source
	GROUP BY DATEADD(hour, DATEDIFF(hour, 0, l.TimeStart), 0)
)
SELECT 
	--CONVERT(varchar(5),d.TheTime, 101) + 
	REPLACE(right(convert(varchar(32),d.TheTime,100),8), ':00', '') as TheTime
    , isnull(u.ReportsRun, 0) as ReportsRun
	, cast(d.TheTime as varchar(100)) + ' Reports run: ' + cast(isnull(u.ReportsRun, 0) as varchar(100))
  FROM datesCTE d
LEFT OUTER JOIN usageCTE u on d.TheTime = u.TruncatedToHour
ORDER BY d.TheTime ASC
OPTION(MAXRECURSION 0);  -- DatabaseHealth
        ]]></code>.Value

            ' Points the query at the chosen database. Doubling "]" keeps a name such as A]B
            ' inside one bracketed identifier, [A]]B].
            tsql = tsql.Replace("[ReportServer].[dbo].", "[" & Me.database.getDatabaseName().Replace("]", "]]") & "].[dbo].")
            setQuery(tsql)

            Dim tsqlGrid As String
            ' Returns ten columns, matching the 10 list columns passed below and the headers after
            ' Row. Only runs that ended within the last day are included, newest start first.
            tsqlGrid = <code><![CDATA[
SELECT  c.Name,
        c.[Path],
        l.UserName,
        l.TimeEnd,
        l.TimeDataRetrieval,
        l.TimeProcessing,
        l.TimeRendering,
        l.Status,
        l.ByteCount,
        l.[RowCount]
FROM [ReportServer].[dbo].[ExecutionLog](NOLOCK) AS l
INNER JOIN [ReportServer].[dbo].[Catalog](NOLOCK) AS c ON l.ReportID = C.ItemID
WHERE c.Type = 2 -- Only show reports 1=folder, 2=Report, 3=Resource, 4=Linked Report, 5=Data Source
and l.TimeEnd > getDate() - 1
ORDER BY l.TimeStart DESC; -- DatabaseHealth
        ]]></code>.Value

            tsqlGrid = tsqlGrid.Replace("[ReportServer].[dbo].", "[" & Me.database.getDatabaseName().Replace("]", "]]") & "].[dbo].")
            setGridQuery(tsqlGrid)

            ' Show the data.
            showStackedBarPanelWithParamsForDatabase(10, 1, 2, 0, "No SSRS Reports run recently", 3)
            ' Resized only when the grid returned rows; otherwise the list view has already been
            ' replaced by the none-found message.
            If lv.Items.Count > 0 Then
                lv.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, 2, 3, 4, -1)
            End If
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub setupControls()
        Try
            mainForm.removeAllListViewsAndCharts()
            ' The Time header holds TimeEnd.
            lv.MakeColumnHeaders("Row", 60, HorizontalAlignment.Center,
                                  "Name", 100, HorizontalAlignment.Center,
                                  "Path", 200, HorizontalAlignment.Center,
                                  "UserName", 100, HorizontalAlignment.Left,
                                  "Time", 100, HorizontalAlignment.Center,
                                  "TimeDataRetrieval", 100, HorizontalAlignment.Left,
                                  "TimeProcessing", 100, HorizontalAlignment.Left,
                                  "TimeRendering", 100, HorizontalAlignment.Left,
                                  "Status", 100, HorizontalAlignment.Left,
                                  "ByteCount", 100, HorizontalAlignment.Left,
                                  "RowCount", 100, HorizontalAlignment.Left)

        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

End Class
