Imports System.Collections.Generic

Namespace Core.Events
    ''' <summary>
    ''' Keeps one event instance per event type, keyed by that Type, so every caller asking for a
    ''' type shares the same object.
    ''' </summary>
    Public Class EventAggregator
        Implements IEventAggregator
        Private ReadOnly events As Dictionary(Of System.Type, EventBase)

        Public Sub New()
            Me.events = New Dictionary(Of Type, EventBase)()
        End Sub

        ''' <summary>
        ''' The first request for a type constructs it with New() and stores it; every later request
        ''' returns the stored instance.
        ''' </summary>
        Public Function GetEvent(Of TEventType As {New, EventBase})() As TEventType Implements IEventAggregator.GetEvent
            Dim eventInstance As EventBase = Nothing
            If Not Me.events.TryGetValue(GetType(TEventType), eventInstance) Then
                Dim newEvent As New TEventType()
                Me.events(GetType(TEventType)) = newEvent
                Return newEvent
            End If

            Return CType(eventInstance, TEventType)
        End Function
    End Class
End Namespace
