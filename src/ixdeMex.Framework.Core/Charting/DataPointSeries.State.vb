' Holds the state that every concrete data-point series shares: the current and selected points,
' the X and Y data ranges, axis-based value formatters, a loading flag and an error message.
' Subclasses supply the displayed points through IDataPointSeries_Points, and HasData reads that
' collection to report whether anything is shown. XRange and YRange are protected, so only
' subclasses assign them, while the interface exposes them read-only. Every writable property
' stores its value through SetValue on its backing field.
Imports DynamicData.Binding
Imports System.Collections.Generic
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting

	Public MustInherit Class DataPointSeries
		Inherits XYAxisSeries
		Implements IDataPointSeries
		Implements ILoadableSeries
		Implements ISeriesHasData

		Private _CurrentPoint As DataPoint?
		Public Property CurrentPoint As DataPoint? Implements IDataPointSeries.CurrentPoint
			Get
				Return _CurrentPoint
			End Get
			Set(value As DataPoint?)
				SetValue(_CurrentPoint, value)
			End Set
		End Property

		Private _SelectedPoint As DataPoint?
		Public Property SelectedPoint As DataPoint? Implements IDataPointSeries.SelectedPoint
			Get
				Return _SelectedPoint
			End Get
			Set(value As DataPoint?)
				SetValue(_SelectedPoint, value)
			End Set
		End Property

		Private _XRange As DataRange
		''' <summary>
		''' Shadows hides a same-named member of XYAxisSeries, so callers holding the object as
		''' XYAxisSeries reach the base member rather than this range.
		''' </summary>
		Protected Shadows Property XRange As DataRange Implements IDataPointSeries.XRange
			Get
				Return _XRange
			End Get
			Set(value As DataRange)
				SetValue(_XRange, value)
			End Set
		End Property

		Private _YRange As DataRange
		Protected Shadows Property YRange As DataRange Implements IDataPointSeries.YRange
			Get
				Return _YRange
			End Get
			Set(value As DataRange)
				SetValue(_YRange, value)
			End Set
		End Property

		''' <summary>
		''' Subclasses return the collection the chart actually displays; the interface Points
		''' property and HasData both read it.
		''' </summary>
		Protected MustOverride ReadOnly Property IDataPointSeries_Points As IReadOnlyCollection(Of DataPoint) Implements IDataPointSeries.Points

		''' <summary>
		''' True when the series shows at least one point.
		''' </summary>
		Public ReadOnly Property HasData As Boolean Implements ISeriesHasData.HasData
			Get
				' A missing collection and an empty one both give False.
				Return IDataPointSeries_Points IsNot Nothing AndAlso IDataPointSeries_Points.Count > 0
			End Get
		End Property

		Public Overridable ReadOnly Property XFormatter As Func(Of Double, String) Implements IDataPointSeries.XFormatter
			Get
				' With no X axis assigned the null-conditional returns Nothing instead of
				' throwing; subclasses may override to supply their own formatter.
				Return XAxis?.ValueFormatter
			End Get
		End Property

		Public Overridable ReadOnly Property YFormatter As Func(Of Double, String) Implements IDataPointSeries.YFormatter
			Get
				Return YAxis?.ValueFormatter
			End Get
		End Property

		Private _IsLoading As Boolean
		Public Property IsLoading As Boolean Implements ILoadableSeries.IsLoading
			Get
				Return _IsLoading
			End Get
			Set(value As Boolean)
				SetValue(_IsLoading, value)
			End Set
		End Property

		Private _ErrorMessage As String
		Public Property ErrorMessage As String Implements ILoadableSeries.ErrorMessage
			Get
				Return _ErrorMessage
			End Get
			Set(value As String)
				SetValue(_ErrorMessage, value)
			End Set
		End Property

	End Class

End Namespace
