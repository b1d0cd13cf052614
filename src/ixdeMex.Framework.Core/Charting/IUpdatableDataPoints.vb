Imports DynamicData.Binding

Namespace Charting

    ''' <summary>
    ''' represent series that have updatable data points
    ''' </summary>
    Public Interface IUpdatableDataPoints
        Inherits ILoadableSeries

        ''' <summary>
        ''' gets or sets the source data points used to show in the chart points
        ''' </summary>
        ReadOnly Property SourcePoints As IObservableCollection(Of DataPoint)

    End Interface

End Namespace
