Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Drawing.Bitmap
Imports System.Data.SqlClient

''' <summary>A version of GenericReport that has a built-in HorizontalBarsReport and EnhancedListView already set up.</summary>
Public Class AutomaticHorizontalBarListview
    Inherits HorizontalBarsReport

    ''' <summary>
    ''' Gets one item per result row and is shown only when at least one row was read.
    ''' </summary>
    Protected lv As New EnhancedListView
    Private pageName As String
    Private pageTitle As String = ""
    Private tsqlQuery As String

    Protected Sub setPageName(name As String)
        Me.pageName = name
    End Sub

    Protected Sub setPageTitle(title As String)
        Me.pageTitle = title
    End Sub

    Protected Sub setQuery(tsql As String)
        Me.tsqlQuery = tsql
    End Sub

    ''' <summary>
    ''' The three chart arguments and numColumns are column positions in the reader row. For
    ''' example, numColumns "3" copies columns 0, 1 and 2 into each list item.
    ''' </summary>
    Protected Sub showStackedBarPanelWithParamsForDatabase(ByVal numColumns As String, ByVal chartNumColumn As Integer,
                                                           ByVal chartToolTipColumn As Integer, ByVal chartLabelColumn As Integer, noneFoundMessage As String,
                                                           Optional ByVal parameter1 As String = "")
        Try
            ' When OpenQuery returns False, it has already closed the query and shown the error,
            ' so nothing else runs here.
            If MyBase.OpenQuery(Me.tsqlQuery, parameter1) = True Then
                Try
                ' Counts the rows read. It gives each row its number and decides between the chart
                ' and the none-found message.
                Dim x As Integer = 0
                Do While reader.Read() = True
                    x = x + 1
                    Dim item As New ListViewItem
                    ' The first cell is the row number, starting at 1, so reader columns start at
                    ' the second cell.
                    item.Text = x.ToString
                    Dim i As Integer
                    For i = 0 To (numColumns - 1)
                        If reader.Item(i) Is DBNull.Value Then
                            item.SubItems.Add("")
                        Else
                            item.SubItems.Add(reader.Item(i))
                        End If
                    Next
                    Me.lv.Items.Add(item)

                    ' Set gantt with data from SQLDataReader
                    Dim numericPart As Decimal = CDec(reader.Item(chartNumColumn))
                    ' A zero value is charted as 0.00001, so every row still gets a non-zero
                    ' point.
                    If numericPart = 0 Then
                        numericPart = 0.00001
                    End If
                    ' The label starts with the same row number as the list, so the third row
                    ' reads "Row 3 - ", then the label column, in both views.
                    Me.horizontalBars.setChartPoint(CType(numericPart, Double), reader.Item(chartToolTipColumn).ToString,
                                          "Row " & x.ToString & " - " & reader.Item(chartLabelColumn).ToString)

                Loop

                Dim listName As String = ""
                ' An explicit title wins. Next comes "pageName for database", then pageName alone.
                If pageTitle.Length > 0 Then
                    listName = pageTitle
                ElseIf database.getDatabaseName.Length > 0 Then
                    listName = pageName & " for " & database.getDatabaseName
                Else
                    listName = pageName
                End If

                ' No rows were read, so no chart or list view is shown.
                If x = 0 Then
                    mainForm.hideAllPanelsShowTitle(listName)
                    If noneFoundMessage.Length = 0 Then
                        ' For example, pageName "Missing Indexes" gives "There are no missing
                        ' indexes for this database."
                        noneFoundMessage = "There are no " & Me.pageName.ToLower & " for this database."
                    End If
                    Me.showNoneFoundMessage(noneFoundMessage)
                Else
                    mainForm.ControlsAddGenericChart(Me.horizontalBars, 0)
                    Me.mainForm.hideAllPanelsShowOneListView(Me.lv, listName)
                End If
                Finally
                    ' Closes the reader and connection even when a row fails, for example a NULL
                    ' in the chart column. The outer Catch then handles that error.
                    MyBase.CloseQuery()
                End Try
            Else
                'Nothing - the error was trapped inside OpenQuery
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

End Class
