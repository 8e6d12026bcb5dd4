Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class IndexingOverviewBackground
    Public m_sharedConnection As SqlConnection
    Public m_refreshInterval As Integer
    Public m_databaseName As String
    Public m_datasourceString As String

    Public Class CurrentState
        Public type As String
        Public databaseName As String
        Public output1 As Integer
        Public output2 As Integer
        Public outputString1 As String
    End Class

    Public Sub DisplayIndexingOverview(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Throw New NotImplementedException()
    End Sub
End Class
