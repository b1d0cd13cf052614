Imports System
Namespace Timeline

    ''' <summary>
    ''' represents an event on a global/local timeline
    ''' </summary>
    Public Interface ITimelineEvent

        ''' <summary>
        ''' Key identifies the event; EventDate places it on the timeline.
        ''' </summary>
        ReadOnly Property Key As Object

        ReadOnly Property EventDate As Date

    End Interface

End Namespace
