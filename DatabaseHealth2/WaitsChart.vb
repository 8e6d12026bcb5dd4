' One button whose text toggles between "+" and "-", raising GoMaximized on turning to "-" and
' GoRestored on returning to "+", leaving any resizing to the event handlers.
Option Explicit On
Imports System.Windows

Public Class WaitsChart
    Public Event GoMaximized(ByRef sender As Object)
    Public Event GoRestored(ByRef sender As Object)

    Private Sub WaitsChart_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub MaxRestoreButton_Click(sender As Object, e As EventArgs) Handles MaxRestoreButton.Click
        If MaxRestoreButton.Text = "+" Then
            MaxRestoreButton.Text = "-"
            RaiseEvent GoMaximized(Me)
        Else
            MaxRestoreButton.Text = "+"
            RaiseEvent GoRestored(Me)
        End If
    End Sub

End Class
