' Lists the five users who ran the most reports in the last seven days, working on a
' BackgroundWorker thread. DoBackground connects, runs Update, sleeps and closes the connection.
' Update sends one progress report per user, with the user name as label and the run count as
' value, then a final "DoneLoading" report unless a cancel was pending on entry.
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.SqlServer.Management.Smo
Imports System.Security.Cryptography

Public Class SsrsUsers_BackgroundWorker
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
                HandleException(ex, "SsrsUsers_BackgroundWorker:while loop")
            End Try

            ' Outside the Try, so the connection closes even if Update or the sleep throws.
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
            ' ORDER BY 2 sorts on the count column, so TOP 5 keeps the heaviest users; fewer rows
            ' come back when fewer users ran reports.
            elementQuery.Add(<![CDATA[
SELECT TOP 5 l.UserName, count(*) ReportsRun
  FROM [ReportServer].[dbo].[ExecutionLog](NOLOCK) AS l
INNER JOIN [ReportServer].[dbo].[Catalog](NOLOCK) AS c ON l.ReportID = C.ItemID
WHERE c.Type = 2 -- Only show reports 1=folder, 2=Report, 3=Resource, 4=Linked Report, 5=Data Source
AND l.TimeStart > getdate() - 7
GROUP BY l.UserName
ORDER BY 2 DESC;  -- DatabaseHealth
        ]]>)
            strEmpty = elementQuery.Value
            ' Points the query at the configured database; brackets in the name are doubled to
            ' keep the identifier valid.
            strEmpty = strEmpty.Replace("[ReportServer].[dbo].", "[" & Replace(databaseName, "]", "]]") & "].[dbo].")
            Dim cmdq As New SqlClient.SqlCommand(strEmpty, m_sharedConnection)
            If worker.CancellationPending Then
                e.Cancel = True
                Exit Try
            End If
            Dim query1 As New Query
            Dim readerq As SqlClient.SqlDataReader = query1.WrapExecuteReader(cmdq, 90)
            ' Rows arrive already sorted, largest count first, and are reported in that order.
            Do While readerq.Read
                reportProgress(worker, e, "", readerq("UserName"), CStr(CInt(readerq("ReportsRun"))), "")
            Loop
            readerq.Close()
        Catch ex As Exception
            HandleException(ex, "SsrsUsers_BackgroundWorker:Update")
        End Try
        reportProgress(worker, e, "DoneLoading", "", 0, "")
    End Sub

End Class
