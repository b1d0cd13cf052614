Imports ixdeMex.Framework.Core.Events
Imports Xunit

Public Class NumberEvent
    Inherits CompositePresentationEvent(Of Integer)
End Class

Public Class EventAggregatorTests

    <Fact>
    Public Sub Publish_ReachesFilteredSubscribersUntilUnsubscribed()
        Dim aggregator As IEventAggregator = New EventAggregator
        Dim received As New List(Of Integer)
        Dim all As New List(Of Integer)
        ' The delegate is kept in a variable because Unsubscribe is given this same instance to
        ' remove.
        Dim onAll As Action(Of Integer) = Sub(n) all.Add(n)

        ' The filter n > 1 skips the first publish, and disposing the returned token later ends
        ' this subscription.
        Dim token = aggregator.GetEvent(Of NumberEvent)().Subscribe(Sub(n) received.Add(n), ThreadOption.PublisherThread, True, Function(n) n > 1)
        aggregator.GetEvent(Of NumberEvent)().Subscribe(onAll, True)
        aggregator.GetEvent(Of NumberEvent)().Publish(1)
        aggregator.GetEvent(Of NumberEvent)().Publish(2)

        token.Dispose()
        aggregator.GetEvent(Of NumberEvent)().Unsubscribe(onAll)
        ' This value is published after both subscriptions have ended, so 3 reaches neither list.
        aggregator.GetEvent(Of NumberEvent)().Publish(3)

        Assert.Equal({2}, received)
        ' Trace: 1 reaches only onAll, while 2 passes the filter and reaches both.
        Assert.Equal({1, 2}, all)
    End Sub

End Class
