' Ordered, observable list of handlers. Route hands a request to the first handler that accepts it
' and returns False when none does.
Imports DynamicData.Binding

Namespace Navigation
    Public Class NavigationHandlerCollection
        Inherits ObservableCollectionExtended(Of INavigationHandler)

        Public Function Route(request As NavigationRequest) As Boolean
            For Each handler In Me
                If handler.CanHandleNavigationRequest(request) = True Then
                    handler.HandleNavigationRequest(request)
                    Return True
                End If
            Next

            Return False
        End Function

    End Class
End Namespace
