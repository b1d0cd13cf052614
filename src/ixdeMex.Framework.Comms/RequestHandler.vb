''' <summary>
''' Synchronous counterparts of the async handler bases: GetResponse casts the untyped request to
''' TRequest and passes it to the subclass. The one-parameter form runs HandleRequest and then
''' returns a new empty Response.
''' </summary>
Public MustInherit Class RequestHandler(Of TRequest As {IRequest(Of Response)})
    Implements IRequestResponseHandler, ITypedRequestHandler(Of TRequest, Response)

    Protected Sub New()

    End Sub

    Protected MustOverride Sub HandleRequest(request As TRequest)

    Public Overridable Function GetResponse(request As IRequest) As IResponse Implements IRequestResponseHandler.GetResponse
        ' A request of the wrong type throws InvalidCastException before HandleRequest runs.
        HandleRequest(DirectCast(request, TRequest))
        Return New Response
    End Function
End Class

Public MustInherit Class RequestHandler(Of TRequest As {IRequest(Of TResponse)}, TResponse As IResponse)
    Implements IRequestResponseHandler, ITypedRequestHandler(Of TRequest, TResponse)

    Protected Sub New()

    End Sub

    Protected MustOverride Function CreateResponse(request As TRequest) As TResponse

    ''' <summary>
    ''' GetResponse is Overridable, so a subclass can replace the cast-and-delegate step and bypass
    ''' CreateResponse.
    ''' </summary>
    Public Overridable Function GetResponse(request As IRequest) As IResponse Implements IRequestResponseHandler.GetResponse
        Return CreateResponse(DirectCast(request, TRequest))
    End Function
End Class
