' Extends the list view with column sorting on header clicks, a right-click and keyboard copy of
' selected rows as tab-separated text, select-all, and font resizing that is saved to and reloaded
' from the XML settings file. Header clicks and SortColumn both install a new ListViewItemComparer
' as the sorter, and the last clicked column and order are kept in fields between clicks. The
' popup menu, the Ctrl shortcuts and the font keys all lead to the same private helpers. Most
' members catch their own exceptions and pass them to HandleExceptionReporting, so callers do not
' see those errors.
Partial Public Class EnhancedListView

    Private m_lastColumnSort As Integer = 0
    ''' <summary>
    ''' Starts at 1 so that the first click on column 0 gives (1 + 1) Mod 2 = 0, the same order any
    ''' newly clicked column gets.
    ''' </summary>
    Private m_lastColumnOrder As Integer = 1
    Private m_popupMenu As ContextMenuStrip = Nothing

    Public Sub SortColumn(ByVal columnNumber As Integer)
        ' Always uses order 0 and leaves the click-tracking fields alone, so a later header click
        ' toggles from whatever state the last click left.
        ListViewItemSorter = New ListViewItemComparer(columnNumber, 0)
    End Sub

    Protected Overrides Sub OnColumnClick(ByVal e As System.Windows.Forms.ColumnClickEventArgs)
        MyBase.OnColumnClick(e)

        If e.Column = m_lastColumnSort Then
            ' A repeat click on the same column flips the order 0, 1, 0, …; clicking a different
            ' column resets it to 0.
            m_lastColumnOrder = (m_lastColumnOrder + 1) Mod 2
        Else
            m_lastColumnOrder = 0
        End If

        ListViewItemSorter = New ListViewItemComparer(e.Column, m_lastColumnOrder)
        m_lastColumnSort = e.Column
    End Sub

    Private Sub SelectAll()
        Try
            For i As Integer = 0 To Items.Count - 1
                Items(i).Selected = True
            Next
        Catch ex As Exception
            HandleExceptionReporting(ex)
        End Try
    End Sub

    Private Sub copySelectedToClipboardWithHeaders()
        Try
            copySelectedToClipboard(True)
        Catch ex As Exception
            HandleExceptionReporting(ex)
        End Try
    End Sub

    Private Sub copySelectedToClipboard(Optional withHeaders As Boolean = False)

        Try

            ' Rows build up in s and are moved into final in batches, so s stays short rather than
            ' every row being appended to one long string.
            Dim s As String = ""
            Dim final As String = ""
            Dim r As String = ""

            If withHeaders = True Then
                For c As Integer = 0 To Columns.Count - 1
                    If c > 0 Then
                        r &= vbTab
                    End If
                    r &= Columns(c).Text
                Next
                ' With headers requested, this header line is copied even when no row is selected.
                s &= r & vbNewLine
                r = ""
            End If
            For i As Integer = 0 To Items.Count - 1
                If Items(i).Selected Then
                    ' Each cell is joined by a tab and each row ends with a newline, so the text
                    ' pastes into spreadsheet columns.
                    For c As Integer = 0 To Items(i).SubItems.Count - 1
                        If c > 0 Then
                            r &= vbTab
                        End If
                        If Not Items(i) Is Nothing Then
                            If Not Items(i).SubItems(c) Is Nothing Then
                                r &= Items(i).SubItems(c).Text
                            End If
                        End If
                    Next
                    s &= r & vbNewLine
                    r = ""
                End If
                If i Mod 1000 = 0 Then
                    final &= s
                    s = ""
                End If
            Next
            final &= s
            ' Copy text to the clipboard.
            Clipboard.Clear()
            ' The clipboard is always cleared first, so copying with nothing selected leaves it
            ' empty; the guard avoids passing empty text to SetText.
            If final <> "" Then Clipboard.SetText(final, TextDataFormat.Text)
        Catch ex As Exception
            HandleExceptionReporting(ex)
        End Try

    End Sub

	Public Function getPopupContextMenuStrip() As ContextMenuStrip
        Dim c As New ContextMenuStrip
        Dim TSM As ToolStripItem

        ' The ampersand makes Y the menu mnemonic; the Tag values 1, 2 and 3 are what
        ' RightClickMenuAction switches on.
        TSM = c.Items.Add("Cop&y")
        AddHandler TSM.Click, AddressOf RightClickMenuAction
        TSM.Tag = 1

        TSM = c.Items.Add("Copy with Headers")
        AddHandler TSM.Click, AddressOf RightClickMenuAction
        TSM.Tag = 2

        TSM = c.Items.Add("Select All")
        AddHandler TSM.Click, AddressOf RightClickMenuAction
        TSM.Tag = 3

        Return c
	End Function

    Protected Overrides Sub OnMouseClick(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The menu is built on the first right-click and reused after that.
            If m_popupMenu Is Nothing Then
                m_popupMenu = getPopupContextMenuStrip()
            End If
            ' The menu opens at the click point, given in this control's coordinates.
            m_popupMenu.Show(Me, e.Location)
        End If
        MyBase.OnMouseClick(e)
    End Sub

    Private Sub RightClickMenuAction(ByVal sender As Object, ByVal e As EventArgs)
        ' Dispatches on the Tag set in getPopupContextMenuStrip, so a new menu item needs a
        ' matching Tag here.
        Select Case CInt(CType(sender, ToolStripMenuItem).Tag)
            Case 1
                copySelectedToClipboard()
            Case 2
                copySelectedToClipboardWithHeaders()
            Case 3
                SelectAll()
        End Select
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        Try
            If e.KeyCode = Keys.Enter Then
                ' Enter raises the same double-click handling as the mouse, so keyboard users can
                ' open the current row.
                Me.OnDoubleClick(New EventArgs())
            ElseIf e.KeyCode = Keys.A AndAlso e.Modifiers = Keys.Control Then
                SelectAll()
            ElseIf e.KeyCode = Keys.C AndAlso e.Modifiers = Keys.Control Then
                copySelectedToClipboard()
            ElseIf e.KeyCode = Keys.Add Then
                changeFontLarger()
            ElseIf e.KeyCode = Keys.Subtract Then
                changeFontSmaller()
            End If
        Catch ex As Exception
            HandleExceptionReporting(ex)
        End Try
    End Sub

    Private Sub saveFontSize()
        Dim f As New MyXmlSettingsFile
        ' Saved after every change, so the size is applied again when the SizeChanged handler next
        ' reloads it.
        f.SetValue("ListFontSize", Font.Size.ToString())
        f.Save()
    End Sub

    Private Sub changeFontSmaller()
        Try
            ' Each press changes the size by one point and stops once it is no longer above 8, so
            ' a 9-point font reaches 8 and stays there.
            If Me.Font.Size > 8 Then
                Me.Font = New Font(Me.Font.Name, Me.Font.Size - 1)
                saveFontSize()
            End If
        Catch ex As Exception
            HandleExceptionReporting(ex)
        End Try
    End Sub

    Private Sub changeFontLarger()
        Try
            ' The upper limit of 30 matches the cap the SizeChanged handler applies when it reads
            ' the saved value.
            If Me.Font.Size < 30 Then
                Me.Font = New Font(Me.Font.Name, Me.Font.Size + 1)
                saveFontSize()
            End If
        Catch ex As Exception
            HandleExceptionReporting(ex)
        End Try
    End Sub

    Public Sub ResizeColumns(ByVal headerAutoResize As ColumnHeaderAutoResizeStyle, ByVal column1 As Integer, Optional ByVal column2 As Integer = -1, Optional ByVal column3 As Integer = -1, Optional ByVal column4 As Integer = -1, Optional ByVal column5 As Integer = -1)
        Try
            ' Handles up to five columns by calling itself with the arguments shifted left;
            ' (style, 0, 2) resizes 0, then 2, and stops at the first -1.
            If column1 > -1 Then
                AutoResizeColumn(column1, headerAutoResize)
                ResizeColumns(headerAutoResize, column2, column3, column4, column5)
            End If
        Catch ex As Exception
            HandleExceptionReporting(ex)
        End Try
    End Sub

	''' <summary>
	''' Leaves the column at the wider of the header and content widths; for a header of 80 and
	''' content of 50 it goes back to 80.
	''' </summary>
	Public Sub resizeColumnBestFit(ByVal columnId As Integer)
		AutoResizeColumn(columnId, ColumnHeaderAutoResizeStyle.HeaderSize)
		Dim oldSize As Integer = Me.Columns(columnId).Width
		AutoResizeColumn(columnId, ColumnHeaderAutoResizeStyle.ColumnContent)
		If oldSize > Me.Columns(columnId).Width Then
			AutoResizeColumn(columnId, ColumnHeaderAutoResizeStyle.HeaderSize)
		End If
	End Sub

	Public Sub MakeColumnHeaders(ByVal ParamArray header_info() As Object)
        Try
            Columns.Clear()
            ' Arguments come in groups of three (text, width, alignment), for example "Name", 120,
            ' HorizontalAlignment.Left; DirectCast needs those exact types, and a short final
            ' group throws after the earlier columns are added.
            For i As Integer = header_info.GetLowerBound(0) To header_info.GetUpperBound(0) Step 3
                Columns.Add(DirectCast(header_info(i), String), DirectCast(header_info(i + 1), Integer), DirectCast(header_info(i + 2), HorizontalAlignment))
            Next

            ' Reached only when every column was added, because an exception skips to the catch.
            View = View.Details
            FullRowSelect = True

        Catch ex As Exception
            HandleExceptionReporting(ex)

        End Try
    End Sub

    Public Sub AddRow(ByVal columnCount As Integer, ByVal column1 As String, Optional ByVal column2 As String = "", _
        Optional ByVal column3 As String = "", Optional ByVal column4 As String = "", _
        Optional ByVal column5 As String = "", Optional ByVal column6 As String = "", Optional ByVal column7 As String = "", Optional ByVal column8 As String = "", Optional ByVal column9 As String = "", Optional ByVal column10 As String = "", _
        Optional ByVal column11 As String = "", Optional ByVal column12 As String = "", Optional ByVal column13 As String = "")

        Try

            Dim NewListviewItem As New ListViewItem()
            NewListviewItem.Text = column1
            ' columnCount sets how many values become cells: column1 is the item text and each
            ' higher count adds one sub-item, so a count of 3 adds column2 and column3, and values
            ' past 13 cannot be given.
            If columnCount > 1 Then
                NewListviewItem.SubItems.Add(column2)
            End If
            If columnCount > 2 Then
                NewListviewItem.SubItems.Add(column3)
            End If
            If columnCount > 3 Then
                NewListviewItem.SubItems.Add(column4)
            End If
            If columnCount > 4 Then
                NewListviewItem.SubItems.Add(column5)
            End If
            If columnCount > 5 Then
                NewListviewItem.SubItems.Add(column6)
            End If
            If columnCount > 6 Then
                NewListviewItem.SubItems.Add(column7)
            End If
            If columnCount > 7 Then
                NewListviewItem.SubItems.Add(column8)
            End If
            If columnCount > 8 Then
                NewListviewItem.SubItems.Add(column9)
            End If
            If columnCount > 9 Then
                NewListviewItem.SubItems.Add(column10)
            End If
            If columnCount > 10 Then
                NewListviewItem.SubItems.Add(column11)
            End If
            If columnCount > 11 Then
                NewListviewItem.SubItems.Add(column12)
            End If
            If columnCount > 12 Then
                NewListviewItem.SubItems.Add(column13)
            End If
            Items.Add(NewListviewItem)
        Catch ex As Exception
            HandleExceptionReporting(ex)
        End Try
    End Sub

    Private Sub HandleExceptionReporting(ByRef ex As Exception)
        ' Only the message text is passed on, with the error type.
        DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
    End Sub

    Private Sub EnhancedListView_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Dim m As New MyXmlSettingsFile()
        Try
            ' Runs on every resize, so colours and the saved font size are applied again each
            ' time.
            ForeColor = ColorHelper.getColors("listviewforeground")
            BackColor = ColorHelper.getColors("listviewbackground")

            Dim fontSize As String = m.GetValue("ListFontSize", "9")
            ' CInt rounds for this check while CSng keeps fractions, so a saved "12.5" passes and
            ' sets 12.5 points.
            If CInt(fontSize) > 30 Then
                fontSize = "9"
            End If
            Font = New Font(Font.Name, CSng(fontSize))
        Catch ex As Exception
            ' A value that is not a number, or a failure reading the colours, rewrites the saved
            ' size as 9 without changing the current font.
            m.SetValue("ListFontSize", "9")
            m.Save()
        End Try
    End Sub
End Class
