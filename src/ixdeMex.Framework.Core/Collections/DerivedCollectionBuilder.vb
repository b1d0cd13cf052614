' Collects filter, ordering, scheduler, reset-signal and source-disposal settings through a fluent
' chain of calls and hands them all to a DerivedCollection constructor in Build. Each Where call
' is ANDed with the filters before it. OrderBy and OrderByDescending replace the current
' comparison, while ThenBy and ThenByDescending wrap it as a tie-breaker, so an ordering must
' already be set before any ThenBy. Property names passed to UpdateOnPropertyChanged and to the
' order methods are gathered into lists for the built collection to watch.
Imports System.Linq.Expressions
Imports System.Reactive.Concurrency
Imports System.Reactive.Linq
Imports System.Reflection
Imports DynamicData
Imports ixdeMex.Framework.Core.Utilities

Namespace Collections
  Friend Class DerivedCollectionBuilder(Of TSource, TValue)
    Implements IDerivedCollectionBuilder(Of TSource, TValue)
    Implements IOrderedDerivedCollectionBuilder(Of TValue)
    Implements IFilteredDerivedCollectionBuilder(Of TSource)

#Region " Variables "
    ' ReSharper disable MemberCanBePrivate.Global
    ' ReSharper disable FieldCanBeMadeReadOnly.Global
    ' ReSharper disable once InconsistentNaming
    Friend _Where As Func(Of TSource, Boolean)

    ' ReSharper disable once InconsistentNaming
    Friend _WhereProperties As List(Of String)

    ' ReSharper disable once InconsistentNaming
    Friend _Orderer As Func(Of TValue, TValue, Integer)

    ' ReSharper disable once InconsistentNaming
    Friend _OrdererProperties As List(Of String)

    ' ReSharper disable once InconsistentNaming
    Friend _Scheduler As IScheduler

    ' ReSharper disable once InconsistentNaming
    Friend _SignalReset As IObservable(Of Global.System.Reactive.Unit)
    ' ReSharper restore FieldCanBeMadeReadOnly.Global
    ' ReSharper disable once InconsistentNaming
    Friend _DisposeSource As Boolean
    ' ReSharper restore MemberCanBePrivate.Global
#End Region

    ''' <summary>
    ''' Each call narrows the filter: after Where(x &gt; 0) and then Where(x &lt; 10), the item 5
    ''' passes and 12 fails. AndAlso short-circuits, so later filters run only on items that earlier
    ''' ones accepted.
    ''' </summary>
    Public Function Where(filter As Func(Of TSource, Boolean)) As IFilteredDerivedCollectionBuilder(Of TSource) Implements IDerivedCollectionBuilder(Of TSource, TValue).Where
      If _Where Is Nothing Then
        _Where = filter
      Else
        Dim previousWhere = _Where
        ' The old predicate is copied to a local first; if the lambda read _Where directly, it
        ' would call itself after the assignment and recurse without end.
        _Where = Function(source) previousWhere(source) AndAlso filter(source)
      End If

      Return Me
    End Function

    ' ReSharper disable once UnusedMember.Global
    Public Function UpdateOnPropertyChanged(propertyExpression As Expression(Of Func(Of TSource, Object))) _
      As IFilteredDerivedCollectionBuilder(Of TSource) Implements IFilteredDerivedCollectionBuilder(Of TSource).UpdateOnPropertyChanged
      Dim propertyName = PropertyHelper.ExtractPropertyName(propertyExpression, False)

      ' The list is created only on first use, so Build passes Nothing when no property was named.
      ' Adding the same name twice stores it twice.
      If _WhereProperties Is Nothing Then _WhereProperties = New List(Of String)()
      _WhereProperties.Add(propertyName)

      Return Me
    End Function

    ''' <summary>
    ''' Replaces whatever comparison exists, including one built by OrderBy and ThenBy, but leaves
    ''' _OrdererProperties as it was, so names recorded earlier stay monitored.
    ''' </summary>
    Public Sub Order(orderer As Func(Of TValue, TValue, Integer))
      _Orderer = orderer
    End Sub

    Public Function OrderBy(Of TProperty)(propertyExpression As Expression(Of Func(Of TValue, TProperty)),
                               Optional monitorPropertyForChanges As Boolean = True) _
      As IOrderedDerivedCollectionBuilder(Of TValue) Implements IDerivedCollectionBuilder(Of TSource, TValue).OrderBy
      OrderByInternal(propertyExpression, False, monitorPropertyForChanges)

      Return Me
    End Function

    Public Function OrderByDescending(Of TProperty)(propertyExpression As Expression(Of Func(Of TValue, TProperty)),
                                       Optional monitorPropertyForChanges As Boolean = True) _
      As IOrderedDerivedCollectionBuilder(Of TValue) Implements IDerivedCollectionBuilder(Of TSource, TValue).OrderByDescending
      OrderByInternal(propertyExpression, True, monitorPropertyForChanges)

      Return Me
    End Function

    Private Sub OrderByInternal(Of TProperty)(propertyExpression As Expression(Of Func(Of TValue, TProperty)),
                                              isDescending As Boolean,
                                              monitorPropertyForChanges As Boolean)

      Dim propInfo = PropertyHelper.ExtractPropertyInfo(propertyExpression)
      Dim valueGetter = PropertyHelper.GetValueGetter(Of TValue, TProperty)(propInfo)
      ' Comparer(Of TProperty).Default uses the property type's IComparable implementation, or
      ' Object.Equals-free generic comparison for built-in types, and places Nothing before any
      ' value.
      Dim propertyComparer = Comparer(Of TProperty).Default

      ' Descending negates the ascending result: for values 3 and 7, Compare returns a negative
      ' number, so ascending puts 3 first and descending returns a positive number and puts 7
      ' first.
      _Orderer = Function(a, b)
                   Dim v1 = valueGetter(a)
                   Dim v2 = valueGetter(b)
                   Dim retVal = propertyComparer.Compare(v1, v2)

                   If Not isDescending Then
                     Return retVal
                   End If

                   Return -retVal
                 End Function

      ' Only the bare property name is recorded. Passing False keeps the sort key but leaves
      ' changes to that property unwatched.
      If monitorPropertyForChanges Then
        ' OrderBy replaces _Orderer but appends to this list, so names from earlier order calls
        ' remain in it.
        If _OrdererProperties Is Nothing Then _OrdererProperties = New List(Of String)()
        _OrdererProperties.Add(propInfo.Name)
      End If

    End Sub

    Public Sub WithScheduler(scheduler As IScheduler) Implements IDerivedCollectionBuilder(Of TSource, TValue).WithScheduler
      _Scheduler = scheduler
    End Sub

    Public Sub SignalReset(Of T)(signalReset As IObservable(Of T)) Implements IDerivedCollectionBuilder(Of TSource, TValue).SignalReset
      ' Every element is mapped to Unit so that a signal of any element type fits the single
      ' untyped field; only the arrival of an element matters.
      _SignalReset = signalReset.Select(Function(x) Global.System.Reactive.Unit.Default)
    End Sub

    Public Sub DisposeSourceCollection(value As Boolean) Implements IDerivedCollectionBuilder(Of TSource, TValue).DisposeSourceCollection
      _DisposeSource = value
    End Sub

    Public Function ThenBy(Of TProperty)(propertyExpression As Expression(Of Func(Of TValue, TProperty)),
                     Optional monitorPropertyForChanges As Boolean = True) _
      As IOrderedDerivedCollectionBuilder(Of TValue) Implements IOrderedDerivedCollectionBuilder(Of TValue).ThenBy
      ThenByInternal(propertyExpression, False, monitorPropertyForChanges)

      Return Me
    End Function

    Public Function ThenByDescending(Of TProperty)(propertyExpression As Expression(Of Func(Of TValue, TProperty)),
                             Optional monitorPropertyForChanges As Boolean = True) _
      As IOrderedDerivedCollectionBuilder(Of TValue) Implements IOrderedDerivedCollectionBuilder(Of TValue).ThenByDescending
      ThenByInternal(propertyExpression, True, monitorPropertyForChanges)

      Return Me
    End Function

    Private Sub ThenByInternal(Of TProperty)(propertyExpression As Expression(Of Func(Of TValue, TProperty)),
                                             isDescending As Boolean,
                                             monitorPropertyForChanges As Boolean)

      Dim propInfo As PropertyInfo = PropertyHelper.ExtractPropertyInfo(propertyExpression)
      Dim valueGetter = PropertyHelper.GetValueGetter(Of TValue, TProperty)(propInfo)
      Dim propertyComparer As Comparer(Of TProperty) = Comparer(Of TProperty).Default
      ' The current orderer is captured when ThenBy runs and is called on every comparison, so an
      ' OrderBy, OrderByDescending or Order call must come first.
      Dim prevOrderer = _Orderer

      ' The new key decides only ties. With OrderBy(Age).ThenBy(Name) and two items aged 30 named
      ' "Ann" and "Bob", the age comparison returns 0, so the names decide and "Ann" comes first.
      _Orderer = Function(a, b)
                   Dim retVal As Integer = prevOrderer(a, b)

                   If retVal <> 0 Then
                     Return retVal
                   End If

                   Dim v1 As TProperty = valueGetter(a)
                   Dim v2 As TProperty = valueGetter(b)

                   retVal = propertyComparer.Compare(v1, v2)

                   If Not isDescending Then
                     Return retVal
                   End If

                   Return -retVal
                 End Function

      If monitorPropertyForChanges Then
        If _OrdererProperties Is Nothing Then _OrdererProperties = New List(Of String)()
        _OrdererProperties.Add(propInfo.Name)
      End If

    End Sub

    ''' <summary>
    ''' Fields that were never set reach the constructor as Nothing, or as False for DisposeSource,
    ''' which is applied through the object initializer after construction.
    ''' </summary>
    Friend Function Build(source As IEnumerable(Of TSource), selector As Func(Of TSource, TValue)) As DerivedCollection(Of TSource, TValue)
      Return New DerivedCollection(Of TSource, TValue)(source, selector, _Where, _WhereProperties,
                                                       _Orderer, _OrdererProperties,
                                                       _SignalReset, _Scheduler) With {.DisposeSource = _DisposeSource}
    End Function

  End Class
End Namespace
