Imports System.Data.SqlClient

''' <summary>
''' Lists the virtual log file (VLF) count and log size of each online database on the instance,
''' most VLFs first, with the advice for the quick scan's high VLF count warning.
''' </summary>
Public Class VlfAdvisor

    Private database As Database

    ''' <summary>
    ''' Load reads this field, so the dialog must be opened through this overload.
    ''' </summary>
    Public Overloads Function ShowDialog(ByRef database As Database) As DialogResult
        Me.database = database
        Return MyBase.ShowDialog()
    End Function

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub VlfAdvisor_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        VlfListView.MakeColumnHeaders(New Object() {"Database", 200, HorizontalAlignment.Left, "VLF Count", 90, HorizontalAlignment.Right, "Log Size (MB)", 110, HorizontalAlignment.Right})
        ' sys.dm_db_log_info returns one row per VLF of the database's log.
        Dim sqlcode As XElement = <code><![CDATA[
SELECT d.name AS DatabaseName,
       COUNT(*) AS VlfCount,
       CAST(SUM(li.vlf_size_mb) AS DECIMAL(18,1)) AS LogSizeMB
  FROM sys.databases d
 CROSS APPLY sys.dm_db_log_info(d.database_id) li
 WHERE d.state_desc = 'ONLINE'
 GROUP BY d.name
 ORDER BY VlfCount DESC; --DatabaseHealth
        ]]></code>
        Using conn As New SqlConnection(database.getDataSource + ";App=Database Health Monitor;database=master;Pooling=false;")
            conn.Open()
            Dim cmd As New SqlCommand(sqlcode.Value, conn)
            Dim q As New Query
            Using reader As SqlDataReader = q.WrapExecuteReader(cmd, 90)
                While reader.Read
                    Dim item As New ListViewItem(CStr(reader("DatabaseName")))
                    item.SubItems.Add(reader("VlfCount").ToString)
                    item.SubItems.Add(reader("LogSizeMB").ToString)
                    VlfListView.Items.Add(item)
                End While
            End Using
        End Using
    End Sub

End Class
