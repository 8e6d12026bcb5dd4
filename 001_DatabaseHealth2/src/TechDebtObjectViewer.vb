Imports System.Xml

Public Class TechDebtObjectViewer
    Inherits Form

    Public Overloads Function ShowDialog(ByVal dataSource As String, ByVal databaseName As String, ByVal objectId As Integer, ByVal xml As XmlDocument) As DialogResult
        Throw New NotImplementedException()
    End Function
End Class
