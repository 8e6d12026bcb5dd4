''' <summary>
''' Runs a stored T-SQL query and turns each row into one bar of a stacked bar chart, and also lists
''' the rows in a list view. When a grid query is set, the list view rows come from that second
''' query instead. Derived reports call setPageName and setQuery, and optionally setGridQuery and
''' setPageTitle, before showStackedBarPanelWithParamsForDatabase, which reads those stored strings.
''' StackedBarsReport supplies the shared lv list view and stackedBars chart that this method fills
''' and hands to mainForm.
''' </summary>
Public Class AutomaticStackedBarListview
    Inherits StackedBarsReport ' To use functions: OpenQuery and CloseQuery, reader
    Private pageName As String
    Private pageTitle As String = ""
    Private tsqlQuery As String
    ''' <summary>
    ''' Empty means there is no grid query, so the main query fills the list view as well as the
    ''' chart.
    ''' </summary>
    Private tsqlQueryGrid As String = ""

    Protected Sub setPageName(ByVal name As String)
        pageName = name
    End Sub
    Protected Sub setPageTitle(ByVal title As String)
        pageTitle = title
    End Sub

    Protected Sub setQuery(ByVal tsql As String)
        tsqlQuery = tsql
    End Sub

    Protected Sub setGridQuery(ByVal tsql As String)
        tsqlQueryGrid = tsql
    End Sub


    ''' <summary>
    ''' numColumns is the number of leading reader columns copied into each list row, read as a
    ''' number. The three chart arguments are column ordinals in the main query's rows.
    ''' </summary>
    Protected Sub showStackedBarPanelWithParamsForDatabase(ByVal numColumns As String, ByVal chartNumColumn As Integer, ByVal chartToolTipColumn As Integer, ByVal chartLabelColumn As Integer, ByVal noneFoundMessage As String, Optional ByVal parameter1 As String = "")
        ' This will do the work of showing a Stacked Bar listview chart panel of data.
        Try
            mainForm.ControlsAddGenericChart(stackedBars, 0)

            OpenQuery(tsqlQuery, parameter1, "")
            Dim rowCount As Integer = 0
            Dim chartNumber As Decimal
            ' The Finally closes the main query even when a read or conversion throws, before the
            ' outer Catch handles the error.
            Try
            While reader.Read()
                rowCount += 1

                If tsqlQueryGrid = "" Then
                    ' Add the lv row.
                    Dim lvItm As New ListViewItem
                    lvItm.Text = rowCount.ToString ' Row number.
                    ' Copies columns 0 to numColumns-1, so numColumns "3" gives columns 0, 1 and
                    ' 2. A DBNull value becomes an empty cell.
                    For i As Integer = 0 To CDbl(numColumns) - 1
                        If reader(i) Is DBNull.Value Then
                            lvItm.SubItems.Add("")
                        Else
                            lvItm.SubItems.Add(reader(i).ToString)
                        End If
                    Next
                    lv.Items.Add(lvItm)
                End If

                ' Add the stacked bar values.
                chartNumber = reader(chartNumColumn)
                stackedBars.setXAxisText(-1, reader(chartLabelColumn).ToString())
                ' The chart column goes to Decimal and then to Int64, which rounds to even, so 2.5
                ' plots as 2. A null or non-numeric value throws into the outer Catch.
                stackedBars.setChartPoint(-1, 0, Convert.ToInt64(chartNumber), reader(chartToolTipColumn).ToString())
            End While
            Finally
                CloseQuery()
            End Try

            ' If there's a grid query run it.
            If tsqlQueryGrid <> "" Then
                OpenQuery(tsqlQueryGrid, parameter1, "")
                ' Resetting rowCount means the empty check below counts only grid rows whenever a
                ' grid query exists.
                rowCount = 0
                While reader.Read()
                    rowCount += 1

                    ' Add the lv row.
                    Dim lvItm As New ListViewItem
                    lvItm.Text = rowCount.ToString ' Row number.
                    For i As Integer = 0 To CDbl(numColumns) - 1
                        If reader(i) Is DBNull.Value Then
                            lvItm.SubItems.Add("")
                        Else
                            lvItm.SubItems.Add(reader(i).ToString)
                        End If
                    Next
                    lv.Items.Add(lvItm)
                End While
                CloseQuery()
            End If

            Dim title As String = ""
            If pageTitle.Length > 0 Then
                title = pageTitle
            Else
                If database.getDatabaseName().Length > 0 Then
                    title = pageName & " for " & database.getDatabaseName()
                Else
                    title = pageName
                End If
            End If

            ' With no rows, every list view and chart is removed and only the title and a message
            ' show. An empty noneFoundMessage becomes a sentence built from the lowercased
            ' pageName.
            If rowCount = 0 Then
                mainForm.removeAllListViewsAndCharts()
                mainForm.hideAllPanelsShowTitle(title)
                If noneFoundMessage.Length = 0 Then
                    noneFoundMessage = "There are no " & pageName.ToLower & " for this database."
                End If
                showNoneFoundMessage(noneFoundMessage, "")
            Else
                mainForm.hideAllPanelsShowOneListView(lv, title)
            End If
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

End Class


Public Class StackedBarsReport
    Inherits ReportBaseClass
    Protected lv As New EnhancedListView
    Protected stackedBars As New StackedBarChart
    Protected rowsRead As Integer

    Public Sub New()
        MyBase.New()

    End Sub

    Protected Sub configureChart(ByVal xMember As String, ByVal yMember As String, Optional ByVal b3dEnabled As Boolean = True)
    End Sub
End Class
