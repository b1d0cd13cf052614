Namespace Charting
    Public Interface IPolarAxisSeries
        Inherits ISeries

        ''' <summary>
        ''' Gets the radial axis.
        ''' </summary>
        Property RadialAxis() As IAxis

        ''' <summary>
        ''' Angular axis of the polar series; pairs with RadialAxis above.
        ''' </summary>
        Property AngularAxis As IAngleAxis

    End Interface

End Namespace
