Public Interface IRequest

	''' <summary>
	''' Lets code that holds only IRequest learn the expected response type.
	''' </summary>
	Function GetResponseType() As Type

End Interface
