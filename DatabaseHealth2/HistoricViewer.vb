' Fills a date-slider line graph with one total-wait value per day for the instance chosen in the
' main window, read from the history database. setSharedHistoryConnection must supply the
' connection before initializeHistoric runs, because both queries use it. The first query finds
' the sampled date range, and the second fetches daily totals over that range. The graph then
' sorts and condenses those totals.
Option Explicit On
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.ComponentModel
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient
Imports System.io
Imports System.Drawing.Printing

Public Class HistoricViewer
    ''' <summary>
    ''' Created with the form but only added to its controls on Load; initializeWaits fills it
    ''' whether or not it is displayed yet.
    ''' </summary>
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
        Me.Controls.Add(m_dslg)
    End Sub
    Public Sub initializeHistoric()
        initializeWaits()
    End Sub
    Public Sub initializeWaits()
        Try
            Dim queryHelper As Query = New Query
            ' The instance selected in the main window, by the name the history database knows it.
            Dim server As New Database(MainForm.m_datasourceString, "")
            Dim instanceName As String = MainForm.FixupHistoricInstanceNameSelfMonitor(server.getServerNameFromConnectStringWithoutPortNumber())

            ' Its waits from the first sample to the last, one point a day.
            Dim rangeCommand As New SqlCommand(My.Resources.tsqlHistoricWaitsFirstAndLastTimeForInstance, m_sharedHistoryConnection)
            queryHelper.setQueryParamVarchar(rangeCommand, "@instanceName", instanceName)
            ' The row holds the last time first and the first time second; with no row the
            ' instance has no history and the graph stays empty.
            Dim rdr As SqlDataReader = queryHelper.WrapExecuteReader(rangeCommand, 90)
            If Not rdr.Read() Then
                rdr.Close()
                Exit Sub
            End If
            Dim lastTime As Date = rdr(0)
            Dim firstTime As Date = rdr(1)
            rdr.Close()

            Dim waitsCommand As New SqlCommand(My.Resources.tsqlHistoricWaitsByDay, m_sharedHistoryConnection)
            queryHelper.setQueryParamVarchar(waitsCommand, "@instanceName", instanceName)
            ' Sent as SQL NULL, so no single database is named to the query.
            waitsCommand.Parameters.Add("@dbName", SqlDbType.VarChar).Value = DBNull.Value
            queryHelper.setQueryParamVarchar(waitsCommand, "@strStartDate", Format(firstTime, "MM/dd/yyyy"))
            queryHelper.setQueryParamVarchar(waitsCommand, "@strEndDate", Format(lastTime, "MM/dd/yyyy"))
            rdr = queryHelper.WrapExecuteReader(waitsCommand, 90)
            While rdr.Read()
                ' TheDay must be in MM/dd/yyyy form, or ParseExact throws and the catch below
                ' abandons the remaining rows; the raw string is passed along as well.
                m_dslg.setPoint(Date.ParseExact(rdr("TheDay"), "MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture), rdr("TotalWaitTime"), rdr("TheDay"))
            End While
            rdr.Close()
            m_dslg.sortPoints()
            m_dslg.condensePoints()
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            Exit Sub
        End Try
    End Sub

    Private Sub HistoricViewer_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Only the width follows the form; the graph keeps its own height.
        m_dslg.Width = Me.Width
    End Sub
End Class
