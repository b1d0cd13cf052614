Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

Public Class SumRequest
	Inherits Request(Of SumResponse)
	Public Property A As Integer
	Public Property B As Integer
End Class

Public Class SumResponse
	Inherits Response
	Public Property Total As Integer
End Class

Public Class SumRequestHandler
	Inherits RequestHandler(Of SumRequest, SumResponse)
	Protected Overrides Function CreateResponse(request As SumRequest) As SumResponse
		Return New SumResponse With {.Total = request.A + request.B}
	End Function
End Class

''' <summary>
''' A request no handler takes.
''' </summary>
Public Class OrphanRequest
	Inherits Request(Of SumResponse)
End Class

Public Class NameChangedEvent
	Inherits ServerEvent
	Public Property Name As String
End Class

''' <summary>
''' The server routes requests the way a real one does: handlers found in this assembly.
''' </summary>
Public Class TestServer
	Inherits CALVIZORequestResponseServer

	Public Sub New()
		MyBase.New(New RequestRouter(New AssemblyRequestToTypedHandlerMap(GetType(TestServer).Assembly), New ActivatorRequestHandlerFactory, New RequestResponseHandlerInvoker))
	End Sub

	Public Function Greet(name As String, times As Integer) As CALVIZOResponseObject(Of String)
		Return New CALVIZOResponseObject(Of String)(String.Join(" ", Enumerable.Repeat("Hello " & name, times)))
	End Function

	Public Function FailReported() As CALVIZOResponseObject(Of String)
		Return New CALVIZOResponseObject(Of String)(New InvalidOperationException("reported by the server"))
	End Function

	Public Function FailThrown() As CALVIZOResponseObject(Of String)
		Throw New InvalidOperationException("thrown on the server")
	End Function

	Public Sub AnnounceProjectName(name As String)
		BroadcastEvent("ProjectNameUpdated", name)
	End Sub
End Class

Public Class TestClient
	Inherits CALVIZOClientBase

	Public Event ServerEvent(serverEvent As IServerEvent)
	''' <summary>
	''' Stands for a C# field-like event, whose backing field has the plain event name.
	''' </summary>
	Public ProjectNameUpdated As Action(Of String)

	Public Function Invoke(Of T)(name As String, ParamArray args() As Object) As T
		Return GetResponse(Of T)(name, args)
	End Function

	Public Function Send(Of TResponse As IResponse)(request As IRequest(Of TResponse)) As TResponse
		Return CallRemoteFuntion(Of TResponse)("GetResponse", request)
	End Function
End Class

Public Class CALVIZOClientServerTests
	Implements IDisposable

	Private ReadOnly _Server As New TestServer
	Private ReadOnly _Client As New TestClient With {.DefaultRPCTimeout = 5000}
	Private ReadOnly _Port As Integer = FreePort()

	Public Sub New()
		_Server.Start(_Port, Types())
		_Client.Connect(Settings(_Port), Types(), PayloadFormat.CustomBinary, False)
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		_Client.Disconnect()
		_Server.Shutdown()
	End Sub

	Private Shared Function Types() As IPayloadTypes
		Return New CALVIZOCompatibilityPayloadTypes().AddAssembly(GetType(TestServer).Assembly)
	End Function

	Private Shared Function Settings(port As Integer) As TCPClientSettings
		Return New TCPClientSettings With {.RemoteHost = IPAddress.Loopback.ToString(), .RemotePort = port, .ConnectSynchronously = True}
	End Function

	Private Shared Function FreePort() As Integer
		Dim listener As New TcpListener(IPAddress.Loopback, 0)
		listener.Start()
		Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
		listener.Stop()
		Return port
	End Function

	<Fact>
	Public Sub NamedCallWithArgumentsReturnsItsReply()
		Assert.Equal(ConnectionStatus.Connected, _Client.Status)
		Assert.Equal("Hello Ann Hello Ann", _Client.Invoke(Of String)("Greet", "Ann", 2))
	End Sub

	<Fact>
	Public Sub ServerExceptionsComeBackAsExceptions()
		Dim reported = Assert.Throws(Of InvalidOperationException)(Function() _Client.Invoke(Of String)("FailReported"))
		Assert.Equal("reported by the server", reported.Message)
		Assert.Throws(Of CALVIZOConfigurationException)(Function() _Client.Invoke(Of String)("FailThrown"))
		Dim missing = Assert.Throws(Of CALVIZOConfigurationException)(Function() _Client.Invoke(Of String)("NoSuchMethod", 1))
		Assert.Contains("NoSuchMethod", missing.Message)
	End Sub

	<Fact>
	Public Sub RequestRoundTripsThroughItsHandler()
		Assert.Equal(5, _Client.Send(New SumRequest With {.A = 2, .B = 3}).Total)
		' A request without a handler comes back as a response carrying the error.
		Dim orphan = _Client.Send(New OrphanRequest)
		Assert.NotNull(orphan.Exception)
		Assert.Contains("RequestHandlerNotRegisteredException", orphan.Exception.ExceptionType)
	End Sub

	<Fact>
	Public Sub BroadcastEventsReachTheClientsEvents()
		Dim received As IServerEvent = Nothing
		Dim projectName As String = Nothing
		Dim gotEvent As New ManualResetEventSlim, gotName As New ManualResetEventSlim
		AddHandler _Client.ServerEvent, Sub(e)
											received = e
											gotEvent.Set()
										End Sub
		_Client.ProjectNameUpdated = Sub(n)
										 projectName = n
										 gotName.Set()
									 End Sub
		' One call first, so the server holds the connection before it sends.
		_Client.Ping()

		_Server.SendEvent(New NameChangedEvent With {.Name = "North Pit"})
		_Server.AnnounceProjectName("South Pit")

		Assert.True(gotEvent.Wait(5000))
		Assert.Equal("North Pit", Assert.IsType(Of NameChangedEvent)(received).Name)
		Assert.True(gotName.Wait(5000))
		Assert.Equal("South Pit", projectName)
	End Sub

	<Fact>
	Public Sub CallAfterTheServerStopsFailsCleanly()
		_Client.Ping()
		_Server.Shutdown()

		Dim watch = Stopwatch.StartNew()
		Assert.Throws(Of CALVIZOGeneralException)(Function() _Client.Invoke(Of String)("Greet", "Ann", 1))
		Assert.True(watch.ElapsedMilliseconds < _Client.DefaultRPCTimeout)
		Assert.Equal(ConnectionStatus.OnError, _Client.Status)
	End Sub

	<Fact>
	Public Sub FailedConnectThrowsAndReportsOnError()
		Dim client As New TestClient
		Dim statuses As New List(Of ConnectionStatus)
		AddHandler client.StatusChanged, Sub(c) statuses.Add(c.Status)

		Assert.ThrowsAny(Of SocketException)(Sub() client.Connect(Settings(FreePort()), Types(), PayloadFormat.CustomBinary, False))

		Assert.Equal("Connecting,OnError", String.Join(",", statuses))
	End Sub

End Class
