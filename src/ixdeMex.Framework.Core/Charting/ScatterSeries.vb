' Scatter series whose relative mode can be set on both axis and type, unlike the line and bar
' series, which fix the type. Editable Points are rebuilt into an internal collection whenever
' Points, RelativeModeAxis or RelativeModeType changes. That collection is exposed read-only as
' ActualPoints and serves as the displayed points. Its X and Y ranges are copied into the series
' ranges, and the selection is cleared when the selected point leaves ActualPoints. Initial points
' are copied in only after all of this wiring is in place. Markers default to a circle of size 6,
' and both relative-mode settings start at None.
Imports System.Collections.Generic
Imports System.Reactive
Imports DynamicData.Binding
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting

	Public Class ScatterSeries
		Inherits DataPointSeries
		Implements IScatterSeries
		Implements IUpdatableDataPoints

		Public Sub New(Optional points As IEnumerable(Of DataPoint) = Nothing)

			Dim pointsChanged = Me.Points.WhenCollectionChanged().ToUnit()
			' A change to either the axis or the type triggers a rebuild.
			Dim xRelativeModeChanged = Me.WhenAnyPropertyChanged(Function(x) x.RelativeModeAxis, Function(x) x.RelativeModeType).ToUnit()

			pointsChanged.Merge(xRelativeModeChanged) _
								.Subscribe(
									Sub()
										' The current axis and type are read when each rebuild
										' runs, so the newest settings always apply.
										SeriesRelativeModeUtility.UpdateCollectionFromSource(Me.Points, _ActualPointsInternal, RelativeModeAxis, RelativeModeType)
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


			' With no selection the filter yields False; a selected point missing from the rebuilt
			' collection resets SelectedPoint to Nothing.
			ActualPoints.WhenCollectionChanged() _
						 .Where(Function(__) If(SelectedPoint.HasValue, Not ActualPoints.Contains(SelectedPoint.Value), False)) _
						 .Subscribe(Sub() SelectedPoint = Nothing)

			' Placed after every subscription so the copied points go through the rebuild and
			' range updates; passing Nothing leaves the series empty.
			If points IsNot Nothing Then points.PopulateCollection(Me.Points)

		End Sub

		''' <summary>
		''' Field initialisers run before the constructor body, so this exists when the
		''' subscriptions above attach to it.
		''' </summary>
		Private ReadOnly _ActualPointsInternal As New DataPointCollection

		Public ReadOnly Property Points As New DataPointCollection Implements IUpdatableDataPoints.Points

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

		''' <summary>
		''' Circle is the marker until one is set.
		''' </summary>
		Private _Marker As MarkerType = MarkerType.Circle
		Public Property Marker As MarkerType Implements IScatterSeries.Marker
			Get
				Return _Marker
			End Get
			Set(value As MarkerType)
				SetValue(_Marker, value)
			End Set
		End Property

		Private _MarkerSize As Double = 6
		Public Property MarkerSize As Double Implements IScatterSeries.MarkerSize
			Get
				Return _MarkerSize
			End Get
			Set(value As Double)
				SetValue(_MarkerSize, value)
			End Set
		End Property

		Private _RelativeModeAxis As SeriesRelativeModeAxis = SeriesRelativeModeAxis.None
		Public Property RelativeModeAxis As SeriesRelativeModeAxis Implements IScatterSeries.RelativeModeAxis
			Get
				Return _RelativeModeAxis
			End Get
			Set(value As SeriesRelativeModeAxis)
				SetValue(_RelativeModeAxis, value)
			End Set
		End Property

		Private _RelativeModeType As SeriesRelativeModeType = SeriesRelativeModeType.None
		Public Property RelativeModeType As SeriesRelativeModeType Implements IScatterSeries.RelativeModeType
			Get
				Return _RelativeModeType
			End Get
			Set(value As SeriesRelativeModeType)
				SetValue(_RelativeModeType, value)
			End Set
		End Property

	End Class

End Namespace
