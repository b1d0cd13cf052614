Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

''' <summary>
''' Carries two operands; the generic base ties this request to SumResponse, the type the client
''' gets back from Send.
''' </summary>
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
	''' <summary>
	''' The router finds this handler because it sits in the assembly that TestServer maps; for A =
	''' 2 and B = 3 it replies with Total 5.
	''' </summary>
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
		' Handlers are looked up in this test assembly, so any RequestHandler declared here serves
		' its request type, and a request type with none, such as OrphanRequest, gets no handler.
		MyBase.New(New RequestRouter(New AssemblyRequestToTypedHandlerMap(GetType(TestServer).Assembly), New ActivatorRequestHandlerFactory, New RequestResponseHandlerInvoker))
	End Sub

	''' <summary>
	''' Repeats the greeting and joins the copies with spaces: Greet("Ann", 2) returns "Hello Ann
	''' Hello Ann".
	''' </summary>
	Public Function Greet(name As String, times As Integer) As CALVIZOResponseObject(Of String)
		Return New CALVIZOResponseObject(Of String)(String.Join(" ", Enumerable.Repeat("Hello " & name, times)))
	End Function

	''' <summary>
	''' The error travels inside the response object, while FailThrown throws instead; the tests
	''' check that the client sees these two cases as different exception types.
	''' </summary>
	Public Function FailReported() As CALVIZOResponseObject(Of String)
		Return New CALVIZOResponseObject(Of String)(New InvalidOperationException("reported by the server"))
	End Function

	Public Function FailThrown() As CALVIZOResponseObject(Of String)
		Throw New InvalidOperationException("thrown on the server")
	End Function

	''' <summary>
	''' The event name matches the client's ProjectNameUpdated field, which is how this broadcast
	''' reaches that delegate.
	''' </summary>
	Public Sub AnnounceProjectName(name As String)
		BroadcastEvent("ProjectNameUpdated", name)
	End Sub
End Class

Public Class TestClient
	Inherits CALVIZOClientBase

	''' <summary>
	''' Raised with the typed event that the server passes to SendEvent.
	''' </summary>
	Public Event ServerEvent(serverEvent As IServerEvent)
	''' <summary>
	''' Stands for a C# field-like event, whose backing field has the plain event name.
	''' </summary>
	Public ProjectNameUpdated As Action(Of String)

	''' <summary>
	''' Calls a server method by name with positional arguments and casts the reply to T.
	''' </summary>
	Public Function Invoke(Of T)(name As String, ParamArray args() As Object) As T
		Return GetResponse(Of T)(name, args)
	End Function

	Public Function Send(Of TResponse As IResponse)(request As IRequest(Of TResponse)) As TResponse
		' Every typed request goes through the server's single GetResponse entry point, which then
		' routes it to a handler.
		Return CallRemoteFuntion(Of TResponse)("GetResponse", request)
	End Function
End Class

Public Class CALVIZOClientServerTests
	Implements IDisposable

	''' <summary>
	''' xUnit builds a new instance for each test, so every test gets its own server, client and
	''' port.
	''' </summary>
	Private ReadOnly _Server As New TestServer
	Private ReadOnly _Client As New TestClient With {.DefaultRPCTimeout = 5000}
	Private ReadOnly _Port As Integer = FreePort()

	''' <summary>
	''' The server must be listening before the client connects, and both sides get the same payload
	''' types.
	''' </summary>
	Public Sub New()
		_Server.Start(_Port, Types())
		_Client.Connect(Settings(_Port), Types(), PayloadFormat.CustomBinary, False)
	End Sub

	''' <summary>
	''' Disconnects the client before shutting the server down.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		_Client.Disconnect()
		_Server.Shutdown()
	End Sub

	Private Shared Function Types() As IPayloadTypes
		Return New CALVIZOCompatibilityPayloadTypes().AddAssembly(GetType(TestServer).Assembly)
	End Function

	Private Shared Function Settings(port As Integer) As TCPClientSettings
		' ConnectSynchronously is set so the constructor returns with the client already
		' connected, which the first test checks through Status.
		Return New TCPClientSettings With {.RemoteHost = IPAddress.Loopback.ToString(), .RemotePort = port, .ConnectSynchronously = True}
	End Function

	''' <summary>
	''' Port 0 lets the OS choose a free port; the listener is stopped again, so only the number is
	''' kept.
	''' </summary>
	Private Shared Function FreePort() As Integer
		Dim listener As New TcpListener(IPAddress.Loopback, 0)
		listener.Start()
		Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
		listener.Stop()
		Return port
	End Function

	<Fact>
	Public Sub NamedCallWithArgumentsReturnsItsReply()
		' The reply has two greetings because times is 2.
		Assert.Equal(ConnectionStatus.Connected, _Client.Status)
		Assert.Equal("Hello Ann Hello Ann", _Client.Invoke(Of String)("Greet", "Ann", 2))
	End Sub

	<Fact>
	Public Sub ServerExceptionsComeBackAsExceptions()
		' Only a reported error keeps its own type and message; a thrown one, an unknown method
		' and the server's Shutdown all come back as CALVIZOConfigurationException.
		Dim reported = Assert.Throws(Of InvalidOperationException)(Function() _Client.Invoke(Of String)("FailReported"))
		Assert.Equal("reported by the server", reported.Message)
		Assert.Throws(Of CALVIZOConfigurationException)(Function() _Client.Invoke(Of String)("FailThrown"))
		Dim missing = Assert.Throws(Of CALVIZOConfigurationException)(Function() _Client.Invoke(Of String)("NoSuchMethod", 1))
		Assert.Contains("NoSuchMethod", missing.Message)
		' The server's own shutdown is not served to clients, and the server goes on answering
		Assert.Throws(Of CALVIZOConfigurationException)(Function() _Client.Invoke(Of String)("Shutdown"))
		Assert.Equal("Hello Ann", _Client.Invoke(Of String)("Greet", "Ann", 1))
	End Sub

	<Fact>
	Public Sub RequestRoundTripsThroughItsHandler()
		Assert.Equal(5, _Client.Send(New SumRequest With {.A = 2, .B = 3}).Total)
		' A request without a handler comes back as a response carrying the error.
		Dim orphan = _Client.Send(New OrphanRequest)
		' The missing handler shows up in the response's Exception, with nothing thrown on the
		' client.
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

		' Two delivery paths are covered: a typed event goes to the ServerEvent event, and a named
		' broadcast goes to the matching delegate field.
		_Server.SendEvent(New NameChangedEvent With {.Name = "North Pit"})
		_Server.AnnounceProjectName("South Pit")

		' Delivery is asynchronous, so each handler sets a wait handle and the test waits up to
		' 5000 ms for it.
		Assert.True(gotEvent.Wait(5000))
		Assert.Equal("North Pit", Assert.IsType(Of NameChangedEvent)(received).Name)
		Assert.True(gotName.Wait(5000))
		Assert.Equal("South Pit", projectName)
	End Sub

	<Fact>
	Public Sub CallAfterTheServerStopsFailsCleanly()
		_Client.Ping()
		_Server.Shutdown()

		' The failure has to come from the lost connection, earlier than the 5000 ms RPC timeout.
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

		' FreePort gives a port with no listener, so the connection is refused.
		Assert.ThrowsAny(Of SocketException)(Sub() client.Connect(Settings(FreePort()), Types(), PayloadFormat.CustomBinary, False))

		Assert.Equal("Connecting,OnError", String.Join(",", statuses))
	End Sub

	<Fact>
	Public Sub ConnectsThroughASOCKS5ProxyWithLogin()
		' The proxy relays to the fixture's server, so one greeting shows the whole tunnel works;
		' the test then checks the login and the port the proxy forwarded to.
		Using proxy As New Socks5TestProxy
			Dim client As New TestClient With {.DefaultRPCTimeout = 5000}
			Dim viaProxy = Settings(_Port)
			viaProxy.ProxyServer = New ProxyServerSettings With {.ProxyHost = IPAddress.Loopback.ToString(), .ProxyPort = proxy.Port, .UserID = "surveyor", .Password = "secret"}

			client.Connect(viaProxy, Types(), PayloadFormat.CustomBinary, False)

			Assert.Equal("Hello Bo", client.Invoke(Of String)("Greet", "Bo", 1))
			Assert.Equal("surveyor:secret", proxy.Login)
			Assert.Equal(_Port, proxy.TargetPort)
			client.Disconnect()
		End Using
	End Sub

End Class

''' <summary>
''' A one-connection SOCKS5 proxy (user/password login, CONNECT to IPv4) that relays both ways.
''' </summary>
Public Class Socks5TestProxy
	Implements IDisposable

	Private ReadOnly _Listener As New TcpListener(IPAddress.Loopback, 0)
	Public ReadOnly Property Port As Integer
	Public Property Login As String
	Public Property TargetPort As Integer

	Public Sub New()
		_Listener.Start()
		Port = CType(_Listener.LocalEndpoint, IPEndPoint).Port
		' A background thread, so an unfinished relay does not keep the test process alive.
		Dim worker As New Thread(AddressOf Serve) With {.IsBackground = True}
		worker.Start()
	End Sub

	Private Sub Serve()
		Try
			' Only one client is accepted, and the listener is not read again after that.
			Dim client = _Listener.AcceptTcpClient()
			Dim stream = client.GetStream()
			' The second greeting byte is the method count, so that many method bytes are read and
			' ignored.
			Dim greeting = Read(stream, 2)
			Dim methods = Read(stream, greeting(1))
			stream.Write({&H5, &H2}, 0, 2)
			Read(stream, 1)
			' Each field is one length byte followed by that many ASCII bytes.
			Dim user = Text.Encoding.ASCII.GetString(Read(stream, Read(stream, 1)(0)))
			Dim password = Text.Encoding.ASCII.GetString(Read(stream, Read(stream, 1)(0)))
			Login = user & ":" & password
			stream.Write({&H1, &H0}, 0, 2)
			Dim request = Read(stream, 10)
			' Bytes 4 to 7 of the request are the IPv4 address and bytes 8 and 9 the port, high
			' byte first: 31 and 144 give 31 * 256 + 144 = 8080.
			TargetPort = request(8) * 256 + request(9)
			Dim target As New TcpClient
			target.Connect(New IPAddress(request.Skip(4).Take(4).ToArray()), TargetPort)
			stream.Write({&H5, &H0, &H0, &H1, 0, 0, 0, 0, 0, 0}, 0, 10)
			Dim upstream = target.GetStream()
			' This thread copies target-to-client while the current thread copies
			' client-to-target, so traffic flows both ways at once.
			Dim back As New Thread(Sub() Pump(upstream, stream)) With {.IsBackground = True}
			back.Start()
			Pump(stream, upstream)
		Catch ex As Exception
		End Try
	End Sub

	Private Shared Sub Pump(source As NetworkStream, destination As NetworkStream)
		Try
			source.CopyTo(destination)
		Catch ex As Exception
		End Try
	End Sub

	Private Shared Function Read(stream As NetworkStream, count As Integer) As Byte()
		' Loops because one Read can return fewer bytes than asked; a return of 0 means the peer
		' closed, which becomes EndOfStreamException.
		Dim buffer(count - 1) As Byte
		Dim offset = 0
		While offset < count
			Dim n = stream.Read(buffer, offset, count - offset)
			If n = 0 Then Throw New IO.EndOfStreamException()
			offset += n
		End While
		Return buffer
	End Function

	Public Sub Dispose() Implements IDisposable.Dispose
		_Listener.Stop()
	End Sub
End Class
