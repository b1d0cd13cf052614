' Dispatches client calls and client-raised events to an arbitrary target object by reflection.
' The constructor indexes the target's public instance methods by name, wrapping each overload in
' a MethodDescriptor. It also indexes the target's fields whose names end in "Event", which is how
' VB names the delegate fields behind declared events. An incoming function call picks the first
' overload whose argument count and types fit, inserts the server connection where the method asks
' for one, and returns the result. An incoming event invokes every handler currently attached, and
' outgoing events pass through to the given connections.
Imports System.Reflection

''' <summary>
''' An implementation of IRpcMessageRouter that routes a RpcContext based on Reflection.
''' </summary>
Public Class ReflectionRpcMessageRouter
    Implements IRpcMessageRouter

    ''' <summary>
    ''' Instance that receives every routed call and whose event fields are read; it is fixed for
    ''' the router's lifetime.
    ''' </summary>
    Private ReadOnly _target As Object
    Private ReadOnly _targetType As Type

    ''' <summary>
    ''' Overloads keyed by method name; lookups are case-sensitive because ToDictionary uses the
    ''' default string comparer.
    ''' </summary>
    Private ReadOnly _availableMethods As Dictionary(Of String, List(Of MethodDescriptor))
    ''' <summary>
    ''' Event backing fields keyed by full field name, so an event named Changed is found under
    ''' "ChangedEvent".
    ''' </summary>
    Private ReadOnly _availableEvents As Dictionary(Of String, FieldInfo)

    ''' <summary>Initialises a new instance of ReflectionRpcMessageRouter.</summary>
    ''' <param name="reflectionTarget">The object to be reflected upon.</param> 
    Public Sub New(reflectionTarget As Object)
        If reflectionTarget Is Nothing Then
            Throw New ArgumentNullException("reflectionTarget")
        End If
        _target = reflectionTarget
        _targetType = reflectionTarget.GetType()

        ' Covers public instance methods, including inherited ones and property accessors, but
        ' drops those declared by Object, such as ToString, so clients cannot call them.
        Dim availableMethods As IEnumerable(Of MethodInfo) = _targetType.GetMethods(BindingFlags.Instance Or BindingFlags.Public).Where(Function(x) x.DeclaringType IsNot GetType(Object))
        _availableMethods = availableMethods.GroupBy(Function(x) x.Name).ToDictionary(
            Function(x) x.Key,
            Function(x) x.Select(Function(y) New MethodDescriptor(y)).ToList())

        ' NonPublic is needed because the backing fields that VB generates for events are private.
        Dim allFields As FieldInfo() = _targetType.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Dim allEvents As IEnumerable(Of FieldInfo) = allFields.Where(Function(x) x.Name.EndsWith("Event"))
        _availableEvents = allEvents.ToDictionary(Function(x) x.Name, Function(x) x)
    End Sub

    Public Function RouteIncoming(messageType As MessageType, ByRef rpcContext As RpcContext, connection As IServerConnection) As RouteResponse Implements IRpcMessageRouter.RouteIncoming
        Select Case messageType
            Case MessageType.FunctionCall_ClientToServer
                Return RouteFunctionCall(rpcContext, connection)
            Case MessageType.Event_ClientToServer
                Return RouteClientEvent(rpcContext)
            Case Else
                Throw New NotSupportedException()
        End Select
    End Function

    ''' <summary>
    ''' Outgoing events are not filtered here: the caller's connection list is returned as is, so
    ''' every listed connection receives them.
    ''' </summary>
    Public Function RouteOutgoing(messageType As MessageType, ByRef rpcContext As RpcContext, connections As IEnumerable(Of IServerConnection)) As IEnumerable(Of IServerConnection) Implements IRpcMessageRouter.RouteOutgoing
        Select Case messageType
            Case MessageType.Event_ServerToClient
                Return connections
            Case Else
                Throw New NotSupportedException()
        End Select
    End Function

    Private Function RouteFunctionCall(rpcContext As RpcContext, connection As IServerConnection) As RouteResponse
        Dim rc As RpcContext = rpcContext
        Dim matchingName As List(Of MethodDescriptor) = Nothing
        Dim matchingOverload As MethodDescriptor = Nothing
        ' An unknown name leaves matchingOverload as Nothing and falls through to the exception
        ' below.
        If _availableMethods.TryGetValue(rc.MethodName, matchingName) Then
            ' Overloads are tried in list order and the first fit wins; a call with ("x") matches
            ' Foo(s As String, c As IServerConnection) because the connection parameter is not
            ' counted.
            matchingOverload = matchingName.Where(Function(x) x.IsMatch(rc.Parameters)).FirstOrDefault()
        End If

        If matchingOverload Is Nothing Then
            Throw New Exception([String].Format("A server method could not be found for the remotely called method '{0}' with params {1}", rc.MethodName, rc.Parameters))
        End If

        Dim val = matchingOverload.Invoke(_target, rc.Parameters, connection)
        Return New RouteResponse(val)
    End Function

    Private Function RouteClientEvent(ByRef rpcContext As RpcContext) As RouteResponse
        Dim fieldInfo As FieldInfo = Nothing
        If _availableEvents.TryGetValue((rpcContext.MethodName + "Event"), fieldInfo) Then
            ' The field holds Nothing while no handler is attached, and then the event is dropped
            ' without error.
            Dim ev = DirectCast(fieldInfo.GetValue(_target), System.MulticastDelegate)
            If ev IsNot Nothing Then
                For Each handler In ev.GetInvocationList()
                    ' Each handler gets the same client parameters; MethodInfo.Invoke wraps a
                    ' handler's exception in TargetInvocationException, and the remaining handlers
                    ' are then skipped.
                    handler.Method.Invoke(handler.Target, rpcContext.Parameters)
                Next
            End If
        End If

        ' None has HasResponse False, unlike the response from a routed function call.
        Return RouteResponse.None
    End Function

    ''' <summary>Describes an overload of a specific method in the target object.</summary>
    Private Class MethodDescriptor
        Private ReadOnly _methodInfo As MethodInfo
        Private ReadOnly _nonConnectionParams As ParameterInfo()
        ''' <summary>
        ''' Position of the first parameter typed as IServerConnection, or -1 when the method takes
        ''' none.
        ''' </summary>
        Private ReadOnly _indexOfConnection As Integer

        Public Sub New(methodInfo As MethodInfo)
            Dim parameters As ParameterInfo() = methodInfo.GetParameters()

            _methodInfo = methodInfo
            _indexOfConnection = GetConnectionIndex(parameters)
            If _indexOfConnection <> -1 Then
                ' Connection-typed parameters are left out so that IsMatch compares only the
                ' values a client sends.
                _nonConnectionParams = parameters.Where(Function(x) Not GetType(IServerConnection).IsAssignableFrom(x.ParameterType)).ToArray()
            Else
                _nonConnectionParams = parameters
            End If
        End Sub

        Private Function GetConnectionIndex([params] As ParameterInfo()) As Integer
            For i As Integer = 0 To [params].Length - 1
                If GetType(IServerConnection).IsAssignableFrom([params](i).ParameterType) Then
                    Return i
                End If
            Next
            Return -1
        End Function

        Public Function IsMatch(params As Object()) As Boolean
            If params.Length <> _nonConnectionParams.Length Then
                Return False
            End If

            For i As Integer = 0 To _nonConnectionParams.Length - 1
                ' A Nothing argument is accepted for any parameter type.
                If params(i) IsNot Nothing AndAlso Not _nonConnectionParams(i).ParameterType.IsAssignableFrom(params(i).[GetType]()) Then
                    Return False
                End If
            Next

            Return True
        End Function

        Public Function Invoke(target As Object, params As Object(), connection As IServerConnection) As Object
            If _indexOfConnection >= 0 Then
                Dim pList As List(Of Object) = params.ToList()
                ' The connection is placed at its declared position: for Foo(c, a, b), the
                ' client's [a, b] becomes [c, a, b].
                pList.Insert(_indexOfConnection, connection)
                params = pList.ToArray()
            End If

            Dim method As MethodInfo = _methodInfo
            If _methodInfo.ContainsGenericParameters Then
                ' Try to determine the most appropriate type for the generic parameter.
                If params(params.Length - 1) IsNot Nothing Then
                    Dim type As Type = params(params.Length - 1).GetType()
                    method = _methodInfo.MakeGenericMethod(New Type() {type})
                Else
                    method = _methodInfo.MakeGenericMethod(New Type() {New [Object]().[GetType]()})
                End If
            End If

            Return method.Invoke(target, params)
        End Function
    End Class
End Class
