''' <summary>
''' Routes a request from a connection to produce its response.
''' </summary>
Public Interface IRequestRouter

	Function Route(request As IRequest, connection As IServerConnection) As IResponse

End Interface
