Imports System.Net
Imports System.Net.Sockets
Imports ixdeMex.Framework.CGCFv2
Imports ixdeMex.Framework.CommsV2
Imports Xunit

''' <summary>
''' The client calls GreetingServer's public methods by name: Greet returns a reply value, and
''' Refuse returns a response that carries an exception instead of a value.
''' </summary>
Public Class GreetingServer
    Inherits CALVIZOServerBase

    Public Function Greet(name As String) As CALVIZOResponseObject(Of String)
        Return New CALVIZOResponseObject(Of String)("Hello " & name)
    End Function

    Public Function Refuse(name As String) As CALVIZOResponseObject(Of String)
        ' The exception travels inside the response object, and the client rethrows it with its
        ' type and message, as ServerErrors_AreThrownOnTheClient checks.
        Return New CALVIZOResponseObject(Of String)(New InvalidOperationException("No entry for " & name))
    End Function
End Class

Public Class GreetingClient
    Inherits CALVIZOClientBase

    Public Overrides Property DefaultRPCTimeout As Integer = 5000

    ''' <summary>
    ''' Ask passes a method name and its arguments to GetResponse, which either returns the reply
    ''' typed as String or throws.
    ''' </summary>
    Public Function Ask(functionName As String, ParamArray args() As Object) As String
        Return GetResponse(Of String)(functionName, args)
    End Function
End Class

Public Class CGCFv2Tests
    Implements IDisposable

    Private ReadOnly Server As New GreetingServer
    Private ReadOnly Client As New GreetingClient

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own server, client and
    ''' port, and Dispose tears them down afterwards.
    ''' </summary>
    Public Sub New()
        ' Binding to port 0 lets the operating system pick a free port; the probe reads that port
        ' and stops so the server can listen on it.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()

        Server.Start(port, New List(Of Reflection.Assembly), New List(Of Type))
        ' The client connects over loopback with unencrypted XML payloads, and the test assembly
        ' is passed in the client's assembly list.
        Client.Connect(New TCPClientSettings With {.RemoteHost = "127.0.0.1", .RemotePort = port, .ConnectSynchronously = True},
                       New List(Of Reflection.Assembly) From {GetType(CGCFv2Tests).Assembly},
                       PayloadFormat.UnEncryptedXML, New List(Of Type))
    End Sub

    <Fact>
    Public Sub NamedCall_ReturnsTheServersReply()
        Assert.Equal("Hello World", Client.Ask("Greet", "World"))
        ' The keep-alive call is served by the server base itself
        Assert.Null(Client.Ping().Ex)
    End Sub

    <Fact>
    Public Sub ServerErrors_AreThrownOnTheClient()
        Dim refused = Assert.Throws(Of InvalidOperationException)(Sub() Client.Ask("Refuse", "Bob"))
        Assert.Equal("No entry for Bob", refused.Message)

        ' An unknown method name surfaces on the client as a CALVIZOConfigurationException whose
        ' message names the method.
        Dim unknown = Assert.Throws(Of CALVIZOConfigurationException)(Sub() Client.Ask("NoSuchMethod", "Bob"))
        Assert.Contains("NoSuchMethod", unknown.Message)

        ' The server's own shutdown is not served to clients, and the server goes on answering
        Assert.Throws(Of CALVIZOConfigurationException)(Sub() Client.Ask("Shutdown"))
        Assert.Equal("Hello World", Client.Ask("Greet", "World"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The client disconnects before the server shuts down.
        Client.Disconnect()
        Server.Shutdown()
    End Sub
End Class

Public Class CommsV2LoopbackTests

    <Fact>
    Public Sub TCPMiniClient_SingleByteEndDelimiter_DeliversTheMessage()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        ' The delimiters pair a "$" start with a line-feed end, and the third argument is left at
        ' 0.
        Dim client As New TCPMiniClient With {.RemoteHost = "127.0.0.1", .RemotePort = port,
                                              .MessageDelimiters = New ComDelimiters("$", vbLf, 0)}
        ' A BlockingCollection hands each message from the client's receive event to the test
        ' thread, and TryTake waits up to 5000 milliseconds instead of sleeping.
        Dim received As New Concurrent.BlockingCollection(Of String)
        AddHandler client.NewDataReceived, Sub(s, data) received.Add(Text.Encoding.ASCII.GetString(data))
        client.Start()
        Try
            ' AcceptSocket blocks until the client started above connects, so Start must come
            ' before it.
            Using peer As Socket = listener.AcceptSocket()
                peer.Send(Text.Encoding.ASCII.GetBytes("$AB" & vbLf))
                Dim msg As String = Nothing
                Assert.True(received.TryTake(msg, 5000))
                ' The check uses Contains rather than Equal, so it holds whether or not the
                ' delivered bytes keep the delimiters.
                Assert.Contains("AB", msg)
                Assert.Equal(ConnectionStatus.Connected, client.Status)
            End Using
        Finally
            ' Finally shuts the client down and stops the listener even when an assertion fails,
            ' so no socket outlives the test.
            client.Shutdown()
            listener.Stop()
        End Try
    End Sub
End Class
