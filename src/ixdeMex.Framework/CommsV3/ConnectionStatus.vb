' Lists connection lifecycle states; an unset value is 0 and reads as Closed, not NotStarted.
Namespace CommsV3

    Public Enum ConnectionStatus
        Closed = 0
        OnError = 1
        Listening = 2
        Connecting = 3
        Connected = 4
        NotStarted = 5
    End Enum

End Namespace
