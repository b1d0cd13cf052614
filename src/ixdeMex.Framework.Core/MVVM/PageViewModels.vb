' Provides page view model bases for validation and paged loading. ValidatablePageViewModel
' answers INotifyDataErrorInfo from a lazily built ErrorManager and builds its validator through
' an overridable CreateValidator. PaginationManagerViewModel holds the item and selection
' collections and hands the loading of a page to a subclass. It passes the subclass a
' CompositeDisposable that is emptied before each load, so only the latest page's subscriptions
' stay alive.
Imports System.ComponentModel
Imports System.Reactive.Disposables
Imports System.Reactive.Subjects
Imports ixdeMex.Framework.Core.Data
Imports ixdeMex.Framework.Core.Navigation
Imports ixdeMex.Framework.Core.Validation
Imports DynamicData.Aggregation
Imports DynamicData.Binding

Namespace MVVM
Public Class ValidatablePageViewModel
    Inherits PageViewModel
    Implements IValidate

    Public Sub New()
        MyBase.New(Nothing)
    End Sub

    Public Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs) Implements INotifyDataErrorInfo.ErrorsChanged
    Public Function GetErrors(propertyName As String) As IEnumerable Implements INotifyDataErrorInfo.GetErrors
        Return ErrorManager.GetErrors(propertyName)
    End Function
    Public ReadOnly Property HasErrors As Boolean Implements INotifyDataErrorInfo.HasErrors
        Get
            Return ErrorManager.HasErrors
        End Get
    End Property

    Public ReadOnly Property ErrorManager As IErrorManager Implements IValidate.ErrorManager
        Get
            If _errorManager Is Nothing Then
                ' The callback turns each property name reported by the manager into an
                ' ErrorsChanged event raised from this page.
                _errorManager = New ErrorManager(
                    Sub(x) RaiseEvent ErrorsChanged(Me, New DataErrorsChangedEventArgs(x))
                )
            End If
            Return _errorManager
        End Get
    End Property

    Public ReadOnly Property Validator As IValidator Implements IValidate.Validator
        Get
            If _validator Is Nothing Then
                _validator = CreateValidator()
            End If
            Return _validator
        End Get
    End Property

    ''' <summary>
    ''' Override this to supply a different validator; it runs once, on the first read of Validator.
    ''' </summary>
    Protected Overridable Function CreateValidator() As IValidator
        Return New Validator
    End Function

    Private _ErrorManager As IErrorManager
    Private _Validator As IValidator
End Class


Public MustInherit Class PaginationManagerViewModel(Of T)
    Inherits DisposableViewModel
    Implements IPaginationManager(Of T)

    Public Property Parent As IPage Implements IHasParentPage.Parent
        Get
            Return _Parent
        End Get
        Set(value As IPage)
            Me.SetValue(_Parent, value, Nothing, "Parent", False)
        End Set
    End Property
    Public ReadOnly Property Pagination As PaginationViewModel
    Public ReadOnly Property SearchCommand As IObservableCommand
    Public ReadOnly Property LoadPageCommand As IObservableCommand Implements IPaginationManager(Of T).LoadPageCommand
    Public ReadOnly Property Items As New ObservableCollectionExtended(Of T)
    Public ReadOnly Property SelectedItems As New ObservableCollectionExtended(Of T)

    ''' <summary>
    ''' These explicit interface members return the same instances as the public Items and
    ''' SelectedItems, so both views share one collection each.
    ''' </summary>
    Private ReadOnly Property Items_ As IObservableCollection(Of T) Implements IPaginationManager(Of T).Items
        Get
            Return Items
        End Get
    End Property
    Private ReadOnly Property SelectedItems_ As IObservableCollection(Of T) Implements IPaginationManager(Of T).SelectedItems
        Get
            Return SelectedItems
        End Get
    End Property

    Private Async Function SearchAsync() As Task
        ' A new search restarts at page 1 before it loads.
        Pagination.CurrentPage = 1
        Await LoadPageAsync()
    End Function
    Private Async Function LoadPageAsync() As Task
        ' Clear disposes the previous page's subscriptions and empties the composite while leaving
        ' it usable, so the override can add new ones to it.
        _ItemsSubscription.Clear()
        Await LoadPageOverrideAsync(_ItemsSubscription)
    End Function

    ''' <summary>
    ''' Implementations add any subscriptions they create to the passed composite, so the next load
    ''' or Clear disposes them.
    ''' </summary>
    Protected MustOverride Function LoadPageOverrideAsync(subscriptions As CompositeDisposable) As Task
    Public Sub Clear()
        ' Stops the current page's subscriptions and leaves Items and SelectedItems as they are.
        _ItemsSubscription.Clear()
    End Sub

    Private _Parent As IPage
    Private ReadOnly _ItemsSubscription As New CompositeDisposable

End Class
End Namespace
