Namespace Core.Events
    ''' <summary>
    ''' A class that holds a list of events that are published through the factory.
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IEventAggregator
        ''' <summary>
        ''' Gets an instance of the event managed by this EventAggregator.
        ''' </summary>
        ''' <typeparam name="TEventType">The type of event to get.</typeparam>
        ''' <returns>An instance of an event object of type <typeparamref name="TEventType"/>.</returns>
        Function GetEvent(Of TEventType As {EventBase, New})() As TEventType
    End Interface
End Namespace
