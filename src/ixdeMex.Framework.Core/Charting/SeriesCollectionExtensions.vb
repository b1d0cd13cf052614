' Produces an observable that emits a series each time its IsVisible value changes, and rebuilds
' the set of watched series whenever the collection itself changes.
Imports System.Reactive.Linq
Imports DynamicData.Binding
Imports ixdeMex.Framework.Core.Collections

Namespace Charting
Public Module SeriesCollectionExtensions

    <System.Runtime.CompilerServices.Extension>
    Public Function WhenVisibilityUpdated(source As SeriesCollection) As IObservable(Of ISeries)
        Return source.WhenCollectionChanged(True).
            Select(Function(a) source.
                Select(Function(x)
                           ' Switch keeps only the subscriptions for the latest snapshot of the
                           ' collection, so removed series stop emitting.
                           Return x.WhenValueChanged(Function(series) series.IsVisible, False).Select(Function(__) x)
                       End Function).
                Merge()).
            Switch()
    End Function

End Module
End Namespace
