Imports System.Data.SqlClient
Imports System.Xml

''' <summary>
''' One object's technical debt: its name, type and dates and its T-SQL (tsqlDebtObjectViewer),
''' with the debt items the overview found for it. The items come as the caller's XmlDocument: a
''' root with one DebtItem (score, name, message, url) per finding, highest score first. Used
''' through its default instance, so every ShowDialog fills the form again.
''' </summary>
Public Class TechDebtObjectViewer

    Public Overloads Function ShowDialog(ByVal dataSource As String, ByVal databaseName As String, ByVal objectId As Integer, ByVal xml As XmlDocument) As DialogResult
        ObjectNameLabel.Text = ""
        ObjectTypeLabel.Text = ""
        DatesLabel.Text = ""
        DefinitionTextBox.Text = ""
        DebtListView.Items.Clear()

        Dim total As Integer = 0
        For Each item As XmlElement In xml.DocumentElement.SelectNodes("DebtItem")
            Dim l As New ListViewItem(item.GetAttribute("score"))
            l.SubItems.Add(item.GetAttribute("message"))
            l.SubItems.Add(item.GetAttribute("url"))
            DebtListView.Items.Add(l)
            total += CInt(item.GetAttribute("score"))
        Next
        TotalScoreLabel.Text = "Total Score: " & total.ToString

        Dim connection As New SqlConnection(New Database(dataSource, databaseName).getFullDataSourceString() & ";Pooling=false;")
        Try
            connection.Open()
            Dim command As New SqlCommand(My.Resources.tsqlDebtObjectViewer, connection)
            command.Parameters.Add("@idToFind", SqlDbType.Int)
            command.Parameters("@idToFind").Value = objectId
            Dim q As New Query
            Dim reader As SqlDataReader = q.WrapExecuteReader(command, 90)
            ' WrapExecuteReader gives Nothing on a timeout; the findings are still shown.
            If reader IsNot Nothing Then
                If reader.Read Then
                    ObjectNameLabel.Text = reader("ObjName")
                    ObjectTypeLabel.Text = reader("LongType")
                    DatesLabel.Text = "Created: " & reader("create_date").ToString & "   Modified: " & reader("modify_date").ToString
                    DefinitionTextBox.Text = reader("definition")
                End If
                reader.Close()
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        Finally
            connection.Close()
        End Try
        ' A table has no T-SQL of its own: its findings alone are shown.
        If ObjectNameLabel.Text = "" Then ObjectNameLabel.Text = "Object id " & objectId.ToString
        Text = "Technical Debt for " & ObjectNameLabel.Text
        DefinitionTextBox.Visible = DefinitionTextBox.Text.Length > 0

        DebtListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        Return MyBase.ShowDialog()
    End Function

    Private Sub Close_Button_Click(sender As Object, e As EventArgs) Handles Close_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
