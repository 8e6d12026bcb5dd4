Imports System.Data.SqlClient
Partial Public Class HistoricDBVersionUpgrader

    ''' <summary>
    ''' Brings the history database up to date: connects, makes sure the version table exists, then
    ''' runs every upgrade step whose starting version matches the stored one. A failed connection
    ''' skips the whole upgrade without a message. Any later failure is shown to the user and stops
    ''' the remaining steps.
    ''' </summary>
    Sub checkVersionAndUpgrade()

        ' An empty connection string means no history database is set up, so nothing is done.
        If m_connectionString.Length > 0 Then

            ' The database name and options are appended after the caller's string, so for
            ' SqlClient they take precedence over the same keywords given earlier. Pooling=false
            ' means closing this connection ends the physical connection instead of returning it
            ' to the pool.
            Dim connectionHistory As New SqlClient.SqlConnection(m_connectionString & ";App=Database Health Monitor;database=DBHealthHistory;Pooling=false;")

            ' Only the open is inside this Try. The connection object is built on the line above
            ' it, so an exception from the SqlConnection constructor, such as one for a malformed
            ' connection string, is not caught here and reaches the caller instead.
            Try
                ' Open is tried on its own so that an unreachable or missing history database is
                ' not reported as an upgrade error.
                connectionHistory.Open()
            Catch ex As Exception
                ' Clearing the reference is the only signal that the open failed; the check below
                ' then skips everything.
                connectionHistory = Nothing
            End Try

            ' Every path past this check ends in the Finally below, which disposes the connection
            ' whether the upgrade finishes or throws part way through.
            If Not connectionHistory Is Nothing Then

                ' One handler covers the table check, the table creation, the seeding and every
                ' upgrade step. The first exception from any of them skips all later steps and
                ' goes straight to the message box.
                Try

                    ' Stays False unless the check below finds a row, so any empty result set
                    ' sends the run into table creation.
                    Dim historyTableExists As Boolean = False

                    ' == first of all, check if the table is there == '
                    Dim sqlCommand As New SqlClient.SqlCommand(m_tsqlCheckTableExists, connectionHistory)
                    ' The reader is declared without Using. If reading throws before the Close
                    ' below, it stays open until the connection is disposed in the Finally.
                    Dim sqlReader As SqlClient.SqlDataReader

                    ' The query text comes from m_tsqlCheckTableExists and runs with the command's
                    ' default timeout, which for SqlCommand is 30 seconds. A timeout throws into
                    ' the Catch below like any other failure.
                    sqlReader = sqlCommand.ExecuteReader
                    ' The table counts as present if the check query returns any row at all; the
                    ' row's content is not read.
                    If sqlReader.Read Then
                        ' Only the presence of a first row matters, so a result of one row and a
                        ' result of many rows give the same outcome.
                        historyTableExists = True
                    End If
                    ' The reader must be closed before the next command runs, because a
                    ' SqlConnection without MARS allows only one open reader.
                    sqlReader.Close()

                    ' Creation and seeding happen only when no row came back. On every later start
                    ' this block is skipped and the stored version is left as it is.
                    If historyTableExists = False Then
                        ' == create table == ' 
                        Dim sqlCreateTable As New SqlClient.SqlCommand(m_tsqlCreateHistoryTable, connectionHistory)
                        ' The row count returned by ExecuteNonQuery is ignored. If the create
                        ' statement throws, seeding does not run. If creation succeeds but the
                        ' seeding then throws, the next start finds the table present and skips
                        ' seeding.
                        sqlCreateTable.ExecuteNonQuery()
                        ' A freshly created table is seeded with the oldest known version, so the
                        ' chain below runs every upgrade from the first step onward.
                        insertAnotherVersion(connectionHistory, "1.99.3.200")
                    End If

                    ' == run the upgrade tool for DBVersionHistory == '

                    ' == get the lastest version stored in the DBVersionHistory table == '
                    If getCurrentVersion(connectionHistory).IndexOf(".") > 0 Then

                        ' The version is read again before every check, so one run can pass
                        ' through many steps. This only works if each step stores the version that
                        ' the next check looks for, and if the checks stay in ascending order. A
                        ' step that leaves the version unchanged ends the chain for this run. New
                        ' steps must be added after the last one they follow.
                        If getCurrentVersion(connectionHistory) = "1.99.3.200" Then
                            upgradeFrom_1_99_3_200(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.3.201" Then
                            ' No check tests a value twice in one pass. A step that stores a value
                            ' already passed over does not run again in this run, and is matched
                            ' again only on the next start, when the chain begins from the top.
                            upgradeFrom_1_99_3_201(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.3.202" Then
                            upgradeFrom_1_99_3_202(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.3.203" Then
                            upgradeFrom_1_99_3_203(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.3.204" Then
                            upgradeFrom_1_99_3_204(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.3.205" Then
                            upgradeFrom_1_99_3_205(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.3.264" Then
                            upgradeFrom_1_99_3_264(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.3.265" Then
                            upgradeFrom_1_99_3_265(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.5.265" Then
                            upgradeFrom_1_99_3_265(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.3.266" Then
                            upgradeFrom_1_99_3_266(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.5.266" Then
                            upgradeFrom_1_99_3_266(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.5.307" Then
                            upgradeFrom_1_99_5_307(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.5.325" Then
                            ' Likewise, the next value looked for is 1.99.6.377. The middle number
                            ' changes, but the comparison is exact string equality, so no numeric
                            ' ordering is involved.
                            upgradeFrom_1_99_5_325(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.6.377" Then
                            upgradeFrom_1_99_6_377(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.6.380" Then
                            upgradeFrom_1_99_6_380(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.6.381" Then
                            upgradeFrom_1_99_6_381(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.6.382" Then
                            upgradeFrom_1_99_6_382(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.6.384" Then
                            upgradeFrom_1_99_6_384(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.6.385" Then
                            upgradeFrom_1_99_6_385(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.7.503" Then
                            ' From this step on, the routine names carry only the build number,
                            ' not the full dotted version.
                            upgradeFrom_503(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.7.504" Then
                            upgradeFrom_504(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.10.723" Then
                            upgradeFrom_723(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.10.724" Then
                            upgradeFrom_724(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.10.725" Then
                            upgradeFrom_725(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1.99.10.780" Then
                            upgradeFrom_780(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "2.2.0.810" Then
                            upgradeFrom_810(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "2.2.0.811" Then
                            upgradeFrom_811(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "2.2.0.812" Then
                            upgradeFrom_812(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "2.2.0.814" Then
                            upgradeFrom_814(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "2.2.0.816" Then
                            upgradeFrom_816(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "2.2.0.860" Then
                            upgradeFrom_860(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "2.2.0.861" Then
                            upgradeFrom_861(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "2.4.0.871" Then
                            upgradeFrom_871(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "2.4.5.885" Then
                            upgradeFrom_885(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "2.4.5.886" Then
                            ' Values 885, 886 and 887 run in sequence. After 887 the next and last
                            ' dotted value tested is 2.5.1.897.
                            upgradeFrom_886(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "2.4.5.887" Then
                            upgradeFrom_887(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "2.5.1.897" Then
                            ' This is the last dotted check. Whatever value this step leaves
                            ' stored is what getCurrentVersionInteger reads next.
                            upgradeFrom_897(connectionHistory)
                        End If

                    End If

                    ' == TEST: Is the version low??
                    Dim currentVersionNumber As Integer = getCurrentVersionInteger(connectionHistory)
                    ' Versions stored as plain build numbers are handled below. They are bucketed
                    ' by numeric value, so a run skips whole groups that lie behind the stored
                    ' version.
                    If currentVersionNumber <= 1059 Then

                        ' == upgrading Database type 1 , run upgades for specific versions == '

                        If currentVersionNumber < 1020 Then

                            ' A database moving from the dotted scheme into this one has to reach
                            ' "970" for these checks to match. Stored values are compared as exact
                            ' strings, so "0970" or "970 " would match nothing.
                            If getCurrentVersion(connectionHistory) = "970" Then
                                ' Within this group the jumps from 970 to 973, 973 to 975, 976 to
                                ' 978, 978 to 982, 982 to 989 and 1000 to 1006 each need the
                                ' earlier step to store the next listed value. The values 989 to
                                ' 1000 and 1006 to 1019 are tested without gaps.
                                upgradeFrom_970(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "973" Then
                                upgradeFrom_973(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "975" Then
                                upgradeFrom_975(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "976" Then
                                upgradeFrom_976(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "978" Then
                                upgradeFrom_978(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "982" Then
                                upgradeFrom_982(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "989" Then
                                upgradeFrom_989(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "990" Then
                                upgradeFrom_990(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "991" Then
                                upgradeFrom_991(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "992" Then
                                upgradeFrom_992(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "993" Then
                                upgradeFrom_993(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "994" Then
                                upgradeFrom_994(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "995" Then
                                upgradeFrom_995(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "996" Then
                                upgradeFrom_996(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "997" Then
                                upgradeFrom_997(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "998" Then
                                upgradeFrom_998(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "999" Then
                                upgradeFrom_999(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1000" Then
                                ' After 1000 the next value tested is 1006.
                                upgradeFrom_1000(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1006" Then
                                upgradeFrom_1006(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1007" Then
                                upgradeFrom_1007(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1008" Then
                                upgradeFrom_1008(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1009" Then
                                upgradeFrom_1009(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1010" Then
                                upgradeFrom_1010(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1011" Then
                                upgradeFrom_1011(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1012" Then
                                upgradeFrom_1012(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1013" Then
                                upgradeFrom_1013(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1014" Then
                                upgradeFrom_1014(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1015" Then
                                upgradeFrom_1015(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1016" Then
                                upgradeFrom_1016(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1017" Then
                                upgradeFrom_1017(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1018" Then
                                upgradeFrom_1018(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1019" Then
                                ' Its step must leave 1020 stored for the next group to carry the
                                ' chain on.
                                upgradeFrom_1019(connectionHistory)
                            End If
                        End If

                        ' Re-read after the group above, so that a database just upgraded to 1020
                        ' enters the next group in the same run.
                        currentVersionNumber = getCurrentVersionInteger(connectionHistory)
                        ' Example: a database first read as 1023 skips the group above, because
                        ' 1023 is not below 1020. It then enters here and runs the steps from 1023
                        ' through 1026.
                        If currentVersionNumber < 1027 Then


                            If getCurrentVersion(connectionHistory) = "1020" Then
                                ' A value inside a group's range that no check names is never
                                ' changed. For example, a stored 1005 enters the first group but
                                ' matches nothing there, and no later check matches it either.
                                upgradeFrom_1020(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1021" Then
                                upgradeFrom_1021(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1022" Then
                                upgradeFrom_1022(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1023" Then
                                upgradeFrom_1023(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1024" Then
                                upgradeFrom_1024(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1025" Then
                                upgradeFrom_1025(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1026" Then
                                upgradeFrom_1026(connectionHistory)
                            End If
                        End If

                        ' Re-read again for the same reason. Example: 1019 runs up to 1020 above,
                        ' then 1020 to 1026 in the group above this line, and reaches 1027 before
                        ' this check.
                        currentVersionNumber = getCurrentVersionInteger(connectionHistory)
                        If currentVersionNumber < 1034 Then


                            ' A database that started at 1030 reaches this group directly, because
                            ' the two range checks above both failed for it.
                            If getCurrentVersion(connectionHistory) = "1027" Then
                                upgradeFrom_1027(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1028" Then
                                upgradeFrom_1028(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1029" Then
                                upgradeFrom_1029(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1030" Then
                                upgradeFrom_1030(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1031" Then
                                upgradeFrom_1031(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1032" Then
                                upgradeFrom_1032(connectionHistory)
                            End If

                            If getCurrentVersion(connectionHistory) = "1033" Then
                                upgradeFrom_1033(connectionHistory)
                            End If
                        End If

                        ' From here on the checks are not grouped; each one is evaluated on every
                        ' run that starts at or below 1059.
                        If getCurrentVersion(connectionHistory) = "1034" Then
                            ' Example: a database read as 1045 at the start enters the outer
                            ' block, fails all three range checks, and begins running here at the
                            ' 1045 check.
                            upgradeFrom_1034(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1035" Then
                            upgradeFrom_1035(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1036" Then
                            upgradeFrom_1036(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1037" Then
                            upgradeFrom_1037(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1038" Then
                            upgradeFrom_1038(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1039" Then
                            upgradeFrom_1039(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1040" Then
                            upgradeFrom_1040(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1041" Then
                            upgradeFrom_1041(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1042" Then
                            upgradeFrom_1042(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1043" Then
                            upgradeFrom_1043(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1044" Then
                            upgradeFrom_1044(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1045" Then
                            upgradeFrom_1045(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1046" Then
                            upgradeFrom_1046(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1047" Then
                            upgradeFrom_1047(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1048" Then
                            upgradeFrom_1048(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1049" Then
                            upgradeFrom_1049(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1050" Then
                            upgradeFrom_1050(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1051" Then
                            upgradeFrom_1051(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1052" Then
                            upgradeFrom_1052(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1053" Then
                            upgradeFrom_1053(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1054" Then
                            upgradeFrom_1054(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1055" Then
                            upgradeFrom_1055(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1056" Then
                            upgradeFrom_1056(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1057" Then
                            upgradeFrom_1057(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1058" Then
                            upgradeFrom_1058(connectionHistory)
                        End If

                        ' Reaching 1059 here lets the chain continue into the 1060 steps below in
                        ' the same run.
                        If getCurrentVersion(connectionHistory) = "1059" Then
                            upgradeFrom_1059(connectionHistory)
                        End If

                    End If

                    ' This tests the value last assigned to currentVersionNumber, which is not
                    ' read again after the 1034 steps. A database read as 1040 at the start keeps
                    ' 1040 here and passes. One read as 1064 skipped the block above and starts at
                    ' the 1064 check. One read as 1068 or higher runs nothing in either block.
                    If currentVersionNumber <= 1067 Then


                        If getCurrentVersion(connectionHistory) = "1060" Then
                            ' No check exists above 1067, so this run leaves any higher stored
                            ' value as it is.
                            upgradeFrom_1060(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1061" Then
                            upgradeFrom_1061(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1062" Then
                            upgradeFrom_1062(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1063" Then
                            upgradeFrom_1063(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1064" Then
                            upgradeFrom_1064(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1065" Then
                            upgradeFrom_1065(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1066" Then
                            upgradeFrom_1066(connectionHistory)
                        End If

                        If getCurrentVersion(connectionHistory) = "1067" Then
                            ' The step run here is the last upgrade step in the method.
                            upgradeFrom_1067(connectionHistory)
                        End If

                    End If

                    ' Close is reached only when every step finished without throwing. On the
                    ' error path the Dispose in the Finally closes the connection instead.
                    connectionHistory.Close()

                Catch ex As Exception
                    ' The steps already applied stay applied. The next start reads whatever
                    ' version is stored then and continues from that step.
                    MsgBox(ex.Message)
                Finally
                    ' Dispose also closes an open SqlConnection, so both paths end the connection,
                    ' and calling it after Close is allowed. With Pooling=false the physical
                    ' connection ends here.
                    connectionHistory.Dispose()
                End Try

            End If

        End If

    End Sub

  
End Class
