' Shows size and I/O stall statistics for each file of the current database in a list view, with
' horizontal bars of file size. On tempdb it also adds a right-click menu entry that opens a files
' advisor. The constructor sets up the headers and runs the query. Only when OpenQuery returns
' True does it read the rows, close the query and show the controls. LoadFromReader fills
' rowsRead, which ShowControls uses to choose between the none-found message and the chart and
' list.
Imports DatabaseHealthComponents

Public Class FilesForDatabase
    Inherits HorizontalBarsReport

    Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try

            SetInitialParams(mainFormIn, database, False)

            setupControls()

            ' Size is counted in 8 KB pages, so dividing by 128.0 gives MB. Each average adds 1 to
            ' its count, so an unused file divides by 1, not 0: 900 ms over 8 reads gives 900 / 9
            ' = 100.0. Rows are ordered by average total stall, highest first.
            Dim sql As XElement =
        <code><![CDATA[
SELECT DB_NAME(fs.database_id) AS [Database Name], 
	   mf.TYPE_DESC as fileType,
	   CONVERT(DECIMAL(18,2), mf.size/128.0) AS [File Size (MB)], 
	   mf.physical_name, 
	   io_stall_read_ms, 
	   num_of_reads, 
	   CAST(io_stall_read_ms/(1.0 + num_of_reads) AS NUMERIC(10,1)) AS [avg_read_stall_ms],
	   io_stall_write_ms, 
	   num_of_writes,
	   CAST(io_stall_write_ms/(1.0+num_of_writes) AS NUMERIC(10,1)) AS [avg_write_stall_ms],
	   io_stall_read_ms + io_stall_write_ms AS [io_stalls], 
	   num_of_reads + num_of_writes AS [total_io],
	   CAST((io_stall_read_ms + io_stall_write_ms)/(1.0 + num_of_reads + num_of_writes) AS NUMERIC(10,1)) AS [avg_io_stall_ms]
  FROM sys.dm_io_virtual_file_stats(null,null) AS fs
 INNER JOIN sys.master_files AS mf WITH (NOLOCK) ON fs.database_id = mf.database_id AND fs.[file_id] = mf.[file_id]
WHERE fs.database_id = DB_ID()
 ORDER BY avg_io_stall_ms DESC; -- DatabaseHealth  
]]></code>
            Dim queryText As String = sql.Value

            If OpenQuery(queryText) = True Then
                LoadFromReader()
                CloseQuery()
                ShowControls()

                ' Secret option to show Manage Tempdb Files form
                If database.getDatabaseName.ToLower = "tempdb" Then
                    AddHandler listView.MouseClick, AddressOf Me.showAdditionalPopupMenu
                End If
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub LoadFromReader()
        Try
            ' Reset so the count covers only this read. It is incremented before each row is
            ' added, so row numbers start at 1.
            rowsRead = 0
            Dim resultsStrings(50, 3) As String
            While reader.Read()

                rowsRead += 1

                ' Rename the type descriptions to match SQL Sever Mgmt Studio
                Dim tempdbFileType As String = reader(1)
                ' Only ROWS and LOG are renamed; any other type description is shown as returned.
                If tempdbFileType = "ROWS" Then
                    tempdbFileType = "Database"
                End If
                If tempdbFileType = "LOG" Then
                    tempdbFileType = "Txn Log"
                End If

                ' Values follow the 13 headers from setupControls. The physical path (result
                ' column 3) goes last under File, and the size in MB is scaled by 1024 * 1024 to
                ' bytes for BytesAsString.
                listView.AddRow(13, rowsRead.ToString, tempdbFileType,
                               NumberFormatter.BytesAsString(reader(2) * 1024 * 1024),
                               reader(4).ToString + "ms", reader(5).ToString,
                                reader(6).ToString + "ms", reader(7).ToString + "ms",
                                reader(8).ToString, reader(9).ToString + "ms",
                                reader(10).ToString + "ms", reader(11).ToString,
                                reader(12).ToString + "ms", reader(3))

                ' Each bar's value is the size in MB, labelled with the file path and the
                ' formatted size.
                horizontalBars.setChartPoint(reader(2), reader(3), NumberFormatter.BytesAsString(reader(2) * 1024 * 1024))
            End While

            ' Resize the listview columns to the header contents
            If listView.Items.Count > 0 Then
                ' Columns 0 to 11 are fitted, and the File column keeps its width of 500.
                listView.resizeColumnBestFit(0)
                listView.resizeColumnBestFit(1)
                listView.resizeColumnBestFit(2)
                listView.resizeColumnBestFit(3)
                listView.resizeColumnBestFit(4)
                listView.resizeColumnBestFit(5)
                listView.resizeColumnBestFit(6)
                listView.resizeColumnBestFit(7)
                listView.resizeColumnBestFit(8)
                listView.resizeColumnBestFit(9)
                listView.resizeColumnBestFit(10)
                listView.resizeColumnBestFit(11)
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            ' Prevent showing empty chart and listview
            If rowsRead = 0 Then
                showNoneFoundMessage("There are no tables in this database.", "")
            Else
                'Size columns to contents not headers
                Me.listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, -1, -1, -1, -1)

                AddHandler horizontalBars.ChartClicked, AddressOf ChartClicked
                AddHandler listView.DoubleClick, AddressOf ListView_DoubleClick

                mainForm.ControlsAddGenericChart(horizontalBars, 0)
                mainForm.hideAllPanelsShowOneListView(listView, "Files for " & database.getDatabaseName())
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()
        Try
            configureChart("xxxxx", "yyyyy", True)

            listView.MakeColumnHeaders(
                    {"Row", 60, HorizontalAlignment.Center,
                     "Type", 200, HorizontalAlignment.Center,
                     "Size", 85, HorizontalAlignment.Center,
                     "IO Stall Read", 85, HorizontalAlignment.Center,
                     "Num Reads", 85, HorizontalAlignment.Center,
                     "Avg Read Stall", 85, HorizontalAlignment.Center,
                     "IO Stall Write", 85, HorizontalAlignment.Center,
                     "Num Writes", 85, HorizontalAlignment.Center,
                     "Avg Write Stall", 85, HorizontalAlignment.Center,
                     "Total Stalls", 85, HorizontalAlignment.Center,
                     "Total IO", 85, HorizontalAlignment.Center,
                     "Avg Stall", 85, HorizontalAlignment.Center,
                      "File", 500, HorizontalAlignment.Left})
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal tooltip As String, ByVal name As String)
    End Sub

    Private Sub showAdditionalPopupMenu(ByVal sender As EnhancedListView, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The extra entry is added only when exactly one row is selected; the menu is shown at the
        ' click point either way.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim cms As ContextMenuStrip = sender.getPopupContextMenuStrip
            If Me.listView.SelectedItems.Count = 1 Then
                Dim selectedTable As ListViewItem = listView.SelectedItems(0)
                cms.Items.Add("-")
                Dim tsi As ToolStripItem = cms.Items.Add("Manage TempDB Files")
                tsi.Tag = -1
                AddHandler tsi.Click, AddressOf manageTempDbFiles
            End If
            cms.Show(sender, e.Location)
        End If
    End Sub

    Private Sub manageTempDbFiles(ByVal sender As Object, ByVal e As EventArgs)
        If Me.listView.SelectedItems.Count = 1 Then
            ' After the message box closes, the advisor opens as a modeless form using the
            ' database's full data source string.
            MsgBox("Not Yet Implemented.")

            Dim filesAdvisor As New TempDBFilesAdvisor
            filesAdvisor.connectString = Me.database.getFullDataSourceString
            filesAdvisor.Show()

        End If

    End Sub


End Class
