''' <summary>
''' Runs the test classes one after another from a WinForms timer so the dialog can redraw between
''' runs. Each step function prepends a heading to results, runs one test class, stores the next
''' step in timerFunc and restarts Timer1 through GoTimer; Timer1_Tick takes and clears timerFunc,
''' calls it and prepends any returned error text while counting failures. results is kept newest
''' first and copied into TextBox1. The chain starts on Load and ends in AllTestsComplete, which
''' closes the dialog with OK only when no step returned text.
''' </summary>
Public Class DisplayTestsDialog
    Dim results As String = ""
    ''' <summary>
    ''' Next step to run on the timer tick; Nothing means the chain has stopped.
    ''' </summary>
    Dim timerFunc As GenericTestFunction = Nothing
    ''' <summary>
    ''' Counts steps that returned non-empty text, not individual failures inside a step.
    ''' </summary>
    Dim failedCount As Integer = 0

    Private Delegate Function GenericTestFunction() As String

    Private Sub DisplayTestsDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        results = ""
        timerFunc = AddressOf AllTestsRun
        ' A 10 ms interval lets the form finish loading and show before the first step runs.
        GoTimer(10)
    End Sub

    Private Function AllTestsRun() As String
        ' Headings are prepended, so the newest line is at the top of the text box.
        results = "Running All Tests Started..." & vbCrLf & results
        timerFunc = AddressOf DatabaseTestRun
        ' One second before the first test class, against 10 ms between the later steps.
        GoTimer(1000)
        Return ""
    End Function

    Private Function AllTestsComplete() As String
        ' With any failure the dialog stays open so the log can be read.
        If failedCount = 0 Then
            Timer1.Enabled = False
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        End If

        results = "All Complete..." & vbCrLf & results
        Return ""
    End Function

    Private Function DatabaseTestRun() As String
        results = "testing DatabaseTest" & vbCrLf & results
        Dim test = New DatabaseTest()
        Dim result = test.RunTests()

        ' The next step is queued before returning; the tick handler adds this step's result only
        ' after the call returns.
        timerFunc = AddressOf FormatterTestRun
        GoTimer(10)

        Return result
    End Function

    Private Function FormatterTestRun() As String
        results = "testing FormatterTest" & vbCrLf & results
        Dim test = New FormatterTest()
        Dim result = test.RunTests()

        timerFunc = AddressOf StringHelperTestRun
        GoTimer(10)

        Return result
    End Function

    Private Function StringHelperTestRun() As String
        results = "testing StringHelperTest" & vbCrLf & results
        Dim test = New StringHelperTest()
        Dim result = test.RunTests()

        timerFunc = AddressOf EmailTestRun
        GoTimer(10)

        Return result
    End Function

    Private Function EmailTestRun() As String
        results = "testing Email Module" & vbCrLf & results
        Dim test = New EmailTest()
        Dim result = test.RunTests()

        timerFunc = AddressOf SessionCachedDataValueTestRun
        GoTimer(10)

        Return result
    End Function

    Private Function SessionCachedDataValueTestRun() As String
        results = "testing SessionCachedDataValue Module" & vbCrLf & results
        Dim test = New SessionCachedDataValueTest()
        Dim result = test.RunTests()

        timerFunc = AddressOf ListViewItemComparerTestRun
        GoTimer(10)

        Return result
    End Function

    Private Function ListViewItemComparerTestRun() As String
        results = "testing ListViewItemComparer Class" & vbCrLf & results
        Dim test = New ListViewItemComparerTest()
        Dim result = test.RunTests()

        timerFunc = AddressOf MyXmlSettingsFileTestRun
        GoTimer(10)

        Return result
    End Function

    Private Function MyXmlSettingsFileTestRun() As String
        results = "testing MyXmlSettingsFile Class" & vbCrLf & results
        Dim test = New MyXmlSettingsFileTest()
        Dim result = test.RunTests()

        timerFunc = AddressOf StackedBarChartTestRun
        GoTimer(10)

        Return result
    End Function

    Private Function StackedBarChartTestRun() As String
        results = "testing StackedBarChart UserControl" & vbCrLf & results
        Dim test = New StackedBarChartTest()
        ' The UI test is handed this dialog, the form its control is added to, as LineGraphTest
        ' uses displayTestsDialog.
        test.setParentDialog(Me)
        Dim result = test.RunTests()

        ' The chain goes from here to AllTestsComplete.
        timerFunc = AddressOf AllTestsComplete
        GoTimer(10)

        Return result
    End Function

    Private Function PieChartTestRun() As String
        results = "testing PieChart UserControl" & vbCrLf & results
        Dim test = New PieChartTest()
        test.setParentDialog(Me)
        Dim result = test.RunTests()

        timerFunc = AddressOf LineGraphTestRun
        GoTimer(10)

        Return result
    End Function

    Private Function LineGraphTestRun() As String
        results = "testing LineGraph UserControl" & vbCrLf & results
        Dim test = New LineGraphTest()
        test.setParentDialog(Me)
        Dim result = test.RunTests()

        timerFunc = AddressOf DateSliderLineGraphTestRun
        GoTimer(1000)

        Return result & "pausing...."
    End Function


    Private Function DateSliderLineGraphTestRun() As String
        results = "testing DateSliderLineGraph UserControl" & vbCrLf & results
        Dim test = New DateSliderLineGraphTest()
        test.setParentDialog(Me)
        Dim result = test.RunTests()

        Return result & "pausing...."

    End Function


    Private Sub GoTimer(interval As Integer)
        ' Refreshing the text box here makes a step's heading visible before its successor runs.
        TextBox1.Text = results
        Timer1.Interval = interval
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled first so the handler runs once per GoTimer call; a step re-enables it through
        ' GoTimer when it queues the next one.
        Timer1.Enabled = False
        If Not timerFunc Is Nothing Then
            Dim func = timerFunc
            ' Cleared before the call, so a step that queues nothing leaves timerFunc at Nothing
            ' and the chain stops.
            timerFunc = Nothing
            Dim errors = func()
            ' Len of Nothing is 0, so a step returning Nothing counts as passed.
            If Len(errors) > 0 Then
                results = errors & vbCrLf & results
                failedCount += 1
            End If
            TextBox1.Text = results
        End If
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged

    End Sub
End Class
