Public Class WaitsQueries
    Inherits UserControl

    Public Event GoMaximized(ByRef sender As Object)
    Public Event GoRestored(ByRef sender As Object)

End Class
