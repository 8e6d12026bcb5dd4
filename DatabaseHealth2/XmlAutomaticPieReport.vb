''' <summary>
''' Builds a pie chart and list view report from a T-SQL query plus an XML element whose children
''' column1..columnN give each header's text and optional align and size attributes. A normal call
''' builds a fresh report. With bAppend, rows go into the main form's current list view instead.
''' Those appended rows are added either directly, or by an XmlAutomaticPieReport_BackgroundWorker
''' that runs the query and sends ListViewItems back through ProgressChanged, after which the
''' columns are resized.
''' </summary>
Public Class XmlAutomaticPieReport
    Inherits AutomaticPieReport

    ''' <summary>
    ''' Number of data columns. The list view also holds Row at index 0 and a 1-pixel spacer at the
    ''' end, so data column i sits at list index i.
    ''' </summary>
    Private m_numColumns = 0
    Private m_columnsXml As System.Xml.XmlElement = Nothing
    ''' <summary>
    ''' -1 disables the double-click popup; otherwise this is the subitem index whose text is shown.
    ''' </summary>
    Private m_popupQueryColumn As Integer = -1
    Private worker As System.ComponentModel.BackgroundWorker = Nothing
    ''' <summary>
    ''' Counts rows that arrived from the worker, so the completion handler resizes only if at least
    ''' one came.
    ''' </summary>
    Private m_rowsAdded = 0

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, ByRef reportName As String, ByRef tsqlQuery As String, numColumns As String, chartNumColumn As Integer, chartToolTipColumn As Integer, chartLabelColumn As Integer, ByRef columnsXml As System.Xml.XmlElement, Optional bAppend As Boolean = False, Optional bDoBackground As Boolean = False, Optional popupQueryColumn As Integer = -1)

        MyBase.New()
        m_popupQueryColumn = popupQueryColumn
        ' With an empty data source, nothing is set up.
        If database.getDataSource().Length > 0 Then
            If Not bAppend Then
                Try
                    mainFormIn.hideAllPanelsShowTitle(reportName & " for " & database.getServerNameFromConnectString())

                    ' These must be set before setupControls and resizeAllColumns, which read them
                    ' for headers, alignment and widths.
                    m_numColumns = numColumns
                    m_columnsXml = columnsXml
                    SetInitialParams(mainFormIn, database)
                    setupControls()
                    setPageTitle(reportName & " for " & database.getServerNameFromConnectString())
                    setQuery(tsqlQuery)
                    showPieChartPanelWithParamsForDatabase(numColumns, chartNumColumn, chartToolTipColumn, chartLabelColumn, "Nothing found", "")
                    resizeAllColumns()

                    If popupQueryColumn > -1 Then
                        AddHandler lv.MouseDoubleClick, AddressOf lvDoubleClick
                    End If

                Catch ex As Exception
                    HandleException(ex)
                End Try
            Else
                Try
                    ' Reuses the current list view, so rows for this instance are added under
                    ' headers that were already built.
                    lv = mainFormIn.m_currentListView

                    m_numColumns = numColumns
                    m_columnsXml = columnsXml

                    mainFormIn.setExistingPageTitle(reportName & " for All Instances")
                    If bDoBackground Then

                        ' Only these two fields are set here, instead of calling SetInitialParams;
                        ' the worker's connect string comes from database.
                        Me.database = database
                        Me.mainForm = mainFormIn
                        addRowsToExistingBackgroundThread(numColumns, chartNumColumn, chartToolTipColumn, chartLabelColumn, tsqlQuery)

                    Else
                        SetInitialParams(mainFormIn, database, True)
                        setQuery(tsqlQuery)
                        addRowsToExisting(numColumns, chartNumColumn, chartToolTipColumn, chartLabelColumn, mainFormIn.m_currentListView)
                        resizeAllColumns()
                    End If


                Catch ex As Exception
                    HandleException(ex)
                End Try
            End If

        End If
    End Sub

    Private Sub lvDoubleClick(sender As ListView, e As MouseEventArgs)
        Dim selectedItem = sender.HitTest(e.X, e.Y).Item
        ' HitTest returns no item when the click lands on empty space, and an empty cell shows
        ' nothing either.
        If selectedItem IsNot Nothing AndAlso selectedItem.SubItems(m_popupQueryColumn).Text.Length > 0 Then
            genericShowQuery.ShowDialog(selectedItem.SubItems(m_popupQueryColumn).Text, "Query Advisor")
        End If
    End Sub

    ''' <summary>
    ''' Reads each columnN's size attribute: "header" fits the header, "column" fits the content, a
    ''' number sets the width in pixels, and anything else, including a missing attribute or
    ''' element, uses resizeColumnBestFit. For example, size="200" makes column i 200 pixels wide.
    ''' </summary>
    Private Sub resizeAllColumns()
        Dim i As Integer
        For i = m_numColumns To 1 Step -1
            Dim autoSizeType = ""
            Try
                If m_columnsXml("column" & i.ToString()).Attributes.GetNamedItem("size") IsNot Nothing Then
                    autoSizeType = m_columnsXml("column" & i.ToString()).Attributes("size").InnerText.ToLower()
                End If
            Catch ex2 As Exception
            End Try

            Try
                If autoSizeType = "header" Then
                    lv.ResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize, i, -1, -1, -1, -1)
                ElseIf autoSizeType = "column" Then
                    lv.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, i, -1, -1, -1, -1)
                ElseIf IsNumeric(autoSizeType) Then
                    ' The numeric string is converted to Integer implicitly.
                    lv.Columns(i).Width = autoSizeType
                Else
                    lv.resizeColumnBestFit(i)
                End If
            Catch ex As Exception
                HandleException(ex)
            End Try
        Next
    End Sub

    Private Sub addRowsToExistingBackgroundThread(numColumns As String, chartNumColumn As Integer, chartToolTipColumn As Integer, chartLabelColumn As Integer, query As String, Optional parameter1 As String = "")
        ' A new worker is made per call. The query, column count and connect string reach DoWork
        ' inside the argument object.
        worker = New System.ComponentModel.BackgroundWorker
        With worker
            .WorkerReportsProgress = True
            .WorkerSupportsCancellation = True
            AddHandler .DoWork, AddressOf Background_DoWork
            AddHandler .ProgressChanged, AddressOf Background_ProgressChanged
            AddHandler .RunWorkerCompleted, AddressOf Background_RunWorkerCompleted
        End With

        Dim cls As XmlAutomaticPieReport_BackgroundWorker = New XmlAutomaticPieReport_BackgroundWorker
        cls.m_connectString = database.getDataSource() & ";App=Database Health Monitor"
        cls.m_query = query
        cls.m_numColumns = numColumns

        worker.RunWorkerAsync(cls)

    End Sub
    Private Sub Background_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
            Dim cls As XmlAutomaticPieReport_BackgroundWorker = CType(e.Argument, XmlAutomaticPieReport_BackgroundWorker)
            ' DoWork runs on a pool thread, so the list view is touched only in ProgressChanged,
            ' which BackgroundWorker raises on the UI thread when started from it.
            cls.DoBackground(worker, e)
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub

    Private Sub Background_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Try


            Dim addRow As New System.Windows.Forms.ListViewItem
            ' UserState must be a ListViewItem; any other object, or a failed add, is silently
            ' ignored.
            addRow = e.UserState
            lv.Items.Add(addRow)
            m_rowsAdded += 1
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Background_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If m_rowsAdded > 0 Then
            resizeAllColumns()
        End If
    End Sub

    ''' <summary>
    ''' Header text is the element's inner text. Alignment defaults to Left when absent, "left" and
    ''' "right" map directly, and any other value or error gives Center. A missing columnN element
    ''' adds "Undefined column N" instead.
    ''' </summary>
    Private Sub setupControls()
        Try
            lv.Columns.Clear()
            lv.Columns.Add("Row", 100, HorizontalAlignment.Center)
            Dim i As Integer
            For i = 1 To m_numColumns
                Try
                    Dim align As HorizontalAlignment = HorizontalAlignment.Center
                    Try
                        If m_columnsXml("column" & i.ToString()).Attributes.GetNamedItem("align") Is Nothing Then
                            align = HorizontalAlignment.Left
                        Else
                            Dim alignText = m_columnsXml("column" & i.ToString()).Attributes("align").InnerText.ToLower()
                            If alignText = "left" Then
                                align = HorizontalAlignment.Left
                            ElseIf alignText = "right" Then
                                align = HorizontalAlignment.Right
                            End If
                        End If
                    Catch ex As Exception
                        align = HorizontalAlignment.Center
                    End Try

                    lv.Columns.Add(m_columnsXml("column" & i.ToString()).InnerText, 100, align)

                Catch ex As Exception
                    lv.Columns.Add("Undefined column " & i.ToString(), 100, HorizontalAlignment.Center)
                End Try
            Next
            AddHandler lv.DoubleClick, AddressOf ListView_DoubleClick

            lv.Columns.Add("", 1, HorizontalAlignment.Center)
            lv.View = View.Details
            lv.FullRowSelect = True
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' With no selection, SelectedItems(0) throws and the error goes to HandleException. Each
    ''' column headed "url", in any case, has its cell text passed to Process.Start.
    ''' </summary>
    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim selectedItem = lv.SelectedItems.Item(0)
            Dim i As Integer
            For i = 1 To m_numColumns
                If lv.Columns(i).Text.ToLower() = "url" Then
                    Process.Start(selectedItem.SubItems(i).Text)
                End If
            Next
            selectedItem = Nothing
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
End Class
