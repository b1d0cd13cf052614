''' <summary>
''' Thrown by ClientSessionServiceBase.GetSession when the stored session's expiry has passed.
''' </summary>
Public Class ClientSessionExpiredException
	Inherits Exception

	Public Sub New()
		MyBase.New("Client session is expired")
	End Sub

End Class
