''' <summary>
''' Logger that drops every action and exception, since both methods have empty bodies.
''' </summary>
Public Class NullRequestLogger
    Implements IRequestLogger

    Public Sub LogAction(request As IRequest) Implements IRequestLogger.LogAction

    End Sub

    Public Sub LogException(request As IRequest, ex As Exception) Implements IRequestLogger.LogException

    End Sub
End Class
