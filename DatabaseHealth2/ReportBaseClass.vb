' Provides the shared plumbing for report screens: holding the main form and database, running one
' SQL query at a time into a data reader, and showing results or failures on the main form. A
' report calls SetInitialParams first, then OpenQuery, reads from reader, and calls CloseQuery.
' Messages are drawn as labels with fixed names, so each new message can find and remove the
' previous one. HandleException sorts exceptions by their message text into connection failures,
' known permission problems shown as HTML pages, and general crashes that are logged and reported.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient

Public Class ReportBaseClass
    ''' <summary>
    ''' This value is passed to Query.WrapExecuteReader with every command opened by OpenQuery.
    ''' </summary>
    Protected queryTimeout As Integer = 90
    Protected toolbarPanel As New Panel

    Protected mainForm As MainForm
    Protected database As Database = Nothing
    Protected connection As SqlConnection = Nothing
    Private command As SqlCommand = Nothing
    Private query As Query = Nothing
    Protected reader As SqlDataReader = Nothing
    ''' <summary>
    ''' Captured only for error logging, and stays empty when SetInitialParams receives no database.
    ''' </summary>
    Private compatibilityLevel As String = ""
    ''' <summary>
    ''' HandleException does its work only while this flag is False.
    ''' </summary>
    Private exceptionHandled As Boolean = False

    Sub SetInitialParams(ByRef mainFormIn As MainForm, ByRef database As Database, Optional ByVal skipRemove As Boolean = False)
        Me.database = database
        Me.mainForm = mainFormIn
        ' A report may be set up without a database. In that case the compatibility level is not
        ' read.
        If IsNothing(database) = False Then
            compatibilityLevel = CStr(Me.database.getCompatibilityLevel())
        End If
        ' Passing skipRemove keeps the controls already on the main form instead of clearing them
        ' before the report draws its own.
        If skipRemove = False Then
            mainForm.removeAllListViewsAndCharts()
        End If
    End Sub

    Protected Function OpenQuery(ByVal tsql As String, Optional ByVal parameter1 As String = "", Optional ByVal parameter2 As String = "") As Boolean
        OpenQuery = False
        Try
            ' Pooling=false makes each Close release the physical connection rather than return it
            ' to the ADO.NET pool.
            connection = New SqlConnection(database.getFullDataSourceString & ";Pooling=false;")
            connection.Open()
            command = New SqlCommand(tsql, connection)
            ' A parameter is added only when its value is non-empty. An empty string therefore
            ' means "no parameter", not an empty-string value.
            If Len(parameter1) > 0 Then
                command.Parameters.Add("@parameter1", SqlDbType.VarChar)
                command.Parameters("@parameter1").Value = parameter1
            End If
            If Len(parameter2) > 0 Then
                command.Parameters.Add("@parameter2", SqlDbType.VarChar)
                command.Parameters("@parameter2").Value = parameter2
            End If
            query = New Query()
            ' The reader stays open on the live connection until CloseQuery, so callers must read
            ' it before closing.
            reader = query.WrapExecuteReader(command, queryTimeout)
            OpenQuery = True
        Catch ex As Exception
            ' The failure may come after the connection opened, so CloseQuery releases whatever
            ' was created before the error is shown and False is returned.
            CloseQuery()
            HandleException(ex)
        End Try
    End Function

    Protected Sub CloseQuery()
        Try
            ' Each close has its own handler. A reader that is still Nothing, or fails to close,
            ' then does not stop the connection from being closed.
            Try
                reader.Close()
            Catch ex As Exception
                'Eat this error
            End Try
            Try
                connection.Close()
            Catch ex As Exception
                'Eat this error
            End Try
            ' Clearing the fields lets a later OpenQuery start from nothing.
            query = Nothing
            reader = Nothing
            command = Nothing
            connection = Nothing
        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub

    Protected Sub resizeNumericListviewColumn(ByVal maxValue As Long, ByVal maxSpace As Integer, ByRef lv As ListView, ByVal columnToResize As Integer)
        Try
            ' When the largest value needs more room than given, the column fits its contents.
            ' Otherwise it fits its header. For example, maxValue 123456 with maxSpace 1000 fits
            ' to content.
            If maxValue > maxSpace Then
                lv.AutoResizeColumn(columnToResize, ColumnHeaderAutoResizeStyle.ColumnContent)
            Else
                lv.AutoResizeColumn(columnToResize, ColumnHeaderAutoResizeStyle.HeaderSize)
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Protected Sub removeNoneFoundMessage()
        If IsNothing(mainForm) = False Then
            ' Matches labels by the three names that showNoneFoundMessage and showErrorMessage
            ' assign, so only message labels are removed.
            For Each ctrl In mainForm.Controls
                If TypeOf (ctrl) Is Label Then
                    If CType(ctrl, Label).Name = "noneFoundMessage1" Then
                        mainForm.Controls.Remove(ctrl)
                    End If
                    If CType(ctrl, Label).Name = "noneFoundMessage2" Then
                        mainForm.Controls.Remove(ctrl)
                    End If
                    If CType(ctrl, Label).Name = "noneFoundMessage3" Then
                        mainForm.Controls.Remove(ctrl)
                    End If
                End If
            Next
            ' An identical second pass scans the collection again as it stands after the first
            ' pass's removals.
            For Each ctrl In mainForm.Controls
                If TypeOf (ctrl) Is Label Then
                    If CType(ctrl, Label).Name = "noneFoundMessage1" Then
                        mainForm.Controls.Remove(ctrl)
                    End If
                    If CType(ctrl, Label).Name = "noneFoundMessage2" Then
                        mainForm.Controls.Remove(ctrl)
                    End If
                    If CType(ctrl, Label).Name = "noneFoundMessage3" Then
                        mainForm.Controls.Remove(ctrl)
                    End If
                End If
            Next
        End If
    End Sub

    Sub showNoneFoundMessage(ByVal message As String, Optional ByVal details As String = "")
        If IsNothing(mainForm) = False Then
            removeNoneFoundMessage()

            ' Labels start 20 pixels right of the tree width so they sit beside the navigation
            ' tree rather than under it.
            Dim reportX As Integer = mainForm.getTreeWidth()

            Dim l2 As New Label
            l2.Size = New System.Drawing.Size(700, 30)
            l2.Text = "No results found."
            l2.Font = New System.Drawing.Font(l2.Font.Name, 16)
            l2.ForeColor = ColorHelper.getColors("nonefoundmessage")
            l2.Name = "noneFoundMessage1"
            l2.Location = New Drawing.Point(reportX + 20, 150)
            mainForm.Controls.Add(l2)

            Dim l As New Label
            l.Size = New System.Drawing.Size(700, 60)
            l.Text = message
            l.Font = New System.Drawing.Font(l.Font.Name, 14)
            l.ForeColor = ColorHelper.getColors("nonefoundmessage")
            l.Name = "noneFoundMessage2"
            l.Location = New Drawing.Point(reportX + 20, 200)
            mainForm.Controls.Add(l)

            ' The third label is added only when details are given. Otherwise only the title and
            ' message appear.
            If Len(details) > 0 Then
                Dim l3 As New Label
                l3.Size = New System.Drawing.Size(700, 30)
                l3.Text = details
                l3.Font = New System.Drawing.Font(l3.Font.Name, 12)
                l3.ForeColor = ColorHelper.getColors("nonefoundmessage")
                l3.Name = "noneFoundMessage3"
                l3.Location = New Drawing.Point(reportX + 20, 260)
                mainForm.Controls.Add(l3)
            End If

        End If
    End Sub

    Public Sub showErrorMessage(message As String, Optional details As String = "")
        If IsNothing(mainForm) = False Then
            removeNoneFoundMessage()

            ' The debug button is revealed so the user can open the error details logged by
            ' HandleException.
            mainForm.DebugButton.Visible = True

            Dim reportX As Integer = mainForm.getTreeWidth()

            Dim l2 As New Label
            l2.Size = New System.Drawing.Size(700, 30)
            l2.Text = "An error occurred when running this report."
            l2.Font = New System.Drawing.Font(l2.Font.Name, 16)
            l2.ForeColor = ColorHelper.getColors("nonefoundmessage")
            l2.Name = "noneFoundMessage1"
            l2.Location = New Drawing.Point(reportX + 20, 50)
            mainForm.Controls.Add(l2)

            Dim l As New Label
            l.Size = New System.Drawing.Size(700, 30)
            l.Text = message
            l.Font = New System.Drawing.Font(l.Font.Name, 14)
            l.ForeColor = ColorHelper.getColors("nonefoundmessage")
            l.Name = "noneFoundMessage2"
            l.Location = New Drawing.Point(reportX + 20, 100)
            mainForm.Controls.Add(l)


            If Len(details) > 0 Then
                Dim l3 As New Label
                l3.Size = New System.Drawing.Size(700, 30)
                l3.Text = details
                l3.Font = New System.Drawing.Font(l3.Font.Name, 12)
                l3.ForeColor = ColorHelper.getColors("nonefoundmessage")
                l3.Name = "noneFoundMessage3"
                l3.Location = New Drawing.Point(reportX + 20, 160)
                mainForm.Controls.Add(l3)
            End If

        End If
    End Sub

    Sub showHtmlErrorMessage(ByVal messageStringName As String)
        If IsNothing(mainForm) = False Then
            removeNoneFoundMessage()
            mainForm.hideAllPanelsShowTitle("Database Health Monitor User Permissions Issue")
            Dim p As New System.Windows.Forms.Panel 'note: this is necessary to make the title display properly
            p.Name = "User Permissions Issue"
            mainForm.m_currentListView = Nothing
            mainForm.hideAllPanelsShowOne(p, "User Permissions Issue")

            Dim w As New WebBrowser
            w = New WebBrowser
            w.AllowWebBrowserDrop = False
            w.Dock = DockStyle.Fill
            w.IsWebBrowserContextMenuEnabled = True
            w.Name = "webBrowser"
            w.ScrollBarsEnabled = False
            w.TabIndex = 0
            w.WebBrowserShortcutsEnabled = True
            w.Visible = True
            mainForm.m_currentPanel.Controls.Add(w)
            ' Navigating to about:blank gives the browser a Document that the HTML can be written
            ' into.
            w.Navigate("about:blank")
            Dim htmlText As String
            ' The page text is looked up by key in the main form's language strings, not built
            ' here.
            htmlText = mainForm.m_strLanguages.Load(messageStringName)

            w.Document.Write(htmlText)

            ' Link clicks in the page go to the main form's navigation handler.
            Dim h As New WebBrowserNavigatingEventHandler(AddressOf mainForm.WebBrowser_Navigating)
            AddHandler w.Navigating, h
        End If
    End Sub

    Protected Sub HandleException(ByRef ex As Exception, Optional ByVal details As String = "")
        ' The flag is checked before any classification, so nothing is shown or logged when it is
        ' True.
        If exceptionHandled = False Then
            ' pos records whether a connection-level failure was matched. Once it is not -1, the
            ' permission checks below are skipped. Matching uses IndexOf on the exception message
            ' and is case-sensitive.
            Dim pos As Integer = ex.Message.IndexOf("A network-related or instance-specific error occurred while establishing a connection to SQL Server")
            If pos = -1 Then
                pos = ex.Message.IndexOf("A transport-level error has occurred when sending the request to the server.")
            End If
            If pos = -1 Then
                pos = ex.Message.IndexOf("Login failed for user '")
            End If

            ' Each permission case shows its own HTML help page and returns early, so no log entry
            ' or crash message follows.
            If pos = -1 Then
                'User permissions issues
                pos = ex.Message.IndexOf("The EXECUTE permission was denied on the object 'xp_readerrorlog'")
                If pos > -1 Then
                    showHtmlErrorMessage("UserPermisionsxp_readerrorlog")
                    Return
                End If
            End If
            If pos = -1 Then
                'User permissions issues
                pos = ex.Message.IndexOf("The EXECUTE permission was denied on the object 'agent_datetime', database 'msdb', schema 'dbo'.")
                If pos > -1 Then
                    showHtmlErrorMessage("UserPermisions_agent_datetime")
                    Return
                End If
            End If
            If pos = -1 Then
                'User permissions issues
                pos = ex.Message.IndexOf("The SELECT permission was denied on the object 'sysaltfiles', database 'mssqlsystemresource', schema 'sys'.")
                If pos > -1 Then
                    showHtmlErrorMessage("UserPermisions_sysaltfiles")
                    Return
                End If
            End If
            If pos = -1 Then
                'User permissions issues
                pos = ex.Message.IndexOf("The SELECT permission was denied on the object 'sysjobhistory', database 'msdb', schema 'dbo'.")
                If pos > -1 Then
                    showHtmlErrorMessage("UserPermisions_sysjobhistory")
                    Return
                End If
            End If
            If pos = -1 Then
                'User permissions issues
                pos = ex.Message.IndexOf("VIEW SERVER STATE permission was denied on object 'server', database 'master'.")
                If pos > -1 Then
                    showHtmlErrorMessage("UserPermisions_ViewServerState")
                    Return
                End If
            End If


            ' Unrecognised errors are logged with the compatibility level, message and caller
            ' details before the crash labels appear. For example, "Login failed for user 'x'"
            ' never gets here because it set pos above.
            If pos = -1 Then
                Dim detail As String = "compatibilityLevel = " & compatibilityLevel.ToString & vbCrLf & ex.Message & vbCrLf & details
                DebugMessages.Send(detail, DebugMessages.MessageTypes.MSG_ERROR, "", database)
                showErrorMessage("The report being run appears to have crashed.",
                                 "Click the debug button at the top of the window to see details on the error.")
            Else
                ' All three connection-failure messages end here with the same retry advice.
                showNoneFoundMessage("Unable to connect to SQL Server.", "Try refreshing this report, or checking the status of the SQL server.")
            End If

        End If
    End Sub

End Class
