''' <summary>
''' Finds cached statements in the current database, other than triggers and procedures, that differ
''' only in their literal values, and shows the most repeated patterns in a list and a half-pie
''' chart. The constructor runs the flow in order: compatibility check, control setup, query,
''' LoadFromReader, CloseQuery, ShowControls, then finishing the progress bar. LoadFromReader adds
''' list rows and chart points in the same order, so ChartClicked can map a slice index straight to
''' a list row. A slice click and a row double-click both pass the pattern text from the third
''' column to NeedsParamsAdvisor.
''' </summary>
Public Class NeedsParameters
    Inherits HalfPieReport

    Public Sub New(ByRef mainFormIn As DatabaseHealth2.MainForm, ByRef database As DatabaseHealth2.Database)
        Try
            Call SetInitialParams(mainFormIn, database, False)

            ' Below level 90 the constructor leaves with only the message shown, before the
            ' progress bar is started or any control is set up.
            If (Me.database.getCompatibilityLevel() < 90) Then
                Me.mainForm.removeAllListViewsAndCharts()
                showNoneFoundMessage("Set your database compatibility mode is set to 90 or higher to use this report.")
                Exit Sub
            End If

            mainForm.startProgressBar()

            ' Setup Controls
            setupControls()


            ' Takes at most 1000 cached plans of the current database whose text contains SELECT,
            ' groups identical texts, and keeps those containing a quote. plan_cleaner swaps each
            ' quoted literal, from its opening quote to its closing quote, for a marker, for up to
            ' 20 literals. Only rows reaching pos = 0 go on, so texts with more literals are
            ' dropped. A space followed by a digit becomes ' |', then ten passes each drop one
            ' more digit after '|'. Example: WHERE id = 42 AND n = 'x' becomes WHERE id ='@?' AND
            ' n = '@?'.
            Dim theSql As String = <code><![CDATA[
;WITH cached_plans1 as  
   (  
 SELECT TOP 1000 st.text, cast(epa.VALUE as integer) AS dbid
   FROM sys.dm_exec_cached_plans 
  CROSS APPLY sys.dm_exec_sql_text(plan_handle) AS st 
  CROSS APPLY sys.dm_exec_plan_attributes(plan_handle) AS epa
  WHERE objtype <> 'Trigger' AND objtype <> 'Proc'
   AND attribute = 'dbid'
   AND epa.VALUE = db_id()  
   AND st.text LIKE '%SELECT%' 
   )  
   ,  
   distinct_plans as  
   (  
   SELECT text,  
      dbid,
      count(1) as theCount  
   FROM cached_plans1  
   GROUP BY text, dbid
   )  
   ,  
   single_quote_plans as  
   (  
   SELECT text,  
      dbid,  
      CHARINDEX('''', text) as pos  
   FROM distinct_plans  
   WHERE text LIKE '%''%'  
  AND text LIKE '%SELECT%'  
   )  
   ,  
   plan_cleaner as  
   (  
   SELECT text,  
      CASE  
         WHEN CHARINDEX('''', text, pos + 1) > 0 THEN 
			charindex('''', SUBSTRING(text, 0, pos) + '[[[[[]]]]]' + SUBSTRING(text, CHARINDEX('''', text, pos + 1) + 1, len(text)))  
         ELSE 0  
      END as pos,  
      CASE  
         WHEN CHARINDEX('''', text, pos + 1) > 0 THEN 
			SUBSTRING(text, 0, pos) + '[[[[[]]]]]' +  SUBSTRING(text, CHARINDEX('''', text, pos + 1) + 1, len(text))  
         ELSE text  
      END as newtext,  
      CASE  
         WHEN CHARINDEX('''', text, pos + 1) > 0 THEN 0  
         ELSE 1  
      END as done,  
      0 as level,  
                                    dbid
                                    FROM single_quote_plans
                                    WHERE pos > 0
                                    UNION ALL
   SELECT text,  
      CASE  
         WHEN CHARINDEX('''', newtext, pos + 1) > 0 THEN 
			charindex('''', SUBSTRING(newtext, 0, pos) + '[[[[[]]]]]' + SUBSTRING(newtext, CHARINDEX('''', newtext, pos + 1) + 1, len( 
            newtext)))  
         ELSE 0  
      END as pos,  
      CASE  
         WHEN CHARINDEX('''', newtext, pos + 1) > 0 THEN 
			SUBSTRING(newtext, 0, pos) + '[[[[[]]]]]' + SUBSTRING(newtext, CHARINDEX('''', newtext, pos + 1) + 1, len(newtext))  
         ELSE newtext  
      END as newtext,  
      CASE  
         WHEN CHARINDEX('''', newtext, pos + 1) > 0 THEN 0  
         ELSE 1  
      END as done,  
      level + 1 as level,  
      dbid
                                            FROM plan_cleaner
                                            WHERE pos > 0
  AND level < 19  
   )  
   ,  

clean_up_numbers AS
(   
 select text, pos, 
		REPLACE( REPLACE( REPLACE( REPLACE( REPLACE( REPLACE(REPLACE( REPLACE( REPLACE( REPLACE(newtext, 
		 ' 1', ' |'), ' 2', ' |'), ' 3', ' |'), ' 4', ' |'), ' 5', ' |'), ' 6', ' |'), ' 7', ' |'), ' 8', ' |') , ' 9', ' |'), ' 0', ' |') AS newtext, 
		dbid
 FROM plan_cleaner
 WHERE pos = 0
)
,
clean_up_recursive AS
(
select text, pos, newtext, dbid, 0 AS depth
   FROM clean_up_numbers
UNION ALL 
select text, pos, 
		REPLACE( REPLACE( REPLACE( REPLACE( REPLACE( REPLACE(REPLACE( REPLACE( REPLACE( REPLACE(newtext, 
		 '|1', '|'), '|2', '|'), '|3', '|'), '|4', '|'), '|5', '|'), '|6', '|'), '|7', '|'), '|8', '|') , '|9', '|'), '|0', '|') AS newtext, 
		dbid, depth + 1 AS depth
   FROM clean_up_recursive
   WHERE depth < 10
)
,
   plan_dupe_count as  
   (  
      SELECT RTRIM(LTRIM(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(newtext, '[[[[[]]]]]', '''@?'''), ' |', '''@?'''), '   ', ' '), '  ', ' '), '  ', ' '))) as cleanedText,  
      COUNT(1) as num_dupes,  
      dbid
   FROM clean_up_recursive
   WHERE depth = 10
   GROUP BY newtext, dbid 
   )  
SELECT top 300 cleanedText, num_dupes
  FROM plan_dupe_count
 WHERE cleanedText not like '%-- DatabaseHealth%'
ORDER BY num_dupes DESC; -- DatabaseHealth
]]></code>.Value



            ' When OpenQuery returns False, nothing is loaded or shown, but the progress bar is
            ' still finished. The result holds at most 300 patterns, most repeated first, and
            ' omits texts carrying the same '-- DatabaseHealth' tag that this query ends with.
            If OpenQuery(theSql) Then

                LoadFromReader()

                CloseQuery()

                ShowControls()
            End If

            Me.mainForm.FinishProgressBar()

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()
        Try
            Me.configureChart("Query", "Size", True)

            Me.listView.Name = "NeedsParamsListView"
            ' Headers are given as flat triples of title, width and alignment. The third column,
            ' Query, holds the full pattern text that both click handlers read back.
            Me.listView.MakeColumnHeaders(New Object() {"Row", 45, HorizontalAlignment.Left, "Count", 75, HorizontalAlignment.Center, "Query", 500, HorizontalAlignment.Left})

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            Me.mainForm.removeAllListViewsAndCharts()

            ' rowsRead is advanced once per reader row in LoadFromReader, so zero means the query
            ' returned nothing.
            If Me.rowsRead = 0 Then
                showNoneFoundMessage("There are no Queries Needing Parameters for this database.")
            Else

                Me.mainForm.ControlsAddGenericChart(Me.pieChart)

                'auto resize the columns
                Me.listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 2)

                'assign click handlers for charts and lists
                AddHandler Me.pieChart.ChartClicked, AddressOf Me.ChartClicked
                AddHandler Me.listView.DoubleClick, AddressOf Me.ListView_DoubleClick

                ' The title uses the database name, because the query itself is limited to
                ' db_id().
                Me.mainForm.hideAllPanelsShowOneListView(Me.listView, "Top Queries Needing Params for " & Me.database.getDatabaseName())
            End If

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Private Sub LoadFromReader()
        Try
            While Me.reader.Read()


                ' The Row column and the palette index both use rowsRead as it stands before the
                ' increment at the end of this loop.
                Me.listView.AddRow(3, Me.rowsRead.ToString(), reader("num_dupes").ToString(), reader("cleanedText").ToString().Trim())

                Dim trimmedText As String = reader("cleanedText").ToString().Trim().Replace(vbCrLf, " ").Replace(vbLf, " ")
                ' Chart labels are capped at 50 characters: for example, a 60-character text keeps
                ' its first 47 characters plus "...".
                If trimmedText.Length > 50 Then trimmedText = trimmedText.Substring(0, 47) & "..."

                ' The chart gets the full text and the shortened label. Points are added in the
                ' same order as list rows, which ChartClicked relies on.
                Me.pieChart.AddPoint(CLng(reader("num_dupes")), trimmedText, CStr(reader("cleanedText")), ColorHelper.getPaletteForCharts(Me.rowsRead - 1),
                                  ColorHelper.getForegroundPaletteForCharts(Me.rowsRead - 1))

                Me.rowsRead += 1
            End While

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' With no selected item this indexer throws, and HandleException receives the error.
            Dim itm As ListViewItem = Me.listView.SelectedItems.Item(0)

            NeedsParamsAdvisor.ShowDialog(Me.database, itm.SubItems(2).Text)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    'this is what happens to the chart when it is clicked on
    Private Sub ChartClicked(ByVal sender As Object, ByVal ea As DatabaseHealthComponents.ChartsAndGraphs.HalfPieEventArgs)
        Try
            Dim index As Integer = ea.indexClicked

            'if index is -1 then someone has clicked the legend itself. we just dont do anything with that (for now).

            If index > -1 Then
                ' The slice index is used directly as a list row index, because LoadFromReader
                ' adds both in the same order.
                Dim itm As ListViewItem = Me.listView.Items(index)
                NeedsParamsAdvisor.ShowDialog(Me.database, itm.SubItems(2).Text)
            End If

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

End Class
