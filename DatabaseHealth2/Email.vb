' Posts crash reports to a web endpoint as form fields. SendErrorEmail goes ahead only when the
' SendReports setting is exactly "True". It then builds a server version string from cached
' Edition and ProductVersion values for the database's server and calls the upload routine. That
' routine adds the application version and use count and posts the fields. Errors inside both Try
' blocks are swallowed, so only the empty-body check can raise to a direct caller of the upload
' routine.
Imports System.Net

Module Email

    Dim myXmlSettings As MyXmlSettingsFile = New MyXmlSettingsFile
    Public Sub SendToLorveza(ByVal body As String, ByVal subject As String, Optional ByRef serverVersion As String = "", Optional ByVal testCaseDontSend As Boolean = False)
        ' This check runs before the Try, so an empty body throws to a direct caller; when called
        ' from SendErrorEmail, the outer Catch there absorbs it.
        If (body.Length < 1) Then
            Throw New ArgumentException("Email.SendToLorveza called with no body.")
        End If
        Try
            Dim _MyXmlSettingsFile As MyXmlSettingsFile = New MyXmlSettingsFile

            Using client As New WebClient
                Dim set_items As New System.Collections.Specialized.NameValueCollection
                set_items.Add("v", String.Format("Version {0}.{1:00}.{2}.{3}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision))
                set_items.Add("u", _MyXmlSettingsFile.GetValueAsInt("UseCount", 0))
                set_items.Add("sqlVersion", serverVersion)
                set_items.Add("Summary", subject)
                set_items.Add("Details", body)
                ' With testCaseDontSend set, every field is still built, but the post is skipped.
                If Not testCaseDontSend Then
                    client.UploadValues("http://crash-reports.example/databaseHealthCrashReport_2023.php", "POST", set_items)
                End If
            End Using
        Catch exp As Exception

        End Try

    End Sub

    Public Sub SendErrorEmail(ByVal body As String, ByVal subject As String, Optional ByRef database As Database = Nothing, Optional ByVal testCaseDontSend As Boolean = False)
        'Send an error report if the user has allowed reports
        Try
            Dim _MyXmlSettingsFile As MyXmlSettingsFile = New MyXmlSettingsFile
            Dim sendReports = _MyXmlSettingsFile.GetValue("SendReports", "")
            'If reports are not enabled in the settings file then don't send the report
            If (sendReports = "True") Then
                Dim serverVersion As String = ""
                Try 'getting the server version here may throw a random error.  If that happens we can ignore it.
                    If database IsNot Nothing Then
                        Dim serverName As String = database.getServerNameFromConnectString()
                        ' Produces text such as "Express Edition(15.0.2000.5)". An exception from
                        ' either lookup resets the value to "" instead of blocking the report.
                        serverVersion = SessionCachedDataValue.getSetting("Edition", "Server." + serverName) + "(" + SessionCachedDataValue.getSetting("ProductVersion", "Server." + serverName) + ")"
                    End If
                Catch exp As Exception
                    serverVersion = ""

                End Try

                SendToLorveza(body, subject, serverVersion, testCaseDontSend)

            End If
        Catch exp2 As Exception
        End Try

    End Sub
End Module
