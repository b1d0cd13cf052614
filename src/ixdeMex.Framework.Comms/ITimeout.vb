''' <summary>
''' Exposes the time span after which an operation times out.
''' </summary>
Public Interface ITimeout

	ReadOnly Property TimeoutAfter As TimeSpan

End Interface
