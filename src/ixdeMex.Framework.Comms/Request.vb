''' <summary>
''' Request types that report their response type: RequestBase leaves GetResponseType abstract,
''' Request(Of TResponse) returns TResponse, and the non-generic Request pairs with the plain
''' Response.
''' </summary>
Public MustInherit Class RequestBase
    Implements IRequest

    Protected Sub New()

    End Sub

    Public MustOverride Function GetResponseType() As Type Implements IRequest.GetResponseType
End Class

Public Class Request(Of TResponse As IResponse)
    Inherits RequestBase
    Implements IRequest(Of TResponse)

    Public Sub New()

    End Sub

    ''' <summary>
    ''' RequestRouter instantiates this type to build the error response when routing fails.
    ''' </summary>
    Public Overrides Function GetResponseType() As Type
        Return GetType(TResponse)
    End Function
End Class

Public Class Request
    Inherits Request(Of Response)

    Public Sub New()

    End Sub
End Class
