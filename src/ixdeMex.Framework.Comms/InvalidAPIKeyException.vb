''' <summary>
''' Exception carrying a fixed message for a rejected API key.
''' </summary>
Public Class InvalidAPIKeyException
	Inherits Exception

	Public Sub New
		MyBase.New("Invalid API Key")
	End Sub

End Class
