Imports System.Linq
Imports System.Collections.Generic

Namespace Core.Events
    ''' <summary>
    ''' A typed event: callers subscribe handlers with a choice of delivery thread and an optional
    ''' filter, and Publish hands the payload to the subscriptions kept by EventBase.
    ''' </summary>
    Public Class CompositePresentationEvent(Of TPayload)
        Inherits EventBase

        ''' <summary>
        ''' Stays Nothing until UIDispatcher is first read, which happens only when a UIThread
        ''' subscription is made.
        ''' </summary>
        Private m_uiDispatcher As IDispatcherFacade

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Builds a DefaultDispatcher on first use and reuses it for every later UIThread
        ''' subscription of this event.
        ''' </summary>
        Private ReadOnly Property UIDispatcher() As IDispatcherFacade
            Get
                If m_uiDispatcher Is Nothing Then
                    m_uiDispatcher = New DefaultDispatcher()
                End If
                Return m_uiDispatcher
            End Get
        End Property

        ''' <summary>
        ''' The shorter overloads each fill in one default and forward to the next: publisher
        ''' thread, keepSubscriberReferenceAlive False, and no filter.
        ''' </summary>
        Public Function Subscribe(ByVal action As Action(Of TPayload)) As SubscriptionToken
            Return Subscribe(action, ThreadOption.PublisherThread)
        End Function

        Public Function Subscribe(ByVal action As Action(Of TPayload), ByVal threadOption As ThreadOption) As SubscriptionToken
            Return Subscribe(action, threadOption, False)
        End Function

        Public Function Subscribe(ByVal action As Action(Of TPayload), ByVal keepSubscriberReferenceAlive As Boolean) As SubscriptionToken
            Return Subscribe(action, ThreadOption.PublisherThread, keepSubscriberReferenceAlive)
        End Function

        Public Function Subscribe(ByVal action As Action(Of TPayload), ByVal threadOption As ThreadOption, ByVal keepSubscriberReferenceAlive As Boolean) As SubscriptionToken
            Return Subscribe(action, threadOption, keepSubscriberReferenceAlive, Nothing)
        End Function

        Public Overridable Function Subscribe(ByVal action As Action(Of TPayload), ByVal threadOption As ThreadOption, ByVal keepSubscriberReferenceAlive As Boolean, ByVal filter As Predicate(Of TPayload)) As SubscriptionToken
            ' keepSubscriberReferenceAlive is passed unchanged to DelegateReference for both the
            ' action and the filter, so both are held the same way.
            Dim actionReference As IDelegateReference = New DelegateReference(action, keepSubscriberReferenceAlive)
            Dim filterReference As IDelegateReference

            If filter IsNot Nothing Then
                filterReference = New DelegateReference(filter, keepSubscriberReferenceAlive)
            Else
                ' With no filter, a predicate that always returns True stands in, so every payload
                ' passes and filterReference is never Nothing.
                filterReference = New DelegateReference(New Predicate(Of TPayload)(Function() True),
                                                        keepSubscriberReferenceAlive)
            End If

            Dim subscription As EventSubscription(Of TPayload)
            ' The thread option decides which subclass is built, and so where InvokeAction runs
            ' the handler: inline, on the thread pool, or through the UI dispatcher; an
            ' unrecognised value falls back to inline delivery.
            Select Case threadOption
                Case ThreadOption.PublisherThread
                    subscription = New EventSubscription(Of TPayload)(actionReference, filterReference)
                    Exit Select
                Case ThreadOption.BackgroundThread
                    subscription = New BackgroundEventSubscription(Of TPayload)(actionReference, filterReference)
                    Exit Select
                Case ThreadOption.UIThread
                    subscription = New DispatcherEventSubscription(Of TPayload)(actionReference, filterReference, Me.UIDispatcher)
                    Exit Select
                Case Else
                    subscription = New EventSubscription(Of TPayload)(actionReference, filterReference)
                    Exit Select
            End Select

            ' The token comes from EventBase.InternalSubscribe, which stores the subscription.
            Return MyBase.InternalSubscribe(subscription)
        End Function

        Public Overridable Sub Publish(ByVal payload As TPayload)
            MyBase.InternalPublish(payload)
        End Sub

        ''' <summary>
        ''' Holds the Subscriptions lock and removes only the first subscription whose Action equals
        ''' subscriber, so a handler subscribed twice keeps one entry; if nothing matches, nothing
        ''' changes.
        ''' </summary>
        Public Overridable Sub Unsubscribe(ByVal subscriber As Action(Of TPayload))
            SyncLock Subscriptions
                Dim subscription As IEventSubscription = (From evt In Subscriptions.Cast(Of EventSubscription(Of TPayload))()
                                                          Where DirectCast(evt, EventSubscription(Of TPayload)).Action = subscriber).FirstOrDefault()
                If subscription IsNot Nothing Then
                    Subscriptions.Remove(subscription)
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Runs the same lookup as Unsubscribe under the same lock and returns True when any
        ''' subscription's Action equals subscriber.
        ''' </summary>
        Public Overridable Function Contains(ByVal subscriber As Action(Of TPayload)) As Boolean
            Dim found As IEventSubscription
            SyncLock Subscriptions
                found = (From evt In Subscriptions.Cast(Of EventSubscription(Of TPayload))()
                         Where DirectCast(evt, EventSubscription(Of TPayload)).Action = subscriber).FirstOrDefault()
            End SyncLock

            Return found IsNot Nothing
        End Function

    End Class

End Namespace
