' Builds reports from a T-SQL query plus an XML element whose column1..columnN children give each
' list view column's header text and optional align and size attributes. XmlAutomaticHtmlReport
' only sets a title and query and shows HTML. The half-pie and tree-map reports either build a
' fresh list view and chart panel, or append rows for another database to the main form's current
' list view. For the half-pie append with bDoBackground, a BackgroundWorker runs
' XmlAutomaticPieReport_BackgroundWorker, which reads rows into ListViewItems, turning [RED]:,
' [YELLOW]: and [GREEN]: prefixes into cell colours. ProgressChanged then adds each item on the UI
' thread, and completion resizes the columns.
Imports System.Xml
Imports System.Threading
Imports System.ComponentModel
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Data.SqlClient

Public Class XmlAutomaticHtmlReport
    Inherits AutomaticHtmlReport

    Private m_rowsAdded = 0

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, ByRef reportName As String, ByRef tsqlQuery As String, Optional ByVal bAppend As Boolean = False, Optional ByVal bDoBackground As Boolean = False)
        ' Nothing is built when the database's data source string is empty.
        If database.getDataSource().Length > 0 Then

            Try
                mainFormIn.hideAllPanelsShowTitle(reportName + " for " + database.getServerNameFromConnectString())
                SetInitialParams(mainFormIn, database)
                setPageTitle(reportName + " for " + database.getServerNameFromConnectString())
                setQuery(tsqlQuery)

                showHtml("Nothing found", "")

            Catch ex As Exception
                HandleException(ex)
            End Try
        End If
    End Sub

End Class

Public Class XmlAutomaticHalfPieReport
    Inherits AutomaticHalfPieReport

    ''' <summary>
    ''' Declared without a type, so it holds an Object; the numColumns string is stored as is and
    ''' converted when used as a loop bound, so "5" makes the loops run 1 to 5.
    ''' </summary>
    Private m_numColumns = 0
    ''' <summary>
    ''' Each child named column1, column2 and so on gives that column's header in its inner text,
    ''' with optional align (left/right) and size (header/column/number) attributes.
    ''' </summary>
    Private m_columnsXml As XmlElement = Nothing
    Private worker As BackgroundWorker = Nothing
    ''' <summary>
    ''' Counts only the items the ProgressChanged handler actually added; completion resizes only
    ''' when this is above zero.
    ''' </summary>
    Private m_rowsAdded = 0

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, ByRef reportName As String, ByRef tsqlQuery As String, ByVal numColumns As String, ByVal chartNumColumn As Integer, ByVal chartToolTipColumn As Integer, ByVal chartLabelColumn As Integer, ByRef columnsXml As XmlElement, Optional ByVal bAppend As Boolean = False, Optional ByVal bDoBackground As Boolean = False)
        If database.getDataSource().Length > 0 Then
            ' A fresh report replaces the current panels; an append adds rows to whatever list
            ' view the main form is showing.
            If bAppend = False Then
                Try
                    mainFormIn.hideAllPanelsShowTitle(reportName + " for " + database.getServerNameFromConnectString())

                    ' Stored before setupControls, which reads both to build the headers.
                    m_numColumns = numColumns
                    m_columnsXml = columnsXml

                    SetInitialParams(mainFormIn, database)

                    setupControls()
                    setPageTitle(reportName + " for " + database.getServerNameFromConnectString())
                    setQuery(tsqlQuery)
                    showPieChartPanelWithParamsForDatabase(numColumns, chartNumColumn, chartToolTipColumn, chartLabelColumn, "Nothing found", "")
                    ' Runs after the panel is filled, so content-based widths see the loaded rows.
                    resizeAllColumns()
                Catch ex As Exception
                    HandleException(ex)
                End Try
            Else
                Try
                    ' Reuses the list view already on screen; setupControls is not called, so the
                    ' columns built by the first report stay in place.
                    lv = mainFormIn.m_currentListView

                    m_numColumns = numColumns
                    m_columnsXml = columnsXml

                    mainFormIn.setExistingPageTitle(reportName + " for All Instances")

                    If bDoBackground Then
                        ' Only these two fields are set in the background path, since
                        ' addRowsToExistingBackgroundThread reads database for the connection
                        ' string.
                        Me.database = database
                        Me.mainForm = mainFormIn
                        addRowsToExistingBackgroundThread(numColumns, chartNumColumn, chartToolTipColumn, chartLabelColumn, tsqlQuery)
                    Else

                        SetInitialParams(mainFormIn, database, True)

                        setQuery(tsqlQuery)
                        ' Runs synchronously, so the columns can be resized straight after.
                        addRowsToExisting(numColumns, chartNumColumn, chartToolTipColumn, chartLabelColumn, mainFormIn.m_currentListView)
                        resizeAllColumns()
                    End If
                Catch ex As Exception
                    HandleException(ex)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks from the last data column down to column 0, reading each columnN's size attribute:
    ''' "header" fits the header, "column" fits the content, a number such as "120" sets the width
    ''' in pixels, and anything else, including no element or no attribute, falls back to
    ''' resizeColumnBestFit. The blank trailing column is never touched, so it keeps its 1-pixel
    ''' width.
    ''' </summary>
    Private Sub resizeAllColumns()
        For c As Integer = m_numColumns To 0 Step -1
            Dim width As String = ""

            Try
                ' A missing element or a Nothing XML element is caught by the empty handler below,
                ' leaving width empty so the column gets the best-fit path.
                If m_columnsXml("column" + c.ToString()) IsNot Nothing AndAlso m_columnsXml("column" + c.ToString()).Attributes("size") IsNot Nothing Then
                    width = m_columnsXml("column" + c.ToString()).Attributes("size").InnerText.ToLower()
                End If
            Catch ex As Exception
            End Try
            Try

                If width = "header" Then
                    lv.ResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize, c)
                ElseIf width = "column" Then
                    lv.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, c)
                ElseIf IsNumeric(width) Then
                    ' The numeric string is converted implicitly to the Integer Width.
                    lv.Columns(c).Width = width
                Else
                    lv.resizeColumnBestFit(c)
                End If

            Catch ex As Exception
                ' A failure on one column is handled, and the loop carries on with the next one.
                HandleException(ex)
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Packs the connection string, query and column count into the argument object and starts the
    ''' worker; DoWork runs on a pool thread, while ProgressChanged and RunWorkerCompleted are
    ''' raised on the thread that started it when that is the UI thread.
    ''' </summary>
    Private Sub addRowsToExistingBackgroundThread(ByVal numColumns As String, ByVal chartNumColumn As Integer, ByVal chartToolTipColumn As Integer, ByVal chartLabelColumn As Integer, ByVal query As String, Optional ByVal parameter1 As String = "")
        worker = New BackgroundWorker()
        With worker
            .WorkerReportsProgress = True
            .WorkerSupportsCancellation = True
        End With

        AddHandler worker.DoWork, AddressOf Background_DoWork
        AddHandler worker.ProgressChanged, AddressOf Background_ProgressChanged
        AddHandler worker.RunWorkerCompleted, AddressOf Background_RunWorkerCompleted

        Dim workerArgs As New XmlAutomaticPieReport_BackgroundWorker()

        ' App= sets the application name that SqlClient reports to the server for this connection.
        workerArgs.m_connectString = database.getDataSource + ";App=Database Health Monitor"
        workerArgs.m_query = query
        ' The string column count is converted to the Integer field here.
        workerArgs.m_numColumns = numColumns
        worker.RunWorkerAsync(workerArgs)
    End Sub

    Private Sub Background_DoWork(sender As [Object], e As DoWorkEventArgs)
        Try
            Dim worker As BackgroundWorker = DirectCast(sender, BackgroundWorker)
            Dim args As XmlAutomaticPieReport_BackgroundWorker = DirectCast(e.Argument, XmlAutomaticPieReport_BackgroundWorker)
            ' Errors thrown here are only sent to DebugMessages, so the user sees no error dialog
            ' for them.
            args.DoBackground(worker, e)
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try

    End Sub

    Private Sub Background_ProgressChanged(sender As [Object], e As ProgressChangedEventArgs)
        Try
            Dim item As New ListViewItem()
            ' UserState carries the ListViewItem built on the worker thread; adding it here keeps
            ' list view changes on the UI thread.
            item = DirectCast(e.UserState, ListViewItem)
            lv.Items.Add(item)
            m_rowsAdded += 1
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Background_RunWorkerCompleted(sender As [Object], e As RunWorkerCompletedEventArgs)
        ' Resizing once at the end avoids doing it for every row as rows arrive.
        If m_rowsAdded > 0 Then resizeAllColumns()
    End Sub

    ''' <summary>
    ''' Builds columns as Row at index 0, then one per columnN from 1 to m_numColumns, then a blank
    ''' 1-pixel column; for example, m_numColumns of 3 gives five columns. A missing columnN element
    ''' throws when its InnerText is read, and that column becomes "Undefined column N".
    ''' </summary>
    Private Sub setupControls()
        Try

            lv.Columns.Clear()

            lv.Columns.Add("Row", 100, HorizontalAlignment.Center)
            For i As Integer = 1 To m_numColumns
                Try
                    Dim hAlign As HorizontalAlignment = HorizontalAlignment.Center
                    Try
                        ' Any align other than left or right, or an error reading it, leaves the
                        ' column centred.
                        If m_columnsXml("column" + i.ToString()).Attributes("align") IsNot Nothing Then
                            Dim alignStr As String = m_columnsXml("column" + i.ToString()).Attributes("align").InnerText.ToLower()
                            If alignStr = "left" Then
                                hAlign = HorizontalAlignment.Left
                            ElseIf alignStr = "right" Then
                                hAlign = HorizontalAlignment.Right
                            End If
                        End If
                    Catch ex As Exception
                        hAlign = HorizontalAlignment.Center
                    End Try
                    lv.Columns.Add(m_columnsXml("column" + i.ToString()).InnerText, 100, hAlign)
                Catch ex As Exception
                    lv.Columns.Add("Undefined column " + i.ToString(), 100, HorizontalAlignment.Center)
                End Try
            Next

            ' Attached each time setupControls runs on this list view.
            AddHandler lv.DoubleClick, AddressOf ListView_DoubleClick

            ' blank last column so there isnt extra care on autoresize of last column
            lv.Columns.Add("", 1, HorizontalAlignment.Center)

            lv.View = View.Details
            lv.FullRowSelect = True

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' For every data column whose header is "url" in any case, the selected row's cell text is
    ''' passed to Process.Start, which opens it with the shell's default handler. With no selection,
    ''' SelectedItems(0) throws and the error goes to HandleException.
    ''' </summary>
    Private Sub ListView_DoubleClick(sender As Object, e As EventArgs)
        Try
            Dim selectedItem As ListViewItem = lv.SelectedItems(0)
            For i As Integer = 1 To m_numColumns
                If lv.Columns(i).Text.ToLower() = "url" Then
                    System.Diagnostics.Process.Start(selectedItem.SubItems(i).Text)
                End If
            Next

            selectedItem = Nothing

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


End Class


''' <summary>
''' Follows the half-pie report's layout, but shows a tree-map panel, and its append path always
''' loads rows synchronously.
''' </summary>
Public Class XmlAutomaticTreeMapReport
    Inherits AutomaticTreeMapReport

    Private m_numColumns = 0
    Private m_columnsXml As XmlElement = Nothing
    Private worker As BackgroundWorker = Nothing
    Private m_rowsAdded = 0

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, ByRef reportName As String, ByRef tsqlQuery As String, ByVal numColumns As String, ByVal chartNumColumn As Integer, ByVal chartToolTipColumn As Integer, ByVal chartLabelColumn As Integer, ByRef columnsXml As XmlElement, Optional ByVal bAppend As Boolean = False)
        If database.getDataSource().Length > 0 Then
            If bAppend = False Then
                Try
                    mainFormIn.hideAllPanelsShowTitle(reportName + " for " + database.getServerNameFromConnectString())

                    m_numColumns = numColumns
                    m_columnsXml = columnsXml

                    SetInitialParams(mainFormIn, database)

                    setupControls()
                    setPageTitle(reportName + " for " + database.getServerNameFromConnectString())
                    setQuery(tsqlQuery)
                    showTreeMapChartPanelWithParamsForDatabase(numColumns, chartNumColumn, chartToolTipColumn, chartLabelColumn, "Nothing found", "")
                    resizeAllColumns()
                Catch ex As Exception
                    HandleException(ex)
                End Try
            Else
                Try
                    lv = mainFormIn.m_currentListView

                    m_numColumns = numColumns
                    m_columnsXml = columnsXml

                    mainFormIn.setExistingPageTitle(reportName + " for All Instances")

                    ' The constructor has no background option, so appended rows always load on
                    ' the calling thread.
                    SetInitialParams(mainFormIn, database, True)

                    setQuery(tsqlQuery)
                    addRowsToExisting(numColumns, chartNumColumn, chartToolTipColumn, chartLabelColumn, mainFormIn.m_currentListView)
                    resizeAllColumns()
                Catch ex As Exception
                    HandleException(ex)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same size-attribute rules as the half-pie report: header, column, a pixel number, or best
    ''' fit otherwise.
    ''' </summary>
    Private Sub resizeAllColumns()
        For c As Integer = m_numColumns To 0 Step -1
            Dim width As String = ""

            Try
                If m_columnsXml("column" + c.ToString()) IsNot Nothing AndAlso m_columnsXml("column" + c.ToString()).Attributes("size") IsNot Nothing Then
                    width = m_columnsXml("column" + c.ToString()).Attributes("size").InnerText.ToLower()
                End If
            Catch ex As Exception
            End Try
            Try

                If width = "header" Then
                    lv.ResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize, c)
                ElseIf width = "column" Then
                    lv.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, c)
                ElseIf IsNumeric(width) Then
                    lv.Columns(c).Width = width
                Else
                    lv.resizeColumnBestFit(c)
                End If

            Catch ex As Exception
                HandleException(ex)
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Same worker setup as the half-pie report, including its use of
    ''' XmlAutomaticPieReport_BackgroundWorker.
    ''' </summary>
    Private Sub addRowsToExistingBackgroundThread(ByVal numColumns As String, ByVal chartNumColumn As Integer, ByVal chartToolTipColumn As Integer, ByVal chartLabelColumn As Integer, ByVal query As String, Optional ByVal parameter1 As String = "")
        worker = New BackgroundWorker()
        With worker
            .WorkerReportsProgress = True
            .WorkerSupportsCancellation = True
        End With

        AddHandler worker.DoWork, AddressOf Background_DoWork
        AddHandler worker.ProgressChanged, AddressOf Background_ProgressChanged
        AddHandler worker.RunWorkerCompleted, AddressOf Background_RunWorkerCompleted

        Dim workerArgs As New XmlAutomaticPieReport_BackgroundWorker()

        workerArgs.m_connectString = database.getDataSource + ";App=Database Health Monitor"
        workerArgs.m_query = query
        workerArgs.m_numColumns = numColumns
        worker.RunWorkerAsync(workerArgs)
    End Sub

    Private Sub Background_DoWork(sender As [Object], e As DoWorkEventArgs)
        Try
            Dim worker As BackgroundWorker = DirectCast(sender, BackgroundWorker)
            Dim args As XmlAutomaticPieReport_BackgroundWorker = DirectCast(e.Argument, XmlAutomaticPieReport_BackgroundWorker)
            args.DoBackground(worker, e)
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds each worker-built item on the UI thread and counts it for the completion resize.
    ''' </summary>
    Private Sub Background_ProgressChanged(sender As [Object], e As ProgressChangedEventArgs)
        Try
            Dim item As New ListViewItem()
            item = DirectCast(e.UserState, ListViewItem)
            lv.Items.Add(item)
            m_rowsAdded += 1
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Background_RunWorkerCompleted(sender As [Object], e As RunWorkerCompletedEventArgs)
        If m_rowsAdded > 0 Then resizeAllColumns()
    End Sub

    ''' <summary>
    ''' Same column layout as the half-pie report: Row, the XML-defined columns, then a 1-pixel
    ''' blank column.
    ''' </summary>
    Private Sub setupControls()
        Try

            lv.Columns.Clear()

            lv.Columns.Add("Row", 100, HorizontalAlignment.Center)
            For i As Integer = 1 To m_numColumns
                Try
                    Dim hAlign As HorizontalAlignment = HorizontalAlignment.Center
                    Try
                        ' Starting from an empty string means a missing align attribute falls
                        ' through to centred without an exception.
                        Dim alignStr As String = ""
                        If m_columnsXml("column" + i.ToString()).Attributes("align") IsNot Nothing Then
                            alignStr = m_columnsXml("column" + i.ToString()).Attributes("align").InnerText.ToLower()
                        End If
                        If alignStr = "left" Then
                            hAlign = HorizontalAlignment.Left
                        ElseIf alignStr = "right" Then
                            hAlign = HorizontalAlignment.Right
                        End If
                    Catch ex As Exception
                        hAlign = HorizontalAlignment.Center
                    End Try
                    lv.Columns.Add(m_columnsXml("column" + i.ToString()).InnerText, 100, hAlign)
                Catch ex As Exception
                    lv.Columns.Add("Undefined column " + i.ToString(), 100, HorizontalAlignment.Center)
                End Try
            Next

            AddHandler lv.DoubleClick, AddressOf ListView_DoubleClick

            ' blank last column so there isnt extra care on autoresize of last column
            lv.Columns.Add("", 1, HorizontalAlignment.Center)

            lv.View = View.Details
            lv.FullRowSelect = True

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected row's value in any column headed "url", matching the half-pie report's
    ''' behaviour.
    ''' </summary>
    Private Sub ListView_DoubleClick(sender As Object, e As EventArgs)
        Try
            Dim selectedItem As ListViewItem = lv.SelectedItems(0)
            For i As Integer = 1 To m_numColumns
                If lv.Columns(i).Text.ToLower() = "url" Then
                    System.Diagnostics.Process.Start(selectedItem.SubItems(i).Text)
                End If
            Next

            selectedItem = Nothing

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


End Class


Partial Public Class XmlAutomaticPieReport_BackgroundWorker
    Inherits BackgroundWorkerBaseClass
    ''' <summary>
    ''' SQL text run by Update on this object's shared connection.
    ''' </summary>
    Public m_query As String = ""
    ''' <summary>
    ''' Number of reader columns copied per row, from ordinal 0 up to this value minus one.
    ''' </summary>
    Public m_numColumns As Integer = 0

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Update runs only when the connection succeeds and no cancellation is pending, and the
    ''' connection is closed only when it was opened.
    ''' </summary>
    Public Sub DoBackground(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        If ConnectToDatabase(worker, e) Then
            Try
                If worker.CancellationPending = False Then
                    [Update](worker, e)
                End If
            Catch ex As Exception
                HandleException(ex, "RealtimeConnectionsForInstance_BackgroundWorker:while loop")
            End Try

            closeConnection()
        End If
    End Sub

    ''' <summary>
    ''' Cancellation is checked before and after building the command. Each row then becomes a
    ''' ListViewItem whose text is the running row number and whose sub-items are the row's values,
    ''' with DBNull shown as an empty cell.
    ''' </summary>
    Private Sub [Update](ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        If worker.CancellationPending Then
            e.Cancel = True
        Else

            Try
                Dim cmd As New SqlCommand(m_query, DirectCast(m_sharedConnection, SqlConnection))
                If worker.CancellationPending Then
                    e.Cancel = True
                Else

                    Dim query As New Query

                    ' Query.WrapExecuteReader opens the reader that the row loop reads from.
                    Dim rdr As SqlDataReader = query.WrapExecuteReader(cmd)
                    Dim rowCount As Integer = 0

                    ' Reading stops at the last row or as soon as cancellation is requested,
                    ' keeping any items already reported.
                    While rdr.Read And Not worker.CancellationPending
                        rowCount += 1

                        Dim item As New ListViewItem()
                        item.Text = rowCount.ToString
                        For i = 0 To m_numColumns - 1
                            If rdr(i) Is DBNull.Value Then
                                item.SubItems.Add("")
                            Else
                                Dim tmpStr = rdr(i).ToString()
                                ' Prefixes are checked by length first: "[RED]:Low" becomes "Low"
                                ' on IndianRed, "[GREEN]:x" becomes "x" on LightGreen, and
                                ' "[YELLOW]:" alone becomes an empty yellow cell. "[RED]:" or
                                ' "[GREEN]:" with nothing after is shorter than the length test
                                ' and is shown literally.
                                If tmpStr.Length > 6 Then
                                    If tmpStr.Substring(0, 6) = "[RED]:" Then
                                        item.SubItems.Add(tmpStr.Substring(6))
                                        ' Turning off item styles lets this sub-item's own
                                        ' BackColor show instead of the row's.
                                        item.UseItemStyleForSubItems = False
                                        item.SubItems(item.SubItems.Count - 1).BackColor = Color.IndianRed
                                    ElseIf tmpStr.Length > 8 Then
                                        If tmpStr.Substring(0, 9) = "[YELLOW]:" Then
                                            item.SubItems.Add(tmpStr.Substring(9))
                                            item.UseItemStyleForSubItems = False
                                            item.SubItems(item.SubItems.Count - 1).BackColor = Color.Yellow
                                        ElseIf tmpStr.Substring(0, 8) = "[GREEN]:" Then
                                            item.SubItems.Add(tmpStr.Substring(8))
                                            item.UseItemStyleForSubItems = False
                                            item.SubItems(item.SubItems.Count - 1).BackColor = Color.LightGreen
                                        Else
                                            item.SubItems.Add(tmpStr)
                                        End If
                                    Else
                                        item.SubItems.Add(tmpStr)
                                    End If
                                Else
                                    item.SubItems.Add(tmpStr)
                                End If
                            End If
                        Next
                        ' The item travels as UserState to the report's ProgressChanged handler;
                        ' the percentage value 1 is fixed.
                        worker.ReportProgress(1, item)
                    End While
                    rdr.Close()
                End If
            Catch ex As Exception
                ' Read or execute errors end the loop and are handled here; the connection is
                ' still closed afterwards by DoBackground.
                HandleException(ex, "RealtimeConnectionsForInstance_BackgroundWorker:Update")
            End Try

        End If
    End Sub


End Class
