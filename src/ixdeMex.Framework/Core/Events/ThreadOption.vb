Namespace Core.Events
''' <summary>
''' Defines the thread that will be used to deliver an event.
''' </summary>
Public Enum ThreadOption
    ''' <summary>
    ''' Indicates the event will be published on the same thread on which it was published.
    ''' </summary>
    [PublisherThread] = 0
    ''' <summary>
    ''' Indicates the event will be published on the UI thread. When the Publish is not done from the UI thread, the call is done asynchronously.
    ''' </summary>
    UIThread = 1

    ''' <summary>
    ''' Indicates the event will be published on a background thread. This is done asynchronously.
    ''' </summary>
    BackgroundThread = 2
End Enum

End Namespace
