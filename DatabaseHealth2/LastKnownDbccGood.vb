''' <summary>
''' Reports when DBCC CHECKDB last completed cleanly for each database, coloured by how many days
''' ago that was, and lets the user start a new check on one selected database. The constructor sets
''' up the columns and title, reads three day limits from the settings file, substitutes them into
''' the query, and then hands the query to the base report to run and display. The list's
''' double-click and the extra right-click menu item both go through runDbccCheckDB, which opens a
''' DBCC_CheckDB window for the selected row.
''' </summary>
Public Class LastKnownDbccGood

    Inherits DatabaseHealth2.NoChartReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            Me.SetInitialParams(mainFormIn, database, False)

            setupControls()
            setPageTitle("Last DBCC CheckDB Known Good by Database for " + database.getServerNameFromConnectString())

            Dim lgs As New MyXmlSettingsFile()
            ' Limits are whole days. With the defaults 2, 30 and 60, a check 45 days old is
            ' yellow, 75 days old is red, 1 day old is green and 10 days old is unmarked.
            Dim greenLimit As Integer = lgs.GetValueAsInt("CheckDBShowGreen", "2")
            Dim yellowLimit As Integer = lgs.GetValueAsInt("CheckDBShowYellow", "30")
            Dim redLimit As Integer = lgs.GetValueAsInt("CheckDBShowRed", "60")

            ' sp_MSforeachdb runs the quoted batch once per database with ? replaced by that
            ' database's name, and USE makes DB_Name() return it. DBCC DBINFO only runs for
            ' sysadmin callers. The work table is truncated after each database so its rows are
            ' not relabelled with the next database's name. A last-known-good value equal to 0
            ' shows as Never. The CASE tests red before yellow, so a very old check takes the
            ' stronger colour.
            Dim setQuery As String = <code><![CDATA[
IF OBJECT_ID('tempdb..#DatabaseHealthDBCCINFOResults') IS NOT NULL
BEGIN
    DROP TABLE #DatabaseHealthDBCCINFOResults;
END
IF OBJECT_ID('tempdb..#DatabaseHealthDBCCTotalResults') IS NOT NULL
BEGIN
    DROP TABLE #DatabaseHealthDBCCTotalResults;
END

CREATE TABLE #DatabaseHealthDBCCINFOResults
(
	[ParentObject] nvarchar(100),
	[Object]	   nvarchar(100),
	[Field]		   nvarchar(100),
	[VALUE]		   nvarchar(100)
);

CREATE TABLE #DatabaseHealthDBCCTotalResults
(
	DatabaseName			sysname,
	LastKnownGoodCheckDB	datetime
);

EXECUTE master.sys.sp_MSforeachdb
'USE [?]; 

IF (IS_SRVROLEMEMBER ( ''sysadmin'' ) = 1)
BEGIN
    INSERT INTO #DatabaseHealthDBCCINFOResults
    EXEC (''DBCC DBINFO WITH TABLERESULTS'');

    INSERT INTO #DatabaseHealthDBCCTotalResults
    SELECT DISTINCT DB_Name() as DatabaseName,   
           [VALUE] as LastKnownGoodCheckDB
    FROM #DatabaseHealthDBCCINFOResults
    WHERE [Field] = ''dbi_dbccLastKnownGood'';

    TRUNCATE TABLE #DatabaseHealthDBCCINFOResults;
END
'

;WITH SizesCTE as 
(
	SELECT
		DB_NAME(db.database_id) DatabaseName,
		CAST(
			(CAST(mfrows.RowSize AS FLOAT)*8)/1024 +
			(CAST(mflog.LogSize AS FLOAT)*8)/1024 +
			ISNULL((CAST(mfstream.StreamSize AS FLOAT)*8)/1024, 0) +
			ISNULL((CAST(mftext.TextIndexSize AS FLOAT)*8)/1024, 0) 
			AS INTEGER) as TotalSizeMB

	FROM sys.databases db
		LEFT JOIN (SELECT database_id, SUM(size) RowSize FROM sys.master_files WHERE type = 0 GROUP BY database_id, type) mfrows ON mfrows.database_id = db.database_id
		LEFT JOIN (SELECT database_id, SUM(size) LogSize FROM sys.master_files WHERE type = 1 GROUP BY database_id, type) mflog ON mflog.database_id = db.database_id
		LEFT JOIN (SELECT database_id, SUM(size) StreamSize FROM sys.master_files WHERE type = 2 GROUP BY database_id, type) mfstream ON mfstream.database_id = db.database_id
		LEFT JOIN (SELECT database_id, SUM(size) TextIndexSize FROM sys.master_files WHERE type = 4 GROUP BY database_id, type) mftext ON mftext.database_id = db.database_id
),
lastKnownDBCC AS
(
    SELECT   dbccResults.DatabaseName, ISNULL(cast(NULLIF(dbccResults.LastKnownGoodCheckDB, 0) as varchar(50)), 'Never') as LastKnownGoodCheck,
		   cte.TotalSizeMB,
		   DATEDIFF(day, dbccResults.LastKnownGoodCheckDB, getdate()) as daysSinceCheck
    FROM #DatabaseHealthDBCCTotalResults dbccResults
    INNER JOIN SizesCTE as cte on cte.DatabaseName = dbccResults.DatabaseName
)
select DatabaseName, 
case when daysSinceCheck > <<<CHECKDB_SHOW_RED>>> then '[RED]:' 
     when daysSinceCheck > <<<CHECKDB_SHOW_YELLOW>>> then '[YELLOW]:' 
	when daysSinceCheck < <<<CHECKDB_SHOW_GREEN>>> then '[GREEN]:' 
	else '' end + CAST(LastKnownGoodCheck as VARCHAR(100)), 
TotalSizeMB, daysSinceCheck 
from lastKnownDBCC
    ORDER BY daysSinceCheck DESC;


DROP TABLE #DatabaseHealthDBCCINFOResults;
DROP TABLE #DatabaseHealthDBCCTotalResults;
; -- DatabaseHealth  

]]></code>.Value
            ' The placeholders are replaced as text with integers, so the limits become literals
            ' in the SQL.
            setQuery = setQuery.Replace("<<<CHECKDB_SHOW_GREEN>>>", greenLimit.ToString())
            setQuery = setQuery.Replace("<<<CHECKDB_SHOW_YELLOW>>>", yellowLimit.ToString())
            setQuery = setQuery.Replace("<<<CHECKDB_SHOW_RED>>>", redLimit.ToString())
            ' Me is needed to reach the base member, because the local variable has the same name,
            ' setQuery.
            Me.setQuery(setQuery)

            ' The query yields no rows when the login lacks sysadmin, since every database is
            ' skipped; the message passed here matches that case.
            showNoChartPanelWithParamsForDatabase(3, "Your SQL Server user does not have the sysadmin role needed to view CheckDB status.", "", False)
            ' Right clicks go to showAdditionalPopupMenu, which adds to the list's own context
            ' menu.
            AddHandler lv.MouseClick, AddressOf showAdditionalPopupMenu
        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub

    Private Sub setupControls()
        Try
            mainForm.removeAllListViewsAndCharts()

            lv.MakeColumnHeaders(New Object() {
                "Row", 60, HorizontalAlignment.Center,
                "Database", 200, HorizontalAlignment.Center,
                "When Checked", 200, HorizontalAlignment.Center,
                "Size in MB", 200, HorizontalAlignment.Center
                })

            AddHandler lv.DoubleClick, AddressOf ListView_DoubleClick

        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub
    Private Sub showAdditionalPopupMenu(ByVal sender As EnhancedListView, ByVal e As MouseEventArgs)
        Dim reportMainMenu As Windows.Forms.ContextMenuStrip
        ' Only right clicks open the menu. The CheckDB item is added only when exactly one row is
        ' selected, since runDbccCheckDB acts on a single database.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            reportMainMenu = sender.getPopupContextMenuStrip()

            If lv.SelectedItems.Count = 1 Then
                Dim mySelectedItem = lv.SelectedItems(0)

                reportMainMenu.Items.Add("-")

                Dim addString As Windows.Forms.ToolStripItem
                addString = reportMainMenu.Items.Add("Run DBCC CheckDB")
                addString.Tag = -1
                AddHandler addString.Click, AddressOf Me.runDbccCheckDB
            End If

            reportMainMenu.Show(sender, e.Location)
        End If
    End Sub

    Private Sub runDbccCheckDB(sender As Object, e As EventArgs)
        ' SubItems(1) is the Database column. The DBCC_CheckDB window opens with Show, so it is
        ' not modal and uses the full data source string.
        If lv.SelectedItems.Count = 1 Then
            Dim selectedItem As ListViewItem = lv.SelectedItems(0)

            Dim dbccCheckDb As DBCC_CheckDB = New DBCC_CheckDB()
            dbccCheckDb.databaseName = lv.SelectedItems(0).SubItems(1).Text
            dbccCheckDb.connectString = database.getFullDataSourceString
            dbccCheckDb.Show()
        End If
    End Sub

    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            runDbccCheckDB(sender, e)
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub
End Class
