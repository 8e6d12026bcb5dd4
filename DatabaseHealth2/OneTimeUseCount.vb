' Counts cached plans used exactly once in each database and shows the counts in a list and a pie
' chart. The constructor runs an inline query, loads its rows, closes it and shows the controls.
' Clicking a slice or double-clicking a row stores that database name on the main form and opens
' its OneTimeUseQueries view.
Imports DatabaseHealthComponents

Public Class OneTimeUseCount
    Inherits NewPieReport

    Public Sub New(ByRef mainFormIn As DatabaseHealth2.MainForm, ByRef database As DatabaseHealth2.Database)

        Try

            Me.SetInitialParams(mainFormIn, database, False)

            mainForm.startProgressBar()

            ' Setup Controls
            setupControls()

            ' Each plan's attributes come back as rows; PIVOT turns the dbid and sql_handle
            ' attributes into columns, one row per plan. Only plans with usecounts = 1 are kept,
            ' leaving out triggers, procedures, API cursor fetches and this tool's own tagged
            ' statements. Plans whose dbid has no database name are dropped. The result has
            ' columns dbid, name and count, largest count first.
            Dim theQuery As String = <code><![CDATA[
;WITH oneTimeUseQueries AS
 (
    SELECT plan_handle, cast(pvt.dbid as integer) as dbid, pvt.sql_handle
      FROM (
            SELECT plan_handle, epa.attribute, epa.value 
	          FROM sys.dm_exec_cached_plans cp
			  CROSS APPLY sys.dm_exec_sql_text(cp.plan_handle) st
 	          OUTER APPLY sys.dm_exec_plan_attributes(cp.plan_handle) AS epa
	          WHERE objtype <> 'Trigger' AND objtype <> 'Proc'
			    AND cp.usecounts = 1 
			    AND st.TEXT NOT LIKE 'FETCH API_CURSOR%'  
                AND st.TEXT not like '%-- DatabaseHealth%'
			) AS ecpa 
			  PIVOT (MAX(ecpa.value) FOR ecpa.attribute IN ("dbid", "sql_handle")) AS pvt
)
SELECT dbid, DB_NAME(dbid), count(1)
  FROM oneTimeUseQueries
 WHERE DB_NAME(dbid) is not null
GROUP BY dbid
order by count(1) desc; -- DatabaseHealth
]]></code>.Value


            ' The OpenQuery result is not checked, so the remaining steps always run.
            Call OpenQuery(theQuery)
            Call LoadFromReader()
            Call CloseQuery()
            Call ShowControls()

            Me.mainForm.FinishProgressBar()

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()
        Try
            Me.listView.Name = "OneTimeByDatabase"
            Me.listView.MakeColumnHeaders(New Object() {"Row", 65, HorizontalAlignment.Left, "Database", 300, HorizontalAlignment.Left, "One Time Use Queries", 200, HorizontalAlignment.Center})

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            Me.mainForm.removeAllListViewsAndCharts()

            If Me.rowsRead = 0 Then
                mainForm.showNoneFoundMessage("There are no one time use queries for this database.")
            Else
                Me.mainForm.ControlsAddGenericChart(Me.pieChart)

                ' Columns are resized one by one, only when rows exist.
                If Me.listView.Items.Count > 0 Then
                    Me.listView.resizeColumnBestFit(0)
                    Me.listView.resizeColumnBestFit(1)
                    Me.listView.resizeColumnBestFit(2)
                End If
                'assign click handlers for charts and lists
                AddHandler Me.pieChart.ChartClicked, AddressOf Me.ChartClicked
                AddHandler Me.listView.DoubleClick, AddressOf Me.ListView_DoubleClick

                Me.mainForm.hideAllPanelsShowOneListView(Me.listView, "One Time Use Queries By Database")
            End If

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Private Sub LoadFromReader()
        Try
            While Me.reader.Read()

                ' Rows with a null name or count are skipped, so they are neither numbered nor
                ' charted.
                If Not IsDBNull(reader(1)) And Not IsDBNull(reader(2)) Then

                    Me.rowsRead += 1

                    Me.listView.AddRow(3, Me.rowsRead.ToString(), reader(1), reader(2))

                    ' The label reads "Row n name", and the name argument carries the database
                    ' name that ChartClicked passes on.
                    Me.pieChart.setChartPoint(reader(2), "Row " & Me.rowsRead.ToString() & " " + reader(1), CStr(reader(1)))
                End If
            End While

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    'this is the function that actually does the click actions
    Private Sub doClickAction(ByVal clickParam As String)
        Try
            ' The name is stored before the sub node is activated, so the detail view opens for
            ' the clicked database.
            Me.mainForm.m_databaseName = clickParam
            Me.mainForm.activateDatabaseSubNode("OneTimeUseQueries")
        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub

    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ' SubItems(1) is the Database column.
        Call doClickAction(Me.listView.SelectedItems.Item(0).SubItems(1).Text)
    End Sub

    'this is what happens to the chart when it is clicked on
    Private Sub ChartClicked(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)
        Call doClickAction(name)
    End Sub
End Class
