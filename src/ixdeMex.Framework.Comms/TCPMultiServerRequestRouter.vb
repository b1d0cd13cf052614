''' <summary>
''' Abstract router base that fixes the handler context type to TCPMultiServerConnection.
''' </summary>
Public MustInherit Class TCPMultiServerRequestRouter
    Inherits RequestRouter(Of TCPMultiServerConnection)

End Class
