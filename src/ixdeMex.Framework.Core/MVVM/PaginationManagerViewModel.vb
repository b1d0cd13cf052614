' Base for paged item lists, where subclasses supply the actual loading of a page. A search resets
' the page number to 1 and then loads, while LoadPageCommand loads whatever page Pagination
' currently holds. Every load first clears the shared subscription and then hands it to the
' subclass. The item and selection collections are exposed to the interface through explicit
' implementations.
Imports System.Threading.Tasks
Imports DynamicData.Binding
Imports ixdeMex.Framework.Core.Navigation
Imports ixdeMex.Framework.Core.Validation

Namespace MVVM
    Public MustInherit Class PaginationManagerViewModel(Of T)
        Inherits DisposableViewModel
        Implements IPaginationManager(Of T)

        Public Property Parent As IPage Implements IPaginationManager.Parent
            Get
                Return _Parent
            End Get
            Set(value As IPage)
                SetValue(_Parent, value)
            End Set
        End Property
        Private _Parent As IPage

        Public ReadOnly Property Pagination As PaginationViewModel Implements IPaginationManager(Of T).Pagination
            Get
                Return _Pagination
            End Get
        End Property
        Private ReadOnly _Pagination As New PaginationViewModel

        Public ReadOnly Property SearchCommand As IObservableCommand Implements IPaginationManager(Of T).SearchCommand
            Get
                Return _SearchCommand
            End Get
        End Property
        Private ReadOnly _SearchCommand As IObservableCommand = ExecuteCommand(AddressOf SearchAsync)
        Private Async Function SearchAsync() As Task
            ' Resets to the first page so that new search criteria are not applied to a stale page
            ' number.
            Pagination.CurrentPage = 1
            Await LoadPageAsync()
        End Function

        Public ReadOnly Property LoadPageCommand As IObservableCommand Implements IPaginationManager(Of T).LoadPageCommand
            Get
                Return _LoadPageCommand
            End Get
        End Property
        ''' <summary>
        ''' Loads cannot overlap one another, and they are disabled while a search is executing,
        ''' since a search performs its own load.
        ''' </summary>
        Private ReadOnly _LoadPageCommand As IObservableCommand = ExecuteCommand(AddressOf LoadPageAsync).
                                                                                WithSingleExecution().
                                                                                WithCanExecute(Function() Not SearchCommand.IsExecuting)

        Private ReadOnly _ItemsSubscription As New SharedSubscription(Of T)

        Private Async Function LoadPageAsync() As Task
            ' Clears the previous page's subscription before the subclass refills it.
            _ItemsSubscription.Clear()
            Await LoadPageOverrideAsync(_ItemsSubscription)
        End Function
        Protected MustOverride Function LoadPageOverrideAsync(subscription As SharedSubscription(Of T)) As Task


        ''' <summary>
        ''' Clears the shared subscription without touching the current page number.
        ''' </summary>
        Public Sub Clear() Implements IPaginationManager(Of T).Clear
            _ItemsSubscription.Clear()
        End Sub

        Public ReadOnly Property Items As New ObservableCollectionExtended(Of T)
        Public ReadOnly Property SelectedItems As New ObservableCollectionExtended(Of T)

        Private ReadOnly Property IPaginationManagerGeneric_Items As IObservableCollection(Of T) Implements IPaginationManager(Of T).Items
            Get
                Return Items
            End Get
        End Property

        Private ReadOnly Property IPaginationManagerGeneric_SelectedItems As IObservableCollection(Of T) Implements IPaginationManager(Of T).SelectedItems
            Get
                Return SelectedItems
            End Get
        End Property
    End Class
End Namespace
