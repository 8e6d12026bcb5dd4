' Produces a one-shot summary of report usage from an SQL Server Reporting Services catalog
' database on a BackgroundWorker thread. DoBackground connects through the base class, runs
' Update, sleeps and then closes the shared connection. Update reads one row of five counts and
' sends each as a labelled progress report. It then sends a "DoneLoading" report, even after an
' error or a cancel inside the query step; only a cancel already pending when Update starts skips
' it.
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.SqlServer.Management.Smo
Imports System.Security.Cryptography

Public Class SsrsOverviewNumbers_BackgroundWorker
    Inherits BackgroundWorkerBaseClass
    'Example code here: http://www.codeproject.com/Articles/99131/Background-Thread
    Public Sub New()
    End Sub

    Public Sub DoBackground(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        ' Do some time-consuming work on this thread.
        If ConnectToDatabase(worker, e) Then
            Try
                Update(worker, e)
                ' The refresh interval is set after the query has run and just before the sleep
                ' that reads it.
                m_refreshInterval = 5
                sleepForRefreshInterval(worker, e)
            Catch ex As Exception
                HandleException(ex, "SsrsOverviewNumbers_BackgroundWorker:while loop")
            End Try

            ' Kept outside the Try, so the connection is closed even when Update or the sleep
            ' throws.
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
            ' The SQL sits in a CDATA block of an XML literal so it can span lines verbatim;
            ' .Value returns the raw text.
            Dim elementQuery As XElement = <code/>
            ' lastRunCTE keeps one row per report with its latest start, so each window counts
            ' reports run at least once, not executions. GETDATE() - 1 means one day back, so a
            ' report last run 3 days ago counts in the 7, 30 and 90 day columns but not the 24
            ' hour one. AllReports counts every report in the catalog, including reports that were
            ' never run.
            elementQuery.Add(<![CDATA[
;WITH lastRunCTE
AS
(
	SELECT c.Name,
		   MAX(l.TimeStart) AS [LastRun]
	FROM [ReportServer].[dbo].[ExecutionLog] (NOLOCK) AS l
	INNER JOIN [ReportServer].[dbo].[Catalog] (NOLOCK) AS c ON l.ReportID = C.ItemID
	WHERE c.Type = 2 -- Only show reports 1=folder, 2=Report, 3=Resource, 4=Linked Report, 5=Data Source
	GROUP BY l.ReportId,
			 c.Name,
			 c.[Path]
)
SELECT (SELECT COUNT(*) 
		  FROM lastRunCTE
	  	 WHERE LastRun > GETDATE() - 1 )  as Last24Hours,
	   (SELECT COUNT(*) 
		  FROM lastRunCTE
	  	 WHERE LastRun > GETDATE() - 7 ) as Last7Days,
	   (SELECT COUNT(*) 
		  FROM lastRunCTE
	  	 WHERE LastRun > GETDATE() - 30 ) as Last30Days,
	   (SELECT COUNT(*) 
		  FROM lastRunCTE
	  	 WHERE LastRun > GETDATE() - 90 ) as Last90Days,
	   (SELECT COUNT(*) 
		  FROM [ReportServer].[dbo].[Catalog] (NOLOCK) as c
	     WHERE c.Type = 2) as AllReports;  -- DatabaseHealth
        ]]>)
            strEmpty = elementQuery.Value
            ' Swaps the fixed ReportServer prefix for the configured database and doubles any ] so
            ' the name stays a valid bracketed identifier; for example, RS]1 becomes
            ' [RS]]1].[dbo]..
            strEmpty = strEmpty.Replace("[ReportServer].[dbo].", "[" & Replace(databaseName, "]", "]]") & "].[dbo].")
            Dim cmdq As New SqlClient.SqlCommand(strEmpty, m_sharedConnection)
            If worker.CancellationPending Then
                e.Cancel = True
                ' Exit Try skips the query but still reaches the DoneLoading report below.
                Exit Try
            End If
            Dim query1 As New Query
            Dim readerq As SqlClient.SqlDataReader = query1.WrapExecuteReader(cmdq, 90)
            ' The query yields a single row; each count goes through CInt and is sent as a string
            ' beside its label.
            If readerq.Read() Then
                reportProgress(worker, e, "", "Run Last 24 Hours", CStr(CInt(readerq("Last24Hours"))), "")
                reportProgress(worker, e, "", "Run Last 7 Days", CStr(CInt(readerq("Last7Days"))), "")
                reportProgress(worker, e, "", "Run Last 30 Days", CStr(CInt(readerq("Last30Days"))), "")
                reportProgress(worker, e, "", "Run Last 90 Days", CStr(CInt(readerq("Last90Days"))), "")
                reportProgress(worker, e, "", "All Reports", CStr(CInt(readerq("AllReports"))), "")
            End If
            readerq.Close()
        Catch ex As Exception
            HandleException(ex, "SsrsOverviewNumbers_BackgroundWorker:Update")
        End Try
        reportProgress(worker, e, "DoneLoading", "", 0, "")
    End Sub

End Class
