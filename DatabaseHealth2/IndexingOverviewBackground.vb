Imports System.ComponentModel
Imports System.Data.SqlClient

''' <summary>
''' Runs the indexing overview's check on a BackgroundWorker thread and passes the result to
''' ReportProgress as a CurrentState, as DatabaseOverviewBackground does for the database overview.
''' The query runs once on m_sharedConnection, in the database it is connected to.
''' </summary>
Public Class IndexingOverviewBackground
    Public m_sharedConnection As SqlConnection
    Public m_refreshInterval As Integer
    Public m_databaseName As String
    Public m_datasourceString As String

    ''' <summary>
    ''' output1 is the unused-index count and output2 the duplicate-group count.
    ''' </summary>
    Public Class CurrentState
        Public type As String
        Public databaseName As String
        Public output1 As Integer
        Public output2 As Integer
        Public outputString1 As String
    End Class

    Public Sub DisplayIndexingOverview(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        If worker.CancellationPending Then
            e.Cancel = True
        Else
            UpdateIndexesPanel(worker, e)
        End If
    End Sub

    ''' <summary>
    ''' Counts unused and duplicate indexes with the database overview's own query, and sends
    ''' "IndexingOverviewIndexesPanel", or "IndexingOverviewIndexesPanelNoneFound" when no row
    ''' comes back.
    ''' </summary>
    Private Sub UpdateIndexesPanel(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Try
            Dim overview As New DatabaseOverviewBackground
            overview.m_datasourceString = m_datasourceString
            overview.m_databaseName = m_databaseName

            Dim command As New SqlCommand(overview.getIndexesPanelQuery(), m_sharedConnection)
            Dim thisQuery As New Query
            Dim reader As SqlDataReader = thisQuery.WrapExecuteReader(command, 90)

            Dim state As New CurrentState
            state.databaseName = m_databaseName
            If reader.Read() Then
                state.type = "IndexingOverviewIndexesPanel"
                state.output1 = CInt(reader(0))
                state.output2 = CInt(reader(1))
            Else
                state.type = "IndexingOverviewIndexesPanelNoneFound"
            End If
            reader.Close()

            If worker.CancellationPending Then
                e.Cancel = True
            Else
                worker.ReportProgress(0, state)
            End If

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

End Class
