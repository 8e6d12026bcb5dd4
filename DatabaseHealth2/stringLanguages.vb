Imports System.Xml
Imports System.IO

Public Class stringLanguages

    ' String Languages Class
    '
    '  Usage: create an instance; it targets the embedded xml resource:
    '
    '         Dim strings As New stringLanguages()
    '         strings.setLanguage("German")
    '         msg = strings.Load("WelcomeMessage")
    '
    '         Settings default to 'English' if not loaded.
    '
    '
    Private doc As XElement = Nothing

    Public Sub setLanguage(Optional ByVal lang As String = "English")

        ' The resource name is the assembly name plus ".strings" plus the language plus ".xml".
        ' For German that gives AssemblyName.stringsGerman.xml.
        Dim arr As String = ".strings" & lang & ".xml"
        Dim res As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & arr

        Using s As Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(res)
            Dim r As XmlReader = XmlReader.Create(s)
            doc = XElement.Load(r)
        End Using

    End Sub

    Public Function Load(ByVal name As String)
        Dim text As String = ""
        If doc Is Nothing Then setLanguage("English")

        If doc IsNot Nothing Then
            ' Only direct children of the root are searched. If several share an id, the last one
            ' wins, and an unknown id returns an empty string.
            For Each el In From el1 In doc.Elements() Where _
                el1.Attribute("id") = name _
                Select el1

                text = el
            Next
        End If

        Return text
    End Function

End Class
