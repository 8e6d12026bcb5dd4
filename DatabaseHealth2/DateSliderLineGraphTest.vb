''' <summary>
''' Puts a DateSliderLineGraph on the shared test dialog and runs it through a fixed sequence:
''' create, add two points, delete, create again, fill with many points, then maximize the window.
''' It returns the collected error text. Each step shares the testControl field and the inherited
''' errors string, and catches its own exceptions, so a failing step is recorded and later steps
''' still run. Every step after TestCreate relies on testControl having been set by it.
''' </summary>
Public Class DateSliderLineGraphTest
    Inherits TestingUI

    Dim testControl As DateSliderLineGraph = Nothing

    Public Function RunTests() As String
        ' Cleared first so the returned text holds only failures from this run.
        errors = ""
        Try
            ' Hidden so the control added behind it in the z-order can be seen.
            displayTestsDialog.TextBox1.Visible = False

            TestCreate()
            TestAdd2Points()
            TestDelete()
            ' A fresh control is needed because TestDelete left testControl as Nothing.
            TestCreate()
            TestAddPoints()
            ' Anchored on all sides so the control follows the window when TestResize maximizes
            ' it.
            testControl.Anchor = AnchorStyles.Bottom Or AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            TestResize()

        Catch ex As Exception
            ' Reached only for failures outside the steps' own handlers, such as setting Anchor
            ' when TestCreate failed and testControl is still Nothing.
            errors &= HandleException(ex)
        End Try

        Return errors
    End Function

    Protected Sub TestCreate()
        Try
            testControl = New DateSliderLineGraph()
            displayTestsDialog.Controls.Add(testControl)
            ' Sized from TextBox1, which is anchored to all edges and so tracks the window size.
            testControl.Width = displayTestsDialog.TextBox1.Width
            testControl.Height = displayTestsDialog.TextBox1.Height
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestResize()
        Try
            ' The pause leaves the filled graph on screen at its first size before the window
            ' changes.
            delay(3000)

            displayTestsDialog.WindowState = FormWindowState.Maximized

            ' After maximizing, TextBox1 has grown with its anchors, so copying its size again
            ' fits the control to the larger window.
            testControl.Width = displayTestsDialog.TextBox1.Width
            testControl.Height = displayTestsDialog.TextBox1.Height

        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestMouseMove()
        Try
            ' Positions range from negative, through the text box's far corner, to 32767, which is
            ' beyond any window. The last call passes halves that are rounded back to Integer.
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
            testControl.setPoint(date1, 5, dateStr, "Name " & dateStr)


            ' The second point is one day earlier and has a different value, so the two arrive in
            ' descending time order; nothing sorts them here.
            date1 = date1.AddDays(-1)
            dateStr = date1.ToString()
            testControl.setPoint(date1, 15, dateStr, "Name " & dateStr)

            displayTestsDialog.Refresh()
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestAddPoints()
        Try
            Dim minRandom As Integer = 50
            Dim maxRandom As Integer = -50
            Dim dateVal = DateTime.Now
            Dim dataVal As Integer = 1000
            Dim i As Integer = 0
            Do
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

                ' 55 seconds per point: 25,001 points (i from 0 through 25000) span 1,375,055
                ' seconds, about 16 days, added newest first.
                dateVal = dateVal.AddSeconds(-55)
                Dim dateStr = dateVal.ToString()
                ' This is the same bounded random walk as in LineGraphTest. Steps run -50..50 and
                ' turn one-sided outside 100..1000, so values stay within 50..1050.
                dataVal += (CInt(Math.Floor((minRandom - maxRandom + 1) * Rnd())) + maxRandom)
                testControl.setPoint(dateVal, dataVal, dateStr, "Name " & dateStr)
                i += 1
            Loop While i <= 25000

            ' Sorting runs once after all points are in, because the loop added them newest first;
            ' condensePoints is called on the sorted list.
            testControl.sortPoints()
            testControl.condensePoints()

            displayTestsDialog.Refresh()
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestDelete()
        Try
            ' Matching is by type, so every DateSliderLineGraph on the dialog is removed, not only
            ' the one in testControl.
            For Each ctl In displayTestsDialog.Controls
                If TypeOf ctl Is DateSliderLineGraph Then
                    displayTestsDialog.Controls.Remove(ctl)
                    ctl.Dispose()
                End If
            Next
            ' Cleared so later steps cannot use the disposed control; TestCreate must run before
            ' any further step.
            testControl = Nothing
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

End Class
