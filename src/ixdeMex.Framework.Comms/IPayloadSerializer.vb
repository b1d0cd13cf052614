''' <summary>
''' Converts objects to and from strings, deserializing against an explicit target type.
''' </summary>
Public Interface IPayloadSerializer

	Function Serialize(target As Object) As String
	Function Deserialize(target As String, targetType As Type) As Object

End Interface
