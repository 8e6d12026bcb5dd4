''' <summary>
''' Loads a week of hourly hit ratios for one database and reports each row as progress.
''' </summary>
Public Class HistoricPlanCacheHitRatioForDatabase_BackgroundWorker
    Inherits BackgroundWorkerBaseClass


    Public Sub DoBackground(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' Connect and if that works, load the plan cache hit ratios for the specified database.  Report progress along the way
        If ConnectToDatabase(worker, e) Then
            Try
                Update(worker, e)
            Catch ex As Exception
                HandleException(ex, "HistoricPlanCacheHitRatioForDatabase_BackgroundWorker:while loop")
            End Try
            ' Runs even if Update threw, but only after a successful connect.
            closeConnection()
        End If
    End Sub

    Private Sub Update(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        If worker.CancellationPending Then Exit Sub

        Try
            If Not m_sharedConnection Is Nothing Then

                Dim command As New SqlClient.SqlCommand(My.Resources.tsqlHistoricPlanCacheForDateRangeByHour, m_sharedConnection)

                If Not worker.CancellationPending Then

                    Dim theQuery As New Query
                    theQuery.setQueryParamVarchar(command, "@instanceName", instanceName)
                    theQuery.setQueryParamVarchar(command, "@dbName", databaseName)
                    ' Run on the 15th, the range is the 8th to the 15th.
                    Dim parameterDate As String = Format(Now.AddDays(-7), "MM/dd/yyyy") 'graph to compare current day to prior week (as opposed to prior month)
                    theQuery.setQueryParamVarchar(command, "@strStartDate", parameterDate)
                    parameterDate = Format(Now, "MM/dd/yyyy")
                    theQuery.setQueryParamVarchar(command, "@strEndDate", parameterDate)
                    Dim dr As SqlClient.SqlDataReader = theQuery.WrapExecuteReader(command, 90)

                    Dim HitRatioLast As Double = 0
                    ' And does not short-circuit, so Read runs before the cancel check; a cancel
                    ' ends the loop before that row is reported.
                    While dr.Read And Not worker.CancellationPending

                        'Zero hit ratios are not shown; the last positive value is repeated instead.
                        If dr.Item("HitRatio") > 0 Then HitRatioLast = dr.Item("HitRatio")
                        ' Zeros before the first positive value report nothing, so 0, 95, 0, 97
                        ' charts as 95, 95, 97.
                        If HitRatioLast > 0 Then reportProgress(worker, e, "", dr.Item("logTime"), HitRatioLast.ToString, "")

                    End While
                    'Close the reader when done.
                    dr.Close()

                End If
            End If
        Catch ex As Exception
            HandleException(ex, "HistoricPlanCacheHitRatioForDatabase_BackgroundWorker:Update")
        End Try

    End Sub
End Class
