Imports System.Reactive
Imports System.Reactive.Linq
Imports System.Reactive.Threading.Tasks
Imports System.Reactive.Disposables
Imports DynamicData
Imports DynamicData.Binding
Imports ixdeMex.Framework.Core.Collections
Imports Xunit

Public Class ReactiveTests

    ''' <summary>
    ''' A plain item with no change notification, keyed by Id in the caches.
    ''' </summary>
    Private Class Item
        Public Property Id As Integer
        Public Property Name As String
    End Class

    ''' <summary>
    ''' Holds a bound item list and a Selected property that raises change notification through
    ''' SetValue.
    ''' </summary>
    Private Class Owner
        Inherits ixdeMex.Framework.Core.MVVM.NotificationObject

        Public ReadOnly Property Items As New ObservableCollectionExtended(Of Item)

        Private _Selected As Item
        Public Property Selected As Item
            Get
                Return _Selected
            End Get
            Set(value As Item)
                SetValue(_Selected, value)
            End Set
        End Property
    End Class

    <Fact>
    Public Sub DisposeWith_DisposesTheTargetWithTheComposite()
        Dim disposed = False
        Dim bag As New CompositeDisposable()
        ' DisposeWith adds the target to the composite and returns it, so the call can be chained.
        Dim target = Disposable.Create(Sub() disposed = True).DisposeWith(bag)

        Assert.NotNull(target)
        Assert.False(disposed)
        ' Disposing the composite disposes the target with it.
        bag.Dispose()
        Assert.True(disposed)
    End Sub

    <Fact>
    Public Sub WhenItemAddedAndRemoved_ReportTheItemsOfEachChange()
        Dim list As New ObservableCollectionExtended(Of String)()
        Dim added As New List(Of String)
        Dim removed As New List(Of String)
        list.WhenItemAdded().Subscribe(Sub(x) added.Add(x))
        list.WhenItemRemoved().Subscribe(Sub(x) removed.Add(x))

        list.Add("a")
        list.Add("b")
        list.Remove("a")
        ' Replacing by index is reported as one removal, "b", and one addition, "c".
        list(0) = "c"

        Assert.Equal({"a", "b", "c"}, added)
        Assert.Equal({"a", "b"}, removed)
    End Sub

    <Fact>
    Public Sub Bind_KeepsTheSelectedItemWhileItStaysAndDropsItOnceRemoved()
        Dim cache As New SourceCache(Of Item, Integer)(Function(x) x.Id)
        Dim owner As New Owner()
        Dim alpha As New Item With {.Id = 1, .Name = "alpha"}
        Dim beta As New Item With {.Id = 2, .Name = "beta"}
        ' The cache is sorted by name and bound into Items, with Selected named as the selection
        ' that Bind keeps in step with the list.
        cache.Connect().Sort(SortExpressionComparer(Of Item).Ascending(Function(x) x.Name)) _
             .Bind(owner.Items, owner, Function(x) x.Selected) _
             .Subscribe()

        ' Sorted by name, the list reads alpha, beta.
        cache.AddOrUpdate({beta, alpha})
        owner.Selected = beta
        ' The new item sorts to the front, and the selection must survive the reordering.
        cache.AddOrUpdate(New Item With {.Id = 3, .Name = "aaa"})

        Assert.Equal({"aaa", "alpha", "beta"}, owner.Items.Select(Function(x) x.Name))
        Assert.Same(beta, owner.Selected)

        ' Removing beta by its key 2 takes it out of Items, so the selection is cleared.
        cache.RemoveKey(2)
        Assert.Null(owner.Selected)
    End Sub

    <Fact>
    Public Async Function WhenLoaded_SignalsAfterTheFirstChangeSetOrAtOnceForAnEmptyCache() As Task
        Dim filled As New SourceCache(Of Item, Integer)(Function(x) x.Id)
        filled.AddOrUpdate(New Item With {.Id = 1, .Name = "alpha"})
        ' WhenLoaded hands back the loaded signal through this ByRef argument.
        Dim loaded As IObservable(Of Unit) = Nothing
        Dim bound As New ObservableCollectionExtended(Of Item)
        filled.Connect().Bind(bound).WhenLoaded(filled, loaded).Subscribe()
        ' By the time the signal arrives, the bound list already holds the cache's item.
        Await loaded.FirstAsync().ToTask()
        Assert.Single(bound)

        Dim empty As New SourceCache(Of Item, Integer)(Function(x) x.Id)
        Dim emptyLoaded As IObservable(Of Unit) = Nothing
        ' An empty cache has no changes to wait for, yet the signal must still come, or this await
        ' would never finish.
        empty.Connect().WhenLoaded(empty, emptyLoaded).Subscribe()
        Await emptyLoaded.FirstAsync().ToTask()
    End Function

    ''' <summary>
    ''' A notifying item whose Visible flag drives the filter below.
    ''' </summary>
    Private Class Flag
        Inherits ixdeMex.Framework.Core.MVVM.NotificationObject

        Public Property Name As String

        Private _Visible As Boolean
        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(value As Boolean)
                SetValue(_Visible, value)
            End Set
        End Property
    End Class

    <Fact>
    Public Sub DerivedCollection_LiveFilterStillFollowsTheSourceAfterAnItemIsLetIn()
        Dim a As New Flag With {.Name = "a", .Visible = True}
        Dim b As New Flag With {.Name = "b"}
        Dim c As New Flag With {.Name = "c", .Visible = True}
        Dim source As New BindableCollection(Of Flag)({a, b, c})

        ' The view keys items by name, shows only visible ones and re-checks the filter when
        ' Visible changes; b starts hidden, so the view begins as a, c.
        Using view As New DerivedCollection(Of Flag, String)(source, Function(x) x.Name, Function(x) x.Visible, {"Visible"})
            ' Letting b in makes the view read a, b, c.
            b.Visible = True
            Assert.Equal({"a", "b", "c"}, view)

            ' Hiding c after b was let in shows that the filter still tracks the source.
            c.Visible = False
            Assert.Equal({"a", "b"}, view)
        End Using
    End Sub

    <Fact>
    Public Async Function TakeFirstAndSample_PassesOnTheSourceCompletionAndError() As Task
        ' ToList emits only when the source completes, so getting the single value shows the
        ' completion was passed on, and the timeout stops the test hanging if it is not.
        Dim values = Await Observable.Return(1).TakeFirstAndSample(TimeSpan.FromMilliseconds(10)).ToList().Timeout(TimeSpan.FromSeconds(5))
        Assert.Equal({1}, values)

        Dim err As Exception = Nothing
        ' The error from the source reaches the onError handler during Subscribe.
        Observable.Throw(Of Integer)(New InvalidOperationException("lost")).TakeFirstAndSample(TimeSpan.FromSeconds(1)).Subscribe(Sub(x) Exit Sub, Sub(ex) err = ex)
        Assert.IsType(Of InvalidOperationException)(err)
    End Function

    <Fact>
    Public Sub SelectedItemsAdaptor_SelectionFollowsAReplacedItemAfterARangeAdd()
        Dim source As New SourceList(Of Item)
        Dim items As New ObservableCollectionExtended(Of Item)
        Dim selected As New ObservableCollectionExtended(Of Item)
        Dim alpha As New Item With {.Id = 1, .Name = "alpha"}
        Dim renamed As New Item With {.Id = 1, .Name = "renamed"}
        ' The adaptor keeps the items list and the selected list in step with the source list.
        source.Connect().Adapt(New SelectedItemsObservableCollectionAdaptor(Of Item)(items, selected)).Subscribe()

        source.AddRange({alpha, New Item With {.Id = 2, .Name = "beta"}})
        selected.Add(alpha)
        ' Alpha is replaced by an item with the same Id, and both lists must now hold the new
        ' instance.
        source.Replace(alpha, renamed)

        Assert.Same(renamed, items(0))
        Assert.Same(renamed, Assert.Single(selected))
    End Sub

End Class
