' Assembles the request/response server on a Microsoft.Extensions.DependencyInjection service
' collection. The constructor registers singletons for the payload types, handler map, handler
' factory, router, event registration and server, and Build resolves IRequestResponseServer from a
' new provider. No IRequestHandlerInvoker is registered by default. WithRequestHandlerInvoker, or
' a direct registration on Services, must therefore come before Build, or RequestRouter cannot be
' constructed. Create wires up the assembly-scanning map and a delegate-based factory.
Imports Microsoft.Extensions.DependencyInjection

Public Class RequestResponseServerBuilder
    Implements IRequestResponseServerBuilder

    Private _Services As IServiceCollection

    Public Shared Function Create(requestHandlerAssembly As Reflection.Assembly,
                            requestHandlerFactory As Func(Of Type, Object),
                            ParamArray payloadAssemblies() As Reflection.Assembly) As RequestResponseServerBuilder

        If payloadAssemblies Is Nothing Then
            Throw New ArgumentNullException(NameOf(payloadAssemblies))
        End If

        Dim payloadTypes As New PayloadTypes
        payloadTypes.AddAssemblies(payloadAssemblies)

        ' Handlers are looked up only in the single handler assembly; the payload assemblies feed
        ' PayloadTypes alone.
        Dim requestToHandlerMap As New AssemblyRequestToTypedHandlerMap(requestHandlerAssembly)
        Dim requestHandlerFactoryImpl As New DelegateRequestHandlerFactory(requestHandlerFactory)

        Return New RequestResponseServerBuilder(payloadTypes, requestToHandlerMap, requestHandlerFactoryImpl)
    End Function

    Sub New(payloadTypes As IPayloadTypes, requestToHanlderMap As IRequestToHandlerMap, requestHandlerFactory As IRequestHandlerFactory)
        _Services = New ServiceCollection

        Services.AddSingleton(Of IPayloadTypes)(payloadTypes)
        Services.AddSingleton(Of IRequestRouter, RequestRouter)()
        Services.AddSingleton(Of IRequestToHandlerMap)(requestToHanlderMap)
        Services.AddSingleton(Of IRequestHandlerFactory)(requestHandlerFactory)
        Services.AddSingleton(Of IEventRegistrationService, EventRegistrationService)()
        Services.AddSingleton(Of IRequestResponseServer, RequestResponseServer)()
    End Sub

    Public ReadOnly Property Services As IServiceCollection Implements IRequestResponseServerBuilder.Services
        Get
            Return _Services
        End Get
    End Property

    Public Function WithRequestHandlerInvoker(factory As Func(Of IRequestHandlerInvoker)) As RequestResponseServerBuilder
        ' The factory runs when the provider first resolves the invoker. Calling this twice adds a
        ' second registration, and the container resolves the last one for a single dependency.
        Services.AddSingleton(Of IRequestHandlerInvoker)(Function(x) factory.Invoke())
        Return Me
    End Function

    Public Function Build() As IRequestResponseServer Implements IRequestResponseServerBuilder.Build
        ' Each Build creates a new provider, so singletons are not shared between builds.
        Return Services.BuildServiceProvider().GetRequiredService(Of IRequestResponseServer)()
    End Function
End Class
