''' <summary>
''' Router base whose handlers get a typed context. Route takes a TContext, and the sealed
''' CreateHandler casts the untyped context back before calling CreateHandlerWithContext, so derived
''' routers implement only that.
''' </summary>
Public MustInherit Class RequestRouter(Of TContext)
    Inherits RequestRouter


    Protected MustOverride Function CreateHandlerWithContext(handlerType As Type, context As TContext) As IRequestHandlerSource

    Protected Sub New()

    End Sub


    Public Shadows Function Route(request As IRequest, context As TContext) As IResponse
        Return MyBase.Route(request, context)
    End Function

    Protected NotOverridable Overrides Function CreateHandler(handlerType As Type, context As Object) As IRequestHandlerSource
        Return CreateHandlerWithContext(handlerType, CType(context, TContext))
    End Function

End Class
