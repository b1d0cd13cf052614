' Adds a fluent registration helper that puts a navigation handler into a collection and returns
' the same handler with its concrete type, so setup can keep chaining on it.
Imports System

Namespace Navigation
Public Module INavigationHandlerExtensions

            Function RegisterRouteWith(Of T As INavigationHandler)(handler As T, handlers As NavigationHandlerCollection) As T
                If handler Is Nothing Then
                    Throw New ArgumentNullException(NameOf(handler))
                End If

                If handlers Is Nothing Then
                    Throw New ArgumentNullException(NameOf(handlers))
                End If

                ' A duplicate registration is refused and leaves the collection unchanged.
                If handlers.Contains(handler) Then
                    Throw New ArgumentException("already contains handler", NameOf(handlers))
                End If

                handlers.Add(handler)
                Return handler
            End Function
        End Module
    End Namespace
