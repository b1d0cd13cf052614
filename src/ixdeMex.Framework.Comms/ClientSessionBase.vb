''' <summary>
''' Base session giving each instance a fresh GUID identifier and an expiry set to its creation
''' instant, so it reads as expired until something renews it, as
''' ClientSessionServiceBase.AddSession does.
''' </summary>
Public Class ClientSessionBase
	Implements IClientSession

	Private _SessionID As String = Guid.NewGuid.ToString
	Private _SessionExpiry As Date

	Public Sub New()
		MyBase.New()
		SessionExpiry = Date.UtcNow
	End Sub

	Public ReadOnly Property SessionID As String Implements IClientSession.SessionID
		Get
			Return _SessionID
		End Get
	End Property

	Public Property SessionExpiry As Date Implements IClientSession.SessionExpiry
		Get
			Return _SessionExpiry
		End Get
		Set(value As Date)
			_SessionExpiry = value
		End Set
	End Property

End Class
