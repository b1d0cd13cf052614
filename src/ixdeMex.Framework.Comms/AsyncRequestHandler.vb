''' <summary>
''' Async base classes for typed handlers: a subclass overrides one async method, and the explicit
''' GetResponseAsync casts the untyped request to TRequest, awaits that method and returns an
''' IResponse. The one-parameter form is for requests answered by the plain Response and builds a
''' new empty Response once the work completes.
''' </summary>
Public MustInherit Class AsyncRequestHandler(Of TRequest As {IRequest(Of Response)})
    Implements IAsyncRequestResponseHandler, ITypedRequestHandler(Of TRequest, Response)

    Protected Sub New()

    End Sub

    Protected MustOverride Function HandleRequestAsync(request As TRequest) As Task

    Private Async Function GetResponseAsync(request As IRequest) As Task(Of IResponse) Implements IAsyncRequestResponseHandler.GetResponseAsync
        ' A request of another type makes DirectCast throw InvalidCastException before the
        ' subclass runs.
        Await HandleRequestAsync(DirectCast(request, TRequest))

        Return New Response
    End Function
End Class

Public MustInherit Class AsyncRequestHandler(Of TRequest As {IRequest(Of TResponse)}, TResponse As IResponse)
    Implements IAsyncRequestResponseHandler, ITypedRequestHandler(Of TRequest, TResponse)

    Protected Sub New()

    End Sub

    Protected MustOverride Function CreateResponseAsync(request As TRequest) As Task(Of TResponse)

    Private Async Function GetResponseAsync(request As IRequest) As Task(Of IResponse) Implements IAsyncRequestResponseHandler.GetResponseAsync
        Return Await CreateResponseAsync(DirectCast(request, TRequest))
    End Function
End Class
