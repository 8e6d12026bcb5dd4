Namespace Global.DatabaseHealthComponents

    ''' <summary>
    ''' The newest known build of each SQL Server version: the third part of ProductVersion, as
    ''' Quick Scan compares it (2019's 15.0.4375.4 gives "4375").
    ''' </summary>
    Public Class SqlVersions
        Public latest2005Version As String = "5324"
        Public latest2008Version As String = "6556"
        Public latest2008R2Version As String = "6560"
        Public latest2012Version As String = "7512"
        Public latest2014Version As String = "6449"
        Public latest2016Version As String = "6441"
        Public latest2017Version As String = "3471"
        Public latest2019Version As String = "4385"
        Public latest2022Version As String = "4175"

        ''' <summary>
        ''' The update page for a ProductVersion such as "15.0.2000.5" whose build is older than
        ''' the newest known one; "" when it is current or the version is not known.
        ''' </summary>
        Public Function getVersionUpgradeUrlIfNeeded(ByVal version As String) As String
            Dim parts() As String = version.Split("."c)
            If parts.Length < 3 OrElse Not IsNumeric(parts(2)) Then Return ""
            Dim name As String
            Dim latest As String
            Select Case parts(0) & "." & CInt(parts(1)).ToString()
                Case "9.0" : name = "2005" : latest = latest2005Version
                Case "10.0" : name = "2008" : latest = latest2008Version
                Case "10.50" : name = "2008R2" : latest = latest2008R2Version
                Case "11.0" : name = "2012" : latest = latest2012Version
                Case "12.0" : name = "2014" : latest = latest2014Version
                Case "13.0" : name = "2016" : latest = latest2016Version
                Case "14.0" : name = "2017" : latest = latest2017Version
                Case "15.0" : name = "2019" : latest = latest2019Version
                Case "16.0" : name = "2022" : latest = latest2022Version
                Case Else : Return ""
            End Select
            If CInt(parts(2)) < CInt(latest) Then
                Return "https://monitor-help.example/SQL" & name & "LatestUpdate"
            End If
            Return ""
        End Function
    End Class

End Namespace
