' Routes one request: finds the handler type in the map, has the factory create the handler with
' the connection as context, runs it through the invoker, and returns the invoker's response.
' Exceptions from lookup, creation or invocation become a response of the request's declared type
' that carries a CommsException. Afterwards the handler is disposed if it implements IDisposable.
' Profiling times only the invoke call and reports the result through the overridable
' OnProfileResult.
Imports System.Reflection

Public Class RequestRouter
    Implements IRequestRouter

    Private ReadOnly _RequestToHandlerMap As IRequestToHandlerMap
    Private ReadOnly _RequestHandlerFactory As IRequestHandlerFactory
    Private ReadOnly _RequestHandlerInvoker As IRequestHandlerInvoker
    Private _EnableProfiling As Boolean

    Public Sub New(requestToHandlerMap As IRequestToHandlerMap,
                   requestHandlerFactory As IRequestHandlerFactory,
                   requestHandlerInvoker As IRequestHandlerInvoker)
        If (requestToHandlerMap Is Nothing) Then
            Throw New ArgumentNullException(NameOf(requestToHandlerMap))
        End If

        If (requestHandlerFactory Is Nothing) Then
            Throw New ArgumentNullException(NameOf(requestHandlerFactory))
        End If

        If (requestHandlerInvoker Is Nothing) Then
            Throw New ArgumentNullException(NameOf(requestHandlerInvoker))
        End If

        _RequestToHandlerMap = requestToHandlerMap
        _RequestHandlerFactory = requestHandlerFactory
        _RequestHandlerInvoker = requestHandlerInvoker
    End Sub

    Public Property EnableProfiling As Boolean
        Get
            Return _EnableProfiling
        End Get
        Set(value As Boolean)
            _EnableProfiling = value
        End Set
    End Property

    Public Overridable Function Route(request As IRequest, connection As IServerConnection) As IResponse Implements IRequestRouter.Route
        ' A null request is thrown rather than wrapped, because the catch below calls
        ' request.GetResponseType() to build the error response.
        If (request Is Nothing) Then
            Throw New ArgumentNullException(NameOf(request))
        End If

        Dim handler As IRequestHandler = Nothing

        Try
            Dim requestType As Type = request.GetType()
            Dim handlerType As Type = _RequestToHandlerMap.GetHandlerType(request)

            If (handlerType Is Nothing) Then
                ' Caught below like any other failure, so the caller receives it as the Exception
                ' of a response rather than as a thrown exception.
                Throw New RequestHandlerNotRegisteredException(requestType)
            End If

            handler = _RequestHandlerFactory.Create(handlerType, connection)

            If (handler Is Nothing) Then
                Throw New ArgumentNullException(NameOf(handler))
            End If

            Dim watch As Stopwatch = Nothing

            If (EnableProfiling) Then
                watch = New Stopwatch
                watch.Start()
            End If

            ' A Nothing response from the invoker, such as from a composite with no matching
            ' invoker, is returned unchanged.
            Dim response As IResponse = _RequestHandlerInvoker.InvokeHandler(handler, request, connection)

            If (EnableProfiling) Then
                watch.Stop()
                OnProfileResult(handler, request, response, watch.Elapsed)
            End If

            Return response
        Catch ex As Exception
            ' For a Request(Of Foo) this builds a new Foo, so the caller still gets the response
            ' type it expects, just with Exception set.
            Return CreateResponseException(request.GetResponseType(), ex)
        Finally
            ' Runs after both success and failure; if lookup or creation failed, handler is still
            ' Nothing and nothing is disposed.
            If (TypeOf handler Is IDisposable) Then
                DirectCast(handler, IDisposable).Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Called only when profiling is on and InvokeHandler returned without throwing; elapsed covers
    ''' InvokeHandler alone, not lookup or creation.
    ''' </summary>
    Protected Overridable Sub OnProfileResult(handler As IRequestHandler, request As IRequest, response As IResponse, elapsed As TimeSpan)

    End Sub

    Private Function CreateResponseException(responseType As Type, ex As Exception) As IResponse
        ' Uses the first parameterless instance constructor, public or not. If the response type
        ' has none, FirstOrDefault returns Nothing and the Invoke call throws, and that exception
        ' leaves Route uncaught.
        Dim response As IResponse =
            DirectCast(responseType.GetTypeInfo() _
                        .DeclaredConstructors _
                        .FirstOrDefault(Function(x) Not x.IsStatic AndAlso x.GetParameters().Length = 0) _
                        .Invoke(Nothing), IResponse)

        response.Exception = New CommsException(ex)

        Return response
    End Function
End Class
