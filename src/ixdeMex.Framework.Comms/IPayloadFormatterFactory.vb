''' <summary>
''' Factory returning a formatter for a given PayloadFormat.
''' </summary>
Public Interface IPayloadFormatterFactory

	Function Create(format As PayloadFormat) As IPayloadFormatter

End Interface
