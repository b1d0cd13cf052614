''' <summary>
''' Response contract with a settable CommsException slot.
''' </summary>
Public Interface IResponse

	Property Exception() As CommsException

End Interface
