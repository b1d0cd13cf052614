Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports System.Threading.Tasks

Namespace Navigation

    ''' <summary>
    ''' Publishes the navigation requests of its owner; whoever shows pages subscribes to
    ''' WhenNavigateRequested.
    ''' </summary>
    Public Class NavigationManager

        Private ReadOnly _Owner As Object
        Private ReadOnly _Requests As New Subject(Of NavigationRequest)

        Public Sub New(owner As Object)
            _Owner = owner
        End Sub

        Public ReadOnly Property WhenNavigateRequested As IObservable(Of NavigationRequest)
            Get
                Return _Requests.AsObservable()
            End Get
        End Property

        Public Sub Navigate(request As NavigationRequest)
            If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
            _Requests.OnNext(request)
        End Sub

        ''' <summary>
        ''' Asks for a page of type TPage without a parameter; a given page instance is handed on as
        ''' the request's TargetInstance.
        ''' </summary>
        Public Sub Navigate(Of TPage)(context As NavigationContext, Optional target As TPage = Nothing)
            Dim request = NavigationRequest.Create(context, _Owner, GetType(TPage), Nothing)
            If target IsNot Nothing Then request.TargetInstance = target
            Navigate(request)
        End Sub

        Public Sub Navigate(Of TPage, TParam)(context As NavigationContext, parameter As TParam)
            Navigate(NavigationRequest.Create(context, _Owner, GetType(TPage), parameter))
        End Sub

        ''' <summary>
        ''' Asks for a page of type TPage and waits for its result, read from the page once a handler
        ''' has set the request's TargetInstance.
        ''' </summary>
        Public Async Function NavigateWithResultAsync(Of TPage, TParam, TResult)(context As NavigationContext, parameter As TParam) As Task(Of TResult)
            Dim request = NavigationRequest.Create(context, _Owner, GetType(TPage), parameter)
            Navigate(request)
            Dim page = Await request.WhenTargetInstanceSet
            If TypeOf page Is INavigateTo(Of TParam, TResult) Then Return Await DirectCast(page, INavigateTo(Of TParam, TResult)).GetResultAsync()
            If TypeOf page Is INavigationResult(Of TResult) Then Return Await DirectCast(page, INavigationResult(Of TResult)).GetResultAsync()
            Throw New NavigationException($"{page.GetType().Name} gives no result of type {GetType(TResult).Name}")
        End Function

    End Class

End Namespace
