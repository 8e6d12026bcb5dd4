Imports System.Data.SqlClient
Imports DatabaseHealthComponents

''' <summary>
''' The files of TempDB on the instance of connectString, with advice on their number: one data
''' file per logical processor up to eight, all of the same size and growth, so that allocations
''' spread evenly over them.
''' </summary>
Public Class TempDBFilesAdvisor

    ''' <summary>
    ''' Connection string of the instance whose TempDB is read; the load handler appends
    ''' ";Pooling=false;" to it.
    ''' </summary>
    Public connectString As String

    Private Sub TempDBFilesAdvisor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The five columns follow the order of the values passed to AddRow below. Growth arrives
        ' as text: 8192 pages is 8192 * 8 / 1024 = 64, shown as "64 MB".
        FilesListView.MakeColumnHeaders("Name", 120, HorizontalAlignment.Left,
                                        "Type", 80, HorizontalAlignment.Center,
                                        "Size", 90, HorizontalAlignment.Center,
                                        "Growth", 90, HorizontalAlignment.Center,
                                        "File", 400, HorizontalAlignment.Left)
        ' size and growth count 8 KB pages unless growth is a percent.
        Dim sql As XElement = <code><![CDATA[
SELECT f.name,
       f.type_desc,
       CAST(f.size AS BIGINT) * 8192 AS sizeBytes,
       CASE WHEN f.is_percent_growth = 1 THEN CAST(f.growth AS VARCHAR(20)) + '%'
            ELSE CAST(CAST(f.growth AS BIGINT) * 8 / 1024 AS VARCHAR(20)) + ' MB' END AS growth,
       f.physical_name,
       (SELECT cpu_count FROM sys.dm_os_sys_info) AS cpuCount
  FROM tempdb.sys.database_files AS f
 ORDER BY f.type, f.file_id; -- DatabaseHealth
]]></code>

        ' cpuCount takes the scalar subquery, which is the same on every row, so the last row's
        ' value serves.
        Dim dataFiles As Integer = 0, cpuCount As Integer = 0
        Dim sizes As New List(Of String)
        ' Pooling is off, so Close in Finally really ends the session.
        Dim connection As New SqlConnection(connectString & ";Pooling=false;")
        Try
            connection.Open()
            Dim reader As SqlDataReader = New SqlCommand(sql.Value, connection).ExecuteReader()
            While reader.Read()
                FilesListView.AddRow(5, reader("name"), reader("type_desc"), NumberFormatter.BytesAsString(reader("sizeBytes")),
                                     reader("growth"), reader("physical_name"), "", "", "", "", "", "", "", "")
                cpuCount = reader("cpuCount")
                If reader("type_desc") = "ROWS" Then
                    dataFiles += 1
                    ' Joining size and growth text makes two files equal only when both match,
                    ' e.g. "8388608/64 MB" twice gives one distinct entry.
                    sizes.Add(reader("sizeBytes").ToString() & "/" & reader("growth"))
                End If
            End While
            reader.Close()
        Catch ex As SqlException
            ' On a query error only the first message is shown, and no advice is worked out.
            RecommendationTextBox.Text = ex.Errors(0).Message
            Exit Sub
        Finally
            connection.Close()
        End Try

        ' 4 logical processors want 4 data files; 16 want 8.
        Dim wanted As Integer = Math.Min(cpuCount, 8)
        Dim advice As String = "TempDB has " & dataFiles & " data file(s) for " & cpuCount & " logical processor(s)."
        ' Example: 16 processors and 4 files give wanted = 8, so "Add 4". Having more files than
        ' wanted adds nothing. With no rows, cpuCount and wanted stay 0, so the advice ends
        ' "Nothing to change."
        If dataFiles < wanted Then
            advice &= " Add " & (wanted - dataFiles) & " data file(s), so there are " & wanted & "."
        End If
        If sizes.Distinct().Count() > 1 Then
            advice &= " The data files differ in size or growth: give them all the same size and growth, so they fill evenly."
        End If
        ' True only when neither message above was added.
        If dataFiles >= wanted AndAlso sizes.Distinct().Count() <= 1 Then
            advice &= " Nothing to change."
        End If
        RecommendationTextBox.Text = advice
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.Close()
    End Sub
End Class
