' Builds and drives the toolbar panel for the historic waits view. It is a strip of labels that
' act as buttons for view type, granularity, hidden waits and zoom range, plus a checked list of
' active filters. SetupHistoricWaitsToolbar first asks the history database how many days of waits
' exist for the current instance. It then lays out controls left to right through shared row and
' column offsets, and adjusts which granularity and zoom choices show. Later changes find controls
' by name in m_toolbarPanel, and clicks or unchecked filters update toolbar fields and reload
' through ShowHistoricWaits30Days.
Imports System.Data.SqlClient

Imports DatabaseHealthComponents


Partial Public Class MainForm
    Inherits Form

    ' filters

    ' zoom settings

    ' filter settings

    Private Function getDaysOfWaitsForInstance()

        ' we want to return the days of waits for the instance we are currently selecting
        Dim queryObject As New Query

        ' The shared history connection must be open before the command below is built on it.
        connectSharedHistoryConnectionIfNotConnected()

        Try

            ' determine max and min dates of waits for instance
            Dim sqlCmd As New SqlClient.SqlCommand(My.Resources.tsqlHistoricWaitsFirstAndLastTimeForInstance, m_sharedHistoryConnection)

            ' The Database object is used only to pull the server name, without any port number,
            ' out of m_datasourceString.
            Dim theDB As New Database(m_datasourceString, "")
            Dim dataSourceName As String

            dataSourceName = theDB.getServerNameFromConnectStringWithoutPortNumber()

            ' Calling function to check if Datasource name needs to be modified
            dataSourceName = FixupHistoricInstanceNameSelfMonitor(dataSourceName)

            ' The adjusted name is bound as @instanceName, so the resource query is limited to
            ' that one instance.
            queryObject.setQueryParamVarchar(sqlCmd, "@instanceName", dataSourceName)

            Dim sqlDataReader As SqlDataReader = queryObject.WrapExecuteReader(sqlCmd, 90)

            ' Only the first row is read: column 0 is stored as the end time and column 1 as the
            ' start time. If no row comes back, both fields keep whatever values they held before
            ' this call.
            If sqlDataReader.Read() Then

                Dim maxDate As Date
                Dim minDate As Date

                maxDate = sqlDataReader(0)
                minDate = sqlDataReader(1)

                m_historicEndTimeForInstance = maxDate
                m_historicStartTimeForInstance = minDate

            End If

            sqlDataReader.Close()

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR)
            ' On any error the day count is 0, which SetupHistoricWaitsToolbar treats as three
            ' days or fewer: 1 Day is drawn selected and every zoom from 2 Weeks up is hidden.
            Return 0

        End Try

        ' Days between the stored start and end, for example 10 when the waits run from 1 March to
        ' 11 March at the same clock time.
        getDaysOfWaitsForInstance = DateDiff(DateInterval.Day, m_historicStartTimeForInstance, m_historicEndTimeForInstance)

    End Function

    ''' <summary>
    ''' Lays out the whole toolbar in one pass; the order of the add calls is the on-screen order,
    ''' since each call advances the shared column offset.
    ''' </summary>
    Private Sub SetupHistoricWaitsToolbar()

        Dim numberDays As Integer

        ' The day count is fetched before any control exists because it decides which zoom is
        ' drawn selected and which zoom buttons are hidden.
        numberDays = getDaysOfWaitsForInstance()

        ' addToolBar must run first, because every add method below does nothing while
        ' m_toolbarPanel is Nothing.
        addToolBar()

        addToolBarLabel("View:", "")
        addToolBarLinkButton("ViewByDay", "Day", True)
        addToolBarLinkButton("ViewByQuery", "Query")
        addToolBarLinkButton("ViewByDatabase", "Database")
        addToolBarLinkButton("ViewByLogin", "Login")
        addToolBarLinkButton("ViewByHost", "Host")
        addToolBarLabel("Granularity:", "")
        addToolBarLinkButton("GranularitySecond", "Second")
        addToolBarLinkButton("GranularityMinute", "Minute")
        addToolBarLinkButton("GranularityHour", "Hour")
        addToolBarLinkButton("GranularityDay", "Day", True)
        addToolBarLinkButton("GranularityWeek", "Week", False)
        addToolBarLinkButton("GranularityMonth", "Month", False)
        addToolBarLabel("Hide:", "")
        addToolBarLinkButton("HideCXPACKET", "CXPACKET")
        addToolBarLinkButton("HideTRACEWRITE", "TRACEWRITE")
        addToolBarLinkButton("HideOthers", "OTHERS")
        ' Starts the next row 20 pixels lower and keeps the widest row so far, which later
        ' positions the filter list.
        AddToolBarLineBreak()
        addToolBarLabel("Zoom:", "")
        addToolBarLinkButton("Zoom1Minute", "1 Minute")
        addToolBarLinkButton("Zoom1Hour", "1 Hour")
        ' With more than three days of history the 1 Week zoom is drawn selected, otherwise 1 Day;
        ' this only sets colors and leaves m_toolbarHistoricRange unchanged.
        If numberDays > 3 Then
            addToolBarLinkButton("Zoom1Day", "1 Day")
            addToolBarLinkButton("Zoom1Week", "1 Week", True)
        Else
            addToolBarLinkButton("Zoom1Day", "1 Day", True)
            addToolBarLinkButton("Zoom1Week", "1 Week")
        End If

        addToolBarLinkButton("Zoom2Weeks", "2 Weeks")
        addToolBarLinkButton("Zoom1Month", "1 Month")
        addToolBarLinkButton("Zoom2Months", "2 Months")
        addToolBarLinkButton("Zoom3Months", "3 Months")
        addToolBarLinkButton("Zoom6Months", "6 Months")
        addToolBarLinkButton("Zoom1Year", "1 Year")
        AddToolBarLineBreak()
        addToolBarLabel("For Date:", "")
        ' Initial text for the date range label; setToolBarLabelText can replace it later through
        ' its name DateRange.
        addToolBarLabel("2012/xx/yy 10:00am to 12/1/2012 10:00pm", "DateRange")
        addToolBarButton("NowButton", "Now")
        ' Added last so it can sit to the right of the widest row, measured from
        ' m_toolbarMaxColumnOffset.
        addToolBarFilterList("Filters:")

        ' Runs after all granularity buttons exist, because it looks them up by name and silently
        ' skips any that are missing. It also recolors them from m_toolbarHistoricGranularity,
        ' which can override the Day button drawn selected above.
        enableDisableGranularity()

        ' now set weird ones to invisible
        If numberDays <= 7 Then
            ' Zoom spans longer than the stored history are hidden. For example with 10 days, 2
            ' Weeks stays visible because 10 is above 7, while 1 Month and every longer span is
            ' hidden.
            setVisibilityToolBarItem("Zoom2Weeks", False)
        End If
        If numberDays <= 14 Then
            setVisibilityToolBarItem("Zoom1Month", False)
        End If
        If numberDays <= 30 Then
            setVisibilityToolBarItem("Zoom2Months", False)
        End If
        If numberDays <= 60 Then
            setVisibilityToolBarItem("Zoom3Months", False)
        End If
        If numberDays <= 90 Then
            setVisibilityToolBarItem("Zoom6Months", False)
        End If
        If numberDays <= 182 Then
            setVisibilityToolBarItem("Zoom1Year", False)
        End If

    End Sub

    ''' <summary>
    ''' Creates the toolbar panel and resets the layout cursor to column 0 of the first row, which
    ''' starts at 1.
    ''' </summary>
    Private Sub addToolBar()

        Dim aPanel As New Panel

        aPanel.Name = "Toolbar"
        aPanel.AutoScroll = False
        aPanel.Visible = True

        ' Stored in m_toolbarPanel so that every other toolbar method can find controls in it by
        ' name.
        m_toolbarPanel = aPanel
        Me.Controls.Add(aPanel)
        m_toolbarRowOffset = 1
        m_toolbarColumnOffset = 0
        setCurrentPanelSize()

    End Sub

    Private Sub AddToolBarLineBreak()

        m_toolbarRowOffset += 20
        ' Before the column resets to 0, the end of the finished row is kept if it is the widest
        ' so far.
        If m_toolbarColumnOffset > m_toolbarMaxColumnOffset Then
            m_toolbarMaxColumnOffset = m_toolbarColumnOffset
        End If
        m_toolbarColumnOffset = 0

    End Sub

    ''' <summary>
    ''' Changes the text of a named toolbar control, doing nothing if the toolbar or the control is
    ''' absent.
    ''' </summary>
    Private Sub setToolBarLabelText(ByVal controlName As String, ByVal theText As String)

        If m_toolbarPanel Is Nothing Then
            Exit Sub
        End If

        If m_toolbarPanel.Controls.Item(controlName) Is Nothing Then
            Exit Sub
        End If

        m_toolbarPanel.Controls.Item(controlName).Text = theText

    End Sub

    ''' <summary>
    ''' Places the filter label and list in a column to the right of all rows, back at the top, then
    ''' fills the list from the current filters.
    ''' </summary>
    Private Sub addToolBarFilterList(Optional ByVal Name As String = "")

        If m_toolbarPanel Is Nothing Then
            Exit Sub
        End If

        ' Back to the top row, since the list sits beside the rows rather than below them.
        m_toolbarRowOffset = 1

        ' set location of filter list
        m_toolbarColumnOffset = m_toolbarMaxColumnOffset

        ' add label
        addToolBarLabel(Name, "FilterListLabel")
        If m_toolbarColumnOffset > m_toolbarMaxColumnOffset Then
            m_toolbarMaxColumnOffset = m_toolbarColumnOffset
        End If


        Dim theFilterList As New CheckedListBox

        theFilterList.Name = "FilterList"
        ' Top 0 and height 60 let the list reach past the three rows that start at 1, 21 and 41.
        theFilterList.Top = 0
        ' The column here is the widest row plus 23 plus the filter label's width, so the list
        ' sits just after its label.
        theFilterList.Left = m_toolbarColumnOffset
        theFilterList.Size = New Size(200, 60)
        theFilterList.Font = New Font(theFilterList.Font.Name, 8)

        AddHandler theFilterList.ItemCheck, New System.Windows.Forms.ItemCheckEventHandler(AddressOf ToolBarFilterListBox_ItemCheck)

        ' add it to the toolbar
        m_toolbarPanel.Controls.Add(theFilterList)

        ' set items
        setToolBarFilterListValues()

    End Sub

    ''' <summary>
    ''' Clears the filter whose item was unchecked and reloads the view.
    ''' </summary>
    Private Sub ToolBarFilterListBox_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs)

        ' if we deseleted an item, we have to clear the filter, reload data

        If m_toolbarPanel Is Nothing Then
            Exit Sub
        End If

        If m_toolbarPanel.Controls.Item("FilterList") Is Nothing Then
            Exit Sub
        End If

        Dim theFilterList As CheckedListBox

        theFilterList = CType(m_toolbarPanel.Controls.Item("FilterList"), CheckedListBox)

        ' Only Unchecked acts. setToolBarFilterListValues checks each item in code, which also
        ' raises ItemCheck with Checked, so the empty Checked branch keeps that rebuild from
        ' reloading data.
        Select Case e.NewValue

            ' unchecked
            Case CheckState.Unchecked
                ' The filter kind is the text before the first colon, for example Login from an
                ' item reading Login: x. A cleared Database filter also clears m_databaseName.
                Select Case Split(theFilterList.Items(e.Index).ToString, ":")(0)
                    Case "Login"
                        m_toolbarHistoricLogin = ""
                    Case "Database"
                        m_toolbarHistoricDatabase = ""
                        m_databaseName = ""
                    Case "Host"
                        m_toolbarHistoricHost = ""
                End Select

                ' Reloads with the stored view, range and granularity, now without the cleared
                ' filter.
                ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity, False)

                ' checked
            Case CheckState.Checked

        End Select

    End Sub

    ''' <summary>
    ''' Rebuilds the filter list from the login, database and host fields; the list and its label
    ''' show only when at least one field is non-empty.
    ''' </summary>
    Private Sub setToolBarFilterListValues()

        If m_toolbarPanel Is Nothing Then
            Exit Sub
        End If

        If m_toolbarPanel.Controls.Item("FilterList") Is Nothing Then
            Exit Sub
        End If

        Dim theFilterList As CheckedListBox

        theFilterList = CType(m_toolbarPanel.Controls.Item("FilterList"), CheckedListBox)
        ' Hidden first and shown again by any added item, so with no filters both list and label
        ' end up hidden.
        theFilterList.Visible = False
        theFilterList.Items.Clear()

        Dim index As Integer

        ' index follows the position of the item just added, so each SetItemCheckState targets it;
        ' for example with only Database and Host set, they land at 0 and 1.
        index = 0

        ' add items if they exist
        If m_toolbarHistoricLogin.Length > 0 Then
            ' The Login: prefix is what ToolBarFilterListBox_ItemCheck splits on to know which
            ' field to clear.
            theFilterList.Items.Add("Login: " & m_toolbarHistoricLogin)
            theFilterList.SetItemCheckState(index, CheckState.Checked)
            theFilterList.Visible = True
            index = index + 1
        End If

        If m_toolbarHistoricDatabase.Length > 0 Then
            theFilterList.Items.Add("Database: " & m_toolbarHistoricDatabase)
            theFilterList.SetItemCheckState(index, CheckState.Checked)
            theFilterList.Visible = True
            index = index + 1
        End If

        If m_toolbarHistoricHost.Length > 0 Then
            theFilterList.Items.Add("Host: " & m_toolbarHistoricHost)
            theFilterList.SetItemCheckState(index, CheckState.Checked)
            theFilterList.Visible = True
            index = index + 1
        End If

        ' set label visibility
        m_toolbarPanel.Controls.Item("FilterListLabel").Visible = theFilterList.Visible

    End Sub

    ''' <summary>
    ''' Adds a plain label 20 pixels right of the cursor, then moves the cursor past it by its width
    ''' plus 23. For example a 40-pixel label at column 0 sits at 20 and leaves the column at 63.
    ''' </summary>
    Private Sub addToolBarLabel(ByVal buttonText As String, Optional ByVal Name As String = "")

        If m_toolbarPanel Is Nothing Then
            Exit Sub
        End If

        ' create a new label
        Dim theLabel As New Label

        theLabel.BorderStyle = BorderStyle.None
        theLabel.AutoSize = True
        theLabel.Text = buttonText
        theLabel.Name = Name
        theLabel.Top = m_toolbarRowOffset
        theLabel.Left = m_toolbarColumnOffset + 20

        m_toolbarPanel.Controls.Add(theLabel)

        m_toolbarColumnOffset += (23 + theLabel.Width)
        If m_toolbarColumnOffset > m_toolbarMaxColumnOffset Then
            m_toolbarMaxColumnOffset = m_toolbarColumnOffset
        End If

    End Sub

    ''' <summary>
    ''' Adds a bordered label used as a push button; it is always drawn light gray, and
    ''' ToolBar_Click handles its clicks like the link buttons.
    ''' </summary>
    Private Sub addToolBarButton(ByVal name As String, ByVal buttonText As String)

        If m_toolbarPanel Is Nothing Then
            Exit Sub
        End If

        ' create a new label
        Dim theButton As New Label

        theButton.BorderStyle = BorderStyle.FixedSingle
        theButton.AutoSize = True
        theButton.Text = buttonText
        theButton.Name = name
        theButton.Top = m_toolbarRowOffset
        ' Left is one pixel back, so the borders of adjacent buttons overlap, and no gap is added
        ' after the width.
        theButton.Left = m_toolbarColumnOffset - 1
        theButton.BackColor = Color.LightGray

        ' add event handler
        AddHandler theButton.Click, AddressOf ToolBar_Click

        m_toolbarPanel.Controls.Add(theButton)

        m_toolbarColumnOffset += theButton.Width

        If m_toolbarColumnOffset > m_toolbarMaxColumnOffset Then
            m_toolbarMaxColumnOffset = m_toolbarColumnOffset
        End If

    End Sub

    ''' <summary>
    ''' Adds a bordered label that acts as a selectable button: depressed draws it white as the
    ''' selected choice, otherwise light gray.
    ''' </summary>
    Private Sub addToolBarLinkButton(ByVal name As String, ByVal buttonText As String, Optional ByVal depressed As Boolean = False)

        If m_toolbarPanel Is Nothing Then
            Exit Sub
        End If

        ' create a new label
        Dim theButton As New Label

        theButton.BorderStyle = BorderStyle.FixedSingle
        theButton.AutoSize = True
        theButton.Text = buttonText
        theButton.Name = name
        theButton.Top = m_toolbarRowOffset
        theButton.Left = m_toolbarColumnOffset - 1
        If depressed Then
            theButton.BackColor = Color.White
        Else
            theButton.BackColor = Color.LightGray
        End If

        ' add event handler
        AddHandler theButton.Click, AddressOf ToolBar_Click

        m_toolbarPanel.Controls.Add(theButton)

        m_toolbarColumnOffset += theButton.Width
        If m_toolbarColumnOffset > m_toolbarMaxColumnOffset Then
            m_toolbarMaxColumnOffset = m_toolbarColumnOffset
        End If

    End Sub

    ''' <summary>
    ''' Marks a named control as not selected; a missing toolbar or control makes this a no-op.
    ''' </summary>
    Private Sub grayToolbarItem(ByVal controlName As String)

        If m_toolbarPanel Is Nothing Then
            Exit Sub
        End If

        If m_toolbarPanel.Controls.Item(controlName) Is Nothing Then
            Exit Sub
        End If

        m_toolbarPanel.Controls.Item(controlName).BackColor = Color.LightGray

    End Sub

    ''' <summary>
    ''' Marks a named control as selected or active by drawing it white.
    ''' </summary>
    Private Sub ungrayToolbarItem(ByVal controlName As String)

        If m_toolbarPanel Is Nothing Then
            Exit Sub
        End If

        If m_toolbarPanel.Controls.Item(controlName) Is Nothing Then
            Exit Sub
        End If

        m_toolbarPanel.Controls.Item(controlName).BackColor = Color.White

    End Sub

    ''' <summary>
    ''' Enabling also shows the control and disabling hides it, so granularities not allowed for a
    ''' zoom disappear rather than just graying out.
    ''' </summary>
    Private Sub enableToolBarItem(ByVal controlName As String, ByVal enabled As Boolean)

        If m_toolbarPanel Is Nothing Then
            Exit Sub
        End If

        If m_toolbarPanel.Controls.Item(controlName) Is Nothing Then
            Exit Sub
        End If

        m_toolbarPanel.Controls.Item(controlName).Enabled = enabled

        setVisibilityToolBarItem(controlName, enabled)

    End Sub

    Private Sub setVisibilityToolBarItem(ByVal controlName As String, ByVal visibility As Boolean)

        If m_toolbarPanel Is Nothing Then
            Exit Sub
        End If

        If m_toolbarPanel.Controls.Item(controlName) Is Nothing Then
            Exit Sub
        End If

        m_toolbarPanel.Controls.Item(controlName).Visible = visibility

    End Sub

    ''' <summary>
    ''' Routes every toolbar click by the clicked label's name: an exact match for Now and the three
    ''' Hide buttons, and a name prefix for View, Granularity and Zoom.
    ''' </summary>
    Private Sub ToolBar_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim theButton As Label

        theButton = CType(sender, Label)

        ' Now sets the historic reference time to the current clock and reloads with unchanged
        ' settings.
        If theButton.Name = "NowButton" Then
            ' requery historic data
            m_historicDateTime = Now
            ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity, False)

            ' if view button, then depress all other buttons
        ElseIf theButton.Name.Substring(0, 4) = "View" Then

            ' Every View button is grayed and then the clicked one whitened, so exactly one shows
            ' selected; its name becomes the view type passed to the reload.
            grayToolbarItem("ViewByQuery")
            grayToolbarItem("ViewByDay")
            grayToolbarItem("ViewByDatabase")
            grayToolbarItem("ViewByLogin")
            grayToolbarItem("ViewByHost")

            theButton.BackColor = Color.White

            ShowHistoricWaits30Days(theButton.Name, m_toolbarHistoricRange, m_toolbarHistoricGranularity, False)

            ' toggle hide packets
        ElseIf theButton.Name = "HideCXPACKET" Then

            ' if we're currently filtering, disable
            If m_toolbarHistoricHideCXPacket.Length > 0 Then
                ' A non-empty m_toolbarHistoricHideCXPacket means the wait is hidden, shown by a
                ' white button; each click flips both the field and the color before reloading.
                m_toolbarHistoricHideCXPacket = ""
                grayToolbarItem("HideCXPACKET")
            Else
                m_toolbarHistoricHideCXPacket = "CXPACKET"
                ungrayToolbarItem("HideCXPACKET")
            End If
            ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity, False)

            ' dialog to create list of waits to ignore
        ElseIf theButton.Name = "HideOthers" Then

            ' extract list of ignored waits and populate grid
            connectSharedHistoryConnectionIfNotConnected()

            ' Shown modally with a Database object for DBHealthHistory; the reload below runs only
            ' after the dialog closes.
            Dim theForm As IgnoreWaits = My.Forms.IgnoreWaits

            theForm.ShowDialog(Me, New Database(m_datasourceString, "DBHealthHistory"))

            ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity, False)

        ElseIf theButton.Name = "HideTRACEWRITE" Then

            ' if we're currently filtering, disable
            If m_toolbarHistoricHideTracewrite.Length > 0 Then
                ' Same toggle as CXPACKET, keyed on m_toolbarHistoricHideTracewrite.
                m_toolbarHistoricHideTracewrite = ""
                grayToolbarItem("HideTRACEWRITE")
            Else
                m_toolbarHistoricHideTracewrite = "TRACEWRITE"
                ungrayToolbarItem("HideTRACEWRITE")
            End If
            ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity, False)

        ElseIf theButton.Name.Length > 11 Then
            ' Only names longer than 11 characters reach this test. All the zoom names have 11
            ' characters or fewer, for example Zoom3Months has exactly 11, so they fall through to
            ' the Zoom branch below. A longer name not starting with Granularity does nothing.
            If theButton.Name.Substring(0, 11) = "Granularity" Then
                grayToolbarItem("GranularityMonth")
                grayToolbarItem("GranularityWeek")
                grayToolbarItem("GranularityDay")
                grayToolbarItem("GranularityHour")
                grayToolbarItem("GranularityMinute")
                grayToolbarItem("GranularitySecond")

                theButton.BackColor = Color.White
                ' The clicked name replaces the stored granularity in the reload call.
                ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, theButton.Name, False)
            End If

        ElseIf theButton.Name.Substring(0, 4) = "Zoom" Then
            ' Recolors the zoom buttons first, then reloads with the clicked name as the range.
            enableDisableZoom(theButton.Name)
            ShowHistoricWaits30Days(m_toolbarHistoricType, theButton.Name, m_toolbarHistoricGranularity, False)
        End If ' end if view def

    End Sub

    ''' <summary>
    ''' Grays all ten zoom buttons and then whitens only controlName, so one zoom shows selected.
    ''' </summary>
    Private Sub enableDisableZoom(ByVal controlName As String)

        grayToolbarItem("Zoom1Year")
        grayToolbarItem("Zoom6Months")
        grayToolbarItem("Zoom3Months")
        grayToolbarItem("Zoom2Months")
        grayToolbarItem("Zoom1Month")
        grayToolbarItem("Zoom2Weeks")
        grayToolbarItem("Zoom1Week")
        grayToolbarItem("Zoom1Day")
        grayToolbarItem("Zoom1Hour")
        grayToolbarItem("Zoom1Minute")

        If m_toolbarPanel Is Nothing Then
            Exit Sub
        End If

        If m_toolbarPanel.Controls.Item(controlName) Is Nothing Then
            Exit Sub
        End If

        m_toolbarPanel.Controls.Item(controlName).BackColor = Color.White

    End Sub

    ''' <summary>
    ''' Restores all six granularity buttons, then hides those unsuited to m_toolbarHistoricRange
    ''' and moves m_toolbarHistoricGranularity onto an allowed one before recoloring.
    ''' </summary>
    Private Sub enableDisableGranularity()

        ' in general, turn everything on
        enableToolBarItem("GranularityMonth", True)
        enableToolBarItem("GranularityWeek", True)
        enableToolBarItem("GranularityDay", True)
        enableToolBarItem("GranularityHour", True)
        enableToolBarItem("GranularityMinute", True)
        enableToolBarItem("GranularitySecond", True)

        ' now, depending on the zoom level, we may need to disable
        ' a few options
        Select Case m_toolbarHistoricRange

            ' Zoom1Year also resets m_historicDateTime to the current time. For this and the 6 and
            ' 3 month zooms, Hour, Minute and Second are hidden and any of them becomes Week.
            Case "Zoom1Year"

                ' set current time
                m_historicDateTime = Now

                enableToolBarItem("GranularityHour", False)
                enableToolBarItem("GranularityMinute", False)
                enableToolBarItem("GranularitySecond", False)
                If m_toolbarHistoricGranularity = "GranularityHour" Or m_toolbarHistoricGranularity = "GranularityMinute" Or m_toolbarHistoricGranularity = "GranularitySecond" Then
                    m_toolbarHistoricGranularity = "GranularityWeek"
                End If

            Case "Zoom6Months"

                enableToolBarItem("GranularityHour", False)
                enableToolBarItem("GranularityMinute", False)
                enableToolBarItem("GranularitySecond", False)
                If m_toolbarHistoricGranularity = "GranularityHour" Or m_toolbarHistoricGranularity = "GranularityMinute" Or m_toolbarHistoricGranularity = "GranularitySecond" Then
                    m_toolbarHistoricGranularity = "GranularityWeek"
                End If

            Case "Zoom3Months"

                enableToolBarItem("GranularityHour", False)
                enableToolBarItem("GranularityMinute", False)
                enableToolBarItem("GranularitySecond", False)
                If m_toolbarHistoricGranularity = "GranularityHour" Or m_toolbarHistoricGranularity = "GranularityMinute" Or m_toolbarHistoricGranularity = "GranularitySecond" Then
                    m_toolbarHistoricGranularity = "GranularityWeek"
                End If

            ' Same limits as the longer zooms, but a hidden Hour, Minute or Second falls back to
            ' Day.
            Case "Zoom2Months"

                enableToolBarItem("GranularityHour", False)
                enableToolBarItem("GranularityMinute", False)
                enableToolBarItem("GranularitySecond", False)
                If m_toolbarHistoricGranularity = "GranularityHour" Or m_toolbarHistoricGranularity = "GranularityMinute" Or m_toolbarHistoricGranularity = "GranularitySecond" Then
                    m_toolbarHistoricGranularity = "GranularityDay"
                End If


            ' Month is hidden too; Hour, Minute or Second becomes Day, and Month becomes Week.
            Case "Zoom1Month"

                enableToolBarItem("GranularityMonth", False)
                enableToolBarItem("GranularityHour", False)
                enableToolBarItem("GranularityMinute", False)
                enableToolBarItem("GranularitySecond", False)
                If m_toolbarHistoricGranularity = "GranularityHour" Or m_toolbarHistoricGranularity = "GranularityMinute" Or m_toolbarHistoricGranularity = "GranularitySecond" Then
                    m_toolbarHistoricGranularity = "GranularityDay"
                End If
                If m_toolbarHistoricGranularity = "GranularityMonth" Then
                    m_toolbarHistoricGranularity = "GranularityWeek"
                End If


            ' Hour stays allowed at two weeks; Month, Minute or Second becomes Week.
            Case "Zoom2Weeks"

                enableToolBarItem("GranularityMonth", False)
                enableToolBarItem("GranularityMinute", False)
                enableToolBarItem("GranularitySecond", False)
                If m_toolbarHistoricGranularity = "GranularityMonth" Or m_toolbarHistoricGranularity = "GranularityMinute" Or m_toolbarHistoricGranularity = "GranularitySecond" Then
                    m_toolbarHistoricGranularity = "GranularityWeek"
                End If

            ' Only Day and Hour remain. Minute steps up to Hour, while Month, Week or Second
            ' become Day; for example GranularityWeek turns into GranularityDay.
            Case "Zoom1Week"

                enableToolBarItem("GranularityMonth", False)
                enableToolBarItem("GranularityWeek", False)
                enableToolBarItem("GranularityMinute", False)
                enableToolBarItem("GranularitySecond", False)
                If m_toolbarHistoricGranularity = "GranularityMinute" Then
                    m_toolbarHistoricGranularity = "GranularityHour"
                End If
                If m_toolbarHistoricGranularity = "GranularityMonth" Or m_toolbarHistoricGranularity = "GranularityWeek" Or m_toolbarHistoricGranularity = "GranularitySecond" Then
                    m_toolbarHistoricGranularity = "GranularityDay"
                End If


            ' Only Hour and Minute remain; any other choice becomes Hour.
            Case "Zoom1Day"

                enableToolBarItem("GranularityMonth", False)
                enableToolBarItem("GranularityWeek", False)
                enableToolBarItem("GranularityDay", False)
                enableToolBarItem("GranularitySecond", False)
                If m_toolbarHistoricGranularity = "GranularityMonth" Or m_toolbarHistoricGranularity = "GranularityWeek" Or m_toolbarHistoricGranularity = "GranularityDay" Or m_toolbarHistoricGranularity = "GranularitySecond" Then
                    m_toolbarHistoricGranularity = "GranularityHour"
                End If

            ' Only Minute remains, so any other stored value becomes Minute.
            Case "Zoom1Hour"

                enableToolBarItem("GranularityMonth", False)
                enableToolBarItem("GranularityWeek", False)
                enableToolBarItem("GranularityDay", False)
                enableToolBarItem("GranularityHour", False)
                enableToolBarItem("GranularitySecond", False)
                If m_toolbarHistoricGranularity = "GranularityMonth" Or m_toolbarHistoricGranularity = "GranularityWeek" Or m_toolbarHistoricGranularity = "GranularityDay" Or m_toolbarHistoricGranularity = "GranularityHour" Or m_toolbarHistoricGranularity = "GranularitySecond" Then
                    m_toolbarHistoricGranularity = "GranularityMinute"
                End If


            ' Only Second remains, and it is set whatever the stored value was.
            Case "Zoom1Minute"
                enableToolBarItem("GranularityMonth", False)
                enableToolBarItem("GranularityWeek", False)
                enableToolBarItem("GranularityDay", False)
                enableToolBarItem("GranularityHour", False)
                enableToolBarItem("GranularityMinute", False)
                m_toolbarHistoricGranularity = "GranularitySecond"

            ' Any other range, including an empty one, hides Month, Hour and Minute; Hour or
            ' Minute becomes Day and Month becomes Week.
            Case Else

                enableToolBarItem("GranularityMonth", False)
                enableToolBarItem("GranularityHour", False)
                enableToolBarItem("GranularityMinute", False)
                If m_toolbarHistoricGranularity = "GranularityHour" Or m_toolbarHistoricGranularity = "GranularityMinute" Then
                    m_toolbarHistoricGranularity = "GranularityDay"
                End If
                If m_toolbarHistoricGranularity = "GranularityMonth" Then
                    m_toolbarHistoricGranularity = "GranularityWeek"
                End If


        End Select

        ' Recolors after the switch so the white button matches the possibly changed
        ' m_toolbarHistoricGranularity.
        grayToolbarItem("GranularityMonth")
        grayToolbarItem("GranularityWeek")
        grayToolbarItem("GranularityDay")
        grayToolbarItem("GranularityHour")
        grayToolbarItem("GranularityMinute")
        grayToolbarItem("GranularitySecond")

        ' Guarded because the stored granularity may name no existing control.
        If m_toolbarPanel IsNot Nothing AndAlso m_toolbarPanel.Controls.Item(m_toolbarHistoricGranularity) IsNot Nothing Then
            m_toolbarPanel.Controls.Item(m_toolbarHistoricGranularity).BackColor = Color.White
        End If

    End Sub

End Class
