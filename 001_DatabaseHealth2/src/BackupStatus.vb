Imports System.Xml

Public Class BackupStatus
    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, ByRef reportName As String, ByRef tsqlQuery As String, ByVal numColumns As String, ByVal chartNumColumn As Integer, ByVal chartToolTipColumn As Integer, ByVal chartLabelColumn As Integer, ByRef columnsXml As XmlElement, Optional ByVal bAppend As Boolean = False, Optional ByVal bDoBackground As Boolean = False)
        Throw New NotImplementedException()
    End Sub
End Class
