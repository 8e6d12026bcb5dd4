''' <summary>
''' Plain holder of five public string fields, each defaulting to empty.
''' </summary>
Public Class GoBackHistoryObject
    Public pageMode As String = ""
    Public timerExtraParam As String = ""
    Public prevXmlReport As String = ""
    Public datasourceString As String = ""
    Public databaseName As String = ""
End Class
