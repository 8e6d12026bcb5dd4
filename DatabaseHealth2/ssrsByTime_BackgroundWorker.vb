' Charts report runs per hour for the current hour and the 24 hours before it, working on a
' BackgroundWorker thread. DoBackground connects, runs Update, sleeps and closes the connection.
' Update sends one progress report per hour slot, with an hour label and a count, in time order.
' It ends with "DoneLoading" unless a cancel was pending on entry.
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.SqlServer.Management.Smo
Imports System.Security.Cryptography

Public Class SsrsByTime_BackgroundWorker
    Inherits BackgroundWorkerBaseClass
    'Example code here: http://www.codeproject.com/Articles/99131/Background-Thread
    Public Sub New()
    End Sub

    Public Sub DoBackground(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        ' Do some time-consuming work on this thread.
        If ConnectToDatabase(worker, e) Then
            Try
                Update(worker, e)
                m_refreshInterval = 5
                sleepForRefreshInterval(worker, e)
            Catch ex As Exception
                HandleException(ex, "SsrsByTime_BackgroundWorker:while loop")
            End Try

            ' Outside the Try, so the connection closes even when Update or the sleep throws.
            closeConnection()
        End If
    End Sub

    Private Sub Update(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)

        If worker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        Try
            Dim strEmpty As String = ""
            Dim elementQuery As XElement = <code/>
            ' DATEADD(hour, DATEDIFF(hour, 0, x), 0) truncates a time to its hour. datesCTE
            ' recurses from depth 0 to 24, giving 25 slots, and the LEFT JOIN with ISNULL gives 0
            ' for hours with no runs. Style 100 ends in a time such as 11:00AM; the last 8
            ' characters, with ':00' removed, leave " 11AM". MAXRECURSION 0 lifts the recursion
            ' cap.
            elementQuery.Add(<![CDATA[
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
  FROM datesCTE d
LEFT OUTER JOIN usageCTE u on d.TheTime = u.TruncatedToHour
ORDER BY d.TheTime ASC
OPTION(MAXRECURSION 0);  -- DatabaseHealth
        ]]>)
            strEmpty = elementQuery.Value
            ' Retargets the fixed ReportServer prefix at the configured database, escaping ] by
            ' doubling it.
            strEmpty = strEmpty.Replace("[ReportServer].[dbo].", "[" & Replace(databaseName, "]", "]]") & "].[dbo].")
            Dim cmdq As New SqlClient.SqlCommand(strEmpty, m_sharedConnection)
            If worker.CancellationPending Then
                e.Cancel = True
                Exit Try
            End If
            Dim query1 As New Query
            Dim readerq As SqlClient.SqlDataReader = query1.WrapExecuteReader(cmdq, 90)
            ' One report per hour slot, oldest first, because the ORDER BY uses the unformatted
            ' d.TheTime.
            Do While readerq.Read
                reportProgress(worker, e, "", readerq("TheTime"), CStr(CInt(readerq("ReportsRun"))), "")
            Loop
            readerq.Close()
        Catch ex As Exception
            HandleException(ex, "SsrsByTime_BackgroundWorker:Update")
        End Try
        reportProgress(worker, e, "DoneLoading", "", 0, "")
    End Sub

End Class
