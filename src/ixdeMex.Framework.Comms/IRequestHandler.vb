''' <summary>
''' Marker for every handler a factory creates; invokers decide how to call it.
''' </summary>
Public Interface IRequestHandler
End Interface

''' <summary>
''' Interface for a request handler object that will handle the specified request and response.
''' </summary>
''' <typeparam name="TRequest"></typeparam>
''' <typeparam name="TResponse"></typeparam>
Public Interface IRequestHandler(Of TRequest As IRequest(Of TResponse), TResponse As IResponse)
    Inherits IRequestHandler

    ''' <summary>
    ''' Handles a request.
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Function Handle(request As TRequest) As TResponse

End Interface
