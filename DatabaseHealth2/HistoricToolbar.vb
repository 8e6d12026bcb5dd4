''' <summary>
''' The toolbar of the historic reporting control: what the waits are viewed by (dimension), the
''' size of each bar (granularity) and how much time is shown (zoom). Each choice raises its event
''' with the matching HistoricData value; the lists hold the enum members in declaration order, so
''' a list index is the enum value.
''' </summary>
Public Class HistoricToolbar

    Public Event GranularityChanged(ByRef sender As Object, granularity As HistoricData.Granularities)
    Public Event DimensionChanged(ByRef sender As Object, dimension As HistoricData.Dimensions)
    Public Event ZoomChanged(ByRef sender As Object, zoom As HistoricData.Zooms)

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DimensionComboBox.Items.AddRange([Enum].GetNames(GetType(HistoricData.Dimensions)))
        GranularityComboBox.Items.AddRange([Enum].GetNames(GetType(HistoricData.Granularities)))
        ZoomComboBox.Items.AddRange([Enum].GetNames(GetType(HistoricData.Zooms)))
    End Sub

    Private Sub DimensionComboBox_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles DimensionComboBox.SelectionChangeCommitted
        RaiseEvent DimensionChanged(Me, CType(DimensionComboBox.SelectedIndex, HistoricData.Dimensions))
    End Sub

    Private Sub GranularityComboBox_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles GranularityComboBox.SelectionChangeCommitted
        RaiseEvent GranularityChanged(Me, CType(GranularityComboBox.SelectedIndex, HistoricData.Granularities))
    End Sub

    Private Sub ZoomComboBox_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles ZoomComboBox.SelectionChangeCommitted
        RaiseEvent ZoomChanged(Me, CType(ZoomComboBox.SelectedIndex, HistoricData.Zooms))
    End Sub

End Class
