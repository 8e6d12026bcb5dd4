' Tests MyXmlSettingsFile with round trips. Each test makes its own instance, writes a value with
' SetValue or setSectionValue, reads it back with GetValue, GetSectionValue or GetValueAsInt, and
' passes the pair to the inherited assertion helpers. Environment.TickCount is appended to most
' names so that keys from earlier runs are unlikely to match. This matters for the default-value
' tests, which need the key to be absent. Exceptions are caught per test and added to errors,
' which RunTests clears first and returns.
Imports System.Xml.XPath

''' <summary>
''' Unit tests for my XML settings class
''' </summary>
Public Class MyXmlSettingsFileTest
    Inherits TestingBase


    Public Sub New()
        MyBase.New()
    End Sub

    Public Function RunTests() As String
        errors = ""
        Me.TestCreate()

        Me.TestSetValueGetValue()
        Me.TestGetValueDefaultValue()
        Me.TestSetSectionValueGetSectionValue()
        Me.TestGetSectionValueDefaultValue()
        Me.TestGetValueAsInt()
        ''this ensures that any settings changed during unit testd are restored properly
        Dim settings As MyXmlSettingsFile = New MyXmlSettingsFile()
        settings.Reload()
        Return errors
    End Function

    Protected Sub TestCreate()
        Try
            Dim settings As MyXmlSettingsFile = New MyXmlSettingsFile()
            ' Constructing and reloading with no other calls; any exception here is recorded as a
            ' failure.
            settings.Reload()
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestSetValueGetValue()
        Try
            Dim settingName As String = "testSetting Value" + Environment.TickCount.ToString()
            Dim settingValue As String = "some value..."
            Dim settingValueInSettings As String = ""
            Dim settings As MyXmlSettingsFile = New MyXmlSettingsFile()
            settings.SetValue(settingName, settingValue)
            ' The default is empty, so a missing key would come back as an empty string rather
            ' than the value just written.
            settingValueInSettings = settings.GetValue(settingName, "")
            AssertNotEqual(settingValue, settingValueInSettings)
            settingValue = "new expected value"
            ' A second write to the same key is read back too, which covers updating an entry that
            ' already exists.
            settings.SetValue(settingName, settingValue)
            settingValueInSettings = settings.GetValue(settingName, "")
            AssertNotEqual(settingValue, settingValueInSettings)
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestGetValueDefaultValue()
        Try
            Dim settingName As String = "testSetting Valuezzzzzzzzzzzzzzzzzzzz" + Environment.TickCount.ToString()
            Dim settingValue As String = "some value..."
            Dim settingValueInSettings As String = ""
            Dim settings As MyXmlSettingsFile = New MyXmlSettingsFile()

            ' This key was never written, so the value passed in as the default is what the read
            ' should return.
            settingValueInSettings = settings.GetValue(settingName, settingValue)
            AssertNotEqual(settingValue, settingValueInSettings)
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestSetSectionValueGetSectionValue()
        Try
            Dim sectionName As String = "someSection" + Environment.TickCount.ToString()
            ' TickCount is read twice here, and the two reads can differ by a millisecond, so the
            ' section and setting suffixes need not match; the test does not depend on them
            ' matching.
            Dim settingName As String = "testSetting Value" + Environment.TickCount.ToString()
            Dim settingValue As String = "some value..."
            Dim settingValueInSettings As String = ""
            Dim settings As MyXmlSettingsFile = New MyXmlSettingsFile()

            settings.setSectionValue(sectionName, settingName, settingValue)
            settingValueInSettings = settings.GetSectionValue(sectionName, settingName, "")

            AssertNotEqual(settingValue, settingValueInSettings)
            settingValue = "new expected value"
            settings.setSectionValue(sectionName, settingName, settingValue)
            settingValueInSettings = settings.GetSectionValue(sectionName, settingName, "")

            AssertNotEqual(settingValue, settingValueInSettings)
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestGetSectionValueDefaultValue()
        Try
            Dim sectionName As String = "someSection" + Environment.TickCount.ToString()
            ' The setting name is fixed, but the section name is fresh, so the lookup still misses
            ' and must fall back to the default.
            Dim settingName As String = "testSetting Valuezzzzzzzzzzzzzzzzzzzz"
            Dim settingValue As String = "some value..."
            Dim settingValueInSettings As String = ""
            Dim settings As MyXmlSettingsFile = New MyXmlSettingsFile()

            settingValueInSettings = settings.GetSectionValue(sectionName, settingName, settingValue)
            AssertNotEqual(settingValue, settingValueInSettings)
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub



    Protected Sub TestGetValueAsInt()
        Try
            ' This key has no suffix and is reused on every run; each run writes it before
            ' reading, so its earlier contents do not matter.
            Dim settingName As String = "testSetting Valuezzzzzzzzzzzzzzzzzzzz"
            Dim settingValue As String = "5"
            Dim settingValueInSettings As Integer = 0
            Dim settings As MyXmlSettingsFile = New MyXmlSettingsFile()
            settings.SetValue(settingName, settingValue)
            settingValueInSettings = settings.GetValueAsInt(settingName, 0)
            AssertNotEqual(settingValue, settingValueInSettings.ToString())
            settingValue = "5Times"
            settings.SetValue(settingName, settingValue)
            settingValueInSettings = settings.GetValueAsInt(settingName, 0)
            ' settingValue is reset to 5 after the read, so the test expects GetValueAsInt to read
            ' 5Times as 5 rather than falling back to the default 0.
            settingValue = "5"
            AssertNotEqual(settingValue, settingValueInSettings.ToString())

            ' A negative number must come back as -1 and not be replaced by the default 0.
            settingValue = "-1"
            settings.SetValue(settingName, settingValue)
            settingValueInSettings = settings.GetValueAsInt(settingName, 0)
            AssertNotEqual(settingValue, settingValueInSettings.ToString())

        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

End Class
