''' <summary>
''' Pairs a request type with its handler type. The null checks run only in this constructor, so a
''' default instance holds Nothing in both properties.
''' </summary>
Public Structure RequestHandlerInfo

    Public Sub New(requestType As Type, handlerType As Type)
        If requestType Is Nothing Then Throw New ArgumentNullException(NameOf(requestType))
        If handlerType Is Nothing Then Throw New ArgumentNullException(NameOf(handlerType))

        Me.RequestType = requestType
        Me.HandlerType = handlerType
    End Sub

    ''' <summary>
    ''' The request type
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property RequestType As Type

    ''' <summary>
    ''' The handler type
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property HandlerType As Type

End Structure
