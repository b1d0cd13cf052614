''' <summary>
''' Server on CALVIZOServerBase that answers each request by handing it, with its connection, to the
''' router from the constructor, which rejects a null router. Start always uses the unencrypted
''' payload format. Event registrations are kept per connection, with a predicate that checks the
''' connection's socket exists and is connected. SetEventRegistration adds or removes an entry and
''' returns any exception inside a response object instead of throwing. SendRegisteredEvent sets the
''' registration on the event before passing the collection a byte generator and a send action.
''' SendEvent serializes once and sends to each active connection, ignoring failures.
''' </summary>
Public Class CALVIZORequestResponseServer
Inherits CALVIZOServerBase
   Implements IEventSender
Implements IRegisterableEventSender


Private ReadOnly _requestRouter As IRequestRouter
Private ReadOnly _eventRegistrations As New EventRegistrationCollection (Of TCPMultiServerConnection)(Function (x) x.ActiveSocket IsNot Nothing AndAlso x.ActiveSocket.Connected)

Public Sub New (byval requestRouter as IRequestRouter)
MyBase.New
If (requestRouter Is Nothing) Then Throw New ArgumentNullException ("requestRouter")
_requestRouter = requestRouter
End Sub

Public Overloads Sub Start (byval listenPort as Integer, byval payloadTypes as IPayloadTypes)
MyBase.Start (listenPort, payloadTypes, PayloadFormat.UnEncrypted)
End Sub

Public Function GetResponse (byval request as IRequest, byval connection as TCPMultiServerConnection) as IResponse
Return _requestRouter.Route (request, connection)
End Function

Public Function SetEventRegistration (Byval registration as IEventRegistration, byval eventName as String, byVal registered as Boolean, byVal connection as TCPMultiServerConnection) as CALVIZOResponseObject
Try
If (registered) Then
_eventRegistrations.Add (connection, registration, eventName)
Else
_eventRegistrations.Remove (connection, registration, eventName)
End If
Return CALVIZOResponseObject.Empty
Catch ex as Exception
Return new CALVIZOResponseObject(ex)
End Try
End Function

Public Sub SendRegisteredEvent (Of TEvent As IRegisterableEvent(Of TRegistration), TRegistration as IEventRegistration) (byVal sourceEvent as TEvent, byVal registration as TRegistration) implements IRegisterableEventSender.SendRegisteredEvent
sourceEvent.Registration = registration
_eventRegistrations.SendEventPayload(Of TEvent, TRegistration)(sourceEvent, registration, Function () GenerateEventBytes ("ServerEvent", sourceEvent), Sub (connection, payload) connection.Send (payload))
End Sub

Public Sub SendEvent (Of TEvent as IServerEvent) (byVal sourceEvent as TEvent) implements IEventSender.SendEvent
Dim activeConnections = GetActiveConnections ()
If (activeConnections IsNot Nothing) Then
Dim eventPayload = GenerateEventBytes ("ServerEvent", sourceEvent)
For each connection in activeConnections
try
	connection.Send(eventPayload)
Catch ex As Exception
End Try
Next
End If
End Sub
End Class
