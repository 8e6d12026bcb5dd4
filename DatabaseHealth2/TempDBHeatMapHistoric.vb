' Shows a weekly heat map of TempDB allocation per hour for a monitored instance, over a span of
' days the user widens or narrows a week at a time. The day count lives on mainForm. Before each
' rebuild, ShowHideButtons clamps it to 7–42 and sets the buttons' visibility. RedisplayChart then
' builds the SQL with that count and hands it to the base grid. Clicking a cell opens
' TempDBHighUsageHistoric for the clicked hour.
Imports System
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Windows.Forms.DataVisualization.Charting
Public Class TempDBHeatMapHistoric
    Inherits HeatMapWithGrid
    Protected m_lessButton As Button = Nothing
    Protected m_moreButton As Button = Nothing
    Protected m_instanceBeingMonitored As String = ""
    ' Data Dimensions --------------------
    ' Hour of the Day - 24
    ' Day of the Week - 7
    ' CPU % by % of Activity
    ' ------------------------------------
    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, instanceBeingMonitored As String)
        SetInitialParams(mainFormIn, database, False)
        m_instanceBeingMonitored = instanceBeingMonitored

        Me.setPageTitle("TempDB use by Hour by Day (historic) for " & m_instanceBeingMonitored)

        ' The buttons must exist before RedisplayChart, whose ShowHideButtons call sets their
        ' visibility; otherwise it would meet Nothing, swallow the error and leave visibility
        ' unset.
        addToolbarButtons()
        Me.RedisplayChart()
    End Sub

    Public Sub RedisplayChart()
        Try
            ShowHideButtons()

            ' A fresh map on every redisplay, so the click handler below is attached to the new
            ' instance each time.
            heatMap = New WeeklyHeatMap

            ' @parameter2 is read as an mm/dd/yyyy date (style 101); the window ends at midnight
            ' after it and starts DaysToShow days earlier. Hourly slots up to now are unioned with
            ' samples rounded to the hour, so empty hours show 0, and each hour's GB are summed.
            ' Values scale against the largest hourly total, floored at 2 GB: with a max of 8, a 3
            ' GB hour gives GBUsed 37 and MapRating 3; if every hour is 0.5 GB the max becomes 2,
            ' giving 25 and 2.
            Dim xmlCode As System.Xml.Linq.XElement = <code><![CDATA[DECLARE @iMonitorID AS INT;
DECLARE @EndDate AS DATETIME;
DECLARE @StartDate AS DATETIME;
SET @EndDate = DATEADD(DAY, 1, CAST(CONVERT(DATETIME, @parameter2, 101) AS DATETIME));
SET @StartDate = @EndDate - <<<DaysToShow>>>;

;WITH byHourCTE AS
(
    SELECT DATEADD(hour, DATEDIFF(hour, 0, [logTime]), 0) as logTime
          ,[alloc_GB]
      FROM [DBHealthHistory].[dbo].[tempDBUsage]
      WHERE logTime BETWEEN @StartDate AND @EndDate
)
,
DatesCTE AS
(	SELECT @StartDate as logTime
	UNION ALL
	SELECT DATEADD(MINUTE, 60, logTime) as LogTime
	  FROM DatesCTE
	  WHERE logTime < @EndDate
)
,
GrouperCTE AS
(
	SELECT DATEADD(hour, DATEDIFF(hour, 0, logTime), 0) as logTime, NULL as alloc_DB
	  FROM DatesCTE
	 WHERE logTime < GETDATE()
	 UNION ALL
	SELECT [logTime], [alloc_GB] as alloc_DB
	  FROM byHourCTE 
)
, SumCTE AS
(
	SELECT LEFT(DATENAME(dw, logTime), 3) + ' ' + CONVERT(varchar, DATEPART(mm, logTime)) + '/' + CONVERT(varchar, DATEPART(dd, logTime)) as TheDay,
			LTRIM(RIGHT(CONVERT(VARCHAR(20), logTime, 100), 7)) as TheHour, 
		   ISNULL(sum(alloc_DB), 0)  as totalTempDB, 
		   cast(logTime as varchar(100)) + ' TempDB Used: ' + isnull(cast(sum(alloc_DB) as varchar(100)), '0') as TotalTemp_DB,
           logTime
	  FROM GrouperCTE
	 GROUP BY logTime
)
SELECT * 
INTO #temp1
  FROM SumCTE 
OPTION (MAXRECURSION 0);
SET NOCOUNT OFF;

DECLARE @maxTempDB as decimal(10,2);
SET @maxTempDB = 0;    --Max TampDB (100%)

SELECT @maxTempDB = MAX(totalTempDB) FROM #temp1;
IF @maxTempDB < 2
BEGIN
	SET @maxTempDB = 2;
END

SELECT TheDay,
	   TheHour,
       cast(totalTempDB * 100.0 / 
		CASE WHEN @maxTempDB = 0 
			 THEN 1 
			 ELSE @maxTempDB 
		END as int ) 
		as GBUsed,
	    TotalTemp_DB,
	   	cast(totalTempDB * 10.0 / 
		    CASE WHEN @maxTempDB = 0 
				THEN 1 
				ELSE @maxTempDB 
		    END as int ) 
		as MapRating
  FROM #temp1
  ORDER BY logTime ASC
  OPTION (MAXRECURSION 0); -- DatabaseHealth
DROP TABLE #temp1; -- DatabaseHealth
]]></code>

            Dim queryText As String = xmlCode.Value
            ' The count goes in as literal text; ShowHideButtons has already clamped it to 7–42
            ' days.
            queryText = queryText.Replace("<<<DaysToShow>>>", mainForm.m_daysToShowOnCpuHeatMap.ToString)
            Me.setHeatMapQuery(queryText)

            setHidePercentNumber(True)

            MyBase.showHeatMapGrid(3, "No Activity", m_instanceBeingMonitored, Format(Now, "MM/dd/yyyy"), True, True)
            AddHandler heatMap.ChartClicked, AddressOf ChartClicked
        Catch ex As Exception
            Me.HandleException(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the high-usage list for one HOUR starting at the first 20 characters of the tooltip,
    ''' which VB converts to the DateTime the constructor takes; building that report is what
    ''' displays it.
    ''' </summary>
    Private Sub ChartClicked(ByRef sender As Object, X As Integer, Y As Integer, tooltip As String)
        Try
            Dim highUsageReport = New TempDBHighUsageHistoric(mainForm, database, m_instanceBeingMonitored, Left(tooltip, 20), "HOUR", "1")
        Catch ex As Exception
            Me.HandleException(ex, "")
        End Try
    End Sub


    ''' <summary>
    ''' Show More sits at left 2 and Show Less at 122, each 120 wide, so they abut; Show Less starts
    ''' hidden until ShowHideButtons decides.
    ''' </summary>
    Private Sub addToolbarButtons()
        Dim moreButton As Button = New Button       ' create a button
        Try
            m_moreButton = moreButton
            moreButton.Text = "Show More"
            moreButton.BackColor = Color.LightGray
            moreButton.Top = 1
            moreButton.Left = 2
            moreButton.Width = 120
            moreButton.Height = 25
            toolbarPanel.Controls.Add(moreButton)
            AddHandler moreButton.Click, AddressOf ShowMoreButton_Click
        Catch

        End Try


        Dim lessButton As Button = New Button       ' create a button
        Try
            m_lessButton = lessButton
            lessButton.Text = "Show Less"
            lessButton.BackColor = Color.LightGray
            lessButton.Top = 1
            lessButton.Left = 122
            lessButton.Width = 120
            lessButton.Height = 25
            toolbarPanel.Controls.Add(lessButton)
            AddHandler lessButton.Click, AddressOf ShowLessButton_Click
            m_lessButton.Visible = False
        Catch

        End Try

    End Sub
    ' To keep from going too far they can't show less than one week and they can't show more than 6
    Private Sub ShowHideButtons()
        Try
            Const MaxWeeks = 6  ' 42 days
            Const MinWeeks = 1  ' 7 days

            ' Example: 49 days is cut to 42 and Show More hides; 35 leaves Show More visible.
            If mainForm.m_daysToShowOnCpuHeatMap > (MaxWeeks * 7) Then
                mainForm.m_daysToShowOnCpuHeatMap = (MaxWeeks * 7)
            End If
            If mainForm.m_daysToShowOnCpuHeatMap >= (MaxWeeks * 7) Then
                m_moreButton.Visible = False
            Else
                m_moreButton.Visible = True
            End If

            ' Example: 0 days is raised to 7 and Show Less hides; 14 keeps it visible.
            If mainForm.m_daysToShowOnCpuHeatMap <= (MinWeeks * 7) Then
                mainForm.m_daysToShowOnCpuHeatMap = (MinWeeks * 7)
            End If
            If mainForm.m_daysToShowOnCpuHeatMap <= (MinWeeks * 7) Then
                m_lessButton.Visible = False
            Else
                m_lessButton.Visible = True
            End If
        Catch
        End Try
    End Sub
    Private Sub ShowMoreButton_Click(sender As Object, e As EventArgs)
        Try
            ' One week per click; RedisplayChart clamps the result and refreshes both buttons.
            mainForm.m_daysToShowOnCpuHeatMap += 7
            RedisplayChart()
        Catch
        End Try
    End Sub
    Private Sub ShowLessButton_Click(sender As Object, e As EventArgs)
        Try
            mainForm.m_daysToShowOnCpuHeatMap -= 7
            RedisplayChart()
        Catch
        End Try
    End Sub

End Class
