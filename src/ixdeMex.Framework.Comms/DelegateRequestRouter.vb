''' <summary>
''' Router that hands each request to a supplied function and returns that function's result,
''' ignoring the connection. The constructor's null check means Route never calls a missing
''' delegate.
''' </summary>
Public Class DelegateRequestRouter
    Implements IRequestRouter

    Private ReadOnly _ResponseFactory As Func(Of IRequest, IResponse)

    Public Sub New(responseFactory As Func(Of IRequest, IResponse))
        If (responseFactory Is Nothing) Then
            Throw New ArgumentNullException(NameOf(responseFactory))
        End If

        _ResponseFactory = responseFactory
    End Sub

    Public Function Route(request As IRequest, connection As IServerConnection) As IResponse Implements IRequestRouter.Route
        Return _ResponseFactory.Invoke(request)
    End Function
End Class
