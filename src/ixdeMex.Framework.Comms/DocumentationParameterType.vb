''' <summary>
''' Classifies a documented parameter as default, identifier or authentication.
''' </summary>
Public Enum DocumentationParameterType
	[Default]
	Identifier
	Authentication
End Enum
