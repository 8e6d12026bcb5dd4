Public Class HistoricToolbar
    Inherits UserControl

    Public Event GranularityChanged(ByRef sender As Object, granularity As HistoricData.Granularities)
    Public Event DimensionChanged(ByRef sender As Object, dimension As HistoricData.Dimensions)
    Public Event ZoomChanged(ByRef sender As Object, zoom As HistoricData.Zooms)

End Class
