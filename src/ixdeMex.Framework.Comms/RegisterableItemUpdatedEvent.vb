''' <summary>
''' Adds the typed registration of RegisterableEvent to an item-updated event, because a class can
''' inherit only one base type. Both constructors simply forward to ItemUpdatedEvent, including the
''' parameterless one needed for deserialization. SetRegistration casts the base-interface
''' registration to TRegistration. A mismatched registration throws InvalidCastException, and
''' Nothing clears the property.
''' </summary>
Public MustInherit Class RegisterableItemUpdatedEvent(Of TItem, TRegistration As IEventRegistration)
    Inherits ItemUpdatedEvent(Of TItem)
    Implements IRegisterableEvent(Of TRegistration)

    ' ##########################################################################################################
    ' ** CONSTRUCTOR
    ' ##########################################################################################################
    Protected Sub New()
        MyBase.New()
    End Sub
    Protected Sub New(action As ItemUpdatedAction, item As TItem)
        MyBase.New(action, item)
    End Sub

    ' ##########################################################################################################
    ' ** IREGISTERABLE
    ' ##########################################################################################################
    Public Property Registration As TRegistration Implements IRegisterableEvent(Of TRegistration).Registration
    Public Sub SetRegistration(registration As IEventRegistration) Implements IRegisterableEvent.SetRegistration
        Me.Registration = DirectCast(registration, TRegistration)
    End Sub
End Class
