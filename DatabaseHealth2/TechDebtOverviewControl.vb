''' <summary>
''' Hosts a technical-debt scan of one SQL Server database and presents its results in three list
''' views: debt per object, debt per debt type, and every individual finding. Initialize must run
''' before Analyze, because it stores the connection strings and cost settings that the scan and
''' cost columns use. AnalyzeButton_Click counts the enabled queries, opens m_connection and starts
''' BackgroundWorker1, whose DoWork hands the work to a TechDebtBackground scanner. Each progress
''' report is folded into m_DebtList, m_topObjectDebtList and m_topTypeDebtList on the UI thread,
''' and the grids are redrawn from those lists. Single-object scans are driven by the TechDebt
''' settings AnalyzeSingleObject and LastAnalyzeSingleObject, which the completion and refresh
''' handlers hand back and forth.
''' </summary>
Public Class TechDebtOverviewControl
    Dim m_datasourceString As String = ""
    Dim m_databaseName As String = ""
    Dim m_xdc As New Xml.XmlDocument
    Dim m_totalItems As Integer = 0
    Dim m_currentItem As Integer = 0
    Dim m_score As Integer
    Dim m_lastUpdatedScore As Integer
    Dim m_connection As SqlClient.SqlConnection
    Dim m_lastDebtType As String
    Dim m_DebtList As New List(Of TechDebtResult)
    Dim m_topObjectDebtList As New List(Of TechDebtResult)
    Dim m_topTypeDebtList As New List(Of TechDebtResult)
    Dim m_lastReportDateTime As Date
    Dim m_iAveragePointsPerHour As Integer = 20
    Dim m_iAverageHourlyCost As Integer = 50
    Dim m_iobject_id_to_analyze As Integer = 0
    Dim m_currentDebtFilterType As String = Nothing
    Dim m_strLanguages As New stringLanguages
    ''' <summary>
    ''' Resets all results and reads the two cost settings: points converted per hour of work and
    ''' cost per hour. Every cost column divides by the points value and multiplies by the hourly
    ''' cost. The defaults are 20 and 50, so 40 points cost 100.
    ''' </summary>
    Public Sub Initialize(ByVal datasourceString As String, ByVal databaseName As String)
        m_datasourceString = datasourceString
        m_databaseName = databaseName
        m_xdc.LoadXml(My.Resources.xmlTechDebtList)
        m_score = 0
        m_lastDebtType = ""
        m_DebtList.Clear()
        m_topObjectDebtList.Clear()
        m_topTypeDebtList.Clear()
        ' Background color
        Me.BackColor = ColorHelper.getColors("horizontalpanelbackground")
        Dim settings As New MyXmlSettingsFile
        Dim strHelper As New StringHelper
        m_iAveragePointsPerHour = strHelper.NumbersOnlyAsInt32(settings.GetSectionValue("TechDebt", "AveragePointsPerHour", "20"))
        m_iAverageHourlyCost = strHelper.NumbersOnlyAsInt32(settings.GetSectionValue("TechDebt", "AverageHourlyCost", "50"))
        m_iobject_id_to_analyze = 0
    End Sub
    ''' <summary>
    ''' Hides the progress controls and shows a welcome page in the browser, tinted with the panel
    ''' colour. For example, a colour of R=240, G=240, B=240 is written as "#F0F0F0".
    ''' </summary>
    Private Sub TechDebtOverviewControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GenericProgressBar.Visible = False
        StopAnalyzing.Visible = False
        m_lastDebtType = ""
        m_score = 0
        CurrentLabel.Visible = False
        m_DebtList.Clear()
        m_topObjectDebtList.Clear()
        m_topTypeDebtList.Clear()
        WebBrowser1.Visible = True
        WebBrowser1.Navigate("about:blank")
        Dim c As System.Drawing.Color = ColorHelper.getColors("horizontalpanelbackground")
        Dim hexValue As String = String.Format("#{0:X2}{1:X2}{2:X2}", c.R, c.G, c.B)
        Dim htmlContent As String = "<html><head><style>body { background-color: " & hexValue & "; }</style></head><body>" & m_strLanguages.Load("htmlWelcomeToTechnicalDebt") & "</body></html>"
        ' A WebBrowser with no engine (Mono) has no Document: the welcome page then stays empty.
        If WebBrowser1.Document IsNot Nothing Then WebBrowser1.Document.Write(htmlContent)
    End Sub
    ''' <summary>
    ''' Adds one finding to ListView1 with the columns score, cost, name, message, URL and object
    ''' id. The double-click handler depends on this order: it reads the URL from index 4 and the id
    ''' from index 5.
    ''' </summary>
    Sub addListViewItem(ByVal score As Integer, ByVal name As String, ByVal debtMessage As String, ByVal url As String, ByVal obj_id As Integer)
        Dim l As New ListViewItem
        l.Text = score.ToString
        Dim cost As Int64 = score
        ' The division is floating-point and the result is rounded back into Int64. With the
        ' defaults, 3 points give 3*50/20 = 7.5, which is stored as 8.
        cost = (cost * m_iAverageHourlyCost) / m_iAveragePointsPerHour
        l.SubItems.Add(FormatCurrency(cost).ToString)
        l.SubItems.Add(name)
        l.SubItems.Add(debtMessage)
        l.SubItems.Add(url)
        l.SubItems.Add(obj_id.ToString)
        ListView1.Items.Add(l)
    End Sub
    ''' <summary>
    ''' Clears the labels and lists, counts the queries to be run, opens the connection, switches
    ''' the buttons to their running state and starts the background scan.
    ''' </summary>
    Private Sub AnalyzeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnalyzeButton.Click
        TotalScoreLabel.Text = "Total Score: "
        TotalDebtLabel.Text = "Total Debt: "
        WebBrowser1.Visible = False
        m_DebtList.Clear()
        m_topObjectDebtList.Clear()
        m_topTypeDebtList.Clear()
        Dim xdc As New Xml.XmlDocument
        xdc.LoadXml(My.Resources.xmlTechDebtList)
        Dim root As Xml.XmlElement = xdc.DocumentElement
        ' Count items to run
        m_totalItems = 0
        m_currentItem = 0
        ' Each paramQuery element is counted unless the setting "Debt" plus its id is set to
        ' something other than "On". The count becomes the denominator for the progress bar in
        ' ProgressChanged.
        Dim paramQueries As Xml.XmlNodeList = root.SelectNodes("/debt/paramQuery")
        For Each xmlparam As Xml.XmlNode In paramQueries
            Dim objSettings As New MyXmlSettingsFile
            If objSettings.GetSectionValue("TechDebt", "Debt" & xmlparam.Attributes("id").Value.ToString, "On") = "On" Then
                m_totalItems += 1
            End If
        Next
        ConnectDB()
        ListView1.Items.Clear()
        m_score = 0
        GenericProgressBar.Visible = True
        GenericProgressBar.Value = 0
        SizeGrids()
        AnalyzeButton.Visible = False
        AnalyzeObjectButton.Visible = False
        StopAnalyzing.Visible = True
        StartThread()
    End Sub
    ''' <summary>
    ''' Closes any earlier connection before opening a new one, so repeated Analyze or Refresh
    ''' clicks keep only one open. Pooling=false makes Close actually end the session, and the
    ''' database name is appended so the connection targets it whatever the datasource string holds.
    ''' </summary>
    Private Sub ConnectDB()
        If Not m_connection Is Nothing Then
            m_connection.Close()
            m_connection = Nothing
        End If
        m_connection = New SqlClient.SqlConnection(m_datasourceString & ";App=Database Health Reports;database=" & m_databaseName & ";Pooling=false;")
        m_connection.Open()
    End Sub
    ''' <summary>
    ''' Opens a connection for the object picker. If the picker leaves a nonzero AnalyzeSingleObject
    ''' setting, the analysis is run through AnalyzeButton_Click, which reconnects.
    ''' </summary>
    Private Sub AnalyzeObjectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnalyzeObjectButton.Click
        ConnectDB()
        Dim dlg As New TechDebtObjectPicker
        dlg.ShowDialog(m_connection)
        Dim objSettings As New MyXmlSettingsFile
        Dim strHelper As New StringHelper
        ' The setting is read back after the picker closes. Only a nonzero id starts a scan; a
        ' picker closed without a choice leaves it 0, and the connection is closed again.
        Dim iAnalyzeSingleObject As Int64 = strHelper.NumbersOnlyAsInt64(objSettings.GetSectionValue("TechDebt", "AnalyzeSingleObject", "0"))
        If Not iAnalyzeSingleObject = 0 Then
            AnalyzeButton_Click(sender, e)
        Else
            m_connection.Close()
        End If
    End Sub
    ''' <summary>
    ''' Runs on the UI thread once the scan ends, whether it finished, was cancelled or failed. It
    ''' draws all rows of the grids, restores the buttons and closes m_connection.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Dim objSettings As New MyXmlSettingsFile
        Dim strHelper As New StringHelper
        Dim iAnalyzeSingleObject As Int64 = strHelper.NumbersOnlyAsInt64(objSettings.GetSectionValue("TechDebt", "AnalyzeSingleObject", "0"))
        GenericProgressBar.Value = 100
        ' On error the label shows the error message, and the grids and buttons are still reset below.
        If e.Error Is Nothing Then
            If e.Cancelled Then
                CurrentLabel.Text = "Analysis cancelled."
            Else

                Dim analysisName As String = objSettings.GetSectionValue("TechDebt", "AnalyzeSingleObjectName", "")
                ' btnRefresh is offered only for a single-object scan that has a stored name. Its
                ' handler re-runs the object saved as LastAnalyzeSingleObject.
                If iAnalyzeSingleObject <> 0 And analysisName.Length > 0 Then
                    CurrentLabel.Text = "Analysis complete for " & analysisName & "."
                    btnRefresh.Visible = True
                Else
                    CurrentLabel.Text = "Analysis complete."
                End If

            End If
        Else
            CurrentLabel.Visible = True
            CurrentLabel.Text = "Analysis failed: " & e.Error.Message
            DebugMessages.Send(e.Error.Message)
        End If
        refreshGrids()
        AnalyzeButton.Visible = True
        AnalyzeObjectButton.Visible = True
        StopAnalyzing.Visible = False
        m_iobject_id_to_analyze = 0
        m_connection.Close()
        GenericProgressBar.Visible = False
        SizeGrids()
        ' Clear settings
        If iAnalyzeSingleObject <> 0 Then
            objSettings.setSectionValue("TechDebt", "LastAnalyzeSingleObject", iAnalyzeSingleObject.ToString)
            objSettings.setSectionValue("TechDebt", "AnalyzeSingleObject", "0")
            objSettings.Save()
        End If
    End Sub
    ''' <summary>
    ''' Receives each CurrentState report on the UI thread. It adds the report's score to the
    ''' running total and, for named findings, records the finding in three lists. If the control
    ''' has been disposed, it asks the worker to cancel and touches no controls.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Dim c As TechDebtBackground.CurrentState = e.UserState
        If Me.IsDisposed Then
            CType(sender, System.ComponentModel.BackgroundWorker).CancelAsync()
            Return
        End If
        m_score += c.score
        If c.debtName.Length > 0 Then
            Dim td As New TechDebtResult
            td.m_object_id = c.object_id
            td.m_object_type = c.object_type
            td.m_score = c.score
            td.m_debtName = c.debtName
            td.m_debtMessage = c.debtMessage
            td.m_debtUrl = c.debtUrl
            td.m_debtType = c.debtType
            ' A finding is stored only when its object id is positive and the running total
            ' m_score is positive at that point.
            If td.m_object_id > 0 And m_score > 0 Then
                m_DebtList.Add(td)
                Dim updated As Boolean = False
                ' Merges scores per object, keyed on object_id together with object_type. Two
                ' findings of 5 and 7 on the same object leave one entry worth 12, which keeps the
                ' debtName of the first finding.
                For Each details As TechDebtResult In m_topObjectDebtList
                    If details.m_object_id = c.object_id And details.m_object_type = c.object_type Then
                        updated = True
                        details.m_score += c.score
                        Exit For
                    End If
                Next
                If updated = False Then
                    Dim newDetails As New TechDebtResult
                    newDetails.m_object_id = c.object_id
                    newDetails.m_object_type = c.object_type
                    newDetails.m_debtName = c.debtName
                    newDetails.m_score = c.score
                    m_topObjectDebtList.Add(newDetails)
                End If

                updated = False
                ' Merges scores per debt type in the same way. This list feeds DebtTypeListView
                ' and, through its double-click, the filter.
                For Each details As TechDebtResult In m_topTypeDebtList
                    If details.m_debtType = c.debtType Then
                        updated = True
                        details.m_score += c.score
                        Exit For
                    End If
                Next
                If updated = False Then
                    Dim newDetails As New TechDebtResult
                    newDetails.m_debtType = c.debtType
                    newDetails.m_score = c.score
                    m_topTypeDebtList.Add(newDetails)
                End If

            End If
        End If
        ' Progress moves forward each time the reported debt type differs from the previous
        ' report. For example, the third change out of 12 counted queries sets the bar to 3*100/12
        ' = 25. Setting m_lastUpdatedScore to -10000 makes the score condition below true for the
        ' new type.
        If m_lastDebtType <> c.debtType Then
            m_lastDebtType = c.debtType
            CurrentLabel.Visible = True
            CurrentLabel.Text = "Analyzing: " & c.debtType
            m_currentItem += 1
            GenericProgressBar.Value = (m_currentItem * 100) / m_totalItems
            m_lastUpdatedScore = -10000
        End If

        ' Grid redraws are throttled. One happens only when the total has risen by more than 1000
        ' since the last redraw and at least 4 seconds have passed; it is then capped at 400 rows.
        ' The total labels are updated on every report.
        If m_score > m_lastUpdatedScore + 1000 And Now > (m_lastReportDateTime.AddMilliseconds(4000)) Then
            m_lastReportDateTime = Now
            m_lastUpdatedScore = m_score
            refreshGrids(400)
        End If
        TotalScoreLabel.Text = "Total Score: " & m_score.ToString
        Dim cost As Int64 = m_score
        cost = (cost * m_iAverageHourlyCost) / m_iAveragePointsPerHour
        TotalDebtLabel.Text = "Total Debt: " & FormatCurrency(cost).ToString
    End Sub
    ''' <summary>
    ''' Sorts both summary lists by descending score and refills their views, showing at most
    ''' rowCount rows, or all rows for -1. It then refills the full list. Each grid has its own Try,
    ''' so an error in one is logged and the others are still drawn.
    ''' </summary>
    Private Sub RefreshGrids(Optional ByVal rowCount As Integer = -1)
        If Not Me.IsDisposed Then
            ' Top objects
            If rowCount = -1 Then
                rowCount = Integer.MaxValue
            End If
            Try
                m_topObjectDebtList.Sort(Function(p1, p2) p2.m_score.CompareTo(p1.m_score))
                Dim row As Integer = 1
                DebtObjectListView.Items.Clear()
                For Each details As TechDebtResult In m_topObjectDebtList
                    Dim l As New ListViewItem
                    l.Text = row.ToString()
                    l.SubItems.Add(details.m_score.ToString)
                    Dim cost As Int64 = details.m_score
                    cost = (cost * m_iAverageHourlyCost) / m_iAveragePointsPerHour
                    l.SubItems.Add(FormatCurrency(cost).ToString)
                    l.SubItems.Add(details.m_debtName)
                    l.SubItems.Add(details.m_object_id.ToString)
                    DebtObjectListView.Items.Add(l)
                    row += 1

                    ' row starts at 1 and is increased after each add, so a rowCount of 400 stops
                    ' the loop after exactly 400 rows.
                    If row > rowCount Then
                        Exit For
                    End If
                Next
                If row > 1 Then
                    DebtObjectListView.ResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize, 0, 1, -1, -1, -1)
                    DebtObjectListView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 2, 3, -1, -1, -1)
                End If
            Catch ex As Exception
                DebugMessages.Send(ex.Message)
            End Try
            Try
                m_topTypeDebtList.Sort(Function(p1, p2) p2.m_score.CompareTo(p1.m_score))
                Dim row As Integer = 1
                DebtTypeListView.Items.Clear()
                For Each details As TechDebtResult In m_topTypeDebtList
                    Dim l As New ListViewItem
                    l.Text = row.ToString()
                    l.SubItems.Add(details.m_score.ToString)

                    Dim cost As Int64 = details.m_score
                    cost = (cost * m_iAverageHourlyCost) / m_iAveragePointsPerHour
                    l.SubItems.Add(FormatCurrency(cost).ToString)

                    l.SubItems.Add(details.m_debtType)
                    DebtTypeListView.Items.Add(l)
                    row += 1
                    If row > rowCount Then
                        Exit For
                    End If
                Next
                If row > 1 Then
                    DebtTypeListView.ResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize, 0, 1, -1, -1, -1)
                    DebtTypeListView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 2, 3, -1, -1, -1)
                End If
                RefreshFullDebtGrid(rowCount)
            Catch ex As Exception
                DebugMessages.Send(ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Refills ListView1 with every finding sorted by score, which replaces any type filter. A
    ''' capped call made while btnClearFilter is visible does nothing, so throttled redraws during a
    ''' scan leave a filtered view in place. An uncapped call always redraws.
    ''' </summary>
    Private Sub RefreshFullDebtGrid(Optional ByVal rowCount As Integer = -1)
        Try
            If Not ListView1.IsDisposed Then
                ' Take the debt items from all scoring modules from the list
                ' and show in List view
                If Not (rowCount <> -1 And btnClearFilter.Visible = True) Then   ' unless we are limiting rows while a type filter is shown
                    If rowCount = -1 Then
                        rowCount = Integer.MaxValue
                    End If
                    Try
                        m_currentDebtFilterType = Nothing
                        m_DebtList.Sort(Function(p1, p2) p2.m_score.CompareTo(p1.m_score))
                        ListView1.Items.Clear()
                        ' Here i is increased after each add and the loop stops once i exceeds
                        ' rowCount. With rowCount 400, it stops after the 401st row.
                        Dim i As Integer = 0
                        For Each details As TechDebtResult In m_DebtList
                            addListViewItem(details.m_score, details.m_debtName, details.m_debtMessage, details.m_debtUrl, details.m_object_id)
                            i += 1
                            If i > rowCount Then
                                Exit For
                            End If
                        Next
                        If (m_score > 0 And Not ListView1.IsDisposed) Then
                            ListView1.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, 2, 3, 4)
                        End If
                    Catch ex As Exception
                        DebugMessages.Send("refreshFullDebtGrid (inner)" & ex.Message)
                    End Try
                End If
            End If
        Catch ex As Exception
            DebugMessages.Send("refreshFullDebtGrid (outer)" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the worker thread. The scanner receives the worker and its event args and does all
    ''' of the scan's work here, so no controls are touched in this method.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim worker As System.ComponentModel.BackgroundWorker = sender
        Dim backGroundScanner As TechDebtBackground = e.Argument
        backGroundScanner.ScanForDebt(worker, e)
    End Sub
    ''' <summary>
    ''' Clears any filter and hides Refresh, then builds the scanner with its own Database from the
    ''' stored strings; m_connection is not used for this. The last-report time is set 100 seconds
    ''' in the past and the last score to -100000, so the first progress report passes both throttle
    ''' tests.
    ''' </summary>
    Sub StartThread()
        clearFilter()
        btnRefresh.Visible = False
        Dim backGroundScanner As New TechDebtBackground
        backGroundScanner.database = New Database(m_datasourceString, m_databaseName)
        m_lastUpdatedScore = 0
        m_lastReportDateTime = Now.AddMilliseconds(-100000)
        m_lastUpdatedScore = -100000
        BackgroundWorker1.RunWorkerAsync(backGroundScanner)
    End Sub
    ''' <summary>
    ''' This only requests cancellation. The scan ends early only once the scanner responds to the
    ''' request, and the completion handler then resets the controls.
    ''' </summary>
    Private Sub StopAnalyzing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopAnalyzing.Click
        BackgroundWorker1.CancelAsync()
    End Sub
    ''' <summary>
    ''' Finds the sub-item under the mouse. A double-click on the URL column opens that address with
    ''' the shell, and anywhere else opens the viewer for the row's object id from column 5.
    ''' </summary>
    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        Dim listView As ListView = sender
        Dim pnt As System.Drawing.Point = listView.PointToClient(Control.MousePosition)
        Dim myHitTest As ListViewHitTestInfo = listView.HitTest(pnt)
        If myHitTest.Item.SubItems.IndexOf(myHitTest.SubItem) = 4 Then ' open browser
            System.Diagnostics.Process.Start(sender.SelectedItems(0).SubItems(4).Text)
        Else
            Try
                Dim strHelper As New StringHelper
                Dim objectId As Int64 = strHelper.NumbersOnlyAsInt64(listView.SelectedItems(0).SubItems(5).Text)
                showTechDebtObjectViewerDialog(objectId)
            Catch ex As Exception
                DebugMessages.Send(ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Collects the findings for one object, highest score first, into a Debt element with one
    ''' DebtItem child per finding. This is passed to the object viewer with the connection strings.
    ''' Ids of 0 or less open nothing.
    ''' </summary>
    Private Sub showTechDebtObjectViewerDialog(ByVal iObjectID As Integer)
        If iObjectID > 0 Then
            Dim xml As New Xml.XmlDocument
            Dim rootElement As Xml.XmlElement = xml.CreateElement("Debt")
            xml.AppendChild(rootElement)
            m_DebtList.Sort(Function(p1, p2) p2.m_score.CompareTo(p1.m_score))
            For Each details As TechDebtResult In m_DebtList
                If details.m_object_id = iObjectID Then
                    Dim d As Xml.XmlElement = xml.CreateElement("DebtItem")
                    d.SetAttribute("score", details.m_score)
                    d.SetAttribute("name", details.m_debtName)
                    d.SetAttribute("message", details.m_debtMessage)
                    d.SetAttribute("url", details.m_debtUrl)
                    rootElement.AppendChild(d)
                End If
            Next
            TechDebtObjectViewer.ShowDialog(m_datasourceString, m_databaseName, iObjectID, xml)
        End If

    End Sub
    ''' <summary>
    ''' Lays out the grids relative to the progress bar. The type grid fills the left half and the
    ''' object grid the right half of the upper band, and ListView1 spans the lower band. The
    ''' browser covers both bands. With a height of 600 and a visible bar at top 40 and height 20,
    ''' each band is (600-60)/2 = 270 pixels high and starts at 64.
    ''' </summary>
    Private Sub SizeGrids()
        Dim firstColumnHeight As Integer = 0
        Dim secondColumnTop As Integer = 0
        Select Case GenericProgressBar.Visible
            ' While the bar is hidden, the grids move up to take the bar's place.
            Case False
                firstColumnHeight = (Me.Height - (GenericProgressBar.Top)) / 2
                secondColumnTop = GenericProgressBar.Top
            Case Else
                firstColumnHeight = (Me.Height - (GenericProgressBar.Top + GenericProgressBar.Height)) / 2
                secondColumnTop = GenericProgressBar.Top + GenericProgressBar.Height + 4
        End Select
        ' Debt by Object label
        DebtByObjectLabel.Location = New System.Drawing.Point(GenericProgressBar.Left + (GenericProgressBar.Width / 2), secondColumnTop)
        ' Debt by Object list view
        DebtObjectListView.Location = New Point((GenericProgressBar.Left + (GenericProgressBar.Width / 2)), secondColumnTop + DebtByObjectLabel.Height)
        DebtObjectListView.Size = New System.Drawing.Size(GenericProgressBar.Width / 2 - 3, firstColumnHeight - 3 - DebtByObjectLabel.Height)
        ' Debt by type label
        DebtByTypeLabel.Location = New System.Drawing.Point(GenericProgressBar.Left, secondColumnTop)
        ' Debt by type list view
        DebtTypeListView.Location = New System.Drawing.Point(GenericProgressBar.Left, secondColumnTop + DebtByTypeLabel.Height)
        DebtTypeListView.Size = New System.Drawing.Size(GenericProgressBar.Width / 2 - 3, firstColumnHeight - 3 - DebtByTypeLabel.Height)
        ' All technical debt label
        AllTechnicalDebtLabel.Location = New System.Drawing.Point(GenericProgressBar.Left, secondColumnTop + firstColumnHeight + 3)
        ' All technical debt list view
        ListView1.Location = New System.Drawing.Point(GenericProgressBar.Left, secondColumnTop + firstColumnHeight + AllTechnicalDebtLabel.Height + 3)
        ListView1.Size = New System.Drawing.Size(GenericProgressBar.Width - 3, firstColumnHeight - 8 - AllTechnicalDebtLabel.Height - 2)
        ' The clear-filter button is placed just to the right of the label, so it must be
        ' repositioned whenever the label's text, and so its width, changes.
        btnClearFilter.Top = AllTechnicalDebtLabel.Top - 6
        btnClearFilter.Left = AllTechnicalDebtLabel.Left + AllTechnicalDebtLabel.Width + 10
        ' Default Browser 1 size and location
        WebBrowser1.Location = New System.Drawing.Point(GenericProgressBar.Left, secondColumnTop)
        WebBrowser1.Size = New System.Drawing.Size(GenericProgressBar.Width - 3, firstColumnHeight * 2 - 5)
    End Sub
    ''' <summary>
    ''' Re-runs the layout on every resize, because all positions above are computed from the
    ''' current height rather than anchored.
    ''' </summary>
    Private Sub TechDebtOverviewControl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        SizeGrids()
    End Sub
    ''' <summary>
    ''' Opens the object viewer for the chosen row, reading the object id from column 4 of the
    ''' per-object grid.
    ''' </summary>
    Private Sub DebtObjectListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DebtObjectListView.DoubleClick
        Try

            If Not DebtObjectListView.SelectedItems Is Nothing And Not DebtObjectListView.SelectedItems(0) Is Nothing Then
                Try
                    Dim strHelper As New StringHelper
                    Dim objectId As Int64 = strHelper.NumbersOnlyAsInt64(DebtObjectListView.SelectedItems(0).SubItems(4).Text)
                    showTechDebtObjectViewerDialog(objectId)
                Catch ex As Exception
                    DebugMessages.Send(ex.Message)
                End Try
            End If
        Catch ex As Exception
            ' ignore, user double clicked empty area...
        End Try
    End Sub
    ''' <summary>
    ''' Shows only the findings whose debt type equals type, highest score first, and shows the
    ''' clear button. While that button is visible, throttled redraws skip ListView1.
    ''' </summary>
    Private Sub FilterTechDebtList(ByVal type As String)
        m_currentDebtFilterType = type
        AllTechnicalDebtLabel.Text = "Technical Debt (Filtered on " & type & ")"
        btnClearFilter.Top = AllTechnicalDebtLabel.Top - 6
        btnClearFilter.Left = AllTechnicalDebtLabel.Left + AllTechnicalDebtLabel.Width + 10
        btnClearFilter.Visible = True
        m_DebtList.Sort(Function(p1, p2) p2.m_score.CompareTo(p1.m_score))
        ListView1.Items.Clear()
        For Each details As TechDebtResult In m_DebtList
            If details.m_debtType = type Then
                addListViewItem(details.m_score, details.m_debtName, details.m_debtMessage, details.m_debtUrl, details.m_object_id)
            End If
        Next
        If m_score > 0 Then
            ListView1.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, 2, 3, 4)
        End If
    End Sub
    ''' <summary>
    ''' Filters the full list on the debt type shown in column 3 of the clicked row.
    ''' </summary>
    Private Sub DebtTypeListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DebtTypeListView.DoubleClick
        Try
            If Not DebtTypeListView.SelectedItems Is Nothing AndAlso Not DebtTypeListView.SelectedItems(0) Is Nothing Then
                Try
                    FilterTechDebtList(DebtTypeListView.SelectedItems(0).SubItems(3).Text)
                Catch ex As Exception
                    DebugMessages.Send(ex.Message)
                End Try
            End If
        Catch ex As Exception
            ' ignore, user double clicked empty area...
        End Try
    End Sub
    Private Sub AllTechnicalDebtLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AllTechnicalDebtLabel.Click
        clearFilter()
    End Sub
    Private Sub btnClearFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClearFilter.Click
        clearFilter()
    End Sub
    ''' <summary>
    ''' The full redraw runs before the button is hidden. Because it is uncapped, it still runs
    ''' while the button is visible.
    ''' </summary>
    Private Sub clearFilter()
        AllTechnicalDebtLabel.Text = "All Technical Debt"
        RefreshFullDebtGrid()
        btnClearFilter.Visible = False
    End Sub
    ''' <summary>
    ''' Copies LastAnalyzeSingleObject back into AnalyzeSingleObject and saves it, then re-runs that
    ''' object's analysis. If no object was stored, the connection opened here is closed again.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        Dim strHelper As New StringHelper
        ConnectDB()
        Dim objSettings As New MyXmlSettingsFile
        Dim iLastAnalyzeSingleObject As Int64 = strHelper.NumbersOnlyAsInt64(objSettings.GetSectionValue("TechDebt", "LastAnalyzeSingleObject", "0"))
        objSettings.setSectionValue("TechDebt", "AnalyzeSingleObject", iLastAnalyzeSingleObject.ToString)
        objSettings.Save()
        If Not iLastAnalyzeSingleObject = 0 Then
            AnalyzeButton_Click(sender, e)
        Else
            m_connection.Close()
        End If
    End Sub
End Class
