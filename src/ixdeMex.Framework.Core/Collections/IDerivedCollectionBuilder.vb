Imports System
Imports System.Linq.Expressions
Imports System.Reactive.Concurrency

Namespace Collections

    ''' <summary>
    ''' defines a build for creating derived collections
    ''' </summary>
    Public Interface IDerivedCollectionBuilder(Of TSource, TValue)

        ''' <summary>
        ''' configures the derived collection to order its elements based on their value.
        ''' </summary>
        Function OrderBy(Of TProperty)(propertyExpression As Expression(Of Func(Of TValue, TProperty)),
                                       Optional monitorPropertyForChanges As Boolean = True) As IOrderedDerivedCollectionBuilder(Of TValue)

        ''' <summary>
        ''' configures the derived collection to order its elements based on their value.
        ''' </summary>
        Function OrderByDescending(Of TProperty)(propertyExpression As Expression(Of Func(Of TValue, TProperty)),
                                                 Optional monitorPropertyForChanges As Boolean = True) As IOrderedDerivedCollectionBuilder(Of TValue)


        ''' <summary>
        ''' Includes in the derived collection those elements that match the given expression.
        ''' </summary>
        Function Where(filter As Func(Of TSource, Boolean)) As IFilteredDerivedCollectionBuilder(Of TSource)

        ''' <summary>
        ''' Configures the derived collection to schedule update notifications on the specified Scheduler.
        ''' </summary>
        Sub WithScheduler(scheduler As IScheduler)

        ''' <summary>
        ''' Configures the derived collection to be manually resettable when the given signal is raised.
        ''' </summary>
        Sub SignalReset(Of T)(signalReset As IObservable(Of T))

        ''' <summary>
        ''' Configures the source collection to be disposed when the derived collection is disposed.
        ''' </summary>
        Sub DisposeSourceCollection(value As Boolean)


    End Interface

    ''' <summary>
    ''' Where returns this builder, so filtering works on source items. Each UpdateOnPropertyChanged
    ''' call returns the builder, so several properties can be chained. The collection then updates
    ''' whenever an element raises PropertyChanged for a matching property.
    ''' </summary>
    Public Interface IFilteredDerivedCollectionBuilder(Of TSource)

        ''' <summary>
        ''' Configures the derived collection to update whenever any elements PropertyChanged event is raised and that property matches the given expression.
        ''' </summary>
        Function UpdateOnPropertyChanged(propertyExpression As Expression(Of Func(Of TSource, Object))) As IFilteredDerivedCollectionBuilder(Of TSource)

    End Interface

    ''' <summary>
    ''' OrderBy and OrderByDescending return this builder, so ordering works on derived values
    ''' rather than source items. ThenBy keys add ordering in call order after the first key. When
    ''' monitorPropertyForChanges is True, the default, a change to that property re-sorts the
    ''' collection.
    ''' </summary>
    Public Interface IOrderedDerivedCollectionBuilder(Of TValue)

        ''' <summary>
        ''' Use after OrderBy to specify additional ordering requirements.
        ''' </summary>
        Function ThenBy(Of TProperty)(propertyExpression As Expression(Of Func(Of TValue, TProperty)),
                                      Optional monitorPropertyForChanges As Boolean = True) As IOrderedDerivedCollectionBuilder(Of TValue)

        ''' <summary>
        ''' Use after OrderBy to specify additional ordering requirements.
        ''' </summary>
        Function ThenByDescending(Of TProperty)(propertyExpression As Expression(Of Func(Of TValue, TProperty)),
                                                Optional monitorPropertyForChanges As Boolean = True) As IOrderedDerivedCollectionBuilder(Of TValue)

    End Interface

End Namespace
