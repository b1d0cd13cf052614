''' <summary>
''' Client session holding an API key fixed at construction, on top of ClientSessionBase's GUID
''' identifier and expiry.
''' </summary>
Public Class APIKeyClientSession
	Inherits ClientSessionBase
	Implements IAPIKeyClientSession

	Private _APIKey As String

	Public Sub New(key As String)
		Me.New
		_APIKey = key
	End Sub

	Protected Sub New()
		MyBase.New
	End Sub

	Public ReadOnly Property APIKey As String Implements IAPIKeyClientSession.APIKey
		Get
			Return _APIKey
		End Get
	End Property

End Class
