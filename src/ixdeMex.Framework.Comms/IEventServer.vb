''' <summary>
''' Contracts for sending a server event, or sending a registerable event together with its
''' registration.
''' </summary>
Public Interface IEventServer
    Sub SendEvent(Of TEvent As IServerEvent)(sourceEvent As TEvent)

End Interface

Public Interface IRegisterableEventServer
    Sub SendRegisteredEvent(Of TEvent As IRegisterableEvent(Of TRegistration), TRegistration As IEventRegistration)(sourceEvent As TEvent, registration As TRegistration)

End Interface
