''' <summary>
''' Lists every database on the server by allocated file size, largest first, in a list view and in
''' a treemap of the biggest ones. A click in either view jumps to that database's disk space view.
''' The constructor runs its steps in a fixed order: base setup, column headers, the size query,
''' reading rows, closing the query, then showing the controls. LoadFromReader fills both views and
''' counts rows in rowsRead, which ShowControls uses to choose between the results and a none-found
''' message. Both click handlers pass a database name to doClickAction.
''' </summary>
Public Class DatabaseBySize : Inherits DatabaseHealth2.TreeViewReport
    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            ' sys.master_files.size counts 8 KB pages, so each sum is multiplied by 8 and divided
            ' by 1024 to give MB; 12800 pages gives 100 MB. File types 0, 1, 2 and 4 split data,
            ' log, filestream and full-text files into separate joins. An ONLINE database that is
            ' not in MULTI_USER mode shows its access mode instead of its state, so single-user
            ' databases stand out.
            Dim mainQuery As String = <code><![CDATA[
SELECT TOP 1000
    DB_NAME(db.database_id) DatabaseName,
    ISNULL((CAST(mfrows.RowSize AS FLOAT)*8), 0)/1024 RowSizeMB,
    ISNULL((CAST(mflog.LogSize AS FLOAT)*8), 0)/1024 LogSizeMB,
    ISNULL((CAST(mfstream.StreamSize AS FLOAT)*8)/1024, 0) StreamSizeMB,
    ISNULL((CAST(mftext.TextIndexSize AS FLOAT)*8)/1024, 0) TextIndexSizeMB,

	ISNULL(
		(CAST(mfrows.RowSize AS FLOAT)*8)/1024 +
		(CAST(mflog.LogSize AS FLOAT)*8)/1024 +
		ISNULL((CAST(mfstream.StreamSize AS FLOAT)*8)/1024, 0) +
		ISNULL((CAST(mftext.TextIndexSize AS FLOAT)*8)/1024, 0) 
		, 0) as TotalSizeMB,
	case when db.state_desc = 'ONLINE' AND db.user_access_desc != 'MULTI_USER' THEN db.user_access_desc else db.state_desc end as [State]

FROM sys.databases db
    LEFT JOIN (SELECT database_id, SUM(size) RowSize FROM sys.master_files WHERE type = 0 GROUP BY database_id, type) mfrows ON mfrows.database_id = db.database_id
    LEFT JOIN (SELECT database_id, SUM(size) LogSize FROM sys.master_files WHERE type = 1 GROUP BY database_id, type) mflog ON mflog.database_id = db.database_id
    LEFT JOIN (SELECT database_id, SUM(size) StreamSize FROM sys.master_files WHERE type = 2 GROUP BY database_id, type) mfstream ON mfstream.database_id = db.database_id
    LEFT JOIN (SELECT database_id, SUM(size) TextIndexSize FROM sys.master_files WHERE type = 4 GROUP BY database_id, type) mftext ON mftext.database_id = db.database_id
ORDER BY TotalSizeMB desc; -- DatabaseHealth  
]]></code>.Value

            ' SetInitialParams runs first because the later steps use the mainForm and database it
            ' receives.
            SetInitialParams(mainFormIn, database, False)
            mainForm.startProgressBar()

            setupControls()
            ' Columns must exist before LoadFromReader adds rows, and ShowControls relies on the
            ' rowsRead count set during reading, so this order is required.
            OpenQuery(mainQuery, "", "")
            LoadFromReader()
            CloseQuery()
            ShowControls()
            mainForm.FinishProgressBar()

        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub

    Private Sub setupControls()
        Try
            listView.Name = "DatabaseBySize"

            listView.MakeColumnHeaders(New Object() {"Row", 65, HorizontalAlignment.Left,
                                                     "Database", 200, HorizontalAlignment.Left,
                                                     "Rows", 100, HorizontalAlignment.Center,
                                                     "Log", 100, HorizontalAlignment.Center,
                                                     "Stream", 100, HorizontalAlignment.Center,
                                                     "Text Index", 100, HorizontalAlignment.Center,
                                                     "Size", 100, HorizontalAlignment.Center,
                                                     "State", 100, HorizontalAlignment.Center})
        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            mainForm.removeAllListViewsAndCharts()

            ' Click handlers are only attached when rows were read, so an empty result leaves
            ' nothing clickable.
            If rowsRead = 0 Then
                mainForm.showNoneFoundMessage("Nothing found.", "")

            Else
                treeMap.SetColorMode(1, mainForm.m_colorMode)
                mainForm.ControlsAddGenericChart(treeMap, 0)

                listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 2, -1, -1, -1, -1)

                AddHandler treeMap.ChartClicked, AddressOf Me.ChartClicked

                AddHandler listView.DoubleClick, AddressOf Me.ListView_DoubleClick

                mainForm.hideAllPanelsShowOneListView(listView, "Databases By Size for " + database.getServerNameFromConnectString)
            End If
        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub

    Private Sub LoadFromReader()

        Try
            ' Rows arrive largest first, and rowsRead is incremented before it is used, so the Row
            ' column starts at 1. Sizes come back in MB and are scaled by 1024 * 1024 to bytes for
            ' BytesAsString, so 100 MB becomes 104857600.
            Do While (reader.Read)
                rowsRead += 1
                listView.AddRow(8, rowsRead.ToString, CStr(reader(0)), _
                                DatabaseHealthComponents.NumberFormatter.BytesAsString(reader(1) * 1024 * 1024), _
                                DatabaseHealthComponents.NumberFormatter.BytesAsString(reader(2) * 1024 * 1024), _
                                DatabaseHealthComponents.NumberFormatter.BytesAsString(reader(3) * 1024 * 1024), _
                                DatabaseHealthComponents.NumberFormatter.BytesAsString(reader(4) * 1024 * 1024), _
                                DatabaseHealthComponents.NumberFormatter.BytesAsString(reader(5) * 1024 * 1024), _
                                reader(6).ToString(), "", "", "", "", "")

                ' This check follows the increment, so only the first 49 (largest) databases reach
                ' the treemap. Each is weighted by its total MB rounded to an integer and labelled
                ' with the database name that ChartClicked later reads back.
                If (rowsRead < 50) Then
                    treeMap.AddPoint(CInt(reader(5)), CStr(reader(0)), DatabaseHealthComponents.NumberFormatter.BytesAsString(reader(5) * 1024 * 1024))
                End If
            Loop

        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub

    Private Sub doClickAction(ByVal clickParam As String)
        Try
            ' The database name and data source are stored on the main form before the tree is
            ' expanded, and the disk space panel is opened through goTimer rather than by a direct
            ' call.
            mainForm.m_databaseName = clickParam
            mainForm.m_datasourceString = database.getDataSource()
            mainForm.expandDatabase(clickParam)
            mainForm.goTimer("ShowDiskSpacePanel", 10)

        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub
    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' SubItems(1) is the Database column; SubItems(0) holds the row number.
        doClickAction(listView.SelectedItems(0).SubItems(1).Text)
    End Sub

    Private Sub ChartClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The treemap sends its event data as TremapEventArgs, whose textClicked is the database
        ' name that was passed to AddPoint.
        Dim ea As DatabaseHealthComponents.ChartsAndGraphs.TremapEventArgs = DirectCast(e, DatabaseHealthComponents.ChartsAndGraphs.TremapEventArgs)
        doClickAction(ea.textClicked)
    End Sub
End Class
