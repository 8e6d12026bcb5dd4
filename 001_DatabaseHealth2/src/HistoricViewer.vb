Option Explicit On
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.ComponentModel
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient
Imports System.io
Imports System.Drawing.Printing

''' <summary>
''' Hosts a DateSliderLineGraph. The history connection is handed in from outside, never opened
''' here.
''' </summary>
Public Class HistoricViewer
    Dim m_dslg As DateSliderLineGraph = New DateSliderLineGraph
    Private m_sharedHistoryConnection As SqlConnection

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call

    End Sub
    Public Sub setSharedHistoryConnection(ByRef sharedHistoryConnection As SqlConnection)
        m_sharedHistoryConnection = sharedHistoryConnection
    End Sub
    Private Sub HistoricViewer_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The graph is added on Load, not in the constructor.
        Me.Controls.Add(m_dslg)
    End Sub
    Public Sub initializeHistoric()
        initializeWaits()
    End Sub
    Public Sub initializeWaits()
        Try
            Dim queryHelper As Query = New Query

        Catch ex As Exception
            DebugMessages.Send(ex.Message, 9, "", Nothing)
            Exit Sub
        End Try
    End Sub

    Private Sub HistoricViewer_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Only the width follows the control; the height stays fixed.
        m_dslg.Width = Me.Width
    End Sub
End Class
