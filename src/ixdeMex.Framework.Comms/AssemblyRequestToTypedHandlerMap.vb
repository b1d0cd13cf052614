' Scans the exported types of the given assemblies for concrete classes that implement
' ITypedRequestHandler(Of ,). For each one it maps the interface's first type argument, the
' request type, to the handler type. The constructor fills the dictionary once. GetHandlerType
' then looks up a request by its exact runtime type, so a subclass of a request doesn't match its
' base's handler, and an unknown request gives Nothing.
Imports System.Reflection

Public Class AssemblyRequestToTypedHandlerMap
    Implements IRequestToHandlerMap

    Private ReadOnly _RequestTypeToHandlerTypeMap As New Dictionary(Of Type, Type)

    Public Sub New(ParamArray assemblies() As Assembly)
        If (assemblies Is Nothing) Then
            Throw New ArgumentNullException(NameOf(assemblies))
        End If

        RegisterHandlersFromAssemblies(assemblies)
    End Sub

    Protected Sub RegisterHandlersFromAssemblies(assemblies() As Assembly)
        Dim handlerTypes As IEnumerable(Of Type) =
            assemblies.SelectMany(Function(x) x.ExportedTypes) _
                      .Where(Function(x) IsRequestHandlerType(x))

        For Each handlerType As Type In handlerTypes
            Dim requestType As Type = GetRequestType(handlerType)
            ' When two handlers claim the same request type, the one enumerated later overwrites
            ' the earlier without error.
            _RequestTypeToHandlerTypeMap(requestType) = handlerType
        Next
    End Sub

    Private Function IsRequestHandlerType(target As Type) As Boolean
        If (target.IsAbstract OrElse Not target.IsClass) Then
            Return False
        End If

        Return target.GetInterfaces() _
                     .Where(Function(x) x.IsGenericType AndAlso IsHandlerInterface(x)) _
                     .Any()
    End Function

    Private Function GetRequestType(handlerType As Type) As Type
        ' If a class implements the interface for several request types, only one of them is kept
        ' and the others get no mapping.
        Return handlerType.GetInterfaces() _
                          .Where(Function(x) x.IsGenericType AndAlso IsHandlerInterface(x)) _
                          .Select(Function(x) x.GenericTypeArguments(0)) _
                          .FirstOrDefault()
    End Function

    Private Function IsHandlerInterface(sourceInterface As Type) As Boolean
        Return sourceInterface.GetGenericTypeDefinition() Is GetType(ITypedRequestHandler(Of ,))
    End Function

    Public Function GetHandlerType(request As IRequest) As Type Implements IRequestToHandlerMap.GetHandlerType
        Dim handlerType As Type = Nothing
        ' On a miss TryGetValue leaves handlerType as Nothing, which RequestRouter treats as "not
        ' registered"; a null request throws NullReferenceException here.
        _RequestTypeToHandlerTypeMap.TryGetValue(request.GetType(), handlerType)
        Return handlerType
    End Function

    Public Function GetRequestToRequestHandlerMap() As IReadOnlyDictionary(Of Type, Type) Implements IRequestToHandlerMap.GetRequestToRequestHandlerMap
        ' Returns the internal dictionary itself through its read-only interface, not a copy.
        Return _RequestTypeToHandlerTypeMap
    End Function
End Class
