''' <summary>
''' Interface that must be implemented in a class that will handle requests and responses asynchronously (non-blocking).
''' </summary>
Public Interface IAsyncRequestHandler
    Inherits IRequestHandlerSource

    ''' <summary>
    ''' Untyped entry point, so a router can call any handler without knowing its request and
    ''' response types.
    ''' </summary>
    Function HandleAsync(request As IRequest) As Task(Of IResponse)

End Interface

''' <summary>
''' Interface for a request handler object that will handle the specified request and response asynchronously (non-blocking).
''' </summary>
''' <typeparam name="TRequest"></typeparam>
''' <typeparam name="TResponse"></typeparam>
Public Interface IAsyncRequestHandler(Of TRequest As IRequest(Of TResponse), TResponse As IResponse)
    Inherits IAsyncRequestHandler

    ''' <summary>
    ''' Handles a request asyncronously.
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Function HandleAsync(request As TRequest) As Task(Of TResponse)

End Interface
