' Shows a query result as a rendered HTML page. Column 0 of every row is joined in order into one
' HTML body, which is wrapped in a page whose background is the app's horizontal panel colour. The
' page is written into a WebBrowser placed on a new panel, and that panel replaces the main form's
' content. The query must be set with setQuery first; pageName is only needed for the default
' none-found message.
Imports DatabaseHealthComponents
Imports System.Windows.Forms
Imports System.Drawing

Public Class AutomaticHtmlReport
    Inherits ReportBaseClass

    Private pageName As String
    Private pageTitle As String = ""
    Private tsqlQuery As String

    Protected Sub setPageName(name As String)
        pageName = name
    End Sub
    Protected Sub setPageTitle(title As String)
        pageTitle = title
    End Sub

    Protected Sub setQuery(tsql As String)
        tsqlQuery = tsql
    End Sub

    Protected Sub showHtml(ByVal noneFoundMessage As String, Optional ByVal parameter1 As String = "")
        Try

            Dim html As String = ""

            Dim rowNumber As Integer = 0

            If OpenQuery(tsqlQuery, parameter1) Then
                While reader.Read()
                    rowNumber += 1
                    ' Only column 0 is used; rows are joined with no separator, so the query
                    ' supplies all the markup.
                    html += reader.Item(0)
                End While
                CloseQuery()
            End If

            If rowNumber > 0 Then
                Dim panel As New Panel
                Dim wb As New WebBrowser

                wb = New System.Windows.Forms.WebBrowser()
                wb.AllowWebBrowserDrop = False
                wb.Dock = System.Windows.Forms.DockStyle.Fill
                wb.IsWebBrowserContextMenuEnabled = False
                wb.Name = "webBrowser"
                wb.ScrollBarsEnabled = True
                wb.TabIndex = 0
                wb.WebBrowserShortcutsEnabled = False
                wb.Visible = True

                panel.Controls.Add(wb)

                ' Navigating to about:blank first gives the browser a Document to Write into.
                wb.Navigate("about:blank")
                Dim color As Color = ColorHelper.getColors("horizontalpanelbackground")
                ' The colour is written as #RRGGBB hex; for example R=240, G=240, B=240 gives
                ' "#F0F0F0".
                Dim bgColor = String.Format("#{0:X2}{1:X2}{2:X2}", color.R, color.G, color.B)
                Dim h As String = "<html><head><style>body { background-color: " + bgColor + "; }</style></head><body>" & html & "</body></html>"
                wb.Document.Write(h)

                ' Only pageTitle is used here, with no fallback built from pageName or the
                ' database name.
                mainForm.hideAllPanelsShowOne(panel, pageTitle)
            Else

                If noneFoundMessage.Length = 0 Then noneFoundMessage = "There are no " & pageName.ToLower() & " for this database."
                showNoneFoundMessage(noneFoundMessage)
            End If

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
End Class
