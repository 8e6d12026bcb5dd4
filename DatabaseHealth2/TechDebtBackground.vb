' Runs a technical-debt scan on a background worker. It opens its own connection, loads an XML
' list of debt checks from resources, and runs each paramQuery whose TechDebt setting is "On".
' Each check first reports a start notice through ReportProgress. When its iterator is object_id,
' it then lists user objects from sys.objects and runs the check's T-SQL once per object,
' reporting each row with a positive score as a CurrentState scaled by a multiplier. All methods
' share the connection field, so the two analyze methods only work while ScanForDebt holds it
' open; cancellation is checked between checks, objects and rows.
Imports System.ComponentModel
Imports System.Xml

Public Class TechDebtBackground

    ''' <summary>
    ''' Opened and closed by ScanForDebt; every command built in analyzeQueryForObjects runs on it.
    ''' </summary>
    Private m_connection As Data.SqlClient.SqlConnection
    ''' <summary>
    ''' When nonzero, only the object with this object_id is analyzed; 0 means every object.
    ''' </summary>
    Private m_analyzeSingleObject As Int64 = 0
    Public database As Database = Nothing

    ''' <summary>
    ''' Sent as the user state of ReportProgress. An instance with score 0 and empty fields except
    ''' debtType marks the start of a check; any other instance is one finding for one object.
    ''' </summary>
    Public Class CurrentState
        Public score As Int32
        Public debtName As String
        Public debtMessage As String
        Public debtUrl As String
        Public debtType As String
        Public object_id As Int32
        Public object_type As String
    End Class


    Public Sub ScanForDebt(ByVal worker As BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)

        ' Turning pooling off means Close at the end releases the physical connection instead of
        ' returning it to a pool.
        m_connection = New Data.SqlClient.SqlConnection(database.getFullDataSourceString() + ";Pooling=false;")
        m_connection.Open()

        Dim currentState As New CurrentState

        Dim settings As New MyXmlSettingsFile
        Dim stringHelper As New StringHelper
        ' The setting is read as text and stripped to digits; the default "0" analyzes all
        ' objects.
        m_analyzeSingleObject = stringHelper.NumbersOnlyAsInt64(settings.GetSectionValue("TechDebt", "AnalyzeSingleObject", "0"))

        Dim xmlDoc As New XmlDocument
        xmlDoc.LoadXml(My.Resources.xmlTechDebtList)

        Dim rootNode As XmlNode = xmlDoc.DocumentElement
        Dim paramQueries As XmlNodeList = rootNode.SelectNodes("/debt/paramQuery")

        For Each paramQueryNode As XmlNode In paramQueries
            ' e.Cancel is tested as well because analyzeQueryForObjects sets it when it sees
            ' CancellationPending, so the scan stops after the current check.
            If worker.CancellationPending Or e.Cancel Then
                e.Cancel = True
                Exit For
            End If

            Try
                If paramQueryNode.Attributes("name") IsNot Nothing Then
                    ' Each check can be switched off by a key named "Debt" plus its id, for
                    ' example Debt12 for id 12; a missing key defaults to "On".
                    If settings.GetSectionValue("TechDebt", "Debt" & paramQueryNode.Attributes("id").Value.ToString, "On") = "On" Then
                        analyzeParamQuery(worker, e, paramQueryNode.Attributes("id").InnerText, rootNode)
                    End If
                End If

            Catch ex As Exception
                ' An exception from any check cancels the whole scan instead of moving on to the
                ' next check.
                e.Cancel = True
                Exit For
            End Try
        Next

        m_connection.Close()
    End Sub

    Public Function analyzeParamQuery(ByVal worker As BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs, ByVal id As String, ByRef root As XmlNode)
        Dim score As Int32 = 0

        ' The check is looked up again by its id, so ids must be unique among paramQuery elements;
        ' otherwise the first match is used.
        Dim paramQueryNode As XmlNode = root.SelectSingleNode("/debt/paramQuery[@id = """ + id + """]")
        Dim tsql As String = ""
        If paramQueryNode.SelectSingleNode("tsql") IsNot Nothing Then
            ' The check's own tsql child takes precedence; otherwise the text comes from the
            ' shared /debt/query named by sharedQueryId. The appended text is a T-SQL line
            ' comment, so it does not change what the statement does.
            tsql = paramQueryNode.SelectSingleNode("tsql").InnerText + " -- DatabaseHealth "
        Else
            tsql = root.SelectSingleNode("/debt/query[@id = """ + paramQueryNode.Attributes("sharedQueryId").InnerText + """]/tsql").InnerText + " -- DatabaseHealth "
        End If

        Dim currentState As New CurrentState()
        currentState.debtName = ""
        currentState.score = 0
        currentState.debtMessage = ""
        currentState.debtUrl = ""
        currentState.object_id = 0
        currentState.object_type = ""
        currentState.debtType = paramQueryNode.Attributes("name").InnerText
        worker.ReportProgress(0, currentState)
        
        ' Only checks whose iterator is object_id produce findings; any other check reports just
        ' its start notice.
        If paramQueryNode.Attributes("iterator") IsNot Nothing AndAlso paramQueryNode.Attributes("iterator").InnerText = "object_id" Then
            analyzeQueryForObjects(worker, e, id, root, paramQueryNode, tsql)
        End If

        Return score
    End Function

    Public Function analyzeQueryForObjects(ByVal worker As BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs, ByVal id As String, ByRef root As XmlNode, ByRef node As XmlNode, ByVal tsql As String)
        Dim score As Int32 = 0

        Try
            Dim ids As New List(Of Int32)
            Dim multipler As Integer = 1
            
            Dim sh As New StringHelper
            Dim query As New Query
            ' Lists objects not shipped by Microsoft, excluding type SQ and the database-diagram
            ' support objects, in object_id order.
            Dim objectQueryCmd As New Data.SqlClient.SqlCommand("SELECT o.[object_id], o.[type] FROM sys.objects AS o " & _
                                                                " WHERE o.[is_ms_shipped] = 0 AND o.[type] != 'SQ' AND o.name not in ('sp_helpdiagrams', 'sp_helpdiagramdefinition', 'sp_creatediagram',  " & _
                                                                " 'sp_renamediagram', 'sp_alterdiagram', 'sp_dropdiagram', 'fn_diagramobjects', 'sp_upgradediagrams', 'sp_upgraddiagrams')" & _
                                                                " ORDER BY o.[object_id]; --DatabaseHealth", m_connection)

            If node.Attributes("multiplier") IsNot Nothing Then
                multipler = sh.NumbersOnlyAsInt32(node.Attributes("multiplier").InnerText)
            End If

            Dim settings = New MyXmlSettingsFile
            ' The setting "Debt<id>Points" overrides the attribute, and the attribute value is the
            ' default. With multiplier="3" and no setting the multiplier is 3; with the setting
            ' "5" it is 5. A row score of 2 is then reported as 10.
            multipler = sh.NumbersOnlyAsInt32(settings.GetSectionValue("TechDebt", "Debt" + node.Attributes("id").InnerText + "Points", multipler))

            ' All ids are collected and this reader is closed before any check query runs, because
            ' both use m_connection, which cannot run another command while a reader is open on it
            ' unless MARS is enabled.
            Dim objectReader As Data.SqlClient.SqlDataReader = query.WrapExecuteReader(objectQueryCmd, 90)
            Try
                While objectReader.Read
                    If (worker.CancellationPending) Then
                        e.Cancel = True
                        Exit While
                    End If

                    If m_analyzeSingleObject = 0 Or m_analyzeSingleObject = objectReader(0) Then
                        ids.Add(objectReader(0))
                    End If

                End While
            Finally
                objectReader.Close()
            End Try

            For Each objValue As Int32 In ids
                If (worker.CancellationPending) Then
                    e.Cancel = True
                    Exit For
                End If

                Dim q As New Query
                Dim queryCmd = New Data.SqlClient.SqlCommand(tsql, m_connection)
                ' Every check query gets the current object id as @idToFind.
                queryCmd.Parameters.Add("@idToFind", Data.SqlDbType.Int)
                queryCmd.Parameters("@idToFind").Value = objValue

                ' Extra parameters come from param children. @threshold is always bound to 100,
                ' @term binds @searchString from the term element's term attribute, and any other
                ' value is ignored.
                For Each paramValue As XmlNode In node.SelectNodes("param")
                    Select Case paramValue.InnerText
                        Case "@threshold"
                            queryCmd.Parameters.Add("@threshold", Data.SqlDbType.Int)
                            queryCmd.Parameters("@threshold").Value = 100
                        Case "@term"
                            Dim searchString As String = node.SelectSingleNode("term").Attributes("term").InnerText
                            queryCmd.Parameters.Add("@searchString", Data.SqlDbType.VarChar)
                            queryCmd.Parameters("@searchString").Value = searchString
                    End Select
                Next

                Dim reader As Data.SqlClient.SqlDataReader = Nothing
                Try
                    reader = q.WrapExecuteReader(queryCmd, 30)
                    While reader.Read
                        If (worker.CancellationPending) Then
                            e.Cancel = True
                            Exit While
                        End If

                        ' The check's result set must supply Score, Name, DebtMessage, url,
                        ' object_id and object_type; only rows with a positive score count.
                        If reader("Score") > 0 Then
                            score += reader("Score") * multipler

                            Dim currentState As New CurrentState()
                            currentState.debtName = reader("Name")
                            currentState.score = reader("Score") * multipler
                            currentState.debtMessage = reader("DebtMessage")
                            currentState.debtUrl = reader("url")
                            currentState.debtType = node.Attributes("name").InnerText
                            currentState.object_id = reader("object_id")
                            currentState.object_type = reader("object_type")
                            worker.ReportProgress(0, currentState)
                        End If
                    End While

                    reader.Close()

                Catch dbEx As Exception
                    If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
                    ' The error is logged together with the T-SQL and the object id, and the
                    ' method returns, so the remaining objects for this check are skipped.
                    Dim message As String = dbEx.Message + vbCrLf + tsql + vbCrLf + "id = " + objValue.ToString
                    DebugMessages.Send(message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
                    Return score
                End Try
            Next
        Catch ex As Exception
            ' Failures outside the per-object queries, such as the object list query, are logged
            ' with the T-SQL.
            DebugMessages.Send(ex.Message + vbCrLf + tsql, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

        Return score
    End Function

End Class
