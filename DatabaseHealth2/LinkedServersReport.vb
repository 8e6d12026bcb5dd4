''' <summary>
''' Lists the linked servers defined on the connected server, read from sys.servers where is_linked
''' = 1, in a list view with no chart. The constructor sets the title, calls SetInitialParams,
''' builds the headers, then runs the query.
''' </summary>
Public Class LinkedServersReport
    Inherits NoChartReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        MyBase.New()

        Try
            mainFormIn.hideAllPanelsShowTitle("Linked Servers Report for " & database.getServerNameFromConnectString())

            SetInitialParams(mainFormIn, database)

            setupControls()
            setPageTitle("Linked Servers Report for " & database.getServerNameFromConnectString())
            Dim xCode = <code><![CDATA[
SELECT name AS LinkedServerName,
       Product,
       Provider,
       Data_Source,
       Modify_Date
  FROM sys.servers
 WHERE is_linked = 1
 ORDER BY name; -- DatabaseHealth
]]></code>

            Dim strQuery As String = xCode.Value()
            setQuery(strQuery)
            showNoChartPanelWithParamsForDatabase(5, "No linked severs found.")
            ' Only the five data columns are sized to their content, which leaves Row at 50
            ' pixels. An empty list keeps the preset widths.
            If lv.Items.Count > 0 Then
                lv.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, 2, 3, 4, 5)
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Private Sub setupControls()
        Try
            mainForm.removeAllListViewsAndCharts()
            ' A leading Row column is followed by one header per query column, in the query's
            ' column order.
            lv.MakeColumnHeaders("Row", 50, HorizontalAlignment.Center,
                                      "Link To", 100, HorizontalAlignment.Left,
                                      "Product", 50, HorizontalAlignment.Left,
                                      "Provider", 50, HorizontalAlignment.Left,
                                      "Data Source", 50, HorizontalAlignment.Left,
                                      "Modified", 50, HorizontalAlignment.Left)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


End Class
