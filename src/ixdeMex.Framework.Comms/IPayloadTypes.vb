''' <summary>
''' Registry of payload types: maps types to names and back, and lists all types and base types.
''' </summary>
Public Interface IPayloadTypes

	Function GetNameFromType(targetType As Type) As String
	Function GetTypeFromName(fullname As String) As Type
	Function GetAllTypes() As IEnumerable(Of Type)
	Function GetBaseTypes() As IEnumerable(Of Type)

End Interface
