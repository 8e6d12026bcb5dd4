' Shows, adds and removes the ignored wait types stored for one monitored instance in the
' ignoreWaitTypes table. The custom ShowDialog must be used so the database and instance name are
' set before Load fires the first ReloadWaitsList. Adding and removing each open their own
' non-pooled connection, run one parameterized statement, then call ReloadWaitsList to refill the
' list box. The remove button (Button2) is enabled only while a list entry is selected.
Imports System.Windows.Forms
Imports DatabaseHealth
Imports System.Data.SqlClient

Public Class IgnoreWaits

    Private m_database As Database = Nothing
    Private m_parent As MainForm
    Private m_instanceName As String

    ''' <summary>
    ''' Overloads the base ShowDialog so the fields are filled before Load runs; opening the form
    ''' with the plain ShowDialog would leave m_database Nothing when ReloadWaitsList uses it.
    ''' </summary>
    Public Overloads Function ShowDialog(ByRef parent As MainForm, ByRef database As Database) As System.Windows.Forms.DialogResult
        m_parent = parent
        m_database = database
        Dim server As String = database.getServerNameFromConnectStringWithoutPortNumber

        ' Every query filters on this name, which is the port-less server name after the parent
        ' form's fixup, not the raw server string.
        m_instanceName = m_parent.FixupHistoricInstanceNameSelfMonitor(server)

        Return MyBase.ShowDialog()
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub IgnoreWaits_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Remove stays disabled until a list entry is selected.
        Button2.Enabled = False

        ReloadWaitsList()
    End Sub

    Private Sub ReloadWaitsList()
        ' Pooling=false makes conn.Close really close the connection instead of returning it to a
        ' pool.
        Dim conn As New SqlConnection(m_database.getFullDataSourceString + ";Pooling=false;")
        conn.Open()

        ' DISTINCT collapses duplicate wait types. InstanceName is compared exactly here, while
        ' the insert and delete compare it through LOWER.
        Dim sql As String = <code><![CDATA[
SELECT DISTINCT IgnoreWaitType
FROM [dbo].[ignoreWaitTypes] w
INNER JOIN  [dbo].[instanceMonitor] i on i.iMonitorID = w.iMonitorID
WHERE i.InstanceName = @instanceName;
]]></code>.Value

        Dim query As New Query
        Dim cmd As New SqlCommand(sql, conn)
        query.setQueryParamVarchar(cmd, "@instanceName", m_instanceName)

        ListBox1.Items.Clear()

        Try
            Dim dr As SqlDataReader = query.WrapExecuteReader(cmd, 90)
            Do While dr.Read
                ListBox1.Items.Add(dr.Item(0).ToString)
            Loop
            dr.Close()
        Finally
            conn.Close()
        End Try

        ' Clearing the items drops any selection, so Remove is disabled again after every reload.
        Button2.Enabled = False
    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton.Click
        ' Wait types are stored upper-cased, so "sleep_task" is saved as "SLEEP_TASK"; an empty
        ' box does nothing.
        Dim waitType As String = TextBox1.Text.ToUpper

        If waitType.Length > 0 Then

            Dim conn As New SqlConnection(m_database.getFullDataSourceString + ";Pooling=false;")
            conn.Open()

            ' The monitor ID comes from a subquery on the instance name: no matching row gives
            ' NULL, and more than one match makes SQL Server raise an error.
            Dim sql As String = <code><![CDATA[
INSERT INTO [dbo].[ignoreWaitTypes] (iMonitorID, IgnoreWaitType) VALUES ((SELECT iMonitorID FROM [dbo].[instanceMonitor] WHERE LOWER(InstanceName) = LOWER(@instanceName)), @waitType);
]]></code>.Value

            Dim cmd As New SqlCommand(sql, conn)
            cmd.Parameters.Add("@instanceName", SqlDbType.VarChar)
            cmd.Parameters("@instanceName").Value = m_instanceName

            cmd.Parameters.Add("@waitType", SqlDbType.VarChar)
            cmd.Parameters("@waitType").Value = waitType

            ' Only SqlException is caught and shown in a message box; the list is reloaded either
            ' way.
            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                MessageBox.Show(ex.Message)
            Finally
                conn.Close()
            End Try

            ReloadWaitsList()
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If ListBox1.SelectedItem IsNot Nothing Then
            ' The listed text is used as the key, so it must equal the stored value exactly.
            Dim item As String = ListBox1.SelectedItem

            If item.Length > 0 Then

                Dim conn As New SqlConnection(m_database.getFullDataSourceString + ";Pooling=false;")
                conn.Open()

                Dim sql As String = <code><![CDATA[
DELETE FROM [dbo].[ignoreWaitTypes] 
 WHERE iMonitorID = (SELECT iMonitorID FROM [dbo].[instanceMonitor] WHERE LOWER(InstanceName) = LOWER(@instanceName))
   AND ignoreWaitType = @waitType;
]]></code>.Value

                Dim cmd As New SqlCommand(sql, conn)
                cmd.Parameters.Add("@instanceName", SqlDbType.VarChar)
                cmd.Parameters("@instanceName").Value = m_instanceName

                cmd.Parameters.Add("@waitType", SqlDbType.VarChar)
                cmd.Parameters("@waitType").Value = item

                cmd.ExecuteNonQuery()

                conn.Close()

                ReloadWaitsList()
            End If

        End If

        ' The list is reloaded even when nothing was selected.
        ReloadWaitsList()
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        ' SelectedIndex is -1 when no entry is selected.
        If ListBox1.SelectedIndex > -1 Then
            Button2.Enabled = True
        Else
            Button2.Enabled = False
        End If
    End Sub
End Class
