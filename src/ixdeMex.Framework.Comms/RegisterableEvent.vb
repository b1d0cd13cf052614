''' <summary>
''' Event carrying a typed registration. SetRegistration takes the non-generic IEventRegistration
''' and casts it, so an event can be assigned a registration when the caller knows only the base
''' interface.
''' </summary>
Public Class RegisterableEvent(Of TRegistration As IEventRegistration)
    Implements IRegisterableEvent(Of TRegistration)


    ' ******************************************************************************************************************************************************
    ' ** IREGISTRABLEEVENT
    ' ******************************************************************************************************************************************************
#Region "IREGISTRABLEEVENT"
    Public Property Registration As TRegistration Implements IRegisterableEvent(Of TRegistration).Registration

    Public Sub SetRegistration(registration As IEventRegistration) Implements IRegisterableEvent.SetRegistration
        ' DirectCast throws InvalidCastException if the registration is not a TRegistration;
        ' Nothing passes through and clears the property.
        Me.Registration = DirectCast(registration, TRegistration)
    End Sub
#End Region


End Class
