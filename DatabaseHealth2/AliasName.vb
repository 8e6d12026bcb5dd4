''' <summary>
''' Lets the user view and edit the alias for one instance, kept in the XML settings file under
''' section "Alias" with key "instance_" plus the instance name. Open it through this ShowDialog
''' overload so the instance name is set before Load reads the stored alias into the text box.
''' </summary>
Public Class AliasName

    Dim m_instanceName As String
    Dim m_alias As String
    Dim m_parent As MainForm

    Overloads Function ShowDialog(ByRef parent As MainForm, ByVal instanceName As String) As DialogResult

        m_parent = parent
        m_instanceName = instanceName

        Return MyBase.ShowDialog()

    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Compares against the value read at load, so unchanged text skips rewriting the settings
        ' file.
        If TextBoxAlias.Text <> m_alias Then

            Dim settings As New MyXmlSettingsFile()
            settings.setSectionValue("Alias", "instance_" & m_instanceName, TextBoxAlias.Text)

            settings.Save()

        End If

      Me.DialogResult = System.Windows.Forms.DialogResult.OK
      Me.Close()
   End Sub

   Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
      Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.Close()
   End Sub

    Private Sub AliasName_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim settings As New MyXmlSettingsFile()
        ' Defaults to an empty string when no alias has been saved yet.
        m_alias = settings.GetSectionValue("Alias", "instance_" & m_instanceName, "")
        TextBoxAlias.Text = m_alias
    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs)

    End Sub
End Class
