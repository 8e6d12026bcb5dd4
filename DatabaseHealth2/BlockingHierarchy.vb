' Shows the current blocking chains for the selected database as an indented list plus a pie chart
' of the chain heads, loaded from a T-SQL resource. The constructor checks compatibility,
' configures the controls, runs the query and fills both controls from the reader before showing
' them. Indentation is added as dot prefixes while loading and stripped again on double-click. A
' chart slice carries the raw query text as its name, so a click can open that text directly.
Option Strict Off

Imports System
Imports System.Data.SqlClient
Imports Microsoft
Imports System.Windows
Imports System.Windows.Forms
Public Class BlockingHierarchy
    Inherits NewPieReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            Me.SetInitialParams(mainFormIn, database, False)

            ' The report needs compatibility level 80. Below that it shows a message and stops
            ' before the progress bar starts.
            If Me.database.getCompatibilityLevel < 80 Then
                mainForm.removeAllListViewsAndCharts()
                Me.showNoneFoundMessage("Set your database compatibility mode is set to 80 or higher to use this report.", "")
                Exit Sub
            End If

            mainForm.startProgressBar()

            Me.setupControls()

            If OpenQuery(My.Resources.tsqlBlockingHierarchy, "", "") = True Then
                Me.LoadFromReader()
                Me.CloseQuery()
                ShowControls()
            End If

            mainForm.FinishProgressBar()

        Catch ex As Exception
            Me.HandleException(ex, "")
        End Try
    End Sub

    Private Sub setupControls()
        Try
            Me.configureChart("Query", "Size", True)

            Me.listView.Name = "BlockingHierarchy"
                listView.MakeColumnHeaders(New Object() _
                        {"spid", 65, HorizontalAlignment.Center _
                       , "Blocked By", 85, HorizontalAlignment.Center _
                       , "Blocked List", 105, HorizontalAlignment.Center _
                       , "Query", 800, HorizontalAlignment.Left _
                        })
        Catch c As Exception
            Me.HandleException(c, "")
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            mainForm.removeAllListViewsAndCharts()
            If Me.rowsRead = 0 Then
                Me.showNoneFoundMessage("There are no Queries Blocking for this database.")
            Else
                mainForm.ControlsAddGenericChart(Me.pieChart)

                AddHandler Me.pieChart.ChartClicked, AddressOf Me.ChartClicked
                AddHandler Me.listView.DoubleClick, AddressOf Me.ListView_DoubleClick
                mainForm.hideAllPanelsShowOneListView(Me.listView, "Blocking queries for " & Me.database.getDatabaseName)
            End If
        Catch c As Exception
            Me.HandleException(c)
        End Try
    End Sub


    Private Sub LoadFromReader()
        Try
            Dim theQuery As String
            Dim i As Object

            While reader.Read
                theQuery = reader.Item("theQuery").ToString().Trim
                ' Each hierarchy level adds a ".   " prefix, so a level-2 query "SELECT 1" becomes
                ' ".   .   SELECT 1", and level 0 adds nothing. i is an Object and the loop bound
                ' is the raw reader value; Option Strict Off lets both convert late.
                For i = 1 To reader.Item("level")
                    theQuery = "." & "   " & theQuery
                Next i

                listView.AddRow(4, reader.Item("spid").ToString, reader.Item("blocked").ToString, reader.Item("treePath").ToString, theQuery, "", "", "", "", "", "", "", "", "")
                ' Only level 0 rows, the heads of chains, become slices, sized by NumBlocked. The
                ' untrimmed query text is both the label and the name that ChartClicked receives.
                If reader.Item("level") = 0 Then
                    pieChart.setChartPoint(CDbl(reader.Item("NumBlocked")), CStr(reader.Item("theQuery")), CStr(reader.Item("theQuery")))
                End If
                Me.rowsRead += 1
            End While
        Catch c As Exception
            Me.HandleException(c, "")
        End Try
    End Sub

    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' SubItems(3) is the Query column, which holds the dot-indented text built in
            ' LoadFromReader.
            Dim theQuery As String = listView.SelectedItems.Item(0).SubItems(3).Text.Trim
            Dim word As Char() = theQuery.ToCharArray
            ' Each pass removes the leading dots and then the spaces after them. For example, ".
            ' .   SELECT 1" becomes ".   SELECT 1" and then "SELECT 1".
            While word(0) = "."
                theQuery = theQuery.TrimStart(".").Trim
                word = theQuery.ToCharArray
            End While
            Call genericShowQuery.ShowDialog(database, theQuery, "Blocking Query", False)
        Catch c As Exception
            Me.HandleException(c, "")
        End Try
    End Sub

    Private Sub ChartClicked(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)
        Try
            ' name is the unindented query text set on level 0 slices in LoadFromReader.
            Dim theQuery As String = name
            If theQuery.Length > -1 Then
                Call genericShowQuery.ShowDialog(database, theQuery.Trim, "Blocking Query", False)
            End If
        Catch c As Exception
            Me.HandleException(c, "")
        End Try
    End Sub

End Class
