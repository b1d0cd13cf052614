''' <summary>
''' DTO contract for types that produce their own byte representation.
''' </summary>
Public Interface ICustomSerializableDTO

	Function ToBytes() As Byte()

End Interface
