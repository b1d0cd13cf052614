Imports Microsoft.Extensions.DependencyInjection

Public Class RequestResponseClientBuilder
    Implements IRequestResponseClientBuilder

    Private _Services As IServiceCollection

    ''' <summary>
    ''' Builds the payload registry from the given assemblies. AddAssembly throws if the Comms
    ''' assembly is passed.
    ''' </summary>
    Public Shared Function Create(ByVal ParamArray payloadAssemblies() As Reflection.Assembly) As RequestResponseClientBuilder

        If payloadAssemblies Is Nothing Then Throw New ArgumentNullException(NameOf(payloadAssemblies))

        Dim newPayloadTypes As New PayloadTypes
        newPayloadTypes.AddAssemblies(payloadAssemblies)

        Return New RequestResponseClientBuilder(newPayloadTypes)

    End Function

    Private Sub New(ByVal payloadTypes As IPayloadTypes)

        Me._Services = New ServiceCollection
        Me.Services.AddSingleton(Of IPayloadTypes)(payloadTypes)
        ' RequestResponseClient needs an IRpcClient, which is not registered here. It must be
        ' added through Services before Build, or GetRequiredService throws.
        Me.Services.AddSingleton(Of IRequestResponseClient, RequestResponseClient)

    End Sub

    Public ReadOnly Property Services As IServiceCollection Implements IRequestResponseClientBuilder.Services
        Get
            Return Me._Services
        End Get
    End Property

    Public Function Build() As IRequestResponseClient Implements IRequestResponseClientBuilder.Build

        ' Each call builds a new service provider, so each Build returns a separate client
        ' instance.
        Return (Me.Services.BuildServiceProvider.GetRequiredService(Of IRequestResponseClient))

    End Function

End Class
