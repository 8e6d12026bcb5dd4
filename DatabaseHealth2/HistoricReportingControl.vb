''' <summary>
''' This is a usercontrol that contains an HistoricToolbar and a bunch
''' of WaitsChartControls.  It has events for toolbar buttons, 
''' and code for doing page layout for the WaitsChartControls.  It is 
''' generally added to a panel in HealthForm.vb.
''' </summary>
''' <remarks></remarks>
Public Class HistoricReportingControl

    Private database As Database
    ''' <summary>
    ''' Whether any of the child components are maximized.
    ''' null means "no, none are".
    ''' </summary>
    ''' <remarks></remarks>
    Private maximizedObject = Nothing
    Private allPanels As Object()

#Region "initialization"


    Public Sub New(ByRef database As Database)

        ' This call is required by the Windows Form Designer.
        Try
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.database = database
        Catch ex As Exception
            ' A failure in InitializeComponent is only reported, so the control may be left partly
            ' built.
            HandleException(ex)
        End Try
    End Sub

#End Region

#Region "layout"

    ''' <summary>
    ''' Lays the six tiles out as a 3x2 grid below the toolbar, or stretches the maximized tile over
    ''' the whole content area. Example for the 478x405 design size: contentWidth 476, contentHeight
    ''' 405-80-18 = 307, rowHeight 152.5, slotWidth 158.
    ''' </summary>
    Private Sub HistoricReportingControl_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        Dim padding = 1
        Dim toolbarHeight = 80
        Dim horscrollbarHeight = HScrollBar1.Height
        Dim contentWidth = Me.ClientSize.Width - (padding * 2)
        Dim contentHeight = Me.ClientSize.Height - toolbarHeight - horscrollbarHeight
        ' Size and Point take Integers, so these Doubles are converted with VB's
        ' round-half-to-even, e.g. 152.5 becomes 152.
        Dim rowHeight As Double = (contentHeight / 2) - padding
        Dim slotWidth As Double = ((contentWidth) - (padding * 2)) / 3   ' width of the tile objects

        ' The grid order here is what shows on screen; it overrides the designer positions.
        If maximizedObject Is Nothing Then
            WaitsChart1.Size = New Size(slotWidth, rowHeight)
            WaitsChart1.Location = New Point(padding, toolbarHeight + padding)
            Connections1.Size = New Size(slotWidth, rowHeight)
            Connections1.Location = New Point(padding * 2 + slotWidth, toolbarHeight + padding)
            PageLifeExpectancy1.Size = New Size(slotWidth, rowHeight)
            PageLifeExpectancy1.Location = New Point(padding * 3 + slotWidth * 2, toolbarHeight + padding)
            Dim row2Top As Integer = toolbarHeight + padding * 2 + rowHeight
            WaitsQueries1.Size = New Size(slotWidth, rowHeight)
            WaitsQueries1.Location = New Point(padding, row2Top)
            PlanCacheHitRatio1.Size = New Size(slotWidth, rowHeight)
            PlanCacheHitRatio1.Location = New Point(padding * 2 + slotWidth, row2Top)
            CpuLoad1.Size = New Size(slotWidth, rowHeight)
            CpuLoad1.Location = New Point(padding * 3 + slotWidth * 2, row2Top)
        Else ' go to "maximized" layout.
            ' maximizedObject is an untyped Object, so these are late-bound calls. Whatever is
            ' maximized must expose size and location.
            maximizedObject.size = New Size(contentWidth, contentHeight)
            maximizedObject.location = New Point(padding, toolbarHeight + padding)
        End If


        ' The toolbar is forced to the 80 pixels reserved above the tiles, not its 70-pixel
        ' designer height.
        HistoricToolbar1.Height = toolbarHeight
    End Sub

    Protected Sub HandleException(ByRef ex As Exception)
        DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
    End Sub


#End Region

#Region "events for maximizing/restoring"

    Private Sub HistoricReportingControl_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' allPanels must be filled before the handlers are attached, because the maximize and
        ' restore handlers index it.
        allPanels = {WaitsChart1, Connections1, PageLifeExpectancy1, WaitsQueries1, PlanCacheHitRatio1, CpuLoad1}

        setupToolbarHandlers()
        ' Handlers are attached only here, so tiles cannot maximize before Load.
        setupRestoredMaximizedHandlers()
    End Sub

    Public Sub setupToolbarHandlers()
        AddHandler HistoricToolbar1.GranularityChanged, AddressOf Toolbar_GranularityChanged
        AddHandler HistoricToolbar1.DimensionChanged, AddressOf Toolbar_DimensionChanged
        AddHandler HistoricToolbar1.ZoomChanged, AddressOf Toolbar_ZoomChanged
    End Sub

    Public Sub setupRestoredMaximizedHandlers()
        ' this is a little tricky, since the event handler needs to be in scope when you type 
        ' it, otherwise it gets added "With Events" var and then the compiler throws an error.

        AddHandler WaitsChart1.GoMaximized, AddressOf controlMaximized
        AddHandler WaitsChart1.GoRestored, AddressOf controlRestored

        AddHandler WaitsQueries1.GoMaximized, AddressOf controlMaximized
        AddHandler WaitsQueries1.GoRestored, AddressOf controlRestored

        AddHandler Connections1.GoMaximized, AddressOf controlMaximized
        AddHandler Connections1.GoRestored, AddressOf controlRestored

        AddHandler CpuLoad1.GoMaximized, AddressOf controlMaximized
        AddHandler CpuLoad1.GoRestored, AddressOf controlRestored

        AddHandler PageLifeExpectancy1.GoMaximized, AddressOf controlMaximized
        AddHandler PageLifeExpectancy1.GoRestored, AddressOf controlRestored

        AddHandler PlanCacheHitRatio1.GoMaximized, AddressOf controlMaximized
        AddHandler PlanCacheHitRatio1.GoRestored, AddressOf controlRestored
    End Sub

    ''' <summary>
    ''' When one of the contained objects gets maximized, this is called first, then the 
    ''' widget-specific call like "maximizeChart".  It hides the other components
    ''' and assigns this.sender.  Then the handler then calls resize() to 
    ''' re-layout.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    Public Sub controlMaximized(ByRef sender As Object)
        ' Hides every tile, including the sender, then shows the sender again. The loop assumes
        ' allPanels holds exactly six entries.
        For i As Integer = 0 To 5
            allPanels(i).Visible = False
        Next i
        ' This must be set before the relayout, because Resize branches on it.
        maximizedObject = sender
        maximizedObject.visible = True
        HistoricReportingControl_Resize(Me, Nothing)
    End Sub

    ''' <summary>
    ''' When something is restored, relayout everything.
    ''' We'll need some custom properties for how to display from 
    ''' this state.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    Public Sub controlRestored(ByRef sender As Object)
        For i As Integer = 0 To 5
            allPanels(i).Visible = True
        Next i
        ' This is cleared before the relayout so that Resize takes the grid branch.
        maximizedObject = Nothing
        HistoricReportingControl_Resize(Me, Nothing)
    End Sub
#End Region

#Region "event handlers"

    ''' <summary>
    ''' Tell all the other child controls to do layout changes.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="granularity"></param>
    ''' <remarks></remarks>
    Public Sub Toolbar_GranularityChanged(ByRef sender As Object, granularity As HistoricData.Granularities)
        MsgBox("granularity = " & granularity.ToString)
    End Sub

    Public Sub Toolbar_ZoomChanged(ByRef sender As Object, zoom As HistoricData.Zooms)
        MsgBox("zoom = " & zoom.ToString)
    End Sub

    Public Sub Toolbar_DimensionChanged(ByRef sender As Object, dimension As HistoricData.Dimensions)
        MsgBox("dimension = " & dimension.ToString)
    End Sub

#End Region

End Class
