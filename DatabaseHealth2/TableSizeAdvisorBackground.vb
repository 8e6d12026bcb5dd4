' Estimates how many bytes each column of one table takes, working on a BackgroundWorker and
' reporting column by column. LoadTableSizeData first calls InitTableSizeData, which lists the
' table's columns and keeps their names in m_ColumnArray. It then calls ProcessRow, which runs one
' sizing query per stored column in the same order, and finally sends a Complete report.
' m_totalRows and m_rowCount carry the progress between the two phases, and LoadTableSizeData
' resets each before its phase.
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class TableSizeAdvisorBackground

    Public m_sharedConnection As SqlConnection
    ''' <summary>
    ''' Expected in the form [schema].[table]; it is split on "].[" for the column lookup and
    ''' inserted as written into the sizing query.
    ''' </summary>
    Public m_tableName As String
    Private m_rowCount As Integer
    Private m_totalRows As Integer
    ''' <summary>
    ''' The upper bound is 10000, so 10001 names fit; any further row throws inside
    ''' InitTableSizeData's inner Try, is logged and is not counted.
    ''' </summary>
    Private m_ColumnArray(10000) As String

    Public Sub LoadTableSizeData(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        m_totalRows = 0

        If worker.CancellationPending Then
            e.Cancel = True
        Else
            InitTableSizeData(worker, e)
        End If

        m_rowCount = 0

        If worker.CancellationPending Then
            e.Cancel = True
        Else
            ProcessRow(worker, e)
        End If

        Try

            Dim state As New CurrentState()
            state.stateType = "Complete"
            worker.ReportProgress(0, state)

        Catch ex As Exception
            DebugMessages.Send("TableSizeAdvisorBackground:LoadTableSizeData reporting complete" & vbNewLine & _
            "tableName = " & m_tableName & vbNewLine & _
            ex.Message, 9, "", Nothing)
        End Try

    End Sub

    Public Sub InitTableSizeData(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Dim schemaName() As String
        Dim sqlReader As SqlDataReader

        Try

            ' For [dbo].[Orders] this yields "[dbo" and "Orders]", which become dbo and Orders
            ' once the brackets are stripped.
            schemaName = Split(m_tableName, "].[")

            Dim columnCmd As New SqlCommand(My.Resources.tsqlColumnInfo, m_sharedConnection)
            columnCmd.Parameters.Add("@tableName", SqlDbType.VarChar)
            columnCmd.Parameters("@tableName").Value = schemaName(1).Replace("]", "").Replace("[", "")
            columnCmd.Parameters.Add("@schema", SqlDbType.VarChar)
            columnCmd.Parameters("@schema").Value = schemaName(0).Replace("]", "").Replace("[", "")

            sqlReader = columnCmd.ExecuteReader()

            While sqlReader.Read()
                Try
                    Dim state As New CurrentState()
                    state.stateType = "Init"
                    state.strValue0 = sqlReader(0).ToString
                    state.strValue1 = sqlReader(1)
                    state.strValue2 = sqlReader(2)
                    ' Column 1 of the result is kept as the name that ProcessRow measures, at the
                    ' same index as this row's Init report.
                    m_ColumnArray(m_totalRows) = sqlReader(1)
                    m_totalRows += 1
                    worker.ReportProgress(0, state)
                Catch ex As Exception
                    DebugMessages.Send("InitTableSizeData, inside the while loop" & vbNewLine & ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
                End Try
            End While

            sqlReader.Close()

        Catch ex As Exception
            DebugMessages.Send("TableSizeAdvisorBackground:InitTableSizeData" & vbNewLine & _
            "tableName = " & m_tableName & vbNewLine & _
            ex.Message, 9, "", Nothing)
        End Try

    End Sub

    Public Sub ProcessRow(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Try

            Dim firstColumnName As String
            firstColumnName = m_ColumnArray(0)

            While m_rowCount < m_totalRows

                If worker.CancellationPending Then
                    e.Cancel = True
                    Exit While
                End If

                Dim columnCmd As SqlCommand
                Dim sqlReader As SqlDataReader
                Dim columnName As String

                columnName = m_ColumnArray(m_rowCount)
                ' With at least 2000 rows, @rowCounter is the row count divided by 1000. Up to
                ' 1000 random rows whose checksum modulo @rowCounter is under 10 are sampled, and
                ' their summed lengths are multiplied by @rowCounter. For 50,000 rows @rowCounter
                ' is 50, so 1000 sampled rows times 50 stand for the whole table. Smaller tables
                ' are summed in full, and each value counts 2 bytes on top of its data length.
                Dim x As New XElement("code", New XCData("
DECLARE @rowCounter AS BIGINT;
SELECT  @rowCounter = COUNT(1) / 1000 FROM <<TableName>> WITH (NOLOCK);
IF @rowCounter > 1 
BEGIN
	SELECT  ISNULL(SUM(colLength + 2), 0) * @rowCounter AS spaceUsed
	FROM (
		SELECT top 1000 *
		FROM 
		(
			SELECT isnull(DATALENGTH([<<ColumnName>>]), 0) as colLength
			FROM <<TableName>>  WITH (NOLOCK)
			WHERE (ABS(CAST( (BINARY_CHECKSUM([<<firstColumnName>>], NEWID())) as int))
			 % (@rowCounter)) < 10
		) AS t
		ORDER BY NEWID() 
	) as t2;
END
ELSE
BEGIN
	SELECT  ISNULL(SUM(ISNULL(DATALENGTH([<<ColumnName>>]), 0) + 2), 0) AS spaceUsed
	FROM   <<TableName>> WITH (NOLOCK);
END -- DatabaseHealth 
"))
                Dim sql As String = x.Value

                sql = sql.Replace("<<TableName>>", m_tableName)
                ' Closing brackets in column names are doubled so the name stays valid inside [ ];
                ' the table name is used as given.
                sql = sql.Replace("<<ColumnName>>", columnName.Replace("]", "]]"))
                sql = sql.Replace("<<firstColumnName>>", firstColumnName.Replace("]", "]]"))

                columnCmd = New SqlCommand(sql, m_sharedConnection)
                sqlReader = columnCmd.ExecuteReader()

                If sqlReader.Read Then

                    Dim state As New CurrentState()
                    state.stateType = "ProcessRow"
                    state.lValue = sqlReader(0)
                    ' intValue is the column's index, matching the order of the Init reports.
                    state.intValue = m_rowCount
                    worker.ReportProgress(0, state)
                End If

                sqlReader.Close()
                m_rowCount += 1
            End While

        Catch ex As Exception
            ' An exception ends the whole loop, so later columns get no ProcessRow report, though
            ' LoadTableSizeData still sends Complete.
            DebugMessages.Send("TableSizeAdvisorBackground:ProcessRow" & vbNewLine & _
            "tableName = " & m_tableName & vbNewLine & ex.Message, 9, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Payload for ReportProgress: stateType is Init, ProcessRow or Complete. Init fills the three
    ''' strings from the column query, and ProcessRow fills lValue with the estimated bytes and
    ''' intValue with the column index.
    ''' </summary>
    Public Class CurrentState
        Public stateType As String
        Public strValue0 As String
        Public strValue1 As String
        Public strValue2 As String
        Public lValue As Long
        Public intValue As Integer
    End Class

End Class
