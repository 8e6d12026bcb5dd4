' Builds the index fragmentation report for the current database and fills the server tree at
' startup. showIndexFragPanel copies the qualifying index rows into the shared m_fragStats grid,
' sets up an empty list view and chart, and starts a BackgroundWorker. Each progress report from
' that worker writes fragmentation figures into one grid row, and fragUpdate then adds that row to
' the list, re-sorts it and sometimes redraws the chart. The script buttons and the double-click
' handlers read back from m_currentListView, so they depend on the column order fragUpdate
' produces: table at sub-item 5 and used size at sub-item 3. LoadTree rebuilds the tree from the
' saved server list and starts a background subtree load only for the entry at position zero.
Imports System.ComponentModel
Imports DatabaseHealthComponents.BytesExtensions
Imports DatabaseHealthComponents.SqlConnectionExtension
Imports DatabaseHealthComponents.SqlCommandExtension
Imports System.Data.SqlClient
Imports System.Windows.Forms.DataVisualization.Charting
Imports DatabaseHealthComponents

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


    Private Sub showIndexFragPanel()
        Dim query As New Query
        Dim db As Database = New Database(m_datasourceString, m_databaseName)
        ' The report needs a compatibility level above 80; lower levels fall through to the
        ' message in the Else branch.
        If db.getCompatibilityLevel > 80 Then

            Dim settings As New MyXmlSettingsFile

            Dim newChart As New System.Windows.Forms.DataVisualization.Charting.Chart

            configureStackedBarChart(newChart, "Query", "Total Time", True)

            Dim newListView As New EnhancedListView
            ' Resets the row pointer that progress reports overwrite, so a new report starts at
            ' the first grid row.
            m_fragOffset = 0
            newListView.Name = "IndexFragmentationListView"
            newListView.MakeColumnHeaders _
                ("IndexName", 210, HorizontalAlignment.Center, "Fragmentation", 85, HorizontalAlignment.Center, _
                 "Size", 65, HorizontalAlignment.Center, "Used", 65, HorizontalAlignment.Center, _
                 "Pages", 75, HorizontalAlignment.Center, "Table", 180, HorizontalAlignment.Left, _
                 "Type", 70, HorizontalAlignment.Center, "PK", 30, HorizontalAlignment.Center, _
                 "Uniq", 40, HorizontalAlignment.Center)


            ' Sorts on column 1 (Fragmentation), highest first. fragUpdate relies on this order
            ' when it trims the list and when it charts the top entries.
            Dim indexSorter As New ListViewNumericColumnSorter
            newListView.ListViewItemSorter = indexSorter
            indexSorter.SortColumn = 1
            indexSorter.Order = SortOrder.Descending

            startProgressBar()
            Dim x As Integer = 0
            Try
                checkSharedConnection()
                Dim icmd As New SqlCommand(My.Resources.tsqlIndexesBySize, m_sharedConnection)
                Dim dr As SqlDataReader = query.WrapExecuteReader(icmd, 90)
                Dim minPages As Long
                ' Converts the page threshold to bytes at 8192 bytes per page, because reader
                ' column 5 is shown as a byte size. For example, a setting of 100 gives 819,200,
                ' and only indexes above that are kept.
                minPages = (settings.GetValueAsInt("MinPagesOnIndexFrag", 0) * 8192)
                ' Stops at 9998 rows, which leaves a free row for the empty end marker written
                ' after the loop.
                While dr.Read And x < 9998
                    ' The comparison is strict, so an index exactly at the threshold is skipped
                    ' and takes no grid row.
                    If dr.Item(5) > minPages Then
                        ' Columns 0 to 9 are stored as strings. fragUpdate reads 2 as the index
                        ' name, 0 and 1 as the two bracketed table-name parts, 3 as the type, 4
                        ' and 5 as byte sizes, and 8 and 9 as flags. Columns 10 to 13 are filled
                        ' in later by progress reports.
                        m_fragStats(x, 0) = CStr(dr.Item(0))
                        m_fragStats(x, 1) = CStr(dr.Item(1))
                        m_fragStats(x, 2) = CStr(dr.Item(2))
                        m_fragStats(x, 3) = CStr(dr.Item(3))
                        m_fragStats(x, 4) = CStr(dr.Item(4))
                        m_fragStats(x, 5) = CStr(dr.Item(5))
                        m_fragStats(x, 6) = CStr(dr.Item(6))
                        m_fragStats(x, 7) = CStr(dr.Item(7))
                        m_fragStats(x, 8) = CStr(dr.Item(8))
                        m_fragStats(x, 9) = CStr(dr.Item(9))

                        x = x + 1
                    End If
                End While
                dr.Close()
            Catch ex As Exception
                ' A failed read is reported through DebugMessages and the method returns before
                ' any panels are replaced.
                DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
                Exit Sub
            End Try

            ' An empty name marks the end of the rows. fragUpdate tests the next row for this
            ' marker to know it is on the last row.
            m_fragStats(x, 0) = ""
            ' Total row count, used later as the divisor for the progress percentage.
            m_fragTotal = x

            removeAllListViewsAndCharts()

            ' With no qualifying rows, no worker is started, so fragUpdate never divides by a zero
            ' total.
            If x = 0 Then
                showNoneFoundMessage("There are no indexes in this database above the threshold.", _
                                     "The threshold of " + settings.GetValue("MinPagesOnIndexFrag", "") + " has been configured on the settings page.")
                GenericProgressBar.Visible = False
                Exit Sub
            End If

            ' Both Click and DoubleClick go to the same hit-test handler.
            AddHandler newChart.DoubleClick, AddressOf FragIndexesChart_DoubleClick
            AddHandler newChart.Click, AddressOf FragIndexesChart_DoubleClick
            AddHandler newListView.DoubleClick, AddressOf FragListView_DoubleClick


            ControlsAddChart(newChart, "", 0)

            hideAllPanelsShowOneListView(newListView, "Index Fragmentation For " + m_databaseName)

            ' The shared connection is only needed for the read above. The worker connects on its
            ' own using the string built below.
            If Not m_sharedConnection Is Nothing Then
                m_sharedConnection.Close()
                m_sharedConnection = Nothing
            End If

            m_currentListView = newListView
            m_currentChart = newChart

            ' Cancels any earlier worker so that only the newest run keeps reporting.
            If Not m_lastThread Is Nothing Then
                m_lastThread.CancelAsync()
                m_lastThread = Nothing
            End If

            Dim backThread As New System.ComponentModel.BackgroundWorker
            m_lastThread = backThread
            backThread.WorkerReportsProgress = True
            backThread.WorkerSupportsCancellation = True

            AddHandler backThread.DoWork, AddressOf IndexFragDoWork
            AddHandler backThread.ProgressChanged, AddressOf IndexFragProgressChanged
            AddHandler backThread.RunWorkerCompleted, AddressOf IndexFragRunWorkerCompleted


            Dim myArgument As New IndexFragBackground
            myArgument.m_databaseName = m_databaseName
            ' The worker's connection string adds an application name and switches to the selected
            ' database.
            myArgument.m_connectString = m_datasourceString + ";App=Database Health Monitor;database=" + m_databaseName
            backThread.RunWorkerAsync(myArgument)

            addMiniToolBar()

            ' The two script buttons sit side by side on the mini toolbar, at Left 0 and Left 205.
            Dim scriptUpdateButton As New Button
            scriptUpdateButton.Name = "btnScriptUpdate"
            scriptUpdateButton.Text = "Create Script to Reorganize All"
            scriptUpdateButton.BackColor = Color.LightGray
            scriptUpdateButton.Top = 0
            scriptUpdateButton.Left = 0
            scriptUpdateButton.Height = 25
            scriptUpdateButton.Width = 200
            m_miniToolbarPanel.Controls.Add(scriptUpdateButton)
            AddHandler scriptUpdateButton.Click, AddressOf btnScriptIndexReorganizeAll_click

            Dim ScriptRebuildButton As New Button
            ScriptRebuildButton.Name = "btnScriptUpdate"
            ScriptRebuildButton.Text = "Create Script to Rebuild All"
            ScriptRebuildButton.BackColor = Color.LightGray
            ScriptRebuildButton.Top = 0
            ScriptRebuildButton.Left = 205
            ScriptRebuildButton.Height = 25
            ScriptRebuildButton.Width = 200
            m_miniToolbarPanel.Controls.Add(ScriptRebuildButton)
            AddHandler ScriptRebuildButton.Click, AddressOf btnScriptIndexRebuildAll_click

        Else
            removeAllListViewsAndCharts()
            showNoneFoundMessage("Set your database compatibility mode is set to 90 or higher to use this report.", "")
        End If

    End Sub

    ''' <summary>
    ''' Builds one ALTER INDEX ... REORGANIZE line for each row now in the list, after a use/GO
    ''' header. Rows the worker has not reported yet are not included. Index names escape "]" by
    ''' doubling it, so a]b becomes [a]]b]. The table text is used as fragUpdate already bracketed
    ''' it.
    ''' </summary>
    Private Sub btnScriptIndexReorganizeAll_click(ByVal sender As System.Object, ByVal e As EventArgs)
        Try
            Dim scriptText As String = "use [" + m_databaseName.Replace("]", "]]") + "];" + vbCrLf + "GO" + vbCrLf
            Dim lvi As ListViewItem
            For Each lvi In m_currentListView.Items
                scriptText = scriptText + vbCrLf + "ALTER INDEX [" + lvi.Text.Replace("]", "]]") + "] ON " + lvi.SubItems(5).Text + _
                             " REORGANIZE WITH ( LOB_COMPACTION = ON );"
            Next

            genericShowQuery.ShowDialog(m_datasourceString, m_databaseName, scriptText, "Reorganize Indexes Script", False)
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds REBUILD statements for every listed row. The edition comes from the session cache
    ''' under the key "Server." plus the server name, and an edition containing Enterprise or
    ''' Developer gets ONLINE = ON.
    ''' </summary>
    Private Sub btnScriptIndexRebuildAll_click(ByVal sender As System.Object, ByVal e As EventArgs)
        Try
            Dim newDatabase As New Database(m_datasourceString, m_databaseName)
            Dim serverName As String = newDatabase.getServerNameFromConnectString
            Dim serverEdition As String = SessionCachedDataValue.getSetting("Edition", "Server." + serverName)

            Dim scriptText As String = "use [" + m_databaseName.Replace("]", "]]") + "];" + vbCrLf + "GO" + vbCrLf
            Dim lvi As ListViewItem

            For Each lvi In m_currentListView.Items
                ' The edition test gives the same result on every pass, so all lines in one script
                ' use the same form.
                If serverEdition.IndexOf("Enterprise") > -1 Or serverEdition.IndexOf("Developer") > -1 Then
                    scriptText = scriptText + vbCrLf + "ALTER INDEX [" + lvi.Text.Replace("]", "]]") + "] ON " + lvi.SubItems(5).Text + _
                   " REBUILD WITH (ONLINE = ON);"
                Else
                    scriptText = scriptText + vbCrLf + "ALTER INDEX [" + lvi.Text.Replace("]", "]]") + "] ON " + lvi.SubItems(5).Text + _
                   " REBUILD;"
                End If
            Next

            genericShowQuery.ShowDialog(m_datasourceString, m_databaseName, scriptText, "Reorganize Indexes Script", False)
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the worker ends, whether it finished, was cancelled or failed.
    ''' </summary>
    Private Sub IndexFragRunWorkerCompleted(ByVal sender As Object, _
                                        ByVal e As RunWorkerCompletedEventArgs)
        FinishProgressBar()
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. DoIndexes receives the worker so it can report progress and see
    ''' cancellation.
    ''' </summary>
    Private Sub IndexFragDoWork(ByVal sender As System.Object, _
                          ByVal e As DoWorkEventArgs)
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        Dim myArgument = CType(e.Argument, IndexFragBackground)

        myArgument.DoIndexes(worker, e)

    End Sub

    ''' <summary>
    ''' Runs on the UI thread. Only the "fragUpdate" action is handled: the offset picks the grid
    ''' row, columns 10 to 13 get partition, percent, bytes and page count, and then the list and
    ''' chart are refreshed.
    ''' </summary>
    Private Sub IndexFragProgressChanged(ByVal sender As Object, _
                                    ByVal e As ProgressChangedEventArgs)
        Dim currentState As IndexFragBackground.CurrentState = CType(e.UserState, IndexFragBackground.CurrentState)
        Dim action As String = currentState.action
        Select Case action
            Case "fragUpdate"
                m_fragOffset = CInt(currentState.offset)
                m_fragStats(m_fragOffset, 10) = currentState.partition
                m_fragStats(m_fragOffset, 11) = currentState.percent
                m_fragStats(m_fragOffset, 12) = currentState.bytes
                m_fragStats(m_fragOffset, 13) = currentState.pageCount
                fragUpdate()
            Case Else
        End Select

    End Sub


    Private Sub fragUpdate()
        Try
            Dim maxItems As Integer
            maxItems = 10000
            Dim doUpdate As Boolean = False
            ' When the list holds more than maxItems entries, the entry at that position has its
            ' trailing "%" removed and is parsed. A new row with lower fragmentation than that
            ' entry is then skipped.
            If m_currentListView.Items.Count > maxItems Then
                Dim last As String = m_currentListView.Items(maxItems).SubItems(1).Text
                last = last.Substring(0, last.Length - 1)
                Dim lastDouble As Double
                lastDouble = CDbl(last)

                Dim newOne As Double
                newOne = CDbl(m_fragStats(m_fragOffset, 11))

                If lastDouble > newOne Then
                    doUpdate = True
                End If
            End If

            If Not doUpdate Then
                Dim newLVItem As New ListViewItem

                newLVItem.Text = CStr(m_fragStats(m_fragOffset, 2))

                ' Formats the percent with one decimal and a "%" suffix, so 37.456 becomes
                ' "37.5%". The chart and trim code remove the last character to parse it back.
                newLVItem.SubItems.Add(Format(CDbl(m_fragStats(m_fragOffset, 11)) + 0.0, "0.0").ToString + "%")

                newLVItem.SubItems.Add(NumberFormatter.BytesAsString(CLng(m_fragStats(m_fragOffset, 4))))
                newLVItem.SubItems.Add(NumberFormatter.BytesAsString(CLng(m_fragStats(m_fragOffset, 5))))
                ' Pages comes from the progress report (column 13), not from the initial reader.
                newLVItem.SubItems.Add(m_fragStats(m_fragOffset, 13).ToString)
                ' Table text has the form "[part0].[part1]". The scripts and the advisor reuse it
                ' as it stands.
                newLVItem.SubItems.Add("[" + m_fragStats(m_fragOffset, 0) + "].[" + m_fragStats(m_fragOffset, 1) + "]")
                If m_fragStats(m_fragOffset, 3) = "CLUSTERED" Then
                    newLVItem.SubItems.Add("Clustered")
                ElseIf m_fragStats(m_fragOffset, 3) = "NONCLUSTERED" Then
                    newLVItem.SubItems.Add("Non-Clust.")
                Else
                    newLVItem.SubItems.Add("?")
                End If
                ' Flags come from CStr of the reader value, so a true value reads as "True".
                If m_fragStats(m_fragOffset, 8) = "True" Then
                    newLVItem.SubItems.Add("Y")
                Else
                    newLVItem.SubItems.Add("N")
                End If
                If m_fragStats(m_fragOffset, 9) = "True" Then
                    newLVItem.SubItems.Add("Y")
                Else
                    newLVItem.SubItems.Add("N")
                End If

                m_currentListView.Items.Add(newLVItem)
                ' Re-sorts after every add so the highest fragmentation stays first. Anything past
                ' maxItems is then dropped.
                m_currentListView.Sort()
                If m_currentListView.Items.Count > maxItems Then
                    m_currentListView.Items.Item(maxItems).Remove()
                End If
            End If

            ' The chart is redrawn on every tenth row, on the last row (the next row holds the
            ' empty marker), and on each of the first ten rows. For example, row 23 skips the
            ' redraw and row 30 redraws.
            If m_fragOffset Mod 10 = 0 Or Len(m_fragStats(m_fragOffset + 1, 0)) = 0 Or m_fragOffset < 10 Then
                Dim chartLen, offset As Integer
                ' At most 16 bars, fewer when the list is shorter.
                chartLen = 16

                If chartLen > m_currentListView.Items.Count Then
                    chartLen = m_currentListView.Items.Count
                End If
                Dim newChart As System.Windows.Forms.DataVisualization.Charting.Chart
                newChart = m_currentChart
                newChart.Series("Series1").Points.Clear()
                ' Points are added in reverse order, so with 16 items, list item 15 becomes point
                ' 0 and the most fragmented item becomes the last point.
                For offset = 0 To chartLen - 1
                    Dim js As String
                    js = m_currentListView.Items(chartLen - offset - 1).SubItems(1).Text
                    js = js.Substring(0, Len(js) - 1)
                    newChart.Series("Series1").Points.AddY(js)

                    ' The tooltip joins table, index name, percent and used size with spaces.
                    ' FragIndexesChart_DoubleClick splits on spaces and takes parts 0 to 3, so a
                    ' space inside any of these values shifts the parts it passes on.
                    newChart.Series("Series1").Points(offset).ToolTip = m_currentListView.Items(chartLen - offset - 1).SubItems(5).Text + " " + _
                    m_currentListView.Items(chartLen - offset - 1).SubItems(0).Text + " " + _
                        js + " " + _
                        m_currentListView.Items(chartLen - offset - 1).SubItems(3).Text

                    newChart.Series("Series1").Points(offset).Label = m_currentListView.Items(chartLen - offset - 1).SubItems(0).Text

                    ' Color bands: above 90 red, above 60 pink, above 40 light salmon, above 20
                    ' yellow, above 5 light green, otherwise green. For example, 45 is light
                    ' salmon.
                    If CDbl(js) > 90 Then
                        newChart.Series("Series1").Points(offset).Color = Color.Red
                    ElseIf CDbl(js) > 60 Then
                        newChart.Series("Series1").Points(offset).Color = Color.Pink
                    ElseIf CDbl(js) > 40 Then
                        newChart.Series("Series1").Points(offset).Color = Color.LightSalmon
                    ElseIf CDbl(js) > 20 Then
                        newChart.Series("Series1").Points(offset).Color = Color.Yellow
                    ElseIf CDbl(js) > 5 Then
                        newChart.Series("Series1").Points(offset).Color = Color.LightGreen
                    Else
                        newChart.Series("Series1").Points(offset).Color = Color.Green
                    End If
                Next
            End If

            ' Progress is the current row as a percentage of the total. Row 50 of 200 gives 25.
            GenericProgressBar.Value = CInt((m_fragOffset * 100) / m_fragTotal)

            GenericProgressBar.Visible = True


        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Opens the advisor for the selected row with table, index name, fragmentation text and used
    ''' size. Without a selection, the exception from SelectedItems(0) is swallowed.
    ''' </summary>
    Private Sub FragListView_DoubleClick(sender As Object, e As EventArgs)
        Try
            FragmentedIndexAdvisor.ShowDialog(m_datasourceString, m_databaseName, m_currentListView.SelectedItems(0).SubItems(5).Text, _
                                              m_currentListView.SelectedItems(0).Text, m_currentListView.SelectedItems(0).SubItems(1).Text, _
                                              m_currentListView.SelectedItems(0).SubItems(3).Text)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Only a hit on a data point or its label opens the advisor. The arguments are recovered from
    ''' that point's tooltip in the order table, index, percent, used.
    ''' </summary>
    Private Sub FragIndexesChart_DoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Dim htr As HitTestResult = m_currentChart.HitTest(e.X, e.Y)

        If htr.ChartElementType = ChartElementType.DataPoint Or htr.ChartElementType = ChartElementType.DataPointLabel Then
            Dim parts As String()
            parts = Split(CType(m_currentChart.Series(0).Points(htr.PointIndex), DataPoint).ToolTip.Replace(vbCrLf, " "), " ")

            FragmentedIndexAdvisor.ShowDialog(m_datasourceString, m_databaseName, parts(0), parts(1), parts(2), parts(3))
        End If

    End Sub

    ''' <summary>
    ''' Clears the tree, adds the two top-level nodes, and reads the "|"-separated server list. It
    ''' sorts the list by name or by alias as the setting directs, then adds up to InstanceLimit
    ''' server nodes under Server Health.
    ''' </summary>
    Public Sub LoadTree()
        Dim servertree As New ServerTree
        Tree.Nodes.Clear()

        Dim serverHealth As New TreeNode("Server Health")
        serverHealth.Name = "ServerHealth"
        Tree.Nodes.Add(serverHealth)
        addTopLevelPopupMenu(serverHealth)

        Dim softwareLicense As New TreeNode("Software License")
        softwareLicense.Name = "SoftwareLicense"
        Tree.Nodes.Add(softwareLicense)

        Dim settings As New MyXmlSettingsFile

        Dim listOfServers() As String
        listOfServers = Split(settings.getDatabaseNames(), "|")

        If settings.GetValue("InstanceSortBy", "ServerName") = "ServerName" Then
            Array.Sort(listOfServers) 'Sort the list 1st before looking up the alias
        Else
            Array.Sort(listOfServers, New InstanceAliasComparer) 'Sort the list 1st before looking up the alias
        End If

        Dim newNode As TreeNode

        Dim i As Integer
        m_serverCount = 0
        For i = 0 To listOfServers.Length - 1
            ' The limit applies to the position in the sorted list, so empty entries still count
            ' against it.
            If i < InstanceLimit Then
                If listOfServers(i) <> "" Then
                    listOfServers(i) = FixDatasourceString(listOfServers(i))

                    Dim dba As Database = New Database(listOfServers(i), m_databaseName)
                    Dim serverName As String
                    serverName = dba.getServerNameFromConnectString

                    ' Entries carrying "&isAzure=1" after the first character get the Azure menu,
                    ' and no connection status or subtree load.
                    If listOfServers(i).IndexOf("&isAzure=1") > 0 Then
                        newNode = New TreeNode(serverName)
                        ' The node name keeps the full datasource string, while the node text
                        ' shows only the server name.
                        newNode.Name = listOfServers(i)
                        servertree.addAzureServerTreePopupMenu(newNode, serverName)
                        serverHealth.Nodes.Add(newNode)
                        m_serverCount += 1
                    Else
                        updateSplashScreenStatus("Connecting " + serverName)
                        newNode = New TreeNode(serverName)
                        newNode.Name = listOfServers(i)
                        newNode.ContextMenuStrip = servertree.addPopupMenu(serverName)
                        serverHealth.Nodes.Add(newNode)
                        ' Only the entry at index 0 starts a subtree load. If that entry is empty
                        ' or Azure, no load starts.
                        If i = 0 Then
                            startServerSubtreeThread(listOfServers(i))
                        End If
                        m_serverCount += 1
                    End If
                End If
            End If
        Next
        ' With no servers the empty panel is shown. With one server that server is selected and
        ' expanded. With more, the Server Health node is selected and expanded.
        If m_serverCount = 0 Then
            showMainPanelEmpty()
        Else
            If m_serverCount = 1 Then
                Tree.SelectedNode = Tree.Nodes("ServerHealth").Nodes(0)
                Tree.Nodes("ServerHealth").Nodes(0).Expand()
            Else
                If m_serverCount > 1 Then
                    Tree.SelectedNode = Tree.Nodes("ServerHealth")
                    Tree.Nodes("ServerHealth").Expand()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Starts a worker that loads one server's subtree. No completion handler is attached here.
    ''' </summary>
    Private Sub startServerSubtreeThread(ByVal connectionString As String)
        Dim backThread As New System.ComponentModel.BackgroundWorker
        backThread.WorkerReportsProgress = True
        backThread.WorkerSupportsCancellation = True
        AddHandler backThread.DoWork, AddressOf SubtreeDoWork
        AddHandler backThread.ProgressChanged, AddressOf SubtreeProgressChanged

        Dim myArgument As New AppStartupSubtreeBackground
        myArgument.m_connectString = connectionString
        backThread.RunWorkerAsync(myArgument)

    End Sub

    ''' <summary>
    ''' Also wired to StartupBackgroundWorker.DoWork, so both workers hand their
    ''' AppStartupSubtreeBackground argument to DoSubtree.
    ''' </summary>
    Private Sub SubtreeDoWork(ByVal sender As System.Object, _
                        ByVal e As DoWorkEventArgs) Handles StartupBackgroundWorker.DoWork
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        Dim myArgument = CType(e.Argument, AppStartupSubtreeBackground)

        myArgument.DoSubtree(worker, e)

    End Sub

End Class
