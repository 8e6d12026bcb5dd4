' Builds a report of the requests currently executing in the selected database. It checks the
' compatibility level, configures a pie chart and a list view, runs a dynamic-management-view
' query, and fills both controls from the reader. The constructor drives the whole sequence.
' setupControls must run before LoadFromReader, because the rows and chart points go into the
' controls it configures. Each list row and its pie slice share a 1-based row number, which is how
' a chart click finds its list row. Both a chart click and a list double-click open that row's
' query text in a dialog.
Option Strict Off

Imports System
Imports System.Data.SqlClient
Imports Microsoft
Imports System.Windows
Imports System.Windows.Forms

Public Class ActiveRunningQueries
    Inherits NewPieReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            Me.SetInitialParams(mainFormIn, database, False)

            ' CROSS APPLY and the sys.dm_exec_* views below need compatibility level 90. Lower
            ' levels get a message, and the report stops before the progress bar starts, so there
            ' is nothing to finish.
            If Me.database.getCompatibilityLevel < 90 Then
                mainForm.removeAllListViewsAndCharts()
                Me.showNoneFoundMessage("Set your database compatibility mode is set to 90 or higher to use this report.", "")
                Exit Sub
            End If

            mainForm.startProgressBar()

            Me.setupControls()

            ' The SQL is held in a CDATA section of an XElement and read back through Value, which
            ' returns the plain text with its line feeds and tabs.
            Dim sb As New XElement("code")
            ' statement_start_offset and statement_end_offset are byte offsets into Unicode text,
            ' so they are halved and shifted to a 1-based character position. An end of -1 means
            ' the statement runs to the end of the batch, which is handled as LEN times 2. For
            ' example, start 20 and end 59 give SUBSTRING from character 11 for (59-20)/2+1 = 20
            ' characters. The NOT LIKE filters drop requests whose text carries the tool's marker
            ' comments, and this query carries '-- DatabaseHealth' itself, so it never lists
            ' itself.
            sb.Add(New XCData(ControlChars.Lf &
                                      "SELECT * " & ControlChars.Lf &
                                      "FROM (" & ControlChars.Lf &
                                      ControlChars.Tab & "SELECT SESSION_ID," & ControlChars.Lf &
                                      ControlChars.Tab & ControlChars.Tab & "   blocking_session_id," & ControlChars.Lf &
                                      ControlChars.Tab & ControlChars.Tab & "   wait_time," & ControlChars.Lf &
                                      ControlChars.Tab & ControlChars.Tab & "   ISNULL(wait_type, '') as wait_type," & ControlChars.Lf &
                                      ControlChars.Tab & ControlChars.Tab & "   ISNULL(SUBSTRING(CONVERT(nvarchar(max), s2.text),(statement_start_offset/2)+1,  " & ControlChars.Lf &
                                      ControlChars.Tab & ControlChars.Tab & ControlChars.Tab & "( (CASE WHEN statement_end_offset = -1 " & ControlChars.Lf &
                                      ControlChars.Tab & ControlChars.Tab & ControlChars.Tab & ControlChars.Tab & ControlChars.Tab & "THEN (LEN(CONVERT(nvarchar(max), s2.text)) * 2) " & ControlChars.Lf &
                                      ControlChars.Tab & ControlChars.Tab & ControlChars.Tab & ControlChars.Tab & ControlChars.Tab & "ELSE statement_end_offset END) - statement_start_offset) / 2 + 1 ), '') AS theQuery, " & ControlChars.Lf &
                                      ControlChars.Tab & ControlChars.Tab & "isnull((SELECT query_plan FROM sys.dm_exec_query_plan (plan_handle) ), '') as thePlan" & ControlChars.Lf &
                                      ControlChars.Tab & "  FROM sys.dm_exec_requests s1 WITH (NOLOCK) " & ControlChars.Lf &
                                      ControlChars.Tab & " CROSS APPLY sys.dm_exec_sql_text(sql_handle) AS s2 " & ControlChars.Lf &
                                      ControlChars.Tab & " WHERE [database_id] = db_id()" & ControlChars.Lf &
                                      ControlChars.Tab & "   ) as t" & ControlChars.Lf &
                                      "WHERE t.theQuery NOT LIKE '%-- DatabaseHealth%'" & ControlChars.Lf &
                                      "  AND t.theQuery NOT LIKE '%-- DBHealth%'" & ControlChars.Lf &
                                      "ORDER BY t.wait_time DESC; -- DatabaseHealth  " & ControlChars.Lf
                                      ))
            Dim sql As String = sb.Value

            ' The controls are shown only when the query opened, but FinishProgressBar runs either
            ' way.
            If OpenQuery(sql, "", "") = True Then
                Me.LoadFromReader()
                Me.CloseQuery()
                ShowControls()
            End If

            mainForm.FinishProgressBar()

        Catch ex As Exception
            Me.HandleException(ex, "")
        End Try
    End Sub

    Private Sub setupControls()
        Try

            Me.configureChart("Query", "Wait Time", True)

            Me.listView.Name = "ActiveQueries"
            listView.MakeColumnHeaders(New Object() _
                    {"Row", 35, HorizontalAlignment.Center _
                   , "spid", 45, HorizontalAlignment.Center _
                   , "Blocked By", 65, HorizontalAlignment.Center _
                   , "Wait Time", 65, HorizontalAlignment.Center _
                   , "Wait Type", 85, HorizontalAlignment.Center _
                   , "Query", 1000, HorizontalAlignment.Left _
                    })

        Catch c As Exception
            Me.HandleException(c, "")
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            mainForm.removeAllListViewsAndCharts()
            ' The chart is added and the click handlers are attached only when rows were read, so
            ' an empty result leaves nothing clickable.
            If Me.rowsRead = 0 Then
                Me.showNoneFoundMessage("There are no Queries Running for this database.")
            Else
                mainForm.ControlsAddGenericChart(Me.pieChart)

                AddHandler Me.pieChart.ChartClicked, AddressOf Me.ChartClicked
                AddHandler Me.listView.DoubleClick, AddressOf Me.ListView_DoubleClick
                mainForm.hideAllPanelsShowOneListView(listView, "Active Queries for " & Me.database.getDatabaseName)
            End If
        Catch c As Exception
            Me.HandleException(c)
        End Try
    End Sub


    Private Sub LoadFromReader()
        Try
            Dim wait_time As Integer

            While reader.Read

                ' Row numbers are 1-based (rowsRead + 1). The same number names the pie slice
                ' below, and ChartClicked converts it back to a list index.
                listView.AddRow(6, CStr(Me.rowsRead + 1), reader("SESSION_ID").ToString, reader("blocking_session_id").ToString, reader("wait_time").ToString, reader("wait_type").ToString, CStr(reader("theQuery")), "", "", "", "", "", "", "")

                wait_time = CInt(reader("wait_time"))
                ' A zero wait time is raised to 1 so that every charted query still gets a nonzero
                ' slice value.
                If wait_time = 0 Then wait_time = 1

                ' Only the first 20 rows become pie slices, while every row still goes into the
                ' list.
                If Me.rowsRead < 20 Then
                    pieChart.setChartPoint(wait_time, CStr(reader("theQuery")), CStr(Me.rowsRead + 1))
                End If

                Me.rowsRead += 1
            End While

            ' Columns 1 to 5 get the best-fit resize. Column 0 (Row) keeps the width of 35 set in
            ' setupControls.
            If listView.Items.Count > 0 Then
                listView.resizeColumnBestFit(1)
                listView.resizeColumnBestFit(2)
                listView.resizeColumnBestFit(3)
                listView.resizeColumnBestFit(4)
                listView.resizeColumnBestFit(5)

            End If
        Catch c As Exception
            Me.HandleException(c, "")
        End Try
    End Sub

    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim item As ListViewItem
            item = listView.SelectedItems.Item(0)
            ' SubItems(5) is the Query column, following the order Row, spid, Blocked By, Wait
            ' Time, Wait Type, Query.
            Call genericShowQuery.ShowDialog(database, item.SubItems(5).Text, "Query Advisor", False)
            item = Nothing
        Catch c As Exception
            Me.HandleException(c, "")
        End Try
    End Sub

    Private Sub ChartClicked(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)
        Try
            ' name is the 1-based row number given to setChartPoint, so "3" selects list item 2.
            ' Values of 0 or less open nothing.
            Dim i As Integer = CInt(name)
            If i > 0 Then
                i -= 1
                Dim item As ListViewItem
                item = listView.Items.Item(i)
                Call genericShowQuery.ShowDialog(database, item.SubItems(5).Text, "Query Advisor", False)
                item = Nothing
            End If
        Catch c As Exception
            Me.HandleException(c, "")
        End Try
    End Sub

End Class
