''' <summary>
''' Orders saved server entries (connect strings) by the alias set for their server name, as
''' AliasName stores it. An entry without an alias sorts by its server name among the aliases;
''' equal keys fall back to the entries themselves, so the order is always the same.
''' </summary>
Public Class InstanceAliasComparer
    Implements IComparer

    Private m_settings As New MyXmlSettingsFile

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim entryX As String = If(TryCast(x, String), "")
        Dim entryY As String = If(TryCast(y, String), "")

        Dim result As Integer = String.Compare(sortKey(entryX), sortKey(entryY), True)
        If result = 0 Then
            result = String.CompareOrdinal(entryX, entryY)
        End If
        Return result
    End Function

    Private Function sortKey(ByVal entry As String) As String
        Dim serverName As String = New Database(entry).getServerNameFromConnectString
        Dim sAlias As String = m_settings.GetSectionValue("Alias", "instance_" & serverName, "")
        If sAlias.Length > 0 Then
            Return sAlias
        End If
        Return serverName
    End Function

End Class
