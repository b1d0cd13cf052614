Imports System
Imports System.Runtime.CompilerServices

Namespace Navigation
Public Module INavigationRouterExtensions

    ''' <summary>
    ''' Unpacks the request into the router's overload that takes target, parameter and context. A
    ''' null request throws ArgumentNullException.
    ''' </summary>
    <Extension>
    Public Sub NavigationRequested(source As INavigationRouter, request As NavigationRequest)
        If request Is Nothing Then
            Throw New ArgumentNullException("request")
        End If

        source.NavigationRequested(request.Target, request.Parameter, request.Context)
    End Sub
End Module
End Namespace
