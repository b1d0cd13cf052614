Imports System.Reflection

''' <summary>
''' A request router that is self-configuring based on the provided assemblies containing request handlers.
''' Request handlers must have a default constructor.
''' </summary>
Public Class ActivatorRequestRouter
    Inherits RequestRouter

    ''' <summary>
    ''' Creates an instance of ActivatorRequestRouter that will register handlers found in the specified assemblies.
    ''' Request handlers must have a default constructor.
    ''' </summary>
    ''' <param name="requestHandlerAssemblies"></param>
    Public Sub New(ParamArray requestHandlerAssemblies As Assembly())
        ' Handlers are registered during construction, so every handler type must be in the
        ' assemblies passed here.
        Me.RegisterHandlersFromAssemblies(requestHandlerAssemblies)
    End Sub

    ''' <summary>
    ''' Creates a new handler of the specified type using an instance of the type's default constructor. 
    ''' </summary>
    ''' <param name="handlerType"></param>
    Protected Overrides Function CreateHandler(handlerType As Type, context As Object) As IRequestHandlerSource
        ' The context is ignored and a new instance is made on each call. A type with no public
        ' parameterless constructor, or one not implementing IRequestHandlerSource, throws here.
        Return CType(Activator.CreateInstance(handlerType), IRequestHandlerSource)
    End Function

End Class
