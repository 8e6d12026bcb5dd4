' Builds a sunburst chart of the instance's largest databases and the tables that take up most of
' each. The constructor runs one T-SQL batch, reads its rows into the inherited sunburst in
' LoadFromReader, then hands the chart to the main form in ShowControls, with the progress bar
' started before and finished after. LoadFromReader must run before CloseQuery, and ShowControls
' relies on the rowsRead count it leaves behind.
Imports DatabaseHealthComponents
Imports System.Windows.Forms.DataVisualization.Charting
Imports VB = Microsoft.VisualBasic
Imports System.Drawing


Public Class LargeTables
    Inherits SunburstReport
    Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)

        Try

            ' sys.master_files sizes are 8 KB pages, so size*8/1024/1024 gives GB, summed over
            ' data, log, FILESTREAM and full-text files. Databases at or below 0.1% of the total
            ' are dropped, e.g. 0.1 GB of a 200 GB instance. Tables are gathered per database
            ' through sp_MSforeachdb into a global temp table. Tables under 1% of their database
            ' are left out, and one row per database with an empty TableName is appended. Example:
            ' a 50 GB database of 200 GB is 25.0 PercentOfSystem, and a 5 GB table in it is 10.0
            ' PercentOfDatabase.
            Dim d As New XElement("code", <![CDATA[
set nocount on;
SELECT 
    DB_NAME(db.database_id) DatabaseName,
	ISNULL(
		(CAST(mfrows.RowSize AS FLOAT)*8)/1024 +
		(CAST(mflog.LogSize AS FLOAT)*8)/1024 +
		ISNULL((CAST(mfstream.StreamSize AS FLOAT)*8)/1024, 0) +
		ISNULL((CAST(mftext.TextIndexSize AS FLOAT)*8)/1024, 0) 
		, 0) / 1024 as TotalSizeGB
INTO #tempDatabases
FROM sys.databases db
    LEFT JOIN (SELECT database_id, SUM(size) RowSize FROM sys.master_files WHERE type = 0 GROUP BY database_id, type) mfrows ON mfrows.database_id = db.database_id
    LEFT JOIN (SELECT database_id, SUM(size) LogSize FROM sys.master_files WHERE type = 1 GROUP BY database_id, type) mflog ON mflog.database_id = db.database_id
    LEFT JOIN (SELECT database_id, SUM(size) StreamSize FROM sys.master_files WHERE type = 2 GROUP BY database_id, type) mfstream ON mfstream.database_id = db.database_id
    LEFT JOIN (SELECT database_id, SUM(size) TextIndexSize FROM sys.master_files WHERE type = 4 GROUP BY database_id, type) mftext ON mftext.database_id = db.database_id;


DECLARE @totalSize FLOAT;
SET @totalSize = 0;
SELECT @totalSize = sum(TotalSizeGB) 
FROM #tempDatabases

IF ISNULL(@totalSize, 0) > 0
BEGIN
	DELETE FROM #tempDatabases 
	  WHERE TotalSizeGB / @totalSize  <= .001;


	CREATE TABLE ##tableSizes
	(
	[DatabaseName] VARCHAR(1000),
	TableName VARCHAR(1000),
	EstimatedRowCount BIGINT,
	TotalSpaceGB DECIMAL(10,2)
	);
 
	EXEC sp_MSforeachdb 'USE [?];
 
	INSERT INTO ##tableSizes
	SELECT DB_NAME() as DatabaseName, ''['' + s.Name + ''].['' + t.NAME + '']'' AS TableName,
	p.rows AS EstimatedRowCounts,
	CAST(ROUND(((SUM(a.total_pages) * 8) / 1024.00), 2) / 1024 AS NUMERIC(36, 2)) AS TotalSpaceGB
	FROM sys.tables t WITH (NOLOCK) 
	INNER JOIN sys.indexes i WITH (NOLOCK) ON t.OBJECT_ID = i.object_id
	INNER JOIN sys.partitions p WITH (NOLOCK) ON i.object_id = p.OBJECT_ID AND i.index_id = p.index_id
	INNER JOIN sys.allocation_units a WITH (NOLOCK) ON p.partition_id = a.container_id
	LEFT OUTER JOIN sys.schemas s WITH (NOLOCK) ON t.schema_id = s.schema_id
	WHERE
	t.NAME NOT LIKE ''dt%''
	AND t.is_ms_shipped = 0
	AND i.OBJECT_ID > 255
	GROUP BY
	t.Name, s.Name, p.Rows
	ORDER BY
	t.Name
	';
 
	; with summaryCTE as
	(
		SELECT d.DatabaseName, cast(d.TotalSizeGB / @totalSize * 100 as decimal(5,1)) as PercentOfSystem,
				d.TotalSizeGB as DatabaseSizeGB,
				s.TableName, 
				cast(s.TotalSpaceGB / d.TotalSizeGB * 100 as DECIMAL(5,1)) as PercentOfDatabase,
				s.TotalSpaceGB as TableSizeGB
		FROM ##tableSizes s
		INNER JOIN #tempDatabases d on s.DatabaseName = d.DatabaseName
	)
	SELECT DatabaseName,
		   PercentOfSystem,
		   DatabaseSizeGB,
		   TableName,
		   PercentOfDatabase,
		   TableSizeGB
	FROM summaryCTE 
	WHERE PercentOfDatabase >= 1

	UNION ALL
		SELECT d.DatabaseName, cast(d.TotalSizeGB / @totalSize * 100 as decimal(5,1)) as PercentOfSystem,
				d.TotalSizeGB as DatabaseSizeGB,
				'' as TableName, 
				0 as PercentOfDatabase,
				0 as TableSizeGB
		FROM #tempDatabases d 
	ORDER BY PercentOfSystem DESC, PercentOfDatabase DESC

	DROP TABLE ##tableSizes;
END
DROP TABLE #tempDatabases;
]]>)

            ' Value returns the CDATA text, so the XML literal serves only as a multi-line string.
            Dim codeString As String = d.Value

            SetInitialParams(mainFormIn, database, False)

            mainForm.startProgressBar()
            setupControls()


            ' OpenQuery leaves the inherited reader open for LoadFromReader, and CloseQuery runs
            ' only after every row has been read.
            OpenQuery(codeString)

            LoadFromReader()
            CloseQuery()
            ShowControls()


            mainForm.FinishProgressBar()




        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Private Sub setupControls()
    End Sub

    Private Sub ShowControls()
        Try
            mainForm.removeAllListViewsAndCharts()
            ' rowsRead counts every returned row, summary rows included, so zero means the batch
            ' returned nothing, as when the total size is not above 0.
            If rowsRead = 0 Then
                mainForm.showNoneFoundMessage("Nothing found.")
                Return

            End If

            mainForm.hideAllPanelsShowTitle("Large Tables for " + database.getServerNameFromConnectString())
            mainForm.ControlsAddGenericChart(sunburst)

            mainForm.setCurrentPanelSize()

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Private Sub LoadFromReader()

        Try
            sunburst.SetDisableDrawing(True)

            While reader.Read()
                rowsRead += 1

                ' Rows past this point are still counted, but only the first 29 become points.
                If rowsRead < 30 Then
                    ' Reader columns follow the SELECT order. A non-empty TableName plots
                    ' TableSizeGB under "database\[schema].[table]". An empty one is a database
                    ' summary row plotted by DatabaseSizeGB. CInt rounds the GB value, so 2.6
                    ' becomes 3 and 0.4 becomes 0. The label receives the GB value times
                    ' 1,048,576, e.g. 2.5 gives 2621440. The background palette index cycles 0 to
                    ' 19 (row 21 uses 1), while the foreground call gets the raw count.
                    If reader(3).ToString.Length > 0 Then
                        sunburst.AddPoint(CInt(reader(5)),
                                          reader(0) + "\" + reader(3),
                                                        NumberFormatter.BytesAsString(reader(5) * 1024 * 1024),
                                                        ColorHelper.getPaletteForCharts(rowsRead Mod 20),
                                                        ColorHelper.getForegroundPaletteForCharts(rowsRead))
                    Else
                        sunburst.AddPoint(CInt(reader(2)),
                                          reader(0),
                                                        NumberFormatter.BytesAsString(reader(2) * 1024 * 1024),
                                                        ColorHelper.getPaletteForCharts(rowsRead Mod 20),
                                                        ColorHelper.getForegroundPaletteForCharts(rowsRead))
                    End If
                End If
            End While

            sunburst.SetDisableDrawing(False)

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub doClickAction(clickParam As String)
        Try
            ' Stores the clicked database and the server's data source on the main form before
            ' expanding it and scheduling "ShowDiskSpacePanel" with an argument of 10.
            mainForm.m_databaseName = clickParam
            mainForm.m_datasourceString = database.getDataSource()
            mainForm.expandDatabase(clickParam)
            mainForm.goTimer("ShowDiskSpacePanel", 10)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Private Sub ListView_DoubleClick(sender As Object, e As EventArgs)


    End Sub

    Private Sub ChartClicked(sender As Object, e As EventArgs)

    End Sub
End Class
