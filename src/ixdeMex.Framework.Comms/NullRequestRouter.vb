''' <summary>
''' Router that answers every request with Nothing, whatever the request or connection.
''' </summary>
Public Class NullRequestRouter
    Implements IRequestRouter

    Public Function Route(request As IRequest, connection As IServerConnection) As IResponse Implements IRequestRouter.Route
        Return Nothing
    End Function
End Class
