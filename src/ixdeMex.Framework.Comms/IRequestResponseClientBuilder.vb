' Builder exposing a DI service collection to configure before building a request-response client.
Imports Microsoft.Extensions.DependencyInjection

Public Interface IRequestResponseClientBuilder

	ReadOnly Property Services As IServiceCollection

	Function Build() As IRequestResponseClient

End Interface
