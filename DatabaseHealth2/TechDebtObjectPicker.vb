' Shows the database's objects in a tree grouped by schema and then by type, and saves the chosen
' object to the settings file. The Load handler builds the tree through the connection handed to
' ShowDialog and preselects the object last remembered in the settings. OK or a double-click saves
' a leaf node's object id and name and closes with OK, while Cancel clears the choice.
Imports System.Data.SqlClient

Public Class TechDebtObjectPicker

  Private m_connection As SqlConnection

  ''' <summary>
  ''' The connection is stored before the base dialog opens, because Load runs inside
  ''' MyBase.ShowDialog and queries through m_connection.
  ''' </summary>
  Public Shadows Function ShowDialog(ByRef connection As SqlConnection) As DialogResult

    m_connection = connection

    Return MyBase.ShowDialog()

  End Function

  Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

    AttemptClose()

  End Sub

  Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

    Dim settingsFile As MyXmlSettingsFile
    settingsFile = New MyXmlSettingsFile()

    ' Writing "0" and saving ensures a cancelled dialog does not keep the earlier choice.
    settingsFile.setSectionValue("TechDebt", "AnalyzeSingleObject", "0")

    settingsFile.Save()

    Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()

  End Sub

  Private Sub callHelp()

    ' Both the link label and the picture box open whatever text the label holds.
    Process.Start(HelpLinkLabel.Text)

  End Sub

  Private Sub HelpLinkLabel_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles HelpLinkLabel.LinkClicked

    callHelp()

  End Sub

  Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

    callHelp()

  End Sub

  Private Sub TechDebtObjectPicker_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    Dim settingsFile As New MyXmlSettingsFile
    Dim q As New Query
    Dim cmd As SqlCommand
    Dim reader As SqlDataReader
    Dim theSchema As String
    Dim theType As String
    Dim theNode As TreeNode = Nothing
    Dim theNodeType As TreeNode = Nothing
    Dim lastObjectID As String
    Dim lastAnalyzeSingleObject As Int64

    cmd = New SqlCommand(My.Resources.tsqlDebtListAllObjects, m_connection)
    reader = q.WrapExecuteReader(cmd, 90)

    theSchema = ""
    theType = ""

    lastObjectID = settingsFile.GetSectionValue("TechDebt", "LastAnalyzeSingleObject", "")

    lastAnalyzeSingleObject = 0

    ' An empty setting leaves the id at 0; "42" becomes 42, and the node whose object_id is 42
    ' gets expanded and selected.
    If Len(lastObjectID) > 0 Then

      lastAnalyzeSingleObject = CLng(lastObjectID)

    End If

    TreeView1.Nodes.Clear()

    While reader.Read()

      ' A schema or type node is made only when the value changes from the previous row, so rows
      ' must arrive grouped by schema and then type.
      If theSchema <> reader("theSchema") Then

        theNode = New TreeNode(reader("theSchema"))
        TreeView1.Nodes.Add(theNode)

        theSchema = reader("theSchema")

        theType = ""

      End If

      If theType <> reader("LongType") Then

        theNodeType = New TreeNode(reader("LongType"))
        theNode.Nodes.Add(theNodeType)

        theType = reader("LongType")

      End If

      If Not theNodeType Is Nothing Then

        Dim oNode As New TreeNode(reader("ObjName"))
        ' The object_id in the tooltip is what AttemptClose saves, and it marks leaf nodes.
        oNode.ToolTipText = reader("object_id")

        theNodeType.Nodes.Add(oNode)

        If lastAnalyzeSingleObject = reader("object_id") Then

          theNode.Expand()
          theNodeType.Expand()
          oNode.EnsureVisible()

          TreeView1.SelectedNode = oNode

        End If

      End If

    End While

    reader.Close()

  End Sub

  Private Sub AttemptClose()

    Dim theSelectedNode As TreeNode

    theSelectedNode = TreeView1.SelectedNode

    If Not theSelectedNode Is Nothing Then

      ' Schema and type nodes have no tooltip, so choosing them leaves the dialog open.
      If theSelectedNode.ToolTipText <> "" Then

        Dim settingsFile As MyXmlSettingsFile

        settingsFile = New MyXmlSettingsFile()

        settingsFile.setSectionValue("TechDebt", "AnalyzeSingleObject", theSelectedNode.ToolTipText)
        settingsFile.setSectionValue("TechDebt", "AnalyzeSingleObjectName", theSelectedNode.Text)

        settingsFile.Save()

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

      End If

    End If

  End Sub

  Private Sub TreeView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.DoubleClick

    AttemptClose()

  End Sub


End Class
