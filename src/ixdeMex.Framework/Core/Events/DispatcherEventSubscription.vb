Namespace Core.Events
    ''' <summary>
    ''' Subscription that routes each handler call through the dispatcher supplied at construction
    ''' instead of calling the handler directly.
    ''' </summary>
    Public Class DispatcherEventSubscription(Of TPayload)
        Inherits EventSubscription(Of TPayload)
        Private ReadOnly dispatcher As IDispatcherFacade

        Public Sub New(ByVal actionReference As IDelegateReference, ByVal filterReference As IDelegateReference, ByVal dispatcher As IDispatcherFacade)
            MyBase.New(actionReference, filterReference)
            Me.dispatcher = dispatcher
        End Sub

        Public Overrides Sub InvokeAction(ByVal action As Action(Of TPayload), ByVal argument As TPayload)
            ' Queues the action with the payload as its single argument; when it runs is left to
            ' the dispatcher, and DefaultDispatcher may drop it.
            Me.dispatcher.BeginInvoke(action, argument)
        End Sub
    End Class
End Namespace
