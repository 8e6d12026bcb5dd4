' Handles the main form's menu and toolbar clicks. Most open a web page or a dialog, while others
' check the license level before opening a feature, launch companion executables found relative to
' the application folder, or save the dark-mode choice to the XML settings file and reload the
' current report. A timer tick runs a periodic check only in early-morning hours. A helper region
' turns a string-to-integer dictionary into a "key:value,key:value" line and back, and removes an
' entry from a string array. Dispose releases the designer components before the base form.
Imports System.Text
Imports DatabaseHealthComponents

Partial Public Class MainForm
  Inherits System.Windows.Forms.Form

  'Required by the Windows Form Designer

  Private Sub ApplicationSettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ApplicationSettingsToolStripMenuItem.Click
    SettingsDialog.ShowDialog(Me)
    'de-select->select the current node so that the Tree Panel will update if 
    'anything changed
    Dim selectedNode As TreeNode = Tree.SelectedNode
    Tree.SelectedNode = Nothing
    ' Setting the same node again without first clearing it would not change the selection, which
    ' is why Nothing is assigned in between.
    Tree.SelectedNode = selectedNode
  End Sub


  Private Sub DatabaseHealthMonitorSurveyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DatabaseHealthMonitorSurveyToolStripMenuItem.Click
    Process.Start("https://product.example/Survey")
  End Sub

  Private Sub EnterLicenseKeyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EnterLicenseKeyToolStripMenuItem.Click
    ExpiringSoon.ShowDialog()
    ' Once the key dialog closes, the startup background worker and the 24-hour check run again,
    ' in that order.
    StartThreadForStartupBackgroundWorker()
    CheckFor24HoursElapsed()
  End Sub

  Private Sub OpenASupportRequestOrSubmitABugToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenASupportRequestOrSubmitABugToolStripMenuItem.Click
    Process.Start("https://product.example/support")
  End Sub

  Private Sub DatabaseHealthToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DatabaseHealthToolStripMenuItem.Click
    Process.Start("https://social.example/ProductAccount")
  End Sub

  Private Sub SolveDexLorvezaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SolveDexLorvezaToolStripMenuItem.Click
    Process.Start("https://social.example/VendorAccount")
  End Sub

  Private Sub LicenseAgreementToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LicenseAgreementToolStripMenuItem.Click
    LicenseAgreement.ShowDialog()
  End Sub

  Private Sub CommandLineParametersToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CommandLineParametersToolStripMenuItem.Click
    Process.Start("https://product.example/CommandLineParameters")
  End Sub

  Private Sub BlockingQueryMonitorToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BlockingQueryMonitorToolStripMenuItem.Click
    ' Or evaluates both sides. The monitor opens only for a level of exactly "Enterprise" or when
    ' m_disablePaidLicensing is 1, and every other case goes to the premium prompt.
    If ((LicenseLevel = "Enterprise") Or (m_disablePaidLicensing = 1)) Then
      BlockingMonitor.Show()
    Else
      ShowPremiumOnlyMessage()
    End If
  End Sub

  Private Sub ShowPremiumOnlyMessage()
    ' Only OK leads on to the upgrade path; Cancel or closing the box does nothing.
    If MsgBox("This is a Database Health Monitor premium feature. Would you like more information on upgrading to a premium level license?",
      MsgBoxStyle.OkCancel, "Premium feature") = MsgBoxResult.Ok Then
      UpgradeExistingLicense()
    End If
  End Sub

  Private Sub RefreshToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RefreshToolStripMenuItem.Click
    reloadCurrentReport()
  End Sub


  Private Sub UpgradeExistingLicense()
    ' Trial licenses get the upgrade dialog along with the number of configured databases, and all
    ' other levels get a contact message instead.
    If LicenseLevel = "Trial" Then
      Dim myXml As New MyXmlSettingsFile
      Dim DBsAdded As Object
      DBsAdded = myXml.getDatabaseNames()
      ' The names come back joined by "|", so for example "A|B|C" splits into three entries and
      ' DBCount becomes 3.
      Dim arr() As String = Split(DBsAdded, "|")
      Dim DBCount As Integer
      DBCount = arr.Count
      UpgradeLicense.ShowDialog(Me, DBCount)
    Else
      MsgBox("Please contact sales@vendor.example by email for information on upgrading your license.", MsgBoxStyle.OkOnly, "Upgrade License")
    End If
  End Sub


  Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles UpgradeLicenseMenuItem.Click
    UpgradeExistingLicense()

  End Sub

  Private Sub startSQLPerformanceMonitor(sqlServer As String)
    Try
      Dim path As String = AppDomain.CurrentDomain.BaseDirectory
      ' The ordinal comparison is case-sensitive. For example, a base directory of
      ' "C:\DatabaseHealth\Application\DatabaseHealth2\bin\" becomes
      ' "C:\DatabaseHealth\Application\PerformanceViewer\PerformanceViewer\bin\". Any other
      ' location expects the executable beside this application.
      If path.StartsWith("C:\DatabaseHealth\Application\DatabaseHealth2\", StringComparison.Ordinal) Then
        path = path.Replace("DatabaseHealth2", "PerformanceViewer\PerformanceViewer")
      End If
      path = path & "PerformanceViewer.exe"
      ' The server name is passed as the command-line argument, and the menu item passes an empty
      ' one. A failed start is sent to DebugMessages as an error rather than raised.
      System.Diagnostics.Process.Start(path, sqlServer)
    Catch ex As Exception
      DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
    End Try
  End Sub


  Private Sub SQLPerformanceMonitorToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SQLPerformanceMonitorToolStripMenuItem.Click
    startSQLPerformanceMonitor("")
  End Sub

  Private Sub SchemaDriftToolStripMenuItem_Click(sender As Object, e As EventArgs)
    Try
      Dim path As String = AppDomain.CurrentDomain.BaseDirectory
      ' Follows the same folder substitution as startSQLPerformanceMonitor, but no arguments are
      ' passed.
      If path.StartsWith("C:\DatabaseHealth\Application\DatabaseHealth2\", StringComparison.Ordinal) Then
        path = path.Replace("DatabaseHealth2", "SchemaDrift\SchemaDrift")
      End If
      path = path & "SchemaDrift.exe"
      System.Diagnostics.Process.Start(path)
    Catch ex As Exception
      DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
    End Try
  End Sub

  Private Sub DarkModeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DarkModeToolStripMenuItem.Click
    Dim myXml As New MyXmlSettingsFile
    ' m_colorMode is 1 for dark and 0 otherwise. The setting is saved as the text "True" or
    ' "False" under DarkMode, and the report is reloaded so the new colors are drawn.
    If DarkModeToolStripMenuItem.Checked = True Then
      m_colorMode = 1
      myXml.SetValue("DarkMode", "True")
    Else
      m_colorMode = 0
      myXml.SetValue("DarkMode", "False")
    End If
    myXml.Save()

    reloadCurrentReport()
  End Sub


  Private Sub BackButton_Click(sender As Object, e As EventArgs) Handles BackButton.Click
    goBackInHistoryStack()
  End Sub

  Private Sub TestToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TestToolStripMenuItem.Click
    DisplayTestsDialog.ShowDialog()
  End Sub

  Private Sub UsersGroupToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UsersGroupToolStripMenuItem.Click
    Process.Start("https://community.example/groups/productusers/")
  End Sub

  Private Sub FacebookToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FacebookToolStripMenuItem.Click
    Process.Start("https://community.example/VendorPage")
  End Sub

  Private Sub LinkedInToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LinkedInToolStripMenuItem.Click
    Process.Start("https://business.example/company/vendor")
  End Sub

  Private Sub OnlineTrainingCourseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles _
    OnlineTrainingCourseToolStripMenuItem.Click
    Process.Start("https://training.example/dbh-school")
  End Sub

  Private Sub DownloadLatestVersionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles _
    DownloadLatestVersionToolStripMenuItem.Click
    DownloadAndInstallLatestVersionOfDatabaseHealth()
  End Sub

  Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
    Dim currentHour As Integer = System.DateTime.Now.TimeOfDay.Hours
    ' And evaluates both comparisons, so only hours 1 through 6 qualify. A tick at 6:59 runs the
    ' check, while ticks at 0:30 or 7:00 do not.
    If currentHour > 0 And currentHour < 7 Then 'only run during early morning
      CheckFor12HoursElapsed()
    End If
  End Sub

  Private Sub BuyLicenseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BuyLicenseToolStripMenuItem.Click
    Process.Start("https://vendor.example/BuyLicense")
  End Sub

#Region "encode_decode_dictionary"
  ''' <summary>
  ''' Each pair becomes "key:value," and the final comma is trimmed, so {a:1, b:2} gives "a:1,b:2"
  ''' and an empty dictionary gives an empty string. Keys must not contain ':' or ',' if GetDict is
  ''' to read the line back.
  ''' </summary>
  Public Function GetLine(data As Dictionary(Of String, Integer)) As String
    Dim sb As New StringBuilder()
    For Each kvp As KeyValuePair(Of String, Integer) In data
      sb.Append(kvp.Key).Append(":").Append(kvp.Value).Append(",")
    Next

    ' Trim the trailing comma
    Return sb.ToString().TrimEnd(","c)
  End Function

  Public Function GetDict(RawDict As String) As Dictionary(Of String, Integer)
    ' Create the dictionary
    Dim data As New Dictionary(Of String, Integer)()

    ' Split the line into key-value pairs
    Dim items() As String = RawDict.Split(New Char() {":"c, ","c}, StringSplitOptions.RemoveEmptyEntries)

    ' Iterate through the items and add key-value pairs to the dictionary
    Dim i As Integer = 0
    While i <= items.Length - 1
      Dim key As String = items(i)
      ' An odd number of tokens makes items(i + 1) go out of range, and a value that is not a
      ' number makes Integer.Parse throw.
      Dim value As Integer = Integer.Parse(items(i + 1))
      ' Assigning by index means a repeated key keeps its last value instead of throwing.
      data(key) = value
      i += 2
    End While

    Return data
  End Function


  Public Sub RemoveValueFromArray(ByRef arr As String(), valueToRemove As String)
    ' Only the first match is removed, and the array is left unchanged when the value is absent.
    ' For example, {"a","b","c"} without "b" becomes {"a","c"}.
    Dim index As Integer = Array.IndexOf(arr, valueToRemove)
    If index >= 0 Then
      ' Shift elements to overwrite the value to remove
      For i As Integer = index To arr.Length - 2
        arr(i) = arr(i + 1)
      Next
      ' Resize the array to remove the last element
      Array.Resize(arr, arr.Length - 1)
    End If
  End Sub

#End Region

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      ' When disposing is False, only the base class cleanup runs.
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

End Class
