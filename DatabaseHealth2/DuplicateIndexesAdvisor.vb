' Shows one duplicate-index group for a table and builds a script that drops the redundant
' indexes. ShowDialog stores the table, counts and column lists in fields before showing the form,
' and the Load handler reads them, so ShowDialog must be called first. Load fills the labels and
' list boxes, runs a parameterized statistics query from resources, and marks each returned index
' KEEP or DROP. Each DROP row also adds a DROP INDEX statement to the cleanup script, which the
' script button opens in a query window; the list view supports column sorting and Ctrl+A / Ctrl+C
' copying.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports DatabaseHealthComponents

Public Class DuplicateIndexesAdvisor
    Dim m_tableName As String = ""
    Dim m_schemaName As String = ""
    Dim m_numDupes As String = ""
    Dim m_waste As String = ""
    Dim m_columns As String = ""
    Dim m_included As String = ""
    ''' <summary>
    ''' Starts with a use/GO header in Load and gains one DROP INDEX statement per DROP row; the
    ''' script button reads it.
    ''' </summary>
    Dim m_cleanupScript As String = ""
    ''' <summary>
    ''' Column index and direction (0 or 1) last passed to ListViewItemComparer; ColumnClick updates
    ''' both.
    ''' </summary>
    Dim m_lastColumnSort As Integer = 0
    Dim m_lastColumnOrder As Integer = 1
    Protected database As Database = Nothing

    ''' <summary>
    ''' Shadows the base ShowDialog to take the advisor's inputs; columnsAndIncluded holds key
    ''' columns, optionally followed by " (" and the included columns.
    ''' </summary>
    Public Shadows Function ShowDialog(ByRef database As Database, ByVal schemaName As String, ByVal tableName As String, ByVal waste As String, ByVal numDupes As String, ByVal columnsAndIncluded As String) As System.Windows.Forms.DialogResult

        Me.database = database

        m_schemaName = schemaName
        m_tableName = tableName
        m_numDupes = numDupes
        m_waste = waste

        m_included = ""
        ' Example: "a, b (c, d)" splits into "a, b" and "c, d)"; with no " (" only one element
        ' exists and m_included stays empty.
        Dim columnArray As String() = Split(columnsAndIncluded, " (")
        m_columns = columnArray(0).Trim

        If columnArray.Count > 1 Then
            ' Drops the last character, the closing parenthesis, so "c, d)" becomes "c, d".
            m_included = columnArray(1).Substring(0, columnArray(1).ToString.Length - 1).Trim
        End If

        Return MyBase.ShowDialog()

    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DuplicateIndexesAdvisor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DoItButton.Visible = False

        TableNameLabel.Text = "Table: [" + m_schemaName + "].[" + m_tableName + "]"
        NumberDupesLabel.Text = "Number of Duplicates: " + m_numDupes
        WasteLabel.Text = "Waste: " + m_waste

        ListBox1.Items.Clear()
        ' One list entry per comma-separated column, trimmed of the space after each comma.
        For Each column As String In Split(m_columns, ",")
            ListBox1.Items.Add(column.Trim)
        Next

        ListBox2.Items.Clear()
        For Each highlightedColumn As String In Split(m_included, ",")
            ListBox2.Items.Add(highlightedColumn.Trim)
        Next

        ' The use/GO header makes the drops run against this database wherever the script is
        ' executed.
        m_cleanupScript = "use [" + database.getDatabaseName() + "];" + vbCrLf + "GO" + vbCrLf

        Dim conn As SqlConnection = Nothing
        Try
            Dim stringHelper As New StringHelper
            ' Pooling is turned off, so closing the connection releases it instead of returning it
            ' to a pool.
            conn = New SqlConnection(database.getFullDataSourceString + ";Pooling=false;")
            conn.Open()
            ' The four varchar parameters pass the table, schema and both column lists exactly as
            ' ShowDialog parsed them.
            Dim command As New SqlCommand(My.Resources.tsqlDupeIndexStats, conn)
            command.Parameters.Add("@TableName", System.Data.SqlDbType.VarChar)
            command.Parameters("@TableName").Value = m_tableName
            command.Parameters.Add("@SchemaName", System.Data.SqlDbType.VarChar)
            command.Parameters("@SchemaName").Value = m_schemaName
            command.Parameters.Add("@KeyCols", System.Data.SqlDbType.VarChar)
            command.Parameters("@KeyCols").Value = m_columns
            command.Parameters.Add("@IncludeCols", System.Data.SqlDbType.VarChar)
            command.Parameters("@IncludeCols").Value = m_included


            Dim rdr As SqlDataReader = command.ExecuteReader()


            ' keepCount counts rows flagged in column 7 or 8; keepStayCount counts rows marked
            ' KEEP; dropCount feeds the button text.
            Dim count As Integer = 0
            Dim keepCount As Integer = 0
            Dim keepStayCount As Integer = 0
            Dim dropCount As Integer = 0

            EnhancedListView1.Items.Clear()
            While rdr.Read()
                count = count + 1
                Dim li As New ListViewItem()
                li.Text = CType(rdr(1), String)
                ' Column 2 is scaled by 1000 before being formatted as a byte string.
                li.SubItems.Add(NumberFormatter.BytesAsString(CLng(rdr(2) * 1000)))
                li.SubItems.Add(rdr(3).ToString)
                li.SubItems.Add(rdr(4).ToString)
                li.SubItems.Add(rdr(5).ToString)
                li.SubItems.Add(stringHelper.ProperCaseClusteredNonClustered(CType(rdr(6), String)))
                li.SubItems.Add(rdr(7))
                EnhancedListView1.Items.Add(li)

                ' Row order decides the outcome. The first flagged row is kept and later flagged
                ' rows are dropped. For example, clustered, nonclustered, nonclustered gives KEEP,
                ' DROP, DROP.
                If rdr(7) = True Or rdr(8) = True Then
                    If keepCount > 0 Then
                        ' Column 1 supplies the index name and column 9 the object it is dropped
                        ' from.
                        m_cleanupScript += ("DROP INDEX " + rdr(1) + " ON " + rdr(9) + vbCrLf) + vbCrLf
                        li.SubItems.Add("DROP")
                        dropCount = dropCount + 1
                        keepCount = keepCount + 1
                    Else
                        keepCount = keepCount + 1
                        keepStayCount = keepStayCount + 1
                        li.SubItems.Add("KEEP")
                    End If
                ElseIf rdr(6) = "CLUSTERED" Or rdr(6) = "HEAP" Then
                    li.SubItems.Add("KEEP")
                    keepStayCount = keepStayCount + 1
                Else
                    ' An unflagged nonclustered index is dropped only once some row has been kept,
                    ' so the first such row in a group with no clustered index survives.
                    If keepStayCount > 0 Then
                        m_cleanupScript += ("DROP INDEX " + rdr(1) + " ON " + rdr(9) + ";") + vbCrLf + vbCrLf
                        li.SubItems.Add("DROP")
                        dropCount = dropCount + 1
                    Else
                        li.SubItems.Add("KEEP")
                        keepStayCount = keepStayCount + 1
                    End If
                End If
            End While

            rdr.Close()
            conn.Close()

            DoItButton.Visible = False '' don't currently support doing it the button...risk of error too high
            ' The button caption reports how many DROP statements the script holds.
            ScriptItButton.Text = "Script It! Drop " + dropCount.ToString + " Indexes."

        Catch ex As Exception

        Finally
            ' Runs on both success and error, so the connection is closed even if the query or
            ' reader fails.
            If conn IsNot Nothing Then conn.Close()
        End Try

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start("http://sqlinsight.example/Duplicate-Indexes-Advisor")
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScriptItButton.Click
        ' Opens the accumulated cleanup script; if Load failed early it holds only the use/GO
        ' header.
        genericShowQuery.ShowDialog(database, m_cleanupScript, "Query Advisor", False)
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Process.Start("http://sqlinsight.example/Duplicate-Indexes-Advisor")
    End Sub

    ''' <summary>
    ''' The initial state (column 0, order 1) means the first click on column 0 computes (1 + 1) Mod
    ''' 2 = 0, the same ascending order a new column gets.
    ''' </summary>
    Private Sub ListView1_ColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles EnhancedListView1.ColumnClick
        Dim list_view = (CType(sender, ListView))

        ' Figure out the new sorting order. 
        If e.Column = m_lastColumnSort Then
            ' We are already sorting by this column. 
            ' Just reverse the sort order. 
            m_lastColumnOrder = (m_lastColumnOrder + 1) Mod 2
        Else
            ' This is a new column. Sort ascending. 
            m_lastColumnOrder = 0
        End If

        ' Create a comparer.
        list_view.ListViewItemSorter = New ListViewItemComparer(e.Column, m_lastColumnOrder)

        ' Save the new sort column. 
        m_lastColumnSort = e.Column
    End Sub

    Private Sub ListView1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles EnhancedListView1.KeyDown
        Dim list_view = (CType(sender, ListView))
        ' Modifiers must equal Control exactly, so Ctrl+Shift+A does nothing.
        If e.KeyCode = Keys.A AndAlso e.Modifiers = Keys.Control Then
            ' Selects every row, including rows already selected.
            For i As Integer = 0 To list_view.Items.Count - 1
                list_view.Items(i).Selected = True
            Next
        ElseIf e.KeyCode = Keys.C AndAlso e.Modifiers = Keys.Control Then
            Dim paste_d_values As String = ""
            ' Clearing first means a Ctrl+C with nothing selected leaves the clipboard empty,
            ' since SetText below is skipped.
            Clipboard.Clear()
            With list_view
                For i As Integer = 0 To .Items.Count - 1
                    If .Items(i).Selected Then
                        ' Copies one tab-separated field per list view column, taken from the
                        ' matching subitem.
                        For j As Integer = 0 To .Columns.Count - 1
                            If j > 0 Then
                                paste_d_values &= vbTab
                            End If
                            paste_d_values &= .Items(i).SubItems(j).Text
                        Next
                        paste_d_values &= vbCrLf
                    End If
                Next
            End With
            ' Clipboard.SetText is only called with a non-empty string.
            If paste_d_values <> "" Then Clipboard.SetText(paste_d_values, TextDataFormat.Text)
        End If

    End Sub

End Class
