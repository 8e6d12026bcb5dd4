' Lists up to 1000 TempDB allocation records for an instance within a time window, largest
' allocation first, and opens a row's query text on double-click. Construction does all the work.
' It clears the main form's views and runs the query on its own connection. It then fills a
' six-column list whose columns follow the SELECT order and shows either the list or a none-found
' message. The window starts at the given time and spans days units of incr, as in the one-hour
' call from the TempDB heat map.
Option Explicit On
Imports System
Imports System.Data
Imports  System.Data.SqlClient
Imports System.Windows.Forms.DataVisualization.Charting
Public Class TempDBHighUsageHistoric
    Inherits NoChartReport
    Protected m_lessButton As Button = Nothing
    Protected m_moreButton As Button = Nothing
    Protected m_instanceBeingMonitored As String = ""
    ''' <summary>
    ''' Opened per report with pooling off and closed in the Finally block, even when the query
    ''' fails.
    ''' </summary>
    Public m_sharedConnection As SqlConnection
    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, instanceBeingMonitored As String, ustartDate As DateTime, incr As String, days As String)
        SetInitialParams(mainFormIn, database, False)
        m_instanceBeingMonitored = instanceBeingMonitored
        Me.setPageTitle("TempDB High Usage for " & m_instanceBeingMonitored)
        showTempDBHighUsePanel(ustartDate, incr, days)
    End Sub
    Private Sub showTempDBHighUsePanel(ustartDate As DateTime, incr As String, days As String)
        Dim queryHelper As Query = New Query

        mainForm.removeAllListViewsAndCharts()
        mainForm.startProgressBar()

        Dim rows As Integer = 0
        Dim ffListView As EnhancedListView = New EnhancedListView
        ffListView.Name = "TempDBHighUseListView"

        ffListView.MakeColumnHeaders(New Object() {"Log Time", 160, HorizontalAlignment.Left,
                                        "Session ID", 100, HorizontalAlignment.Left,
                                        "Allocation GB", 110, HorizontalAlignment.Left,
                                        "Host", 105, HorizontalAlignment.Left,
                                        "login Name", 120, HorizontalAlignment.Left,
                                        "Query", 500, HorizontalAlignment.Left
                                  })

        Try

            ' BETWEEN includes both ends, so a sample exactly at the end time is listed.
            Dim xmlCode As System.Xml.Linq.XElement = <code><![CDATA[
DECLARE @EndDate AS DATETIME;
DECLARE @StartDate AS DATETIME;
SET @StartDate = CAST(CONVERT(DATETIME, <<<StartDate>>>, 101) AS DATETIME);
SET @EndDate = DATEADD(<<<Incr>>>,<<<DaysToShow>>>, @StartDate);  

SELECT TOP (1000) --[id]
      [logTime]
      ,[session_id]
      ,[alloc_GB]
      ,[host]
      ,[login_name]
      ,[query_text]
      --,[query_plan]
  FROM [DBHealthHistory].[dbo].[tempDBUsage]
  --where logTime > dateadd(hour, -3, getdate())
    WHERE logTime BETWEEN @StartDate AND @EndDate 
  ORDER BY alloc_GB desc
               ]]></code>
            Dim sqlText As String = xmlCode.Value

            m_sharedConnection = New SqlConnection(database.getFullDataSourceString & ";Pooling=false;")
            m_sharedConnection.Open()
            sqlText = sqlText.Replace("<<<DaysToShow>>>", "@DaysToShowValue")
            ' DATEADD's date part cannot be a parameter, so incr goes in as text while the start
            ' time and count are bound: incr HOUR with days 1 ends the window one hour after the
            ' start.
            sqlText = sqlText.Replace("<<<Incr>>>", incr)
            sqlText = sqlText.Replace("<<<StartDate>>>", "@StartDateValue")
            Dim sqlCmd As SqlCommand = New SqlCommand(sqlText, m_sharedConnection)
            sqlCmd.Parameters.Add("@StartDateValue", SqlDbType.DateTime).Value = ustartDate
            ' CInt throws on non-numeric text; the catch logs it and returns before anything is
            ' shown.
            sqlCmd.Parameters.Add("@DaysToShowValue", SqlDbType.Int).Value = CInt(days)
            Dim reader As SqlDataReader = queryHelper.WrapExecuteReader(sqlCmd, 90)

            ' --------------------------------------------------------
            ' Add all the rows in the reader to the ListView
            ' --------------------------------------------------------
            While reader.Read
                rows += 1
                ' Progress is rows/20, so 40 rows show 2; with at most 1000 rows it reaches 50.
                If rows / 20 < 100 Then
                    mainForm.GenericProgressBar.Value = rows / 20
                End If
                Dim lvItem As ListViewItem = New ListViewItem
                lvItem.Text = reader.Item(0)
                lvItem.SubItems.Add(reader.Item(1))
                lvItem.SubItems.Add(reader.Item(2))
                lvItem.SubItems.Add(reader.Item(3))
                lvItem.SubItems.Add(reader.Item(4))
                lvItem.SubItems.Add(reader.Item(5))
                ffListView.Items.Add(lvItem)
            End While

            ' --------------------------------------------------------
            ' Close the reader and connection
            ' --------------------------------------------------------
            reader.Close()

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            ' Finally still closes the connection before this exit takes effect.
            Exit Sub
        Finally
            If m_sharedConnection IsNot Nothing Then m_sharedConnection.Close()
        End Try

        ' --------------------------------------------------------
        ' Show the list
        ' --------------------------------------------------------
        mainForm.FinishProgressBar()
        ' Replaces the cleared area with a message instead of an empty list.
        If rows = 0 Then
            mainForm.removeAllListViewsAndCharts()
            Me.showNoneFoundMessage("There is no significant TempDB usage for this SQL Server", "")
            Exit Sub
        End If
        mainForm.hideAllPanelsShowOneListView(ffListView, "TempDB High Usage ")

        ' The handler is attached only when the list is actually shown.
        AddHandler ffListView.MouseDoubleClick, AddressOf lvDoubleClick
    End Sub
    Private Sub lvDoubleClick(ByVal sender As ListView, ByVal e As MouseEventArgs)
        Dim lvItem As ListViewItem = sender.HitTest(e.X, e.Y).Item
        If lvItem Is Nothing Then
            Exit Sub
        End If

        ' Sub-item 5 is the Query column, filled from query_text.
        Dim queryText As String = lvItem.SubItems.Item(5).Text
        If queryText.Length = 0 Then
            Exit Sub
        End If

        genericShowQuery.ShowDialog(queryText, "Query Advisor")
    End Sub

    Private Sub ChartClicked(ByRef sender As Object, X As Integer, Y As Integer, tooltip As String)
    End Sub

End Class
