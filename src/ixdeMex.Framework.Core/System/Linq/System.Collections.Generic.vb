' LINQ-style extension methods over sequences and lists. Counting, averaging, shuffling and the
' ForEach overloads run as soon as they are called. The prepend, append, side-effect and indexing
' helpers are iterators that do nothing until enumerated. The ForEach overloads return their input
' so calls can be chained, and shuffling draws from one Random instance held by the module.
Imports ixdeMex.Framework.Core
Namespace Global.System.Linq
Public Module LinqExtensions

#Region " Random "

    ''' <summary>
    ''' One instance is shared by every Shuffle call, so repeated calls draw successive values from
    ''' a single seed instead of reseeding.
    ''' </summary>
    Private _Random As New Random

#End Region


    ''' <summary>
    ''' Collections that implement ICollection answer from their Count property without being
    ''' enumerated. Any other sequence is walked once in full, so a lazy source runs whatever work
    ''' it does per item.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function Count(source As IEnumerable) As Integer
        If TypeOf source Is ICollection Then
            Return DirectCast(source, ICollection).Count
        End If

        Dim ItemCount = 0
        For Each item In source
            ItemCount += 1
        Next

        Return ItemCount

    End Function

    ''' <summary>
    ''' Iterates over the enumeration of items invoking each item.
    ''' </summary>
    ''' <typeparam name="T">The type of item within the enumeration.</typeparam>
    ''' <param name="enumeration">The enumeration.</param>
    ''' <param name="action">The action invoked upon each item in the enumeration.</param>
    ''' <returns>The enumeration.</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ForEach(Of T)(enumeration As IEnumerable(Of T),
                                  action As Action(Of T)) As IEnumerable(Of T)

        ' Runs eagerly, and because the same enumeration is returned, a deferred source is
        ' enumerated again by whatever consumes the result.
        For Each item In enumeration
            action(item)
        Next
        Return enumeration

    End Function

    ''' <summary>
    ''' Iterates over the enumeration of items invoking each item with an index.
    ''' </summary>
    ''' <typeparam name="T">The type of item within the enumeration.</typeparam>
    ''' <param name="enumeration">The enumeration.</param>
    ''' <param name="action">The action invoked upon each item in the enumeration.</param>
    ''' <returns>The enumeration.</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ForEach(Of T)(enumeration As IEnumerable(Of T),
                                  action As Action(Of T, Integer)) As IEnumerable(Of T)

        ' The index is zero-based and counts items in enumeration order.
        Dim Index = 0
        For Each item In enumeration
            action(item, Index)
            Index += 1
        Next
        Return enumeration

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function AverageOrDefault(Of T)(items As IEnumerable(Of T),
                                           selector As Func(Of T, Single)) As Single?
        ' NaN results of the selector are dropped before averaging, so 1, NaN, 3 averages to 2.
        Dim ItemList As List(Of Single) = (From item In items.Select(selector) Where Not Single.IsNaN(item)).ToList
        ' An empty or all-NaN input yields 0 rather than Nothing.
        Return If(ItemList.Count > 0,
                  ItemList.Average,
                  0F)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Shuffle(Of T)(source As IList(Of T)) As IList(Of T)
        ' This is a Fisher-Yates shuffle on a copy, leaving the source untouched. Working from the
        ' last slot down, each slot swaps with a random index from 0 up to itself, so for three
        ' items slot 2 picks from 0..2 and slot 1 from 0..1.
        Dim RList = source.ToList
        Dim Length = RList.Count
        Do While Length > 1
            Length -= 1
            Dim K = _Random.Next(Length + 1)
            Dim Temp = RList.Item(K)
            RList.Item(K) = RList.Item(Length)
            RList.Item(Length) = Temp
        Loop
        Return RList
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Iterator Function StartWith(Of T)(enumeration As IEnumerable(Of T), value As T) As IEnumerable(Of T)
        ' Being deferred, value is yielded only once enumeration begins, and the source is not
        ' touched until the second item is requested.
        Yield value
        For Each i As T In enumeration
            Yield i
        Next
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Iterator Function EndWith(Of T)(enumeration As IEnumerable(Of T), value As T) As IEnumerable(Of T)
        For Each i As T In enumeration
            Yield i
        Next
        ' value is yielded only after the source is exhausted, so an endless source never reaches
        ' it.
        Yield value
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Iterator Function [Do](Of T)(enumeration As IEnumerable(Of T),
                                        action As Action(Of T)) As IEnumerable(Of T)
        For Each i As T In enumeration
            ' The action runs for each item just before it reaches the consumer, and it runs again
            ' on every re-enumeration.
            action(i)
            Yield i
        Next
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Iterator Function AsIndexed(Of T)(enumeration As IEnumerable(Of T)) As IEnumerable(Of ixdeMex.Framework.Core.Data.IndexedItem(Of T))
        ' Indexes start at 0 and restart with each new enumeration.
        Dim NextIndex = 0
        For Each i As T In enumeration
            Yield New ixdeMex.Framework.Core.Data.IndexedItem(Of T)(i, NextIndex)
            NextIndex += 1
        Next
    End Function

End Module
End Namespace
