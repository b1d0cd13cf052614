''' <summary>
''' Start and Shutdown lifecycle shared by comms clients, comms servers and RPC servers.
''' </summary>
Public Interface IStartShutdown

	Sub Start()
	Sub Shutdown()

End Interface
