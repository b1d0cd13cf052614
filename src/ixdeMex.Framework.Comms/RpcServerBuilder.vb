' Its constructor is private, so instances are created only through Create, which returns the
' builder as IRpcServerBuilder.
Imports Microsoft.Extensions.DependencyInjection

Public NotInheritable Class RpcServerBuilder
    Implements IRpcServerBuilder

    Private ReadOnly _service As IServiceCollection
    Private _Services As New List(Of Object)

    Private Sub New()

    End Sub

    Public Shared Function Create() As IRpcServerBuilder
        Return New RpcServerBuilder()
    End Function

    Private ReadOnly Property Services As List(Of Object)
        Get
            Return Me._Services
        End Get
    End Property

    Public Function Build() As IRpcServer
        Dim result As IRpcServer
        Return result
    End Function
End Class
