Imports System.Reflection

''' <summary>
''' A request router that uses an external function to resolve request handlers from their type.
''' This is ideal for cases where a full-blown dependency injection framework is used that knows how
''' to obtain instances of any given type.
''' </summary>
Public Class FactoryRequestRouter
    Inherits RequestRouter

    ''' <summary>
    ''' The factory decides whether handlers are new or shared instances. This router does not cache
    ''' them.
    ''' </summary>
    Private ReadOnly _HandlerFactory As Func(Of Type, IRequestHandlerSource)

    ''' <summary>
    ''' Creates an instance of FactoryRequestRouter that will register handlers found in the specified assemblies.
    ''' </summary>
    ''' <param name="handlerFactory"></param>
    ''' <param name="requestHandlerAssemblies"></param>
    Public Sub New(handlerFactory As Func(Of Type, IRequestHandlerSource), ParamArray requestHandlerAssemblies As Assembly())
        If handlerFactory Is Nothing Then Throw New ArgumentNullException(NameOf(handlerFactory))

        _HandlerFactory = handlerFactory

        ' The factory is stored before registration runs, so any CreateHandler call made during
        ' registration finds it set.
        Me.RegisterHandlersFromAssemblies(requestHandlerAssemblies)
    End Sub

    ''' <summary>
    ''' Returns a new handler of the specified type by using the factory function provided in the class constructor.
    ''' </summary>
    ''' <param name="handlerType"></param>
    Protected Overrides Function CreateHandler(handlerType As Type, context As Object) As IRequestHandlerSource
        ' Only the handler type reaches the factory. The routing context is dropped.
        Return _HandlerFactory.Invoke(handlerType)
    End Function
End Class
