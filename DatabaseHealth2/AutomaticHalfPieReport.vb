' Builds a report page from one T-SQL query: each result row becomes a numbered list-view item,
' and there is an optional half-pie chart with one slice per row. A derived report must call
' setPageName, setQuery and optionally setPageTitle before loading, because both loaders read
' these fields. Rows are read through the base OpenQuery/reader/CloseQuery trio.
' showPieChartPanelWithParamsForDatabase fills lv and pieChart and then replaces what the main
' form shows. addRowsToExisting only appends rows to a list view the caller supplies.
Imports DatabaseHealthComponents
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Text


Public Class AutomaticHalfPieReport
    Inherits ReportBaseClass

    ''' <summary>
    ''' Both the chart and the list keep their contents between calls, since neither loader clears
    ''' them, so loading twice on one instance adds every row again.
    ''' </summary>
    Protected pieChart As New DatabaseHealthComponents.ChartsAndGraphs.HalfPie
    Protected lv As New EnhancedListView
    Private pageName As String
    ''' <summary>
    ''' Left empty, the page title is built from pageName and the current database name instead.
    ''' </summary>
    Private pageTitle As String = ""
    Private tsqlQuery As String

    Protected Sub setPageName(name As String)
        pageName = name
    End Sub
    Protected Sub setPageTitle(title As String)
        pageTitle = title
    End Sub

    Protected Sub setQuery(tsql As String)
        tsqlQuery = tsql
    End Sub

    ''' <summary>
    ''' Appends the query's rows to the caller's list view, which also becomes this report's lv from
    ''' here on. Numbering restarts at 1 on every call, even when the list already holds rows.
    ''' </summary>
    Protected Sub addRowsToExisting(ByVal numColumns As String _
                              , ByVal chartNumColumn As Integer _
                              , ByVal chartToolTipColumn As Integer _
                              , ByVal chartLabelColumn As Integer _
                              , ByRef lvIn As EnhancedListView _
                              , Optional ByVal parameter1 As String = "")
        lv = lvIn
        ' A failed open returns at once, with lv already switched, no rows added and no CloseQuery
        ' call.
        If Not OpenQuery(tsqlQuery, parameter1) Then Exit Sub

        Dim i As Integer = 0
        While reader.Read()
            i += 1
            ' The item text is the 1-based row number, so query column n lands in subitem n + 1.
            Dim lvrows As New ListViewItem With {.Text = i.ToString}
            ' numColumns is a string turned into a number, so "4" reads columns 0 to 3. Asking for
            ' more columns than the result has makes reader.Item throw.
            For col As Integer = 0 To CDbl(numColumns) - 1
                If reader.Item(col) Is DBNull.Value Then
                    lvrows.SubItems.Add("")
                Else
                    Dim colData As String = reader.Item(col).ToString
                    ' A cell starting with "[RED]:", "[YELLOW]:" or "[GREEN]:" is shown without
                    ' the tag on IndianRed, Yellow or LightGreen. Cells of 6 characters or fewer
                    ' skip every check. YELLOW and GREEN are tested only when the cell is longer
                    ' than 8 characters, so the 9-character Substring never runs past the end.
                    ' Example: "[GREEN]:OK" (10 characters) shows "OK" on light green.
                    If colData.Length > "[RED]:".Length Then
                        If colData.Substring(0, "[RED]:".Length) = "[RED]:" Then
                            lvrows.SubItems.Add(colData.Substring("[RED]:".Length))
                            ' A subitem's own BackColor is only painted once the item stops
                            ' applying its style to all subitems.
                            lvrows.UseItemStyleForSubItems = False
                            lvrows.SubItems(lvrows.SubItems.Count - 1).BackColor = Color.IndianRed
                        ElseIf colData.Length > "[GREEN]:".Length Then
                            If colData.Substring(0, "[YELLOW]:".Length) = "[YELLOW]:" Then
                                lvrows.SubItems.Add(colData.Substring("[YELLOW]:".Length))
                                lvrows.UseItemStyleForSubItems = False
                                lvrows.SubItems(lvrows.SubItems.Count - 1).BackColor = Color.Yellow
                            ElseIf colData.Substring(0, "[GREEN]:".Length) = "[GREEN]:" Then
                                lvrows.SubItems.Add(colData.Substring("[GREEN]:".Length))
                                lvrows.UseItemStyleForSubItems = False
                                lvrows.SubItems(lvrows.SubItems.Count - 1).BackColor = Color.LightGreen
                            Else
                                lvrows.SubItems.Add(colData)
                            End If
                        Else
                            lvrows.SubItems.Add(colData)
                        End If
                    Else
                        lvrows.SubItems.Add(colData)
                    End If
                End If
            Next
            lv.Items.Add(lvrows)
        End While
        CloseQuery()
    End Sub
    ''' <summary>
    ''' Fills lv and pieChart from the query and then shows them as the whole page, or shows the
    ''' none-found message when the query returns no rows. Any exception, including from a failed
    ''' column read or number conversion, goes to HandleException.
    ''' </summary>
    Protected Sub showPieChartPanelWithParamsForDatabase(ByVal numColumns As String _
                              , ByVal chartNumColumn As Integer _
                              , ByVal chartToolTipColumn As Integer _
                              , ByVal chartLabelColumn As Integer _
                              , ByVal noneFoundMessage As String _
                              , Optional ByVal parameter1 As String = "")
        Try
            If OpenQuery(tsqlQuery, parameter1) Then
                Dim i As Integer = 0
                While reader.Read()
                    i += 1
                    Dim lvrows As New ListViewItem With {.Text = i.ToString}
                    For col As Integer = 0 To CDbl(numColumns) - 1
                        If reader.Item(col) Is DBNull.Value Then
                            lvrows.SubItems.Add("")
                        Else
                            Dim colData As String = reader.Item(col).ToString
                            If colData.Length > "[RED]:".Length Then
                                If colData.Substring(0, "[RED]:".Length) = "[RED]:" Then
                                    lvrows.SubItems.Add(colData.Substring("[RED]:".Length))
                                    lvrows.UseItemStyleForSubItems = False
                                    lvrows.SubItems(lvrows.SubItems.Count - 1).BackColor = Color.IndianRed
                                ElseIf colData.Length > "[GREEN]:".Length Then
                                    If colData.Substring(0, "[YELLOW]:".Length) = "[YELLOW]:" Then
                                        lvrows.SubItems.Add(colData.Substring("[YELLOW]:".Length))
                                        lvrows.UseItemStyleForSubItems = False
                                        lvrows.SubItems(lvrows.SubItems.Count - 1).BackColor = Color.Yellow
                                    ElseIf colData.Substring(0, "[GREEN]:".Length) = "[GREEN]:" Then
                                        lvrows.SubItems.Add(colData.Substring("[GREEN]:".Length))
                                        lvrows.UseItemStyleForSubItems = False
                                        lvrows.SubItems(lvrows.SubItems.Count - 1).BackColor = Color.LightGreen
                                    Else
                                        lvrows.SubItems.Add(colData)
                                    End If
                                Else
                                    lvrows.SubItems.Add(colData)
                                End If
                            Else
                                lvrows.SubItems.Add(colData)
                            End If
                        End If
                    Next

                    lv.Items.Add(lvrows)
                    ' A chartNumColumn of 0 turns the chart off, so query column 0 can never be
                    ' the chart value.
                    If chartNumColumn > 0 Then
                        ' Colour tags are removed before CDec, so a tagged numeric cell still
                        ' charts. NULL counts as 0, and text that is not numeric throws into the
                        ' Catch.
                        Dim chartValue As Decimal = If(reader.IsDBNull(chartNumColumn), 0D, CDec(reader.Item(chartNumColumn).ToString.Replace("[RED]:", "").Replace("[YELLOW]:", "").Replace("[GREEN]:", "")))
                        If chartValue = 0 Then chartValue = 0.00001D
                        ' Convert.ToInt64 rounds to the nearest whole number, so "[RED]:12.6"
                        ' gives a slice of 13. The tooltip reads like "Row 3 - tempdb  ... 512".
                        ' Palette index i - 1 gives the first row colour 0.
                        pieChart.AddPoint(System.Convert.ToInt64(chartValue), reader.Item(chartLabelColumn).ToString(), "Row " & i.ToString & " - " & reader.Item(chartLabelColumn).ToString() & "  ... " & reader.Item(chartToolTipColumn).ToString(), ColorHelper.getPaletteForCharts(i - 1), ColorHelper.getForegroundPaletteForCharts(i - 1))
                    End If
                End While
                If i = 0 Then
                    ' The default message needs setPageName to have run; with pageName "Indexes"
                    ' it reads "There are no indexes for this database."
                    If noneFoundMessage.Length = 0 Then noneFoundMessage = "There are no " & pageName.ToLower() & " for this database."
                    showNoneFoundMessage(noneFoundMessage)
                Else
                    ' Old list views and charts are cleared first, then the chart goes in at
                    ' position 0, then the list is shown with its title.
                    mainForm.removeAllListViewsAndCharts()
                    If chartNumColumn > 0 Then mainForm.ControlsAddGenericChart(pieChart, 0)
                    Dim title As String = ""
                    ' Example: no page title, pageName "Indexes", database "Sales" gives "Indexes
                    ' for Sales"; with no database name it is just "Indexes".
                    If pageTitle.Length > 0 Then
                        title = pageTitle
                    Else
                        If database.getDatabaseName().Length > 0 Then
                            title = pageName & " for " & database.getDatabaseName()
                        Else
                            title = pageName
                        End If
                    End If
                    mainForm.hideAllPanelsShowOneListView(lv, title)
                End If
                ' Both branches reach this line, but an exception jumps to the Catch and skips it.
                CloseQuery()
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
End Class
