' Builds a report speed view from the report server's execution log. A chart counts reports in
' five average-run-time bands, and a list shows per-report average, maximum and total run times
' limited to one band. The constructor opens a placeholder query so a reader exists, then
' LoadChart swaps in and reads the band query. ReloadListView fills the list for the starting
' filter, and ShowControls shows both controls or a message. Clicking a band calls ReloadListView
' with that band's label, so the chart labels and the Select Case strings must stay identical.
Imports DatabaseHealthComponents

Public Class SsrsSpeed
    Inherits ReportBaseClass
    Protected listView As New EnhancedListView
    Protected numbersWithLabels As New NumbersWithLabels
    ''' <summary>
    ''' Counts the rows loaded by the latest ReloadListView. ShowControls shows only a message when
    ''' it is zero.
    ''' </summary>
    Protected rowsRead As Integer

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, ByVal filter As String)

        Try
            SetInitialParams(mainFormIn, database, False)
            mainForm.startProgressBar()
            setupControls()
            ' LoadChart closes this reader before opening its own on connection. CloseQuery
            ' afterwards closes LoadChart's reader.
            OpenQuery("Select 1", "", "") ' Fake query to get the reader assigned.
            LoadChart()
            CloseQuery()
            ' A filter that matches no band adds no HAVING clause, so every report is listed.
            ReloadListView(filter)
            ShowControls()
            mainForm.FinishProgressBar()
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub setupControls()
        Try
            listView.Name = "SsrsReportSpeed"
            ' Column order matches the values LoadFromReader adds: row number, name, path, three
            ' run times and run count.
            listView.MakeColumnHeaders("Row", 65, HorizontalAlignment.Left,
                                       "Name", 200, HorizontalAlignment.Left,
                                       "Path", 200, HorizontalAlignment.Center,
                                       "Avg Run Time", 100, HorizontalAlignment.Center,
                                       "Max Run Time", 100, HorizontalAlignment.Center,
                                       "Total Run Time", 100, HorizontalAlignment.Center,
                                       "Times Run", 100, HorizontalAlignment.Center)

            ' Setup the chart.
            numbersWithLabels.setSortOnInsert(False)
            numbersWithLabels.ClearPoints()
            numbersWithLabels.setTitle("")
            ' The limit of five matches the five bands LoadChart adds.
            numbersWithLabels.setMaxPoints(5)
            numbersWithLabels.Visible = True

        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            mainForm.removeAllListViewsAndCharts()
            If rowsRead = 0 Then
                mainForm.showNoneFoundMessage("Nothing found.", "")
            Else
                mainForm.ControlsAddGenericChart(numbersWithLabels, 80)
                listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 2, -1, -1, -1, -1)
                ' The handler is attached only here, and ShowControls runs once from the
                ' constructor, so each click raises one reload.
                AddHandler numbersWithLabels.ChartClicked, AddressOf ChartClicked
                ' The title names the server from the connection string, not the database.
                mainForm.hideAllPanelsShowOneListView(listView, "SSRS Report Speed for " & database.getServerNameFromConnectString())
            End If
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub LoadFromReader()
        ' This will load the listView from the current T-SQL query which should be in the sqlDataReader.

        Try
            While reader.Read
                ' rowsRead doubles as the row-number text, so numbering restarts at 1 after each
                ' reload.
                rowsRead += 1
                ' Columns 2 to 4 are seconds, formatted by NumberFormatter; column 5 is the run
                ' count.
                listView.AddRow(7, rowsRead.ToString,
                                reader.Item(0),
                                reader.Item(1),
                                NumberFormatter.SecondsAsShortPreciseStringDecimal(reader.Item(2)),
                                NumberFormatter.SecondsAsShortPreciseStringDecimal(reader.Item(3)),
                                NumberFormatter.SecondsAsShortPreciseStringDecimal(reader.Item(4)),
                                reader.Item(5).ToString,
                                "", "", "", "", "", "")
            End While

        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub LoadChart()

        ' Closes the placeholder reader first, because a SqlConnection cannot run another command
        ' while a reader is open on it unless multiple active result sets are enabled.
        reader.Close()
        reader = Nothing

        Dim tsql As String = ""
        ' Averages data retrieval, processing and rendering milliseconds per report and divides by
        ' 1000.0 to get seconds, then counts reports per band. A report averaging 400 + 300 + 800
        ' ms is 1.5 s and counts in Seconds1to10.
        tsql = <code><![CDATA[
;WITH averageReportRunCTE as 
(
 SELECT AVG(l.TimeDataRetrieval + l.TimeProcessing + l.TimeRendering) / 1000.0 [AvgRun]
  FROM [ReportServer].[dbo].[ExecutionLog](NOLOCK) AS l
 INNER JOIN [ReportServer].[dbo].[Catalog](NOLOCK) AS c ON l.ReportID = C.ItemID
 WHERE c.Type = 2 -- Only show reports 1=folder, 2=Report, 3=Resource, 4=Linked Report, 5=Data Source
 GROUP BY c.Name,
          c.[Path],
          l.InstanceName,
          l.ReportID
)
SELECT 
	   ( SELECT count(avgRun)
		   FROM averageReportRunCTE 
          WHERE avgRun < 1) AS SecondsLessThan1,
	   ( SELECT count(avgRun)
		   FROM averageReportRunCTE 
          WHERE avgRun between 1 and 9.99999) AS Seconds1to10,
	   ( SELECT count(avgRun)
		   FROM averageReportRunCTE 
          WHERE avgRun between 10 and 59.99999) AS Seconds10to60,
	   ( SELECT count(avgRun)
		   FROM averageReportRunCTE 
          WHERE avgRun between 60 and 599.99999) AS Minutes1to10,
	   ( SELECT count(avgRun)
		   FROM averageReportRunCTE 
          WHERE avgRun >= 600) AS MinutesGreaterThan10; -- DatabaseHealth
        ]]></code>.Value

        tsql = tsql.Replace("[ReportServer].[dbo].", "[" & database.getDatabaseName().Replace("]", "]]") & "].[dbo].")
        Dim command As SqlClient.SqlCommand
        command = New SqlClient.SqlCommand(tsql, connection)
        Dim q As New Query
        reader = q.WrapExecuteReader(command, 90)

        ' The query selects only aggregates, so it returns one row. Each band's count is both the
        ' point's first argument and its value, and the labels are the names ChartClicked passes
        ' back.
        If reader.Read Then
            numbersWithLabels.setChartPoint(reader("SecondsLessThan1"), CInt(reader("SecondsLessThan1")), "< 1 sec")
            numbersWithLabels.setChartPoint(reader("Seconds1to10"), CInt(reader("Seconds1to10")), "1 to 10 sec")
            numbersWithLabels.setChartPoint(reader("Seconds10to60"), CInt(reader("Seconds10to60")), "10 to 60 sec")
            numbersWithLabels.setChartPoint(reader("Minutes1to10"), CInt(reader("Minutes1to10")), "1 to 10 min")
            numbersWithLabels.setChartPoint(reader("MinutesGreaterThan10"), CInt(reader("MinutesGreaterThan10")), "> 10 min")
        End If
    End Sub

    ''' <summary>
    ''' name is the clicked band's label, which ReloadListView matches against its cases.
    ''' </summary>
    Private Sub ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal tooltip As String, ByVal name As String)
        ' The chart was clicked on.  name will be one of: "< 1 sec", "1 to 10 sec", "10 to 60 sec", "1 to 10 min", "> 10 min"
        ReloadListView(name)
    End Sub

    Private Sub ReloadListView(ByVal filter As String)
        ' Highlights the band being listed, so the chart matches the list after a click or the
        ' initial filter.
        numbersWithLabels.setSelectedItemByName(filter)
        listView.Items.Clear()
        rowsRead = 0

        Dim tsql As String
        ' Left without ORDER BY or a semicolon so that a HAVING clause can follow GROUP BY before
        ' ORDER BY is appended.
        tsql = <code><![CDATA[
SELECT c.Name,
               c.[Path],
               AVG(l.TimeDataRetrieval + l.TimeProcessing + l.TimeRendering) / 1000.0 [AverageRunTimeSeconds],
               MAX(l.TimeDataRetrieval + l.TimeProcessing + l.TimeRendering) / 1000.0 [MaxRunTimeSeconds],
               SUM(l.TimeDataRetrieval + l.TimeProcessing + l.TimeRendering) / 1000.0 [TotalRunTimeSeconds],
               COUNT(*) TimesRun
FROM [ReportServer].[dbo].[ExecutionLog](NOLOCK) AS l
INNER JOIN [ReportServer].[dbo].[Catalog](NOLOCK) AS c ON l.ReportID = C.ItemID
WHERE c.Type = 2 
GROUP BY c.Name,
         c.[Path],
         l.InstanceName,
         l.ReportID
]]></code>.Value

        tsql = tsql.Replace("[ReportServer].[dbo].", "[" & database.getDatabaseName().Replace("]", "]]") & "].[dbo].")

        ' Lowercasing lets "1 To 10 Sec" still match. Each HAVING repeats the average expression
        ' because SQL Server cannot refer to a select alias there.
        Select Case filter.ToLower
            Case "< 1 sec"
                tsql &= " HAVING AVG(l.TimeDataRetrieval + l.TimeProcessing + l.TimeRendering) / 1000.0 < 1 "
            Case "1 to 10 sec"
                tsql &= " HAVING AVG(l.TimeDataRetrieval + l.TimeProcessing + l.TimeRendering) / 1000.0 BETWEEN 1 AND 9.99999 "
            Case "10 to 60 sec"
                tsql &= " HAVING AVG(l.TimeDataRetrieval + l.TimeProcessing + l.TimeRendering) / 1000.0 BETWEEN 10 AND 59.99999 "
            Case "1 to 10 min"
                tsql &= " HAVING AVG(l.TimeDataRetrieval + l.TimeProcessing + l.TimeRendering) / 1000.0 BETWEEN 60 AND 599.9999 "
            Case "> 10 min"
                tsql &= " HAVING AVG(l.TimeDataRetrieval + l.TimeProcessing + l.TimeRendering) / 1000.0 > 599.9999 "
        End Select

        ' Sorts the slowest average first.
        tsql &= <code><![CDATA[

ORDER BY AVG(l.TimeDataRetrieval + l.TimeProcessing + l.TimeRendering) DESC; -- DatabaseHealth  
]]></code>.Value

        ' LoadFromReader reads the rows before CloseQuery releases the reader.
        OpenQuery(tsql, "", "")
        LoadFromReader()
        CloseQuery()
    End Sub

End Class
