Imports System

Namespace MVVM

    ''' <summary>
    ''' LoadPageCommand brings pages into Items; SelectedItems is a separate collection that callers
    ''' keep in step themselves.
    ''' </summary>
    Public Interface IPaginationManager(Of T)
        Inherits IHasParentPage,
                 IDisposable

        ReadOnly Property LoadPageCommand As MVVM.IObservableCommand


        ''' <summary>
        ''' items from target pages
        ''' </summary>
        ReadOnly Property Items As DynamicData.Binding.IObservableCollection(Of T)

        ''' <summary>
        ''' all selected items
        ''' </summary>
        ReadOnly Property SelectedItems As DynamicData.Binding.IObservableCollection(Of T)

    End Interface

End Namespace
