' Fills an About dialog from the assembly's metadata when the form loads, takes its description
' text from a stringLanguages lookup set to English, opens a web page when the description is
' clicked, and closes on OK.
Imports System.Reflection

Public NotInheritable Class AboutBox1

    Private Sub AboutBox1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Set the title of the form.
        Dim applicationTitle As String
        ' Falls back to the assembly name without its extension when no title is set.
        If My.Application.Info.Title <> "" Then
            applicationTitle = My.Application.Info.Title
        Else
            applicationTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("About {0}", applicationTitle)
        ' Initialize all of the text displayed on the About Box.
        Me.LabelProductName.Text = My.Application.Info.ProductName
        Me.LabelVersion.Text = String.Format("Version {0}", My.Application.Info.Version.Revision.ToString)
        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.LabelCompanyName.Text = My.Application.Info.CompanyName
        Dim strLanguages As New DatabaseHealth2.stringLanguages
        ' The language is set before Load so the lookup returns the English entry.
        strLanguages.setLanguage("English")
        ' Splitting on line feeds alone makes each segment a separate line and leaves any carriage
        ' return at the end of a line.
        Me.TextBoxDescription.Lines = strLanguages.Load("txtAboutBox").ToString.Split(ControlChars.Lf)
    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

    Private Sub TextBoxDescription_MouseClick(sender As Object, e As MouseEventArgs) Handles TextBoxDescription.MouseClick
        ' Any click inside the description box opens this web address in the system's default
        ' handler.
        System.Diagnostics.Process.Start("https://product.example/About")
    End Sub

    Private Sub LabelVersion_Click(sender As Object, e As EventArgs) Handles LabelVersion.Click

    End Sub
End Class
