''' <summary>
''' Lists the server's logins, narrowed to the group named by filter: one of the counts of the
''' server overview's logins panel ("Total Logins", "SysAdmin Logins", "Windows Logins", "SQL Logins",
''' "Disabled Logins"). An empty filter lists every login.
''' </summary>
Public Class LoginsForInstance
    Inherits NoChartReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, ByVal filter As String)
        MyBase.New()

        Try
            If filter.Length = 0 Then
                filter = "Total Logins"
            End If
            SetInitialParams(mainFormIn, database)

            setupControls()
            setPageTitle("Logins For Instance " & database.getServerNameFromConnectString() & ": " & filter)
            ' The groups match the counts of LoginsNumbers_BackgroundWorker, so a clicked count
            ' lists the logins it counted.
            Dim xCode = <code><![CDATA[
SELECT p.name AS LoginName,
       p.type_desc AS LoginType,
       CASE WHEN s.sysadmin = 1 THEN 'Yes' ELSE '' END AS SysAdmin,
       CASE WHEN p.is_disabled = 1 THEN 'Yes' ELSE '' END AS IsDisabled,
       p.default_database_name AS DefaultDatabase,
       p.create_date AS CreateDate
  FROM sys.server_principals p
  LEFT JOIN sys.syslogins s ON s.sid = p.sid
 WHERE p.type_desc IN ('SQL_LOGIN', 'WINDOWS_LOGIN', 'WINDOWS_GROUP')
   AND p.name NOT LIKE '##%'
   AND (@parameter1 = 'Total Logins'
        OR (@parameter1 = 'SysAdmin Logins' AND s.sysadmin = 1 AND p.is_disabled = 0)
        OR (@parameter1 = 'Windows Logins' AND p.type_desc IN ('WINDOWS_LOGIN', 'WINDOWS_GROUP'))
        OR (@parameter1 = 'SQL Logins' AND p.type_desc = 'SQL_LOGIN')
        OR (@parameter1 = 'Disabled Logins' AND p.is_disabled = 1))
 ORDER BY p.name; -- DatabaseHealth
]]></code>

            setQuery(xCode.Value())
            showNoChartPanelWithParamsForDatabase(6, "No logins found.", filter)
            If lv.Items.Count > 0 Then
                lv.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, 2, 5, 6)
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()
        Try
            mainForm.removeAllListViewsAndCharts()
            lv.MakeColumnHeaders("Row", 50, HorizontalAlignment.Center,
                                      "Login", 200, HorizontalAlignment.Left,
                                      "Type", 120, HorizontalAlignment.Left,
                                      "SysAdmin", 70, HorizontalAlignment.Center,
                                      "Disabled", 70, HorizontalAlignment.Center,
                                      "Default Database", 120, HorizontalAlignment.Left,
                                      "Created", 150, HorizontalAlignment.Left)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

End Class
