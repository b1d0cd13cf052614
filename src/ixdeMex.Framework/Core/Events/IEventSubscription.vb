Namespace Core.Events
    ''' <summary>Provides a way to subscribe to a <see cref="EventBase"/>.</summary>
    Public Interface IEventSubscription
        ''' <summary>
        ''' Gets the subscription's <see cref="SubscriptionToken"/>.
        ''' </summary>
        ''' <value>The subscription's <see cref="SubscriptionToken"/>.</value>
        Property SubscriptionToken() As SubscriptionToken

        ''' <summary>Returns an <see cref="System.Action{T}"/> used by a <see
        ''' cref="EventBase"/> when publishing to this subscriber.</summary>
        ''' <returns>An <see cref="System.Action{T}"/> that will be
        ''' executed during the publishing process.</returns>
        Function GetExecutionStrategy() As Action(Of Object())
    End Interface
End Namespace
