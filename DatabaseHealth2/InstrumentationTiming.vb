''' <summary>
''' Times a named section, records events stamped with elapsed milliseconds, and reports the log as
''' an error only when the section ran longer than 20 seconds. StartTiming must come first, since
''' the other methods use its stopwatch.
''' </summary>
Public Class InstrumentationTiming
    Public eventLog As String = ""
    Public sectionName As String = ""
    Dim swatch As Stopwatch

    Sub StartTiming(sectionName As String)
        Me.sectionName = sectionName
        swatch = Stopwatch.StartNew()
        ' Cleared here so each run reports only its own events.
        eventLog = ""
    End Sub

    Sub logEvent(str As String)
        eventLog = eventLog & vbCrLf & swatch.ElapsedMilliseconds.ToString & "  " & str
    End Sub

    Sub endTiming()
        swatch.Stop()
        If swatch.ElapsedMilliseconds > 20000 Then
            DebugMessages.Send("Long Running " & sectionName & vbCrLf & eventLog, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End If
    End Sub


End Class
