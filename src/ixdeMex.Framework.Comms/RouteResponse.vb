''' <summary>Provides the outcome of a RpcContext route.</summary>
Public Structure RouteResponse
    ''' <summary>
    ''' The default structure leaves HasResponse False, meaning nothing was routed or no reply is
    ''' due.
    ''' </summary>
    Public Shared ReadOnly None As RouteResponse = New RouteResponse()
    ''' <summary>
    ''' HasResponse is True with a Nothing response, marking a handled call that returns no value.
    ''' </summary>
    Public Shared ReadOnly Empty As RouteResponse = New RouteResponse(Nothing)

    ''' <summary>Initialises a new instance of RouteResponse.</summary>
    ''' <param name="response">The response from invoking the routed command.</param>
    Public Sub New(response As Object)
        Me.Response = response
        Me.HasResponse = True
    End Sub

    ''' <summary>The response, iff HasResponse is true.</summary>
    Public ReadOnly Response As Object
    ''' <summary>Determines if a command was routed.</summary>
    Public ReadOnly HasResponse As Boolean
End Structure
