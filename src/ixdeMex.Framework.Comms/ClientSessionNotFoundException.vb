''' <summary>
''' Thrown by ClientSessionServiceBase.GetSession when no stored session has that identifier.
''' </summary>
Public Class ClientSessionNotFoundException
	Inherits Exception

	Public Sub New()
		MyBase.New("Client session not found")
	End Sub

End Class
