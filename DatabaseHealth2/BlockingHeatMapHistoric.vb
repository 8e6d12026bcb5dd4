''' <summary>
''' Hourly blocking heat map for one monitored instance, from the blocking samples the history
''' database keeps in blockingOverTime. The day count is the one the CPU heat map uses.
''' </summary>
Public Class BlockingHeatMapHistoric
    Inherits HeatMapWithGrid

    Protected m_instanceBeingMonitored As String = ""

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, instanceBeingMonitored As String)

        MyBase.New()

        SetInitialParams(mainFormIn, database)
        m_instanceBeingMonitored = instanceBeingMonitored
        setPageTitle("Blocking by Hour by Day (historic) for " & m_instanceBeingMonitored)
        RedisplayChart()
    End Sub

    Public Sub RedisplayChart()
        Try
            heatMap = New WeeklyHeatMap

            ' As in the CPU heat map, DatesCTE gives every hour up to now a cell, so hours without
            ' blocking show as 0. The value is the number of queries found blocked in that hour,
            ' capped at 100 for the colour scale; the tooltip gives the uncapped count.
            Dim xCode = <code><![CDATA[DECLARE @iMonitorID AS INT;
SET @iMonitorID = NULL;
SELECT @iMonitorID = i.iMonitorID FROM [dbo].[instanceMonitor] i WHERE LOWER(i.InstanceName) = LOWER(@parameter1);

DECLARE @EndDate AS DATETIME;
DECLARE @StartDate AS DATETIME;
SET @EndDate = DATEADD(DAY, 1, CAST(CONVERT(DATETIME, @parameter2, 101) AS DATETIME));
SET @StartDate = @EndDate - <<<DaysToShow>>>;

;WITH BlockingCTE AS
(
SELECT  DATEADD(HOUR, DATEDIFF(hour, 0, [logTime]), 0) as logTime
      ,[blockCount]
  FROM [dbo].[blockingOverTime]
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
	SELECT DATEADD(hour, DATEDIFF(hour, 0, logTime), 0) as logTime, NULL as blockCount
	  FROM DatesCTE
	 WHERE logTime < GETDATE()
	 UNION ALL
	SELECT [logTime], [blockCount]
	  FROM BlockingCTE
)
SELECT LEFT(DATENAME(dw, logTime), 3) + ' ' + CONVERT(varchar, DATEPART(mm, logTime)) + '/' + CONVERT(varchar, DATEPART(dd, logTime)),
		LTRIM(RIGHT(CONVERT(VARCHAR(20), logTime, 100), 7)),
       CASE WHEN ISNULL(SUM(blockCount), 0) > 100 THEN 100 ELSE ISNULL(SUM(blockCount), 0) END as totalBlocked,
	   cast(logTime as varchar(100)) + ' Blocked: ' + cast(ISNULL(SUM(blockCount), 0) as varchar(100))
  FROM GrouperCTE
 GROUP BY logTime
 ORDER BY logTime ASC
OPTION (MAXRECURSION 0); -- DatabaseHealth
]]></code>

            Dim strQuery As String = xCode.Value()
            strQuery = strQuery.Replace("<<<DaysToShow>>>", mainForm.m_daysToShowOnCpuHeatMap.ToString())

            setHeatMapQuery(strQuery)
            ' A count, not a percentage, so the cells carry no "%" number.
            setHidePercentNumber(True)
            showHeatMapGrid(3, "No Blocking", m_instanceBeingMonitored, Format(Now(), "MM/dd/yyyy"), True)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

End Class
