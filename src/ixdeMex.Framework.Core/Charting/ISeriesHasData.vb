Namespace Charting

    ''' <summary>
    ''' represents a series that can have data 
    ''' </summary>
    Public Interface ISeriesHasData

        ''' <summary>
        ''' gets a value indicating whether the series has data
        ''' </summary>
        ReadOnly Property HasData As Boolean

    End Interface

End Namespace
