' Contract for a point series on X and Y axes, exposing its displayed points, value ranges, axis
' formatters, and writable current and selected points.
Imports DynamicData.Binding
Imports System.Collections.Generic

Namespace Charting

	Public Interface IDataPointSeries
		Inherits ISeries, ISeriesXYAxis

		ReadOnly Property Points As IReadOnlyCollection(Of DataPoint)
		ReadOnly Property XRange As DataRange
		ReadOnly Property YRange As DataRange

		ReadOnly Property XFormatter As Func(Of Double, String)
		ReadOnly Property YFormatter As Func(Of Double, String)

		''' <summary>
		''' Nullable, so Nothing stands for no point.
		''' </summary>
		Property CurrentPoint As DataPoint?
		Property SelectedPoint As DataPoint?

	End Interface
End Namespace
