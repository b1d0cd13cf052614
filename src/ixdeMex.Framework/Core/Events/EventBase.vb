Namespace Core.Events
    ''' <summary>
    ''' Base of the events that the EventAggregator hands out: keeps the subscriptions and
    ''' publishes to those still alive.
    ''' </summary>
    Public MustInherit Class EventBase
        ''' <summary>
        ''' Every access locks this same list, since Subscriptions returns it. Derived classes that
        ''' use the property must lock it too.
        ''' </summary>
        Private ReadOnly _subscriptions As New List(Of IEventSubscription)

        Protected ReadOnly Property Subscriptions As ICollection(Of IEventSubscription)
            Get
                Return _subscriptions
            End Get
        End Property

        Protected Overridable Function InternalSubscribe(ByVal eventSubscription As IEventSubscription) As SubscriptionToken
            ' The token carries RemoveSubscription as its callback and is attached before the
            ' subscription is added. This way the list never holds a subscription without a token.
            Dim token As New SubscriptionToken(AddressOf RemoveSubscription)
            eventSubscription.SubscriptionToken = token
            SyncLock Subscriptions
                Subscriptions.Add(eventSubscription)
            End SyncLock
            Return token
        End Function

        ''' <summary>
        ''' Strategies are collected under the lock but invoked after it is released. Handlers can
        ''' therefore subscribe or unsubscribe during publishing without deadlocking or altering the
        ''' list mid-loop.
        ''' </summary>
        Protected Overridable Sub InternalPublish(ByVal ParamArray arguments() As Object)
            Dim strategies As New List(Of Action(Of Object()))
            SyncLock Subscriptions
                ' Iterates a copy because the loop removes from _subscriptions, which would break
                ' direct enumeration. A subscription whose strategy is Nothing is dropped.
                For Each subscription In _subscriptions.ToList()
                    Dim strategy = subscription.GetExecutionStrategy()
                    If strategy Is Nothing Then
                        _subscriptions.Remove(subscription)
                    Else
                        strategies.Add(strategy)
                    End If
                Next
            End SyncLock

            For Each strategy In strategies
                strategy(arguments)
            Next
        End Sub

        Private Sub RemoveSubscription(ByVal token As SubscriptionToken)
            SyncLock Subscriptions
                ' Matches by token. Removing an already removed token finds nothing and changes
                ' nothing.
                _subscriptions.RemoveAll(Function(s) token.Equals(s.SubscriptionToken))
            End SyncLock
        End Sub
    End Class
End Namespace
