Imports System.Reflection

Public Class CALVIZOReflectionMessageRouter
    Implements ICGCFMessageRouter

    ''' <summary>
    ''' Describes one public method with its TCPMultiServerConnection parameters left out. Client
    ''' arguments are matched only against the remaining parameters, and the server-side connection
    ''' is added back when the method is invoked.
    ''' </summary>
    Private Class MethodDescriptor
        Private ReadOnly _methodInfo As MethodInfo
        Private ReadOnly _nonConnectionParams As ParameterInfo()
        Private ReadOnly _indexOfConnection As Integer

        Public Sub New(ByVal methodInfo As MethodInfo)
            Dim allParams = methodInfo.GetParameters()

            _methodInfo = methodInfo
            ' Records the first connection-typed position, or -1 when there is none. The filtered
            ' list keeps the remaining parameters in their declared order.
            _indexOfConnection = GetConnectionIndex(allParams)
            _nonConnectionParams = If(_indexOfConnection <> -1, allParams.Where(Function(x) x.ParameterType IsNot GetType(TCPMultiServerConnection)).ToArray(), allParams)
        End Sub

        Private Function GetConnectionIndex(ByVal params As ParameterInfo()) As Integer
            For n = 0 To params.Length - 1
                If params(n).ParameterType Is GetType(TCPMultiServerConnection) Then
                    Return n
                End If
            Next

            Return -1
        End Function

        ''' <summary>
        ''' A method matches when the counts agree and each non-null argument can be assigned to the
        ''' parameter in the same position; a null argument matches any parameter type. For Foo(conn
        ''' As TCPMultiServerConnection, a As Int32, b As String), the arguments {5, Nothing} match
        ''' and {"5", Nothing} do not.
        ''' </summary>
        Public Function IsMatch(ByVal params As Object()) As Boolean
            If (params.Length <> _nonConnectionParams.Length) Then
                Return False
            End If

            For n = 0 To _nonConnectionParams.Length - 1
                If (params(n) IsNot Nothing) Then
                    If (_nonConnectionParams(n).ParameterType.IsAssignableFrom(params(n).GetType()) = False) Then
                        Return False
                    End If
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' The positions in params line up with _nonConnectionParams, so inserting the connection
        ''' at its recorded index rebuilds the full argument list in declared order.
        ''' </summary>
        Public Function Invoke(ByVal target As Object, ByVal params As Object(), ByVal connection As TCPMultiServerConnection) As Object
            '' insert the connection into the list of params prior to invocation if required...
            If (_indexOfConnection >= 0) Then
                Dim allParams = params.ToList()

                allParams.Insert(_indexOfConnection, connection)
                params = allParams.ToArray()
            End If

            Dim methodInfo = _methodInfo
            ' An open generic method cannot be invoked, so it is closed over the runtime type of
            ' the last argument, or over Object when that argument is Nothing. MakeGenericMethod
            ' receives exactly one type argument, so a method with more type parameters throws
            ' ArgumentException.
            If (_methodInfo.ContainsGenericParameters) Then
                '' attempt to resolve the generic parameter (super hacky...) ...
                '' For now just assume its the last parameter's type...hack!!!
                If (params(params.Length - 1) IsNot Nothing) Then
                    Dim paramType = params(params.Length - 1).GetType()
                    methodInfo = _methodInfo.MakeGenericMethod(paramType)
                Else
                    '' for any null, we'll use the Object class...
                    methodInfo = _methodInfo.MakeGenericMethod(New Object().GetType())
                End If
            End If

            ' Any exception thrown by the target method comes back wrapped in
            ' TargetInvocationException.
            Return methodInfo.Invoke(target, params)
        End Function
    End Class

    Private ReadOnly _target As Object
    Private ReadOnly _targetType As Type
    ''' <summary>
    ''' Keyed case-sensitively by method name. Each list holds every overload in the order
    ''' GetMethods returns them, and RouteMethodCall uses the first one that matches.
    ''' </summary>
    Private ReadOnly _availableMethods As Dictionary(Of String, List(Of MethodDescriptor))
    ''' <summary>
    ''' Visual Basic keeps each event's delegate in a field named after the event plus "Event", and
    ''' RouteClientEvent looks up handlers by that field name.
    ''' </summary>
    Private ReadOnly _availableEvents As Dictionary(Of String, FieldInfo)
    Private ReadOnly _emptyParams As Object() = {}

    Public Sub New(ByVal target As Object)
        If (target Is Nothing) Then
            Throw New ArgumentNullException("target")
        End If

        _target = target
        _targetType = target.GetType()

        ' A server routing to itself serves no remote call to its own start and shutdown
        Dim methods = _targetType.GetMethods(BindingFlags.Instance Or BindingFlags.Public).Where(Function(x) Not (TypeOf target Is CALVIZOServerBase AndAlso (x.Name = "Start" OrElse x.Name = NameOf(CALVIZOServerBase.Shutdown))))
        _availableMethods = methods.GroupBy(Function(x) x.Name).ToDictionary(Function(x) x.Key, Function(x) x.Select(Function(y) New MethodDescriptor(y)).ToList())

        Dim fields = _targetType.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        _availableEvents = fields.Where(Function(x) x.Name.EndsWith("Event")).ToDictionary(Function(x) x.Name, Function(x) x)
    End Sub

    Public Function Route(ByVal messageType As MessageType, ByVal methodName As String, ByVal params As Object(), ByVal connection As TCPMultiServerConnection) As Object Implements ICGCFMessageRouter.Route
        ' Substituting an empty array lets IsMatch compare lengths directly. A call with no
        ' arguments then matches only methods that have nothing left once connection parameters
        ' are removed.
        If (params Is Nothing) Then
            params = _emptyParams
        End If

        Select Case messageType
            Case MessageType.FunctionCall_ClientToServer
                '###
                '### Method
                '###
                Return RouteMethodCall(methodName, params, connection)

            Case MessageType.Event_ClientToServer
                '###
                '### Event (Client Events Augmentation)
                '###
                RouteClientEvent(methodName, params)
                Return Nothing
        End Select

        ' Reached by any message type other than the two cases above.
        Throw New NotSupportedException
    End Function

    Private Function RouteMethodCall(ByVal methodName As String, ByVal params As Object(), ByVal connection As TCPMultiServerConnection) As Object
        '### Check if there is an appropriate method to satify the request, and if so pass control to the method
        Dim methodDescriptors As List(Of MethodDescriptor) = Nothing
        Dim methodDescriptor As MethodDescriptor = Nothing
        If (_availableMethods.TryGetValue(methodName, methodDescriptors) = True) Then
            ' When arguments are null, two overloads of the same length can both match, and the
            ' one that comes first in the list is called.
            methodDescriptor = methodDescriptors.Where(Function(x) x.IsMatch(params)).FirstOrDefault()
        End If

        If (methodDescriptor Is Nothing) Then
            Throw New Exception($"A server method could not be found for the remotely called method '{methodName}' with params {params}")
        End If

        Return methodDescriptor.Invoke(_target, params, connection)
    End Function

    Private Sub RouteClientEvent(ByVal methodName As String, ByVal params As Object())
        '### Check if there is an applicable event and drive on the event
        Dim eventFieldInfo As FieldInfo = Nothing
        ' The "Event" suffix is added to the name the client sent. An unknown name, or an event
        ' with no subscribers, is ignored without raising an error.
        If (_availableEvents.TryGetValue(methodName & "Event", eventFieldInfo) = True) Then
            '### We have an event to hit
            Dim eventDelegate As MulticastDelegate = CType(eventFieldInfo.GetValue(_target), MulticastDelegate)
            If (eventDelegate IsNot Nothing) Then
                ' Each handler is invoked in turn through reflection with the same params. If one
                ' handler throws, the exception is raised wrapped in TargetInvocationException and
                ' the remaining handlers are not called.
                For Each handler As [Delegate] In eventDelegate.GetInvocationList()
                    handler.Method.Invoke(handler.Target, params)
                Next
            End If
        End If
    End Sub


End Class
