' Edits the application's settings in a modal dialog: refresh intervals, index and CheckDB/backup
' thresholds, the list of monitored SQL Servers, historic monitoring state, tech-debt rules and a
' registration code. Load fills the controls from MyXmlSettingsFile and the embedded tech-debt XML
' resource. When the parent form can supply its shared history connection, Load also reads the
' instanceMonitor table and HistoricSettings. The parent MainForm must be passed through a
' ShowDialog overload before the form loads, because Load and several handlers reach that
' connection through it. OK writes the threshold fields back and saves, but server removals,
' monitoring toggles and tech-debt choices are written as soon as they change, so Cancel does not
' undo them.
Imports System.Data.SqlClient
Imports System.Xml
Imports DatabaseHealthComponents


Public Class SettingsDialog
    ''' <summary>
    ''' Index of the tab that Load selects when the registration code is valid; it must be set
    ''' before the form loads to have any effect.
    ''' </summary>
    Public TabToShow As Int32 = 0
    ''' <summary>
    ''' Set only by ShowDialog(parent). Load, the historic list and the remove handlers call
    ''' connectSharedHistoryConnectionIfNotConnected and LoadTree on it, so it has to be set before
    ''' MyBase.ShowDialog raises Load.
    ''' </summary>
    Dim m_parent As MainForm
    Public Overloads Function ShowDialog(ByRef parent As MainForm) As System.Windows.Forms.DialogResult

        m_parent = parent
        showOrHideRegistrationFields()
        ' Blocks until the dialog closes; the result is the DialogResult set by the OK or Cancel
        ' handler.
        Return MyBase.ShowDialog()
    End Function
    Public Overloads Function ShowDialog(ByRef parent As MainForm, ByRef tabIndexToShow As Integer) As System.Windows.Forms.DialogResult
        ' Storing the index first lets it reach Load through the single-argument overload, where
        ' it is used only when the registration code is valid.
        Me.TabToShow = tabIndexToShow
        Return Me.ShowDialog(parent)
    End Function
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Each numeric field goes through NumbersOnlyAsInt32 and back to text, so the file
        ' receives the converted number rather than the raw box text.
        Dim settings As New MyXmlSettingsFile
        Dim stringX As New StringHelper
        settings.SetValue("MinPagesOnIndexFrag", stringX.NumbersOnlyAsInt32(MinPageCountTextBox.Text).ToString)
        settings.SetValue("MinRowsClusteredIndexes", stringX.NumbersOnlyAsInt32(MinRowsClusteredIndexes.Text).ToString)
        settings.SetValue("ConnectionsRefreshInterval", stringX.NumbersOnlyAsInt32(tbConnectionsRefresh.Text).ToString)
        settings.SetValue("DatabaseRefreshInterval", stringX.NumbersOnlyAsInt32(tbDatabaseRefresh.Text).ToString)
        settings.SetValue("ServerRefreshInterval", stringX.NumbersOnlyAsInt32(tbServerRefresh.Text).ToString)
        settings.SetValue("CheckDBShowGreen", stringX.NumbersOnlyAsInt32(tbCheckDBShowGreen.Text).ToString)
        settings.SetValue("CheckDBShowYellow", stringX.NumbersOnlyAsInt32(tbCheckDBShowYellow.Text).ToString)
        settings.SetValue("CheckDBShowRed", stringX.NumbersOnlyAsInt32(tbCheckDBShowRed.Text).ToString)

        settings.SetValue("BackupShowGreen", stringX.NumbersOnlyAsInt32(tbBackupShowGreen.Text).ToString)
        settings.SetValue("BackupShowRed", stringX.NumbersOnlyAsInt32(tbBackupShowRed.Text).ToString)

        ' One Save writes every value set above.
        settings.Save()

        Dim sharedConnection As SqlConnection = Nothing
        ' Historic retention lives in the shared history database, not the XML file, so it is
        ' written only when the parent can supply that connection; otherwise Load has hidden the
        ' field and its value is not stored.
        sharedConnection = Me.m_parent.connectSharedHistoryConnectionIfNotConnected
        If sharedConnection IsNot Nothing Then
            Dim historicSettings As New HistoricSettings(sharedConnection)
            historicSettings.SetValue("HistoricRetentionDays", stringX.NumbersOnlyAsInt32(tbHistoricRetentionTime.Text).ToString)
        End If


        ' Saving the code also reruns the registration field check, even though the dialog closes
        ' right after.
        SaveRegistrationCode()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Only sets the result; values already written by the instant-save handlers stay saved.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub SettingsDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Defaults apply when a key is absent, e.g. a fresh file shows 100 minimum pages, 60 for
        ' the connections refresh and a CheckDB scale of 2, 30 and 60.
        Dim settings As New MyXmlSettingsFile
        MinPageCountTextBox.Text = settings.GetValue("MinPagesOnIndexFrag", "100")
        MinRowsClusteredIndexes.Text = settings.GetValue("MinRowsClusteredIndexes", "1000")
        tbConnectionsRefresh.Text = settings.GetValue("ConnectionsRefreshInterval", "60")
        tbDatabaseRefresh.Text = settings.GetValue("DatabaseRefreshInterval", "5")
        tbServerRefresh.Text = settings.GetValue("ServerRefreshInterval", "5")

        tbCheckDBShowGreen.Text = settings.GetValue("CheckDBShowGreen", "2")
        tbCheckDBShowYellow.Text = settings.GetValue("CheckDBShowYellow", "30")
        tbCheckDBShowRed.Text = settings.GetValue("CheckDBShowRed", "60")

        tbBackupShowGreen.Text = settings.GetValue("BackupShowGreen", "1")
        tbBackupShowRed.Text = settings.GetValue("BackupShowRed", "7")


        FillDatabaseNamesListbox()

        Dim sharedConnection As SqlConnection = Nothing
        ' The same connection check decides whether the historic monitoring controls are shown;
        ' with no connection only lblHistoricNotEnabled is visible and the instance list is not
        ' queried.
        sharedConnection = Me.m_parent.connectSharedHistoryConnectionIfNotConnected
        If sharedConnection Is Nothing Then
            tbHistoricRetentionTime.Visible = False
            lblHistoricRetentionTime.Visible = False
            lblHistoricNote.Visible = False
            lbHistoricDBs.Visible = False
            lblHistoricMonitoring.Visible = False
            btnRemoveHistoricMonitor.Visible = False
            lblHistoricNotEnabled.Visible = True
        Else
            tbHistoricRetentionTime.Visible = True
            lblHistoricNote.Visible = True
            lblHistoricRetentionTime.Visible = True
            lblHistoricNotEnabled.Visible = False
            lbHistoricDBs.Visible = True
            lblHistoricMonitoring.Visible = True
            btnRemoveHistoricMonitor.Visible = True

            FillHistoricDatabaseNamesListbox()
            Dim historicSettings As New HistoricSettings(sharedConnection)
            tbHistoricRetentionTime.Text = historicSettings.GetValue("HistoricRetentionDays", "365")
        End If

        FillTechDebtListbox()
        ' Assigning these boxes raises their TextChanged handlers when the text changes, so the
        ' loaded or default values are written back and saved at once.
        AveragePointsPerHourTextBox.Text = settings.GetSectionValue("TechDebt", "AveragePointsPerHour", "20")
        AverageHourlyCostTextBox.Text = settings.GetSectionValue("TechDebt", "AverageHourlyCost", "50")

        showOrHideRegistrationFields()
        ' An invalid registration code forces tab index 5, whatever TabToShow holds.
        If Not settings.isRegistrationCodeValid Then
            Me.TabControl1.SelectedIndex = 5
        Else
            Me.TabControl1.SelectedIndex = Me.TabToShow
        End If

    End Sub

    ''' <summary>
    ''' Lists the name attribute of each /debt/paramQuery node in the embedded resource, sorted
    ''' alphabetically, and hides the per-item editors until a selection is made.
    ''' </summary>
    Private Sub FillTechDebtListbox()
        'Read XML from the resource
        Dim xmlTechDebtDoc As New XmlDocument
        TechDebtListBox.Items.Clear()

        xmlTechDebtDoc.LoadXml((My.Resources.Resources.xmlTechDebtList))
        Dim xNode As XmlNodeList
        ' Nodes without a name attribute are skipped, so they never appear in the list and cannot
        ' be edited one by one.
        xNode = xmlTechDebtDoc.DocumentElement.SelectNodes("/debt/paramQuery")
        For Each XmlNode As XmlNode In xNode
            If XmlNode.Attributes("name") IsNot Nothing Then
                TechDebtListBox.Items.Add(XmlNode.Attributes("name").InnerText)
            End If
        Next
        TechDebtListBox.Sorted = True
        TechDebtSettingsLabel.Visible = False
        TechDebtDisabledCheckbox.Visible = False
        PointEstimateMaskedTextBox.Visible = False
        PointEstimateLabel.Visible = False
    End Sub
    Private Sub FillHistoricDatabaseNamesListbox()
        Me.lbHistoricDBs.Items.Clear()

        ' Any failure here leaves the list empty or partly filled, and its message is shown.
        Try
            Dim sharedConnection As SqlConnection = Nothing
            sharedConnection = Me.m_parent.connectSharedHistoryConnectionIfNotConnected
            If sharedConnection IsNot Nothing Then

                ' A NULL enabled column counts as enabled through isnull; each row becomes text
                ' like "Name (Enabled)", and that suffix is what the toggle handlers later parse.
                Dim SQLText As String = "SELECT [InstanceName], isnull([enabled], 1) as enabled FROM [dbo].[instanceMonitor];"
                Dim SQLCommand As New SqlCommand(SQLText, sharedConnection)

                Dim DataReader As SqlDataReader = SQLCommand.ExecuteReader()

                While DataReader.Read
                    Dim enabledText As String = "(Enabled)"
                    If DataReader.Item(1) = 0 Then enabledText = "(Disabled)"
                    Me.lbHistoricDBs.Items.Add(DataReader.Item(0) + " " + enabledText)
                End While
                DataReader.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows one server name per stored connection entry. The entries are sorted by their full text
    ''' before server names are extracted, and empty entries left by leading or doubled pipes are
    ''' skipped.
    ''' </summary>
    Private Sub FillDatabaseNamesListbox()
        Me.lbSQLServers.Items.Clear()

        Dim settings As New MyXmlSettingsFile
        Dim names As String() = Split(settings.getDatabaseNames, "|")
        Array.Sort(names)

        For i As Integer = 0 To names.Length - 1
            If names(i) <> "" Then
                Dim tmpDb As New Database(names(i), "")
                Dim servername As String = tmpDb.getServerNameFromConnectString
                Me.lbSQLServers.Items.Add(servername)
            End If
        Next
        ' Nothing is selected after a refill, so removal stays off until a selection turns it back
        ' on.
        Me.btnRemoveSQLServer.Enabled = False
    End Sub
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Process.Start("http://product-site.example/Settings-Dialog")
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start("http://product-site.example/Settings-Dialog")
    End Sub

    Private Sub lbSQLServers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbSQLServers.SelectedIndexChanged
        Me.btnRemoveSQLServer.Enabled = False
        If Me.lbSQLServers.SelectedItems.Count > 0 Then
            Me.btnRemoveSQLServer.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the pipe-separated entry list without every entry whose server matches a selected
    ''' name, then encrypts it, saves it, reloads the parent tree and refreshes this list.
    ''' </summary>
    Private Sub btnRemoveSQLServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveSQLServer.Click
        Dim settings As New MyXmlSettingsFile
        Dim tmpDBs As String = settings.getDatabaseNames

        If Me.lbSQLServers.SelectedItems.Count > 0 Then
            'make a list of all other servers
            For i As Integer = 0 To Me.lbSQLServers.SelectedItems.Count - 1

                ' Each pass filters the output of the previous one, so several selections are
                ' removed cumulatively. Example: "a|b|c" with servers S1, S2, S1 and S1 selected
                ' gives "|b"; the leading pipe yields an empty element that later splits skip.
                Dim names As String() = Split(tmpDBs, "|")
                Dim tmp As String = ""
                For j As Integer = 0 To names.Length - 1
                    If names(j) <> "" Then
                        Dim tmpDb As New Database(names(j), "")
                        Dim servername As String = tmpDb.getServerNameFromConnectString
                        If servername <> Me.lbSQLServers.SelectedItems(i).ToString Then
                            tmp = tmp + "|" + names(j)
                        End If
                    End If
                Next
                tmpDBs = tmp
            Next
        End If

        ' The rebuilt list is encrypted with SimpleAES before being stored under DatabaseNames.
        tmpDBs = New SimpleAES("ENCRYPTION_PASSPHRASE").EncryptData(tmpDBs)
        settings.SetValue("DatabaseNames", tmpDBs)
        settings.Save()
        ' Runs after Save, so the parent tree and the local list are both rebuilt after the new
        ' list is on disk.
        Me.m_parent.LoadTree()
        Me.FillDatabaseNamesListbox()
    End Sub

    ''' <summary>
    ''' The button toggles rather than removes. Each selected instance is flipped by its own state:
    ''' an item showing (Enabled) gets enabled = 0 and any other item gets enabled = 1, so a mixed
    ''' selection changes in both directions.
    ''' </summary>
    Private Sub btnRemoveHistoricMonitor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveHistoricMonitor.Click
        If Me.lbHistoricDBs.SelectedItems.Count > 0 Then
            'make a list of all other servers
            For i As Integer = 0 To Me.lbHistoricDBs.SelectedItems.Count - 1
                ' Stripping the display suffix recovers the InstanceName value that the
                ' parameterised UPDATE matches on.
                Dim tmpDB As String = lbHistoricDBs.SelectedItems.Item(i).ToString.Replace(" (Enabled)", "").Replace(" (Disabled)", "")
                ' Each item has its own Try, so one failed update shows its message and the
                ' remaining items are still processed.
                Try
                    Dim SQLText As String
                    If InStr(Me.lbHistoricDBs.SelectedItems.Item(i).ToString(), "(Enabled)") > 0 Then
                        SQLText = "UPDATE [dbo].[instanceMonitor] SET [enabled] = 0 WHERE [InstanceName] = @InstanceName;"
                    Else
                        SQLText = "UPDATE [dbo].[instanceMonitor] SET [enabled] = 1 WHERE [InstanceName] = @InstanceName;"
                    End If
                    Dim sharedConnection As SqlConnection = Nothing
                    sharedConnection = Me.m_parent.connectSharedHistoryConnectionIfNotConnected
                    If sharedConnection IsNot Nothing Then

                        Dim sqlCommand As New SqlCommand(SQLText, sharedConnection)
                        sqlCommand.Parameters.Add("@InstanceName", SqlDbType.VarChar)
                        sqlCommand.Parameters("@InstanceName").Value = tmpDB
                        sqlCommand.ExecuteNonQuery()
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

            Next
            ' Refilling rereads the table, so the suffixes show the new states and the selection
            ' is cleared.
            Me.FillHistoricDatabaseNamesListbox()
        End If

    End Sub

    ''' <summary>
    ''' With several items selected, the button caption follows the last one in the loop, while the
    ''' click handler still toggles each item by its own state.
    ''' </summary>
    Private Sub lbHistoricDBs_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbHistoricDBs.SelectedIndexChanged
        If Me.lbHistoricDBs.SelectedItems.Count > 0 Then
            For i As Integer = 0 To Me.lbHistoricDBs.SelectedItems.Count - 1
                If InStr(Me.lbHistoricDBs.SelectedItems.Item(i).ToString(), "(Enabled)") > 0 Then
                    btnRemoveHistoricMonitor.Text = "Disable Monitoring"
                Else
                    btnRemoveHistoricMonitor.Text = "Enable Monitoring"
                End If
            Next
            btnRemoveHistoricMonitor.Visible = True
        Else
            Me.btnRemoveHistoricMonitor.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shows or hides the per-item editors, then finds the matching resource node and loads that
    ''' item's on/off state and point estimate from the settings file.
    ''' </summary>
    Private Sub TechDebtListBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TechDebtListBox.SelectedIndexChanged
        Dim senderControl As ListBox = DirectCast(sender, ListBox)

        If Not senderControl.SelectedItem() Is Nothing Then

            TechDebtSettingsLabel.Visible = True
            TechDebtDisabledCheckbox.Visible = True
            PointEstimateMaskedTextBox.Visible = True
            PointEstimateLabel.Visible = True
            TechDebtSettingsLabel.Text = senderControl.SelectedItem.ToString()
        Else
            TechDebtSettingsLabel.Visible = False
            TechDebtDisabledCheckbox.Visible = False
            PointEstimateMaskedTextBox.Visible = False
            PointEstimateLabel.Visible = False
        End If

        'Look up the selected debt type in the XML resource
        Dim xmlTechDebtDoc As New XmlDocument
        xmlTechDebtDoc.LoadXml((My.Resources.Resources.xmlTechDebtList))
        Dim xNode As XmlNodeList
        xNode = xmlTechDebtDoc.DocumentElement.SelectNodes("/debt/paramQuery")
        For Each XmlNode As XmlNode In xNode
            ' Any " (disabled)" suffix is removed from the selected text before it is compared
            ' with the resource names.
            If XmlNode.Attributes("name") IsNot Nothing And TechDebtListBox.SelectedItem IsNot Nothing Then
                If XmlNode.Attributes("name").InnerText = TechDebtListBox.SelectedItem.ToString().Replace(" (disabled)", "") Then
                    Dim settings As New MyXmlSettingsFile
                    Dim tmpDebtDisabledString As String
                    ' Settings keys are built from the node's id attribute: "Debt"+id holds On or
                    ' Off and defaults to On, and the checkbox is checked for any value other than
                    ' On.
                    tmpDebtDisabledString = settings.GetSectionValue("TechDebt", "Debt" + XmlNode.Attributes("id").InnerText, "On")
                    If tmpDebtDisabledString = "On" Then
                        TechDebtDisabledCheckbox.Checked = False
                    Else
                        ' Changing Checked here raises TechDebtDisabledCheckbox_CheckedChanged,
                        ' which writes the same state back for this item.
                        TechDebtDisabledCheckbox.Checked = True
                    End If

                    ' Points default to the node's multiplier attribute, or 1 if it has none, and
                    ' a stored "Debt"+id+"Points" value wins over both. Example: id 7 with
                    ' multiplier 3 and no stored value shows 3.
                    Dim debtPointString As String = "1"
                    If XmlNode.Attributes("multiplier") IsNot Nothing Then
                        debtPointString = XmlNode.Attributes("multiplier").InnerText
                    End If

                    Me.PointEstimateMaskedTextBox.Text = settings.GetSectionValue("TechDebt", "Debt" + XmlNode.Attributes("id").InnerText + "Points", debtPointString)
                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' Saves on each key release. Spaces are removed first, so the value stored under
    ''' "Debt"+id+"Points" has no blank positions; e.g. "5  " is saved as "5".
    ''' </summary>
    Private Sub PointEstimateMaskedTextBox_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PointEstimateMaskedTextBox.KeyUp
        If TechDebtListBox.SelectedItem IsNot Nothing Then
            Dim pointEstimate As String = PointEstimateMaskedTextBox.Text
            pointEstimate = pointEstimate.Replace(" ", "")
            Dim xmlTechDebtDoc As New XmlDocument
            xmlTechDebtDoc.LoadXml((My.Resources.Resources.xmlTechDebtList))
            Dim xNode As XmlNodeList
            xNode = xmlTechDebtDoc.DocumentElement.SelectNodes("/debt/paramQuery")
            For Each XmlNode As XmlNode In xNode
                If XmlNode.Attributes("name") IsNot Nothing Then
                    If XmlNode.Attributes("name").InnerText = TechDebtListBox.SelectedItem.ToString().Replace(" (disabled)", "") Then

                        Dim settings As New MyXmlSettingsFile
                        settings.setSectionValue("TechDebt", "Debt" + XmlNode.Attributes("id").InnerText + "Points", pointEstimate)
                        settings.Save()

                    End If
                End If
            Next

            ' The box is rewritten only when spaces were removed and is left untouched otherwise.
            If Me.PointEstimateMaskedTextBox.Text <> pointEstimate Then
                Me.PointEstimateMaskedTextBox.Text = pointEstimate
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checked maps to Off and unchecked to On under "Debt"+id for the selected item. The handler
    ''' also fires when code sets Checked, as the selection handler and both all-buttons do.
    ''' </summary>
    Private Sub TechDebtDisabledCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TechDebtDisabledCheckbox.CheckedChanged
        If TechDebtListBox.SelectedItem IsNot Nothing Then

            Dim xmlTechDebtDoc As New XmlDocument
            xmlTechDebtDoc.LoadXml((My.Resources.Resources.xmlTechDebtList))
            Dim xNode As XmlNodeList
            xNode = xmlTechDebtDoc.DocumentElement.SelectNodes("/debt/paramQuery")
            For Each XmlNode As XmlNode In xNode
                If XmlNode.Attributes("name") IsNot Nothing Then
                    If XmlNode.Attributes("name").InnerText = TechDebtListBox.SelectedItem.ToString().Replace(" (disabled)", "") Then

                        Dim settings As New MyXmlSettingsFile

                        If TechDebtDisabledCheckbox.Checked Then
                            settings.setSectionValue("TechDebt", "Debt" + XmlNode.Attributes("id").InnerText, "Off")
                        Else
                            settings.setSectionValue("TechDebt", "Debt" + XmlNode.Attributes("id").InnerText, "On")

                        End If
                        settings.Save()

                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sets every named node to On with a single Save, then unchecks the box. If an item is
    ''' selected and the box was checked, that change reruns CheckedChanged, which writes On for
    ''' that item again.
    ''' </summary>
    Private Sub EnableAllButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableAllButton.Click
        Dim xmlTechDebtDoc As New XmlDocument
        xmlTechDebtDoc.LoadXml((My.Resources.Resources.xmlTechDebtList))
        Dim RootXmlNode As XmlElement = xmlTechDebtDoc.DocumentElement

        Dim settings As New MyXmlSettingsFile
        Dim xNode As XmlNodeList
        xNode = RootXmlNode.SelectNodes("/debt/paramQuery")
        For Each XmlNode As XmlNode In xNode
            If XmlNode.Attributes("name") IsNot Nothing Then
                settings.setSectionValue("TechDebt", "Debt" + XmlNode.Attributes("id").InnerText, "On")
            End If
        Next
        settings.Save()
        TechDebtDisabledCheckbox.Checked = False
    End Sub

    ''' <summary>
    ''' Mirror of EnableAllButton_Click: every named node is set to Off, and checking the box can
    ''' rewrite Off for the selected item.
    ''' </summary>
    Private Sub DisableAllButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisableAllButton.Click
        Dim xmlTechDebtDoc As New XmlDocument
        xmlTechDebtDoc.LoadXml((My.Resources.Resources.xmlTechDebtList))
        Dim RootXmlNode As XmlElement = xmlTechDebtDoc.DocumentElement
        Dim settings As New MyXmlSettingsFile
        Dim xNode As XmlNodeList
        xNode = RootXmlNode.SelectNodes("/debt/paramQuery")
        For Each XmlNode As XmlNode In xNode
            If XmlNode.Attributes("name") IsNot Nothing Then
                settings.setSectionValue("TechDebt", "Debt" + XmlNode.Attributes("id").InnerText, "Off")
            End If
        Next
        settings.Save()
        TechDebtDisabledCheckbox.Checked = True
    End Sub

    ''' <summary>
    ''' Writes on every text change, including the assignment made in Load; the stored value is the
    ''' NumbersOnlyAsInt32 result, not the raw text.
    ''' </summary>
    Private Sub AveragePointsPerHourTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AveragePointsPerHourTextBox.TextChanged
        Dim settings As New MyXmlSettingsFile
        Dim stringX As New StringHelper
        settings.setSectionValue("TechDebt", "AveragePointsPerHour", stringX.NumbersOnlyAsInt32(AveragePointsPerHourTextBox.Text).ToString)
        settings.Save()
    End Sub
    Private Sub AverageHourlyCostTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AverageHourlyCostTextBox.TextChanged
        Dim settings As New MyXmlSettingsFile
        Dim stringX As New StringHelper
        settings.setSectionValue("TechDebt", "AverageHourlyCost", stringX.NumbersOnlyAsInt32(AverageHourlyCostTextBox.Text).ToString)
        settings.Save()
    End Sub
    ''' <summary>
    ''' Shows the entry controls when the stored code is not valid and the valid marker when it is;
    ''' in both cases the box is refilled with the stored code, which is empty by default.
    ''' </summary>
    Private Sub showOrHideRegistrationFields()
        Dim settings As New MyXmlSettingsFile
        If settings.isRegistrationCodeValid Then
            PleaseRegisterLabel.Hide()
            SaveRegistrationCodeButton.Hide()
            Beta9TextBox.Hide()
            RegistrationCodeValid.Show()
        Else
            PleaseRegisterLabel.Show()
            SaveRegistrationCodeButton.Show()
            Beta9TextBox.Show()
            RegistrationCodeValid.Hide()
        End If
        RegistrationTextBox.Text = settings.GetSectionValue("Registration", "RegistrationCode", "")
    End Sub

    Private Sub RegistrationLinkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Process.Start("http://consulting-firm.example")
    End Sub

    Private Sub SaveRegistrationCodeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveRegistrationCodeButton.Click
        SaveRegistrationCode()
    End Sub
    ''' <summary>
    ''' Saves whatever text is in the box and then reruns the validity check, so the fields switch
    ''' over as soon as a valid code is stored.
    ''' </summary>
    Private Sub SaveRegistrationCode()
        Dim settings As New MyXmlSettingsFile
        settings.setSectionValue("Registration", "RegistrationCode", RegistrationTextBox.Text)

        settings.Save()

        showOrHideRegistrationFields()
    End Sub

    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        Process.Start("http://consulting-firm.example")
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        Process.Start("http://author-site.example/consulting/newsletter/")
    End Sub

    Private Sub TabPage1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPage1.Click

    End Sub
End Class
