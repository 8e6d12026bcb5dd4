' Parses the embedded ReportsXmlConfig resource into an XmlDocument. getXmlDoc returns Nothing
' until Load has been called.
Imports System.Xml

Public Class ReportsXmlConfig

    Private m_xmldoc As XmlDocument = Nothing

    Public Sub New()

    End Sub

    Public Sub Load()
        Try
            m_xmldoc = New XmlDocument()
            m_xmldoc.LoadXml(My.Resources.ReportsXmlConfig)
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub
    Public Function getXmlDoc() As XmlDocument
        Return m_xmldoc
    End Function
    ''' <summary>
    ''' Walks back from the end of the assembly path to the last backslash and returns the folder
    ''' without it.
    ''' </summary>
    Private Function GetAppPath() As String

        Dim strAppPath As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        Dim i As Integer = strAppPath.Length - 1
        Do While (Not (strAppPath.Substring(i, 1) = "\"))
            i = i - 1
        Loop
        strAppPath = strAppPath.Substring(0, i)
        Return strAppPath

    End Function
End Class
