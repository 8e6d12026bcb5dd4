' Builds the inventory overview screen on a MainForm during construction: it first hides the
' panels under the title "SQL Inventory Overview", then clears the form's list views and charts.
Option Strict On

Imports System.Windows.Forms.DataVisualization.Charting

Public Class InventoryOverview
    Protected mainForm As MainForm

    Public Sub New(ByRef mainFormIn As MainForm)
        Try
            mainForm = mainFormIn
            mainForm.hideAllPanelsShowTitle("SQL Inventory Overview")
            setupControls()
        Catch ex As System.Exception
            Me.HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()
        Try
            mainForm.removeAllListViewsAndCharts()
        Catch ex As System.Exception
            Me.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Errors are prefixed with "Inventory Report" and a line break, then sent to DebugMessages as
    ''' MSG_ERROR.
    ''' </summary>
    Protected Sub HandleException(ByRef ex As System.Exception)
        Dim msg As String = "Inventory Report" + vbCrLf + ex.Message
        DebugMessages.Send(msg, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
    End Sub
End Class
