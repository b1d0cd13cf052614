' Line series that keeps two point collections: the editable Points as input, and an internal
' collection rebuilt from it whenever Points changes or RelativeMode changes. The rebuilt
' collection is published read-only as ActualPoints, which is also what the base class treats as
' the displayed points. The constructor wires all of this: the rebuilt collection's ranges are
' copied into XRange and YRange, and the selection is cleared once the selected point is no longer
' among the actual points.
Imports System.Collections.Generic
Imports DynamicData.Binding
Imports System.Reactive
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting

	Public Class LineSeries
		Inherits LineSeriesBase
		Implements IUpdatableDataPoints
		Implements ISeriesRelativeMode

		Public Sub New()

			Dim pointsChanged = Points.WhenCollectionChanged().ToUnit()
			Dim relativeModeChanged = Me.WhenAnyPropertyChanged(Function(x) x.RelativeMode).ToUnit()

			pointsChanged.Merge(relativeModeChanged) _
						 .Subscribe(
							 Sub()
								 ' The relative-mode type is always FirstPoint here; only the axis
								 ' comes from RelativeMode.
								 SeriesRelativeModeUtility.UpdateCollectionFromSource(Points, _ActualPointsInternal, RelativeMode, SeriesRelativeModeType.FirstPoint)
							 End Sub
						 )

			_ActualPointsInternal.WhenPropertyChanged(Function(x) x.XRange).Subscribe(
				Sub(__)
					XRange = _ActualPointsInternal.XRange
				End Sub
			)

			_ActualPointsInternal.WhenPropertyChanged(Function(x) x.YRange).Subscribe(
				Sub(__)
					YRange = _ActualPointsInternal.YRange
				End Sub
			)

			' When no point is selected the filter yields False and nothing happens; if a selected
			' point such as (2, 5) drops out of ActualPoints after a rebuild, SelectedPoint
			' becomes Nothing.
			ActualPoints.WhenCollectionChanged() _
						.Where(Function(__) If(SelectedPoint.HasValue, Not ActualPoints.Contains(SelectedPoint.Value), False)) _
						.Subscribe(Sub() SelectedPoint = Nothing)

		End Sub

		''' <summary>
		''' Field initialisers run before the constructor body, so this collection already exists
		''' when the subscriptions above attach to it; ActualPoints wraps this same instance.
		''' </summary>
		Private ReadOnly _ActualPointsInternal As New DataPointCollection

		Public ReadOnly Property Points As New DataPointCollection Implements IUpdatableDataPoints.Points

		''' <summary>
		''' Read-only view over the rebuilt collection, so outside code cannot alter the derived
		''' points directly.
		''' </summary>
		Public ReadOnly Property ActualPoints As New ReadOnlyObservableCollectionEx(Of DataPoint)(_ActualPointsInternal) Implements IUpdatableDataPoints.ActualPoints

		Private ReadOnly Property SourcePoints As IObservableCollection(Of DataPoint) Implements IUpdatableDataPoints.SourcePoints
			Get
				Return Points
			End Get
		End Property

		Protected Overrides ReadOnly Property IDataPointSeries_Points As IReadOnlyCollection(Of DataPoint)
			Get
				Return ActualPoints
			End Get
		End Property

		Private _RelativeMode As SeriesRelativeModeAxis
		Public Property RelativeMode As SeriesRelativeModeAxis Implements ISeriesRelativeMode.RelativeMode
			Get
				Return _RelativeMode
			End Get
			Set(value As SeriesRelativeModeAxis)
				SetValue(_RelativeMode, value)
			End Set
		End Property

	End Class

End Namespace
