' Runs deferred UI work for the main form: each tick of Timer1 reads the pending mode string and
' dispatches to a panel loader, dialog or report. Other code puts a mode name in m_timerMode, and
' the tick clears it before dispatching. Multi-stage panels chain themselves by passing the next
' stage name and a short delay to goTimer, and each stage advances GenericProgressBar. After
' dispatch, a mode held in m_saveTimerMode is resumed, but only if the case just run left
' m_timerMode empty. m_timerExtraParam carries an optional argument for one dispatch and is
' cleared afterwards.
Imports System.Windows.Forms
Imports DatabaseHealthComponents

Partial Public Class MainForm

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick

        ' Turning the timer off first makes each tick one-shot, so a slow loader or a modal dialog
        ' below cannot be re-entered by further ticks; anything that needs another tick must
        ' re-arm the timer.
        Timer1.Enabled = False
        ' The mode is copied to m_prevTimerMode and m_timerMode is emptied before dispatch, so the
        ' check after End Select can tell whether the case set a new mode.
        m_prevTimerMode = m_timerMode
        m_timerMode = ""
        ' Clears the help text left by the previous view; ShowLongRunningPanel sets its own text
        ' again after dispatch.
        setHelpWindowText("")

        ' The mode is recorded on the go-back stack before it runs, so even a mode whose case is
        ' skipped, fails its online check or has no Case branch is still pushed.
        pushGoBackStackItem(m_prevTimerMode)

        Select Case m_prevTimerMode

            Case "RunAppStartupBackground"

                StartThreadForStartupBackgroundWorker()

            Case "showXmlReport"

                If (isDatabaseOnlineForInstanceReport(m_datasourceString, "Report")) Then
                    showXmlReport(m_datasourceString, m_databaseName, False, False)
                End If

            Case "ServerPopup"
                If ConnectToDatabase.ShowDialog() = DialogResult.OK Then
                    LoadTree()
                End If

            Case "DatabaseOverviewPanel"
                showRealTimeDatabaseOverviewPanel()

            ' Indexing overview loads in three chained ticks: 20 percent, then 40, then 80. Each
            ' hop is scheduled with a delay of 10, and the last stage starts no further stage.
            Case "LoadIndexingPanel_1"
                GenericProgressBar.Value = 20
                showIndexingOverviewPanel_1()
                goTimer("LoadIndexingPanel_2", 10)

            Case "LoadIndexingPanel_2"
                GenericProgressBar.Value = 40
                showIndexingOverviewPanel_2()
                goTimer("LoadIndexingPanel_3", 10)

            Case "LoadIndexingPanel_3"
                GenericProgressBar.Value = 80
                showIndexingOverviewPanel_3()

            ' Database overview loads in three chained ticks, with the progress bar at 20, then
            ' 60, then 80.
            Case "LoadDatabasePanel_1"
                GenericProgressBar.Value = 20
                showRealTimeDatabaseOverviewPanel_1()
                goTimer("LoadDatabasePanel_2", 10)

            Case "LoadDatabasePanel_2"
                GenericProgressBar.Value = 60
                ' The panel offset is reset to 0 before the second stage builds its part of the
                ' panel.
                m_panelOffset = 0
                showRealTimeDatabaseOverviewPanel_2()
                goTimer("LoadDatabasePanel_3", 10)

            Case "LoadDatabasePanel_3"
                GenericProgressBar.Value = 80
                showRealTimeDatabaseOverviewPanel_3()
                ' The final database stage runs both stage 3 and stage 9 in the same tick, with no
                ' further goTimer call.
                showRealTimeDatabaseOverviewPanel_9()

            Case "LoadNotLicensedPanel"
                LoadNotLicensedPanel()

            Case "LoadAzurePanel_1"
                ' With an empty data source this stage does nothing, so no loader runs and the
                ' progress bar is not touched.
                If m_datasourceString.Length > 0 Then
                    GenericProgressBar.Value = 5
                    showAzureOverviewPanel_1()
                End If

            ' Server overview is a five-stage chain: progress 5, 15, 20, 25, 30. Every stage
            ' re-checks that the data source string is non-empty, so clearing it between ticks
            ' stops the chain at the next stage.
            Case "LoadServerPanel_1"
                If m_datasourceString.Length > 0 Then
                    GenericProgressBar.Value = 5
                    showServerOverviewPanel_1()
                    goTimer("LoadServerPanel_2", 10)
                End If

            Case "LoadServerPanel_2"
                If m_datasourceString.Length > 0 Then
                    GenericProgressBar.Value = 15
                    ' Stage 2 is the only stage whose loader returns a result: True continues to
                    ' stage 3; False hides the progress bar and ends the chain there.
                    If showServerOverviewPanel_2() Then
                        goTimer("LoadServerPanel_3", 10)
                    Else
                        GenericProgressBar.Visible = False
                    End If
                End If

            Case "LoadServerPanel_3"
                If m_datasourceString.Length > 0 Then
                    GenericProgressBar.Value = 20
                    showServerOverviewPanel_3()
                    ' Stage 3 hands off to "LoadServerPanel_3.2", which loads database IO and size
                    ' before stage 4.
                    goTimer("LoadServerPanel_3.2", 10)
                End If

            Case "LoadServerPanel_3.2"
                If m_datasourceString.Length > 0 Then
                    GenericProgressBar.Value = 25
                    showServerOverviewPanel_DatabaseIO_and_Size()
                    goTimer("LoadServerPanel_4", 10)
                End If

            Case "LoadServerPanel_4"
                If m_datasourceString.Length > 0 Then
                    GenericProgressBar.Value = 30
                    showServerOverviewPanel_4()
                    ' The last server stage resets m_timerCount to 0.
                    m_timerCount = 0
                End If

            Case "ShowMainPanel_1"
                showMainPanel1()

            Case "ShowMainPanelEmpty"
                showMainPanelEmpty()

            ' Report cases of this shape build a Database from the current data source and
            ' database name and pass it, with this form, to the report's constructor. Only the
            ' constructor is called, and the object is held just in a local variable. Clearing
            ' Tree.SelectedNode first drops any current tree selection; not every report case does
            ' this.
            Case "WaitsByDatabase"
                Tree.SelectedNode = Nothing
                Dim newReport As New WaitsByDatabase(Me, New Database(m_datasourceString, m_databaseName))

            Case "OneTimeByDatabase"
                Dim onetimeReport As New OneTimeUseCount(Me, New Database(m_datasourceString, m_databaseName))

            Case "PageWritesByDatabase"
                Tree.SelectedNode = Nothing
                Dim pageWritesReport As New PageWritesByDatabase(Me, New Database(m_datasourceString, m_databaseName))

            Case "PageReadsByDatabase"
                Tree.SelectedNode = Nothing
                Dim pageReadsReport As New PageReadsByDatabase(Me, New Database(m_datasourceString, m_databaseName))

            Case "ConnectionsByDatabase"
                showServerConnectionsByDatabasePanel()

            Case "CPUByDatabase"
                ' Guarded report cases first call isDatabaseOnlineForInstanceReport with the data
                ' source and a report label. When it returns False, the case does nothing further.
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "CPU by Database") Then
                    Tree.SelectedNode = Nothing
                    Dim cpuReport As New CPUByDatabase(Me, New Database(m_datasourceString, m_databaseName))
                End If

            Case "LargeTables"
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "Large Tables") Then
                    Tree.SelectedNode = Nothing
                    Dim largeTables As New LargeTables(Me, New Database(m_datasourceString, m_databaseName))
                End If

            Case "DatabaseBySize"
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "Databases by Size") Then
                    Tree.SelectedNode = Nothing
                    Dim bySizeReport As New DatabaseBySize(Me, New Database(m_datasourceString, m_databaseName))
                End If

            Case "OrphanUsers"
                Tree.SelectedNode = Nothing
                Dim orphanUsers As New OrphanUsersReport(Me, New Database(m_datasourceString, m_databaseName))

            Case "LastDBCCKnownGood"
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "DBCC CheckDB") Then
                    Tree.SelectedNode = Nothing
                    Dim lastdbccReport As New LastKnownDbccGood(Me, New Database(m_datasourceString, m_databaseName))
                End If

            Case "ErrorLogReport"
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "Error Log") Then
                    Tree.SelectedNode = Nothing
                    Dim errorlogReport As New ErrorLog(Me, New Database(m_datasourceString, m_databaseName))
                End If

            Case "SuspectPages"
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "Suspect Pages") Then
                    Tree.SelectedNode = Nothing
                    Dim suspectPages As New SuspectPagesReport(Me, New Database(m_datasourceString, m_databaseName))
                End If

            ' Historic reports share a pattern. The title is shown from the server name in the
            ' connection string before the online check, so it appears even when the check fails.
            ' The data is then read from a separate "DBHealthHistory" database whose connection
            ' string comes from getHistoricDatabaseConnection.
            Case "IOByDatabaseHistoric"
                Tree.SelectedNode = Nothing
                Dim newDb As New Database(m_datasourceString, m_databaseName)
                hideAllPanelsShowTitle("IO By Hour for " + newDb.getServerNameFromConnectString())
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "IO By Hour For") Then
                    Dim historicConnectString As String = getHistoricDatabaseConnection()
                    ' An empty historic connection string means none is configured. A bare
                    ' ReportBaseClass is then initialised with this form and no Database, just to
                    ' show the "not configured" message.
                    If historicConnectString.Length > 0 Then
                        Dim historicIO As New IOByHourForDatabase(Me, New Database(historicConnectString, "DBHealthHistory"), newDb.getServerNameFromConnectString(), m_databaseName)
                    Else
                        Dim noneFound As New ReportBaseClass()
                        noneFound.SetInitialParams(Me, Nothing, False)
                        noneFound.showNoneFoundMessage("Historic connection not configured", "")
                    End If
                End If

            Case "TempDBHeatMapHistoric"
                Tree.SelectedNode = Nothing
                Dim newDb As New Database(m_datasourceString, m_databaseName)
                hideAllPanelsShowTitle("TempDB Use for " + newDb.getServerNameFromConnectString())
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "TempDB use By Hour for") Then
                    Dim historicConnectString As String = getHistoricDatabaseConnection()
                    If historicConnectString.Length > 0 Then
                        Dim historicIO As New TempDBHeatMapHistoric(Me, New Database(historicConnectString, "DBHealthHistory"), newDb.getServerNameFromConnectString())
                    Else
                        Dim noneFound As New ReportBaseClass()
                        noneFound.SetInitialParams(Me, Nothing, False)
                        noneFound.showNoneFoundMessage("Historic connection not configured", "")
                    End If
                End If

            Case "TempDBHighUsageHistoric"
                Tree.SelectedNode = Nothing
                Dim newDb As New Database(m_datasourceString, m_databaseName)
                hideAllPanelsShowTitle("TempDB High Usage for " + newDb.getServerNameFromConnectString())
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "TempDB High Usage for") Then
                    Dim historicConnectString As String = getHistoricDatabaseConnection()
                    If historicConnectString.Length > 0 Then
                        ' The high-usage query window starts 14 days before now, with a unit of
                        ' "DAY" and a count of "14" passed alongside the start date.
                        Dim historicIO As New TempDBHighUsageHistoric(Me, New Database(historicConnectString, "DBHealthHistory"), newDb.getServerNameFromConnectString(), Date.Now.AddDays(-14), "DAY", "14")
                    Else
                        Dim noneFound As New ReportBaseClass()
                        noneFound.SetInitialParams(Me, Nothing, False)
                        noneFound.showNoneFoundMessage("Historic connection not configured", "")
                    End If
                End If

            Case "CpuHeatMap"
                Tree.SelectedNode = Nothing
                Dim newDb As New Database(m_datasourceString, m_databaseName)
                hideAllPanelsShowTitle("CPU by Hour by Day (historic) for " + newDb.getServerNameFromConnectString())
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "CPU by Hour by Day (historic)") Then
                    Dim historicConnectString As String = getHistoricDatabaseConnection()
                    If historicConnectString.Length > 0 Then
                        ' Unlike the IO and TempDB cases, the CPU and Blocking heat maps pass
                        ' newDb.getServerName() rather than getServerNameFromConnectString() as
                        ' the server argument.
                        Dim historicCpu As New CpuHeatMapHistoric(Me, New Database(historicConnectString, "DBHealthHistory"), newDb.getServerName())
                    Else
                        Dim noneFound As New ReportBaseClass()
                        noneFound.SetInitialParams(Me, Nothing, False)
                        noneFound.showNoneFoundMessage("Historic connection not configured", "")
                    End If
                End If

            Case "BlockingHeatMap"
                Tree.SelectedNode = Nothing
                Dim newDb As New Database(m_datasourceString, m_databaseName)
                hideAllPanelsShowTitle("Blocking by Hour by Day (historic) for " + newDb.getServerNameFromConnectString())
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "Blocking by Hour by Day (historic)") Then
                    Dim historicConnectString As String = getHistoricDatabaseConnection()
                    If historicConnectString.Length > 0 Then
                        Dim historicCpu As New BlockingHeatMapHistoric(Me, New Database(historicConnectString, "DBHealthHistory"), newDb.getServerName())
                    Else
                        Dim noneFound As New ReportBaseClass()
                        noneFound.SetInitialParams(Me, Nothing, False)
                        noneFound.showNoneFoundMessage("Historic connection not configured", "")
                    End If
                End If

            Case "QuickScanReport"
                Dim ma As New MyXmlSettingsFile()
                ' Quick Scan needs a valid registration code; without one the message is shown and
                ' Exit Select jumps past the other cases. The code after End Select still runs, so
                ' the extra parameter is still cleared and a saved mode can still resume.
                If Not ma.isRegistrationCodeValid() Then
                    NotRegisteredMessage()
                    Exit Select
                End If
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "Quick Scan Report") Then
                    Tree.SelectedNode = Nothing
                    Dim qsr As New QuickScanReport(Me, New Database(m_datasourceString, m_databaseName))
                End If

            Case "LoginsForInstance"
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "Logins For Instance") Then
                    Tree.SelectedNode = Nothing
                    ' Logins are always read against "master", whatever database is selected.
                    ' m_timerExtraParam is forwarded here and is cleared right after dispatch, so
                    ' it must be set before the mode is scheduled.
                    Dim qsr As New LoginsForInstance(Me, New Database(m_datasourceString, "master"), m_timerExtraParam)
                End If

            Case "SsrsSpeed"
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "SSRS Report Speed") Then
                    Tree.SelectedNode = Nothing
                    ' SSRS speed also receives m_timerExtraParam, which is only valid for this one
                    ' tick.
                    Dim qsr As New SsrsSpeed(Me, New Database(m_datasourceString, m_databaseName), m_timerExtraParam)
                End If

            Case "LinkedServersReport"
                If isDatabaseOnlineForInstanceReport(m_datasourceString, "Linked Servers") Then
                    Tree.SelectedNode = Nothing
                    Dim qsr As New LinkedServersReport(Me, New Database(m_datasourceString, m_databaseName))
                End If


            Case "InventoryOverviewReport"
                Tree.SelectedNode = Nothing
                ' The inventory overview is built from the form alone; no Database or connection
                ' is passed.
                Dim qsr As New InventoryOverview(Me)

            Case "ShowPlanCache"
                showPlanCache()

            Case "ShowPlanCachePanel"
                showPlanCachePanel()

            Case "ShowBlockingPanel"
                Dim pwbq As New BlockingHierarchy(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowActiveQueriesPanel"
                Dim activeRunningQueries As New ActiveRunningQueries(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowPartitionedTablesPanel"
                Dim partitionedTablesReport As New PartitionedTables(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowPageReadsPanel"
                Dim pageReadsReport As New PageReadsByQuery(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowPageWritesPanel"
                Dim pageWritesReport As New PageWritesByQuery(Me, New Database(m_datasourceString, m_databaseName))

            Case "RefreshConnectionsPanel"
                RefreshConnectionsPanel()

            Case "ShowConnectionsPanel"
                showConnectionsPanel()

            Case "ShowSPLogicalWritesPanel"
                Dim sprocLogicalWritesReport As New StoredProcLogicalWrites(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowIndexFragmentationPanel"
                showIndexFragPanel()

            Case "ShowIOByHourHistoricPanel"
                showIOByHourHistoricPanel()

            Case "ShowTempDBByHourHistoricPanel"
                showTempDBByHourHistoricPanel()

            Case "ShowTempDBHighUsageHistoricPanel"
                ' Unlike the "TempDBHighUsageHistoric" case, this runs against the current data
                ' source rather than the historic connection. It passes "TempDB" as the name, the
                ' same 14-day window, and the unit "Day".
                Dim th As New TempDBHighUsageHistoric(Me, New Database(m_datasourceString, m_databaseName), "TempDB", Date.Now.AddDays(-14), "Day", "14")

            Case "ShowDiskSpacePanel"
                Dim ds As New DiskSpace(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowImageCompressionPanel"
                Dim ds As New ImageCompression(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowFilesPanel"
                Dim ff As New FilesForDatabase(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowTablesWithTriggersPanel"
                Dim ttw As New TablesWithTriggers(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowIdentityColumnUsagePanel"
                Dim ds As New IdentityColumnUsage(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowBigClusteredPanel"
                Dim bigClust As New BigClustered(Me, New Database(m_datasourceString, m_databaseName))

            Case "SsrsUsers"
                Tree.SelectedNode = Nothing
                Dim su As New SsrsUsersReport(Me, New Database(m_datasourceString, m_databaseName))

            Case "SsrsRecentlyRunReports"
                Tree.SelectedNode = Nothing
                Dim du As New SsrsRecentlyRunReports(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowUnclusteredTablesPanel"
                Dim ut As New UnclusteredTables(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowInefficientIndexesPanel"
                Dim iineff As New InefficientIndexes(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowLOBColumnIndexesPanel"
                Dim ilobc As New LOBColumnIndexes(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowMostUsedIndexesPanel"
                Dim iMostUsed As New MostUsedIndexes(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowUnusedIndexesPanel"
                Dim iUnused As New UnusedIndexes(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowIndexDuplicatesPanel"
                Dim iDups As New DuplicateIndexes(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowOneTimeUseQueriesPanel"
                Dim onetime As New OneTimeUseByQuery(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowStatisticsPanel"
                showStatisticsPanel()

            Case "ShowBackupsPanel"
                showBackupPanel("")

            Case "NeedsParamsByDatabase"
                Tree.SelectedNode = Nothing
                Dim du As New NeedsParamsByDatabase(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowNeedsParametersPanel"
                Dim np As New NeedsParameters(Me, New Database(m_datasourceString, m_databaseName))

            Case "showServerOverviewPanel"
                showServerOverviewPanel()

            Case "ShowLongRunningPanel"
                ' The connection string passed to LongRunning has ";database=<name>" appended, so
                ' the selected database is named in the string itself as well as passed
                ' separately.
                Dim longrunning As New LongRunning(Me, New Database(m_datasourceString & ";database=" & m_databaseName, m_databaseName))
                ' Help text is set after the report is built, and it is cleared again at the start
                ' of the next tick.
                setHelpWindowText("Total Run Time, Longest Run," & vbCrLf & "and Average Run is in ms")

            Case "ShowMissingIndexesPanel"
                Dim mpi As New MissingIndexes(Me, New Database(m_datasourceString, m_databaseName))

            Case "ShowHistoricWaits30Days"
                ShowHistoricWaits30Days("", "", "", False)

            Case "ShowHistoricViewer"
                ShowHistoricViewer()

            ' Historic database overview uses two stages, 10 percent then 90 percent. It waits 200
            ' between them, not the 10 used by the other chains.
            Case "showHistoricDatabaseOverviewPanel_1"

                GenericProgressBar.Value = 10
                showHistoricDatabaseOverviewPanel_1()
                goTimer("showHistoricDatabaseOverviewPanel_2", 200)

            Case "showHistoricDatabaseOverviewPanel_2"

                GenericProgressBar.Value = 90
                showHistoricDatabaseOverviewPanel_2()

            Case "setToolBarFilterListValues"
                setToolBarFilterListValues()

            Case "ShowTechDebtPanel"
                Dim newTechDebtOverview As New TechDebtOverviewControl
                newTechDebtOverview.Initialize(m_datasourceString, m_databaseName)

                ' The extra top space is zeroed before the tech debt control is placed, so it sits
                ' without the additional offset.
                m_extraTopSpace = 0
                hideAllPanelsShowTechDebtOverviewControl(newTechDebtOverview, "Tech Debt Overview: " + m_databaseName)

            Case "ThanksForUsing"
                ThanksForUsingDialog.ShowDialog()

            Case "ShowSplashScreen"
                Dim f2 As New SplashScreen2()
                m_splashScreen = f2
                ' The splash screen is modal, so the discount check below runs only after it
                ' closes. The form is kept in m_splashScreen while it is shown.
                f2.ShowDialog()
                ' The discount dialog appears when the licence level is "trial" or the instance
                ' limit is below 2, and the stored UseCount is above 5. For example, a trial with
                ' UseCount 6 shows it, while UseCount 5 does not. Because Or does not
                ' short-circuit, both licence tests are always evaluated.
                If (LicenseLevel = "trial" Or InstanceLimit < 2) AndAlso (New MyXmlSettingsFile).GetValueAsInt("UseCount", 0) > 5 Then
                    ClassDiscountPopupDialog.ShowDialog()
                End If

        End Select

        ' The extra parameter is meant for a single dispatch, so it is cleared whatever case ran,
        ' including a case skipped by Exit Select.
        m_timerExtraParam = ""

        ' A saved mode resumes only when this tick scheduled nothing new. If a chained stage
        ' called goTimer and that left m_timerMode non-empty, the saved mode stays pending until a
        ' later tick ends with no new mode.
        If (m_timerMode.Length = 0 AndAlso m_saveTimerMode.Length > 0) Then
            m_timerMode = m_saveTimerMode
            m_saveTimerMode = ""
            ' The resumed mode fires after 500, a longer interval than the 10 used between chained
            ' stages.
            Timer1.Interval = 500
            Timer1.Enabled = True
        End If

    End Sub

End Class
