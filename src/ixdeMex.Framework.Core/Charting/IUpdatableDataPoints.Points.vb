' Exposes a series' editable source points together with the read-only collection that is actually
' plotted, which can differ from the source.
Imports DynamicData.Binding

Namespace Charting
Public Interface IUpdatableDataPoints : Inherits IDataPointSeries

    ReadOnly Property Points() As DataPointCollection
    ReadOnly Property ActualPoints() As Collections.ReadOnlyObservableCollectionEx(Of DataPoint)

    ReadOnly Property SourcePoints() As IObservableCollection(Of DataPoint)

End Interface

End Namespace
