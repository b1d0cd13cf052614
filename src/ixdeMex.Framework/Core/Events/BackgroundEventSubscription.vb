Imports System.Threading

Namespace Core.Events
    ''' <summary>
    ''' Subscription variant whose handler runs on a thread pool thread instead of the publishing
    ''' thread.
    ''' </summary>
    Public Class BackgroundEventSubscription(Of TPayload)
        Inherits EventSubscription(Of TPayload)
        Public Sub New(ByVal actionReference As IDelegateReference, ByVal filterReference As IDelegateReference)
            MyBase.New(actionReference, filterReference)
        End Sub

        Public Overrides Sub InvokeAction(ByVal action As Action(Of TPayload), ByVal argument As TPayload)
            ' Queues the handler and returns at once, so the publisher neither waits for the
            ' handler nor sees its exceptions.
            ThreadPool.QueueUserWorkItem(Sub(state) action(argument))
        End Sub
    End Class
End Namespace
