Namespace Comms

  ''' <summary>
  ''' Members take implicit values counting from zero, so Closed is the default.
  ''' </summary>
  Public Enum ConnectionStatus
    Closed
    OnError
    Listening
    Connecting
    Connected
    NotStarted
  End Enum

End Namespace
