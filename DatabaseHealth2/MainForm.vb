' Manages the main window's page area: it swaps the content shown beside the tree and builds the
' window caption from license fields. Every page switch goes through hideAllPanelsShowTitle first.
' That method cancels background work and stops Timer1, then clears the filter combo box and
' removes list views and every panel except SizerPanel. It also drops the toolbar and control
' references and sets the page title. The show methods then add the new content, record it in
' m_currentPanel or m_currentListView, and usually call setCurrentPanelSize so the new content is
' laid out. checkExpired compares the clock with two fixed dates and always finishes by calling
' setTitleText.
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Threading
Imports DatabaseHealthComponents.My.Resources

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Public m_colorMode As Integer = 0

    Public m_datasourceString As String = ""
    Public m_databaseName As String = ""

    Private m_upgradedHistoricAlready As String = ""

    Private Const TOP_OFFSET As Integer = 50
    Private Const HELP_WINDOW_HEIGHT As Integer = 90
    Private Const TREE_WIDTH As Integer = 220

    Private m_lastBackupFilter As String = ""
    Private m_serverCount As Integer = 0

    Public m_currentPanel As Panel
    Public m_currentButtonbar As Panel = Nothing
    Private m_panelOffset As Integer = 0
    Private m_customChartHeight As Integer = 0
    Public m_toolbarPanel As Panel = Nothing
    Private m_miniToolbarPanel As Panel


    Public m_currentListView As EnhancedListView
    Private m_currentChart As Object
    Private m_timerExtraParam As String = ""
    Private m_timerMode As String = ""
    Private m_saveTimerMode As String = ""
    Private m_prevTimerMode As String = ""
    Private m_prevXmlReport As String = ""

    Private m_sharedConnection As SqlConnection = Nothing
    Private m_sharedHistoryConnection As SqlConnection = Nothing

    Private m_DatabaseOverviewWarnings As String = ""

    Private m_timerCount As Integer = 0

    Private m_lastPageReadsPerSecond As Long = 0
    Private m_lastWaitsPerSecond As Long = 0
    Private m_lastNeedsParamsCount As Integer = 0
    Private m_lastNeedsParamsCountTime As String = ""
    ''' <summary>
    ''' Bounds are inclusive in Visual Basic, so this holds 10001 rows of 14 strings each.
    ''' </summary>
    Private m_fragStats(10000, 13) As String
    Private m_fragOffset As Integer = 0
    Private m_fragTotal As Integer = 0

    Private m_bSkipSelectOnFocus As Boolean = False
    Private m_bufferCacheHitWarning As Integer = 0
    Private m_extraTopSpace As Integer = 0

    ''' <summary>
    ''' Starts at TREE_WIDTH and is read by other code through getTreeWidth.
    ''' </summary>
    Private m_treeWidth As Integer = TREE_WIDTH
    Private m_mouseDragStartX As Integer = 0
    Public m_daysToShowOnCpuHeatMap As Integer = 7

    Private m_realtimeBlockingQueriesForInstance As RealtimeBlockingQueriesForInstance = Nothing
    Private m_realtimeActiveQueriesForInstance As RealtimeActiveQueriesForInstance = Nothing
    Private m_realtimePlanCacheForServer As RealtimePlanCacheForInstance = Nothing
    Private m_realtimeConfigurationForInstance As RealtimeConfigurationForInstance = Nothing
    Private m_realtimeConnectionsForInstance As RealtimeConnectionsForInstance = Nothing
    Private m_realtimePageWritesForInstance As RealtimePageWritesForInstance = Nothing
    Private m_realtimePageReadsForInstance As RealtimePageReadsForInstance = Nothing
    Private m_realtimeOnetimeUseForInstance As RealtimeOnetimeUseForInstance = Nothing
    Private m_realtimeNeedsParametersForInstance As RealtimeNeedsParametersForInstance = Nothing

    Private m_SsrsByTimePanel As SsrsByTime = Nothing
    Private m_SsrsUsersPanel As SsrsUsers = Nothing
    Private m_SsrsOverviewNumbersPanel As SsrsOverviewNumbers = Nothing
    Private m_SsrsReportSpeedPanel As SsrsReportSpeed = Nothing

    Private m_loginsNumbersPanel As LoginsNumbers = Nothing

    Private m_quickScanPanel As QuickScanPanel = Nothing

    Private m_realtimeConnectionsForDatabase As RealtimeConnectionsForDatabase = Nothing

    Private m_lastServerOverview3 As DateTime
    Private m_lastServerOverview4 As DateTime

    Private m_layoutPanelOffset As Integer = 0

    Private m_treeviewSkiptActionOnSelect = False

    Private m_toolbarRowOffset As Integer = 0
    Private m_toolbarColumnOffset As Integer = 0
    Private m_toolbarMaxColumnOffset As Integer = 0
    Private m_toolbarHistoricHideCXPacket As String = ""
    Private m_toolbarHistoricHideTracewrite As String = ""

    Public m_toolbarHistoricType As String = ""
    Public m_toolbarHistoricRange As String = ""
    Public m_toolbarHistoricGranularity As String = ""
    Public m_toolbarHistoricLogin As String = ""
    Public m_toolbarHistoricDatabase As String = ""
    Public m_toolbarHistoricHost As String = ""
    Private m_reportOptionMode As Integer = 0

    Private m_historicStartTimeForInstance As Date
    Private m_historicEndTimeForInstance As Date
    Private m_bSkipScroll As Boolean = False
    Private m_scrollBar As HScrollBar = Nothing
    Private m_historicDateTime As DateTime = DateTime.MinValue
    Private m_historicTime As String = ""

    Private m_techDebtOverviewControl As TechDebtOverviewControl = Nothing
    Private historicReportingControl As HistoricReportingControl = Nothing

    Private m_lastThread As BackgroundWorker = Nothing

    Public m_strLanguages As New stringLanguages
    Public m_reportsXmlConfig As New ReportsXmlConfig

    ''' <summary>
    ''' Upper bound 30 gives 31 slots, indexes 0 through 30, in each of these two arrays.
    ''' </summary>
    Public m_instanceReportList(30) As String
    Public m_recInstanceReportList(30) As String

    Private m_moreInfoPictureBoxLink As String = ""

    ''' <summary>
    ''' Last in, first out: the most recently pushed item is the first one taken back.
    ''' </summary>
    Private m_goBackHistoryStack As New Stack(Of GoBackHistoryObject)
    Private m_lastPushGoBackStackItem As String = ""

    Private m_lastFailedHistoricConnection As String = ""
    ''' <summary>
    ''' Starts 30000 seconds, about 8.3 hours, before the form is created, so the first comparison
    ''' against it sees a time well in the past.
    ''' </summary>
    Private m_lastFailedHistoricTime As DateTime = DateTime.Now.AddSeconds(-30000)

    Private m_showStatisticsAllDatabases As Boolean = False

    Private m_lastVersionCheck As DateTime = DateTime.Now

    Public InstanceLimit As Integer = 1
    Public LicenseLevel As String = "?"
    Public LicenseExpires As String = ""

    Private m_splashScreen As SplashScreen2 = Nothing

    Public m_disablePaidLicensing As Integer = 1

    Public m_actualServerNames As New Dictionary(Of String, String)
    Private m_disconnectedTimes As New Dictionary(Of String, DateTime)

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub setTitleText()
        Dim versionNumber As String = String.Format("Version {0}", My.Application.Info.Version.Revision)
        Dim instanceLimitString As String = InstanceLimit.ToString
        ' The string is converted back to a number for this comparison, so a limit of 9999 or more
        ' is shown as "unlimited".
        If instanceLimitString >= 9999 Then
            instanceLimitString = "unlimited"
        End If

        ' Besides choosing the caption, this writes "Trial" back into LicenseLevel when it was "?"
        ' or empty.
        If LicenseLevel = "?" Or LicenseLevel = "" Or LicenseLevel = "Trial" Then
            LicenseLevel = "Trial"
            Dim expirationDateString As String
            ' An empty or unparsable LicenseExpires makes CDate throw, and the caption then says
            ' "unknown" instead of a date.
            Try
                expirationDateString = CDate(LicenseExpires).ToString("MMMM dd, yyyy")
            Catch ex As Exception
                expirationDateString = "unknown"
            End Try


            Me.Text = "Database Health created by Lorveza Dranevik " & versionNumber & " - " & LicenseLevel & " license for " & instanceLimitString & " instances valid until " & expirationDateString & "."
        Else
            Me.Text = "Database Health created by Lorveza Dranevik " & versionNumber & " - " & LicenseLevel & " license for " & instanceLimitString & " instances."
        End If
    End Sub

    Private Sub checkExpired()
        Dim expireDate As New DateTime(2025, 6, 15)
        Dim softExpireDate As New DateTime(2027, 6, 1)

        ' Once the first date has passed, the dialog is shown modally on every call. The form
        ' closes only after the later date has also passed. Until then the user can continue after
        ' dismissing the dialog.
        If expireDate < Date.Now Then
            ExpireMessage.ShowDialog()
            If softExpireDate < Date.Now Then Me.Close()
        End If
        setTitleText()
    End Sub

    Public Function getTreeWidth() As Integer
        Return m_treeWidth
    End Function

    ''' <summary>
    ''' The box is made visible before setCurrentPanelSize runs. It is then brought to the front so
    ''' it draws above the other controls. The stored link is opened when the box is clicked.
    ''' </summary>
    Public Sub showMoreInfoPictureBox(urlLink As String)
        MoreInfoPictureBox.Visible = True
        m_moreInfoPictureBoxLink = urlLink
        MoreInfoPictureBox.Image = My.Resources.QuickScanAd
        MoreInfoPictureBox.BackColor = Color.White
        Call setCurrentPanelSize()
        MoreInfoPictureBox.BringToFront()
    End Sub

    Private Sub MoreInfoPictureBox_Click(sender As Object, e As EventArgs) Handles MoreInfoPictureBox.Click
        If (m_moreInfoPictureBoxLink.Length > 0) Then
            Try
                ' Process.Start hands the link to the shell. Any failure to launch it is ignored,
                ' so a click does nothing rather than raising an error.
                Process.Start(m_moreInfoPictureBoxLink)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Sub hideAllPanelsShowTitle(Optional title As String = "")
        MoreInfoPictureBox.Visible = False
        Try
            ' CancelAsync only requests a stop; the worker must check CancellationPending itself.
            ' The surrounding Try ignores errors such as a worker that does not support
            ' cancellation.
            If m_lastThread IsNot Nothing Then
                m_lastThread.CancelAsync()
                m_lastThread = Nothing
            End If
            If BackgroundWorker1.IsBusy Then
                BackgroundWorker1.CancelAsync()
            End If
        Catch ex As Exception

        End Try
        GenericProgressBar.Visible = False
        If (m_scrollBar IsNot Nothing) Then
            m_scrollBar.Visible = False
        End If

        FilterComboBox.Visible = False
        ' Both page handlers are detached before the list is cleared. Clearing therefore cannot
        ' run them, and a later page that reuses the combo box starts with neither handler
        ' attached.
        RemoveHandler FilterComboBox.SelectedIndexChanged, AddressOf showConnectionsPanel_SelectedIndexChanged
        RemoveHandler FilterComboBox.SelectedIndexChanged, AddressOf showBackupPanel_SelectedIndexChanged
        FilterComboBox.Items.Clear()

        ' ToArray takes a snapshot first, so removing controls does not disturb the loop that
        ' walks the collection.
        For Each ctrl As Object In Me.Controls.Cast(Of Control)().ToArray()
            If TypeOf ctrl Is EnhancedListView Then
                Me.Controls.Remove(ctrl)
            End If
        Next

        For Each ctrl As Object In Me.Controls.Cast(Of Control)().ToArray()
            If TypeOf ctrl Is Panel Then
                ' SizerPanel is the only panel kept, because it is not page content and must
                ' survive every page switch.
                If DirectCast(ctrl, Panel).Name <> "SizerPanel" Then
                    Me.Controls.Remove(ctrl)
                End If
            End If
        Next

        ' These references point at controls that were just removed. They are cleared so later
        ' code does not treat a removed toolbar or control as current.
        m_currentButtonbar = Nothing
        m_toolbarPanel = Nothing
        m_miniToolbarPanel = Nothing
        m_techDebtOverviewControl = Nothing
        historicReportingControl = Nothing

        If (title.Length > 0) Then
            GenericPageTitle.ForeColor = ColorHelper.getColors("ControlForeColor")
            GenericPageTitle.Text = title
            GenericPageTitle.Visible = True
        Else
            GenericPageTitle.Visible = False
        End If
        Call setCurrentPanelSize()

        Me.Timer1.Enabled = False

        ' A full collection runs after dropping the removed controls and their references.
        System.GC.Collect()

    End Sub

    Public Sub setExistingPageTitle(title As String)
        GenericPageTitle.Text = title
        GenericPageTitle.Visible = True
    End Sub

    ''' <summary>
    ''' The panel is added after every other page panel has been removed, so it becomes the only
    ''' content panel. Sizing runs after the add so the panel is laid out at the current window
    ''' size.
    ''' </summary>
    Public Sub hideAllPanelsShowOne(ByRef p As Panel, Optional title As String = "")
        hideAllPanelsShowTitle(title)
        p.AutoScroll = True
        p.Visible = True
        m_currentPanel = p
        Me.Controls.Add(p)
        Call setCurrentPanelSize()
    End Sub

    Public Sub hideAllPanelsShowHistoricControl(ByRef historicReportingControl As HistoricReportingControl, Optional title As String = "")
        hideAllPanelsShowTitle(title)

        ' Any "none found" message and the previous chart are removed before the new panel goes
        ' in.
        removeNoneFoundMessage()

        If m_currentChart IsNot Nothing Then
            Me.Controls.Remove(m_currentChart)
            m_currentChart = Nothing
        End If

        Me.historicReportingControl = historicReportingControl

        Dim thisPanel As New Panel
        ' This panel gets the same name as the one used for the tech debt overview.
        thisPanel.Name = "TechDebtOverviewPanel"
        thisPanel.AutoScroll = True
        thisPanel.Visible = True
        thisPanel.BackColor = Color.CadetBlue
        Me.m_currentPanel = thisPanel

        Me.Controls.Add(thisPanel)
        thisPanel.Controls.Add(historicReportingControl)

        Call setCurrentPanelSize()
    End Sub

    Public Sub hideAllPanelsShowTechDebtOverviewControl(ByRef tdoc As TechDebtOverviewControl, Optional title As String = "")
        hideAllPanelsShowTitle(title)

        removeNoneFoundMessage()

        If m_currentChart IsNot Nothing Then
            Me.Controls.Remove(m_currentChart)
            m_currentChart = Nothing
        End If

        ' The control and its host panel stay hidden until setCurrentPanelSize has sized the
        ' panel, so neither is drawn at the wrong size.
        tdoc.Visible = False

        m_techDebtOverviewControl = tdoc

        Dim thisPanel As New Panel
        thisPanel.Name = "TechDebtOverviewPanel"
        Me.m_currentPanel = thisPanel
        thisPanel.AutoScroll = True
        thisPanel.Visible = False

        thisPanel.BackColor = Color.CadetBlue
        Me.Controls.Add(thisPanel)

        thisPanel.Controls.Add(tdoc)

        Call setCurrentPanelSize()
        thisPanel.Visible = True
        tdoc.Visible = True
    End Sub

    Public Sub hideAllPanelsShowOneListView(ByRef lv As ListView, Optional title As String = "")
        ' m_currentPanel is cleared before hideAllPanelsShowTitle calls setCurrentPanelSize, so
        ' that sizing pass runs with no current panel. The list view is added afterwards and no
        ' further sizing call is made here.
        m_currentPanel = Nothing
        m_currentListView = lv
        hideAllPanelsShowTitle(title)
        Me.Controls.Add(lv)
    End Sub

End Class
