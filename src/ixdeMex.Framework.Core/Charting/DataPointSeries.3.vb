' Holds the shared state of point-based chart series: the hovered and selected points, the X and Y
' data ranges, loading status with error text, and value formatters taken from the attached axes.
' Each writable property stores into its backing field through SetValue. XRange and YRange are
' Protected, so only derived series such as LinearBarSeries and LineSeries assign them, while
' other code reads them through the interface.
Imports System.ComponentModel
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting
Partial Public MustInherit Class DataPointSeries : Inherits XYAxisSeries
		Implements IDataPointSeries, ILoadableSeries, ISeriesHasData

		''' <summary>
		''' Gets or sets the current series point that is under mouse cursor.
		''' </summary>
		Public Property CurrentPoint() As DataPoint? Implements IDataPointSeries.CurrentPoint
			Get
				Return _CurrentPoint
			End Get
            Set
                Me.SetValue(_CurrentPoint, value)
            End Set
		End Property

		''' <summary>
		''' Gets or sets the selected series point.
		''' </summary>
		Public Property SelectedPoint() As DataPoint? Implements IDataPointSeries.SelectedPoint
			Get
				Return _SelectedPoint
			End Get
            Set
                Me.SetValue(_SelectedPoint, value)
			End Set
		End Property


		Protected Property XRange() As DataRange Implements IDataPointSeries.XRange
			Get
				Return _XRange
			End Get
            Set
                Me.SetValue(_XRange, value)
			End Set
		End Property

		Protected Property YRange() As DataRange Implements IDataPointSeries.YRange
			Get
				Return _YRange
			End Get
            Set
                Me.SetValue(_YRange, value)
			End Set
		End Property


		Public Overridable ReadOnly Property XFormatter() As Func(Of Double, String) Implements IDataPointSeries.XFormatter
			Get
				' The null-conditional access returns Nothing while no X axis is attached, so
				' callers must handle a missing formatter; YFormatter behaves the same for the Y
				' axis.
				Return Me.XAxis?.ValueFormatter
			End Get
		End Property

		Public Overridable ReadOnly Property YFormatter() As Func(Of Double, String) Implements IDataPointSeries.YFormatter
			Get
				Return Me.YAxis?.ValueFormatter
			End Get
		End Property

		Public Property IsLoading As Boolean Implements ILoadableSeries.IsLoading
			Get
				Return _IsLoading
			End Get
            Set
                Me.SetValue(_IsLoading, value)
			End Set
		End Property

		Public Property ErrorMessage As String Implements ILoadableSeries.ErrorMessage
			Get
				Return _ErrorMessage
			End Get
            Set
                Me.SetValue(_ErrorMessage, value)
			End Set
		End Property

	End Class
End Namespace
