Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Reactive.Linq
Imports System.Reactive
Imports System.Reflection
Imports System.Linq.Expressions
Imports DynamicData.Binding
Imports ixdeMex.Framework.Core.Navigation
Imports ixdeMex.Framework.Core.MVVM
Imports ixdeMex.Framework.Core.Data

Namespace Collections
''' <summary>
''' Collection related extensions.
''' </summary>
Public Module EnumerableExtensions

#Region " MERGE "
    
    ''' <summary>
    ''' Combines two Arrays by merging the givenArray data into the destination Array.
    ''' </summary>
    ''' <param name="destinationArray">The destination Array. If Null/Nothing, will create an instance of it on your class property for instance.</param>
    ''' <param name="sourceArray">The source Array to add</param>
    Public sub Merge(Of T)(ByRef destinationArray as T(), sourceArray as T())
      ' A destination of Nothing counts as empty; Array.Resize then creates the array and, through
      ' ByRef, stores it in the caller's variable.
      Dim oldSize as Integer = If(destinationArray Is Nothing, 0, destinationArray.Length)
      ' Array.Resize puts a new array in the variable whenever the size changes, so other
      ' references to the old destination do not see the merged items. Example: a destination of
      ' length 3 and a source of length 2 give length 5, with the source copied to indexes 3 and
      ' 4. A source of Nothing throws on its Length.
      System.Array.Resize(Of T)(destinationArray, oldSize + sourceArray.Length)

      'Merge
      System.Array.Copy(sourceArray, 0, destinationArray, oldSize, sourceArray.Length)
    End Sub

#End Region

#Region " CLEAR/RESET "

    ''' <summary>
    ''' Clears the collection and disposes each item.
    ''' </summary>
    ''' <typeparam name="T">Type of the collection.</typeparam>
    ''' <param name="col">The collection to be cleared and disposed.</param>
    ''' <returns>The cleared and disposed collection.</returns>
    <System.Runtime.CompilerServices.Extension>
    Public Function ClearAndDispose(Of T As IDisposable)(ByVal col As IList(Of T)) As IList(Of T)
        If (col IsNot Nothing) Then
            Dim i As Integer = col.Count - 1
            While (i >= 0)
                Dim item As T = col(i)

                ' Walking from the end keeps RemoveAt from shifting the items still to be visited.
                ' Each item leaves the list before it is disposed, so if a Dispose throws, that
                ' item is already gone while the lower-index items stay in the list undisposed.
                col.RemoveAt(i)
                item.Dispose()

                i = i - 1
            End While
        Else
            Throw New ArgumentException("Can't clear or dispose a null collection !")
        End If

        Return col
    End Function

#End Region

#Region " CONVERSION "

    ''' <summary>
    ''' Converts the specified collection to an <see cref="IEnumerable(Of T)"/>.
    ''' </summary>
    ''' <param name="col">The collection to be converted.</param>
    ''' <returns>The converted <see cref="IEnumerable(Of T)"/>.</returns>
    <System.Runtime.CompilerServices.Extension>
    Public Function ToEnumerable(Of T)(ByVal col As ICollection(Of T)) As IEnumerable(Of T)
        ' Returns the same instance, only typed as IEnumerable(Of T); callers can still cast it
        ' back and modify it.
        Return col
    End Function

#End Region

#Region " APPEND/PREPEND "

    ''' <summary>
    ''' Appends the specified items to the <see cref="IEnumerable(Of T)"/>.
    ''' </summary>
    ''' <param name="source">The extended enumerable.</param>
    ''' <param name="items">Items to be added at the end of the <see cref="IEnumerable(Of T)"/>.</param>
    ''' <returns>The concatenated two element sequence.</returns>
    <Runtime.CompilerServices.Extension>
    Public Function Append(Of T)(ByVal source As IEnumerable(Of T), ByVal ParamArray items() As T) As IEnumerable(Of T)
        ' Concat is deferred, so source is read only when the result is enumerated, and changes
        ' made before then show up. With no items the result holds the same elements as source.
        Return source.Concat(items)
    End Function

    ''' <summary>
    ''' Prepends the specified items to the <see cref="IEnumerable(Of T)"/>.
    ''' </summary>
    ''' <param name="source">The extended enumerable.</param>
    ''' <param name="items">Items to be added at the beginning of the <see cref="IEnumerable(Of T)"/>.</param>
    ''' <returns>The concatenated two element sequence.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function Prepend(Of T)(ByVal source As IEnumerable(Of T), ByVal ParamArray items() As T) As IEnumerable(Of T)
        ' The items array comes first; as with Append, nothing is read until enumeration.
        Return items.Concat(source)
    End Function


#End Region

#Region " POPULATE COLLECTIONS "

    ''' <summary>
    ''' Clears and populates the <see cref="ICollection(Of T)"/> with the specified items.
    ''' </summary>
    ''' <param name="items">Items to populate the <see cref="ICollection(Of T)"/> with.</param>
    ''' <returns>The source items.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function PopulateList(Of T)(ByVal items As IEnumerable(Of T), ByVal collection As IList(Of T)) As IEnumerable(Of T)
        ' items is read after the clear, so it must not be a lazy query over collection itself,
        ' which would then find it empty. The same items are returned as they are, so a lazy query
        ' runs again if the result is enumerated.
        collection.Clear()
        For Each item As T In items
            collection.Add(item)
        Next
        Return items
    End Function

    ''' <summary>
    ''' Clears and populates the <see cref="IRangeList(Of T)"/> with the specified items.
    ''' </summary>
    ''' <param name="items">Items to populate the <see cref="IRangeList(Of T)"/> with.</param>
    ''' <returns>The source items.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function PopulateCollection(Of T)(ByVal items As IEnumerable(Of T), ByVal collection As IRangeList(Of T)) As IEnumerable(Of T)
        collection.ReplaceAll(items)
        Return items
    End Function

    ''' <summary>
    ''' Clears and populates the <see cref="IRangeList(Of T)"/> with the specified items.
    ''' </summary>
    ''' <param name="items">Items to populate the <see cref="IRangeList(Of T)"/> with.</param>
    ''' <returns>The source items.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function PopulateCollection(Of T)(ByVal items As IEnumerable(Of T), ByVal collection As DynamicData.Binding.IObservableCollection(Of T)) As IEnumerable(Of T)
        ' With DynamicData's ObservableCollectionExtended, the single changes are held back while
        ' suspended. Disposing the token ends the suspension with one reset instead of per-item
        ' adds, so WhenItemAdded does not report these items, while WhenItemAddedOrReset does.
        Using collection.SuspendNotifications
            collection.Load(items)
        End Using
        Return items
    End Function

#End Region

#Region " BATCH COLLECTIONS "

    ''' <summary>
    ''' Replaces the content of the collection by the <paramref name="items"/> and does batch emmision of collection changed notifications to avoid multiple updates.
    ''' </summary>
    ''' <param name="collection">The collection.</param>
    ''' <param name="items">Items to put in the collection.</param>
    <Runtime.CompilerServices.Extension> _
    Public Sub BatchLoad(Of T)(ByVal collection As DynamicData.Binding.IObservableCollection(Of T), ByVal items As IEnumerable(Of T))

        ' Load replaces the content; observers see the suspension as described in
        ' PopulateCollection.
        Using collection.SuspendNotifications
            collection.Load(items)
        End Using
    End Sub

    ''' <summary>
    ''' Adds multiple items to a collection by doing batch emmision of collection changed notifications to avoid multiple updates.
    ''' </summary>
    ''' <typeparam name="T">Type of the collection.</typeparam>
    ''' <param name="collection">The collection to add to.</param>
    ''' <param name="items">Items to add.</param>
    <Runtime.CompilerServices.Extension> _
    Public Sub BatchAdd(Of T)(ByVal collection As DynamicData.Binding.IObservableCollection(Of T), ByVal items As IEnumerable(Of T))

        Using collection.SuspendNotifications
            For Each item As T In items
                collection.Add(item)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Removes multiple items from a collection by doing batch emmision of collection changed notifications to avoid multiple updates.
    ''' </summary>
    ''' <typeparam name="T">Type of the collection.</typeparam>
    ''' <param name="collection">The collection to remove from.</param>
    ''' <param name="items">Items to remove.</param>
    ''' <param name="resetThreshold">If set to a positive value, remove operations on a set of item with a size less than this
    ''' parameter value will trigger individual item remove notifications instead of reset.</param>
    <Runtime.CompilerServices.Extension> _
    Public Sub BatchRemove(Of T)(ByVal collection As DynamicData.Binding.IObservableCollection(Of T), ByVal items As IEnumerable(Of T), Optional ByVal resetThreshold As Integer = 0)

        ' items is enumerated once by Count and again by the removal loop, so a lazy query runs
        ' twice. It must not be a live view over collection, which changes while it is read.
        ' Example: with a threshold of 5, removing 3 items raises three separate remove
        ' notifications, while 5 or more are removed under suspension. A threshold of zero or less
        ' always suspends. Items not in the collection are passed over by Remove.
        If (resetThreshold > 0) AndAlso (items.Count < resetThreshold) Then
            For Each item As T In items
                collection.Remove(item)
            Next
        Else
            Using collection.SuspendNotifications
                For Each item As T In items
                    collection.Remove(item)
                Next
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Takes the specified number of items and removes them from the queue.
    ''' </summary>
    ''' <typeparam name="T">Type of the queue.</typeparam>
    ''' <param name="queue">The queue.</param>
    ''' <param name="count">Max number of items.</param>
    ''' <returns>The dequeued items.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Iterator Function TakeAndRemove(Of T)(ByVal queue As Queue(Of T), ByVal count As Integer) As System.Collections.Generic.IEnumerable(Of T)
        ' Nothing is dequeued until the result is enumerated. The loop bound is fixed when
        ' enumeration starts, and only the items actually consumed leave the queue. Example: a
        ' queue of 5 with count 3 dequeues 3 and leaves 2; a count of zero or less dequeues
        ' nothing. Enumerating the result again dequeues further items.
        For i As Integer = 0 To Math.Min(queue.Count, count) - 1
            Yield queue.Dequeue
        Next
    End Function

    ''' <summary>
    ''' Splits the items into consecutive batches of at most <paramref name="maxItems"/> items.
    ''' </summary>
    ''' <typeparam name="T">Type of the items.</typeparam>
    ''' <param name="items">The items to split.</param>
    ''' <param name="maxItems">Max number of items in a batch.</param>
    ''' <returns>The batches, in the order of the items.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Iterator Function Batch(Of T)(ByVal items As IEnumerable(Of T), ByVal maxItems As Integer) As IEnumerable(Of IEnumerable(Of T))
        ' Example: 7 items with maxItems 3 give batches of 3, 3 and 1. A negative maxItems makes
        ' the List constructor throw when enumeration starts; zero never fills a batch, so
        ' everything comes out as one batch.
        Dim currentBatch As New List(Of T)(maxItems)

        For Each item As T In items
            currentBatch.Add(item)

            If currentBatch.Count = maxItems Then
                Yield currentBatch
                ' A fresh list is started after each yield, so a batch already handed out is never
                ' changed by later items.
                currentBatch = New List(Of T)(maxItems)
            End If
        Next

        ' Skipping an empty last batch means no items, or a count that is a multiple of maxItems,
        ' never yields an empty batch.
        If currentBatch.Any Then
            Yield currentBatch
        End If
    End Function

#End Region

#Region " QUEUE "

    ''' <summary>
    ''' Creates a queue from enumerable items.
    ''' </summary>
    ''' <param name="items">The enumerable items to add to the queue.</param>
    ''' <returns>The new queue.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function ToQueue(Of T)(ByVal items As IEnumerable(Of T)) As Queue(Of T)
        Return New Queue(Of T)(items)
    End Function

#End Region

#Region " LINQ-LIKE "

    Private ReadOnly _rand As New Random()

    ''' <summary>
    ''' Returns a random item in the <see cref="IList(Of T)"/>.
    ''' </summary>
    ''' <param name="items">The items from which to choose a random one.</param>
    ''' <returns>The random item.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function GetRandom(Of T)(ByVal items As IList(Of T)) As T
        ' Next(Count) returns 0 to Count - 1; on an empty list it returns 0 and the indexer
        ' throws.
        SyncLock _rand
            Return items(_rand.Next(items.Count))
        End SyncLock
    End Function

#End Region

    ''' <summary>
    ''' Replaces the specified items of the collection by the specified.
    ''' </summary>
    ''' <typeparam name="T">Type of the collection.</typeparam>
    ''' <param name="items">The collection.</param>
    ''' <param name="oldItem">The item to be removed.</param>
    ''' <param name="newItem">The item to be added.</param>
    ''' <returns><c>True</c> if the replacement occured, <c>False</c> otherwise.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function Replace(Of T)(ByVal items As IList(Of T), ByVal oldItem As T, ByVal newItem As T) As Boolean
        ' IndexOf finds only the first match, by default equality. Setting through the indexer
        ' raises a Replace on an ObservableCollection, which both WhenItemAdded and
        ' WhenItemRemoved report.
        Dim oldItemIndex As Integer = items.IndexOf(oldItem)

        If (oldItemIndex < 0) Then Return False

        items(oldItemIndex) = newItem
        Return True
    End Function

    ''' <summary>
    ''' Replaces all items of the collection by those in the specified <see cref="IEnumerable(Of T)"/>.
    ''' </summary>
    ''' <typeparam name="T">The type of the collection</typeparam>
    ''' <param name="items">The target collection</param>
    ''' <param name="toAdd">The object to add items from</param>
    <Runtime.CompilerServices.Extension> _
    Public Sub ReplaceAll(Of T)(ByVal items As ICollection(Of T), ByVal toAdd As IEnumerable(Of T))
        ' As in PopulateList, toAdd is read after the clear, so it must not be a lazy view over
        ' items.
        items.Clear()
        For Each item As T In toAdd
            items.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Disposes all the items.
    ''' </summary>
    ''' <param name="items">The collection of disposables.</param>
    ''' <returns>The original collection.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function DisposeItems(Of T As IEnumerable(Of IDisposable))(ByVal items As T) As T
        ' The items are disposed but not removed, so the collection still holds them. A Nothing
        ' entry stops the loop with an exception. The same instance is returned with its own type
        ' for chaining.
        For Each item As IDisposable In items
            item.Dispose()
        Next

        Return items
    End Function

#Region " CONVERTION "

    ''' <summary>
    ''' Converts an <see cref="IEnumerable(Of T)"/> to a <see cref="BindableCollection(Of T)"/>.
    ''' </summary>
    ''' <param name="items">Items to convert to a <see cref="BindableCollection(Of T)"/>.</param>
    ''' <returns>The <see cref="BindableCollection(Of T)"/> containing the specified <paramref name="items"/></returns>
    <Runtime.CompilerServices.Extension> _
    Public Function ToBindableCollection(Of T)(ByVal items As IEnumerable(Of T)) As BindableCollection(Of T)
        Return New BindableCollection(Of T)(items)
    End Function

    ''' <summary>
    ''' Converts an <see cref="IEnumerable(Of T)"/> to a <see cref="ReadOnlyCollection(Of T)"/>.
    ''' </summary>
    ''' <param name="items">Items to convert to a <see cref="ReadOnlyCollection(Of T)"/>.</param>
    ''' <returns>The <see cref="ReadOnlyCollection(Of T)"/> containing the specified <paramref name="items"/></returns>
    <Runtime.CompilerServices.Extension> _
    Public Function ToReadOnlyCollection(Of T)(ByVal items As IEnumerable(Of T)) As ReadOnlyCollection(Of T)
        ' ToList takes a snapshot, so later changes to the source do not show through the returned
        ' collection.
        Return New ReadOnlyCollection(Of T)(items.ToList)
    End Function

    ''' <summary>
    ''' Formats strings as a basic CSV line.
    ''' </summary>
    ''' <param name="items">Text items to write to lines.</param>
    ''' <remarks>Escape is partial: every non-empty text is qualified by <see cref="Characters.DoubleQuote"/> and each
    ''' <see cref="Characters.DoubleQuote"/> in the text is doubled.</remarks>
    <Runtime.CompilerServices.Extension> _
    Public Function ToCsvLine(ByVal items As IEnumerable(Of String)) As String
        ' Empty or Nothing texts become Nothing, which String.Join writes as an empty, unquoted
        ' field. Example: a, an empty string and say "hi" give "a",,"say ""hi""".
        Dim query = From x In items Select If(String.IsNullOrEmpty(x), Nothing, Characters.DoubleQuote & x.Replace(Characters.DoubleQuote, Characters.DoubleQuote & Characters.DoubleQuote) & Characters.DoubleQuote)

        Return String.Join(",", query)
    End Function

#End Region

#Region " QUERY "

    ''' <summary>
    ''' Split an enumerable into several <paramref name="numberOfParts"/>.
    ''' </summary>
    ''' <remarks>Based from http://www.codeproject.com/Tips/409424/LINQ-Queries-Partition-a-List-into-multiple-group</remarks>
    <Runtime.CompilerServices.Extension> _
    Public Function Split(Of T)(items As IEnumerable(Of T), numberOfParts As Integer) As IEnumerable(Of IEnumerable(Of T))
        Dim i = 0
        ' Keys come from a running counter: the first item gets 1, the next 2, and so on, each
        ' taken modulo numberOfParts, so items are dealt out round-robin. With 3 parts and items
        ' a, b, c, d, e the keys are 1, 2, 0, 1, 2, giving the groups {a, d}, {b, e}, {c} in that
        ' order. Fewer items than parts yield fewer groups, and a numberOfParts of zero makes Mod
        ' throw once the result is enumerated.
        Return items.GroupBy(Function(x) System.Math.Max(System.Threading.Interlocked.Increment(i), i - 1) Mod numberOfParts)
    End Function

#End Region

#Region " STATE "

    ''' <summary>
    ''' Transforms the <see cref="IEnumerable(Of Boolean)"/> into a Tristate Boolean value.
    ''' </summary>
    ''' <param name="values">A collection of <see cref="Boolean"/> values.</param>
    ''' <returns>
    ''' <list type="table">
    ''' <item>Nothing if some values are <c>True</c> and some are <c>false</c></item>
    ''' <item><c>True</c> if all values are <c>True</c></item>
    ''' <item><c>False</c> if all values are <c>False</c></item>
    ''' </list>
    ''' </returns>
    <Runtime.CompilerServices.Extension> _
    Public Function ToTriStateBoolean(ByVal values As IEnumerable(Of Boolean)) As Boolean?
        Dim valuesCount As Integer = 0
        Dim trueCount As Integer = 0

        For Each value As Boolean In values
            valuesCount += 1
            If (value) Then
                trueCount += 1
            End If

            ' At least one True has been seen and not every value so far was True, so the result
            ' is mixed and later values cannot change it; the loop stops early. For False, True
            ' this fires on the second value, with 1 True out of 2. Leading False values alone
            ' never trigger it.
            If (trueCount > 0) AndAlso (trueCount <> valuesCount) Then Return Nothing
        Next

        ' Reached only when the values were all True or all False. An empty sequence counts as all
        ' True and returns True.
        Return trueCount = valuesCount
    End Function

#End Region

#Region " COLLECTIONS OBSERVABLES "
    'Source - http://stackoverflow.com/questions/1172074/how-to-convert-inotifycollectionchanged-to-iobservable

    ''' <summary>
    ''' Converts a <see cref="INotifyCollectionChanged"/> into an <see cref="IObservable(Of T)"/> that returns the updated collection.
    ''' </summary>
    ''' <typeparam name="T">Type of the collection.</typeparam>
    ''' <param name="collection">The observed collection.</param>
    ''' <param name="startWithReset">If set to true, the resulting <see cref="IObservable(Of T)"/> will start with a successful reset.</param>
    ''' <returns>
    ''' An <see cref="IObservable(Of T)"/> that triggers whenever the collection is updated.
    ''' </returns>
    <Runtime.CompilerServices.Extension> _
    Public Function WhenCollectionChanged(Of T As INotifyCollectionChanged)(ByVal collection As T, Optional ByVal startWithReset As Boolean = False) As IObservable(Of EventNotification(Of T, NotifyCollectionChangedEventArgs))
        ' The adapter drops the event sender; the collection captured here is paired with each
        ' event args instead. Every subscription attaches its own handler and removes it on
        ' disposal. Nothing is emitted until the collection changes, unless startWithReset is set.
        Dim obs As IObservable(Of EventNotification(Of T, NotifyCollectionChangedEventArgs)) = Observable.Select(Observable.FromEvent(Of NotifyCollectionChangedEventHandler, NotifyCollectionChangedEventArgs)(Function(h) Sub(s, e) h(e), Sub(h) AddHandler collection.CollectionChanged, h, Sub(h) RemoveHandler collection.CollectionChanged, h), Function(x) EventNotification.Create(collection, x))

        If (startWithReset) Then
            ' The synthetic reset comes out as soon as a subscription starts, so operators that
            ' read the collection's current state, such as WhenEmpty, produce a value before any
            ' real change.
            obs = obs.StartWith(EventNotification.Create(collection, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset)))
        End If

        Return obs
    End Function

    ''' <summary>
    ''' Converts a <see cref="INotifyCollectionChanged"/> into an <see cref="IObservable(Of T)"/> that returns the updated collection.
    ''' The observable is updated whenever an item' property changes.
    ''' </summary>
    ''' <typeparam name="T">Type of the collection.</typeparam>
    ''' <param name="source">The observed collection.</param>
    ''' <returns>
    ''' An <see cref="IObservable(Of T)"/> that triggers whenever the collection or an item's property 
    ''' in the collection is updated.
    ''' </returns>
    <Runtime.CompilerServices.Extension> _
    Public Function WhenCollectionOrItemPropertyChanged(Of T As INotifyPropertyChanged)(ByVal source As DynamicData.Binding.IObservableCollection(Of T), ByVal ParamArray propertyExpression As Expression(Of Func(Of T, Object))()) As IObservable(Of DynamicData.Binding.IObservableCollection(Of T))
        ' The reset at subscription builds the first set of item subscriptions. Each later
        ' collection change rebuilds them from the current items, and Switch disposes the previous
        ' set, so removed items stop being watched.
        Dim itemsObs As IObservable(Of Unit) = WhenCollectionChanged(source, True) _
                .Select(Function(__) (From x As T In source Select x.WhenAnyPropertyChanged(propertyExpression)).Merge()) _
                .Switch() _
                .ToUnit

        ' Collection changes are merged in without the initial reset, and every value is the same
        ' source instance. The collection gets two handlers, one per WhenCollectionChanged call.
        Return WhenCollectionChanged(source).ToUnit _
                .Merge(itemsObs) _
                .Select(Function(__) source)
    End Function

#Region " EVENT ARGS "

    ''' <summary>
    ''' Extract EventArgs from EventNotification.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ToEventArgs(Of TSender, TEventArgs As EventArgs)(ByVal obs As IObservable(Of EventNotification(Of TSender, TEventArgs))) As IObservable(Of TEventArgs)
        Return obs.Select(Function(x) x.EventArgs)
    End Function

    ''' <summary>
    ''' Extract EventArgs from EventPattern.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ToEventArgs(Of TSender, TEventArgs As EventArgs)(ByVal obs As IObservable(Of EventPattern(Of TSender, TEventArgs))) As IObservable(Of TEventArgs)
        Return obs.Select(Function(x) x.EventArgs)
    End Function

    ''' <summary>
    ''' Extract EventArgs from EventPattern.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ToEventArgs(Of TEventArgs As EventArgs)(ByVal obs As IObservable(Of EventPattern(Of TEventArgs))) As IObservable(Of TEventArgs)
        Return obs.Select(Function(x) x.EventArgs)
    End Function

#End Region

#Region " ITEM ADD, REMOVED AND RESET "

    ''' <summary>
    ''' When an item is Added to the <see cref="IObservableCollection(Of T)"/>.
    ''' </summary>
    ''' <typeparam name="T">Type of objects in the observable collection</typeparam>
    ''' <param name="source">The observable collection to observe.</param>
    ''' <returns>An observable on the items added to the collection.</returns>
    ''' <remarks>Based from http://reactivex.io/documentation/examples.html</remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function WhenItemAdded(Of T)(ByVal source As DynamicData.Binding.IObservableCollection(Of T)) As IObservable(Of T)
        ' Add and Replace both count, so an item set through the indexer is reported as added;
        ' Move and Reset are not reported. SelectMany turns a multi-item add into one emission per
        ' item.
        Return source.WhenCollectionChanged().Where(Function(x) (x.EventArgs.Action = NotifyCollectionChangedAction.Add OrElse x.EventArgs.Action = NotifyCollectionChangedAction.Replace) AndAlso x.EventArgs.NewItems.Count >= 1) _
                                                    .SelectMany(Function(x) x.EventArgs.NewItems.Cast(Of T))
    End Function

    ''' <summary>
    ''' When an item is Removed from the <see cref="IObservableCollection(Of T)"/>.
    ''' </summary>
    ''' <typeparam name="T">Type of objects in the observable collection</typeparam>
    ''' <param name="source">The observable collection to observe.</param>
    ''' <returns>An observable on the items removed from the collection.</returns>
    ''' <remarks>Based from http://reactivex.io/documentation/examples.html</remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function WhenItemRemoved(Of T)(ByVal source As DynamicData.Binding.IObservableCollection(Of T)) As IObservable(Of T)
        ' Reset is excluded, so a Clear on an ObservableCollection reports none of the cleared
        ' items, because it raises a reset without OldItems. A Replace reports the replaced item
        ' here and the new one through WhenItemAdded. Testing Action first means OldItems, which
        ' is Nothing for a reset, is never read.
        Return source.WhenCollectionChanged().Where(Function(x) (x.EventArgs.Action = NotifyCollectionChangedAction.Remove OrElse x.EventArgs.Action = NotifyCollectionChangedAction.Replace) AndAlso x.EventArgs.OldItems.Count >= 1) _
                                               .SelectMany(Function(x) x.EventArgs.OldItems.Cast(Of T))

    End Function

    ''' <summary>
    ''' When the <see cref="IObservableCollection(Of T)"/> is reset.
    ''' </summary>
    ''' <typeparam name="T">Type of objects in the observable collection</typeparam>
    ''' <param name="source">The observable collection to observe.</param>
    ''' <returns>An observable triggered when the collection is reset.</returns>
    ''' <remarks>Based from http://reactivex.io/documentation/examples.html</remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function WhenReset(Of T)(ByVal source As DynamicData.Binding.IObservableCollection(Of T)) As IObservable(Of Unit)
        Return source.WhenCollectionChanged().Where(Function(x) x.EventArgs.Action = NotifyCollectionChangedAction.Reset).ToUnit()
    End Function

    ''' <summary>
    ''' Changes to the observable collection.
    ''' </summary>
    ''' <typeparam name="T">Type of objects in the observable collection</typeparam>
    ''' <param name="source">The observable collection to observe.</param>
    ''' <remarks>Based from http://reactivex.io/documentation/examples.html</remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function WhenItemAddedOrReset(Of T)(ByVal source As DynamicData.Binding.IObservableCollection(Of T)) As IObservable(Of T)
        ' On a reset the collection is read at that moment and every item then in it is emitted.
        ' After a Clear nothing comes out; after a reset from a suspended batch, all items are
        ' emitted again, old and new.
        Return WhenItemAdded(source).Merge(WhenReset(source).SelectMany(Function(__) source))
    End Function

#End Region

#Region " ITEM PROPERTY CHANGED "

    ''' <summary>
    ''' Helper observable to watch for PropertyChanged in collection items.
    ''' </summary>
    ''' <typeparam name="T">Type of objects in the observable collection</typeparam>
    ''' <param name="source">Observable collection.</param>
    ''' <returns>The items.</returns>
    ''' <remarks>Based from http://reactivex.io/documentation/examples.html</remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function WhenItemPropertyChanged(Of T As INotifyPropertyChanged)(ByVal source As DynamicData.Binding.IObservableCollection(Of T), ByVal ParamArray propertyExpression As Expression(Of Func(Of T, Object))()) As IObservable(Of T)
        ' Each collection change rebuilds the item subscriptions from the current items. Switch
        ' drops the old ones, and each emission is the item whose property changed.
        Return WhenCollectionChanged(source, True).Select(Function(__) (From x As T In source Select x.WhenAnyPropertyChanged(propertyExpression).Select(Function(___) x)).Merge()) _
                                           .Switch()
    End Function

    ''' <summary>
    ''' Helper observable to watch for PropertyChanged in collection items.
    ''' </summary>
    ''' <typeparam name="T">Type of objects in the observable collection</typeparam>
    ''' <param name="source">Observable collection.</param>
    ''' <returns>The items.</returns>
    ''' <remarks>Based from http://reactivex.io/documentation/examples.html</remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function WhenItemPropertyChanged(Of T As INotifyPropertyChanged)(ByVal source As IObservable(Of IEnumerable(Of T)), ByVal ParamArray propertyExpression As Expression(Of Func(Of T, Object))()) As IObservable(Of IEnumerable(Of T))
        ' Each new enumerable replaces the subscriptions on the previous one, and every emission
        ' is that whole enumerable. A Nothing value throws when enumerated; WatchCollection maps
        ' Nothing to an empty sequence through EnsureCollection before calling this.
        Return source.Select(Function(x) (From item As T In x _
                                          Select item.WhenAnyPropertyChanged(propertyExpression).Select(Function(___) x)).Merge()).Switch()
    End Function

    ''' <summary>
    ''' Gets the observable collection changed event args.
    ''' </summary>
    Private Function GetCollectionChangedObservable(Of T)(ByVal source As DynamicData.Binding.IObservableCollection(Of T)) As IObservable(Of EventPattern(Of NotifyCollectionChangedEventArgs))
        ' Every subscription attaches its own handler to the collection and removes it on
        ' disposal.
        Return Observable.FromEventPattern(Of NotifyCollectionChangedEventHandler, NotifyCollectionChangedEventArgs)(Sub(h) AddHandler DirectCast(source, INotifyCollectionChanged).CollectionChanged, h, Sub(h) RemoveHandler DirectCast(source, INotifyCollectionChanged).CollectionChanged, h)
    End Function

#End Region

    ''' <summary>
    ''' Starts the <see cref="IObservable(Of NotifyCollectionChangedEventArgs)"/> with a reset event.
    ''' </summary>
    ''' <param name="obs">The observable to trigger with the reset event.</param>
    ''' <returns>The observable starting with the reset event.</returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function StartWithReset(ByVal obs As IObservable(Of NotifyCollectionChangedEventArgs)) As IObservable(Of NotifyCollectionChangedEventArgs)
        Return obs.StartWith(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Function

    ''' <summary>
    ''' When the command has completed for every item in the <see cref="IEnumerable(Of T)"/> or in the <see cref="INotifyCollectionChanged"/>collection.
    ''' </summary>
    ''' <param name="collection">The collection</param>
    ''' <param name="commandSelector">Returns the command of each item in the collection.</param>
    ''' <returns>An observable that triggers when the command has completed for every item in the collection.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function WhenCollectionItemCommandCompleted(Of T)(ByVal collection As IEnumerable(Of T), ByVal commandSelector As Func(Of T, IObservableCommand)) As IObservable(Of T)
        'INIT AND MERGING
        Dim itemsObs As IObservable(Of IEnumerable(Of T)) = Observable.Return(collection)

        'UPDATE WHENEVER THE COLLECTION BECOMES OBSERVABLE 
        If TypeOf (collection) Is INotifyCollectionChanged Then
            'INIT WITH THE CURRENT COLLECTION
            Dim obsCol As INotifyCollectionChanged = DirectCast(collection, INotifyCollectionChanged)
            Dim colObs As IObservable(Of IEnumerable(Of T)) = Observable.FromEventPattern(Of NotifyCollectionChangedEventHandler, NotifyCollectionChangedEventArgs) _
                                            (Sub(h) AddHandler obsCol.CollectionChanged, h,
                                             Sub(h) RemoveHandler obsCol.CollectionChanged, h) _
                                             .Select(Function(x) collection)

            'MERGE EVERYTHING
            itemsObs = itemsObs.Merge(colObs)
        End If

        ' Observable.Return supplies the collection as it is at subscription, and each change
        ' emits it again. Every emission rebuilds the per-item subscriptions, calling
        ' commandSelector again for each item, and Switch drops the previous ones. Items whose
        ' selector returns Nothing are left out. Each value is the item whose command completed.
        Return itemsObs.Select(Function(x) (From item In x _
                                Let _obs As IObservable(Of T) = commandSelector.Invoke(item)?.WhenCompleted().Select(Function(__) item) _
                                Where _obs IsNot Nothing _
                                Select _obs).Merge()) _
                       .Switch()
    End Function

    ''' <summary>
    ''' Updates whenever the collection value is set, and whenever its collection updates.
    ''' Does not update when the item's property we are watching for updates (Use <see cref="WhenItemPropertyChanged"/> for this).
    ''' </summary>
    ''' <param name="source">Source to monitor.</param>
    ''' <param name="propertyExpression">Property expression to monitor.</param>
    ''' <returns>An Observable that triggers whenever the collection or its item updates.</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Function WhenCollectionSetOrChanged(Of TSource As INotifyPropertyChanged, TValue As INotifyCollectionChanged)(ByVal source As TSource, ByVal propertyExpression As Expression(Of Func(Of TSource, TValue))) As IObservable(Of EventNotification(Of TValue, NotifyCollectionChangedEventArgs))
        ' A Nothing property value maps to an empty stream, and Switch then drops the subscription
        ' on the previous collection. A new collection starts with a reset, so subscribers get a
        ' value as soon as it is set.
        Return source.WhenPropertyValueChanged(propertyExpression) _
            .Select(Function(x) If(x Is Nothing,
                                   Observable.Empty(Of EventNotification(Of TValue, NotifyCollectionChangedEventArgs))(),
                                   x.WhenCollectionChanged(True))) _
            .Switch()
    End Function

    ''' <summary>
    ''' Updates the property whenever the collection value is set, and whenever its collection updates.
    ''' </summary>
    ''' <param name="source">Source to monitor.</param>
    ''' <param name="propertyExpression">Property expression to monitor.</param>
    ''' <returns>An Observable that triggers whenever the property is set or its collection updates.</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Function WhenCollectionItemNavigated(Of TSource As INotifyPropertyChanged, TValue As IEnumerable(Of INavigate))(ByVal source As TSource, ByVal propertyExpression As Expression(Of Func(Of TSource, TValue))) As IObservable(Of NavigationRequest)
        ' The test is on the declared type TValue, not on the runtime value. A property typed as
        ' plain IEnumerable(Of INavigate) takes the second branch even when it holds an observable
        ' collection, and changes to that collection are then not followed.
        If GetType(INotifyCollectionChanged).GetTypeInfo.IsAssignableFrom(GetType(TValue).GetTypeInfo) Then
            ' The first Switch follows the property value and its collection changes. The second
            ' rebuilds the navigation subscriptions from the current items each time and drops the
            ' previous ones.
            Return source.WhenPropertyValueChanged(propertyExpression) _
                .Select(Function(x) If(x Is Nothing, Observable.Empty(Of TValue), DirectCast(x, INotifyCollectionChanged).WhenCollectionChanged(True).Select(Function(__) x))) _
                .Switch() _
                .Select(Function(x) x.Select(Function(y) y.WhenNavigateRequested).Merge()) _
                .Switch()
        Else
            ' Only new property values rebuild the subscriptions here; the item set is whatever
            ' the value holds when it is enumerated.
            Return source.WhenPropertyValueChanged(propertyExpression) _
                .Select(Function(x) If(x IsNot Nothing, x.Select(Function(y) y.WhenNavigateRequested).Merge(), Observable.Empty(Of NavigationRequest))) _
                .Switch()
        End If
    End Function

    ''' <summary>
    ''' Updates whenever the <see cref="ObservableCollection(Of T)"/> is empty.
    ''' </summary>
    ''' <typeparam name="T">Type of objects in the observable collection</typeparam>
    ''' <param name="collection">The observable collection.</param>
    ''' <returns>An observable triggered with the current state of the collection (empty or not).</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function WhenCollectionEmpty(Of T)(ByVal collection As ObservableCollection(Of T)) As IObservable(Of Boolean)
        ' Starting with a reset makes the current state come out at subscription. The count is
        ' read at each change and emitted even when the result is unchanged, so two adds to a list
        ' holding one item emit False twice.
        Return collection.WhenCollectionChanged(True) _
                         .Select(Function(x) collection.Count = 0)
    End Function

    ''' <summary>
    ''' Updates whenever the <see cref="ObservableCollection(Of T)"/> is not empty.
    ''' </summary>
    ''' <typeparam name="T">Type of objects in the observable collection</typeparam>
    ''' <param name="collection">The observable collection.</param>
    ''' <returns>An observable triggered with the current state of the collection (empty or not).</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function WhenCollectionNotEmpty(Of T)(ByVal collection As ObservableCollection(Of T)) As IObservable(Of Boolean)
        Return collection.WhenCollectionChanged(True) _
                         .Select(Function(x) collection.Count <> 0)
    End Function

    ''' <summary>
    ''' Updates whenever the <see cref="ObservableCollection(Of T)"/> only contains one item.
    ''' </summary>
    ''' <typeparam name="T">Type of objects in the observable collection</typeparam>
    ''' <param name="collection">The observable collection.</param>
    ''' <returns>An observable triggered with the current state of the collection.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function WhenCollectionHasSingle(Of T)(ByVal collection As ObservableCollection(Of T)) As IObservable(Of Boolean)
        Return collection.WhenCollectionChanged(True) _
                         .Select(Function(x) collection.Count = 1)
    End Function

    ''' <summary>
    ''' Updates whenever the <see cref="ObservableCollection(Of T)"/> has more than one item.
    ''' </summary>
    ''' <typeparam name="T">Type of objects in the observable collection</typeparam>
    ''' <param name="collection">The observable collection.</param>
    ''' <returns>An observable triggered with the current state of the collection.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function WhenCollectionHasMultiple(Of T)(ByVal collection As ObservableCollection(Of T)) As IObservable(Of Boolean)
        Return collection.WhenCollectionChanged(True) _
                         .Select(Function(x) collection.Count >= 2)
    End Function

    ''' <summary>
    ''' Updates whenever the <see cref="IObservableCollection(Of T)"/> is empty.
    ''' </summary>
    ''' <typeparam name="T">Type of objects in the observable collection</typeparam>
    ''' <param name="collection">The observable collection.</param>
    ''' <returns>An observable triggered with the current state of the collection (empty or not).</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function WhenEmpty(Of T)(ByVal collection As DynamicData.Binding.IObservableCollection(Of T)) As IObservable(Of Boolean)
        ' Same rule as WhenCollectionEmpty: current state at subscription, then one value per
        ' change, even a repeated one.
        Return collection.WhenCollectionChanged(True) _
                         .Select(Function(x) collection.Count = 0)
    End Function

    ''' <summary>
    ''' Updates whenever the <see cref="IObservableCollection(Of T)"/> is not empty.
    ''' </summary>
    ''' <typeparam name="T">Type of objects in the observable collection</typeparam>
    ''' <param name="collection">The observable collection.</param>
    ''' <returns>An observable triggered with the current state of the collection (empty or not).</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function WhenNotEmpty(Of T)(ByVal collection As DynamicData.Binding.IObservableCollection(Of T)) As IObservable(Of Boolean)
        Return collection.WhenCollectionChanged(True) _
                         .Select(Function(x) collection.Count <> 0)
    End Function

    ''' <summary>
    ''' Updates whenever the <see cref="IObservableCollection(Of T)"/> only contains one item.
    ''' </summary>
    ''' <typeparam name="T">Type of objects in the observable collection</typeparam>
    ''' <param name="collection">The observable collection.</param>
    ''' <returns>An observable triggered with the current state of the collection.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function WhenHasSingleItem(Of T)(ByVal collection As DynamicData.Binding.IObservableCollection(Of T)) As IObservable(Of Boolean)
        Return collection.WhenCollectionChanged(True) _
                         .Select(Function(x) collection.Count = 1)
    End Function

    ''' <summary>
    ''' Updates whenever the <see cref="IObservableCollection(Of T)"/> has more than one item.
    ''' </summary>
    ''' <typeparam name="T">Type of objects in the observable collection</typeparam>
    ''' <param name="collection">The observable collection.</param>
    ''' <returns>An observable triggered with the current state of the collection.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function WhenHasMultipleItems(Of T)(ByVal collection As DynamicData.Binding.IObservableCollection(Of T)) As IObservable(Of Boolean)
        Return collection.WhenCollectionChanged(True) _
                         .Select(Function(x) collection.Count >= 2)
    End Function

    ''' <summary>
    ''' Monitors the navigation requests of the items in the collection.
    ''' The observable is updated whenever the collection is changed, when the collection raises <see cref="INotifyCollectionChanged.CollectionChanged"/>.
    ''' </summary>
    ''' <param name="collection">The collection to monitor.</param>
    ''' <returns>The navigation requests of the items.</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Function WhenCollectionItemNavigationRequested(Of T As INavigate)(ByVal collection As IEnumerable(Of T)) As IObservable(Of NavigationRequest)
        ' Unlike WhenCollectionItemNavigated, the check here is on the runtime object. Without
        ' change notification the item set is read once per subscription and never updated.
        If TypeOf (collection) Is INotifyCollectionChanged Then
            Return DirectCast(collection, INotifyCollectionChanged) _
                    .WhenCollectionChanged(True) _
                    .Select(Function(__) (From x As T In collection _
                                          Select x.WhenNavigateRequested).Merge()) _
                    .Switch()
        Else
            Return (From x As T In collection _
                    Select x.WhenNavigateRequested).Merge()
        End If
    End Function

    ''' <summary>
    ''' Updates whenever the collection of items is updated or when an items raises the CollectionChanged notification.
    ''' </summary>
    ''' <typeparam name="T">Type of items in the nested collection.</typeparam>
    ''' <param name="source">Source to monitor.</param>
    ''' <returns>An Observable that triggers whenever the collection or one of its nested collection is updated.</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Function WhenPropertyCollectionChanged(Of T)(ByVal source As IObservable(Of IEnumerable(Of T))) As IObservable(Of IEnumerable(Of T))
        ' Nothing, or an enumerable without change notification, maps to an empty stream, so only
        ' the latest observable collection is followed.
        Dim obs = source.Select(Function(x) If(TypeOf (x) Is INotifyCollectionChanged,
                                               DirectCast(x, INotifyCollectionChanged).WhenCollectionChanged().Select(Function(__) x),
                                               Observable.Empty(Of IEnumerable(Of T))())).Switch()

        ' Values from source pass through unchanged, Nothing included, and source is subscribed
        ' twice, once here and once through obs.
        Return source.Merge(obs)
    End Function

    ''' <summary>
    ''' Replaces the <c>Nothing</c> values of the observable by an empty <see cref="IEnumerable(Of T)"/>.
    ''' </summary>
    <Runtime.CompilerServices.Extension()> _
    Public Function EnsureCollection(Of T)(ByVal source As IObservable(Of IEnumerable(Of T))) As IObservable(Of IEnumerable(Of T))
        Return source.Select(Function(x) If(x Is Nothing, Enumerable.Empty(Of T), x))
    End Function

    ''' <summary>
    ''' Watches any changes to a collection, the collection own changes and its item property changes.
    ''' </summary>
    ''' <param name="source">The collection source to watch.</param>
    ''' <returns>Any item added or removed from the collection, whose PropertyChanged is raised or the collection itself is set or updated.</returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function WatchCollection(Of T As INotifyPropertyChanged)(ByVal source As IObservable(Of IEnumerable(Of T)), ByVal ParamArray propertyExpression As Expression(Of Func(Of T, Object))()) As IObservable(Of IEnumerable(Of T))
        ' EnsureCollection maps Nothing to an empty sequence before WhenItemPropertyChanged
        ' enumerates it. The Merge below subscribes propertyObs twice, which subscribes source
        ' four times.
        Dim propertyObs As IObservable(Of IEnumerable(Of T)) = source.WhenPropertyCollectionChanged.EnsureCollection

        Return propertyObs.Merge(propertyObs.WhenItemPropertyChanged(propertyExpression))
    End Function

    ''' <summary>
    ''' Watches the collection changes or when an item has its propery value changed.
    ''' </summary>
    ''' <param name="collection">Collection to watch.</param>
    ''' <param name="propertyExpression">Property to watch.</param>
    ''' <returns>Watches the collection changes or when an item has its propery value changed.</returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function WatchCollection(Of TSource As INotifyPropertyChanged, TValue)(ByVal collection As IEnumerable(Of TSource), ByVal propertyExpression As Expression(Of Func(Of TSource, TValue))) As IObservable(Of IEnumerable(Of TSource))
        ' WhenValueChanged with False emits only later changes, not each item's current value. For
        ' a collection without change notification the item set is read at subscription and stays
        ' fixed.
        Dim obsSource = (From item In collection Select item.WhenValueChanged(propertyExpression, False)).Merge().ToUnit

        If TypeOf (collection) Is INotifyCollectionChanged Then
            Dim col As INotifyCollectionChanged = DirectCast(collection, INotifyCollectionChanged)
            ' Both streams start with a reset: one builds the item subscriptions at once, the
            ' other makes the collection come out at subscription. Each change rebuilds the item
            ' subscriptions, and Switch drops the old ones.
            obsSource = col.WhenCollectionChanged(True) _
                           .Select(Function(__) (From x In collection _
                                                 Select x.WhenValueChanged(propertyExpression, False)).Merge().ToUnit) _
                           .Switch() _
                           .Merge(col.WhenCollectionChanged(True).ToUnit)
        End If

        ' Every value is the same collection instance, not the item that changed.
        Return obsSource.Select(Function(__) collection)
    End Function

    ''' <summary>
    ''' Updates whenever the <paramref name="source"/> enumerable is non-<c>Nothing</c> and when the
    ''' <paramref name="source"></paramref>'s collection is changed.
    ''' </summary>
    ''' <typeparam name="T">Type of items in the collection to watch.</typeparam>
    ''' <param name="source">The enumerable item to monitor.</param>
    ''' <returns>An Observable that triggers whenever the collection item is updated, and
    ''' when the collection item raises <see cref="INotifyCollectionChanged.CollectionChanged"/>.</returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function WhenEnumerableUpdated(Of T)(ByVal source As IObservable(Of IEnumerable(Of T))) As IObservable(Of IEnumerable(Of T))
        ' Only the direct path replaces Nothing with an empty sequence. The change path never
        ' emits Nothing, since TypeOf is False for Nothing.
        Dim sourceWithNothingReplacedByEmptyEnumerable As IObservable(Of IEnumerable(Of T)) = source.Select(Function(x) If(x Is Nothing, System.Linq.Enumerable.Empty(Of T), x))

        Dim collectionUpdate = source.Select(Function(x) If(TypeOf (x) Is INotifyCollectionChanged,
                                                            DirectCast(x, INotifyCollectionChanged).WhenCollectionChanged().Select(Function(__) x),
                                                            Observable.Empty(Of IEnumerable(Of T))())).Switch()

        Return sourceWithNothingReplacedByEmptyEnumerable.Merge(collectionUpdate)
    End Function

    ''' <summary>
    ''' Watches the collection for INotifier.Notification changes.
    ''' </summary>
    ''' <param name="source">The collection to watch.</param>
    ''' <returns>The collected notifications.</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Function WhenItemNotificationChanged(Of T As {INotifier, INotifyPropertyChanged})(ByVal source As IEnumerable(Of T)) As IObservable(Of NotificationMessage)
        ' The False argument skips each item's current notification, so only later changes come
        ' out. Without change notification the collection is read once per subscription.
        If TypeOf (source) Is INotifyCollectionChanged Then
            Return DirectCast(source, INotifyCollectionChanged) _
                    .WhenCollectionChanged(True) _
                    .Select(Function(__) (From item In source Select item.WhenValueChanged(Function(y) y.Notification, False)).Merge()) _
                    .Switch()
        Else
            Return (From item In source Select item.WhenValueChanged(Function(y) y.Notification, False)).Merge()
        End If

    End Function

    ''' <summary>
    ''' Converts the <see cref="IEnumerable(Of T)"/> object into an <see cref="IObservable(Of EventNotification(Of INotifyCollectionChanged, NotifyCollectionChangedEventArgs))"/> that returns
    ''' changes to the collection.
    ''' The observable returns nothing if the <see cref="IEnumerable(Of T)"/> is not of type <see cref="INotifyCollectionChanged"/>.
    ''' </summary>
    ''' <param name="items">The <see cref="IEnumerable(Of T)"/> object to convert to an observable of <see cref="NotifyCollectionChangedEventArgs"/></param>
    ''' <returns>The observable triggered when the <see cref="IEnumerable(Of T)"/> is of type <see cref="INotifyCollectionChanged"/>.</returns>
    <Runtime.CompilerServices.Extension> _
    Public Function WhenEnumerableCollectionChanged(Of T)(items As IEnumerable(Of T)) As IObservable(Of EventNotification(Of INotifyCollectionChanged, NotifyCollectionChangedEventArgs))
        If TypeOf items Is System.Collections.Specialized.INotifyCollectionChanged Then
            Return (CType(items, System.Collections.Specialized.INotifyCollectionChanged)).WhenCollectionChanged()
        Else
            ' Without change notification the result completes at once with no values.
            Return Observable.Empty(Of EventNotification(Of INotifyCollectionChanged, NotifyCollectionChangedEventArgs))()
        End If
    End Function

#End Region

End Module
End Namespace
