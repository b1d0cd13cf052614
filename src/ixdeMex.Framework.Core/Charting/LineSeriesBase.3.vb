' Adds line thickness and marker settings to a point-based series and derives HasMarkers from
' them. Each setter stores its value through SetValue under its property name.
Imports ixdeMex.Framework.Core.MVVM
Namespace Charting
Public MustInherit Class LineSeriesBase
    Inherits DataPointSeries
    Implements ILineSeries

#Region " ChartData "
    Private _Thickness As Double
    Public Property Thickness As Double Implements ILineSeries.Thickness
        Get
            Return _Thickness
        End Get
        Set(value As Double)
            Me.SetValue(_Thickness, value, Nothing, "Thickness", False)
        End Set
    End Property

    Private _Marker As MarkerType
    Public Property Marker As MarkerType Implements ILineSeries.Marker
        Get
            Return _Marker
        End Get
        Set(value As MarkerType)
            Me.SetValue(_Marker, value, Nothing, "Marker", False)
        End Set
    End Property

    Private _MarkerSize As Double
    Public Property MarkerSize As Double Implements ILineSeries.MarkerSize
        Get
            Return _MarkerSize
        End Get
        Set(value As Double)
            Me.SetValue(_MarkerSize, value, Nothing, "MarkerSize", False)
        End Set
    End Property
#End Region

#Region " Marker "
    Private _HasMarkers As Boolean
    ''' <summary>
    ''' Derived state: only UpdateHasMarkers assigns it, through the private setter.
    ''' </summary>
    Public Property HasMarkers As Boolean
        Get
            Return _HasMarkers
        End Get
        Private Set(value As Boolean)
            Me.SetValue(_HasMarkers, value, Nothing, "HasMarkers", False)
        End Set
    End Property

    Private Sub UpdateHasMarkers(args As System.Reactive.EventPattern(Of System.ComponentModel.PropertyChangedEventArgs))
        ' True only when a marker type is set and its size is positive; a non-None marker with
        ' size 0 gives False. The event argument is ignored, so any property-change event
        ' recomputes it.
        HasMarkers = Marker <> MarkerType.None AndAlso MarkerSize > 0
    End Sub
#End Region

End Class
End Namespace
