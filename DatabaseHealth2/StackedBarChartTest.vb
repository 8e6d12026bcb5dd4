' Exercises a StackedBarChart control inside the inherited test dialog. RunTests hides TextBox1,
' creates the chart at that box's size, sends mouse positions before and after filling a grid of
' random points, resizes the dialog, and finally removes and disposes the chart. Every step shares
' the stackedBarChart field, so TestCreate must run first and TestDelete last; a call made while
' the field is Nothing throws, and that is recorded as a failure. Each step catches its own
' exceptions into errors, which RunTests clears first and returns.
Imports System
Imports System.Data.Sql
Imports System.Data.SqlTypes
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Public Class StackedBarChartTest
    Inherits TestingUI

    Public Sub New()
        MyBase.New()
    End Sub

    Private stackedBarChart As StackedBarChart = Nothing

    Public Function RunTests() As String
        errors = ""
        Try
            Me.displayTestsDialog.TextBox1.Visible = False
            Me.TestCreate()
            ' This first mouse pass runs before any points exist, so it covers an empty chart.
            Me.TestMouseMove()
            Me.TestAddPoints()
            Me.TestMouseMove()
            Me.TestResize()
            Me.TestMouseMove()
            Me.TestDelete()

        Catch ex As Exception
            errors += HandleException(ex)
        End Try
        Try
            ' This sits in its own Try so the text box is shown again even after a failure above.
            Me.displayTestsDialog.TextBox1.Visible = True
        Catch ex2 As Exception
            errors += HandleException(ex2)
        End Try
        Return errors
    End Function

    Protected Sub TestCreate()
        Try
            stackedBarChart = New StackedBarChart()
            displayTestsDialog.Controls.Add(stackedBarChart)
            stackedBarChart.Width = displayTestsDialog.TextBox1.Width
            stackedBarChart.Height = displayTestsDialog.TextBox1.Height

        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestResize()
        Try
            displayTestsDialog.WindowState = FormWindowState.Maximized
            stackedBarChart.Width = displayTestsDialog.TextBox1.Width
            stackedBarChart.Height = displayTestsDialog.TextBox1.Height

            delay(10)
            displayTestsDialog.WindowState = FormWindowState.Normal
            ' CInt rounds halves to even, so a height of 201 gives 100.5 and then 100.
            stackedBarChart.Width = CInt(displayTestsDialog.TextBox1.Width / 2)
            stackedBarChart.Height = CInt(displayTestsDialog.TextBox1.Height / 2)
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
            stackedBarChart.HandleMouseMove(posX, posY)
            delay(10)
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestAddPoints()
        Try
            Dim max As Integer = 5000
            Dim min As Integer = 0

            Dim row As Integer = 0
            ' Rows 0 to 60 and columns 0 to 10, both inclusive, give 61 by 11, or 671 points. Each
            ' point is keyed as row,column, such as 3,7 for row 3 and column 7.
            While (row <= 60)
                Dim column As Integer = 0
                While column <= 10
                    Dim rowString = row.ToString()
                    Dim columnString = column.ToString()
                    Dim key = rowString + "," + columnString
                    ' The value is Int of 5001 times Rnd plus 0, which falls between 0 and 5000
                    ' inclusive because Rnd never reaches 1.
                    stackedBarChart.setChartPoint(row, column, CInt(Int(((max - min) + 1) * Rnd())) + min, key)

                    column = column + 1
                End While
                row = row + 1
            End While
            ' Repaints the dialog once, after all 671 points are in.
            Me.displayTestsDialog.Refresh()

        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestDelete()
        Try
            ' Removes and disposes every StackedBarChart on the dialog, not only the one held in
            ' the field.
            For Each c As Object In displayTestsDialog.Controls
                If (TypeOf (c) Is StackedBarChart) Then
                    displayTestsDialog.Controls.Remove(CType(c, Control))
                    CType(c, Control).Dispose()
                End If
            Next

            stackedBarChart = Nothing
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub


End Class
