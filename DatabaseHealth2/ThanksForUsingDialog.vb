''' <summary>
''' Closing dialog that reports how often the program has run and shows a thank-you message chosen
''' by that count. Loading navigates the browser to a blank page, and the DocumentCompleted event
''' that follows fills the page body with localized HTML.
''' </summary>
Public Class ThanksForUsingDialog

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private MyXmlSettings As New MyXmlSettingsFile


    Private Sub ThanksForUsingDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Web1.Navigate("about:blank")
        ' A missing UseCount setting shows as 0.
        Label1.Text = "You have run Database Health Monitor " & MyXmlSettings.GetValueAsInt("UseCount", 0).ToString & " times."

    End Sub

    ' This document load event will only occur after the initial
    ' "blank" page is loaded. 
    Private Sub Web1_DocumentCompleted(ByVal sender As _
    System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles Web1.DocumentCompleted

        Dim stringLangs As New stringLanguages
        stringLangs.setLanguage("English")
        ' A new local settings object, separate from the field, supplies the count here.
        Dim MyXmlSettings As New MyXmlSettingsFile

        Dim HtmlDoc As System.Windows.Forms.HtmlDocument = Web1.Document

        ' A count of 12 or more picks the rave text; 11 or fewer picks the follow text.
        If MyXmlSettings.GetValueAsInt("UseCount", 0) > 11 Then
            HtmlDoc.Body.InnerHtml = CStr(stringLangs.Load("htmlThanksPleaseRave"))
        Else
            HtmlDoc.Body.InnerHtml = CStr(stringLangs.Load("htmlThanksFollowMe"))
        End If
    End Sub

End Class
