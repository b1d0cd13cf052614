Imports System
Imports System.ComponentModel
Imports ixdeMex.Framework.Core.Navigation
Imports ixdeMex.Framework.Core.Spatial

Namespace MVVM

    ''' <summary>
    ''' represents a set of methods needed to support history navigation
    ''' </summary>
    Public Interface IHistoryNavigation(Of T)
        Inherits IHistoryNavigation,
                 Navigation.INavigate,
                 ICompositeDisposable

        ''' <summary>
        ''' fires each time a navigation occured
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property WhenNavigated As IObservable(Of HistoryNavigationType)

        ''' <summary>
        ''' command used for navigating directly on history page
        ''' </summary>
        ReadOnly Property ViewHistoryCommand As MVVM.IObservableCommand


        ''' <summary>
        ''' gets or sets root item
        ''' </summary>
        Property Root As T

        ''' <summary>
        ''' gets current item
        ''' </summary>
        ReadOnly Property Current As T

        ''' <summary>
        ''' views a particulat item
        ''' </summary>
        ''' <param name="item">target item</param>
        Sub ViewItem(item As T)

    End Interface

    ''' <summary>
    ''' represents an object implementing history navigation functionality
    ''' </summary>
    Public Interface IHistoryNavigation
        Inherits INotifyPropertyChanged,
                 IDisposable

        ''' <summary>
        ''' command used to navigate backwards
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property BackCommand As MVVM.IObservableCommand

        ''' <summary>
        ''' command used to navigate forwards
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property ForwardCommand As MVVM.IObservableCommand

    End Interface

End Namespace
