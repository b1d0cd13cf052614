Imports ixdeMex.Framework.Core.MVVM

Namespace Charting
    ''' <summary>
    ''' Common contract for chart axes: data range, orientation, visibility, zoom and value
    ''' formatting.
    ''' </summary>
    Public Interface IAxis

        ''' <summary>
        ''' Gets a value indicating whether the axis is logarithmic.
        ''' </summary>
        ReadOnly Property IsLogarithmic() As Boolean

        ''' <summary>
        ''' Gets or sets a value indicating whether the axis is reversed.
        ''' </summary>
        Property IsReversed() As Boolean

        ''' <summary>
        ''' Gets or sets the maximum data value of the axis.
        ''' </summary>
        Property Maximum() As Double

        ''' <summary>
        ''' Gets or sets the minimum data value of the axis.
        ''' </summary>
        Property Minimum() As Double

        ''' <summary>
        ''' Gets the axis position.
        ''' </summary>
        ReadOnly Property Position() As AxisPosition

        ''' <summary>
        ''' Gets a value indicating whether to display positive values in brackets or with +.
        ''' </summary>
        ReadOnly Property PositiveValueDisplayMode() As PositiveValueDisplayMode

        ''' <summary>
        ''' Gets or sets a value indicating whether the axis is visible.
        ''' </summary>
        Property IsVisible() As Boolean

        ''' <summary>
        ''' Gets the visibility mode of the axis.
        ''' </summary>
        ReadOnly Property VisibilityMode() As AxisVisibilityMode

        ''' <summary>
        ''' Gets or sets a value indicating whether to zoom with this axiz using the mouse wheel.
        ''' </summary>
        Property IsZoomEnabled() As Boolean

        ''' <summary>
        ''' Returns a formatting <see cref="Delegate"/> to transform values to the axis string representation.
        ''' </summary>
        ReadOnly Property ValueFormatter() As System.Func(Of Double, String)

        ''' <summary>
        ''' Margin needed at the left or bottom edge for the given minimum space. The result is
        ''' nullable, so callers must handle a missing value.
        ''' </summary>
        Function ToLeftBottomMargin(minSpace As Double) As Double?

        ''' <summary>
        ''' Right or top counterpart of ToLeftBottomMargin, also nullable.
        ''' </summary>
        Function ToRightTopMargin(minSpace As Double) As Double?

        ''' <summary>
        ''' Zooms this axis by the given rate.
        ''' </summary>
        Sub Zoom(rate As Double)

    End Interface

    ''' <summary>
    ''' Exposes the X and Y axes an element plots against. Both can be replaced.
    ''' </summary>
    Public Interface IHasAxis
        Property XAxis() As IAxis

        Property YAxis() As IAxis
    End Interface

    Public Interface ITickAxis
        ''' <summary>
        ''' majorValues is optional, so callers may omit it and pass Nothing.
        ''' </summary>
        Sub WithTickValues(Optional majorValues As IReadOnlyList(Of Double) = Nothing)
    End Interface

    Public Interface IAxisHasDirection
        ''' <summary>
        ''' Direction in which values run along the axis.
        ''' </summary>
        ReadOnly Property Direction() As Math.AxisDirection
    End Interface

End Namespace
