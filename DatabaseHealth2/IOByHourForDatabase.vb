' Shows one database's I/O as a weekly heat map: one cell per hour, over a window of 7 to 42 days
' ending today. The constructor stores the instance and database, sets the title, adds Show
' More/Show Less buttons and draws the chart. Every redraw rebuilds the query from
' mainForm.m_daysToShowOnCpuHeatMap. That field is shared on the main form, and the buttons change
' it in steps of 7 before calling RedisplayChart again.
Option Explicit On
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports DatabaseHealthComponents
Imports System.Data.SqlClient

Public Class IOByHourForDatabase
    Inherits HeatMapWithGrid

    Protected m_lessButton As Button = Nothing
    Protected m_moreButton As Button = Nothing
    Protected m_instanceBeingMonitored As String = ""
    Protected m_databaseNameBeingMonitored As String = ""

    ''' <summary>
    ''' addToolbarButtons must run before RedisplayChart, because ShowHideButtons sets the
    ''' visibility of both buttons.
    ''' </summary>
    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, ByVal instanceBeingMonitored As String, ByVal databaseNameBeingMonitored As String)
        MyBase.New()
        MyBase.SetInitialParams(mainFormIn, database, False)
        m_instanceBeingMonitored = instanceBeingMonitored
        m_databaseNameBeingMonitored = databaseNameBeingMonitored
        setPageTitle("IO by Hour by Day for database " & m_instanceBeingMonitored & " " & databaseNameBeingMonitored)
        addToolbarButtons()
        RedisplayChart()
    End Sub

    Public Sub RedisplayChart()
        Try
            ShowHideButtons()
            ' A fresh WeeklyHeatMap on each redraw keeps cells from an earlier day range from
            ' staying on the chart.
            heatMap = New WeeklyHeatMap()

            ' The query expects @parameter1 to be an instance name and @parameter2 a mm/dd/yyyy
            ' date. The window ends at midnight after that date, so 7 days with date 03/10 covers
            ' 03/04 00:00 to 03/11 00:00. Stored I/O figures are running totals, so each hour's
            ' value is the change from the previous hour's first sample, divided by the hours
            ' between them; negative changes become 0. Empty hourly slots up to now are added so
            ' gaps still show. The hour generator recurses once per hour, and 42 days is 1008
            ' steps, above the default limit of 100, hence MAXRECURSION 0.
            Dim tsqlXml As XElement =
    <code><![CDATA[DECLARE @iMonitorID AS INT;
SET @iMonitorID = NULL;
SELECT @iMonitorID = i.iMonitorID FROM [dbo].[instanceMonitor] i WHERE LOWER(i.InstanceName) = LOWER(@parameter1);

DECLARE @EndDate AS DATETIME;
DECLARE @StartDate AS DATETIME;
SET @EndDate = DATEADD(DAY, 1, CAST(CONVERT(DATETIME, @parameter2, 101) AS DATETIME));
SET @StartDate = @EndDate - <<<DaysToShow>>>;

;with databaseIoCTE as 
(
	select t.*,	
		DATEADD(hour, DATEDIFF(hour, 0, logTime), 0) as logTimeTruncatedToHour,
		x.m.value('@Database_name[1]',  'varchar(max)') as databaseName,
		--x.m.value('@physical_name[1]',  'varchar(max)') as databaseName,
		x.m.value('@num_of_bytes_read[1]',  'BIGINT') as bytes_read,
		x.m.value('@io_stall_read_ms[1]',  'BIGINT') as io_stall_read_ms,
		x.m.value('@num_of_bytes_written[1]',  'BIGINT') as bytes_written,
		x.m.value('@io_stall_write_ms[1]',  'BIGINT') as io_stall_write_ms,
		x.m.value('@type_desc[1]',  'varchar(100)') as type_desc
	from trackingOverTime t
	OUTER APPLY t.dataReport.nodes('/IO') as x(m)
	WHERE x.m.value('@Database_name[1]',  'varchar(max)') = '<<<Database Name>>>' 
      AND type = 'IO'
	 AND [iMonitorID] = @iMonitorID
	 AND logTime BETWEEN @StartDate AND @EndDate
)
, DatesCTE AS
(	SELECT @StartDate as logTime
	UNION ALL
	SELECT DATEADD(MINUTE, 60, logTime) as LogTime
	  FROM DatesCTE
	  WHERE logTime < @EndDate
), hourCTE as
(
	SELECT [iMonitorID], id, logTime, databaseName,  
		   sum(bytes_read) as bytes_read, 
		   sum(io_stall_read_ms) as io_stall_read_ms, 
		   sum(bytes_written) as bytes_written, 
		   sum(io_stall_write_ms) as io_stall_write_ms, 
		   logTimeTruncatedToHour,
		   row_number() over (PARTITION BY databaseName, logTimeTruncatedToHour, [iMonitorID] ORDER BY logTime) as hourOffset
	FROM databaseIoCTE
	group by id, databaseName, logTime, logTimeTruncatedToHour, [iMonitorID]
)
, rowOffsetCTE as
(
	select *, row_number() over (PARTITION BY databaseName, [iMonitorID] ORDER BY logTime) as rowOffset
	from hourCTE
	WHERE hourOffset = 1
)
, lagCTE as
(
SELECT	r1.[iMonitorID],
		r1.id, 
		r1.logTimeTruncatedToHour as hourTime, 
		--r1.databaseName, 
		--r1.type_desc, 
		r2.logTimeTruncatedToHour as prev_hour,
		r1.bytes_read,
		r2.bytes_read as prev_bytes_read,
		r1.io_stall_read_ms,
		r1.io_stall_read_ms as prev_io_stall_read_ms,
		r1.bytes_written,
		r2.bytes_written as prev_bytes_written,
		r1.io_stall_write_ms,
		r2.io_stall_write_ms as prev_io_stall_write_ms
   FROM rowOffsetCTE r1
  INNER JOIN rowOffsetCTE r2 on r1.rowOffset = r2.rowOffset + 1 AND r1.databaseName = r2.databaseName --and r1.type_desc = r2.type_desc 
  and r1.[iMonitorID] = r2.[iMonitorID]
)
, diffsCTE as
(
	SELECT hourTime, -- databaseName, type_desc,
		   (bytes_read - prev_bytes_read) / 1024  / datediff(hour, prev_hour, hourTime) +
		   (bytes_written - prev_bytes_written) / 1024 / datediff(hour, prev_hour, hourTime) as MB_TotalIO
		   --(bytes_read - prev_bytes_read) / 1024 / datediff(hour, prev_hour, hourTime) as mbytesPerHourRead,
		   --(bytes_written - prev_bytes_written) / 1024 / datediff(hour, prev_hour, hourTime) as mbytesPerHourWritten,
		   --(io_stall_read_ms - prev_io_stall_read_ms) / 1024 / datediff(hour, prev_hour, hourTime) as IoStallReadSecondsPerHour,
		   --(io_stall_write_ms - prev_io_stall_write_ms) / 1024 / datediff(hour, prev_hour, hourTime) as IoStallWriteSecondsPerHour
	 FROM lagCTE 
	WHERE prev_bytes_read IS NOT NULL
), GrouperCTE as
(
	SELECT DATEADD(hour, DATEDIFF(hour, 0, logTime), 0) as logTime, NULL as MB_TotalIO
	  FROM DatesCTE
	 WHERE logTime < GETDATE()
	 UNION ALL
	 SELECT hourTime, case when MB_TotalIO < 0 THEN 0 ELSE MB_TotalIO END as MB_TotalIO
	 FROM diffsCTE
)
SELECT LEFT(DATENAME(dw, logTime), 3) + ' ' + CONVERT(varchar, DATEPART(mm, logTime)) + '/' + CONVERT(varchar, DATEPART(dd, logTime)),
	   LTRIM(RIGHT(CONVERT(VARCHAR(20), logTime, 100), 7)), 
       ISNULL(ISNULL(sum(MB_TotalIO), 0) / NULLIF(CASE WHEN maxTotalIO.maxIO / 1024 * 8 / 60/ 60 > 10 then maxTotalIO.maxIO else maxTotalIO.maxIO * 3 END, 0) * 100, 0) MB_TotalIO,
	   ISNULL(cast(logTime as varchar(100)) + ' IO For Database: ' + cast(isnull(sum(MB_TotalIO), '') as varchar(100)) + 'mb', ''),
   	   cast(CAST(ISNULL(CAST(sum(MB_TotalIO) / 1024.0 * 8 AS DECIMAL(20,2)) , 0) / 60 / 60 AS DECIMAL(20,1)) as VARCHAR(100)) + 'mb/s'  as AvgMbitPerSecond  -- convert to megabits then /min / seconds
  FROM GrouperCTE
  CROSS JOIN (SELECT cast(ISNULL(max(MB_TotalIO), 100) as decimal(20,2)) maxIO FROM GrouperCTE) as maxTotalIO 
 GROUP BY logTime, maxTotalIO.maxIO
 ORDER BY logTime ASC
OPTION (MAXRECURSION 0); -- DatabaseHealth
]]></code>

            Dim tsql As String = tsqlXml.Value
            ' The day count goes straight into the SQL text as a number, after ShowHideButtons has
            ' limited it to 7 to 42.
            tsql = tsql.Replace("<<<DaysToShow>>>", mainForm.m_daysToShowOnCpuHeatMap.ToString)
            ' The name sits inside a quoted SQL string, so single quotes are doubled; O'Brien
            ' becomes O''Brien.
            tsql = tsql.Replace("<<<Database Name>>>", m_databaseNameBeingMonitored.ToString.Replace("'", "''"))
            setHeatMapQuery(tsql)
            setHidePercentNumber(True)
            showHeatMapGrid(3, "No Activity", m_instanceBeingMonitored, Format(Now, "MM/dd/yyyy"), True, True)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)

    End Sub

    ''' <summary>
    ''' Places two 120-pixel buttons side by side at x = 2 and x = 122 on the toolbar panel. Show
    ''' Less starts hidden until ShowHideButtons decides.
    ''' </summary>
    Private Sub addToolbarButtons()
        Dim moreBtn As New Button
        Try

            m_moreButton = moreBtn
            moreBtn.Text = "Show More"
            moreBtn.BackColor = Color.LightGray
            moreBtn.Top = 1
            moreBtn.Left = 2
            moreBtn.Width = 120
            moreBtn.Height = 25
            Me.toolbarPanel.Controls.Add(moreBtn)
            AddHandler moreBtn.Click, AddressOf ShowMoreButton_Click
        Catch ex As Exception
        End Try

        Dim lessBtn As New Button
        Try
            m_lessButton = lessBtn
            lessBtn.Text = "Show Less"
            lessBtn.BackColor = Color.LightGray
            lessBtn.Top = 1
            lessBtn.Left = 122
            lessBtn.Width = 120
            lessBtn.Height = 25
            Me.toolbarPanel.Controls.Add(lessBtn)
            AddHandler lessBtn.Click, AddressOf ShowLessButton_Click
            m_lessButton.Visible = False
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Limits the shared day count to 7 to 42 and hides the button that would go past a limit. For
    ''' example, 49 is cut to 42 and hides Show More; 7 or less becomes 7 and hides Show Less.
    ''' </summary>
    Private Sub ShowHideButtons()
        Try
            Dim maxDaysItWillShow As Integer = 42
            Dim minDaysItWillShow As Integer = 7
            If mainForm.m_daysToShowOnCpuHeatMap > maxDaysItWillShow Then mainForm.m_daysToShowOnCpuHeatMap = maxDaysItWillShow
            m_moreButton.Visible = mainForm.m_daysToShowOnCpuHeatMap < maxDaysItWillShow

            If mainForm.m_daysToShowOnCpuHeatMap <= minDaysItWillShow Then mainForm.m_daysToShowOnCpuHeatMap = minDaysItWillShow
            m_lessButton.Visible = mainForm.m_daysToShowOnCpuHeatMap > minDaysItWillShow
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ShowMoreButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' No upper check here; RedisplayChart's ShowHideButtons clamps the value before the
            ' query is built.
            mainForm.m_daysToShowOnCpuHeatMap += 7
            RedisplayChart()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ShowLessButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Going below 7 is clamped back to 7 by ShowHideButtons during the redraw.
            mainForm.m_daysToShowOnCpuHeatMap -= 7
            RedisplayChart()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

End Class
