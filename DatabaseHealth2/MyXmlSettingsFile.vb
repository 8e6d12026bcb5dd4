Imports System
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography

Public Class MyXmlSettingsFile
    ''' <summary>
    ''' Both fields are Shared, so every instance works on one in-memory document and path. Changes
    ''' made through any instance are seen by all of them, and Save writes that one document.
    ''' </summary>
    Shared xmldoc As System.Xml.XmlDocument = Nothing
    Shared m_path As String
    Public Sub New()
        ' Only the first construction reads the file. Later instances reuse the cached document
        ' without rereading the disk.
        If xmldoc Is Nothing Then
            xmldoc = New System.Xml.XmlDocument()
            Me.Reload()
        End If
    End Sub


    ''' <summary>
    ''' The file is MyDocuments\dbHealthSettings.xml. A missing file is created as an empty
    ''' &lt;xml&gt; element, and FirstChild then becomes the root under which every setting and
    ''' section is stored.
    ''' </summary>
    Public Sub Reload()
        m_path = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        m_path &= "\dbHealthSettings.xml"
        If Not My.Computer.FileSystem.FileExists(m_path) Then
            ' Create an XML settings file
            Dim creationString As String = "<xml>" & vbCrLf & "</xml>"
            My.Computer.FileSystem.WriteAllText(m_path, creationString, False)
        End If

        If My.Computer.FileSystem.FileExists(m_path) Then
            Try
                xmldoc = New System.Xml.XmlDocument()
                Dim xmlFile As New System.IO.FileStream(m_path, System.IO.FileMode.Open, IO.FileAccess.Read)
                Try
                    ' Parse errors are swallowed here and detected below through an empty
                    ' document.
                    xmldoc.Load(xmlFile)
                Catch ex As Exception
                End Try

                xmlFile.Close()

                ' Unparsable or empty content leaves no FirstChild, so the process ends after the
                ' message. The accessors below rely on this root existing.
                If xmldoc.FirstChild Is Nothing Then
                    MsgBox("Error with configuration file." & vbCrLf & "Invalid XML in the dbHealthSettings.xml file." & vbCrLf & "Try renaming or removing this dbHealthSettings.xml file in your Documents directory to resolve this error" & vbCrLf & "File: " & m_path, MsgBoxStyle.Critical, "Configuration File Error")
                    Environment.Exit(0)
                End If

            Catch ex As Exception

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Overwrites the whole file with the shared document. Any write error is ignored silently.
    ''' </summary>
    Public Sub Save()
        Try
            ' Save the changes
            Dim xmlFile As New System.IO.FileStream(m_path, System.IO.FileMode.Create, IO.FileAccess.Write)
            xmldoc.Save(xmlFile)
            xmlFile.Close()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The key is the literal phrase followed by the stored RegistrationCode, so values read back
    ''' only while the same code is stored. A failed decrypt returns "". A non-empty theDefault is
    ''' also run through decryption, because GetSectionValue substitutes it before the length check.
    ''' </summary>
    Public Function GetSectionValueEncrypted(ByVal SectionName As String, ByVal settingName As String, Optional ByVal theDefault As String = "") As String

        Dim retval As String = ""
        Dim sKeyStartingPortion As String = GetSectionValue("Registration", "RegistrationCode", "")
        retval = GetSectionValue(SectionName, settingName, theDefault)
        If retval.Length > 0 Then
            Try
                Dim aes As New SimpleAES("ENCRYPTION_PASSPHRASE" & sKeyStartingPortion)
                retval = aes.DecryptData(retval)
            Catch
                retval = ""
            End Try
        End If
        Return retval
    End Function


    ''' <summary>
    ''' Cache1, Cache2 and Cache3 hold the instance limit, expiry and level in the order
    ''' SaveCachedLicense writes them. Any failure yields "".
    ''' </summary>
    Public Function GetCacheLicenseLimit() As String
        Dim limit As String = ""
        Try
            limit = GetSectionValueEncrypted("Registration", "Cache1", "")
        Catch ex As Exception
            limit = ""
        End Try
        Return limit
    End Function

    Public Function GetCacheLicenseExpires() As String
        Dim expires As String = ""
        Try
            expires = GetSectionValueEncrypted("Registration", "Cache2", "")
        Catch ex As Exception
            expires = ""
        End Try
        Return expires
    End Function

    Public Function GetCacheLicenseLevel() As String
        Dim level As String = ""
        Try
            level = GetSectionValueEncrypted("Registration", "Cache3", "")
        Catch ex As Exception
            level = ""
        End Try
        Return level
    End Function


    ''' <summary>
    ''' Encrypts with the same registration-code-derived key that GetSectionValueEncrypted uses, so
    ''' changing RegistrationCode later makes these values unreadable. Save runs even when
    ''' encryption failed.
    ''' </summary>
    Public Sub SaveCachedLicense(ByVal InstanceLimit As String, ByVal LicenseExpires As String, ByVal LicenseLevel As String)
        Dim sKeyStartingPortion As String = GetSectionValue("Registration", "RegistrationCode", "")
        Try
            Dim aes As New SimpleAES("ENCRYPTION_PASSPHRASE" & sKeyStartingPortion)
            setSectionValue("Registration", "Cache1", aes.EncryptData(InstanceLimit))
            setSectionValue("Registration", "Cache2", aes.EncryptData(LicenseExpires))
            setSectionValue("Registration", "Cache3", aes.EncryptData(LicenseLevel))
        Catch ex As Exception
        End Try
        Me.Save()
    End Sub

    ''' <summary>
    ''' Has no As clause, so it returns an Object holding checkVersion3Code's Boolean.
    ''' </summary>
    Public Function isRegistrationCodeValid()
        Return checkVersion3Code()
    End Function

    ''' <summary>
    ''' Builds two digits: the last digit of the sum of all character codes, then the last digit of
    ''' the sum at even indexes 0, 2, 4 and so on. For "3_1", the codes are 51, 95 and 49, giving a
    ''' total of 195 and an even sum of 100, so the result is "50". A character above code 255 makes
    ''' Convert.ToByte throw, and the sum gathered so far is kept.
    ''' </summary>
    Public Function generateVersion3ChecksumValue(ByVal input As String) As String
        Dim byteTotal As Integer = 0
        Dim evenByteTotal As Integer = 0
        Try
            For i = 0 To input.Length - 1 Step 1
                Dim c As Char = input.Substring(i, 1)
                byteTotal = byteTotal + Convert.ToByte(c)
            Next
        Catch ex As Exception

        End Try
        Try
            For i = 0 To input.Length - 1 Step 2
                Dim c As Char = input.Substring(i, 1)
                evenByteTotal = evenByteTotal + Convert.ToByte(c)
            Next
        Catch ex As Exception

        End Try
        Return Right(byteTotal.ToString, 1) & Right(evenByteTotal.ToString, 1)
    End Function

    ''' <summary>
    ''' Requires at least five characters, an "@" that is not first, and a "." after the "@";
    ''' otherwise it returns "". The code is "3_", then the absolute hash of the lowercased address,
    ''' then the checksum of that prefix.
    ''' </summary>
    Public Function generateVersion3Code(ByVal emailAddress As String) As String
        Dim retval As String = ""
        If emailAddress.Length >= 5 And emailAddress.IndexOf("@") > 0 And emailAddress.LastIndexOf(".") > emailAddress.IndexOf("@") Then
            retval = "3_" & Math.Abs(emailAddress.ToLower.GetHashCode).ToString
            retval &= generateVersion3ChecksumValue(retval)
        End If
        Return retval
    End Function

    ''' <summary>
    ''' The code counts as empty when it has nothing beyond its last two characters. "ab" gives ""
    ''' and True, while "3_12" gives "3_" and False. A code shorter than two characters makes
    ''' Substring throw, so the result stays True.
    ''' </summary>
    Public Function isLicenseCodeEmpty()
        Dim retval As Boolean = True
        Try
            Dim currentCode As String = GetSectionValue("Registration", "RegistrationCode", "")
            Dim currentCode_Without_Checksum_End As String = currentCode.Substring(0, currentCode.Length - 2)
            If currentCode_Without_Checksum_End.Length > 0 Then
                retval = False
            End If
        Catch ex As Exception
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Valid when the code starts with "3_" and its last two characters equal the checksum of the
    ''' rest. For example, "3_150" passes because "3_1" checksums to "50". Codes shorter than two
    ''' characters throw and return False.
    ''' </summary>
    Public Function checkVersion3Code()
        Dim retval As Boolean = False
        Try
            Dim currentCode As String = GetSectionValue("Registration", "RegistrationCode", "")
            Dim currentCode_Without_Checksum_End As String = currentCode.Substring(0, currentCode.Length - 2)
            'Does it begin with 3_
            If Left(currentCode, 2) = "3_" Then

                retval = (currentCode = currentCode_Without_Checksum_End & generateVersion3ChecksumValue(currentCode_Without_Checksum_End))

            End If
        Catch ex As Exception

        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Checks only the "2v_" prefix; no checksum is involved.
    ''' </summary>
    Public Function checkVersion2Code()
        Dim retval As Boolean = False
        Dim midfix As String = "2v_"
        Dim currentCode As String = GetSectionValue("Registration", "RegistrationCode", "")
        If currentCode.Length >= midfix.Length Then
            retval = (currentCode.Substring(0, midfix.Length) = midfix)
        End If
        Return retval
    End Function
    ''' <summary>
    ''' Reads Beta10Code rather than RegistrationCode and checks only the prefix.
    ''' </summary>
    Public Function checkBeta10MailingListCode()
        Dim retval As Boolean = False
        Dim midfix As String = "Beta10_Newsletter"
        Dim currentCode As String = GetSectionValue("Registration", "Beta10Code", "")
        If currentCode.Length >= midfix.Length Then
            retval = (currentCode.Substring(0, midfix.Length) = midfix)
        End If
        Return retval
    End Function

    Public Sub deleteSection(ByVal SectionName As String)

        ' Cleansed the same way as in setSectionValue, so a name with spaces still finds the
        ' section created under it.
        SectionName = cleanseXmlNodeName(SectionName)

        Dim appRoot As Xml.XmlNode = xmldoc.FirstChild
        If appRoot.Item(SectionName) IsNot Nothing Then
            Dim oDestroy As Xml.XmlNode = appRoot.SelectSingleNode(SectionName)
            ' Removes only the first child element with this name.
            appRoot.RemoveChild(oDestroy)
        End If
    End Sub

    ''' <summary>
    ''' Creates the section if it is missing. When the setting already exists, every element with
    ''' that name in the section is updated. An element with children has only its last child's text
    ''' replaced; for plain text that last child is the text node itself.
    ''' </summary>
    Public Sub setSectionValue(ByVal SectionName As String, ByVal settingName As String, ByVal SettingValue As String)

        SectionName = cleanseXmlNodeName(SectionName)
        settingName = cleanseXmlNodeName(settingName)

        Dim appRoot As Xml.XmlNode = xmldoc.FirstChild
        If appRoot.Item(SectionName) Is Nothing Then
            Dim appRoot2 As Xml.XmlElement = xmldoc.CreateElement(SectionName)
            appRoot.AppendChild(appRoot2)
        End If
        Dim parentApplicationSectionItem As Xml.XmlNode = appRoot.SelectSingleNode(SectionName)
        If parentApplicationSectionItem.Item(settingName) IsNot Nothing Then
            Dim o As Xml.XmlNodeList = parentApplicationSectionItem.SelectNodes(settingName)
            For Each oo As Xml.XmlNode In o
                If oo.LastChild IsNot Nothing Then
                    oo.LastChild.InnerText = SettingValue
                Else
                    oo.InnerText = SettingValue
                End If

            Next
        Else
            Dim newSettingValue As Xml.XmlElement = xmldoc.CreateElement(settingName)
            newSettingValue.InnerText = SettingValue
            parentApplicationSectionItem.AppendChild(newSettingValue)
        End If
    End Sub

    ''' <summary>
    ''' Same update rules as setSectionValue, but directly under the root. It stays in memory until
    ''' Save is called.
    ''' </summary>
    Public Sub SetValue(ByVal settingName As String, ByVal SettingValue As String)
        settingName = cleanseXmlNodeName(settingName)

        Dim appRoot As Xml.XmlNode = xmldoc.FirstChild
        If appRoot IsNot Nothing Then
            If appRoot.Item(settingName) IsNot Nothing Then
                Dim o As Xml.XmlNodeList = appRoot.SelectNodes(settingName)
                For Each oo As Xml.XmlNode In o
                    If oo.LastChild IsNot Nothing Then
                        oo.LastChild.InnerText = SettingValue
                    Else
                        oo.InnerText = SettingValue
                    End If
                Next
            Else
                Dim newSettingValue As Xml.XmlElement = xmldoc.CreateElement(settingName)
                newSettingValue.InnerText = SettingValue
                appRoot.AppendChild(newSettingValue)
            End If
        Else
            ' With no root element, nothing can be stored, so the user is told and the application
            ' is asked to exit.
            MsgBox("Error With configuration file." & vbCrLf & "Invalid XML In the dbHealthSettings.xml file." & vbCrLf & "Try renaming Or removing this dbHealthSettings.xml file In your Documents directory To resolve this Error", MsgBoxStyle.Critical, "Configuration File Error")
            Application.Exit()

        End If

    End Sub

    ''' <summary>
    ''' Stored empty text is treated like a missing setting, so theDefault is returned in both
    ''' cases.
    ''' </summary>
    Public Function GetSectionValue(ByVal SectionName As String, ByVal settingName As String, Optional ByVal theDefault As String = "") As String

        SectionName = cleanseXmlNodeName(SectionName)
        settingName = cleanseXmlNodeName(settingName)

        Dim retval As String = theDefault
        Dim appRoot As Xml.XmlNode = xmldoc.FirstChild
        If appRoot.Item(SectionName) IsNot Nothing Then
            Dim newSectionValue As Xml.XmlElement = xmldoc.CreateElement(SectionName)
            Dim appSectionRoot2 As Xml.XmlNode = appRoot.SelectSingleNode(SectionName)
            If appSectionRoot2.Item(settingName) IsNot Nothing Then
                retval = appSectionRoot2.Item(settingName).InnerText
            End If
        End If

        If retval = "" Then
            retval = theDefault
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Maps space and comma to "_" and backslash to "____"; for example "SRV\INST,1433" becomes
    ''' "SRV____INST_1433". Running it twice gives the same result.
    ''' </summary>
    Private Function cleanseXmlNodeName(ByVal settingName As String) As String
        settingName = settingName.Replace(" ", "_")
        settingName = settingName.Replace(",", "_")
        settingName = settingName.Replace("\", "____")
        Return settingName
    End Function

    ''' <summary>
    ''' Only NullReferenceException is caught, such as when the root is missing. Other exceptions
    ''' reach the caller.
    ''' </summary>
    Public Function GetValue(ByVal settingName As String, Optional ByVal theDefault As String = "") As String
        Dim retval As String = theDefault
        Try
            settingName = cleanseXmlNodeName(settingName)
            Dim appRoot As Xml.XmlNode = xmldoc.FirstChild
            If appRoot.Item(settingName) IsNot Nothing Then
                retval = appRoot.Item(settingName).InnerText
            End If
        Catch ex As NullReferenceException

        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Empty text keeps theDefault. When Convert fails, the text goes through
    ''' StringHelper.NumbersOnly and CInt. If that also throws, the outer Catch keeps theDefault.
    ''' </summary>
    Public Function GetValueAsInt(ByVal settingName As String, Optional ByVal theDefault As Integer = 0) As Integer
        Dim retval As Integer = theDefault
        Try
            settingName = cleanseXmlNodeName(settingName)

            Dim returnedValue As String = GetValue(settingName)
            If returnedValue IsNot Nothing Then
                Try
                    If returnedValue.Length > 0 Then
                        retval = Convert.ToInt32(returnedValue)
                    End If
                Catch ex As Exception
                    ' handle the extra-character issue.  find the first character index
                    Dim sh As New StringHelper
                    retval = CInt(sh.NumbersOnly(returnedValue))
                End Try
            End If
        Catch ex As Exception

        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Walks back from the end to the last backslash and returns what comes before it;
    ''' "C:\App\x.exe" gives "C:\App". A path with no backslash makes Substring throw once n reaches
    ''' -1.
    ''' </summary>
    Private Function GetAppPath() As String
        ' Get the path of this executing application.

        Dim sAppPath As String = System.Reflection.Assembly.GetExecutingAssembly.Location
        Dim n As Integer = sAppPath.Length - 1
        While sAppPath.Substring(n, 1) <> "\"
            n = n - 1
        End While
        sAppPath = sAppPath.Substring(0, n)
        GetAppPath = sAppPath
    End Function

    ''' <summary>
    ''' Decrypts in both branches. Text without the "Encrypt2" marker is re-encrypted and written
    ''' back through SetValue, in memory only. If decryption fails, the message is shown and the
    ''' stored text is returned as is.
    ''' </summary>
    Public Function getDatabaseNames()
        Dim sData As String
        sData = Me.GetValue("DatabaseNames", "")
        If sData.Length > 0 Then
            Dim aes As New SimpleAES("ENCRYPTION_PASSPHRASE")
            Try
                If sData.Contains("Encrypt2") Then
                    sData = aes.DecryptData(sData)
                Else
                    sData = aes.DecryptData(sData)
                    Me.SetValue("DatabaseNames", aes.EncryptData(sData))
                End If


            Catch ex As CryptographicException
                MsgBox("The data could Not be decrypted With the password.")
            End Try
        End If
        ' A leading "|" separator is stripped from the list.
        If Left(sData, 1) = "|" Then
            sData = sData.Substring(1)
        End If
        Return sData
    End Function

    ''' <summary>
    ''' Tries the per-instance key DBHealthHistory_&lt;instance&gt; first. Next it checks whether
    ''' the server has an online DBHealthHistory database, and then falls back to the global
    ''' DBHealthHistory key. An empty instance returns "".
    ''' </summary>
    Public Function getHistoricDatabaseConnectionStringForInstance(instance As String) As String
        Dim DatabaseConnectString As String = ""
        Try
            Dim useThisDb As Boolean = True  ' but kill it based on other evaluation
            If instance.Length > 0 Then
                DatabaseConnectString = GetValue("DBHealthHistory_" & instance, "")
                If DatabaseConnectString.Length < 1 Then
                    Dim masterConnectString As String = MainForm.getConnectStringFromServerName(instance)
                    ' query this instance to see if it has a DBHealthHistory database
                    Try
                        If masterConnectString.Length > 0 Then
                            ' Pooling=False keeps this one-off probe connection out of the
                            ' connection pool.
                            Dim myConnection As New SqlConnection(masterConnectString & ";App=Database Health Monitor;database=master;Pooling=False;")
                            myConnection.Open()
                            Dim uq As New Query
                            Dim tsql_HistoryDetail As String = "Select DATABASEPROPERTYEX(name,'status') as DbStatus FROM master.sys.sysdatabases WHERE NAME = 'DBHealthHistory'; -- DatabaseHealth"
                            Dim command As New SqlCommand(tsql_HistoryDetail, myConnection)
                            Dim readerInfoHistoryDetail As SqlDataReader = uq.WrapExecuteReader(command, 90)
                            If readerInfoHistoryDetail.Read Then
                                ' A plain connection string from MainForm is used here. Setting
                                ' useThisDb to False stops the decryption below from touching it.
                                If readerInfoHistoryDetail.Item("DbStatus") = "ONLINE" Then
                                    DatabaseConnectString = masterConnectString
                                    useThisDb = False
                                End If
                            End If
                            readerInfoHistoryDetail.Close()
                            myConnection.Close()
                        End If
                    Catch ex As Exception
                        DebugMessages.Send(ex.Message & "Error", DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
                    End Try

                End If
                If DatabaseConnectString.Length < 1 Then
                    DatabaseConnectString = GetValue("DBHealthHistory", "")
                End If
                If DatabaseConnectString.Length > 0 And useThisDb = True Then

                    Dim aes As New SimpleAES("ENCRYPTION_PASSPHRASE")
                    Try
                        If DatabaseConnectString.Contains("Encrypt2") Then
                            DatabaseConnectString = aes.DecryptData(DatabaseConnectString)
                        Else
                            ' Text without the "Encrypt2" marker is re-encrypted and saved under
                            ' the per-instance key, even when it came from the global key. This
                            ' way the next call finds it there directly.
                            DatabaseConnectString = aes.DecryptData(DatabaseConnectString)
                            Me.SetValue("DBHealthHistory_" & instance, aes.EncryptData(DatabaseConnectString))
                            Me.Save()
                        End If
                    Catch ex As CryptographicException

                    Catch ex As Exception

                    End Try

                End If
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
        Return DatabaseConnectString
    End Function

End Class
