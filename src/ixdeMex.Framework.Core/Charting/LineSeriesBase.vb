Imports System.Reactive
Imports System.ComponentModel
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting

	''' <summary>
	''' Adds line thickness and marker settings to DataPointSeries, and derives the read-only
	''' HasMarkers flag from the two marker settings.
	''' </summary>
	Public MustInherit Class LineSeriesBase
		Inherits DataPointSeries
		Implements ILineSeries

		''' <summary>
		''' Protected, so only derived series can construct it; the subscription exists before any
		''' derived constructor body runs, so marker values set there already update HasMarkers.
		''' </summary>
		Protected Sub New()
			' HasMarkers is recomputed only when Marker or MarkerSize change. Until then it keeps
			' its default of False.
			Me.WhenAnyPropertyChanged(Function(x) x.Marker, Function(x) x.MarkerSize) _
				.Subscribe(
					Sub(__ As EventPattern(Of PropertyChangedEventArgs))
						' Both conditions are needed: a Circle marker of size 0 gives False.
						HasMarkers = (Marker <> MarkerType.None) AndAlso (MarkerSize > 0)
					End Sub
				)
		End Sub

		Private _Thickness As Double
		''' <summary>
		''' Thickness does not feed into HasMarkers; changing it leaves that flag as it is.
		''' </summary>
		Public Property Thickness As Double Implements ILineSeries.Thickness
			Get
				Return _Thickness
			End Get
			Set(value As Double)
				SetValue(_Thickness, value)
			End Set
		End Property

		Private _Marker As MarkerType
		Public Property Marker As MarkerType Implements ILineSeries.Marker
			Get
				Return _Marker
			End Get
			Set(value As MarkerType)
				SetValue(_Marker, value)
			End Set
		End Property

		Private _MarkerSize As Double
		Public Property MarkerSize As Double Implements ILineSeries.MarkerSize
			Get
				Return _MarkerSize
			End Get
			Set(value As Double)
				SetValue(_MarkerSize, value)
			End Set
		End Property


		Private _HasMarkers As Boolean
		''' <summary>
		''' The private setter means outside code can only read HasMarkers; only the constructor's
		''' subscription assigns it.
		''' </summary>
		Public Property HasMarkers As Boolean Implements ILineSeries.HasMarkers
			Get
				Return _HasMarkers
			End Get
			Private Set(value As Boolean)
				SetValue(_HasMarkers, value)
			End Set
		End Property

	End Class

End Namespace
