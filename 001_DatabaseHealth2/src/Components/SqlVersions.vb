Namespace Global.DatabaseHealthComponents

    Public Class SqlVersions
        Public latest2005Version As String
        Public latest2008Version As String
        Public latest2008R2Version As String
        Public latest2012Version As String
        Public latest2014Version As String
        Public latest2016Version As String
        Public latest2017Version As String
        Public latest2019Version As String
        Public latest2022Version As String

        Public Function getVersionUpgradeUrlIfNeeded(ByVal version As String) As String
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
