Namespace Charting

    ''' <summary>
    ''' represents an axis whose bounds and intervals are set by a ManagedAxisStrategy
    ''' </summary>
    Public Interface IManagedAxis
        Inherits IAxis

        Shadows Property ActualBounds As AxisBounds

        Shadows Property CalculatedIntervals As AxisBounds

    End Interface

End Namespace
