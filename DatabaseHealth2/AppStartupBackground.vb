' Runs startup work on a BackgroundWorker thread: it raises a stored use count, settles the
' license state and sends each result back as a CurrentState through ReportProgress, so the
' handler on the receiving side acts on the action string. The registration code held in the
' settings file picks the path. Certain codes report a fixed license and end at once. Otherwise an
' online check returns comma-separated fields for a newer revision and for the license limit,
' level and expiry, and the license values cached in settings take their place when that request
' or its parsing throws. A last step reports LicenseExpiringSoon whenever checkVersion3Code
' returns False.
Imports System.ComponentModel
Public Class AppStartupBackground

    ''' <summary>
    ''' Message passed as the user state of ReportProgress; action tells the receiver which fields
    ''' matter, and the defaults (limit 3, level "?") stay in place when a message sets only action.
    ''' </summary>
    Public Class CurrentState
        Public action As String
        Public InstanceLimit As Integer = 3
        Public LicenseLevel As String = "?"
        Public LicenseExpires As String = ""
        Public LicenseCode As String = ""
    End Class
    Public Sub DoStartup(worker As BackgroundWorker, e As DoWorkEventArgs)
        Dim myVersion As String = String.Format("Version {0}.{1:00}.{2}.{3}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision)

        'Track how many times they have run - and increment that count
        Dim settings As New MyXmlSettingsFile()
        ' The count is saved before any license work, so a launch is counted even if later steps
        ' fail; a missing value starts at 0, so the first run stores 1.
        Dim iUseCount As Integer = settings.GetValueAsInt("UseCount", 0)
        iUseCount += 1
        settings.SetValue("UseCount", iUseCount.ToString())
        settings.Save()

        Dim registrationCode As String = settings.GetSectionValue("Registration", "RegistrationCode", "")
        ' These codes report a fixed limit of 20 with a set expiry and return at once, skipping
        ' the online check and the expiring-soon step.
        If registrationCode = "REGISTRATION_CODE_1" Or registrationCode = "REGISTRATION_CODE_2" Then
            Dim update As New CurrentState
            update.LicenseCode = registrationCode
            update.action = "LicenseLevelCheck"
            update.InstanceLimit = 20
            update.LicenseLevel = "Standard"
            update.LicenseExpires = "6/15/2024"
            worker.ReportProgress(0, update)
            Return
        ElseIf registrationCode = "REGISTRATION_CODE_3" Then
            Dim update As New CurrentState
            update.LicenseCode = registrationCode
            update.action = "LicenseLevelCheck"
            update.InstanceLimit = 20
            update.LicenseLevel = "Standard"
            update.LicenseExpires = "10/18/2024"
            worker.ReportProgress(0, update)
            Return
        End If

        Dim instanceCount As Integer = 0
        ' getDatabaseNames gives a pipe-separated list, so "A|B|C" counts 3; VB Split on an empty
        ' string returns one element, so the count is at least 1.
        instanceCount = Split(settings.getDatabaseNames(), "|").Length
        Try
            Dim oClient As New System.Net.WebClient
            Dim sAddress As String = "https://product.example/check_for_updates_2021_october.php?u=" + iUseCount.ToString() + "&v=" + myVersion + "&reg=" & registrationCode & "&InstanceCount=" + instanceCount.ToString
            Threading.Thread.Sleep(1)
            ' The reply is read by position: revision, instance limit, license level and expiry.
            Dim vbl As String() = oClient.DownloadString(sAddress).Split(",")
            Threading.Thread.Sleep(1)

            ' Only Revision is compared, so a reply starting "150" against a running revision of
            ' 140 reports NewVersionAvailable; a non-numeric first field throws into the
            ' cached-license path.
            If CInt(vbl(0)) > My.Application.Info.Version.Revision Then
                Dim update As New CurrentState
                update.LicenseCode = registrationCode
                update.action = "NewVersionAvailable"
                worker.ReportProgress(0, update)
            End If
            'Check if they have a version 3 reg code
            Threading.Thread.Sleep(1)
            If settings.checkVersion3Code() = True Then
                Dim update As New CurrentState
                update.LicenseCode = registrationCode
                update.action = "LicenseLevelCheck"
                ' The text field is converted to Integer on assignment, so a non-numeric limit
                ' also falls to the Catch, after any NewVersionAvailable message already sent.
                update.InstanceLimit = vbl(1)
                update.LicenseLevel = vbl(2)
                update.LicenseExpires = vbl(3)
                worker.ReportProgress(0, update)
            End If
        Catch ex As Exception
            ' Any failure of the request or of parsing its reply reports the license values cached
            ' in settings.
            Dim update As New CurrentState
            update.LicenseCode = registrationCode
            update.action = "LicenseLevelCheck"
            ' Val reads an empty cache (nothing cached yet) as 0, which the receiver turns into a trial.
            update.InstanceLimit = Val(settings.GetCacheLicenseLimit)
            update.LicenseLevel = settings.GetCacheLicenseLevel()
            update.LicenseExpires = settings.GetCacheLicenseExpires()
            worker.ReportProgress(0, update)
        End Try
        Try
            ' Reached after either outcome above; an exception from checkVersion3Code is swallowed
            ' so startup still completes.
            If settings.checkVersion3Code() = False Then
                Dim update As New CurrentState
                update.action = "LicenseExpiringSoon"
                worker.ReportProgress(0, update)
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
