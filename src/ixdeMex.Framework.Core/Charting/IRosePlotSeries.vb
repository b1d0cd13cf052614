' Describes a rose plot: a polar series whose values are split into angular segments. Each segment
' runs from StartAngle to EndAngle with its own values, and each segment is further split into
' colored groups of values. Segments is an observable collection, so views can follow segments as
' they are added or removed.
Imports System.ComponentModel
Imports DynamicData.Binding

Namespace Charting
	Public Interface IRosePlotSeries : Inherits IPolarAxisSeries, ISeriesHasData

		''' <summary>
		''' Gets the polar values.
		''' </summary>
		ReadOnly Property Data() As IReadOnlyList(Of PolarValue)

        ReadOnly Property Segments As IObservableCollection(Of IRosePlotSeriesSegment)

    End Interface

    Public Interface IRosePlotSeriesSegment
        ReadOnly Property StartAngle As Double
        ReadOnly Property EndAngle As Double
        ReadOnly Property Data As IReadOnlyList(Of PolarValue)
        ReadOnly Property Groups As IReadOnlyList(Of IRosePlotSeriesSegmentGroup)
    End Interface

    Public Interface IRosePlotSeriesSegmentGroup
        ReadOnly Property Color As Media.ArgbColor
        ReadOnly Property Data As IReadOnlyList(Of PolarValue)
    End Interface

End Namespace
