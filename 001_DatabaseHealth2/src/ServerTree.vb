''' <summary>
''' Builds the server and database sub-trees of MainForm's tree and their popup menus. The menu
''' items call MainForm's TreeMenu_* handlers.
''' </summary>
Public Class ServerTree

    Public Sub addServerSubTree(ByVal serverNode As TreeNode, ByVal connectString As String, ByVal label As String)
        Throw New NotImplementedException()
    End Sub

    Public Sub delayAddServerSubTree(ByVal serverNode As TreeNode, ByVal connectString As String, ByVal label As String)
        Throw New NotImplementedException()
    End Sub

    Public Sub addDatabaseSubTree(ByVal dbNode As TreeNode, ByVal dbName As String, ByVal dataSource As String)
        Throw New NotImplementedException()
    End Sub

    Public Sub delayAddDatabaseSubTree(ByVal dbNode As TreeNode, ByVal dbName As String, ByVal dataSource As String)
        Throw New NotImplementedException()
    End Sub

    Public Sub addAzureServerTreePopupMenu(ByVal serverNode As TreeNode, ByVal serverName As String)
        Throw New NotImplementedException()
    End Sub

    Public Function addPopupMenu(ByVal serverName As String) As ContextMenuStrip
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' "Sort Databases" with By Id / By Name; the saved TreeviewSortBy choice is checked.
    ''' </summary>
    Public Sub LoadSortingSubMenu(ByVal sortMenu As ToolStripMenuItem)
        Dim sortBy As String = New MyXmlSettingsFile().GetValue("TreeviewSortBy", "Name")
        sortMenu.Text = "Sort Databases"
        Dim byId As ToolStripMenuItem = sortMenu.DropDownItems.Add("By Id", Nothing, AddressOf MainForm.TreeMenu_SortDatabaseId)
        byId.Checked = (sortBy = "Id")
        Dim byName As ToolStripMenuItem = sortMenu.DropDownItems.Add("By Name", Nothing, AddressOf MainForm.TreeMenu_SortDatabaseName)
        byName.Checked = (sortBy <> "Id")
    End Sub

    ''' <summary>
    ''' "Sort Instances" with By Name / By Alias; the saved InstanceSortBy choice is checked.
    ''' </summary>
    Public Sub LoadInstanceSortingSubMenu(ByVal sortMenu As ToolStripMenuItem)
        Dim sortBy As String = New MyXmlSettingsFile().GetValue("InstanceSortBy", "ServerName")
        sortMenu.Text = "Sort Instances"
        Dim byName As ToolStripMenuItem = sortMenu.DropDownItems.Add("By Name", Nothing, AddressOf MainForm.TreeMenu_SortInstanceName)
        byName.Checked = (sortBy = "ServerName")
        Dim byAlias As ToolStripMenuItem = sortMenu.DropDownItems.Add("By Alias", Nothing, AddressOf MainForm.TreeMenu_SortInstanceAlias)
        byAlias.Checked = (sortBy <> "ServerName")
    End Sub

End Class
