''' <summary>
''' Method name and its arguments, as carried in the payload of each call, reply and event.
''' </summary>
Public Structure RpcContext
    Public ReadOnly MethodName As String
    Public ReadOnly Parameters() As Object
    Public Sub New(methodName As String, ParamArray parameters() As Object)
        Me.MethodName = methodName
        Me.Parameters = parameters
    End Sub
End Structure
