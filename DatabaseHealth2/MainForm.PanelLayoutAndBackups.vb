' Lays out the main form's regions and manages the changing content shown beside the navigation
' tree: charts, list views, control panels, status labels and the backup history view.
' setCurrentPanelSize places the regions from the top down using a running vertical offset, and it
' reads the shared fields that the Controls helpers set, such as m_currentChart,
' m_currentListView, m_currentPanel and m_customChartHeight. Content is swapped by clearing it
' with removeAllListViewsAndCharts and then adding new content through ControlsAddChart or
' ControlsAddGenericChart. Status text uses labels named noneFoundMessage1 to 3 so the clearing
' routines can find them. showBackupPanel fills a list and a size chart from a backup query, and
' it wires the filter combo box so that later selections re-query into the same views.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Data.SqlClient

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region "Member variables"



#End Region



#Region "Controls"
    ''' <summary>
    ''' Recomputes the bounds of the tree, the help text, the title, the progress bar, the toolbars,
    ''' the current panel, the chart, the scroll bar, the list view and the debug box from the
    ''' current client size. topOffset moves down as each stacked region is placed, so the order of
    ''' the blocks below decides the vertical stacking.
    ''' </summary>
    Public Sub setCurrentPanelSize()

        ' A form of 200 pixels or less in either direction is treated as not yet shown, and the
        ' method then leaves everything as it is.
        If Me.Width > 200 And Me.Height > 200 Then  'dont try to size screen upon startup

            Dim buttonBarHeight As Integer
            Dim topOffset As Integer
            Dim scrollBarSize As Integer
            Dim moreInfoWidth As Integer
            Dim barHeight As Integer
            buttonBarHeight = 0


            topOffset = TOP_OFFSET


            ' The 2 extra pixels add a small margin to the system scroll bar height. For example,
            ' a system height of 17 gives a scrollBarSize of 19.
            scrollBarSize = SystemInformation.HorizontalScrollBarHeight + 2
            Tree.Top = MenuStrip1.Height + 5
            ' The tree fills the left column from just under the menu down to the top of the help
            ' window area.
            Tree.Size = New Drawing.Size(m_treeWidth - 4, Me.ClientSize.Height - (MenuStrip1.Height + 5) - HELP_WINDOW_HEIGHT)

            SizerPanel.Top = MenuStrip1.Height + 5
            SizerPanel.Size = New Drawing.Size(m_treeWidth, Me.ClientSize.Height - (MenuStrip1.Height + 5))

            HelpText.Size = New Drawing.Size(m_treeWidth - 4, 88)
            ' The help text sits directly under the tree, one pixel below the tree's bottom edge.
            HelpText.Location = New Point(0, Me.ClientSize.Height - (MenuStrip1.Height + 5) - HELP_WINDOW_HEIGHT + 1)



            PictureBox1.Top = MenuStrip1.Height
            PictureBox1.Left = Me.ClientSize.Width - PictureBox1.Width

            BackButton.Top = MenuStrip1.Height
            ' BackButton sits immediately to the left of PictureBox1, and both are pinned to the
            ' right edge under the menu.
            BackButton.Left = Me.ClientSize.Width - PictureBox1.Width - BackButton.Width


            'The current panel takes up everything but the top of the form
            topOffset += m_extraTopSpace + 5


            ' The more-info box is always sized as a 300-pixel strip down the right side. The
            ' other regions give up that width only when the box is visible.
            MoreInfoPictureBox.Size = New Drawing.Size(300, (Me.ClientSize.Height - topOffset))
            MoreInfoPictureBox.Location = New Point(Me.ClientSize.Width - 300, topOffset)

            moreInfoWidth = 0
            If MoreInfoPictureBox.Visible Then
                moreInfoWidth = 300
            End If

            'leave room at top for page title, and progress bar.
            GenericPageTitle.Top = MenuStrip1.Height + 5
            GenericPageTitle.Left = SizerPanel.Width + 5
            If GenericPageTitle.Visible = True Then
                ' When the title is shown, the progress bar starts 5 pixels to its right.
                ' Otherwise it takes the title's position.
                GenericProgressBar.Location = New Point(GenericPageTitle.Left + GenericPageTitle.Width + 5, GenericPageTitle.Top - 1)
            Else
                GenericProgressBar.Location = New Point(GenericPageTitle.Left, GenericPageTitle.Top)
            End If
            ' The progress bar stretches to the right edge, less 2 pixels and the width of
            ' PictureBox1, so it never runs under the logo.
            GenericProgressBar.Size = New Drawing.Size(Me.ClientSize.Width - GenericProgressBar.Left - 2 - PictureBox1.Width, GenericPageTitle.Height + 2)


            ' The default chart height is half the client height, with a floor of 400. For
            ' example, a client height of 700 gives 350, which is raised to 400.
            barHeight = CInt(Me.ClientSize.Height / 2)
            If barHeight < 400 Then barHeight = 400


            If m_miniToolbarPanel IsNot Nothing Then

                m_miniToolbarPanel.Location = New Point(m_treeWidth, topOffset + 5)
                m_miniToolbarPanel.Size = New Drawing.Size(Me.ClientSize.Width - m_treeWidth - 6, 25)
                ' The mini toolbar is placed 5 pixels down and is 25 pixels tall, so it uses 30
                ' pixels of vertical space.
                topOffset += 30
            End If

            If m_toolbarPanel IsNot Nothing Then
                m_toolbarPanel.Location = New Point(m_treeWidth, topOffset)
                m_toolbarPanel.Size = New Drawing.Size(Me.ClientSize.Width - m_treeWidth - 6, 60)
                topOffset += 60
            End If


            If m_currentPanel IsNot Nothing Then
                m_currentPanel.Visible = True
                ' The current panel fills the whole area right of the tree, from the running
                ' offset to the bottom.
                m_currentPanel.Location = New Point(m_treeWidth, topOffset)
                m_currentPanel.Size = New Drawing.Size(Me.ClientSize.Width - m_treeWidth - moreInfoWidth, Me.ClientSize.Height - topOffset)


                ' Child panels other than SizerPanel are widened and moved to x = 10, and they
                ' keep their own top and height. The two known full-page controls are stretched
                ' over the whole panel through their form fields.
                For Each c As Object In m_currentPanel.Controls
                    If TypeOf c Is Panel Then
                        Dim p As Panel
                        p = CType(c, Panel)
                        If p.Name <> "SizerPanel" Then
                            p.Location = New Point(10, p.Top)
                            p.Size = New Drawing.Size(Me.ClientSize.Width - m_treeWidth - 30, p.Height)
                        End If
                    ElseIf TypeOf c Is TechDebtOverviewControl Then
                        If m_techDebtOverviewControl IsNot Nothing Then
                            m_techDebtOverviewControl.Location = New Point(0, 0)
                            m_techDebtOverviewControl.Size = New Drawing.Size(m_currentPanel.Width, m_currentPanel.Height)
                        End If
                    ElseIf TypeOf c Is HistoricReportingControl Then
                        If historicReportingControl IsNot Nothing Then
                            historicReportingControl.Location = New Point(0, 0)
                            historicReportingControl.Size = New Drawing.Size(m_currentPanel.Width, m_currentPanel.Height)
                        End If
                    End If
                Next
            End If

            ' The button bar does not advance topOffset. Later regions instead add buttonBarHeight
            ' to their own top, so it stays 0 when no button bar exists.
            If m_currentButtonbar IsNot Nothing Then
                buttonBarHeight = 26
                m_currentButtonbar.Location = New Point(m_treeWidth, topOffset)
                m_currentButtonbar.Size = New Drawing.Size(Me.ClientSize.Width - m_treeWidth, buttonBarHeight)
            End If

            If m_currentChart IsNot Nothing Then
                ' With no list view below it, the chart takes all remaining height under the
                ' button bar.
                If m_currentListView Is Nothing Then
                    barHeight = Me.ClientSize.Height - topOffset - buttonBarHeight
                End If


                ' A custom height from ControlsAddChart or ControlsAddGenericChart overrides both
                ' the default height and the fill height.
                If m_customChartHeight > 0 Then
                    barHeight = m_customChartHeight

                End If

                ' When the scroll bar is shown, its height is taken out of the chart height so the
                ' chart and the bar together fit the same space.
                If m_scrollBar.Visible Then
                    barHeight -= scrollBarSize
                End If
                m_currentChart.Location = New Point(m_treeWidth + 4, topOffset + buttonBarHeight)
                ' The chart is inset 4 pixels from the tree, and it is made 3 pixels shorter than
                ' barHeight.
                m_currentChart.Size = New Drawing.Size(Me.ClientSize.Width - m_treeWidth - moreInfoWidth - 6, barHeight - 3)


                ' Worked example: topOffset 100, barHeight 400 and a visible scroll bar of 19 give
                ' a chart height of 381. topOffset then becomes 481, the bar is placed at 478, and
                ' the offset ends at 497 and then 500 after the final 3.
                If m_currentChart.Visible = True Then
                    topOffset += barHeight
                End If

                ' The scroll bar is pulled up 3 pixels to sit right under the chart, and those
                ' pixels are added back afterwards when the chart is visible.
                If m_scrollBar.Visible Then
                    topOffset -= 3
                    m_scrollBar.Location = New Point(m_treeWidth + 3, topOffset)
                    m_scrollBar.Size = New Drawing.Size(Me.ClientSize.Width - m_treeWidth - 6, scrollBarSize)
                    topOffset += scrollBarSize
                End If
                If m_currentChart.Visible = True Then
                    topOffset += 3
                End If

            End If


            If m_currentListView IsNot Nothing Then
                m_currentListView.Visible = True
                ' The list view fills whatever height is left below the chart, the scroll bar and
                ' the button bar, minus the more-info width.
                m_currentListView.Size = New Drawing.Size(Me.ClientSize.Width - m_treeWidth - moreInfoWidth, Me.ClientSize.Height - topOffset - buttonBarHeight)
                m_currentListView.Location = New Point(m_treeWidth, topOffset + buttonBarHeight)
            End If


            ' The debug text box always receives the same bounds as the list view area, whether or
            ' not a list view exists.
            DebugTextBox.Size = New Drawing.Size(Me.ClientSize.Width - m_treeWidth - moreInfoWidth, Me.ClientSize.Height - topOffset - buttonBarHeight)
            DebugTextBox.Location = New Point(m_treeWidth, topOffset + buttonBarHeight)


        End If
    End Sub

    Public Sub startProgressBar()
        GenericProgressBar.Visible = True
        ' The value starts at 1 rather than 0, so the bar shows a sliver as soon as it appears.
        GenericProgressBar.Value = 1

    End Sub

    Public Sub FinishProgressBar()
        ' The bar is set to full before it is hidden, so any later display that does not call
        ' startProgressBar first would show it as complete.
        GenericProgressBar.Value = 100
        GenericProgressBar.Visible = False
    End Sub

    ''' <summary>
    ''' Removes the status labels that showPleaseWait, showNotConnected and the none-found messages
    ''' add. The labels are matched by name, not by reference.
    ''' </summary>
    Public Sub removeNoneFoundMessage()
        ' the logic of this is kinda wacko, why we only remove one at a time is a mystery.

        For Each c As Object In MyBase.Controls
            If TypeOf c Is Label Then
                Dim l As Label
                l = CType(c, Label)
                If l.Name = "noneFoundMessage1" Then
                    MyBase.Controls.Remove(c)
                End If
                If l.Name = "noneFoundMessage2" Then
                    MyBase.Controls.Remove(c)
                End If
                If l.Name = "noneFoundMessage3" Then
                    MyBase.Controls.Remove(c)
                End If
            End If
        Next

        ' The same name-based scan runs a second time over the form's controls.
        For Each c As Object In MyBase.Controls
            If TypeOf c Is Label Then
                Dim l As Label
                l = CType(c, Label)
                If l.Name = "noneFoundMessage1" Then
                    MyBase.Controls.Remove(c)
                End If
                If l.Name = "noneFoundMessage2" Then
                    MyBase.Controls.Remove(c)
                End If
                If l.Name = "noneFoundMessage3" Then
                    MyBase.Controls.Remove(c)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Delegates to ReportBaseClass, giving it this form and a Database built from the current data
    ''' source and database name, so that class can place its message on this form.
    ''' </summary>
    Public Sub showNoneFoundMessage(ByVal message As String, Optional ByVal details As String = "")
        Dim r As New ReportBaseClass
        r.SetInitialParams(Me, New Database(m_datasourceString, m_databaseName), False)
        r.showNoneFoundMessage(message, details)
    End Sub

    ''' <summary>
    ''' Puts any chart-like control on the form as the single current chart. The previous current
    ''' chart is removed first, and customChartHeight is stored for setCurrentPanelSize, where 0
    ''' means use the default height.
    ''' </summary>
    Public Sub ControlsAddGenericChart(ByVal c As Object, Optional ByVal customChartHeight As Integer = 0)

        If Not m_currentChart Is Nothing Then
            ' delete this before we push another chart on the screen
            Me.Controls.Remove(m_currentChart)
            m_currentChart = Nothing
        End If

        ' The height is stored even when it is 0, so a smaller or default chart does not inherit
        ' an earlier custom height.
        m_customChartHeight = customChartHeight
        Me.Controls.Add(c)
        m_currentChart = c
    End Sub


    ''' <summary>
    ''' Same replacement rule as ControlsAddGenericChart, for a charting control. A non-empty title
    ''' is added as a bold 14-point heading.
    ''' </summary>
    Public Sub ControlsAddChart(ByVal c As System.Windows.Forms.DataVisualization.Charting.Chart, Optional ByVal title As String = "", Optional ByVal customChartHeight As Integer = 0)
        ' characteristics for the chart here. 

        If Not m_currentChart Is Nothing Then
            ' delete this before we push another chart on the screen
            Me.Controls.Remove(m_currentChart)
            m_currentChart = Nothing
        End If

        m_customChartHeight = customChartHeight
        ' An empty title adds no Title object. showBackupPanel later changes Titles(0), so its
        ' chart is always added here with a title.
        If title.Length > 0 Then

            c.Titles.Add("Main Title")
            c.Titles(0).Text = title
            c.Titles(0).Font = New Drawing.Font("Microsoft Sans Serif", 14, Drawing.FontStyle.Bold)

        End If

        Me.Controls.Add(c)
        m_currentChart = c
    End Sub


    ''' <summary>
    ''' Clears all transient content from the form: the current chart, every list view, chart, pie
    ''' chart and stacked bar chart, every panel except SizerPanel, and the status labels. It then
    ''' resets the current chart and list references and m_extraTopSpace, which setCurrentPanelSize
    ''' reads.
    ''' </summary>
    Public Sub removeAllListViewsAndCharts()

        Try

            If Not m_currentChart Is Nothing Then
                ' delete this before we push another chart on the screen
                Me.Controls.Remove(m_currentChart)
                m_currentChart = Nothing
            End If


            ' Each control type is removed in its own pass over the form's controls.
            For Each c As Object In MyBase.Controls
                If TypeOf c Is EnhancedListView Then
                    Me.Controls.Remove(c)
                End If
            Next


            For Each c As Object In MyBase.Controls
                If TypeOf c Is System.Windows.Forms.DataVisualization.Charting.Chart Then
                    Me.Controls.Remove(c)
                End If
            Next

            For Each c As Object In MyBase.Controls
                If TypeOf c Is PieChart Then
                    Me.Controls.Remove(c)
                End If
            Next

            For Each c As Object In MyBase.Controls
                If TypeOf c Is StackedBarChart Then
                    Me.Controls.Remove(c)
                End If
            Next

#Region "remove control panels that control charts"
            For Each c As Object In MyBase.Controls
                If TypeOf c Is Panel Then
                    Dim p As Panel
                    p = CType(c, Panel)
                    ' SizerPanel is kept because it is the tree's resize area. Every other panel
                    ' is treated as a chart control panel, and both its children and the panel
                    ' itself are disposed, not just removed.
                    If p.Name <> "SizerPanel" Then
                        ' don't blow away the normal panel area
                        For Each p2 As Control In p.Controls
                            p.Controls.Remove(p2)
                            p2.Dispose()
                        Next

                        Me.Controls.Remove(c)
                        c.Dispose()

                    End If
                End If
            Next


#End Region

            ' Three identical passes remove the labels named noneFoundMessage1 to 3.
            For Each c As Object In MyBase.Controls
                If TypeOf c Is Label Then
                    Dim l As Label
                    l = CType(c, Label)
                    If l.Name = "noneFoundMessage1" Then
                        MyBase.Controls.Remove(c)
                    End If
                    If l.Name = "noneFoundMessage2" Then
                        MyBase.Controls.Remove(c)
                    End If
                    If l.Name = "noneFoundMessage3" Then
                        MyBase.Controls.Remove(c)
                    End If

                End If
            Next

            For Each c As Object In MyBase.Controls
                If TypeOf c Is Label Then
                    Dim l As Label
                    l = CType(c, Label)
                    If l.Name = "noneFoundMessage1" Then
                        MyBase.Controls.Remove(c)
                    End If
                    If l.Name = "noneFoundMessage2" Then
                        MyBase.Controls.Remove(c)
                    End If
                    If l.Name = "noneFoundMessage3" Then
                        MyBase.Controls.Remove(c)
                    End If
                End If
            Next

            For Each c As Object In MyBase.Controls
                If TypeOf c Is Label Then
                    Dim l As Label
                    l = CType(c, Label)
                    If l.Name = "noneFoundMessage1" Then
                        MyBase.Controls.Remove(c)
                    End If
                    If l.Name = "noneFoundMessage2" Then
                        MyBase.Controls.Remove(c)
                    End If
                    If l.Name = "noneFoundMessage3" Then
                        MyBase.Controls.Remove(c)
                    End If
                End If
            Next
            ' These resets run only when no exception occurs earlier in the Try block.
            m_extraTopSpace = 0
            m_currentListView = Nothing
            m_currentChart = Nothing
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' Clears the content area and shows two green loading labels. Their noneFoundMessage names let
    ''' the next clear remove them.
    ''' </summary>
    Private Sub showPleaseWait(ByVal strText As String)
        Try


            removeAllListViewsAndCharts()
            Dim l As Label
            l = New Label()
            l.Size = New Drawing.Size(700, 30)
            l.Text = "Loading. Please Wait..."
            l.Font = New Drawing.Font(l.Font.Name, 16)
            l.ForeColor = Color.Green
            l.Name = "noneFoundMessage1"
            ' The labels are placed 20 pixels right of the tree, at fixed heights of 150 and 200.
            l.Location = New Point(m_treeWidth + 20, 150)
            Me.Controls.Add(l)

            l = New Label()
            l.Size = New Drawing.Size(700, 30)
            l.Text = "Loading " + strText + " may take a moment, please stand by."
            l.Font = New Drawing.Font(l.Font.Name, 12)
            l.ForeColor = Color.Green
            l.Name = "noneFoundMessage2"
            l.Location = New Point(m_treeWidth + 20, 200)
            Me.Controls.Add(l)

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' Clears the content area and shows one "Database Not Connected" label, using the same naming
    ''' rule so the label is removed by the next clear.
    ''' </summary>
    Private Sub showNotConnected(ByVal strText As String)

        Try

            removeAllListViewsAndCharts()
            Dim l As Label

            l = New Label()
            l.Size = New Drawing.Size(700, 30)
            l.Text = "Database Not Connected"
            l.Font = New Drawing.Font(l.Font.Name, 16)
            l.ForeColor = Color.Green
            l.Name = "noneFoundMessage1"
            l.Location = New Point(m_treeWidth + 20, 150)
            Me.Controls.Add(l)

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)

        End Try
    End Sub



#End Region
    ''' <summary>
    ''' Shows the backup history of the current database as a list and a size-over-time line chart.
    ''' An empty filter builds the view from scratch. A named filter refills the existing list and
    ''' chart in place.
    ''' </summary>
    Private Sub showBackupPanel(Optional ByVal filter As String = "")

        Dim q As New Query
        ' The filter is stored on the form before the query runs, so other code can read the last
        ' requested filter.
        m_lastBackupFilter = filter
        Dim c As System.Windows.Forms.DataVisualization.Charting.Chart
        Dim L As EnhancedListView


        ' The view is rebuilt when no filter is given or when the backup list is no longer on the
        ' form. Otherwise the existing list and the chart named Chart1 are looked up and reused.
        If filter.Length = 0 Or Me.Controls("BackupListView") Is Nothing Then
            c = New System.Windows.Forms.DataVisualization.Charting.Chart
            configureLineChart(c, "Date", "Size", True)


            L = New EnhancedListView
            L.Name = "BackupListView"
            ' Nine columns are created. BackupListView_DoubleClick reads the Backup Type column
            ' (index 6) and the File Name column (index 8) from the selected row.
            L.MakeColumnHeaders("Start Time", 120, HorizontalAlignment.Center, _
                                "End Time", 120, HorizontalAlignment.Center, _
                                "Duration", 55, HorizontalAlignment.Center, _
                                "Backup Size", 90, HorizontalAlignment.Center, _
                                "Compressed", 90, HorizontalAlignment.Center, _
                                "Ratio", 50, HorizontalAlignment.Center, _
                                "Backup Type", 100, HorizontalAlignment.Center, _
                                "Description", 250, HorizontalAlignment.Left, _
                                "File Name", 250, HorizontalAlignment.Left)
        Else
            L = CType(Me.Controls("BackupListView"), EnhancedListView)
            c = CType(Me.Controls("Chart1"), System.Windows.Forms.DataVisualization.Charting.Chart)
        End If


        If L IsNot Nothing Then
            ' Only the first 1000 reader rows are kept for charting. Each slot holds the start
            ' time, the backup size and the compressed size as strings.
            Dim values(1000, 3) As String
            Dim iIndex As Integer
            Dim dMin As Double
            Dim dMax As Double
            Dim cmdBackup As SqlCommand
            Dim r As SqlDataReader
            Dim sqltxt As String
            iIndex = 0
            ' dMin starts far above any expected size, so the first row's size replaces it.
            dMin = 10000000000000000.0
            dMax = 0

            Dim iCount As Integer = 0
            Try
                checkSharedConnection()
                Dim d As New Database(m_datasourceString, m_databaseName)
                ' The query text is taken from resources, with a separate version for SQL Server
                ' 2005 and older.
                If d.IsSqlServer2005orOlder() Then
                    sqltxt = My.Resources.tsqlBackupsForDB2005
                Else
                    sqltxt = My.Resources.tsqlBackupsForDB
                End If
                cmdBackup = New SqlCommand(sqltxt, m_sharedConnection)
                q.setQueryParamVarchar(cmdBackup, "@dbName", m_databaseName)
                cmdBackup.Parameters.Add("@type", SqlDbType.VarChar)
                Select Case filter
                    Case "Differential"
                        cmdBackup.Parameters("@type").Value = "I"
                    Case "Full"
                        cmdBackup.Parameters("@type").Value = "D"
                    Case "Log"
                        cmdBackup.Parameters("@type").Value = "L"
                    Case Else
                        cmdBackup.Parameters("@type").Value = "All"
                End Select
                ' The list is cleared before the reader is opened, so a query failure leaves it
                ' empty.
                L.Items.Clear()
                r = q.WrapExecuteReader(cmdBackup, 90)
                While r.Read
                    iCount += 1
                    ' Reader columns are reordered for display: 0 to 6 fill the first seven
                    ' columns, column 9 fills Description and column 7 fills File Name. Durations
                    ' and byte counts are formatted for reading, and the ratio gets one decimal
                    ' place and a percent sign.
                    L.AddRow(9, CStr(r(0)), CStr(r(1)), DatabaseHealthComponents.NumberFormatter.SecondsAsShortPreciseString(CLng(r(2))), DatabaseHealthComponents.NumberFormatter.BytesAsString(CLng(r(3))), DatabaseHealthComponents.NumberFormatter.BytesAsString(CLng(r(4))), Format((r(5)), "0.0") + "%", CStr(r(6)), CStr(r(9)), CStr(r(7)), "", "", "", "")

                    If iIndex < 1000 Then
                        values(iIndex, 0) = r(0).ToString
                        values(iIndex, 1) = r(3).ToString
                        values(iIndex, 2) = r(4).ToString
                        iIndex += 1
                        ' Only the backup size (column 3) sets the minimum and maximum. The
                        ' compressed size is stored but not charted.
                        If r(3) > dMax Then dMax = CDbl(r(3))
                        If r(3) < dMin Then dMin = CDbl(r(3))
                    End If
                End While
                r.Close()

            Catch ex As Exception
                DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
                ' After a logged error the method returns with the chart untouched and the list
                ' left as it was cleared.
                Exit Sub
            End Try
            ' Series with fewer than 40 points are drawn with a thicker line so they stay visible.
            If iCount < 40 Then
                c.Series("Series1").BorderWidth = 2
            End If


            c.Series("Series1").Points.Clear()
            ' With no rows, all content is removed and a message names the filter. For example,
            ' "Full" gives "There are no Full backups for this database."
            If iCount = 0 Then

                ' if we are here it's because this is a totally NEW database with no backup at all. 
                removeAllListViewsAndCharts()

                Dim f As String
                f = ""
                If filter.Length > 0 Then
                    f = filter + " "
                End If

                showNoneFoundMessage("There are no " + f + "backups for this database.")
            Else

                Dim units As String = "Bytes"
                Dim unitsize As Double = 1

                ' The unit is chosen from the smallest backup so that every point is at least 1 in
                ' that unit. For example, a minimum of 5,000,000 bytes passes the KB and MB tests
                ' but not GB, so sizes are divided by 1,048,576 and 5,000,000 plots as about 4.77
                ' MB.
                If dMin > (unitsize * 1024) Then
                    units = "KB"
                    unitsize *= 1024
                    If dMin > (unitsize * 1024) Then
                        units = "MB"
                        unitsize *= 1024
                        If dMin > (unitsize * 1024) Then
                            units = "GB"
                            unitsize *= 1024
                            If dMin > (unitsize * 1024) Then
                                units = "TB"
                                unitsize *= 1024
                            End If
                        End If
                    End If
                End If


                ' Points are added in the reverse of reader order, so the last row read becomes
                ' the first point on the chart.
                For i As Integer = iIndex - 1 To 0 Step -1
                    c.Series("Series1").Points.AddXY(values(i, 0), CDbl(values(i, 1)) / unitsize)
                Next

                ' The first build clears the form before adding the new chart and list, and it
                ' titles the chart "All", as in "All Backups Over Time in MB".
                If filter.Length = 0 Or Me.Controls("BackupListView") Is Nothing Then
                    removeAllListViewsAndCharts()
                    filter = "All"

                    AddHandler L.DoubleClick, AddressOf BackupListView_DoubleClick
                    ' The numbers are column indexes, and -1 ends each list. Columns 3, 4 and 7
                    ' are sized to their headers, and columns 0, 1, 6 and 8 are sized to their
                    ' content.
                    L.ResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize, 3, 4, 7, -1, -1)
                    L.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 0, 1, 6, 8, -1)


                    Me.ControlsAddChart(c, filter + " Backups Over Time in " + units)
                    hideAllPanelsShowOneListView(L, "Backups for " + m_databaseName)

                    ' The connections-panel handler is detached so that refilling the combo box
                    ' does not trigger it.
                    RemoveHandler Me.FilterComboBox.SelectedIndexChanged, AddressOf showConnectionsPanel_SelectedIndexChanged

                    Me.FilterComboBox.Items.Clear()
                    Me.FilterComboBox.Items.Add("All")
                    Me.FilterComboBox.Items.Add("Full")
                    Me.FilterComboBox.Items.Add("Differential")
                    Me.FilterComboBox.Items.Add("Log")
                    ' The first item is selected before the backup handler is attached, so this
                    ' selection does not start a second query.
                    Me.FilterComboBox.SelectedIndex = 0
                    Me.FilterComboBox.Visible = True
                    AddHandler Me.FilterComboBox.SelectedIndexChanged, AddressOf showBackupPanel_SelectedIndexChanged

                Else
                    ' On a filtered refresh only the title changes. It uses Titles(0), which
                    ' ControlsAddChart created on the first build.
                    c.Titles(0).Text = filter + " Backups Over Time in " + units
                End If

            End If


        End If

    End Sub

    ''' <summary>
    ''' Re-runs showBackupPanel with the selected combo text. Because that text is never empty, the
    ''' existing views are refreshed in place rather than rebuilt.
    ''' </summary>
    Private Sub showBackupPanel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            Dim cbo As ComboBox
            cbo = CType(sender, ComboBox)
            If cbo.SelectedItem IsNot Nothing Then
                Dim filter As String
                filter = cbo.SelectedItem.ToString
                If filter.Length > 0 Then
                    showBackupPanel(filter)
                End If
            End If

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)

        End Try
    End Sub

    Private Sub BackupListView_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Opens BackupAdvisor modally with the data source, the database name, and the File Name
        ' and Backup Type values of the first selected row of the current list view.
        My.Forms.BackupAdvisor.ShowDialog(m_datasourceString, m_databaseName, m_currentListView.SelectedItems(0).SubItems(8).Text, m_currentListView.SelectedItems(0).SubItems(6).Text)
    End Sub
End Class
