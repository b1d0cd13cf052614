Imports System.Runtime.CompilerServices

Namespace Navigation

    ''' <summary>
    ''' Navigation requests published through the navigation manager of a view model.
    ''' </summary>
    Public Module INavigationManagerExtensions

        ''' <summary>
        ''' Each overload forwards to the source's NavigationManager, so the request's Source is the
        ''' owner that manager was created with.
        ''' </summary>
        <Extension>
        Public Sub Navigate(Of TPage)(source As INavigationManager, context As NavigationContext, Optional target As TPage = Nothing)
            source.Navigation.Navigate(Of TPage)(context, target)
        End Sub

        <Extension>
        Public Sub Navigate(Of TPage, TParam)(source As INavigationManager, context As NavigationContext, parameter As TParam)
            source.Navigation.Navigate(Of TPage, TParam)(context, parameter)
        End Sub

        ''' <summary>
        ''' The task completes only after a handler sets the request's TargetInstance and that page
        ''' returns its result; it faults with NavigationException when the page offers no matching
        ''' result interface.
        ''' </summary>
        <Extension>
        Public Function NavigateWithResultAsync(Of TPage, TParam, TResult)(source As INavigationManager, context As NavigationContext, parameter As TParam) As Task(Of TResult)
            Return source.Navigation.NavigateWithResultAsync(Of TPage, TParam, TResult)(context, parameter)
        End Function

    End Module

End Namespace
