''' <summary>
''' Variant for requests whose response is the plain [Response] type: the derived class only does
''' the work, and every successful call returns a new, empty Response.
''' </summary>
Public MustInherit Class LoggedRequestHandler(Of TRequest As IRequest(Of [Response]))
    Implements IRequestHandler(Of TRequest, [Response])

    ' The interface to which we will send the request data to for logging:
    Private ReadOnly _Logger As IRequestLogger

    ''' <summary>
    ''' The derived class should override this method to handle the actual request.
    ''' </summary>
    ''' <param name="request"></param>
    Protected MustOverride Sub HandleRequest(request As TRequest)

    ''' <summary>
    ''' Creates an instance of RequestHandler with the provided interface to which we will send requet data to be logged.
    ''' </summary>
    ''' <param name="logger"></param>
    Public Sub New(logger As IRequestLogger)
        ' Checked here so Handle never has to guard against a missing logger.
        If logger Is Nothing Then Throw New ArgumentNullException(NameOf(logger))
        _Logger = logger
    End Sub

    ''' <summary>
    ''' Handles the request and sends the request and response to the logging interface.
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Private Function Handle(request As IRequest) As IResponse
        ' Private overload that casts to TRequest and calls Handle(TRequest); nothing outside the class calls it.
        Return Me.Handle(CType(request, TRequest))
    End Function

    ''' <summary>
    ''' Handles the request and sends the request and response to the logging interface.
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Public Function Handle(request As TRequest) As [Response] Implements IRequestHandler(Of TRequest, [Response]).Handle
        Try
            Me.HandleRequest(request)
            ' Logged only after HandleRequest returns. If LogAction itself throws, the catch logs
            ' that failure and rethrows it.
            _Logger.LogAction(request)
            Return New [Response]
        Catch e As Exception
            ' Failed requests reach the logger only through LogException, never LogAction.
            _Logger.LogException(request, e)
            Throw e
        End Try
    End Function

End Class

''' <summary>
''' An abstract request handler base class that can be derived from to implement custom request handling and that will log any requests and responses sent by calling a method on the provided IRequestLogger interface.
''' </summary>
''' <typeparam name="TRequest"></typeparam>
''' <typeparam name="TResponse"></typeparam>
Public MustInherit Class LoggedRequestHandler(Of TRequest As IRequest(Of TResponse), TResponse As IResponse)
    Implements IRequestHandler(Of TRequest, TResponse)

    ' The interface to which we will send the request data to for logging:
    Private ReadOnly _Logger As IRequestLogger

    ''' <summary>
    ''' The derived class should override this method to handle the actual request and return the response.
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Protected MustOverride Function CreateResponse(request As TRequest) As TResponse

    ''' <summary>
    ''' Creates an instance of RequestHandler with the provided interface to which we will send request data to be logged.
    ''' </summary>
    ''' <param name="logger"></param>
    Public Sub New(logger As IRequestLogger)
        If logger Is Nothing Then Throw New ArgumentNullException(NameOf(logger))
        _Logger = logger
    End Sub

    ''' <summary>
    ''' Handles the request and sends the request and response to the logging interface.
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Private Function Handle(request As IRequest) As IResponse
        ' Private overload that casts to TRequest and calls Handle(TRequest); nothing outside the class calls it.
        Return CType(Me.Handle(CType(request, TRequest)), IResponse)
    End Function

    ''' <summary>
    ''' Handles the request and sends the request and response to the logging interface.
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Public Function Handle(request As TRequest) As TResponse Implements IRequestHandler(Of TRequest, TResponse).Handle
        Try
            Dim response = Me.CreateResponse(request)
            ' The response is built before logging, so a request whose handler throws is never
            ' passed to LogAction.
            _Logger.LogAction(request)
            Return response
        Catch e As Exception
            _Logger.LogException(request, e)
            Throw e
        End Try
    End Function

End Class
