' Provides a panel that repaints itself whenever its size changes. The worker field, the
' ChartClicked event and the handlers for starting, worker events, control removal and disposal
' take no action.
Imports System.Data.SqlClient
Imports System.ComponentModel


Public Class QuickScanPanel
    Public Event ChartClicked(ByRef sender As Object, X As Integer, name As String)
    Dim worker As System.ComponentModel.BackgroundWorker = New BackgroundWorker
    Dim pointCount As Integer = 0

    Public labelStatus As System.Windows.Forms.Label = Nothing
    Dim lastValue As Long = 0
    Dim refreshInterval As Integer = 1000


    Public Sub StartThreadBackgroundWorker(connectString As String)

    End Sub
    Private Sub Background_RunWorkerCompleted(sender As Object,
            e As RunWorkerCompletedEventArgs)
    End Sub

    Private Sub Background_DoWork(sender As Object, e As DoWorkEventArgs)

    End Sub

    Private Sub Background_ProgressChanged(sender As Object,
           e As ProgressChangedEventArgs)

    End Sub

    Private Sub objectControlRemoved(sender As Object, e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
    End Sub

    Private Sub me_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
    End Sub

    Private Sub QuickScanPanel_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Refresh invalidates the panel and its child controls and redraws them at once, so
        ' content laid out for the old size is painted again.
        Me.Refresh()
    End Sub


End Class
