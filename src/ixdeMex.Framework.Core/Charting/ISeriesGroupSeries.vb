Imports DynamicData.Binding

Namespace Charting

    ''' <summary>
    ''' represent a series group
    ''' </summary>
    Public Interface ISeriesGroupSeries
        Inherits IXYAxisRangeSeries

        ''' <summary>
        ''' gets group series
        ''' </summary>
        ReadOnly Property Series As IObservableCollection(Of ISeries)

    End Interface

End Namespace
