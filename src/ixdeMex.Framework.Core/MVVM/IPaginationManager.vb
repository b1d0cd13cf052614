' Paged item loading attached to a parent page: commands load pages and search, and observable
' collections hold the loaded and the selected items.
Imports System

Namespace MVVM

    ''' <summary>
    ''' The untyped base only ties the manager to a parent page and to disposal, so holders can
    ''' dispose it without knowing T.
    ''' </summary>
    Public Interface IPaginationManager
        Inherits IHasParentPage,
                 IDisposable

    End Interface

    ''' <summary>
    ''' Items and SelectedItems are both observable collections of T, so bound views can follow
    ''' their changes.
    ''' </summary>
    Public Interface IPaginationManager(Of T)
        Inherits IPaginationManager

        ReadOnly Property LoadPageCommand As MVVM.IObservableCommand


        ''' <summary>
        ''' items from target pages
        ''' </summary>
        ReadOnly Property Items As DynamicData.Binding.IObservableCollection(Of T)

        ''' <summary>
        ''' all selected items
        ''' </summary>
        ReadOnly Property SelectedItems As DynamicData.Binding.IObservableCollection(Of T)

        ReadOnly Property Pagination As PaginationViewModel

        ReadOnly Property SearchCommand As MVVM.IObservableCommand

        Sub Clear()

    End Interface

End Namespace
