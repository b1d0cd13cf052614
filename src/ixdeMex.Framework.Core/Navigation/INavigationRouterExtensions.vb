Imports System
Imports System.Runtime.CompilerServices

Namespace Navigation
Public Module INavigationRouterExtensions

    ''' <summary>
    ''' Routes the request without waiting for it. A null request throws ArgumentNullException.
    ''' </summary>
    <Extension>
    Public Sub NavigationRequested(source As INavigationRouter, request As NavigationRequest)
        If request Is Nothing Then
            Throw New ArgumentNullException("request")
        End If

        source.RouteAsync(request)
    End Sub

    ''' <summary>
    ''' Routes the request to its TargetInstance with the request's parameter.
    ''' </summary>
    <Extension>
    Public Function RouteAsync(source As INavigationRouter, request As NavigationRequest) As Task
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        Return source.RouteAsync(request.TargetInstance, request.GetParameters())
    End Function
End Module
End Namespace
