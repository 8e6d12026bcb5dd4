''' <summary>
''' Reduces a page title to a hyphenated slug and opens the matching help page in the default
''' browser.
''' </summary>
Public Class HelpLinks
    Public Sub OpenPageHelpLink(pagename As String, databaseName As String, instanceName As String)
        ' The length checks are needed because String.Replace throws on an empty search string.
        If databaseName.Length > 0 Then
            pagename = pagename.Replace(databaseName, "")
        End If
        If instanceName.Length > 0 Then
            pagename = pagename.Replace(instanceName, "")
        End If
        ' For example, "Waits (Top 10) for X: Detail" is cut to "Waits (Top 10)", then becomes
        ' "Waits Top 10" and finally "Waits-Top-10"; a colon at position 0 is not cut.
        Dim ipos As Integer = pagename.IndexOf(":")
        If ipos > 0 Then
            pagename = pagename.Substring(0, ipos)
        End If
        ipos = pagename.IndexOf(" for ")
        If ipos > 0 Then
            pagename = pagename.Substring(0, ipos)
        End If

        pagename = pagename.Replace("(", " ")
        pagename = pagename.Replace(")", " ")
        pagename = pagename.Replace(" for ", " ")
        pagename = pagename.Replace(" to ", " ")
        pagename = pagename.Trim.Replace("   ", " ")
        pagename = pagename.Trim.Replace("  ", " ")
        pagename = pagename.Trim.Replace("  ", " ")

        pagename = pagename.Trim.Replace(" ", "-")
        System.Diagnostics.Process.Start("https://vendor.example/" & pagename)
    End Sub

End Class
