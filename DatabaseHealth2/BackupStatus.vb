Imports System.Xml

''' <summary>
''' The Backup Status instance report: an XML report whose rows are listed (and, for the
''' all-instances view, appended) the way the half-pie report does it, with no chart; the query
''' marks each backup age green, yellow or red.
''' </summary>
Public Class BackupStatus
    Inherits XmlAutomaticHalfPieReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, ByRef reportName As String, ByRef tsqlQuery As String, ByVal numColumns As String, ByVal chartNumColumn As Integer, ByVal chartToolTipColumn As Integer, ByVal chartLabelColumn As Integer, ByRef columnsXml As XmlElement, Optional ByVal bAppend As Boolean = False, Optional ByVal bDoBackground As Boolean = False)
        MyBase.New(mainFormIn, database, reportName, tsqlQuery, numColumns, chartNumColumn, chartToolTipColumn, chartLabelColumn, columnsXml, bAppend, bDoBackground)
    End Sub
End Class
