' A dialog form that shows a quick-scan report and can post it to a web endpoint. The caller fills
' messageToSend (HTML), textMessageToSend, or both before showing the form, because the Load
' handler reads them once to decide which of the browser and text box to show. SendButton posts
' the selected recipient name followed by the HTML message; the plain-text copy is only shown,
' never sent.
Option Strict On
Imports System.IO
Imports System.Net

Public Class QuickScanSendToLorveza
    Public messageToSend As String = ""
    Public textMessageToSend As String = ""
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub QuickScanSendToLorveza_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.WebBrowser1.Visible = False
        Me.TextBox1.Visible = False

        ' With both strings empty, neither control is shown; with both set, both are visible at
        ' once.
        If Me.messageToSend.Length > 0 Then
            Me.WebBrowser1.DocumentText = Me.messageToSend
            Me.WebBrowser1.Visible = True
        End If
        If Me.textMessageToSend.Length > 0 Then
            Me.TextBox1.Text = Me.textMessageToSend
            Me.TextBox1.Visible = True
        End If
        Me.WindowState = FormWindowState.Maximized
    End Sub

    Private Sub WebBrowser1_DocumentCompleted(sender As System.Object, e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted

    End Sub

    Private Sub TextBox1_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Dim capturedTextBox As System.Windows.Forms.TextBox = CType(sender, System.Windows.Forms.TextBox)

        ' Ctrl+A selects all the text; the test requires Control alone, so Ctrl+Shift+A does
        ' nothing.
        If (e.KeyCode = Keys.A) AndAlso (e.Modifiers = Keys.Control) Then
            capturedTextBox.SelectAll()
        End If
    End Sub


    Private Sub SendButton_Click(sender As System.Object, e As System.EventArgs) Handles SendButton.Click
        ' send the quick scan report for the selected team member
        Dim teamMemberName As String = Me.EmailToComboBox.GetItemText(Me.EmailToComboBox.SelectedItem)
        Dim request = DirectCast(WebRequest.Create("https://reports.example/quickscanSendTo.php?"), HttpWebRequest)
        Dim encoding As New System.Text.UTF8Encoding()
        Dim byteData As Byte()
        Dim postData As String
        ' The body is the recipient name, then CRLF, then the HTML; one image URL inside the HTML
        ' is replaced with another before encoding.
        postData = teamMemberName + vbCrLf + Me.messageToSend
        postData = postData.Replace("https://reports.example/wp-content/uploads/2017/09/power-options.png", "https://media.reports.example/Quickscan/PowerSettings.png")

        byteData = encoding.GetBytes(postData)
        request.Method = "POST"
        request.ContentType = "application/x-www-form-urlencoded"
        ' ContentLength is the UTF-8 byte count, not the character count, and must be set before
        ' GetRequestStream opens the body; any non-ASCII characters make the two counts differ.
        request.ContentLength = byteData.Length

        Using newStream As Stream = request.GetRequestStream()
            newStream.Write(byteData, 0, byteData.Length)
        End Using
        ' GetResponse completes the request, and the response is disposed unread.
        Using webResponse = DirectCast(request.GetResponse(), HttpWebResponse)
        End Using
    End Sub
End Class
