''' <summary>
''' Lists the SQL users of every database on the server whose login no longer exists (their sid
''' matches no server principal), with no chart.
''' </summary>
Public Class OrphanUsersReport
    Inherits NoChartReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        MyBase.New()

        Try
            SetInitialParams(mainFormIn, database)

            setupControls()
            setPageTitle("Orphan Users for " & database.getServerNameFromConnectString())
            ' principal_id > 4 leaves out dbo, guest, INFORMATION_SCHEMA and sys. Users without a
            ' login and contained users have longer sids, so DATALENGTH(sid) <= 16 keeps them out.
            Dim xCode = <code><![CDATA[
IF OBJECT_ID('tempdb..#DatabaseHealthOrphanUsers') IS NOT NULL
BEGIN
    DROP TABLE #DatabaseHealthOrphanUsers;
END

CREATE TABLE #DatabaseHealthOrphanUsers
(
    DatabaseName sysname,
    UserName     sysname,
    UserType     nvarchar(60),
    CreateDate   datetime
);

EXECUTE master.sys.sp_MSforeachdb
'USE [?];
INSERT INTO #DatabaseHealthOrphanUsers
SELECT DB_NAME(), dp.name, dp.type_desc, dp.create_date
  FROM sys.database_principals dp
  LEFT JOIN sys.server_principals sp ON sp.sid = dp.sid
 WHERE dp.type = ''S''
   AND dp.principal_id > 4
   AND dp.sid IS NOT NULL
   AND DATALENGTH(dp.sid) <= 16
   AND sp.sid IS NULL;'

SELECT DatabaseName, UserName, UserType, CreateDate
  FROM #DatabaseHealthOrphanUsers
 ORDER BY DatabaseName, UserName;

DROP TABLE #DatabaseHealthOrphanUsers; -- DatabaseHealth
]]></code>

            setQuery(xCode.Value())
            showNoChartPanelWithParamsForDatabase(4, "No orphan users found.")
            If lv.Items.Count > 0 Then
                lv.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, 2, 3, 4)
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()
        Try
            mainForm.removeAllListViewsAndCharts()
            lv.MakeColumnHeaders("Row", 50, HorizontalAlignment.Center,
                                      "Database", 150, HorizontalAlignment.Left,
                                      "User", 150, HorizontalAlignment.Left,
                                      "Type", 100, HorizontalAlignment.Left,
                                      "Created", 150, HorizontalAlignment.Left)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

End Class
