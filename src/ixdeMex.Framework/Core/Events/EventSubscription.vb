Namespace Core.Events
    ''' <summary>
    ''' A subscriber of a CompositePresentationEvent: its action and its filter. The action runs
    ''' on the publishing thread; the derived subscriptions override InvokeAction to run it
    ''' elsewhere.
    ''' </summary>
    Public Class EventSubscription(Of TPayload)
        Implements IEventSubscription

        Private ReadOnly _actionReference As IDelegateReference
        Private ReadOnly _filterReference As IDelegateReference

        Public Sub New(ByVal actionReference As IDelegateReference, ByVal filterReference As IDelegateReference)
            _actionReference = actionReference
            _filterReference = filterReference
        End Sub

        Public ReadOnly Property Action As Action(Of TPayload)
            Get
                Return DirectCast(_actionReference.Target, Action(Of TPayload))
            End Get
        End Property

        Public ReadOnly Property Filter As Predicate(Of TPayload)
            Get
                Return DirectCast(_filterReference.Target, Predicate(Of TPayload))
            End Get
        End Property

        Public Property SubscriptionToken As SubscriptionToken Implements IEventSubscription.SubscriptionToken

        ''' <summary>
        ''' Returns Nothing when the action or the filter is no longer alive, which tells the
        ''' event to drop this subscription.
        ''' </summary>
        Public Overridable Function GetExecutionStrategy() As Action(Of Object()) Implements IEventSubscription.GetExecutionStrategy
            Dim action As Action(Of TPayload) = Me.Action
            Dim filter As Predicate(Of TPayload) = Me.Filter
            If action Is Nothing OrElse filter Is Nothing Then Return Nothing

            Return Sub(arguments As Object())
                       Dim argument As TPayload = Nothing
                       If arguments IsNot Nothing AndAlso arguments.Length > 0 AndAlso arguments(0) IsNot Nothing Then
                           argument = DirectCast(arguments(0), TPayload)
                       End If
                       If filter(argument) Then
                           InvokeAction(action, argument)
                       End If
                   End Sub
        End Function

        Public Overridable Sub InvokeAction(ByVal action As Action(Of TPayload), ByVal argument As TPayload)
            action(argument)
        End Sub
    End Class
End Namespace
