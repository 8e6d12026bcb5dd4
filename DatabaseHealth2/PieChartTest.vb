' Exercises a PieChart control inside the inherited test dialog. RunTests hides the dialog's
' TextBox1, creates the chart at that box's size, adds points, sends mouse positions, resizes the
' dialog, and finally removes and disposes the chart. Every step shares the pieChart field, so
' TestCreate must run first and TestDelete last; a step that runs while the field is Nothing
' throws, and that is recorded like any other failure. Each step catches its own exceptions into
' errors, which RunTests clears first and returns.
Imports System
Imports System.Data.Sql
Imports System.Data.SqlTypes
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Public Class PieChartTest
    Inherits TestingUI

    Public Sub New()
        MyBase.New()
    End Sub

    Private pieChart As PieChart = Nothing

    Public Function RunTests() As String
        errors = ""
        Try
            Me.displayTestsDialog.TextBox1.Visible = False
            Me.TestCreate()
            Me.TestAdd2Points()
            Me.TestAddPoints()
            Me.TestMouseMove()
            ' The second call reuses keys 0 to 25 with fresh random values.
            Me.TestAddPoints()
            Me.TestMouseMove()
            Me.TestResize()
            Me.TestMouseMove()
            Me.TestDelete()

        Catch ex As Exception
            errors += HandleException(ex)
        End Try
        ' This sits in its own Try so the text box is shown again even after a failure above.
        Try
            Me.displayTestsDialog.TextBox1.Visible = True
        Catch ex2 As Exception
            errors += HandleException(ex2)
        End Try
        Return errors
    End Function

    Protected Sub TestCreate()
        Try
            pieChart = New PieChart()
            displayTestsDialog.Controls.Add(pieChart)
            ' TextBox1 is hidden but keeps its size, so its dimensions give the chart its area.
            pieChart.Width = displayTestsDialog.TextBox1.Width
            pieChart.Height = displayTestsDialog.TextBox1.Height

        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestResize()
        Try
            displayTestsDialog.WindowState = FormWindowState.Maximized
            pieChart.Width = displayTestsDialog.TextBox1.Width
            pieChart.Height = displayTestsDialog.TextBox1.Height

            delay(10)
            displayTestsDialog.WindowState = FormWindowState.Normal
            ' CInt rounds halves to even, so a width of 301 gives 150.5 and then 150.
            pieChart.Width = CInt(displayTestsDialog.TextBox1.Width / 2)
            pieChart.Height = CInt(displayTestsDialog.TextBox1.Height / 2)
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub


    Protected Sub TestMouseMove()
        Try
            TestSingleMouseMove(0 - 5, 0 - 10)
            TestSingleMouseMove(3, 10)
            TestSingleMouseMove(100, 150)
            TestSingleMouseMove(200, 200)
            TestSingleMouseMove(displayTestsDialog.TextBox1.Width, displayTestsDialog.TextBox1.Height)
            ' 32767 is far outside any dialog; together with the negative pair above, this covers
            ' positions outside the chart.
            TestSingleMouseMove(Int16.MaxValue, Int16.MaxValue)
            TestSingleMouseMove(CInt(displayTestsDialog.TextBox1.Width / 2), CInt(displayTestsDialog.TextBox1.Height / 2))
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestSingleMouseMove(ByVal posX As Integer, ByVal posY As Integer)
        Try
            pieChart.HandleMouseMove(posX, posY)
            delay(10)
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestAdd2Points()
        Try
            For num As Integer = 0 To 1
                Dim numString = num.ToString()
                pieChart.setChartPoint(5, numString, "Name " + numString)
            Next
            displayTestsDialog.Refresh()
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestAddPoints()
        Try
            Dim max As Integer = 5000
            Dim min As Integer = 0

            For num As Integer = 0 To 25
                Dim numString = num.ToString()
                ' Rnd returns a value in [0, 1), so Int of 5001 times it ranges from 0 to 5000;
                ' adding min, which is 0, keeps each value within 0 to 5000 inclusive.
                pieChart.setChartPoint(CInt(Int(((max - min) + 1) * Rnd())) + min, numString, "Name " + numString)
            Next
            displayTestsDialog.Refresh()
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestDelete()
        Try
            ' Removes and disposes every PieChart on the dialog, not only the one held in the
            ' field.
            For Each c As Object In displayTestsDialog.Controls
                If (TypeOf (c) Is PieChart) Then
                    displayTestsDialog.Controls.Remove(CType(c, Control))
                    CType(c, Control).Dispose()
                End If
            Next

            pieChart = Nothing
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub


End Class
