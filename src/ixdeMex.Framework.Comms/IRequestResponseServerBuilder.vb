' Builder exposing a DI service collection to configure before building a request-response server.
Imports Microsoft.Extensions.DependencyInjection

Public Interface IRequestResponseServerBuilder

	ReadOnly Property Services As IServiceCollection

	Function Build() As IRequestResponseServer

End Interface
