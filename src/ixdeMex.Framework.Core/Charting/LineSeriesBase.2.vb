' Base for line series: it holds the stroke thickness and marker settings and derives HasMarkers
' from them. Thickness, Marker and MarkerSize are stored through SetValue. HasMarkers has a
' private setter and is recomputed only by UpdateMarkers, which ignores its property-changed
' argument and reads the current values.
Imports System.ComponentModel
Imports System.Reactive
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting
Public MustInherit Class LineSeriesBase : Inherits DataPointSeries
    Implements ILineSeries

    Public Property Thickness() As Double Implements ILineSeries.Thickness
        Get
            Return _Thickness
        End Get
        Set
            Me.SetValue(_Thickness, Value)
        End Set
    End Property
    Private _Thickness As Double

    Public Property Marker() As MarkerType Implements ILineSeries.Marker
        Get
            Return _Marker
        End Get
        Set
            Me.SetValue(_Marker, Value)
        End Set
    End Property
    Private _Marker As MarkerType

    Public Property MarkerSize() As Double Implements ILineSeries.MarkerSize
        Get
            Return _MarkerSize
        End Get
        Set
            Me.SetValue(_MarkerSize, Value)
        End Set
    End Property
    Private _MarkerSize As Double

    Public Property HasMarkers As Boolean
        Get
            Return _HasMarkers
        End Get
        Private Set
            Me.SetValue(_HasMarkers, Value)
        End Set
    End Property
    Private _HasMarkers As Boolean

    Private Sub UpdateMarkers(ByVal __ As EventPattern(Of PropertyChangedEventArgs))
        ' Markers count as shown only with a marker type other than None and a size above zero;
        ' for example, a set marker type with size 0 or a negative size gives False.
        Me.HasMarkers = Me.Marker <> MarkerType.None AndAlso Me.MarkerSize > 0.0R
    End Sub


End Class
End Namespace
