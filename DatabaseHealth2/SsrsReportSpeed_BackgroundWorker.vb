' Sorts the reports of a Reporting Services catalog database into five buckets by average run time
' and sends each bucket count to the UI. DoBackground connects, runs Update once, sets the
' base-class refresh interval to 5 and sleeps before closing the connection; there is no polling
' loop. Update points the query at the configured database, reads its single row, reports five
' labelled counts with an empty state type, and ends with a DoneLoading report.
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class SsrsReportSpeed_BackgroundWorker
    Inherits BackgroundWorkerBaseClass

    Public Sub DoBackground(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)

        If Not ConnectToDatabase(worker, e) Then
            Exit Sub
        End If

        Try
            Update(worker, e)
            m_refreshInterval = 5
            sleepForRefreshInterval(worker, e)
        Catch ex As Exception
            HandleException(ex, "SsrsReportSpeed_BackgroundWorker:while loop")
        End Try

        closeConnection()
    End Sub

    Private Sub Update(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        If (worker.CancellationPending = True) Then
            e.Cancel = True
            Return
        End If

        Try
            Dim useSQL As String = ""
            Dim reportSpeedSql As New System.Xml.Linq.XElement("code")
            ' Each report's average of data retrieval, processing and rendering time is divided by
            ' 1000.0 to give seconds, and only Catalog rows of Type 2 count. Grouping includes
            ' InstanceName, so a report run on two instances contributes two averages. Example: a
            ' single run of 400 + 900 + 200 averages 1.5 and lands in Seconds1to10.
            reportSpeedSql.Add(New XCData("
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
        "))
            useSQL = reportSpeedSql.Value
            ' A closing bracket is escaped by doubling, so the name stays one quoted identifier;
            ' for example, RS]2 becomes [RS]]2].[dbo].
            useSQL = useSQL.Replace("[ReportServer].[dbo].", "[" & If(databaseName, "").Replace("]", "]]") & "].[dbo].")

            Dim commandReportSpeed As New SqlCommand(useSQL, m_sharedConnection)
            ' If cancellation arrives after the command is built, the query is skipped, but the
            ' DoneLoading report at the end is still sent.
            If worker.CancellationPending Then
                e.Cancel = True
            Else
                Dim q As New Query
                Dim readerReportSpeed As SqlDataReader = q.WrapExecuteReader(commandReportSpeed, 90)

                ' The outer SELECT of scalar subqueries yields one row; CInt then CStr turns each
                ' count into the text the control parses back with CDbl.
                If readerReportSpeed.Read() Then
                    reportProgress(worker, e, "", "< 1 sec", CStr(CInt(readerReportSpeed("SecondsLessThan1"))), "")
                    reportProgress(worker, e, "", "1 to 10 sec", CStr(CInt(readerReportSpeed("Seconds1to10"))), "")
                    reportProgress(worker, e, "", "10 to 60 sec", CStr(CInt(readerReportSpeed("Seconds10to60"))), "")
                    reportProgress(worker, e, "", "1 to 10 min", CStr(CInt(readerReportSpeed("Minutes1to10"))), "")
                    reportProgress(worker, e, "", "> 10 min", CStr(CInt(readerReportSpeed("MinutesGreaterThan10"))), "")
                End If

                readerReportSpeed.Close()
            End If

        Catch ex As Exception
            HandleException(ex, "SsrsReportSpeed_BackgroundWorker:Update")
        End Try

        ' Sent after the Try even when the query failed, so the control still does its final
        ' redraw; only the early return on cancellation skips it.
        reportProgress(worker, e, "DoneLoading", "", CStr(0), "")
    End Sub
End Class
