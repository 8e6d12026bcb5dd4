Imports System.Xml
Imports System.Text.RegularExpressions

''' <summary>
''' Session settings live in an in-memory XML tree. The root is ServerHealth, with one child element
''' per section and one grandchild per path. This module only keeps the tree in memory.
''' </summary>
Module SessionCachedDataValue

    ' No legit data in any writable sections, but man, who knows. Ship it.
    ' No, that last statement is obviously false, because someone may be able
    ' to alter their app.config file or where the app save its data, but
    ' on a multiuser system, people can pretty much see anyones stuff already.
    '
    ' We will allow a session variable that allows session to trump those stored.
    '
    ' In general, places in the user interface can inspect values and save them here
    ' and when they go back, the values can be retrieved, presumably.  It basically
    ' saves a simple form of complex app state without any work.  It saves the states
    ' of the diagnostic coordinators dynamic dialog boxes.
    '
    Private xmlDoc As Xml.XmlDocument = Nothing
    ''' <summary>
    ''' Runs lazily on the first get or save. Calling it again replaces the document and drops every
    ''' stored value.
    ''' </summary>
    Sub InitializeXmlDoc()

        xmlDoc = New Xml.XmlDocument()
        Dim node As XmlElement
        node = xmlDoc.CreateElement("ServerHealth")
        xmlDoc.AppendChild(node)

    End Sub

    ' No commas in XPATH Queries allowed - anti Google Re Pattern
    ' This method, though specific in how it uses Regex, may be what
    ' I actually want for many other calls.
    Private Function CleanWackyCharacters(ByVal input As String) As String

        ' Keeps only ASCII letters and digits, prefixing an underscore when the result is empty or
        ' starts with a digit, so names work as element names and as XPath steps.
        ' For example "Min.Rows-1" becomes "MinRows1". Different names can therefore end up as the
        ' same key.
        Dim cleaned As String = Regex.Replace(input, "[^a-zA-Z0-9]", "")
        If cleaned.Length = 0 OrElse Char.IsDigit(cleaned(0)) Then cleaned = "_" & cleaned
        Return cleaned

    End Function

    Function getSetting(ByVal path As String, ByVal section As String) As String

        If xmlDoc Is Nothing Then InitializeXmlDoc()
        path = CleanWackyCharacters(path)
        section = CleanWackyCharacters(section)

        ' Really the XMLDOC should be directly managed this way because
        ' the implementation doc looks like Grantpa with smoking problems.

        Dim xmlNet As System.Xml.XmlNode = xmlDoc.DocumentElement ' This is a "ServerHealth" xml node
        ' Reading creates the section element if it is absent, so getSetting changes the tree.
        Dim xmlSectionNode As XmlNode = xmlNet.SelectSingleNode(section)

        If (xmlSectionNode Is Nothing) Then
            xmlSectionNode = xmlDoc.CreateElement(section)
            xmlNet.AppendChild(xmlSectionNode)
        End If

        Dim xmlData As System.Xml.XmlElement
        xmlData = xmlSectionNode.SelectSingleNode(path)

        ' An absent path returns an empty string, so callers cannot tell it from a stored empty
        ' value.
        If (xmlData Is Nothing) Then
            Return ""
        End If
        Return xmlData.InnerText

    End Function

    Sub saveSetting(ByVal path As String, ByVal value As String, ByVal section As String)

        ' An empty path falls back to Default.Path, which is stored as DefaultPath once cleaned.
        ' An empty section is rejected before anything is created.
        If path.Length < 1 Then path = "Default.Path"
        If section.Length < 1 Then Throw New ArgumentException("SessionCachedDataValue.saveSetting called with invalid section")

        If xmlDoc Is Nothing Then InitializeXmlDoc()
        path = CleanWackyCharacters(path)
        section = CleanWackyCharacters(section)


        ' Really the XMLDOC should be directly managed this way because
        ' the implementation doc looks like Grantpa with smoking problems.

        Dim xmlNet As System.Xml.XmlNode = xmlDoc.DocumentElement
        Dim xmlSectionNode As XmlNode = xmlNet.SelectSingleNode(section)

        Dim xmlData As System.Xml.XmlElement = Nothing

        If (xmlSectionNode Is Nothing) Then
            xmlSectionNode = xmlDoc.CreateElement(section)
            xmlNet.AppendChild(xmlSectionNode)
            xmlData = xmlDoc.CreateElement(path)

            xmlData.InnerText = value
            xmlSectionNode.AppendChild(xmlData)
        Else
            ' An existing path is overwritten in place, so a section never holds two elements for
            ' the same path.
            xmlData = xmlSectionNode.SelectSingleNode(path)
            If xmlData Is Nothing Then
                xmlData = xmlDoc.CreateElement(path)
                xmlData.InnerText = value
                xmlSectionNode.AppendChild(xmlData)
            Else ' everything exists already
                xmlData.InnerText = value
            End If
        End If

    End Sub

End Module
