' Bar series with editable stroke thickness and colour, built on the same two-collection scheme as
' the line series. Points is the editable input, and an internal collection is rebuilt from it
' whenever Points or RelativeMode changes. That rebuilt collection is exposed read-only as
' ActualPoints and serves as the displayed points for the base class. The constructor also copies
' the rebuilt collection's X and Y ranges into XRange and YRange. The second constructor chains to
' the first and only then fills Points.
Imports System.Collections.Generic
Imports System.Reactive
Imports System.Reactive.Linq
Imports DynamicData.Binding
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.Media
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting

	Public Class LinearBarSeries
		Inherits DataPointSeries
		Implements ILinearBarSeries
		Implements IUpdatableDataPoints
		Implements ISeriesRelativeMode

		Public Sub New()

			Dim pointsChanged = Points.WhenCollectionChanged().ToUnit()
			Dim relativeModeChanged = Me.WhenAnyPropertyChanged(Function(x) x.RelativeMode).ToUnit()

			pointsChanged.Merge(relativeModeChanged) _
						 .Subscribe(
							 Sub()
								 ' The relative-mode type is fixed to FirstPoint; only the axis
								 ' follows RelativeMode.
								 SeriesRelativeModeUtility.UpdateCollectionFromSource(Points, _ActualPointsInternal, RelativeMode, SeriesRelativeModeType.FirstPoint)
							 End Sub
						 )

			' Keeps the series ranges in step with the rebuilt points rather than the raw input,
			' so relative mode is reflected in the ranges.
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

		End Sub

		''' <summary>
		''' Me.New runs first so the rebuild subscriptions exist before any point is added; each
		''' added point then updates the actual points and the ranges.
		''' </summary>
		Public Sub New(points As IEnumerable(Of DataPoint))
			Me.New()
			points.PopulateCollection(Me.Points)
		End Sub

		Private ReadOnly _ActualPointsInternal As New DataPointCollection

		Public ReadOnly Property Points As New DataPointCollection Implements IUpdatableDataPoints.Points

		''' <summary>
		''' Wraps the internal collection; the field initialiser runs before the constructor body,
		''' so the wrapped instance is already set when the subscriptions attach.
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

		Private _StrokeThickness As Double

		Public Property StrokeThickness As Double Implements ILinearBarSeries.StrokeThickness
			Get
				Return _StrokeThickness
			End Get
			Set(value As Double)
				SetValue(_StrokeThickness, value)
			End Set
		End Property

		Private _StrokeColor As ArgbColor

		Public Property StrokeColor As ArgbColor Implements ILinearBarSeries.StrokeColor
			Get
				Return _StrokeColor
			End Get
			Set(value As ArgbColor)
				SetValue(_StrokeColor, value)
			End Set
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
