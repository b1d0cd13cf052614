''' <summary>
''' Member-less IServerEvent; EventRegistrationCollection matches events by their runtime type's
''' full name.
''' </summary>
Public Class ServerEvent
    Implements IServerEvent
End Class
