''' <summary>
''' Gathers index fragmentation for one database on a BackgroundWorker thread, in two passes over
''' one shared connection. DoIndexes first fills m_fragStats from the tsqlIndexesBySize resource
''' query with up to 9,998 rows above a size threshold read from settings, then ends the list with
''' an empty first column. It then walks the rows up to that marker. For each row, UpdateForOneIndex
''' runs the fragmentation query, stores the results in columns 10 to 13 and sends a fragUpdate
''' CurrentState. Cancellation is checked before each stage and each row, and errors go to
''' DebugMessages instead of stopping the worker.
''' </summary>
Public Class IndexFragBackground
    ''' <summary>
    ''' In seconds; used both as the connect timeout and as the query timeout passed to
    ''' WrapExecuteReader.
    ''' </summary>
    Dim m_queryTimeoutTime As Integer = 600 'ten minutes
    Public m_connectString As String = ""
    Public m_databaseName As String = ""
    ''' <summary>
    ''' 10,001 rows by 14 columns. Columns 0 to 9 copy the listing query; columns 10 to 13 hold the
    ''' partition, percent, bytes and page count from UpdateForOneIndex. A row whose column 0 is
    ''' empty ends the list.
    ''' </summary>
    Dim m_fragStats(10000, 13) As String
    Dim m_sharedConnection As SqlClient.SqlConnection

    Public Sub DoIndexes(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Dim settings As New MyXmlSettingsFile()
        Dim minSizePages As Long = settings.GetValueAsInt("MinPagesOnIndexFrag", 0)
        ' Pages are 8 KB, so a setting of 100 pages gives 819,200 bytes, and this is compared
        ' against column 5 of the listing.
        Dim minSizeByte As Long = minSizePages * 8192

        If worker.CancellationPending Then
            e.Cancel = True
        Else
            Try
                m_sharedConnection = New SqlClient.SqlConnection(m_connectString & ";Connection Timeout=" & _
                    m_queryTimeoutTime.ToString() & ";Pooling=false;")
                m_sharedConnection.Open()
            Catch x As Exception
                ' A failed open is only logged; the later stages still run and log their own
                ' errors.
                DebugMessages.Send("DoIndexes:1:" & vbCrLf & vbCrLf & x.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            End Try
        End If

        If worker.CancellationPending Then
            e.Cancel = True
        Else
            Try
                Dim offset As Integer = 0

                Dim cmd As New SqlClient.SqlCommand(My.Resources.tsqlIndexesBySize, m_sharedConnection)
                Dim q As New Query
                Using reader As SqlClient.SqlDataReader = q.WrapExecuteReader(cmd, m_queryTimeoutTime)

                ' Stopping at 9,998 rows leaves a free row for the empty marker written after the
                ' loop.
                Do While reader.Read And offset < 9998
                    If worker.CancellationPending Then
                        e.Cancel = True
                        Exit Do
                    End If
                    If reader(5) > minSizeByte Then
                        For x = 0 To 9
                            m_fragStats(offset, x) = reader(x)
                        Next
                        offset += 1
                    End If
                Loop

                End Using
                ' Marks where the second pass stops, so any rows past it from an earlier run on
                ' this instance are ignored.
                m_fragStats(offset, 0) = ""

            Catch x As Exception
                DebugMessages.Send("DoIndexes:2:" & vbCrLf & vbCrLf & x.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            End Try
        End If

        If worker.CancellationPending Then
            e.Cancel = True
        Else
            ' Now for every one of the results, determine the rowcount and other metrics.
            Try
                Dim fragOffset As Integer = 0
                ' Len of a cell that was never set (Nothing) is also 0, so if the listing failed
                ' before filling row 0 this loop does not run.
                Do While Len(m_fragStats(fragOffset, 0)) > 0
                    If worker.CancellationPending Then
                        e.Cancel = True
                        Exit Do
                    Else
                        UpdateForOneIndex(worker, e, fragOffset, minSizePages)
                        fragOffset += 1
                    End If
                Loop

            Catch x As Exception
                DebugMessages.Send("DoIndexes:3:" & vbCrLf & vbCrLf & x.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            End Try
        End If
        Try
            m_sharedConnection.Close()
        Catch x As Exception
            DebugMessages.Send("DoIndexes:4:" & vbCrLf & vbCrLf & x.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    Private Sub UpdateForOneIndex(ByVal worker As System.ComponentModel.BackgroundWorker, _
                                 ByVal e As System.ComponentModel.DoWorkEventArgs, _
                                 ByVal fragOffset As Integer, _
                                 ByVal minSizePages As Long)

        If worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        Try
            Dim q As New Query
            Dim cmd As New SqlClient.SqlCommand(My.Resources.tsqlIndexFragmentationOne, m_sharedConnection)

            ' The table and index ids come from listing columns 6 and 7, which are stored as
            ' strings and converted to Int when the command is sent.
            cmd.Parameters.Add("@dbName", SqlDbType.VarChar)
            cmd.Parameters("@dbName").Value = m_databaseName
            cmd.Parameters.Add("@tableId", SqlDbType.Int)
            cmd.Parameters("@tableId").Value = m_fragStats(fragOffset, 6)
            cmd.Parameters.Add("@indexId", SqlDbType.Int)
            cmd.Parameters("@indexId").Value = m_fragStats(fragOffset, 7)

            Using reader As SqlClient.SqlDataReader = q.WrapExecuteReader(cmd, m_queryTimeoutTime)
            If worker.CancellationPending Then
                e.Cancel = True
            Else
                ' Only an index whose page count (column 2) exceeds the page threshold is stored
                ' and reported. Example: 128 pages gives 128 × 8 × 1024 = 1,048,576 bytes.
                If reader.Read() AndAlso reader(2) > minSizePages Then
                    m_fragStats(fragOffset, 10) = reader(0)
                    m_fragStats(fragOffset, 11) = reader(1)
                    ' Convert pagecount into ByteCount
                    m_fragStats(fragOffset, 12) = reader(2) * 8 * 1024
                    m_fragStats(fragOffset, 13) = reader(2)

                    Dim state As New CurrentState
                    state.action = "fragUpdate"
                    state.offset = fragOffset
                    state.tableid = m_fragStats(fragOffset, 6)
                    state.indexid = m_fragStats(fragOffset, 7)
                    state.partition = reader(0)
                    state.percent = reader(1)
                    state.bytes = reader(2) * 8 * 1024
                    state.pageCount = reader(2)
                    worker.ReportProgress(0, state)
                End If
            End If
            End Using

        Catch x As Exception
            DebugMessages.Send("UpdateForOneIndex:1:" & vbCrLf & vbCrLf & x.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Progress payload; offset tells the receiver which m_fragStats row the values belong to.
    ''' </summary>
    Public Class CurrentState
        Public action As String
        Public offset As String
        Public tableid As Integer
        Public indexid As Integer
        Public partition As String
        Public percent As String
        Public bytes As String
        Public pageCount As String
    End Class

End Class
