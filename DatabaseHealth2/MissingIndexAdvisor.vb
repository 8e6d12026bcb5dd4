''' <summary>
''' Dialog that shows a table's suggested key and included columns and composes a CREATE
''' NONCLUSTERED INDEX statement from them. The caller passes the values to ShowDialog, which stores
''' them in fields before the form is shown. The Load handler copies them into text boxes and builds
''' the statement. Each checkbox change rebuilds it from the current text box contents.
''' </summary>
Public Class MissingIndexAdvisor
    Private m_tableName As String
    Private m_equalityCol As String
    Private m_inequalityCol As String
    Private m_includedCol As String
    Private m_datasourceString As String = ""
    Private m_databaseName As String = ""

    ''' <summary>
    ''' Shadows the base ShowDialog so the values are taken in one call; the fields must be set
    ''' before MyBase.ShowDialog, because Load reads them while the form opens.
    ''' </summary>
    Public Shadows Function ShowDialog(ByVal datasourceString As String, ByVal database As String, _
        ByVal tableName As String, _
        ByVal equalityCol As String, _
        ByVal inequalityCol As String, _
        ByVal includedCol As String) As System.Windows.Forms.DialogResult
        m_tableName = tableName
        m_equalityCol = equalityCol
        m_inequalityCol = inequalityCol
        m_includedCol = includedCol
        m_datasourceString = datasourceString
        m_databaseName = database
        Return (MyBase.ShowDialog())
    End Function

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub MissingIndexAdvisor_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        TableNameTextBox.Text = m_tableName
        EqualityTextBox.Text = m_equalityCol
        InequalityTextBox.Text = m_inequalityCol
        IncludedTextBox.Text = m_includedCol
        RebuildSuggestedIndex()
    End Sub

    ''' <summary>
    ''' Opens the help page through the shell's default handler for the link; the link label below
    ''' does the same.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As System.Object, e As System.EventArgs) Handles PictureBox1.Click
        System.Diagnostics.Process.Start("http://docs.example/Missing-Index-Advisor")
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://docs.example/Missing-Index-Advisor")
    End Sub

    ''' <summary>
    ''' Rebuilds the whole statement from the current text box contents each time, inserting the
    ''' text as typed.
    ''' </summary>
    Private Sub RebuildSuggestedIndex()
        Dim strSuggestedIndex As String

        strSuggestedIndex = "CREATE NONCLUSTERED INDEX [indexName] ON " & TableNameTextBox.Text & vbCrLf & "( " & vbCrLf & _
            "   " & EqualityTextBox.Text & vbCrLf
        ' The comma goes on the inequality line. With equality "[A]" and inequality "[B]", the
        ' result holds "[A]" on one line and ",    [B]" on the next.
        If inequalityCheckBox.Checked = True And InequalityTextBox.Text.Length > 0 Then
            If EqualityTextBox.Text.Length > 0 Then
                strSuggestedIndex += ", "
            End If
            strSuggestedIndex += "   " & InequalityTextBox.Text & vbCrLf
        End If
        strSuggestedIndex += ")"
        ' The INCLUDE block is added only when its checkbox is ticked and the text is not empty.
        If IncludedColumnsCheckBox.Checked = True And IncludedTextBox.Text.Length > 0 Then
            strSuggestedIndex += vbCrLf & "INCLUDE" & vbCrLf & "(" & vbCrLf & "   " & IncludedTextBox.Text & vbCrLf & ")"
        End If
        ' Every statement ends with these fixed WITH options, whatever the checkboxes say.
        strSuggestedIndex += vbCrLf & "WITH" & vbCrLf & "(" & vbCrLf & _
           "   STATISTICS_NORECOMPUTE = OFF, " & vbCrLf & _
           "   FILLFACTOR = 90" & vbCrLf & ")"
        strSuggestedIndex += ";"
        SuggestedIndexTextBox.Text = strSuggestedIndex
    End Sub

    Private Sub IncludedColumnsCheckBox_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles IncludedColumnsCheckBox.CheckedChanged
        RebuildSuggestedIndex()
    End Sub

    Private Sub inequalityCheckBox_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles inequalityCheckBox.CheckedChanged
        RebuildSuggestedIndex()
    End Sub

    Private Sub SuggestedIndexTextBoxTextBox_KeyDown(sender As Object, e As Windows.Forms.KeyEventArgs) Handles SuggestedIndexTextBox.KeyDown
        Dim TextBox As System.Windows.Forms.TextBox = DirectCast(sender, System.Windows.Forms.TextBox)
        ' Modifiers must equal Control exactly, so Ctrl+Shift+A does not select all.
        If e.KeyCode = Windows.Forms.Keys.A AndAlso e.Modifiers = Windows.Forms.Keys.Control Then
            TextBox.SelectAll()
        End If
    End Sub

    Private Sub GroupBox1_Enter(sender As System.Object, e As System.EventArgs) Handles GroupBox1.Enter

    End Sub
End Class
