''' <summary>
''' Holds no behaviour, only three enumerations: grouping dimensions, time granularities, and zoom
''' spans that set how many periods are shown.
''' </summary>
Public Class HistoricData

    Enum Dimensions
        Day
        Query
        Database
        Host
        Login
    End Enum
    Enum Granularities
        Second
        Minute
        Hour
        Day
        Week
        Month
    End Enum
    Enum Zooms ' num de períodes visualitzats
        Minute
        Hour
        Day
        Week
        TwoWeeks
        Month
    End Enum

End Class
