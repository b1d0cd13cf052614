''' <summary>
''' Logging hooks for a request's action and for exceptions raised while handling it.
''' </summary>
Public Interface IRequestLogger

	Sub LogAction(request As IRequest)
	Sub LogException(request As IRequest, ex As Exception)

End Interface
