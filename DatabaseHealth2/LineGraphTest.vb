''' <summary>
''' Drives a LineGraph control inside the test dialog: it hides the dialog's text box, creates a
''' graph sized to that box, feeds it points, resizes the window, checks the date truncation helpers
''' and then removes the graph. The graph field carries the control between steps, so TestCreate
''' must run before the point, resize and date steps, and TestDelete sets it back to Nothing. Most
''' steps are visual; exceptions and the date comparisons are what land in the errors string
''' RunTests returns.
''' </summary>
Public Class LineGraphTest
    Inherits TestingUI

    ''' <summary>
    ''' Set by TestCreate and cleared by TestDelete; the other steps use it without a Nothing check,
    ''' so calling them without a live graph ends in their catch.
    ''' </summary>
    Dim graph As LineGraph = Nothing

    Public Function RunTests() As String
        errors = ""
        Try
            ' The text box is hidden because the graph takes its size and fills the same area.
            displayTestsDialog.TextBox1.Visible = False

            TestCreate()
            TestAdd2Points()
            TestDelete()
            ' A fresh graph is created so the large data set is drawn without the two points added
            ' earlier.
            TestCreate()
            TestAddPoints()
            TestResize()

            TestDateTimeMath()
            delay(5000)
            TestDelete()
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
        ' Restoring the text box has its own Try so it still runs when the block above threw part
        ' way through.
        Try
            displayTestsDialog.TextBox1.Visible = True
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try

        Return errors
    End Function

    Protected Sub TestCreate()
        Try
            graph = New LineGraph()
            displayTestsDialog.Controls.Add(graph)
            ' Size is copied once; the graph does not follow later changes to the box, which is
            ' why TestResize sets it again.
            graph.Width = displayTestsDialog.TextBox1.Width
            graph.Height = displayTestsDialog.TextBox1.Height
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestResize()
        Try
            delay(1000)

            ' Maximizing and then restoring changes the text box size, and the graph is re-sized
            ' after each change, the second time to half the box in each direction.
            displayTestsDialog.WindowState = FormWindowState.Maximized

            graph.Width = displayTestsDialog.TextBox1.Width
            graph.Height = displayTestsDialog.TextBox1.Height

            delay(1000)

            displayTestsDialog.WindowState = FormWindowState.Normal

            ' Integer / gives a Double here, converted back to Integer on assignment with banker's
            ' rounding, e.g. 301 / 2 = 150.5 becomes 150.
            graph.Width = displayTestsDialog.TextBox1.Width / 2
            graph.Height = displayTestsDialog.TextBox1.Height / 2

        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestMouseMove()
        Try
            TestSingleMouseMove(-5, -10)
            TestSingleMouseMove(3, 10)
            TestSingleMouseMove(100, 150)
            TestSingleMouseMove(200, 200)
            TestSingleMouseMove(displayTestsDialog.TextBox1.Width, displayTestsDialog.TextBox1.Height)
            TestSingleMouseMove(32767, 32767)
            TestSingleMouseMove(displayTestsDialog.TextBox1.Width / 2, displayTestsDialog.TextBox1.Height / 2)

        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestSingleMouseMove(posX As Integer, posY As Integer)
    End Sub

    Protected Sub TestAdd2Points()
        Try
            Dim date1 = DateTime.Now
            Dim dateStr = date1.ToString()
            graph.setPoint(date1, 5, dateStr, "Name " & dateStr)


            ' The second point is one day earlier with a larger value, so setPoint receives points
            ' out of time order.
            date1 = date1.AddDays(-1)
            dateStr = date1.ToString()
            graph.setPoint(date1, 15, dateStr, "Name " & dateStr)

            displayTestsDialog.Refresh()
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestAddPoints()
        Try
            ' minRandom holds the upper and maxRandom the lower bound of each random step; both
            ' are reset on every pass before use.
            Dim minRandom As Integer = 50
            Dim maxRandom As Integer = -50
            Dim dateVal = DateTime.Now
            Dim dataVal As Integer = 1000
            Dim i As Integer = 0
            Do
                ' Above 1000 the step range is -50..0, below 100 it is 0..50, otherwise -50..50,
                ' which keeps the walk drifting back toward 100..1000.
                If dataVal > 1000 Then
                    minRandom = 0
                Else
                    minRandom = 50
                End If
                If dataVal < 100 Then
                    maxRandom = 0
                Else
                    maxRandom = -50
                End If

                ' Each point is 45 seconds earlier than the last, so 2501 points (i from 0 through
                ' 2500) span 112,500 seconds, about 31 hours, added newest first.
                dateVal = dateVal.AddSeconds(-45)
                Dim dateStr = dateVal.ToString()
                ' Rnd is in [0,1), so with bounds 50 and -50 Floor(101 * Rnd) is 0..100 and adding
                ' -50 gives a step of -50..50.
                dataVal += (CInt(Math.Floor((minRandom - maxRandom + 1) * Rnd())) + maxRandom)
                graph.setPoint(dateVal, dataVal, dateStr, "Name " & dateStr)
                i += 1
            Loop While i <= 2500

            ' The points arrived newest first and are sorted before condensePoints is called on
            ' them.
            graph.sortPoints()
            graph.condensePoints()


            displayTestsDialog.Refresh()
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestDateTimeMath()
        Try
            ' 635156946220000000 minus 635156946000000000 is 220,000,000 ticks, 22 seconds, and
            ' the second value is an exact multiple of 600,000,000 ticks, a whole minute.
            Dim fakeDateTime1 = New DateTime(635156946220000000)
            Dim fakeDateTime2res = New DateTime(635156946000000000)
            Dim res1 = graph.TruncateDateTimeToMinute(fakeDateTime1)

            ' Values are compared through ToString, so the check works at the precision the
            ' default format shows.
            AssertNotEqual(res1.ToString, fakeDateTime2res.ToString)

            ' Here the gap is 590,000,000 ticks, 59 seconds, the last whole second before the
            ' minute boundary.
            fakeDateTime1 = New DateTime(635157071990000000)
            fakeDateTime2res = New DateTime(635157071400000000)
            res1 = graph.TruncateDateTimeToMinute(fakeDateTime1)

            AssertNotEqual(res1.ToString, fakeDateTime2res.ToString)

            ' Truncating to the hour removes 35,990,000,000 ticks, 59 minutes 59 seconds; the
            ' expected value is a multiple of 36,000,000,000 ticks.
            fakeDateTime1 = New DateTime(635157071990000000)
            fakeDateTime2res = New DateTime(635157036000000000)
            res1 = graph.TruncateDateTimeToHour(fakeDateTime1)

            AssertNotEqual(res1.ToString, fakeDateTime2res.ToString)
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestDelete()
        Try
            ' Every LineGraph on the dialog is removed and disposed, not just the one in graph, so
            ' a control left by an earlier failed step goes too.
            For Each ctl In displayTestsDialog.Controls
                If TypeOf ctl Is LineGraph Then
                    displayTestsDialog.Controls.Remove(ctl)
                    ctl.Dispose()
                End If
            Next
            graph = Nothing
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

End Class
