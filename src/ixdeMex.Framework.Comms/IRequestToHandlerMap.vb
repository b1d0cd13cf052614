''' <summary>
''' Maps request types to handler types, either one at a time or as a whole dictionary.
''' </summary>
Public Interface IRequestToHandlerMap

	Function GetHandlerType(request As IRequest) As Type
	Function GetRequestToRequestHandlerMap() As IReadOnlyDictionary(Of Type, Type)

End Interface
