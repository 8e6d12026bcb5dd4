Imports System.Data.SqlClient

''' <summary>
''' Opened from the "not yet configured" / "not being monitored" historic panels. Set Up chooses
''' the server that holds DBHealthHistory (saved, encrypted, by ConnectToDatabase as "HistoryDB"),
''' creates the database there if it is missing, brings it to the newest version and adds the
''' instance of this window to the monitored instances, as ConnectToHistoricDB_Click intends.
''' </summary>
Public Class ConfigureHistoricDatabase
    Private m_datasourceString As String = ""
    Private m_databaseName As String = ""
    Private m_parent As MainForm
    Private m_serverName As String = ""

    ''' <summary>
    ''' The context must be stored before MyBase.ShowDialog, because Load fires inside it.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal dataSource As String, ByVal databaseName As String, ByVal mainForm As MainForm, ByVal serverName As String) As DialogResult
        m_datasourceString = dataSource
        m_databaseName = databaseName
        m_parent = mainForm
        m_serverName = serverName
        OutputTextBox.Text = ""
        Return MyBase.ShowDialog()
    End Function

    ''' <summary>
    ''' The name the instance is monitored under: the server of its connect string, as the
    ''' historic panels look it up.
    ''' </summary>
    Private Function monitoredServerName() As String
        Return New Database(m_datasourceString, "").getServerNameFromConnectString
    End Function

    Private Sub ConfigureHistoricDatabase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        MonitoredLabel.Text = "Instance to monitor: " & monitoredServerName()
        showHistoryServer(m_parent.getHistoricDatabaseConnection())
    End Sub

    Private Sub showHistoryServer(historyConnectString As String)
        If historyConnectString.Length > 0 Then
            HistoryServerLabel.Text = "Database storing monitoring data: " & New Database(historyConnectString, "").getServerNameFromConnectString
        Else
            HistoryServerLabel.Text = "Database storing monitoring data: not configured"
        End If
    End Sub

    Private Sub SetUpButton_Click(sender As Object, e As EventArgs) Handles SetUpButton.Click
        Try
            Dim historyConnectString As String = m_parent.getHistoricDatabaseConnection()
            If historyConnectString.Length = 0 Then
                ' Saved under the name the program looks the history connection up by.
                Dim instanceKey As String = If(m_serverName.Length > 0, m_serverName, monitoredServerName())
                Dim frmHistory As New ConnectToDatabase
                Dim res As DialogResult = frmHistory.ShowDialog("HistoryDB", instanceKey)
                historyConnectString = frmHistory.m_returnVal
                frmHistory.Dispose()
                If res <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If
            End If
            showHistoryServer(historyConnectString)

            OutputTextBox.Text += "Creating or upgrading the DBHealthHistory database." & vbCrLf
            createHistoricDatabase(historyConnectString)
            Dim upgrader As New HistoricDBVersionUpgrader(historyConnectString)
            upgrader.checkVersionAndUpgrade()
            OutputTextBox.Text += "  DBHealthHistory is up to date." & vbCrLf

            Dim monitorServerName As String = monitoredServerName()
            If m_parent.isInstanceBeingMonitoredHistoric(monitorServerName) Then
                OutputTextBox.Text += monitorServerName & " is already being monitored." & vbCrLf
            Else
                Dim frmConnectToDB As New ConnectToDatabase
                Dim res As DialogResult = frmConnectToDB.ShowDialog("HistoryToDbConnection", monitorServerName)
                If res = Windows.Forms.DialogResult.OK Then
                    m_parent.addInstanceToMonitorHistoric(monitorServerName, frmConnectToDB.m_returnVal)
                    OutputTextBox.Text += monitorServerName & " added to the monitored instances." & vbCrLf
                End If
                frmConnectToDB.Dispose()
            End If
        Catch ex As Exception
            OutputTextBox.Text += "ERROR: " & ex.Message & vbCrLf
        End Try
    End Sub

    ''' <summary>
    ''' Creates DBHealthHistory with its base tables, procedures and agent job when the server
    ''' does not have them yet; the upgrader adds everything newer.
    ''' </summary>
    Private Sub createHistoricDatabase(historyConnectString As String)
        Using connMaster As New SqlConnection(historyConnectString & ";App=Database Health Monitor;database=master;Pooling=false;")
            connMaster.Open()
            Dim cmd As New SqlCommand("IF DB_ID('DBHealthHistory') IS NULL CREATE DATABASE [DBHealthHistory]; -- DatabaseHealth", connMaster)
            cmd.ExecuteNonQuery()
        End Using

        Using conn As New SqlConnection(historyConnectString & ";App=Database Health Monitor;database=DBHealthHistory;Pooling=false;")
            conn.Open()
            Dim tablesExist As Boolean
            Dim cmdCheck As New SqlCommand("SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_SCHEMA = 'dbo' AND TABLE_NAME = 'instanceMonitor'; -- DatabaseHealth", conn)
            Dim reader As SqlDataReader = cmdCheck.ExecuteReader()
            tablesExist = reader.Read()
            reader.Close()
            If Not tablesExist Then
                Dim cmdTables As New SqlCommand(My.Resources.tsqlHistoricDBCreateTables, conn)
                cmdTables.ExecuteNonQuery()
                Dim upgrader As New HistoricDBVersionUpgrader(historyConnectString)
                upgrader.createSproc(conn, My.Resources.tsqlHistoricDBCreateSproc0)
                upgrader.createSproc(conn, My.Resources.tsqlHistoricDBCreateSproc1)
                upgrader.createSproc(conn, My.Resources.tsqlHistoricDBCreateSproc2)
                upgrader.createSproc(conn, My.Resources.tsqlHistoricDBCreateSproc3)
                Dim cmdJob As New SqlCommand(My.Resources.tsqlHistoricDBCreateJob, conn)
                cmdJob.ExecuteNonQuery()
            End If
        End Using
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
