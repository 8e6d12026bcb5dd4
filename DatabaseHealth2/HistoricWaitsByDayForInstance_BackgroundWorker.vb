' Runs the historic waits-by-day query once for one instance and reports the rows it keeps to the
' hosting chart. DoBackground connects through the base class, calls Update a single time and then
' closes the connection. Update binds the instance name, a NULL database name and a start date 14
' days back as MM/dd/yyyy strings, then walks the reader in order.
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class HistoricWaitsByDayForInstance_BackgroundWorker
    Inherits BackgroundWorkerBaseClass

    Public Sub DoBackground(worker As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs)
        If (ConnectToDatabase(worker, e)) Then

            Try
                Update(worker, e)

            Catch ex As Exception
                HandleException(ex, "HistoricWaitsByDayForInstance_BackgroundWorker:while loop")

            End Try

            closeConnection()
        End If
    End Sub
    Private Sub Update(worker As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs)
        If worker.CancellationPending Then Return
        Try
            If m_sharedConnection IsNot Nothing Then
                Dim m_sharedCommand As SqlCommand
                m_sharedCommand = New SqlCommand(My.Resources.tsqlHistoricWaitsByDay, m_sharedConnection)
                If worker.CancellationPending Then Return

                ' numDays sets how far back the query starts. numDisplayDays limits skipping:
                ' leading rows with zero wait are dropped only while i is at most 14 − 7 = 7.
                Dim numDays As Integer = 14
                Dim numDisplayDays As Integer = 7
                Dim i As Integer = 0
                Dim beforeIdx As Boolean = True
                Dim myQuery As Query = New Query 'don't have an instance here, for perf
                myQuery.setQueryParamVarchar(m_sharedCommand, "@instanceName", Me.instanceName)
                m_sharedCommand.Parameters.Add("@dbName", SqlDbType.VarChar)
                m_sharedCommand.Parameters("@dbName").Value = DBNull.Value

                myQuery.setQueryParamVarchar(m_sharedCommand, "@strStartDate", Format(Now().AddDays(-numDays), "MM/dd/yyyy"))
                myQuery.setQueryParamVarchar(m_sharedCommand, "@strEndDate", Format(Now(), "MM/dd/yyyy"))
                Dim rdr As SqlDataReader = myQuery.WrapExecuteReader(m_sharedCommand, 90)

                While ((rdr.Read() = True) And (Not worker.CancellationPending))
                    i += 1
                    ' Once any row qualifies, beforeIdx stays False and every later row is
                    ' reported. For example, if rows 1–3 have zero wait and row 4 has 12, the
                    ' chart starts at row 4; if every row is zero, plotting begins at row 8.
                    If (((rdr("TotalWaitTime") > 0) Or Not beforeIdx) Or (i > (numDays - numDisplayDays))) Then
                        beforeIdx = False
                        Me.reportProgress(worker, e, "", rdr("TheDay"), rdr("TotalWaitTime"), "")
                    End If
                End While
                rdr.Close()
            End If
        Catch ex As Exception
            HandleException(ex, "HistoricWaitsByDayForInstance_BackgroundWorker:Update")
        End Try


    End Sub
End Class
