Namespace Charting

    ''' <summary>
    ''' represents the radial axis of a polar chart
    ''' </summary>
    Public Interface IRadialAxis
        Inherits IAxis

        ''' <summary>
        ''' the bounds computed from the data
        ''' </summary>
        ReadOnly Property AutoBounds As AxisBounds

        ''' <summary>
        ''' the bounds set by the user; a NaN end is computed from the data
        ''' </summary>
        Property Bounds As DataRange

    End Interface

End Namespace
