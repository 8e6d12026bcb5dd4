' Lets a user find user databases whose owner is a sysadmin login, or an owner that cannot be
' resolved, and hand them to a login named DBOwner. ShowDialog stores the target database, and the
' Load handler then runs checkDBOwner and showDatabasesWithSysadminOwner. Both button handlers
' rerun that same pair afterwards, so the labels and the list reflect the server's new state.
Imports System.Data.SqlClient

Public Class FixOwnerDialog

    Private database As Database

    ''' <summary>
    ''' Use this overload rather than the base ShowDialog, because the Load handler and both queries
    ''' read the stored database.
    ''' </summary>
    Public Overloads Function ShowDialog(ByRef database As Database) As DialogResult
        Me.database = database
        Return MyBase.ShowDialog()
    End Function

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub FixOwnerDialog_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        checkDBOwner()
        showDatabasesWithSysadminOwner()
    End Sub

    Private Sub checkDBOwner()
        Dim sqlcode As XElement = <code><![CDATA[
          SELECT COUNT(*) AS LoginCount FROM master.dbo.syslogins WHERE LOWER(name) = 'dbowner'; --DatabaseHealth
        ]]></code>
        Dim query As String = sqlcode.Value
        Using conn As New SqlConnection(database.getDataSource + ";App=Database Health Monitor;database=msdb;Pooling=false;")
        conn.Open()
        Dim cmd As New SqlCommand(query, conn)
        Dim q As New Query
        Using reader As SqlDataReader = q.WrapExecuteReader(cmd, 90)
        While reader.Read
            ' The count compares names in lowercase, so a login called DBOwner also counts. Zero
            ' shows the add-login controls and hides the database group; any other count does the
            ' reverse.
            If CInt(reader(0)) = 0 Then
                LoginDoesNotExistLabel.Visible = True
                AddLoginButton.Visible = True
                OwnerExistsLabel.Visible = False
                DatabseGroupBox.Visible = False
            Else
                LoginDoesNotExistLabel.Visible = False
                AddLoginButton.Visible = False
                OwnerExistsLabel.Visible = True
                DatabseGroupBox.Visible = True
            End If
        End While
        End Using
        End Using
    End Sub

    Private Sub showDatabasesWithSysadminOwner()
        ' Only online databases with an id above 4 are listed, excluding SSISDB and distributors.
        ' The first branch lists owners whose sysadmin check returns null, such as an owner SID
        ' with no matching login. The second branch lists sysadmin owners. QUOTENAME turns Sales
        ' into [Sales], which is the form SetOwnerButton_Click splices into its SQL.
        Dim sqlcode As XElement = <code><![CDATA[
;WITH ownerCTE as 
(
	SELECT suser_sname( owner_sid ) as [UserName], 
		    IS_SRVROLEMEMBER('sysadmin', suser_sname( owner_sid )) as [IsSysAdmin],
		    name, 
		    database_id
	    FROM sys.databases
	    WHERE database_id > 4
		AND state_desc = 'ONLINE'
        AND name <> 'SSISDB'
		AND is_distributor = 0
)
SELECT  QUOTENAME(name) as name
    FROM ownerCTE
    WHERE [IsSysAdmin] is null
    UNION ALL 
SELECT QUOTENAME(name) as name
    FROM ownerCTE
    WHERE [IsSysAdmin] = 1;
        ]]></code>
        Dim query As String = sqlcode.Value
        DatabasesListBox.Items.Clear()
        Using conn As New SqlConnection(database.getDataSource + ";App=Database Health Monitor;database=msdb;Pooling=false;")
        conn.Open()
        Dim cmd As New SqlCommand(query, conn)
        Dim q As New Query
        Using reader As SqlDataReader = q.WrapExecuteReader(cmd, 90)
        While reader.Read
            DatabasesListBox.Items.Add(reader(0))
        End While
        ' Preselecting the first row lets Set Owner act without an explicit click.
        If DatabasesListBox.Items.Count > 0 Then
            DatabasesListBox.SelectedIndex = 0
        End If
        End Using
        End Using
    End Sub

    Private Sub AddLoginButton_Click(sender As System.Object, e As System.EventArgs) Handles AddLoginButton.Click
        Dim sqlcode As String
        ' The login must exist before the DENY and DISABLE statements that follow can target it. A
        ' fresh GUID makes each generated password differ.
        sqlcode = "CREATE LOGIN [DBOwner] WITH PASSWORD = 'someReally" + Guid.NewGuid.ToString + "GoodPassword', DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=ON;"
        database.ExecuteNonQuery(sqlcode, 30)
        sqlcode = "DENY CONNECT SQL TO [DBOwner];"
        database.ExecuteNonQuery(sqlcode, 30)
        sqlcode = "ALTER LOGIN [DBOwner] DISABLE;"
        database.ExecuteNonQuery(sqlcode, 30)

        checkDBOwner()
        showDatabasesWithSysadminOwner()
    End Sub

    Private Sub SetOwnerButton_Click(sender As System.Object, e As System.EventArgs) Handles SetOwnerButton.Click
        If DatabasesListBox.SelectedIndex > -1 Then
            Dim dbname As String = DatabasesListBox.SelectedItems(0).ToString
            If dbname.Length > 0 Then
                ' dbname already carries QUOTENAME brackets from the listing query.
                Dim sql As String = "ALTER AUTHORIZATION ON DATABASE::" + dbname + " to DBOwner;"
                database.ExecuteNonQuery(sql, 30)
            End If
        End If
        ' After reassignment, the database drops out of the list once its owner is no longer a
        ' sysadmin.
        checkDBOwner()
        showDatabasesWithSysadminOwner()
    End Sub
End Class
