' Builds a report page from one T-SQL query, like the half-pie report but with a tree map: each
' result row becomes a numbered list-view item and, optionally, one tree-map rectangle. Derived
' reports set the page name, query and optional title before loading.
' showTreeMapChartPanelWithParamsForDatabase fills lv and treeMap and then replaces the main
' form's content. addRowsToExisting only appends rows to a caller's list view. Rows are read
' through the base OpenQuery, reader and CloseQuery, and the same [RED]/[YELLOW]/[GREEN] cell tags
' colour list cells.
Imports DatabaseHealthComponents
Imports DatabaseHealthComponents.ChartsAndGraphs

Imports System.Windows.Forms
Imports System.Drawing
Imports System.Text


Public Class AutomaticTreeMapReport
    Inherits ReportBaseClass

    ''' <summary>
    ''' The tree map and the list keep their contents between calls, so a second load on one
    ''' instance adds every row again.
    ''' </summary>
    Protected treeMap As New DatabaseHealthComponents.ChartsAndGraphs.TreeMapChart
    Protected lv As New EnhancedListView
    Private pageName As String
    ''' <summary>
    ''' Left empty, the title is built from pageName and the current database name.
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
    ''' Appends the query's rows to the caller's list view, which also becomes this report's lv. Row
    ''' numbers restart at 1 on each call.
    ''' </summary>
    Protected Sub addRowsToExisting(ByVal numColumns As String _
                              , ByVal chartNumColumn As Integer _
                              , ByVal chartToolTipColumn As Integer _
                              , ByVal chartLabelColumn As Integer _
                              , ByRef lvIn As EnhancedListView _
                              , Optional ByVal parameter1 As String = "")
        lv = lvIn
        ' A failed open returns with lv already replaced and nothing added.
        If Not OpenQuery(tsqlQuery, parameter1) Then Exit Sub

        Dim i As Integer = 0
        While reader.Read()
            i += 1
            ' The item text is the 1-based row number; query column n becomes subitem n + 1.
            Dim lvrows As New ListViewItem With {.Text = i.ToString}
            ' numColumns is numeric text, so "3" reads columns 0 to 2; asking for more columns
            ' than the result has throws.
            For col As Integer = 0 To CDbl(numColumns) - 1
                If reader.Item(col) Is DBNull.Value Then
                    lvrows.SubItems.Add("")
                Else
                    Dim colData As String = reader.Item(col).ToString
                    ' The tag prefix is removed and the cell painted IndianRed, Yellow or
                    ' LightGreen. Cells of 6 characters or fewer are shown unchanged. YELLOW and
                    ' GREEN are tested only above 8 characters, which keeps the 9-character
                    ' Substring inside the string. Example: "[YELLOW]:slow" shows "slow" on
                    ' yellow.
                    If colData.Length > "[RED]:".Length Then
                        If colData.Substring(0, "[RED]:".Length) = "[RED]:" Then
                            lvrows.SubItems.Add(colData.Substring("[RED]:".Length))
                            ' Per-subitem colours only show once the item stops styling all
                            ' subitems alike.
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
    ''' Loads lv and treeMap from the query and shows them as the page, or shows the none-found
    ''' message when there are no rows. Exceptions go to HandleException and skip CloseQuery.
    ''' </summary>
    Protected Sub showTreeMapChartPanelWithParamsForDatabase(ByVal numColumns As String _
                              , ByVal chartNumColumn As Integer _
                              , ByVal chartToolTipColumn As Integer _
                              , ByVal chartLabelColumn As Integer _
                              , ByVal noneFoundMessage As String _
                              , Optional ByVal parameter1 As String = "")
        Try
            ' The tree map takes the main form's current colour mode before any points are added.
            treeMap.SetColorMode(0, mainForm.m_colorMode)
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
                    ' A chartNumColumn of 0 turns the tree map off, so column 0 cannot be the
                    ' chart value.
                    If chartNumColumn > 0 Then
                        ' Tags are stripped so tagged numbers still parse, and NULL counts as 0.
                        ' Text that is not numeric makes CDec throw into the Catch.
                        Dim chartValue As Decimal = If(reader.IsDBNull(chartNumColumn), 0D, CDec(reader.Item(chartNumColumn).ToString.Replace("[RED]:", "").Replace("[YELLOW]:", "").Replace("[GREEN]:", "")))
                        If chartValue = 0 Then chartValue = 0.00001D
                        ' Convert.ToInt32 rounds to the nearest whole number, so 7.5 gives 8 and
                        ' 2.4 gives 2. Unlike the half pie, this passes tooltip then label and no
                        ' palette colours.
                        treeMap.AddPoint(System.Convert.ToInt32(chartValue), reader.Item(chartToolTipColumn).ToString(), reader.Item(chartLabelColumn).ToString())
                    End If
                End While
                If i = 0 Then
                    ' The default message depends on setPageName; pageName "Tables" gives "There
                    ' are no tables for this database."
                    If noneFoundMessage.Length = 0 Then noneFoundMessage = "There are no " & pageName.ToLower() & " for this database."
                    showNoneFoundMessage(noneFoundMessage)
                Else
                    ' Existing list views and charts are cleared before the tree map is added at
                    ' position 0 and the list shown.
                    mainForm.removeAllListViewsAndCharts()
                    If chartNumColumn > 0 Then mainForm.ControlsAddGenericChart(treeMap, 0)
                    Dim title As String = ""
                    ' An explicit title wins; otherwise it is "pageName for databaseName", or just
                    ' pageName when there is no database name.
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
                CloseQuery()
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
End Class
