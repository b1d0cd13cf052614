Imports System
Imports Microsoft.VisualBasic

Namespace MVVM

    ''' <summary>
    ''' represents a service responsible for matching view models with views
    ''' </summary>
    Public Interface IViewModelViewMatcher

        ''' <summary>
        ''' returns an instance of view's type depending on view model type
        ''' </summary>
        ''' <param name="viewModelType">view model type</param>
        ''' <param name="context">an optional context (for example "dialog")</param>
        ''' <returns>view type</returns>
        Function GetViewType(viewModelType As Type,
                             Optional context As String = Nothing) As Type

    End Interface


End Namespace
