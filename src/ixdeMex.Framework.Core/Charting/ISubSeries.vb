Namespace Charting

    ''' <summary>
    ''' represents a subgroup of data points in a series
    ''' </summary>
    Public Interface ISubSeries
        Inherits ISeries

        ''' <summary>
        ''' the parent collection this group series belongs to
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property Source As ISeries

    End Interface

End Namespace
