Imports System
Imports System.Reactive.Subjects
Imports System.ComponentModel

Namespace MVVM


    ''' <summary>
    ''' represents a page 
    ''' </summary>
    Public Interface IPage
        Inherits IActivatable, 
                 Navigation.INavigateFrom,
                 ILoadable,
                 Navigation.INavigate,
                 Navigation.INavigationManager,
                 INotifier,
                 INotifyPropertyChanged,
                 ICompositeDisposable,
                 IHasParentPage,
                 IDisposable


        ''' <summary>
        ''' fired after the page is closed
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property WhenClosed As IObservable(Of IPage)


        ''' <summary>
        ''' fired when the page was requested to close
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property WhenCloseRequested As IObservable(Of IPage)


    End Interface

    ''' <summary>
    ''' represents a page with a specified parent type
    ''' </summary>
    Public Interface IPage(Of TParent As IPage)
        Inherits IPage

        ''' <summary>
        ''' parent
        ''' </summary>
        ''' <returns></returns>
        Shadows Property Parent As TParent

    End Interface

End Namespace
