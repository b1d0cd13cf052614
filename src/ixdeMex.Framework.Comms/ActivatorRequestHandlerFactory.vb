''' <summary>
''' Builds each handler from its type's parameterless constructor through Activator, ignores the
''' context, and casts the result to IRequestHandler.
''' </summary>
Public Class ActivatorRequestHandlerFactory
    Implements IRequestHandlerFactory

    Public Function Create(handlerType As Type, context As Object) As IRequestHandler Implements IRequestHandlerFactory.Create
        Return DirectCast(Activator.CreateInstance(handlerType), IRequestHandler)
    End Function
End Class
