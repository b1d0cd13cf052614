' Declares a point series as one with optional hovered and selected DataPoint values, built on
' axis binding and loading status.
Namespace Charting

    Partial Public Interface IDataPointSeries : Inherits ISeries, IXAxisSeries, IYAxisSeries, ILoadableSeries

        Property CurrentPoint() As DataPoint?

        Property SelectedPoint() As DataPoint?

    End Interface

    Public Interface ILoadableSeries
        Property IsLoading() As Boolean
        Property ErrorMessage() As String
    End Interface

End Namespace
