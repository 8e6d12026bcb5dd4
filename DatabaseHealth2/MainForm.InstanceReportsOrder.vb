' Defines the fixed previous/next order for stepping between instance-level reports. A report is
' identified by timerMode, plus xmlReport when timerMode is "showXmlReport"; both arguments are
' ByRef and rewritten in place. Following NextReport from "CPUByDatabase" visits 30 reports and
' returns to the start, and PrevReport walks that same cycle in reverse. A report added or moved
' in one method must therefore be matched in the other, including the cases of its neighbours on
' both sides. A value with no matching case leaves both arguments unchanged.
Imports DatabaseHealthComponents




Public Class InstanceReportsOrder

    ''' <summary>
    ''' When leaving an XML report for a dedicated one, xmlReport is cleared for Trace Flags,
    ''' Security and Failed Jobs. It keeps its old name for Blocking Queries, Disk Space and Memory.
    ''' The stale value does not matter here, because xmlReport is only consulted when timerMode is
    ''' "showXmlReport".
    ''' </summary>
    Public Sub PrevReport(ByRef timerMode As String, ByRef xmlReport As String)
        Select Case timerMode
            Case "CPUByDatabase"
                timerMode = "showXmlReport"
                xmlReport = "Connections"

            Case "CpuHeatMap"
                timerMode = "CPUByDatabase"

            Case "DatabaseBySize"
                timerMode = "CpuHeatMap"

            Case "LastDBCCKnownGood"
                timerMode = "DatabaseBySize"

            ' From LargeTables the previous report is the "Job Schedule" XML report, matching
            ' NextReport, which moves from "Job Schedule" to LargeTables.
            Case "LargeTables"
                timerMode = "showXmlReport"
                xmlReport = "Job Schedule"
            Case "LinkedServersReport"
                timerMode = "LargeTables"

            Case "QuickScanReport"
                timerMode = "showXmlReport"
                xmlReport = "Memory"

            Case "LongRunning"
                timerMode = "LongRunning"


            Case "SuspectPages"
                timerMode = "showXmlReport"
                xmlReport = "Sessions by Login"

            Case "BlockingHeatMap"
                timerMode = "showXmlReport"
                xmlReport = "Backup Status"
            Case "ErrorLogReport"
                timerMode = "showXmlReport"
                xmlReport = "Disk Space"
            ' Among XML reports the second argument picks the neighbour. Cases that set only
            ' xmlReport, such as "Backup Status" and "I/O By Drive", rely on timerMode already
            ' being "showXmlReport".
            Case "showXmlReport"
                Select Case xmlReport
                    Case "Connections"
                        timerMode = "showXmlReport"
                        xmlReport = "Configuration Values"
                    Case "Blocking Queries"
                        timerMode = "BlockingHeatMap"
                    Case "Disk Space"
                        timerMode = "LastDBCCKnownGood"
                    Case "Backup Status"
                        xmlReport = "What is Active"
                    Case "Configuration Values"
                        timerMode = "showXmlReport"
                        xmlReport = "Blocking Queries"
                    Case "Trace Flags"
                        xmlReport = ""
                        timerMode = "SuspectPages"
                    Case "What is Active"
                        timerMode = "showXmlReport"
                        xmlReport = "Waits"
                    Case "Waits"
                        timerMode = "showXmlReport"
                        xmlReport = "Upgrade Recommendations"
                    Case "Upgrade Recommendations"
                        timerMode = "showXmlReport"
                        xmlReport = "Trace Flags"
                    Case "Sessions by Login"
                        timerMode = "showXmlReport"
                        xmlReport = "Sessions by DBName"
                    Case "Sessions by DBName"
                        timerMode = "showXmlReport"
                        xmlReport = "Security"
                    Case "Security"
                        xmlReport = ""
                        timerMode = "QuickScanReport"
                    Case "I/O By Drive"
                        xmlReport = "I/O By Database"
                    Case "File Utilization"
                        xmlReport = "Failed Jobs"
                        timerMode = "showXmlReport"
                    Case "Failed Jobs"
                        xmlReport = ""
                        timerMode = "ErrorLogReport"
                    Case "I/O By Database"
                        xmlReport = "File Utilization"
                        timerMode = "showXmlReport"
                    Case "Inventory"
                        timerMode = "showXmlReport"
                        xmlReport = "I/O By Drive"
                    Case "Job History"
                        timerMode = "showXmlReport"
                        xmlReport = "Inventory"
                    Case "Job Schedule"
                        timerMode = "showXmlReport"
                        xmlReport = "Job History"
                    Case "Memory"
                        timerMode = "LinkedServersReport"
                End Select
        End Select
    End Sub


    ''' <summary>
    ''' Steps one report forward. Every case here is the exact inverse of one in PrevReport; for
    ''' example, Next from "Waits" is "What is Active", and Prev from "What is Active" is "Waits".
    ''' </summary>
    Public Sub NextReport(ByRef timerMode As String, ByRef xmlReport As String)
        Select Case timerMode
            Case "CPUByDatabase"
                timerMode = "CpuHeatMap"
            Case "CpuHeatMap"
                timerMode = "DatabaseBySize"
            Case "DatabaseBySize"
                timerMode = "LastDBCCKnownGood"
            Case "LastDBCCKnownGood"
                timerMode = "showXmlReport"
                xmlReport = "Disk Space"
            Case "LargeTables"
                timerMode = "LinkedServersReport"
            Case "LinkedServersReport"
                timerMode = "showXmlReport"
                xmlReport = "Memory"
            Case "QuickScanReport"
                timerMode = "showXmlReport"
                xmlReport = "Security"

            Case "SuspectPages"
                timerMode = "showXmlReport"
                xmlReport = "Trace Flags"

            Case "BlockingHeatMap"
                timerMode = "showXmlReport"
                xmlReport = "Blocking Queries"
            ' Every move into "showXmlReport" sets xmlReport explicitly, since the value left from
            ' an earlier step may name another report or be empty.
            Case "ErrorLogReport"
                xmlReport = "Failed Jobs"
                timerMode = "showXmlReport"

            Case "showXmlReport"
                Select Case xmlReport
                    ' Leaving this XML report keeps "Disk Space" in xmlReport, while "Sessions by
                    ' Login" below clears it before moving to SuspectPages.
                    Case "Disk Space"
                        timerMode = "ErrorLogReport"
                    Case "Connections"
                        ' Connections is the last step of the cycle and leads back to
                        ' CPUByDatabase.
                        timerMode = "CPUByDatabase"
                    Case "Backup Status"
                        timerMode = "BlockingHeatMap"
                    Case "Configuration Values"
                        timerMode = "showXmlReport"
                        xmlReport = "Connections"
                    Case "Blocking Queries"
                        timerMode = "showXmlReport"
                        xmlReport = "Configuration Values"
                    Case "Upgrade Recommendations"
                        timerMode = "showXmlReport"
                        xmlReport = "Waits"
                    Case "Waits"
                        timerMode = "showXmlReport"
                        xmlReport = "What is Active"
                    Case "What is Active"
                        timerMode = "showXmlReport"
                        xmlReport = "Backup Status"
                    Case "Failed Jobs"
                        timerMode = "showXmlReport"
                        xmlReport = "File Utilization"
                    Case "File Utilization"
                        timerMode = "showXmlReport"
                        xmlReport = "I/O By Database"
                    Case "Sessions by Login"
                        xmlReport = ""
                        timerMode = "SuspectPages"
                    Case "I/O By Drive"
                        timerMode = "showXmlReport"
                        xmlReport = "Inventory"
                    Case "Inventory"
                        timerMode = "showXmlReport"
                        xmlReport = "Job History"
                    Case "Job History"
                        timerMode = "showXmlReport"
                        xmlReport = "Job Schedule"
                    Case "I/O By Database"
                        timerMode = "showXmlReport"
                        xmlReport = "I/O By Drive"
                    Case "Memory"
                        timerMode = "QuickScanReport"
                    Case "Security"
                        timerMode = "showXmlReport"
                        xmlReport = "Sessions by DBName"
                    Case "Sessions by DBName"
                        timerMode = "showXmlReport"
                        xmlReport = "Sessions by Login"
                    ' Job Schedule is the last XML report before LargeTables, and PrevReport maps
                    ' LargeTables back to it.
                    Case "Job Schedule"
                        timerMode = "LargeTables"
                    Case "Trace Flags"
                        timerMode = "showXmlReport"
                        xmlReport = "Upgrade Recommendations"
                End Select
        End Select
    End Sub
End Class
