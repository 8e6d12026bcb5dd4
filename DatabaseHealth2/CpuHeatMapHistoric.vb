''' <summary>
''' Draws a week-style heat map of average CPU load per hour for one monitored instance, read from
''' the history tables. The window length lives in mainForm.m_daysToShowOnCpuHeatMap. The Show More
''' and Show Less buttons change it in steps of 7, and each change redraws the chart through
''' RedisplayChart, which first clamps the value to the range 7 to 42.
''' </summary>
Public Class CpuHeatMapHistoric
    Inherits HeatMapWithGrid

    Protected m_lessButton As Button = Nothing
    Protected m_moreButton As Button = Nothing
    Protected m_instanceBeingMonitored As String = ""

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, instanceBeingMonitored As String)

        MyBase.New()

        ' SetInitialParams must run first so that mainForm is set, and the buttons must exist
        ' before RedisplayChart, because ShowHideButtons reads them.
        SetInitialParams(mainFormIn, database)
        m_instanceBeingMonitored = instanceBeingMonitored
        setPageTitle("CPU by Hour by Day (historic) for " & m_instanceBeingMonitored)
        addToolbarButtons()
        RedisplayChart()
    End Sub

    Public Sub RedisplayChart()
        Try
            ' Runs first so the day count is already clamped to 7..42 when it is written into the
            ' query text.
            ShowHideButtons()
            heatMap = New WeeklyHeatMap

            ' @EndDate is midnight after the day given in @parameter2 (style 101, mm/dd/yyyy), and
            ' @StartDate is that many days earlier. With 7 days and today's date, this covers
            ' today and the six days before. DatesCTE emits one row per hour, so past hours with
            ' no samples still appear, scoring 0 through 100 - ISNULL(AVG(IdleCpu), 100); an
            ' average idle of 75 would score 25. MAXRECURSION 0 lifts the default limit of 100,
            ' which 42 days of hourly rows would exceed.
            Dim xCode = <code><![CDATA[DECLARE @iMonitorID AS INT;
SET @iMonitorID = NULL;
SELECT @iMonitorID = i.iMonitorID FROM [dbo].[instanceMonitor] i WHERE LOWER(i.InstanceName) = LOWER(@parameter1);

DECLARE @EndDate AS DATETIME;
DECLARE @StartDate AS DATETIME;
SET @EndDate = DATEADD(DAY, 1, CAST(CONVERT(DATETIME, @parameter2, 101) AS DATETIME));
SET @StartDate = @EndDate - <<<DaysToShow>>>;

;WITH CpuCTE AS
(
SELECT  DATEADD(HOUR, DATEDIFF(hour, 0, [logTime]), 0) as logTime
      ,[IdleCpu]
      ,[SqlCpu]
  FROM [dbo].[CPU]
 WHERE [iMonitorID] = @iMonitorID
   AND logTime BETWEEN @StartDate AND @EndDate
),
DatesCTE AS
(	SELECT @StartDate as logTime
	UNION ALL
	SELECT DATEADD(MINUTE, 60, logTime) as LogTime
	  FROM DatesCTE
	  WHERE logTime < @EndDate
),
GrouperCTE AS
(
	SELECT DATEADD(hour, DATEDIFF(hour, 0, logTime), 0) as logTime, NULL as IdleCpu, NULL as SqlCpu
	  FROM DatesCTE
	 WHERE logTime < GETDATE()
	 UNION ALL
	SELECT [logTime], [IdleCpu], [SqlCpu]
	  FROM CpuCTE
)
SELECT LEFT(DATENAME(dw, logTime), 3) + ' ' + CONVERT(varchar, DATEPART(mm, logTime)) + '/' + CONVERT(varchar, DATEPART(dd, logTime)),
		LTRIM(RIGHT(CONVERT(VARCHAR(20), logTime, 100), 7)), 
       100 - ISNULL(AVG(IdleCpu), 100) as totalCpu,
	   cast(logTime as varchar(100)) + ' CPU Load: ' + cast(100 - ISNULL(AVG(IdleCpu), 100) as varchar(100)) + '%'
  FROM GrouperCTE
 GROUP BY logTime
 ORDER BY logTime ASC
OPTION (MAXRECURSION 0); -- DatabaseHealth
]]></code>

            Dim strQuery As String = xCode.Value()
            strQuery = strQuery.Replace("<<<DaysToShow>>>", mainForm.m_daysToShowOnCpuHeatMap.ToString())

            ' The four result columns are a weekday plus month/day label, an hour label, the load
            ' percentage and a tooltip string.
            setHeatMapQuery(strQuery)
            showHeatMapGrid(3, "No Activity", m_instanceBeingMonitored, Format(Now(), "MM/dd/yyyy"), True)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    Private Sub ChartClicked(ByRef sender As Object, X As Integer, Y As Integer, tooltip As String)
    End Sub
    Private Sub addToolbarButtons()
        ' Show Less sits at Left 122, just past Show More's 120-pixel width, and starts hidden
        ' until RedisplayChart sets the real visibility of both buttons.
        Dim b As New Button
        Try
            m_moreButton = b
            b.Text = "Show More"
            b.BackColor = Color.LightGray
            b.Top = 1
            b.Left = 2
            b.Width = 120
            b.Height = 25
            toolbarPanel.Controls.Add(b)
            AddHandler b.Click, AddressOf ShowMoreButton_Click
        Catch ex As Exception
        End Try
        Dim bL As New Button
        Try
            m_lessButton = bL
            bL.Text = "Show Less"
            bL.BackColor = Color.LightGray
            bL.Top = 1
            bL.Left = 122
            bL.Width = 120
            bL.Height = 25
            toolbarPanel.Controls.Add(bL)
            AddHandler bL.Click, AddressOf ShowLessButton_Click
            m_lessButton.Visible = False
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Values above 42 are cut to 42, and values at or below 7 are set to 7. More shows only below
    ''' 42 and Less only above 7, so at 42 only Less is visible.
    ''' </summary>
    Private Sub ShowHideButtons()
        Try
            Dim max = 42
            Dim min = 7
            If mainForm.m_daysToShowOnCpuHeatMap > max Then mainForm.m_daysToShowOnCpuHeatMap = max
            m_moreButton.Visible = mainForm.m_daysToShowOnCpuHeatMap < max
            If mainForm.m_daysToShowOnCpuHeatMap <= min Then mainForm.m_daysToShowOnCpuHeatMap = min
            m_lessButton.Visible = mainForm.m_daysToShowOnCpuHeatMap > min
        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub
    Private Sub ShowMoreButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The count lives on mainForm, so the new window length persists beyond this chart.
            mainForm.m_daysToShowOnCpuHeatMap += 7
            RedisplayChart()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    Private Sub ShowLessButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            mainForm.m_daysToShowOnCpuHeatMap -= 7
            RedisplayChart()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
End Class
