' Builds SQL Server health report pages, each of which runs a T-SQL query and shows the rows in a
' list view on the main form, sometimes beside a pie chart or a weekly heat map.
' AutomaticPieReport, HeatMapWithGrid and NoChartReport each keep a page name, title and query
' that a derived class sets through setters before calling a show method. The show method opens
' the query with OpenQuery, numbers each row, adds one sub-item per column, and hands the list
' view and a chosen title to the main form. When no rows come back, it shows a none-found message
' instead. ErrorLog and SuspectPagesReport are concrete reports built this way, and ErrorLog also
' keeps an on/off message filter in the XML settings file.
#Region "Child Report Classes"

Public Class ErrorLog
    Inherits NoChartReport

    ''' <summary>
    ''' The order of the calls matters. SetInitialParams comes first so that mainForm is usable in
    ''' setupControls. The title is set before reloadReport because the show method reads pageTitle
    ''' when it picks the heading.
    ''' </summary>
    Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            SetInitialParams(mainFormIn, database, False)
            setupControls()
            setPageTitle("Current Error Log " & database.getServerNameFromConnectString)
            reloadReport()

        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub


    ''' <summary>
    ''' The setting is compared after ToLower, so "ON" and "On" also enable filtering. A missing
    ''' setting comes back as the default "", which counts as off and leaves the log unfiltered.
    ''' </summary>
    Private Sub reloadReport()
        Try
            ' When it stays empty, the placeholder is replaced with nothing and the query returns
            ' every log row, newest first.
            Dim filterString As String = ""
            Dim oSettings As New MyXmlSettingsFile
            Dim filterSetting = oSettings.GetValue("ErrorLogFilter", "")
            If filterSetting.ToLower = "on" Then
                ' Filtering is turned on
                filterString = " WHERE errtext NOT LIKE 'DBCC CHECKDB (%found 0 errors and repaired 0 errors. %' "
                filterString &= "  AND errtext NOT LIKE 'CHECKDB for database%finished without errors%' "
                filterString &= "  AND errtext NOT LIKE 'I/O was resumed on database %. No user action is required.' "
                filterString &= "  AND errtext NOT LIKE 'I/O is frozen on database %. No user action is required.%' "
                filterString &= "  AND errtext NOT LIKE 'Log was backed up. Database%' "
                filterString &= "  AND errtext NOT LIKE '(c) Microsoft %' "
                filterString &= "  AND errtext NOT LIKE 'All rights reserved.' "
                filterString &= "  AND errtext NOT LIKE 'Server process ID is %'"
                filterString &= "  AND errtext NOT LIKE 'Setting database option COMPATIBILITY_LEVEL to 100 for database ReportServerTempDB.'"
                filterString &= "  AND errtext NOT LIKE 'Setting database option COMPATIBILITY_LEVEL to 100 for database ReportServer.'"
                filterString &= "  AND errtext NOT LIKE 'FILESTREAM: effective level = 0, configured level = 0, file system access share name %'"
                filterString &= "  AND errtext NOT LIKE 'This instance of SQL Server has been using a process ID of %. This is an informational message only; no user action is required.'"
                filterString &= "  AND errtext NOT LIKE '(c)%Microsoft Corporation.'"
                filterString &= "  AND errtext NOT LIKE 'Server process ID is %'"
                filterString &= "  AND errtext NOT LIKE 'System Manufacturer: %'"
                ' Inside a T-SQL string literal, a doubled single quote stands for one quote, so
                ' this matches the text 'user options' with its quotes.
                filterString &= "  AND errtext NOT LIKE 'Configuration option ''user options'' changed from 0 to 0. Run the RECONFIGURE statement to install.'"
                filterString &= "  AND errtext NOT LIKE 'Authentication mode is %'"
                filterString &= "  AND errtext NOT LIKE 'Logging SQL Server messages in file%'"
                filterString &= "  AND errtext NOT LIKE 'DBCC TRACEON 3604,%'"
                filterString &= "  AND errtext NOT LIKE 'Login succeeded for user%'"
                filterString &= "  AND errtext NOT LIKE 'Login failed for user%'"
                filterString &= "  AND errtext NOT LIKE 'Error: 18456, Severity: 14, State: 8.'"
            End If
            ' The XML literal with CDATA keeps the multi-line T-SQL verbatim, and .Value returns
            ' its text. xp_readerrorlog 0 reads the current error log, and its output is captured
            ' in a table variable so that a WHERE clause and ORDER BY can be applied to it.
            Dim xComplexString As XElement = <code><![CDATA[
DECLARE @errorLog as TABLE
(  errdate DATETIME,
   errproc VARCHAR(4000),
   errtext VARCHAR(4000)
);
    
INSERT INTO @errorLog
  EXEC sys.xp_readerrorlog 0;

SELECT * 
  FROM @errorLog
<<FILTERSTRING>>
 ORDER BY errdate desc;
]]></code>
            Dim query As String = xComplexString.Value
            ' The filter is spliced in as text, so filterString must be either empty or a complete
            ' WHERE clause.
            query = query.Replace("<<FILTERSTRING>>", filterString)
            setQuery(query)

            ' The 3 is the number of query columns read per row (errdate, errproc, errtext). They
            ' land under the Date Time, Event and Message headers after the Row column. Passing
            ' True for addToolbar puts toolbarPanel on the main form, ready for the button added
            ' next.
            showNoChartPanelWithParamsForDatabase(3, "Current Error Log is Empty",, True)
            If lv.Items.Count > 0 Then
                ' Columns are resized only when at least one row was loaded.
                lv.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, 2, 3, -1, -1)
            End If
            addToolbarButtons()
            AddHandler lv.MouseClick, AddressOf showAdditionalPopupMenu
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' The button has a fixed position and size inside toolbarPanel. Any exception while building
    ''' it is swallowed, so the report still shows without the button.
    ''' </summary>
    Private Sub addToolbarButtons()
        Dim btnRecycle As New Button
        Try
            btnRecycle.Text = "Cycle Error Log"
            btnRecycle.BackColor = Color.LightGray
            btnRecycle.Top = 1
            btnRecycle.Left = 2
            btnRecycle.Width = 150
            btnRecycle.Height = 25
            toolbarPanel.Controls.Add(btnRecycle)
            AddHandler btnRecycle.Click, AddressOf RecycleButton_Click
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs only after the user answers Yes. On success, an F5 keystroke is queued to the active
    ''' window through SendKeys. Errors go straight to a message box rather than through
    ''' HandleException.
    ''' </summary>
    Private Sub RecycleButton_Click(sender As Object, e As EventArgs)
        Try
            If MsgBox("This will close the current error log file and cycles the error log extension numbers just like a server restart." & vbCrLf _
                   & "Are you sure you want to do this?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Cycle Error Log?") = MsgBoxResult.Yes Then
                database.ExecuteNonQuery("EXEC sp_cycle_errorlog;", 30)
                SendKeys.Send("{F5}")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Existing list views and charts are cleared before the headers are built. The headers are Row
    ''' plus one per column that reloadReport's query returns.
    ''' </summary>
    Private Sub setupControls()
        Try
            mainForm.removeAllListViewsAndCharts()

            lv.MakeColumnHeaders("Row", 50, HorizontalAlignment.Center,
                                     "Date Time", 200, HorizontalAlignment.Center,
                                     "Event", 60, HorizontalAlignment.Center,
                                     "Message", 1000, HorizontalAlignment.Left)

        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Only right clicks are handled. The Filter item is added only when exactly one row is
    ''' selected, and the menu opens at the click point whatever the selection.
    ''' </summary>
    Private Sub showAdditionalPopupMenu(sender As EnhancedListView, e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim cm As ContextMenuStrip = sender.getPopupContextMenuStrip
            If lv.SelectedItems.Count = 1 Then
                Dim selectedHealthIssueLine As ListViewItem = lv.SelectedItems(0)
                Dim sep1 As ToolStripItem = cm.Items.Add("-")
                Dim miFilter As ToolStripItem = cm.Items.Add("Filter")
                miFilter.Tag = -1
                AddHandler miFilter.Click, AddressOf FilterResults
            End If
            cm.Show(sender, e.Location)
        End If
    End Sub

    ''' <summary>
    ''' Flips the stored filter between on and off. Any value other than "on", including an empty or
    ''' missing one, becomes "on". The setting is saved before the report reloads, so reloadReport
    ''' reads the new value.
    ''' </summary>
    Private Sub FilterResults(sender As Object, e As EventArgs)
        Dim oSettings As New MyXmlSettingsFile
        Dim filterSetting = oSettings.GetValue("ErrorLogFilter", "")
        If filterSetting.ToLower = "on" Then
            filterSetting = "off"
            MsgBox("You will now see all error log messages.")
        Else
            filterSetting = "on"
            MsgBox("Filter of common benign messages turned on.")
        End If
        oSettings.SetValue("ErrorLogFilter", filterSetting)
        oSettings.Save()
        mainForm.reloadCurrentReport()
    End Sub


End Class
''' <summary>
''' Fills a list view from tsqlQuery and, when a chart column is given, adds one pie slice per row.
''' </summary>
Public Class AutomaticPieReport
    Inherits ReportBaseClass


    Protected pieChart As New PieChart
    Protected lv As New EnhancedListView
    Private pageName As String
    Private pageTitle As String = ""
    ''' <summary>
    ''' Must be set with setQuery before either fill method runs, because both pass it straight to
    ''' OpenQuery.
    ''' </summary>
    Private tsqlQuery As String

    Sub New()
    End Sub

    Protected Sub setPageName(ByVal name As String)
        pageName = name
    End Sub

    Protected Sub setPageTitle(ByVal title As String)
        pageTitle = title
    End Sub

    Protected Sub setQuery(ByVal tsql As String)
        tsqlQuery = tsql
    End Sub

    ''' <summary>
    ''' Replaces this report's list view with lvIn and appends rows to it. The chart arguments are
    ''' not used here. Row numbers start again at 1 on each call. If OpenQuery returns False,
    ''' nothing is added and the query is not closed.
    ''' </summary>
    Protected Sub addRowsToExisting(ByVal numColumns As String, ByVal chartNumColumn As Integer, ByVal chartToolTipColumn As Integer, _
                                     ByVal chartLabelColumn As Integer, ByRef lvIn As EnhancedListView, Optional ByVal parameter1 As String = "")
        lv = lvIn
        If Not OpenQuery(tsqlQuery, parameter1, "") Then Exit Sub

        Dim rowCount As Integer = 0
        ' Execute the reader and iterate through the data
        While reader.Read

            rowCount += 1
            Dim lvi As New ListViewItem
            lvi.Text = rowCount.ToString
            Dim i As Integer
            ' numColumns is a String that VB converts to a number for the loop bound, so "3" reads
            ' reader columns 0, 1 and 2.
            For i = 0 To numColumns - 1 Step 1
                If reader(i) Is DBNull.Value Then
                    lvi.SubItems.Add("")
                Else
                    Dim s As String = (reader(i).ToString)
                    ' Column text can carry a colour prefix that is stripped and turned into a
                    ' cell background. For example, "[RED]:Fail" (10 chars) shows "Fail" on
                    ' IndianRed. For "[GREEN]:OK" the 9-char check gives "[GREEN]:O", which fails
                    ' the yellow test, and the 8-char check then matches green and shows "OK". A
                    ' bare "[RED]:" or "[GREEN]:" is not longer than its prefix, so it shows
                    ' literally. A bare "[YELLOW]:" becomes an empty yellow cell.
                    If s.Length > 6 Then
                        If s.Substring(0, 6) = "[RED]:" Then
                            lvi.SubItems.Add(s.Substring(6))
                            ' In WinForms, sub-item colours are ignored unless
                            ' UseItemStyleForSubItems is False.
                            lvi.UseItemStyleForSubItems = False
                            lvi.SubItems(lvi.SubItems.Count - 1).BackColor = Color.IndianRed
                        ElseIf s.Length > 8 Then
                            If s.Substring(0, 9) = "[YELLOW]:" Then
                                lvi.SubItems.Add(s.Substring(9))
                                lvi.UseItemStyleForSubItems = False
                                lvi.SubItems(lvi.SubItems.Count - 1).BackColor = Color.Yellow
                            ElseIf s.Substring(0, 8) = "[GREEN]:" Then
                                lvi.SubItems.Add(s.Substring(8))
                                lvi.UseItemStyleForSubItems = False
                                lvi.SubItems(lvi.SubItems.Count - 1).BackColor = Color.LightGreen
                            Else
                                lvi.SubItems.Add(s)
                            End If
                        Else
                            lvi.SubItems.Add(s)
                        End If
                    Else
                        lvi.SubItems.Add(s)
                    End If
                End If
            Next
            lv.Items.Add(lvi)
        End While
        CloseQuery()
    End Sub


    ''' <summary>
    ''' Fills the list view as addRowsToExisting does, but also feeds pieChart. chartNumColumn,
    ''' chartToolTipColumn and chartLabelColumn are 0-based reader column indexes, not list view
    ''' columns, so reader column 0 can never be the chart value.
    ''' </summary>
    Protected Sub showPieChartPanelWithParamsForDatabase(ByVal numColumns As String, ByVal chartNumColumn As Integer, ByVal chartToolTipColumn As Integer, _
                                     ByVal chartLabelColumn As Integer, ByVal noneFoundMessage As String, Optional ByVal parameter1 As String = "")
        Try
            If OpenQuery(tsqlQuery, parameter1, "") Then

                Dim rowCount As Integer = 0
                ' Execute the reader and iterate through the data
                While reader.Read
                    rowCount += 1
                    Dim lvi As New ListViewItem
                    lvi.Text = rowCount.ToString
                    Dim i As Integer
                    For i = 0 To numColumns - 1 Step 1
                        If reader(i) Is DBNull.Value Then
                            lvi.SubItems.Add("")
                        Else
                            Dim s As String = (reader(i).ToString)
                            If s.Length > 6 Then
                                If s.Substring(0, 6) = "[RED]:" Then
                                    lvi.SubItems.Add(s.Substring(6))
                                    lvi.UseItemStyleForSubItems = False
                                    lvi.SubItems(lvi.SubItems.Count - 1).BackColor = Color.IndianRed
                                ElseIf s.Length > 8 Then
                                    If s.Substring(0, 9) = "[YELLOW]:" Then
                                        lvi.SubItems.Add(s.Substring(9))
                                        lvi.UseItemStyleForSubItems = False
                                        lvi.SubItems(lvi.SubItems.Count - 1).BackColor = Color.Yellow
                                    ElseIf s.Substring(0, 8) = "[GREEN]:" Then
                                        lvi.SubItems.Add(s.Substring(8))
                                        lvi.UseItemStyleForSubItems = False
                                        lvi.SubItems(lvi.SubItems.Count - 1).BackColor = Color.LightGreen
                                    Else
                                        lvi.SubItems.Add(s)
                                    End If
                                Else
                                    lvi.SubItems.Add(s)
                                End If
                            Else
                                lvi.SubItems.Add(s)
                            End If
                        End If
                    Next
                    lv.Items.Add(lvi)
                    If chartNumColumn > 0 Then
                        ' The value cell has its colour prefixes removed before CDec, so
                        ' "[YELLOW]:12.5" gives 12.5 and a NULL gives 0. Text that is not numeric
                        ' makes CDec throw, which the outer Catch reports.
                        Dim pointValue As Decimal = If(reader.IsDBNull(chartNumColumn), 0D, CDec(reader(chartNumColumn).ToString().Replace("[RED]:", "").Replace("[YELLOW]:", "").Replace("[GREEN]:", "")))
                        ' A zero becomes 0.00001 so that a zero row still gets a non-zero point on
                        ' the chart.
                        If pointValue = 0 Then
                            pointValue = 0.00001D
                        End If
                        ' The label combines the row number with the label column, for example
                        ' "Row 3 - tempdb".
                        pieChart.setChartPoint(pointValue, reader(chartToolTipColumn).ToString(), "Row " & rowCount.ToString & " - " & reader(chartLabelColumn).ToString())
                    End If
                End While
                ' When noneFoundMessage is empty, pageName must have been set, because the default
                ' message is built from it.
                If rowCount = 0 Then
                    If noneFoundMessage.Length = 0 Then
                        noneFoundMessage = "There are no " & pageName.ToLower & " for this database."
                    End If
                    showNoneFoundMessage(noneFoundMessage, "")
                Else
                    ' The chart goes onto the main form only when a chart column was given. The
                    ' title comes from pageTitle if it is set, else from pageName plus the
                    ' database name, else from pageName alone.
                    mainForm.removeAllListViewsAndCharts()
                    If chartNumColumn > 0 Then
                        mainForm.ControlsAddGenericChart(pieChart, 0)
                    End If
                    Dim title As String = ""
                    If pageTitle.Length > 0 Then
                        title = pageTitle
                    Else
                        If database.getDatabaseName.Length > 0 Then
                            title = pageName & " for " & database.getDatabaseName
                        Else
                            title = pageName
                        End If
                    End If
                    mainForm.hideAllPanelsShowOneListView(lv, title)

                End If
                CloseQuery()
            End If
        Catch ex As Exception
            HandleException(ex, "")
            ' Closes the reader even when a row or the chart fails partway through.
            CloseQuery()
        End Try
    End Sub

End Class
''' <summary>
''' Shows an optional grid query and a required heat map query one after the other, sharing
''' parameter1 and parameter2.
''' </summary>
Public Class HeatMapWithGrid
    Inherits ReportBaseClass

    Protected lv As New EnhancedListView
    Protected heatMap As New WeeklyHeatMap
    Private pageName As String
    Private pageTitle As String = ""
    Private tsqlQuery As String = ""
    ''' <summary>
    ''' An empty tsqlQuery skips the grid step; the heat map query always runs.
    ''' </summary>
    Private tsqlHeatMapQuery As String = ""

    Protected Sub setPageName(ByVal name As String)
        pageName = name
    End Sub

    Protected Sub setPageTitle(ByVal title As String)
        pageTitle = title
    End Sub

    Protected Sub setQuery(ByVal tsql As String)
        tsqlQuery = tsql
    End Sub

    Protected Sub setHeatMapQuery(ByVal tsql As String)
        tsqlHeatMapQuery = tsql
    End Sub

    ''' <summary>
    ''' Passes the flag straight through to the heat map.
    ''' </summary>
    Public Sub setHidePercentNumber(bSetTo As Boolean)
        heatMap.setHidePercentNumber(bSetTo)
    End Sub

    ''' <summary>
    ''' The grid rows get no colour-prefix handling. The grid reader is closed and cleared before
    ''' the heat map query reopens reader, and the return value of OpenQuery is not checked in
    ''' either step.
    ''' </summary>
    Protected Sub showHeatMapGrid(ByVal numColumns As String, ByVal noneFoundMessage As String,
                                  Optional ByVal parameter1 As String = "",
                                  Optional ByVal parameter2 As String = "",
                                  Optional ByVal addToolbar As Boolean = False,
                                  Optional ByVal reader4HasOptionalText As Boolean = False)
        Try

            Dim rowCount As Integer = 0
            If tsqlQuery.Length > 0 Then
                OpenQuery(tsqlQuery, parameter1, parameter2)
                ' Execute the reader and iterate through the data
                While reader.Read

                    rowCount += 1
                    Dim lvi As New ListViewItem
                    lvi.Text = rowCount.ToString
                    Dim i As Integer
                    For i = 0 To numColumns - 1 Step 1
                        If reader(i) Is DBNull.Value Then
                            lvi.SubItems.Add("")
                        Else
                            lvi.SubItems.Add(reader(i))
                        End If
                    Next
                    lv.Items.Add(lvi)
                End While
                reader.Close()
                reader = Nothing
            End If

            ' Now process the heat map data collection section
            OpenQuery(tsqlHeatMapQuery, parameter1, parameter2)
            ' rowCount is reset, so the none-found decision depends only on heat map rows.
            rowCount = 0
            While reader.Read
                rowCount += 1
                Dim additionalInfo As String = ""
                If reader4HasOptionalText = True Then additionalInfo = reader(4).ToString
                ' Each heat map row must supply two text columns, an integer in column 2 that CInt
                ' can convert, and text in column 3. Column 4 is read only when
                ' reader4HasOptionalText is True.
                heatMap.setChartPoint(reader(0).ToString, reader(1).ToString, CInt(reader(2)), reader(3).ToString, additionalInfo)
            End While


            If rowCount = 0 Then
                If noneFoundMessage.Length = 0 Then
                    noneFoundMessage = "There are no " & pageName.ToLower & " for this database."
                End If
                showNoneFoundMessage(noneFoundMessage, "")
            Else
                mainForm.ControlsAddGenericChart(heatMap, 0)
                Dim title As String = ""
                If pageTitle.Length > 0 Then
                    title = pageTitle
                Else
                    If database.getDatabaseName.Length > 0 Then
                        title = pageName & " for " & database.getDatabaseName
                    Else
                        title = pageName
                    End If
                End If
                mainForm.hideAllPanelsShowTitle(title)

            End If
            CloseQuery()
            ' The toolbar panel is added after the query closes, recorded as the current button
            ' bar, and the panel size is then recomputed.
            If addToolbar Then
                mainForm.Controls.Add(toolbarPanel)
                mainForm.m_currentButtonbar = toolbarPanel
                mainForm.setCurrentPanelSize()
            End If
        Catch ex As Exception
            HandleException(ex, "")
            CloseQuery()
        End Try
    End Sub

End Class
''' <summary>
''' Shows query results in a single list view with no chart.
''' </summary>
Public Class NoChartReport
    Inherits ReportBaseClass

    Protected lv As New EnhancedListView
    Private pageName As String
    Private pageTitle As String = ""
    Private tsqlQuery As String

    Protected Sub setPageName(ByVal name As String)
        pageName = name
    End Sub

    Protected Sub setPageTitle(ByVal title As String)
        pageTitle = title
    End Sub

    Protected Sub setQuery(ByVal tsql As String)
        tsqlQuery = tsql
    End Sub

    ''' <summary>
    ''' Each stage has its own Try, so a failure is reported with its section label and the later
    ''' stages still run. Rows read before a failure stay in the list, and CloseQuery still runs. If
    ''' OpenQuery returns False, none of the stages run.
    ''' </summary>
    Protected Sub showNoChartPanelWithParamsForDatabase(ByVal numColumns As String, ByVal noneFoundMessage As String,
                                                        Optional ByVal parameter1 As String = "",
                                                        Optional ByVal addToolbar As Boolean = False)
        Try
            If OpenQuery(tsqlQuery, parameter1, "") Then

                Dim rowCount As Integer = 0
                ' Execute the reader and iterate through the data
                Try
                    While reader.Read

                        rowCount += 1
                        Dim lvi As New ListViewItem
                        lvi.Text = rowCount.ToString
                        Dim i As Integer
                        For i = 0 To numColumns - 1 Step 1
                            If reader(i) Is DBNull.Value Then
                                lvi.SubItems.Add("")
                            Else
                                Dim s As String = (reader(i).ToString)
                                If s.Length > 6 Then
                                    If s.Substring(0, 6) = "[RED]:" Then
                                        lvi.SubItems.Add(s.Substring(6))
                                        lvi.UseItemStyleForSubItems = False
                                        lvi.SubItems(lvi.SubItems.Count - 1).BackColor = Color.IndianRed
                                    ElseIf s.Length > 8 Then
                                        If s.Substring(0, 9) = "[YELLOW]:" Then
                                            lvi.SubItems.Add(s.Substring(9))
                                            lvi.UseItemStyleForSubItems = False
                                            lvi.SubItems(lvi.SubItems.Count - 1).BackColor = Color.Yellow
                                        ElseIf s.Substring(0, 8) = "[GREEN]:" Then
                                            lvi.SubItems.Add(s.Substring(8))
                                            lvi.UseItemStyleForSubItems = False
                                            lvi.SubItems(lvi.SubItems.Count - 1).BackColor = Color.LightGreen
                                        Else
                                            lvi.SubItems.Add(s)
                                        End If
                                    Else
                                        lvi.SubItems.Add(s)
                                    End If
                                Else
                                    lvi.SubItems.Add(s)
                                End If
                            End If
                        Next
                        lv.Items.Add(lvi)
                    End While
                Catch ex As Exception
                    HandleException(ex, "showNoChartPanelWithParamsForDatabase section 1")
                End Try


                Dim title As String = ""
                Try
                    If pageTitle.Length > 0 Then
                        title = pageTitle
                    Else
                        If database.getDatabaseName.Length > 0 Then
                            title = pageName & " for " & database.getDatabaseName
                        Else
                            title = pageName
                        End If
                    End If
                Catch ex As Exception
                    HandleException(ex, "showNoChartPanelWithParamsForDatabase section 2")
                End Try

                Try
                    ' With no rows, the title panel is still shown before the none-found message.
                    If rowCount = 0 Then
                        mainForm.hideAllPanelsShowTitle(title)

                        If noneFoundMessage.Length = 0 Then
                            noneFoundMessage = "There are no " & pageName.ToLower & " for this database."
                        End If
                        showNoneFoundMessage(noneFoundMessage, "")
                    Else
                        mainForm.hideAllPanelsShowOneListView(lv, title)
                    End If

                Catch ex As Exception
                    HandleException(ex, "showNoChartPanelWithParamsForDatabase section 3")
                End Try

                Try
                    CloseQuery()
                    ' The toolbar is attached only after the query is closed. ErrorLog depends on
                    ' this, because it adds its button to toolbarPanel once this method returns.
                    If addToolbar Then
                        mainForm.Controls.Add(toolbarPanel)
                        mainForm.m_currentButtonbar = toolbarPanel
                        mainForm.setCurrentPanelSize()
                    End If
                Catch ex As Exception
                    HandleException(ex, "showNoChartPanelWithParamsForDatabase section 4")
                End Try
            End If
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub


End Class
''' <summary>
''' Lists the rows of msdb's suspect_pages table for the connected server.
''' </summary>
Public Class SuspectPagesReport
    Inherits AutomaticHorizontalBarListview

    ''' <summary>
    ''' The title is set once before the report is shown and replaced again at the end. The final
    ''' set sits in its own Try with an empty Catch, so any failure there is ignored.
    ''' </summary>
    Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            setPageTitle("Suspect Pages for " & database.getServerNameFromConnectString)
            SetInitialParams(mainFormIn, database, False)
            setupControls()
            ' The CASE turns event_type codes into numbered labels. Codes with no WHEN branch give
            ' a NULL EventName.
            Dim xComplexString As XElement = <code><![CDATA[
SELECT DB_NAME([database_id]), database_id,
	   CASE [event_type] 
		WHEN 1 THEN '1. 823 or 824 or Torn Page'
		WHEN 2 THEN '2. Bad Checksum'
		WHEN 3 THEN '3. Torn Page'
		WHEN 4 THEN '4. Restored'
		WHEN 5 THEN '5. Repaired (DBCC)'
		WHEN 7 THEN '7. Deallocated (DBCC) '
		END EventName, 
		[error_count], 
		[file_id], 
		[page_id], 
		[last_update_date]
  FROM [msdb]..[suspect_pages]
 ORDER BY [last_update_date] DESC;
]]></code>
            Dim query As String = xComplexString.Value
            setQuery(query)

            ' The 7 is the number of query columns. It matches the seven headers that follow Row.
            showStackedBarPanelWithParamsForDatabase(7, 3, 3, 2, "No Suspect Pages for " & database.getServerNameFromConnectString, "")
            If lv.Items.Count > 0 Then
                lv.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, 3, 7, -1, -1)
            End If
        Catch ex As Exception
            HandleException(ex, "")
        End Try
        Try
            setPageTitle("Suspect Pages for Database " & database.getServerNameFromConnectString)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Eight headers: the Row number plus one per column that the suspect pages query returns.
    ''' </summary>
    Private Sub setupControls()
        Try
            mainForm.removeAllListViewsAndCharts()

            lv.MakeColumnHeaders("Row", 50, HorizontalAlignment.Center,
                                     "Database", 200, HorizontalAlignment.Center,
                                     "DB ID", 60, HorizontalAlignment.Center,
                                     "Event", 100, HorizontalAlignment.Center,
                                     "Error Count", 70, HorizontalAlignment.Center,
                                     "File ID", 70, HorizontalAlignment.Center,
                                     "Page ID", 70, HorizontalAlignment.Center,
                                     "Last Updated", 200, HorizontalAlignment.Center)
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

End Class
#End Region
